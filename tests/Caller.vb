''' <summary>
''' What every test does as a calling program: clears the tables and writes its own rows, fills the
''' form's parameters, shows it and reads the table back.
''' </summary>
Module Caller

    Private ReadOnly mobjSetting As New clsCommDB.mclsCommDB()

    ''' <summary>The connection string of Setting.xml, beside the tests.</summary>
    Function Oracle() As String
        If mobjSetting.Xml初期設定 Is Nothing Then mobjSetting.pfc共通開始(False)
        Return mobjSetting.Xml初期設定.Xmlオラクル
    End Function

    Function Connect() As OracleConnection
        Dim cn As New OracleConnection(Oracle())
        cn.Open()
        Return cn
    End Function

    ''' <summary>Empties every table, then runs the given statements.</summary>
    Sub Reset(ParamArray statements() As String)
        Dim tables = {"SITZT", "SITZM", "URTZT", "URTZM", "KAURKAN", "KMF", "SIIRE", "TENPO", "SYOHN", "BUMON", "SNAME"}
        Using cn = Connect()
            For Each statement In tables.Select(Function(t) "DELETE FROM " & t).Concat(statements)
                Using cmd = cn.CreateCommand()
                    cmd.CommandText = statement
                    cmd.ExecuteNonQuery()
                End Using
            Next
        End Using
    End Sub

    Function Scalar(sql As String) As Object
        Using cn = Connect(), cmd = cn.CreateCommand()
            cmd.CommandText = sql
            Using rdr = cmd.ExecuteReader()
                rdr.Read()
                Return rdr(0)
            End Using
        End Using
    End Function

    ''' <summary>
    ''' A form asked for the given 取得 items with 明細 1 to 6, over the slips of April 2024 at every
    ''' store, supplier and customer, grouped by store (0) and supplier (1).
    ''' </summary>
    Function NewForm(ParamArray items() As Integer) As mFrm買掛売掛明細
        Dim frm As New mFrm買掛売掛明細()
        frm.subPara_new()
        frm.gPara基本(2).intGroup = 0
        frm.gPara基本(3).intGroup = 1
        Dim bounds = {(1, 20240401L, 20240430L), (2, 0L, 99999L), (3, 0L, 999999L), (12, 0L, 999999L), (4, 0L, 9999999999999L)}
        For Each b In bounds
            frm.gPara基本(b.Item1).blnWhereFlag = b.Item1 <> 4 AndAlso b.Item1 <> 12
            frm.gPara基本(b.Item1).lngFrom = b.Item2
            frm.gPara基本(b.Item1).lngTo = b.Item3
        Next
        For Each i In items
            frm.gPara取得(i).blnGetFlag = True
        Next
        For i = 1 To 6
            frm.gPara明細(i).blnGetFlag = True
        Next
        frm.gintDataTableNo = 1
        Return frm
    End Function

    ''' <summary>Shows the form as a dialog and returns the table it handed back.</summary>
    Function Show(frm As mFrm買掛売掛明細) As DataTable
        frm.ShowDialog()
        Return {frm.gudtOutTable_1, frm.gudtOutTable_2, frm.gudtOutTable_3, frm.gudtOutTable_4, frm.gudtOutTable_5}(frm.gintDataTableNo - 1)
    End Function

    ''' <summary>The row of the table whose key columns hold the given values, in key order.</summary>
    Function Row(table As DataTable, ParamArray keys() As Object) As DataRow
        Return table.Rows.Find(keys)
    End Function

End Module
