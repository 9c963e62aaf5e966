Imports System.IO
Imports System.Xml.Serialization

''' <summary>
''' The suite's common start, database and log object. Settings come from Setting.xml in the folder
''' of the calling program (mstrPATH); the log is the file XmlLOG in the folder XmlLOG_PATH, a folder
''' that is taken from mstrPATH when it is not a full path.
''' </summary>
Public Class mclsCommDB

    Public Const C_設定ファイル As String = "Setting.xml"

    Public mstrPATH As String = AppDomain.CurrentDomain.BaseDirectory
    Public Xml初期設定 As cls初期設定
    Public mcnnMate As New OracleConnection
    Public mintSYSDATE As Integer           'yyyymmdd
    Public mintSYSDATE_Time As Integer      'hhmmss

    ''' <summary>Reads the settings; with blnLog, writes the start entry. False when they can't be read.</summary>
    Public Function pfc共通開始(ByVal blnLog As Boolean) As Boolean
        If Not fnc設定読込() Then Return False
        If blnLog Then psbログ出力("開始")
        Return True
    End Function

    Public Function pfcDBOpen() As Boolean
        Try
            mcnnMate = New OracleConnection(Xml初期設定.Xmlオラクル)
            mcnnMate.Open()
            Return True
        Catch ex As Exception
            psbログ出力ERR("pfcDBOpen", "", ex)
            Return False
        End Try
    End Function

    ''' <summary>Sets mintSYSDATE and mintSYSDATE_Time from the database's clock.</summary>
    Public Function pfcGetSysdate() As Boolean
        Dim strSQL As String = "SELECT TO_CHAR(CURRENT_TIMESTAMP, 'YYYYMMDD') AS SDATE, TO_CHAR(CURRENT_TIMESTAMP, 'HH24MISS') AS STIME FROM DUAL"
        Try
            Using cmd As OracleCommand = mcnnMate.CreateCommand()
                cmd.CommandText = strSQL
                Using rdr As OracleDataReader = cmd.ExecuteReader()
                    rdr.Read()
                    mintSYSDATE = CInt(rdr("SDATE"))
                    mintSYSDATE_Time = CInt(rdr("STIME"))
                End Using
            End Using
            Return True
        Catch ex As Exception
            psbログ出力ERR("pfcGetSysdate", strSQL, ex)
            Return False
        End Try
    End Function

    Public Sub psb共通終了()
        psbログ出力("終了")
    End Sub

    Public Sub psbログ出力ERR(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As Exception)
        psbログ出力("ERR " & strPGMID & " " & strSQL & If(ex Is Nothing, "", " " & ex.Message))
    End Sub

    Public Sub psbログ出力ERR_LOG(ByVal strPGMID As String, ByVal strSQL As String, ByVal ex As Exception)
        psbログ出力ERR(strPGMID, strSQL, ex)
    End Sub

    ''' <summary>One entry, with date and time. Settings not yet read are read first.</summary>
    Public Sub psbログ出力(ByVal strMessage As String)
        If Xml初期設定 Is Nothing AndAlso Not fnc設定読込() Then Exit Sub
        Dim strFolder As String = Path.Combine(mstrPATH, Xml初期設定.XmlLOG_PATH)
        Directory.CreateDirectory(strFolder)
        File.AppendAllText(Path.Combine(strFolder, Xml初期設定.XmlLOG),
                           Now.ToString("yyyy/MM/dd HH:mm:ss ") & strMessage & Environment.NewLine)
    End Sub

    Private Function fnc設定読込() As Boolean
        Try
            Using stream As New FileStream(Path.Combine(mstrPATH, C_設定ファイル), FileMode.Open, FileAccess.Read)
                Xml初期設定 = CType(New XmlSerializer(GetType(cls初期設定)).Deserialize(stream), cls初期設定)
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class

''' <summary>The members of Setting.xml, each an element of the same name under 初期設定.</summary>
<XmlRoot("初期設定")>
Public Class cls初期設定
    Public Xml会社 As String
    Public Xml店舗 As String
    Public Xml名称 As String
    Public Xml端末 As String
    Public Xml端末名称 As String
    Public Xml担当者 As String
    Public Xml複数起動 As String
    Public Xmlオラクル As String
    Public XmlCSV_READ_PATH As String
    Public XmlCSV_READ_PATHLast As String
    Public XmlCSV_READ_Last As String
    Public XmlCSV_WRITE_PATH As String
    Public XmlCSV_WRITE_PATHLast As String
    Public XmlCSV_WRITE_Last As String
    Public XmlEXCEL_PATH As String
    Public XmlPDF_PATH As String
    Public XmlLOG_PATH As String
    Public XmlLOG As String
    Public Xml端末Level As String
    Public Xml担当Level As String
    Public XmlメンテMode As String
    Public Xml実行チェック As String
    Public XmlSuperPassWord As String
    Public XmlPrintNo As String
    Public Xml検索 As String
End Class
