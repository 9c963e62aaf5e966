''' <summary>
''' The suite's table SNAME of other names and company options: reads VALUE1 and VALUE2 of the row
''' KAISYA/MAIN/SUB named in mudtSNAME(0).
''' </summary>
Public Class mclsSNAME

    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1 As Decimal
        Public mdecVALUE2 As Decimal
    End Structure

    Public mcnnMate As OracleConnection
    Public mobjcommDB As clsCommDB.mclsCommDB
    ''' <summary>
    ''' The one slot carries both the key (company, MAIN, SUB) that the caller sets and the VALUE1
    ''' and VALUE2 read back, so the key must be set again before each call.
    ''' </summary>
    Public mudtSNAME(0) As udtSNAME

    ''' <summary>False when there is no such row or the read fails.</summary>
    Public Function fncその他名_get() As Boolean
        ' NVL turns a null value into 0, so the CDec calls below never see DBNull.
        Dim strSQL As String = "SELECT NVL(VALUE1, 0) AS VALUE1, NVL(VALUE2, 0) AS VALUE2 FROM SNAME " &
                               "WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB"
        Try
            Using cmd As OracleCommand = mcnnMate.CreateCommand()
                cmd.CommandText = strSQL
                With mudtSNAME(0)
                    ' The Add order follows the placeholder order in the SQL, which matters when
                    ' binding is by position.
                    cmd.Parameters.Add(New OracleParameter("KAISYA", OracleDbType.Int32, .mintKAISYA, ParameterDirection.Input))
                    cmd.Parameters.Add(New OracleParameter("MAIN", OracleDbType.Int32, .mintMAIN, ParameterDirection.Input))
                    cmd.Parameters.Add(New OracleParameter("SUB", OracleDbType.Int64, .mlngSUB, ParameterDirection.Input))
                    Using rdr As OracleDataReader = cmd.ExecuteReader()
                        ' With no matching row the old VALUE1 and VALUE2 stay in the slot, so
                        ' callers read them only on True.
                        If Not rdr.Read() Then Return False
                        .mdecVALUE1 = CDec(rdr("VALUE1"))
                        .mdecVALUE2 = CDec(rdr("VALUE2"))
                    End Using
                End With
            End Using
            Return True
        Catch ex As Exception
            mobjcommDB.psbログ出力ERR("clsSNAME", strSQL, ex)
            Return False
        End Try
    End Function

End Class
