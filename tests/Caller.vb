''' <summary>
''' What every test does as a calling program: clears the tables and writes its own rows, fills the
''' form's parameters, shows it and reads the table back.
''' </summary>
Module Caller

    Private ReadOnly mobjSetting As New clsCommDB.mclsCommDB()

    ''' <summary>The settings beside the tests, as the form reads them.</summary>
    Function Setting() As clsCommDB.cls初期設定
        mobjSetting.pfc共通開始(False)
        Return mobjSetting.Xml初期設定
    End Function

    Function Connect() As OracleConnection
        Dim cn As New OracleConnection(Setting().Xmlオラクル)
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

    ''' <summary>The rows of a query, each as its values joined by commas.</summary>
    Function Rows(sql As String) As List(Of String)
        Dim result As New List(Of String)
        Using cn = Connect(), cmd = cn.CreateCommand()
            cmd.CommandText = sql
            Using rdr = cmd.ExecuteReader()
                While rdr.Read()
                    result.Add(String.Join(",", Enumerable.Range(0, rdr.FieldCount).Select(Function(i) rdr(i))))
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' A form asked for the given 取得 items with 明細 1 to 6, over the slips of April 2024 at every
    ''' store and supplier, grouped by store (0) and supplier (1).
    ''' </summary>
    Function NewForm(ParamArray items() As Integer) As mFrm買掛売掛明細
        Dim frm As New mFrm買掛売掛明細()
        frm.subPara_new()
        frm.gPara基本(2).intGroup = 0
        frm.gPara基本(3).intGroup = 1
        For Each b In {(1, 20240401L, 20240430L), (2, 0L, 99999L), (3, 0L, 999999L), (12, 0L, 999999L)}
            frm.gPara基本(b.Item1).blnWhereFlag = b.Item1 < 12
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

    ''' <summary>Groups by store (0) and customer (1), over the customers with the given codes.</summary>
    Function ByCustomer(frm As mFrm買掛売掛明細, cCDFrom As Long, cCDTo As Long) As mFrm買掛売掛明細
        frm.gPara基本(3).intGroup = 99
        frm.gPara基本(4).intGroup = 1
        frm.gPara基本(4).blnWhereFlag = True
        frm.gPara基本(4).lngFrom = cCDFrom
        frm.gPara基本(4).lngTo = cCDTo
        Return frm
    End Function

    ''' <summary>Shows the form as a dialog and returns the table it handed back.</summary>
    Function Show(frm As mFrm買掛売掛明細) As DataTable
        frm.ShowDialog()
        Return {frm.gudtOutTable_1, frm.gudtOutTable_2, frm.gudtOutTable_3, frm.gudtOutTable_4, frm.gudtOutTable_5}(frm.gintDataTableNo - 1)
    End Function

    ''' <summary>The value in column of the row whose key columns hold the given values, in key order.</summary>
    Function Value(table As DataTable, column As String, ParamArray keys() As Object) As Object
        Dim row = table.Rows.Find(keys)
        Return If(row Is Nothing, Nothing, row(column))
    End Function

    ''' <summary>What the form has written to its log so far.</summary>
    Function LogText() As String
        Dim file = IO.Path.Combine(mobjSetting.mstrPATH, Setting().XmlLOG_PATH, Setting().XmlLOG)
        Return If(IO.File.Exists(file), IO.File.ReadAllText(file), "")
    End Function

    ''' <summary>
    ''' Answers the form's message boxes as a user would, from a timer that runs while the form waits,
    ''' and counts them. Given a form, it also presses 中止 there once the first query has started.
    ''' </summary>
    Class User
        Implements IDisposable

        Private WithEvents mTimer As New Timer With {.Interval = 20}
        Public MessageBoxes As Integer

        Sub New(Optional frmToCancel As Form = Nothing)
            mTimer.Start()
            If frmToCancel IsNot Nothing Then AddHandler frmToCancel.Load, Sub() PressCancel(frmToCancel)
        End Sub

        Private Sub Tick(sender As Object, e As EventArgs) Handles mTimer.Tick
            For Each box In Application.OpenForms.Cast(Of Form).Where(Function(f) Not TypeOf f Is mFrm買掛売掛明細).ToList()
                box.Close()
                MessageBoxes += 1
            Next
        End Sub

        ' Waits in the form's message queue until the first query has started.
        Private Sub PressCancel(frm As Form)
            If CType(frm.Controls("pbrsyori"), ProgressBar).Value > 0 Then
                CType(frm.Controls("btnCancel"), Button).PerformClick()
            Else
                frm.BeginInvoke(New Action(Sub() PressCancel(frm)))
            End If
        End Sub

        Sub Dispose() Implements IDisposable.Dispose
            mTimer.Dispose()
        End Sub
    End Class

End Module
