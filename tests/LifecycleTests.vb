''' <summary>
''' The 中止 button, forced ends and failing queries, and who owns the connection,
''' with the log entries of each.
''' </summary>
Public Class LifecycleTests

    ''' <summary>
    ''' A single purchase of 2000 by supplier 100 at store 1 gives the form a row and a
    ''' K_MEISAI_SIIRE value to check.
    ''' </summary>
    Private Shared ReadOnly Slip As String() = {
        "INSERT INTO TENPO VALUES (1,1)", "INSERT INTO SIIRE VALUES (1,100,900)",
        "INSERT INTO SITZT (KAISYA,TENPO,DDATE,SIIRE,KUBN,TKKEIN) VALUES (1,1,20240405,100,1,2000)"}

    ''' <summary>Shows the form while Setting.xml beside it holds other text (or none), then puts it back.</summary>
    Private Shared Function ShowWithSetting(frm As mFrm買掛売掛明細, text As String) As Integer
        Dim file = IO.Path.Combine(Application.StartupPath, clsCommDB.mclsCommDB.C_設定ファイル)
        Dim original = IO.File.ReadAllText(file)
        Try
            ' Nothing deletes the file; the Finally block writes the original text back even when
            ' ShowDialog or an assertion throws.
            If text Is Nothing Then IO.File.Delete(file) Else IO.File.WriteAllText(file, text)
            ' The User closes each message box during the dialog, and its count is what the tests
            ' compare.
            Using user As New User()
                frm.ShowDialog()
                Return user.MessageBoxes
            End Using
        Finally
            IO.File.WriteAllText(file, original)
        End Try
    End Function

    <Fact>
    Sub Cancel_stops_the_queries_and_tells_the_caller()
        Reset(Slip)
        Dim frm = NewForm(1, 2, 3)
        ' Taking the log length first lets Substring read only the entries this test adds.
        Dim logBefore = LogText().Length
        ' The User presses 中止 once the progress bar has moved, so the form ends mid-query and
        ' shows one message.
        Using user As New User(frm)
            frm.ShowDialog()
            Assert.Equal(1, user.MessageBoxes)
        End Using

        Assert.True(frm.gblnCancel)
        Assert.Equal(0, frm.gintRowCo)
        Assert.Contains("ユーザーキャンセルされました。", LogText().Substring(logBefore))
    End Sub

    <Fact>
    Sub Missing_settings_or_database_end_the_form_as_a_cancel()
        Reset(Slip)
        Dim frm = NewForm(3)
        Assert.Equal(1, ShowWithSetting(frm, Nothing))
        Assert.True(frm.gblnCancel)

        frm = NewForm(3)
        Dim logBefore = LogText().Length
        ' The connection text is changed so that the form's database open fails, which it logs as
        ' ERR pfcDBOpen.
        Dim unreachable = IO.File.ReadAllText(IO.Path.Combine(Application.StartupPath, "Setting.xml")).Replace(":5432/", ":1/")
        Assert.Equal(1, ShowWithSetting(frm, unreachable))
        Assert.True(frm.gblnCancel)
        Assert.Equal(0, frm.gudtOutTable_1.Rows.Count)
        Assert.Contains("ERR pfcDBOpen", LogText().Substring(logBefore))
    End Sub

    <Fact>
    Sub A_failing_query_is_logged_and_ends_with_no_rows()
        Reset(Slip)
        Dim frm = NewForm(3)
        ' The trailing comma in hint 7 makes the SELECT fail, and the logged line shows the hint
        ' inside it.
        frm.gParaヒント(7).strHinto = "/*+ */ ,"
        Dim logBefore = LogText().Length
        Show(frm)

        Assert.True(frm.gblnCancel)
        Assert.Equal(0, frm.gintRowCo)
        Assert.Contains("ERR ,Frm買掛売掛明細  SELECT /*+ */ ,", LogText().Substring(logBefore))
    End Sub

    <Fact>
    Sub The_callers_open_connection_is_borrowed_else_the_form_opens_and_closes_its_own()
        Reset(Slip)
        Dim logBefore = LogText().Length
        Dim frm = NewForm(3)
        Dim caller = Connect()
        frm.gcnnMate = caller
        Assert.Equal(2000D, Value(Show(frm), "K_MEISAI_SIIRE", 1L, 100L))
        ' A borrowed connection stays the same object and is left open.
        Assert.Same(caller, frm.gcnnMate)
        Assert.Equal(ConnectionState.Open, caller.State)

        frm = NewForm(3)
        Dim unopened = frm.gcnnMate
        Assert.Equal(2000D, Value(Show(frm), "K_MEISAI_SIIRE", 1L, 100L))
        ' Without one, the form puts a connection of its own in gcnnMate and has closed it by the
        ' end.
        Assert.NotSame(unopened, frm.gcnnMate)
        Assert.Equal(ConnectionState.Closed, frm.gcnnMate.State)

        Dim entries = LogText().Substring(logBefore).Split({Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        ' Each Show logs 開始 and then 終了; each entry is compared from its 21st character on.
        Assert.Equal({"開始", "終了", "開始", "終了"}, entries.Select(Function(e) e.Substring(20)))
    End Sub

End Class
