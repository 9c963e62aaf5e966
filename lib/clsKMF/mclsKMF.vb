''' <summary>
''' The suite's customer master KMF: finds a customer of company mintKaisya by its customer code
''' (CCD) and puts its internal code into mudtKMF(0).mlngCD.
''' </summary>
Public Class mclsKMF

    Public Structure udtKMF
        Public mlngCD As Long
    End Structure

    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB
    Public mintKaisya As Integer
    Public mudtKMF(0) As udtKMF

    Public Sub sub顧客_Clear_All()
        ReDim mudtKMF(0)
    End Sub

    ''' <summary>False, and mlngCD left as it was, when there is no such customer or the read fails.</summary>
    Public Function fncGetByCCD(ByVal lngCCD As Long) As Boolean
        Dim strSQL As String = "SELECT CD FROM KMF WHERE KAISYA = :KAISYA AND CCD = :CCD"
        Try
            Using cmd As OracleCommand = mcnnMate.CreateCommand()
                cmd.CommandText = strSQL
                cmd.Parameters.Add(New OracleParameter("KAISYA", OracleDbType.Int32, mintKaisya, ParameterDirection.Input))
                cmd.Parameters.Add(New OracleParameter("CCD", OracleDbType.Int64, lngCCD, ParameterDirection.Input))
                Using rdr As OracleDataReader = cmd.ExecuteReader()
                    If Not rdr.Read() Then Return False
                    mudtKMF(0).mlngCD = CLng(rdr("CD"))
                End Using
            End Using
            Return True
        Catch ex As Exception
            mobjcommDB.psbログ出力ERR("clsKMF", strSQL, ex)
            Return False
        End Try
    End Function

End Class
