' Builds Oracle SELECT statements for payable and receivable balances and slip totals, then runs
' them and collects the rows in one DataTable. Each builder resets the shared string pieces
' mstrSQL_Head, _Item, _From, _Where and _Group, fills them through helper subs in a fixed order,
' and joins them into mstrSQL. subMain_Syori works out the GROUP BY order first, then calls one
' builder per selected retrieval number and passes the result to fncDATA_Get, which appends the
' rows to mdtb明細. The write helpers run mstrSQL or a given statement inside the shared mtrnOracle
' transaction and roll it back on failure.
Option Strict Off
Option Explicit On
Imports clsCommDB
Imports Oracle.DataAccess.Client
Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form

 '---------------------------------------------------------------------------------
    '   機能：データ取得SQL作成(繰越残高取込み -A) , Pso_Read_Exec関連
    '   引数：
    '       int取得　：　let m_intアイテム(int取得)
    '---------------------------------------------------------------------------------
    Private Sub subKA残高_アイテム(ByVal int取得 As Integer)
        Dim i As Integer
        Dim str取得項目名 As String

        ' The column alias for each summed item is this prefix followed by mstr明細(i), so the same
        ' detail item gets a distinct column name for each retrieval number.
        str取得項目名 = mstr取得(int取得)

        ' Only detail items whose blnGetFlag is set add a column. Every fragment starts with a
        ' comma, so mstrSQL_Item must be appended after a head that already lists at least one
        ' column.
        For i = 1 To C_明細
            ' Cases 5 and 7 to 14 append nothing, so a flagged item with one of those numbers adds
            ' no column.
            If gPara明細(i).blnGetFlag Then
                Select Case i
                    '----------------------------------------------------------------------------------------------------------------
                    Case 1
                        ' gblnBudumi picks the column set: TSKKEIN/TAXSKKIN when set,
                        ' TKKEIN/TAXKKIN otherwise. DECODE gives 0 for any other KUBN, so each SUM
                        ' counts only the rows of its own code.
                        If gblnBudumi Then
                            ' This total equals case 2 plus case 3 plus case 4 minus case 6.
                            ' Amount and tax are added for KUBN 1 to 3, only tax for 20 and 29,
                            ' only amount for 21 and 23, and SKEI is subtracted for 30 to 39.
                            ' Example: a KUBN 1 row with amount 1000 and tax 80 and a KUBN 31 row
                            ' with SKEI 500 give 1000 + 80 - 500 = 580.
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0)) "

                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) "

                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & str取得項目名 & mstr明細(i)
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0)) "

                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) "

                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & str取得項目名 & mstr明細(i)
                        End If

                    '----------------------------------------------------------------------------------------------------------------
                    Case 2

                        If gblnBudumi Then
                            ' Amount only, for KUBN 1 and 21, with tax excluded.
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0)) AS " & str取得項目名 & mstr明細(i)
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0)) AS " & str取得項目名 & mstr明細(i)
                        End If

                    Case 3

                        If gblnBudumi Then
                            ' Amount only, for KUBN 2, 23 and 3.
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN ,0 ),0)) AS " & str取得項目名 & mstr明細(i)
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN ,0 ),0)) AS " & str取得項目名 & mstr明細(i)
                        End If

                    '----------------------------------------------------------------------------------------------------------------
                    Case 4
                        If gblnBudumi Then
                            ' Tax only, for KUBN 1, 2, 3, 20 and 29, which are the same codes
                            ' whose tax case 1 adds.
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0)) AS " & str取得項目名 & mstr明細(i)
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0)) AS " & str取得項目名 & mstr明細(i)
                        End If

                    '----------------------------------------------------------------------------------------------------------------
                    Case 5
                    '----------------------------------------------------------------------------------------------------------------
                    Case 6
                        ' SKEI for KUBN 30 to 39 as a positive total, the amount case 1 subtracts.
                        ' It does not depend on gblnBudumi.
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & str取得項目名 & mstr明細(i)

                    '----------------------------------------------------------------------------------------------------------------
                    Case 7
                    Case 8
                    Case 9
                    Case 10
                    Case 11

                    Case 12
                    Case 13
                    Case 14
                        '----------------------------------------------------------------------------------------------------------------
                        '消費税対象額　総売上額 ＝ 税対象額 ＋ 売上対象外額 ＋ 非課税売上額
                    Case 15
                        ' Taxable base for KUBN 1 to 3, using the _SK column when gblnBudumi is
                        ' set and the _K column otherwise.
                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) AS " & str取得項目名 & mstr明細(i)
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) AS " & str取得項目名 & mstr明細(i)
                        End If

                End Select

            End If
        Next i

    End Sub
    ''' <summary>
    ''' The steps must run in this order: clear the table flags, add the KAURKAN join, add the group
    ''' columns, then append the item columns. The last step depends on the head and group text
    ''' already being in place.
    ''' </summary>
    Private Sub subKA繰越残高を取得(ByVal int取得 As Integer)

        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        ' Hint slot 7 is placed directly after SELECT, before any column.
        mstrSQL_Head = mstrSQL_Head & gParaヒント(7).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  SITZT A "
        ' The company number is placed in the text as a literal, not as a bind parameter.
        mstrSQL_Where = " WHERE " & gintIni会社 & " = A.KAISYA " '会社
        mstrSQL_Where = mstrSQL_Where & "  AND 0 = A.DELDATE "
        ' Only rows with KUBN 0 are read for this retrieval.
        mstrSQL_Where = mstrSQL_Where & "  AND 0 = A.KUBN "
        mstrSQL_Group = ""
        Call subTable_Chk_Clear()
        Call subKA繰越KAURKAN_ADD()
        Call subKA買掛_基本()
        Call sub買掛繰越_アイテム(int取得)
        ' The head (SELECT, hint and group columns) must come first, because every item fragment
        ' begins with a comma.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
    '【買掛繰越】繰越結果明細TABLE：KARKAN
    Private Sub subKA繰越KAURKAN_ADD()
        '店舗
        '問屋

        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZSIIRE ,Y.TTENPO as ZTTENPO , Y.SIMEDATE as ZSIMEDATE FROM KAURKAN Y  "
        ' The inline view Z holds the KAURKAN rows of the current company, store and terminal. It
        ' supplies the supplier code, store and closing date that the outer WHERE matches against.
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        mstrSQL_From = mstrSQL_From & " ) Z"

        '新規：問屋コード / 店舗
        If gbln帳合Type = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.SIIRE "

        Else
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.CYOUAI "

        End If

        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "

        ' By default each SITZT row must fall on the closing date stored in Z. With
        ' gblnKAUTKAN_Date_OFF set, the date comes from the lower bound of basic item 1 instead.
        If gblnKAUTKAN_Date_OFF = False Then
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZSIMEDATE = A.DDATE "
        Else
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngFrom & " = A.DDATE "
        End If

    End Sub
    '【買掛繰越】買掛・繰越残高TABLE：SITZT
    Private Sub subKA買掛_基本()
        ' Walks the group positions 0 to mintGROUP_Max. mintGroup maps each position to a basic
        ' item number, and each item adds its column to both the SELECT head and GROUP BY.
        ' Example: mintGroup(0)=2 and mintGroup(1)=3 give "NVL(Z.ZTTENPO,0) AS …, NVL(Z.ZSIIRE,0)
        ' AS …" and "GROUP BY Z.ZTTENPO , Z.ZSIIRE".
        Dim lngPos As Integer
        Dim lngItemPos As Integer

        For lngPos = 0 To mintGROUP_Max
            lngItemPos = mintGroup(lngPos)

            '２項目目以降は、カンマの追加
            If lngPos = 0 Then
                mstrSQL_Group = mstrSQL_Group & " GROUP BY  "
            Else
                ' Items 4, 11 and any number above C_顧客 add no column, so the comma is skipped for
                ' them. This keeps the head and GROUP BY lists from getting empty entries.
                If lngItemPos = 4 Or lngItemPos = 11 Or lngItemPos > C_顧客 Then
                Else
                    mstrSQL_Head = mstrSQL_Head & " , "
                    mstrSQL_Group = mstrSQL_Group & " , "
                End If
            End If

            Select Case lngItemPos
                Case 1
                    ' NVL turns a NULL group key into 0 in the output. GROUP BY still uses the raw
                    ' column.
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.DDATE ,0 ) AS  " & mstr基本(lngItemPos)
                    mstrSQL_Group = mstrSQL_Group & " A.DDATE "
                Case 2
                    mstrSQL_Head = mstrSQL_Head & " NVL(Z.ZTTENPO ,0 ) AS  " & mstr基本(lngItemPos)
                    mstrSQL_Group = mstrSQL_Group & " Z.ZTTENPO "
                Case 3
                    mstrSQL_Head = mstrSQL_Head & " NVL(Z.ZSIIRE,  0 ) AS " & mstr基本(lngItemPos)
                    mstrSQL_Group = mstrSQL_Group & " Z.ZSIIRE "
                Case 4
                Case 5
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.KUBN,  0 ) AS " & mstr基本(lngItemPos)
                    mstrSQL_Group = mstrSQL_Group & " A.KUBN "
                Case 6
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.DENP,  0 ) AS " & mstr基本(lngItemPos)
                    mstrSQL_Group = mstrSQL_Group & " A.DENP "
                Case 7
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.SEQ ,  0 ) AS " & mstr基本(lngItemPos)
                    mstrSQL_Group = mstrSQL_Group & " A.SEQ "
                Case 8
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.DKUBN ,  0 ) AS " & mstr基本(lngItemPos)
                    mstrSQL_Group = mstrSQL_Group & " A.DKUBN "
                Case 9
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.REGNO ,  0 ) AS " & mstr基本(lngItemPos)
                    mstrSQL_Group = mstrSQL_Group & " A.REGNO "
                Case 10
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.GYO   ,  0 ) AS " & mstr基本(lngItemPos)
                    mstrSQL_Group = mstrSQL_Group & " A.GYO   "
                Case 11

                Case C_顧客
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.CYOUAI,  0 ) AS " & mstr基本(lngItemPos)
                    mstrSQL_Group = mstrSQL_Group & " A.CYOUAI"
                Case Else
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Adds a store filter (item 2) only. Every other flagged basic item reaches an empty case and
    ''' adds no condition.
    ''' </summary>
    Private Sub subKA繰越_Where()
        Dim lngI As Integer

        For lngI = 1 To C_基本

            With gPara基本(lngI)

                If .blnWhereFlag Then

                    Select Case lngI
                        Case 11
                        Case C_顧客
                        Case 1
                        Case 2 '店舗コード
                            ' When From equals To the filter is an equality. The range 0 to 99999
                            ' or more is treated as all stores and adds no condition. Any other
                            ' range becomes BETWEEN.
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
                            Else
                                '20131119　To OVER Fix
                                If .lngFrom = 0 And .lngTo >= 99999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO " & " BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If
                        Case 3
                        Case 4
                        Case 5
                        Case 6
                        Case 7
                        Case 8
                        Case 9
                        Case 10

                    End Select

                End If

            End With
        Next

    End Sub

    ''' <summary>
    ''' subGROUP_Get must run first, because every builder reads mintGroup and mintGROUP_Max to lay
    ''' out its group columns.
    ''' </summary>
    Private Sub subMain_Syori()
        Dim i As Integer

        Call subGROUP_Get()
        Call subDataTable_Name()

        ' The progress bar runs over retrieval numbers 1 to C_取得. Its value is set to the number
        ' being processed.
        pbrsyori.Maximum = C_取得

        For i = 1 To C_取得

            ' Numbers 41 to 49 are skipped entirely, including the cancel check below.
            If i > 40 And i < 50 Then '2014127
            Else
                If gPara取得(i).blnGetFlag Then

                    pbrsyori.Value = i
                    ' DoEvents lets the form handle pending events, such as a click on the cancel
                    ' button, between statements.
                    Application.DoEvents()
                    btnCancel.Text = "中　止 " & Format(i, "(#0)")
                    Call btnCancel.Refresh()

                    ' The retrieval number chooses the builder, which leaves the finished
                    ' statement in mstrSQL for fncDATA_Get.
                    Select Case i

                        Case 1
                            Call sub買掛の繰越残高を取得(i)

                        Case 2
                            Call sub買掛の買掛残高を取得(i)

                        Case 3
                            Call sub買掛の伝票合計を取得(i)
                        Case 4
                            Call sub買掛の伝票明細を取得(i)

                        Case 11
                            Call sub売掛の繰越残高を取得(i)

                        Case 12
                            Call sub売掛の売掛残高を取得(i)

                        Case 13
                            Call sub売掛の伝票合計を取得(i)

                        Case 14
                            Call sub売掛の伝票明細を取得(i)

                        Case 15
                            Call sub売掛前残高分の伝票明細を取得(i)

                        Case 22
                            Call sub消費税残高を取得(i)

                        Case 23
                            Call sub消費税伝票合計を取得(i)

                        Case 24
                            Call sub対象額残高を取得(i)

                        Case 25
                            Call sub対象額伝票合計を取得(i)

                        Case 31
                            Call subKA繰越残高を取得(i)

                        Case 32
                            Call subKA買掛残高を取得(i)

                        Case 33
                            Call subKA伝票合計を取得(i)

                        Case 34
                            Call subKA伝票明細を取得(i)

                        Case 51
                            Call subUR繰越残高を取得(i)

                        Case 52
                            Call subUR売掛残高を取得(i)

                        Case 53
                            Call subUR伝票合計を取得(i)

                        Case 54
                            Call subUR伝票明細を取得(i)

                        Case 55
                            Call subUR繰越残高_Aを取得(i)
                        Case 56
                            Call subUR伝票合計_Aを取得(i)
                        Case 57
                            Call subUR伝票合計_Bを取得(i)

                    End Select

                    'データの取得
                    Call fncDATA_Get()
                End If

                ' gblnCancel is also set by fncDATA_Get when a query fails, so an error stops the
                ' remaining retrievals.
                If gblnCancel = True Then Exit For

            End If

        Next i

    End Sub

    ''' <summary>
    ''' Basic items with intGroup 99 are not grouped. For the others, intGroup is their position in
    ''' the group list. Example: item 2 with intGroup 0 and item 3 with intGroup 1 give
    ''' mintGroup(0)=2, mintGroup(1)=3 and mintGROUP_Max=1. If two items share a position, the later
    ''' item number overwrites the earlier one.
    ''' </summary>
    Private Sub subGROUP_Get()
        Dim lngLoopCount As Integer

        ' -1 means no grouping, so the group loop in the builders does not run.
        mintGROUP_Max = -1

        For lngLoopCount = 1 To C_基本

            With gPara基本(lngLoopCount)

                If .intGroup <> 99 Then

                    mintGroup(.intGroup) = lngLoopCount

                    If .intGroup > mintGROUP_Max Then
                        mintGROUP_Max = .intGroup

                    End If

                End If

            End With

        Next

    End Sub

    ''--（部門）テーブル追加
    Private Sub subBUMON_Add()

        ' Outer joins ((+)) keep the A rows even when no matching BUMON row exists. blnTable(1)
        ' records that alias B is now in the FROM list.
        mstrSQL_From = mstrSQL_From & " , BUMON B "
        mstrSQL_Where = mstrSQL_Where & "  AND  A.KAISYA = B.KAISYA(+) "
        mstrSQL_Where = mstrSQL_Where & "  AND  A.BUMON = B.CD(+) "
        blnTable(1) = True
    End Sub
    ''--（部分類）テーブル追加
    Private Sub subBUNRI_Add()

        mstrSQL_From = mstrSQL_From & " , BUNRI C "
        ' Joins C through alias B, so it relies on alias B already being BUMON.
        mstrSQL_Where = mstrSQL_Where & "  AND  B.KAISYA = C.KAISYA(+) "
        mstrSQL_Where = mstrSQL_Where & "  AND  B.GRUP  = C.CD(+) "
        blnTable(2) = True
    End Sub
    ''--（商品）テーブル追加
    Private Sub subSYOHN_Add()


        ' The product join matches on company, store and JAN code, all as outer joins.
        mstrSQL_From = mstrSQL_From & " , SYOHN D "
        mstrSQL_Where = mstrSQL_Where & "  AND  A.KAISYA = D.KAISYA(+) "
        mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = D.TENPO(+) "
        mstrSQL_Where = mstrSQL_Where & "  AND  A.JAN = D.CD(+) "
        blnTable(3) = True
    End Sub
    ''--（時間帯）テーブル追加
    Private Sub subTimeZone_Add()


        ' The inline view F holds the SNAME rows with MAIN = 5 for the current company, with NULL
        ' values turned into 0. Only a FROM entry is added here, no WHERE condition.
        mstrSQL_From = mstrSQL_From & " ,( SELECT  NVL(E.SUB   ,0)   AS ESUB , NVL(E.VALUE1  ,0 ) AS EVALUE1 "
        mstrSQL_From = mstrSQL_From & "           ,NVL(E.VALUE2  ,0) AS EVALUE2 "
        mstrSQL_From = mstrSQL_From & "  FROM SNAME E "
        mstrSQL_From = mstrSQL_From & " WHERE E.KAISYA = " & gintIni会社 & " AND E.MAIN = 5 ) F "
        blnTable(4) = True
    End Sub
    ''--（KMF仕入先）テーブル追加
    Private Sub subKMF_Add()

        ' Outer-joins KMF on company and the CCD code, then marks table 5 as added.
        mstrSQL_From = mstrSQL_From & " , KMF G "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KAISYA = G.KAISYA(+) "
        mstrSQL_Where = mstrSQL_Where & "  AND A.CCD = G.CCD(+) "
        blnTable(5) = True
    End Sub
    '---------------------------------------------------------------------------------
    '   備考：
    '         blnTable(i) ＝　追加判断
    '---------------------------------------------------------------------------------
    Private Sub subTable_Chk_Clear()
        ' Clears every table-added flag, 1 to C_ヒント, so a new statement starts with none of the
        ' optional joins recorded.
        Dim i As Integer

        For i = 1 To C_ヒント
            blnTable(i) = False
        Next

    End Sub
    '---------------------------------------------------------------------------------
    '   機能：データ取得/
    '   引数：なし
    '   戻値：取得されたレコードの数
    '---------------------------------------------------------------------------------
    Private Function fncDATA_Get() As Integer

        ' Runs mstrSQL and loads the reader into mdtb明細 with PreserveChanges, so rows from earlier
        ' retrievals stay in the table. The return value is therefore the table's total row count,
        ' not the number of rows this query returned.
        Try

            With gcmdMate

                ' The shared command object is reused; only its text and connection are set here.
                .CommandText = mstrSQL
                .Connection = gcnnMate

            End With
            mdrdMate = gcmdMate.ExecuteReader


            Call mdtb明細.Load(mdrdMate, LoadOption.PreserveChanges)
            fncDATA_Get = mdtb明細.Rows.Count

        Catch ex As Exception

            ' On failure the reader is closed, the SQL is logged, loading stops via gblnCancel, and
            ' -1 is returned.
            mdrdMate?.Close()
            ' The log records the SQL text that failed.
            Call gobjCommDB.psbログ出力ERR("," & gstrPGMID, mstrSQL, Nothing)
            gblnCancel = True
            ' The row counter is reset as well, so callers see no rows after a failure.
            gintRowCo = 0
            fncDATA_Get = -1
            Exit Function

        End Try

        ' The reader is closed only on the success path here; the catch block closes it itself and
        ' exits early.
        Call mdrdMate.Close()

    End Function
    '---------------------------------------------------------------------------------
    '   機能：データ取得/
    '   引数：なし
    '   戻値：True :正常終了
    '        ：False:異常終了
    '---------------------------------------------------------------------------------
    Private Function fncSQL_Read_Exec() As Boolean

        ' Leaves the open reader in mdrdMate for the caller to read and close. The result is False
        ' only if ExecuteReader throws.
        fncSQL_Read_Exec = True
        Try

            With gcmdMate

                .CommandText = mstrSQL
                .Connection = gcnnMate

            End With
            mdrdMate = gcmdMate.ExecuteReader


        Catch ex As Exception

            Call gobjCommDB.psbログ出力ERR("," & gstrPGMID, mstrSQL, Nothing)
            fncSQL_Read_Exec = False

        End Try

    End Function

    Public Function FncSQL_Write_Exec() As Boolean
        Try
            ' The statement is bound to the shared transaction mtrnOracle, which must already be
            ' open. Committing is left to the caller.
            gcmdMate.Transaction = mtrnOracle

            With gcmdMate
                .CommandType = CommandType.Text
                .Connection = gcnnMate
                .CommandText = mstrSQL
            End With

            ' ExecuteNonQuery ignores the affected row count here, so a statement that changes no
            ' rows still returns True.
            gcmdMate.ExecuteNonQuery()

            FncSQL_Write_Exec = True

        Catch ex As Exception

            ' Rollback undoes everything done so far in mtrnOracle, not only this statement.
            mtrnOracle.Rollback()

            Call gobjCommDB.psbログ出力ERR("," & gstrPGMID, mstrSQL, Nothing)
            FncSQL_Write_Exec = False
            Exit Function

        End Try

    End Function

    ''' <summary>
    ''' Runs strSQL as an array-bound statement. ArrayBindCount is gintMax, so every parameter
    ''' already on mcmdMATE must hold gintMax values, and one call processes all gintMax rows.
    ''' </summary>
    Public Function FncSQL_write_Exec_No(ByVal mcmdMATE As OracleCommand, ByVal strSQL As String) As Boolean

        Try
            'ORACLE コマンド設定
            With mcmdMATE
                .CommandType = CommandType.Text
                .CommandText = strSQL
                .Connection = gcnnMate
                .ArrayBindCount = gintMax
            End With

            'トランザクション設定
            mcmdMATE.Transaction = mtrnOracle

            'ORACLE コマンド実行
            mcmdMATE.ExecuteNonQuery()

            FncSQL_write_Exec_No = True

        Catch ex As Exception

            'ロールバック
            mtrnOracle.Rollback()

            'ログ出力
            If gblnAutoRun = False Then
                Call gobjCommDB.psbログ出力ERR(gstrPGMID, strSQL, Nothing)
            Else
                Call gobjCommDB.psbログ出力ERR_LOG(gstrPGMID, strSQL, Nothing)

            End If
            FncSQL_write_Exec_No = False
            Exit Function

        End Try

    End Function

    ''' <summary>
    ''' Builds the receivable slip-total query from URTZT with an outer join to KMF for the customer
    ''' name. Hint slot 5 is used here.
    ''' </summary>
    Private Sub subUR伝票合計を取得(ByVal int取得 As Integer)

        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
        mstrSQL_Item = ""

        '表は事前(READ DATA今のクエリ)に選択した
        'クエリを連結するスプリント
        mstrSQL_From = " FROM  URTZT A , KMF B "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        ' The slip kind filter covers 3 and 30 to 40. With gblnDkubn0_Get set, kind 0 rows are
        ' included too.
        If gblnDkubn0_Get = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 3,30,31,32,33,34,35,36,37,38,39,40 )"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 0,3,30,31,32,33,34,35,36,37,38,39,40 )"
        End If
        mstrSQL_Where = mstrSQL_Where & "  AND  " & gintIni会社 & " = B.KAISYA(+)"
        ' This condition uses alias Z, which is not in the FROM text set above. The statement only
        ' parses once a later step in this method adds a source named Z.
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZCD    = B.CCD(+)"
        mstrSQL_Group = ""

        Call subTable_Chk_Clear()
        Call subUR合計KAURKAN_ADD()

        Call subUR売掛_基本()
        Call subUR合計_アイテム(int取得)

        ' Name and kana are wrapped in MIN because they are not GROUP BY columns. A missing KMF
        ' row shows as a single space.
        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.NM   ,' ')) AS   KYAKUNM "
        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.KANA ,' ')) AS   KYAKUKANA "

        Call subUR合計_Where()
        ' The item text, including the name columns, comes after the head, and the WHERE text is
        ' complete before the pieces are joined.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
End Class
