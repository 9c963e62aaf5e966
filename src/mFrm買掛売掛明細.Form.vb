' Tallies receivable and payable detail behind a small progress form that closes itself once the
' work is done. Load prepares the shared database object, opens or reuses the connection, copies
' the XML settings into globals and reads three values from the other-names table. Shown then
' fills the name arrays, converts the customer range to internal codes and calls subMain_Syori to
' fill mdtb明細. It sorts that table and hands a copy to one of five global output slots. The
' sub*_new routines reset the global parameter arrays, the subDtb_* routines turn those parameters
' into columns, and the KAURKAN routines delete and insert rows using the module's key fields.
Option Strict Off
Option Explicit On

Imports Oracle.DataAccess.Client

Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナで必要です。

    '機能      :売掛買掛集計プログラム
    '
    '返り値    :False = 異常終了, True = 正常終了
    '
    '**************************************************************************************************
    Public Function FncKAURKAN_配列_Delete() As Boolean
        ' Starts as True but is always replaced by the executor's result, so the function returns
        ' exactly what FncSQL_write_Exec_No reports.
        Dim blnRetValue As Boolean = True
        Dim STRSQL As String

        Dim OraParam1 As OracleParameter
        Dim OraParam2 As OracleParameter
        Dim OraParam3 As OracleParameter

        Dim OraCommand As New OracleCommand
        STRSQL = ""
        ' Removes every KAURKAN row that matches the current company, store and terminal in
        ' mintKAISYA, mintTENPO and mintTNMTNO, clearing that terminal's rows before new ones are
        ' inserted.
        STRSQL = STRSQL & " DELETE FROM  KAURKAN "
        STRSQL = STRSQL & "  WHERE  KAISYA = :KAISYA "
        STRSQL = STRSQL & "    AND  TENPO  = :TENPO "
        STRSQL = STRSQL & "    AND  TNMTNO = :TNMTNO "
        OraParam1 = New OracleParameter("KAISYA", OracleDbType.Int32)
        OraParam2 = New OracleParameter("TENPO", OracleDbType.Int32)
        OraParam3 = New OracleParameter("TNMTNO", OracleDbType.Int32)
        OraParam1.Direction = ParameterDirection.Input
        OraParam2.Direction = ParameterDirection.Input
        OraParam3.Direction = ParameterDirection.Input
        OraParam1.Value = mintKAISYA
        OraParam2.Value = mintTENPO
        OraParam3.Value = mintTNMTNO
        ' ODP.NET binds by position unless BindByName is set, so the parameters must be added in
        ' the same order as the placeholders in the statement.
        With OraCommand.Parameters
            .Add(OraParam1)
            .Add(OraParam2)
            .Add(OraParam3)
        End With
        ' The command has no connection or text yet; FncSQL_write_Exec_No receives both the
        ' command and the SQL string and returns False on failure.
        blnRetValue = FncSQL_write_Exec_No(OraCommand, STRSQL)
        OraCommand = Nothing

        Return blnRetValue

    End Function

    '機能      :売掛買掛集計プログラム
    '
    '返り値    :False = 異常終了, True = 正常終了
    '
    '**************************************************************************************************
    Public Function FncKAURKAN_配列_Insert() As Boolean


        Dim blnRetValue As Boolean = True
        Dim STRSQL As String

        Dim OraParam1 As OracleParameter
        Dim OraParam2 As OracleParameter
        Dim OraParam3 As OracleParameter
        Dim OraParam4 As OracleParameter
        Dim OraParam5 As OracleParameter
        Dim OraParam6 As OracleParameter
        Dim OraParam7 As OracleParameter
        Dim OraParam8 As OracleParameter
        Dim OraCommand As New OracleCommand
        STRSQL = ""
        ' Writes one KAURKAN row from the module fields. The eight placeholders appear in the same
        ' order as the parameters added below, because binding is by position.
        STRSQL = STRSQL & " INSERT INTO  KAURKAN  ( "
        STRSQL = STRSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE  "
        STRSQL = STRSQL & "     )  VALUES (  "
        STRSQL = STRSQL & "  :KAISYA "
        STRSQL = STRSQL & " ,:TENPO "
        STRSQL = STRSQL & " ,:TNMTNO "
        STRSQL = STRSQL & " ,:TTENPO "
        STRSQL = STRSQL & " ,:CD "
        STRSQL = STRSQL & " ,:SIMEDATE "
        STRSQL = STRSQL & " ,:SDATE "
        STRSQL = STRSQL & " ,:EDATE "
        STRSQL = STRSQL & " ) "


        OraParam1 = New OracleParameter("KAISYA", OracleDbType.Int32)
        OraParam2 = New OracleParameter("TENPO", OracleDbType.Int32)
        OraParam3 = New OracleParameter("TNMTNO", OracleDbType.Int32)
        OraParam4 = New OracleParameter("TTENPO", OracleDbType.Int32)
        ' CD is bound as Int64 because its source mlngCD is a Long, while the store, terminal and
        ' date values are Int32.
        OraParam5 = New OracleParameter("CD", OracleDbType.Int64)
        OraParam6 = New OracleParameter("SIMEDATE", OracleDbType.Int32)
        OraParam7 = New OracleParameter("SDATE", OracleDbType.Int32)
        OraParam8 = New OracleParameter("EDATE", OracleDbType.Int32)
        OraParam1.Direction = ParameterDirection.Input
        OraParam2.Direction = ParameterDirection.Input
        OraParam3.Direction = ParameterDirection.Input
        OraParam4.Direction = ParameterDirection.Input
        OraParam5.Direction = ParameterDirection.Input
        OraParam6.Direction = ParameterDirection.Input
        OraParam7.Direction = ParameterDirection.Input
        OraParam8.Direction = ParameterDirection.Input
        OraParam1.Value = mintKAISYA
        OraParam2.Value = mintTENPO
        OraParam3.Value = mintTNMTNO
        OraParam4.Value = mintTTENPO
        OraParam5.Value = mlngCD
        ' SIMEDATE, SDATE and EDATE are bound as plain integers, so the dates are stored as
        ' numbers rather than Oracle DATE values.
        OraParam6.Value = mintSIMEDATE
        OraParam7.Value = mintSDATE
        OraParam8.Value = mintEDATE

        With OraCommand.Parameters
            .Add(OraParam1)
            .Add(OraParam2)
            .Add(OraParam3)
            .Add(OraParam4)
            .Add(OraParam5)
            .Add(OraParam6)
            .Add(OraParam7)
            .Add(OraParam8)
        End With
        blnRetValue = FncSQL_write_Exec_No(OraCommand, STRSQL)
        OraCommand = Nothing
        Return blnRetValue

    End Function

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Disposes the designer's components only on an explicit Dispose call; during finalization
        ' the managed members are left alone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.pbrsyori = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.btnCancel.Location = New System.Drawing.Point(56, 104)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(148, 32)
        Me.btnCancel.TabIndex = 11
        Me.btnCancel.Text = "中　止"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("MS UI Gothic", 11.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(240, 32)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "集計中です。しばらくお待ちください。"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'pbrsyori
        '
        Me.pbrsyori.Location = New System.Drawing.Point(21, 62)
        Me.pbrsyori.Name = "pbrsyori"
        Me.pbrsyori.Size = New System.Drawing.Size(224, 24)
        Me.pbrsyori.TabIndex = 9
        '
        'mFrm買掛売掛明細
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(275, 161)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.pbrsyori)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "mFrm買掛売掛明細"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "買掛売掛集計"
        Me.ResumeLayout(False)

    End Sub

    Private Sub mFrm集計_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Shows the assembly's product version in the title bar while the run is in progress.
        Me.Text = "売掛買掛集計(" & Me.ProductVersion & ")"
        gstrAPL_PATH = Application.StartupPath
        gobjCommDB.mstrPATH = gstrAPL_PATH
        ' Common start-up must succeed before anything else runs. On failure the form is flagged
        ' for a forced exit, and Shown and FormClosed read that flag.
        If Not gobjCommDB.pfc共通開始(True) Then
            MsgBox("プログラム開始できませんでした。強制終了いたします。", MsgBoxStyle.OkOnly)
            mbln強制終了 = True
            Exit Sub
        End If
        ' Reuses a global connection that is already open and opens one only when it is closed.
        ' mblnDBOpen records which case happened, so FormClosed closes only a connection this form
        ' opened.
        If gcnnMate.State = ConnectionState.Closed Then
            If Not gobjCommDB.pfcDBOpen() Then
                MsgBox("データベースに接続できませんでした。強制終了いたします。", MsgBoxStyle.OkOnly)
                mbln強制終了 = True
                Exit Sub
            End If
            gcnnMate = gobjCommDB.mcnnMate
            mblnDBOpen = True
        Else
            gobjCommDB.mcnnMate = gcnnMate
            mblnDBOpen = False
        End If
        ' The customer and other-names helpers share the same connection and common object, so
        ' their queries run on the connection chosen above.
        mobjKMF.mcnnMate = gobjCommDB.mcnnMate
        mobjKMF.mobjcommDB = gobjCommDB
        mobjSNAME.mcnnMate = gobjCommDB.mcnnMate
        mobjSNAME.mobjcommDB = gobjCommDB
        ' The start date and time come from the database clock, not the local PC.
        gobjCommDB.pfcGetSysdate()
        gintSTART_Date = gobjCommDB.mintSYSDATE
        gintSTART_Time = gobjCommDB.mintSYSDATE_Time
        ' CInt, CLng and CBool throw if an XML setting is empty or not numeric, so malformed
        ' settings stop Load at this point.
        gintIni会社 = CInt(gobjCommDB.Xml初期設定.Xml会社)
        gintIni店舗 = CInt(gobjCommDB.Xml初期設定.Xml店舗)
        gstrIni名称 = gobjCommDB.Xml初期設定.Xml名称
        gintIni端末 = CInt(gobjCommDB.Xml初期設定.Xml端末)
        gstrIni端末名称 = gobjCommDB.Xml初期設定.Xml端末名称
        glngIni担当者 = CLng(gobjCommDB.Xml初期設定.Xml担当者)
        gintInt複数起動 = CInt(gobjCommDB.Xml初期設定.Xml複数起動)
        gstrIniオラクル = gobjCommDB.Xml初期設定.Xmlオラクル
        gstrIniCSV_READ_PATH = gobjCommDB.Xml初期設定.XmlCSV_READ_PATH
        gstrIniCSV_READ_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_READ_PATHLast
        gintIniCSV_READ_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_READ_Last)
        gstrIniCSV_WRITE_PATH = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATH
        gstrIniCSV_WRITE_PATHLast = gobjCommDB.Xml初期設定.XmlCSV_WRITE_PATHLast
        gintIniCSV_WRITE_Last = CInt(gobjCommDB.Xml初期設定.XmlCSV_WRITE_Last)
        gstrIniEXCEL_PATH = gobjCommDB.Xml初期設定.XmlEXCEL_PATH
        gstrIniPDF_PATH = gobjCommDB.Xml初期設定.XmlPDF_PATH
        gstrIniLOG_PATH = gobjCommDB.Xml初期設定.XmlLOG_PATH
        gstrIniLOG = gobjCommDB.Xml初期設定.XmlLOG
        gintIni端末Level = CInt(gobjCommDB.Xml初期設定.Xml端末Level)
        gintIni担当Level = CInt(gobjCommDB.Xml初期設定.Xml担当Level)
        gintIniメンテMode = CInt(gobjCommDB.Xml初期設定.XmlメンテMode)
        gblnIni実行chk = CBool(gobjCommDB.Xml初期設定.Xml実行チェック)
        gintIniSuperPassWord = CInt(gobjCommDB.Xml初期設定.XmlSuperPassWord)
        gintIniPrintNo = CInt(gobjCommDB.Xml初期設定.XmlPrintNo)
        gintIni検索 = CInt(gobjCommDB.Xml初期設定.Xml検索)

        ' Each lookup first sets the global to 0, so 0 is kept when the record is not found.
        ' Otherwise the value is taken from mdecVALUE2.
        gintITAK_Off = 0
        With mobjSNAME
            ' The same slot mudtSNAME(0) is reused for all three lookups, so the company, main key
            ' and sub key are set again before each call.
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 259
            If .fncその他名_get() Then
                gintITAK_Off = CInt(.mudtSNAME(0).mdecVALUE2)
            End If
        End With

        gintUriITAK_ON = 0
        With mobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 260
            If .fncその他名_get() Then
                gintUriITAK_ON = CInt(.mudtSNAME(0).mdecVALUE2)
            End If
        End With

        ' Unlike the two lookups above, this one takes its value from mdecVALUE1.
        gintSyohnTenpoLock = 0
        With mobjSNAME
            .mudtSNAME(0).mintKAISYA = gintIni会社
            .mudtSNAME(0).mintMAIN = 999
            .mudtSNAME(0).mlngSUB = 40
            If .fncその他名_get() Then
                gintSyohnTenpoLock = CInt(.mudtSNAME(0).mdecVALUE1)
            End If
        End With
    End Sub

    Private Sub mFrm集計_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Dim dtbOut As DataTable
        Dim dvw明細 As DataView
        Dim drv明細 As DataRowView

        ' When Load flagged a forced exit, no tally work is done and the form just closes.
        If mbln強制終了 Then
            Me.Close()
        Else
            gblnCancel = False
            mdtb明細 = New DataTable
            subTableName_SET()
            sub顧客CCD_TO_CD()
            subMain_Syori()
            ' The row count is taken before sorting, which only reorders rows and never adds or
            ' removes them.
            gintRowCo = mdtb明細.Rows.Count
            ' Clone copies only the schema, and rows are imported in the order of the sorted view,
            ' so the output table is physically sorted by strSORT. For example, a sort on GDATE
            ' descending with group key GTENPO gives rows ordered by date from newest, then by
            ' store.
            dtbOut = mdtb明細.Clone()
            dvw明細 = mdtb明細.DefaultView
            dvw明細.Sort = strSORT
            For Each drv明細 In dvw明細
                dtbOut.ImportRow(drv明細.Row)
            Next
            ' The result goes to the global slot chosen by gintDataTableNo. Any value outside 1 to
            ' 5 leaves every slot untouched.
            Select Case gintDataTableNo
                Case 1
                    gudtOutTable_1 = dtbOut
                Case 2
                    gudtOutTable_2 = dtbOut
                Case 3
                    gudtOutTable_3 = dtbOut
                Case 4
                    gudtOutTable_4 = dtbOut
                Case 5
                    gudtOutTable_5 = dtbOut
            End Select
            mdtb明細.Dispose()
        End If
        ' The form closes right after the work in Shown, so showing it runs the whole tally once
        ' and returns.
        Me.Close()
    End Sub

    Private Sub mFrm集計_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' A forced exit is reported to the caller as a cancellation. Only a normal run ends the
        ' common processing and releases the connection.
        If mbln強制終了 Then
            gblnCancel = True
        Else
            gobjCommDB.psb共通終了()
            If mblnDBOpen Then
                gobjCommDB.mcnnMate.Close()
            End If
        End If
    End Sub

    Private Sub subTableName_SET()
        ' Fills the name arrays from index 1. mstr基本 holds key column names. Each mstr取得 prefix is
        ' joined to an mstr明細 suffix to make a value column name; for example, K_KURI with _SIIRE
        ' gives K_KURI_SIIRE.
        mstr基本(1) = "GDATE"
        mstr基本(2) = "GTENPO"
        mstr基本(3) = "GSIIRE"
        mstr基本(4) = "GKAYKU"
        mstr基本(5) = "GKUBN"
        mstr基本(6) = "GDENP"
        mstr基本(7) = "GSEQ"
        mstr基本(8) = "GDKUBN"
        mstr基本(9) = "GREGNO"
        mstr基本(10) = "GGYO"
        mstr基本(11) = "GSYUBETU"
        mstr基本(12) = "GCYOUAI"
        mstr基本(13) = "GUKOCD"
        mstr基本(14) = "     "
        mstr基本(15) = "      "
        mstr基本(16) = "     "
        mstr基本(17) = "     "
        mstr基本(18) = "      "
        mstr基本(19) = "      "
        mstr基本(20) = "      "
        mstr基本(21) = "      "
        mstr基本(22) = "      "
        mstr基本(23) = "      "
        mstr基本(24) = "      "
        mstr基本(25) = "      "

        mstr明細(1) = "_KURI"
        mstr明細(2) = "_SIIRE"
        mstr明細(3) = "_HENPIN"
        mstr明細(4) = "_TAX"
        mstr明細(5) = "_SONOTA"
        mstr明細(6) = "_HARAI"
        mstr明細(7) = "_URI"
        mstr明細(8) = "_NYUKIN"
        mstr明細(9) = "_KOSU"
        mstr明細(10) = "_GYO"
        mstr明細(11) = "_BUMON"
        mstr明細(12) = "_JAN"
        mstr明細(13) = "_GSIIRE"
        mstr明細(14) = "_GHENPIN"
        mstr明細(15) = "_OUTDKEI"
        mstr明細(16) = "_BIKOU"
        mstr明細(17) = "_BIKOU1"
        mstr明細(18) = "_UKINS"
        mstr明細(19) = "_SIIRECD"
        mstr明細(20) = "_KARINYUKIN"
        mstr明細(21) = "_TAXKUBN"
        mstr明細(22) = "_UKIN"
        mstr明細(23) = "_HENPIN_ZEINUKI"
        mstr明細(24) = "_URI_ZEINUKI"
        mstr明細(25) = "_TAISYOU_D"
        mstr明細(26) = "_TAISYOU_S"
        mstr明細(27) = "_TAISYOU_H"
        mstr明細(28) = "_TKKEI"
        mstr明細(29) = "_UKIN_IS"
        mstr明細(30) = "_UKINS_IS"
        mstr明細(31) = "_NEBK"
        mstr明細(32) = "_NEBKS"
        mstr明細(33) = "_URKEI_IS"
        mstr明細(34) = "_URKEIS_IS"

        mstr取得(1) = "K_KURI"
        mstr取得(2) = "K_ZZAN"
        mstr取得(3) = "K_MEISAI"
        mstr取得(4) = "K_SITZM"
        mstr取得(5) = "       "
        mstr取得(6) = "       "
        mstr取得(7) = "       "
        mstr取得(8) = "       "
        mstr取得(9) = "       "
        mstr取得(10) = "      "
        mstr取得(11) = "U_KURI"
        mstr取得(12) = "U_ZZAN"
        mstr取得(13) = "U_MEISAI"
        mstr取得(14) = "U_URTZM"
        mstr取得(15) = "U_ZURTZM"
        mstr取得(16) = "     "
        mstr取得(17) = "     "
        mstr取得(18) = "     "
        mstr取得(19) = "     "
        mstr取得(20) = "     "
        mstr取得(21) = "     "
        mstr取得(22) = "U_TAX_SIME"
        mstr取得(23) = "U_TAX_HANI"
        mstr取得(24) = "U_SIME"
        mstr取得(25) = "U_HANI"
        mstr取得(26) = "           "
        mstr取得(27) = "     "
        mstr取得(28) = "     "
        mstr取得(29) = "     "
        mstr取得(30) = "     "
        mstr取得(31) = "KA_KURI"
        mstr取得(32) = "KA_ZZAN"
        mstr取得(33) = "KA_MEISAI"
        mstr取得(34) = "KA_SITZM"
        mstr取得(35) = "    "
        mstr取得(36) = "    "
        mstr取得(37) = "      "
        mstr取得(38) = "     "
        mstr取得(39) = "     "
        mstr取得(40) = "     "
        mstr取得(41) = "TOT1"
        mstr取得(42) = "TOT2"
        mstr取得(43) = "TOT3"
        mstr取得(44) = "TOT4"
        mstr取得(45) = "TOT5"
        mstr取得(46) = "TOT6"
        mstr取得(47) = "TOT7"
        mstr取得(48) = "TOT8"
        mstr取得(49) = "TOT9"
        mstr取得(50) = "    "
        mstr取得(51) = "UR_KURI"
        mstr取得(52) = "UR_ZZAN"
        mstr取得(53) = "UR_MEISAI"
        mstr取得(54) = "UR_URTZM"
        mstr取得(55) = "UR_ZAN_A"
        mstr取得(56) = "UR_URTZT_A"
        mstr取得(57) = "UR_URTZT_B"
        mstr取得(58) = "    "
        mstr取得(59) = "    "
        mstr取得(60) = "    "
        mstr取得(61) = "    "
        mstr取得(62) = "    "
        mstr取得(63) = "    "
        mstr取得(64) = "    "
        mstr取得(65) = "    "
        mstr取得(66) = "    "
        mstr取得(67) = "    "
        mstr取得(68) = "    "
        mstr取得(69) = "    "
        mstr取得(70) = "    "
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' The message box blocks until the user confirms. Then the cancellation is logged,
        ' gblnCancel is raised for the caller, and the form closes.
        MsgBox("処理中断が宣言されました.", MsgBoxStyle.OkOnly)
        gobjCommDB.psbログ出力("ユーザーキャンセルされました。")
        gblnCancel = True
        Me.Close()
    End Sub

    ''' <summary>
    ''' Restores every query parameter and global switch to its default before a caller sets up a
    ''' new run. gintURSyoriTenpo is the only one set to a non-zero value, 2.
    ''' </summary>
    Public Sub subPara_new()
        gbln帳合Type = False
        gblnKubn20_Out = False
        sub基本Group_new()
        sub基本Where_new()
        sub明細_new()
        sub取得_new()
        subソート_new()
        subヒント_new()
        subGroup_new()
        gblnDkubn0_Get = False
        gblnKAUTKAN_Date_OFF = False
        gblnKAZanGetEDateIN = False
        gblnKAZanGetSDateOut = False
        gintURSyoriTenpo = 2
        gblnGetNm = False
        gblnDkubn3_Dkubn0_Get = False
    End Sub

    Public Sub sub基本Group_new()
        Dim intI As Integer
        ' Sets the group slot of every basic item, from 1 to C_基本, to 99.
        For intI = 1 To C_基本
            gPara基本(intI).intGroup = 99
        Next
    End Sub

    Public Sub sub基本Where_new()
        Dim intI As Integer
        For intI = 1 To C_基本
            ' Clears each range filter, so no basic item restricts the query until a caller sets
            ' the flag and its From and To values.
            gPara基本(intI).blnWhereFlag = False
            gPara基本(intI).lngFrom = 0
            gPara基本(intI).lngTo = 0
        Next
    End Sub

    Public Sub sub明細_new()
        Dim intI As Integer
        For intI = 1 To C_明細
            gPara明細(intI).blnGetFlag = False
        Next
    End Sub

    Public Sub sub取得_new()
        Dim intI As Integer
        For intI = 1 To C_取得
            ' Switches off each retrieval item and sets its nine intTotal41 to intTotal49 fields
            ' to zero.
            gPara取得(intI).blnGetFlag = False
            gPara取得(intI).intTotal41 = 0
            gPara取得(intI).intTotal42 = 0
            gPara取得(intI).intTotal43 = 0
            gPara取得(intI).intTotal44 = 0
            gPara取得(intI).intTotal45 = 0
            gPara取得(intI).intTotal46 = 0
            gPara取得(intI).intTotal47 = 0
            gPara取得(intI).intTotal48 = 0
            gPara取得(intI).intTotal49 = 0
        Next
    End Sub

    Public Sub subソート_new()
        Dim intI As Integer
        For intI = 1 To C_ソート
            gParaソート(intI).blnSort_Flag = False
            ' With every sort flag False, subDtb_Key adds no explicit sort names, and the order
            ' depends only on the group keys.
            gParaソート(intI).strSort_Name = ""
            gParaソート(intI).intSort_Type = 0
        Next
    End Sub

    Public Sub subヒント_new()
        Dim intI As Integer
        For intI = 1 To C_ヒント
            gParaヒント(intI).strHinto = ""
        Next
    End Sub

    Public Sub subGroup_new()
        Dim intI As Integer
        ' Clears mintGroup slots 1 to 10 only. mintGROUP_Max = -1 marks that no group key is in
        ' use, so subDtb_Key's loops from 0 do not run.
        For intI = 1 To 10
            mintGroup(intI) = 0
        Next
        mintGROUP_Max = -1
    End Sub

    Private Sub sub顧客CCD_TO_CD()
        Dim lngFrom As Long
        Dim lngTo As Long

        ' Item 4 carries the customer range as entered codes. When its filter is active, both ends
        ' are replaced by the internal CD found through fncGetByCCD, so later filters compare
        ' against CD.
        With gPara基本(4)
            If .blnWhereFlag Then
                lngFrom = .lngFrom
                lngTo = .lngTo
                With mobjKMF
                    .mintKaisya = gintIni会社
                    ' The customer record is cleared before each lookup, so the To value cannot
                    ' reuse the record left by the From lookup.
                    .sub顧客_Clear_All()
                    .fncGetByCCD(lngFrom)
                    lngFrom = .mudtKMF(0).mlngCD
                    .sub顧客_Clear_All()
                    .fncGetByCCD(lngTo)
                    lngTo = .mudtKMF(0).mlngCD
                End With
                .lngFrom = lngFrom
                .lngTo = lngTo
            End If
        End With
    End Sub

    Private Sub subDataTable_Name()
        ' Builds the columns in order: key columns first, then item columns, then total columns.
        subDtb_Key()
        subDtb_Item()
        subDtb_Total()
    End Sub

    Private Sub subDtb_Key()
        Dim intI As Integer
        Dim intG As Integer
        ' The array is sized by mintGROUP_Max. With -1 it has zero length, and the primary key set
        ' below is then empty.
        Dim colKey(mintGROUP_Max) As DataColumn

        ' Each flagged sort name is followed by " ,  ", with " DESC " inserted when intSort_Type
        ' is 1. The group keys are then appended, separated by commas. For example, GDATE
        ' descending with groups 2 and 3 gives "GDATE DESC  ,  GTENPO,GSIIRE".
        strSORT = ""
        For intI = 1 To C_ソート
            If gParaソート(intI).blnSort_Flag Then
                strSORT = strSORT & gParaソート(intI).strSort_Name
                If gParaソート(intI).intSort_Type = 1 Then
                    strSORT = strSORT & " DESC "
                End If
                strSORT = strSORT & " ,  "
            End If
        Next

        For intI = 0 To mintGROUP_Max
            intG = mintGroup(intI)
            ' mintGroup values index into mstr基本, so a group value of 2 adds a Long column named
            ' GTENPO that defaults to 0.
            colKey(intI) = mdtb明細.Columns.Add(mstr基本(intG), GetType(Long))
            mdtb明細.Columns(mstr基本(intG)).DefaultValue = 0
            If intI = 0 Then
                strSORT = strSORT & mstr基本(intG)
            Else
                strSORT = strSORT & "," & mstr基本(intG)
            End If
        Next
        ' With no group keys the last sort name still ends in its separator.
        strSORT = strSORT.TrimEnd(" "c, ","c)
        ' The group columns form the primary key, so adding a second row with the same key
        ' combination raises a constraint error, and each key combination holds one row.
        mdtb明細.PrimaryKey = colKey
    End Sub

    Private Sub subDtb_Item()
        Dim intI As Integer

        ' Creates one column for every pairing of an enabled retrieval prefix with an enabled
        ' detail suffix. Suffixes 1 to 15 and 18 to C_明細 become Decimal columns defaulting to 0,
        ' and suffixes 16 and 17 become String columns defaulting to "".
        For intI = 1 To C_取得
            If gPara取得(intI).blnGetFlag Then
                Dim intJ As Integer
                Dim strColName As String

                For intJ = 1 To 15
                    If gPara明細(intJ).blnGetFlag Then
                        strColName = mstr取得(intI) & mstr明細(intJ)
                        mdtb明細.Columns.Add(strColName, GetType(Decimal))
                        mdtb明細.Columns(strColName).DefaultValue = 0
                        ' An empty Expression keeps the column as a stored value and not a
                        ' computed one, for prefixes above 40.
                        If intI > 40 Then
                            mdtb明細.Columns(strColName).Expression = ""
                        End If
                    End If
                Next

                For intJ = 18 To C_明細
                    If gPara明細(intJ).blnGetFlag Then
                        strColName = mstr取得(intI) & mstr明細(intJ)
                        mdtb明細.Columns.Add(strColName, GetType(Decimal))
                        mdtb明細.Columns(strColName).DefaultValue = 0
                        If intI > 40 Then
                            mdtb明細.Columns(strColName).Expression = ""
                        End If
                    End If
                Next

                ' The two text suffixes are added after all numeric suffixes, so within each
                ' prefix the string columns come last.
                For intJ = 16 To 17
                    If gPara明細(intJ).blnGetFlag Then
                        strColName = mstr取得(intI) & mstr明細(intJ)
                        mdtb明細.Columns.Add(strColName, GetType(String))
                        mdtb明細.Columns(strColName).DefaultValue = ""
                        If intI > 40 Then
                            mdtb明細.Columns(strColName).Expression = ""
                        End If
                    End If
                Next
            End If
        Next
    End Sub

End Class
