' Builds Oracle-style SQL text for a payables statement, and sets up DataTable expressions that
' add and subtract the fetched amounts into totals. Three builders assemble mstrSQL from the
' shared fragment fields: subKA伝票合計を取得 builds grouped sums over SITZT, subKA伝票明細を取得 builds per-row
' values from SITZM, and subKA買掛残高を取得 builds balance sums over SITZT. Each builder first resets
' the fragments. It then calls, in a fixed order, a helper that adds a KAURKAN join, sub買掛_基本, a
' column helper and subKA繰越_Where, and concatenates the result last. subDtb_Total reads mdtb明細,
' whose column names combine mstr取得 and mstr明細 in the same way as the SQL column aliases.
Option Strict Off
Option Explicit On


Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form

    '##################################################################################################################
    Public gbln帳合Type As Boolean                                                   ' KAURKAN 得意先移管対応

    ''' <summary>
    ''' When True, KUBN 20 is dropped from the KUBN IN lists of both SITZT builders. Any DECODE term
    ''' on KUBN 20 then sums to 0.
    ''' </summary>
    Public gblnKubn20_Out As Boolean                                                 ' 振込手数料-科目表示あり

    ''' <summary>
    ''' A value of 1 makes the SYOHN join in subKA伝票明細を取得 match on TENPO 0 rather than on the row's
    ''' own TENPO. Any other value uses the row's TENPO.
    ''' </summary>
    Public gintSyohnTenpoLock As Integer                                             ' 独立採番している場合の対応

    ' 明細　バインド用
    Private Const C_取得 As Integer = 70            '合計項目数 0～69 取得１～取得６
    ''' <summary>
    ''' The shown loops run from 1 to C_取得 and from 1 to C_明細, so array index 0 is never visited
    ''' here.
    ''' </summary>
    Private Const C_明細 As Integer = 34            'E 明細項目数 0～34

    '##################################################################################################################
    Public gintIni会社 As Integer
    ''' <summary>
    ''' These three values go into the SQL as plain numeric literals. 会社 filters A.KAISYA and
    ''' KAURKAN, while 店舗 and 端末 filter only the KAURKAN inline view.
    ''' </summary>
    Public gintIni店舗 As Integer
    Public gintIni端末 As Integer

    ''' <summary>
    ''' Column names are mstr取得(i) &amp; mstr明細(p). subDtb_Total looks columns up by that name, so
    ''' every enabled combination must already exist before it runs, or the lookup returns Nothing.
    ''' </summary>
    Private mdtb明細 As DataTable

    ''' <summary>
    ''' Holds the finished query. Each builder clears it and then assigns it once, from the
    ''' fragments, as its last step.
    ''' </summary>
    Private mstrSQL As String

    ''' <summary>
    ''' Each builder sets these fragments, and the helpers it calls append to them. The helper order
    ''' therefore fixes the order of columns, joins and conditions in the text.
    ''' </summary>
    Private mstrSQL_Head As String                                                  '2009/11/27
    Private mstrSQL_Item As String
    Private mstrSQL_From As String                                                  '2009/11/27
    Private mstrSQL_Where As String                                                 '2009/01/23
    ''' <summary>
    ''' All three builders reset this to "". Only the two SITZT builders put it into mstrSQL; the
    ''' SITZM detail query leaves it out.
    ''' </summary>
    Private mstrSQL_Group As String

    '############################################################################################################
    Private Sub subDtb_Total()
        Dim intCt As Integer
        Dim intP As Integer
        Dim strField As String                                                      '合計式を得る UPER
        Dim strWork As String                                                       '合計式を得る UPER

        ' Builds a DataColumn expression for each enabled Decimal detail column (1 to C_明細 less the
        ' String details 16 and 17) of totals 41 to 49. Where
        ' another 取得 index has intTotalNN 1, its same detail column is added; any other non-zero
        ' value subtracts it; 0 leaves it out. Example: intTotal41 of 1 on index 2 and 2 on index
        ' 5 turns expression E into E+<取得2><明細p>-<取得5><明細p>.
        For intCt = 41 To 49
            ' Totals whose flag is off keep their original expression untouched.
            If gPara取得(intCt).blnGetFlag Then
                For intP = 1 To C_明細
                    ' Details 16 and 17 are skipped. Detail 16 is fetched as MEMO text, which
                    ' cannot take part in + or - arithmetic.
                    If gPara明細(intP).blnGetFlag And (intP < 16 Or intP > 17) Then
                        Dim strColName As String
                        strColName = mstr取得(intCt) & mstr明細(intP)
                        ' The new terms are appended to the column's current expression. Running
                        ' this again on the same table would append every term a second time.
                        strField = mdtb明細.Columns(strColName).Expression

                        ' Every source index from 1 to C_取得 is checked for a non-zero intTotalNN
                        ' weight for the total being built.
                        For intIx As Integer = 1 To C_取得
                            ' Source indexes 40 to 49 are never added. A total therefore never
                            ' refers to itself or to another total in that range, which keeps the
                            ' expressions free of chains and cycles.
                            If (intIx < 40 Or intIx > 49) Then
                                ' The nine branches are the same except for which intTotalNN field
                                ' they read. A tenth total would need its own branch and its own
                                ' field.
                                Select Case intCt
                                    Case 41
                                        If gPara取得(intIx).intTotal41 <> 0 Then
                                            strWork = mstr取得(intIx) & mstr明細(intP)
                                            If gPara取得(intIx).intTotal41 = 1 Then
                                                strField = strField & "+" & strWork
                                            Else
                                                strField = strField & "-" & strWork
                                            End If
                                            ' The expression is reassigned after each added term,
                                            ' so DataColumn re-parses it each time. An unknown
                                            ' column name fails at this assignment.
                                            mdtb明細.Columns(strColName).Expression = strField
                                        End If
                                    Case 42
                                        If gPara取得(intIx).intTotal42 <> 0 Then
                                            strWork = mstr取得(intIx) & mstr明細(intP)
                                            If gPara取得(intIx).intTotal42 = 1 Then
                                                strField = strField & "+" & strWork
                                            Else
                                                strField = strField & "-" & strWork
                                            End If
                                            mdtb明細.Columns(strColName).Expression = strField
                                        End If
                                    Case 43
                                        If gPara取得(intIx).intTotal43 <> 0 Then
                                            strWork = mstr取得(intIx) & mstr明細(intP)
                                            If gPara取得(intIx).intTotal43 = 1 Then
                                                strField = strField & "+" & strWork
                                            Else
                                                strField = strField & "-" & strWork
                                            End If
                                            mdtb明細.Columns(strColName).Expression = strField
                                        End If
                                    Case 44
                                        If gPara取得(intIx).intTotal44 <> 0 Then
                                            strWork = mstr取得(intIx) & mstr明細(intP)
                                            If gPara取得(intIx).intTotal44 = 1 Then
                                                strField = strField & "+" & strWork
                                            Else
                                                strField = strField & "-" & strWork
                                            End If
                                            mdtb明細.Columns(strColName).Expression = strField
                                        End If
                                    Case 45
                                        If gPara取得(intIx).intTotal45 <> 0 Then
                                            strWork = mstr取得(intIx) & mstr明細(intP)
                                            If gPara取得(intIx).intTotal45 = 1 Then
                                                strField = strField & "+" & strWork
                                            Else
                                                strField = strField & "-" & strWork
                                            End If
                                            mdtb明細.Columns(strColName).Expression = strField
                                        End If
                                    Case 46
                                        If gPara取得(intIx).intTotal46 <> 0 Then
                                            strWork = mstr取得(intIx) & mstr明細(intP)
                                            If gPara取得(intIx).intTotal46 = 1 Then
                                                strField = strField & "+" & strWork
                                            Else
                                                strField = strField & "-" & strWork
                                            End If
                                            mdtb明細.Columns(strColName).Expression = strField
                                        End If
                                    Case 47
                                        If gPara取得(intIx).intTotal47 <> 0 Then
                                            strWork = mstr取得(intIx) & mstr明細(intP)
                                            If gPara取得(intIx).intTotal47 = 1 Then
                                                strField = strField & "+" & strWork
                                            Else
                                                strField = strField & "-" & strWork
                                            End If
                                            mdtb明細.Columns(strColName).Expression = strField
                                        End If
                                    Case 48
                                        If gPara取得(intIx).intTotal48 <> 0 Then
                                            strWork = mstr取得(intIx) & mstr明細(intP)
                                            If gPara取得(intIx).intTotal48 = 1 Then
                                                strField = strField & "+" & strWork
                                            Else
                                                strField = strField & "-" & strWork
                                            End If
                                            mdtb明細.Columns(strColName).Expression = strField
                                        End If
                                    Case 49
                                        If gPara取得(intIx).intTotal49 <> 0 Then
                                            strWork = mstr取得(intIx) & mstr明細(intP)
                                            If gPara取得(intIx).intTotal49 = 1 Then
                                                strField = strField & "+" & strWork
                                            Else
                                                strField = strField & "-" & strWork
                                            End If
                                            ' Trace: with intTotal49 of 2 on index 3, and no other
                                            ' weights, expression E for 明細 p becomes E-<取得3><明細p>.
                                            mdtb明細.Columns(strColName).Expression = strField
                                        End If
                                End Select
                            End If
                        Next intIx
                    End If
                Next intP
            End If
        Next intCt

    End Sub

    '########################################################################################
    '　売掛・小売補正・小売残高の取得
    '########################################################################################
    Private Sub subKA伝票合計を取得(ByVal int取得 As Integer)
        '//////////////////////////////////////////////////////////////
        mstrSQL = ""

        ' The hint from gParaヒント(7) follows SELECT directly. Both SITZT builders use index 7, and
        ' the SITZM builder uses index 6.
        mstrSQL_Head = " SELECT "

        mstrSQL_Head += gParaヒント(7).strHinto

        ' Each item that subKA買掛_合計 appends starts with a comma, so the select list must already
        ' hold at least one column when it runs.
        mstrSQL_Item = ""

        ' Alias A is the name that every fragment appended below relies on.
        mstrSQL_From = " FROM  SITZT A "

        ' Only the company is filtered here. Store and terminal limits come through the KAURKAN
        ' join.
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社

        ' A zero gintUriITAK_ON admits only DELDATE 0. Any other value also admits rows with
        ' DELDATE 1109.
        If gintUriITAK_ON = 0 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

        ' This list includes KUBN 11 and 12, which feed details 13, 14, 24 and 25. The balance
        ' builder's list leaves them out.
        If gblnKubn20_Out = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,11,12,20,21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,11,12,   21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        End If

        ' Only the value 1 adds the ITAK filter; any other value admits all ITAK values.
        If gintITAK_Off = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If

        mstrSQL_Group = ""
        ' The call order matters. The join helper appends to the From and Where fragments set
        ' above, and the column and carry-over helpers add to what came before them.
        Call subTable_Chk_Clear()
        Call subKA合計KAURKAN_ADD()

        Call sub買掛_基本()

        Call subKA買掛_合計(int取得)

        Call subKA繰越_Where()

        ' The fragments are joined in SQL clause order. Anything the called helpers placed in
        ' mstrSQL_Group lands at the end.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
    '########################################################################################
    '　小計
    '########################################################################################
    Private Sub subKA合計KAURKAN_ADD()

        ' The inline view Z holds the KAURKAN rows for the current company, store and terminal,
        ' with columns renamed to Z-prefixed names. Z is joined with a comma, so the conditions
        ' appended to mstrSQL_Where below are its only join conditions.
        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZSIIRE ,Y.TTENPO as ZTTENPO ,Y.SDATE as ZSDATE ,Y.EDATE as ZEDATE " & _
                                        " FROM KAURKAN Y  "

        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社 & _
                                      "   AND Y.TENPO  = "  & gintIni店舗 & _
                                      "   AND Y.TNMTNO = "  & gintIni端末 & " ) Z"


        ' Z.ZSIIRE matches A.SIIRE when gbln帳合Type is False, and A.CYOUAI when it is True.
        If gbln帳合Type = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.SIIRE "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.CYOUAI "
        End If

        ' The store in the KAURKAN row must equal the document row's TENPO.
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO =  A.TENPO "


        ' When the flag is False, DDATE must fall within Z's SDATE to EDATE, inclusive at both
        ' ends. Otherwise the global range applies. Example: lngFrom 100 and lngTo 200 yield "AND
        ' 100 <= A.DDATE AND 200 >= A.DDATE", which keeps DDATE 100 through 200.
        If gblnKAUTKAN_Date_OFF = False Then
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZSDATE <= A.DDATE "
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZEDATE >= A.DDATE "
        Else
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngFrom & " <= A.DDATE "
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngTo & " >= A.DDATE "
        End If

    End Sub
    '########################################################################################
    '　大計
    '########################################################################################
    Private Sub subKA買掛_合計(ByVal int取得 As Integer)

        Dim intK As Integer
        Dim strBase As String

        ' Each alias is this prefix plus the detail name, the same concatenation subDtb_Total uses
        ' to find its columns.
        strBase = mstr取得(int取得)

        Dim strCol As String

        ' Only enabled details produce a column. Details 7 to 12, 17, 18, 20, 21 and 26 to 34 have
        ' no case here and add nothing, and detail 1 has an empty case.
        For intK = 1 To C_明細

            If gPara明細(intK).blnGetFlag Then

                strCol = strBase & mstr明細(intK)

                ' Each SUM(DECODE(A.KUBN,k,NVL(x,0),0)) counts x only for rows of KUBN k, with
                ' nulls taken as 0. Example for detail 2: a KUBN 1 row with 500 and a KUBN 21 row
                ' with 300 give 800, while a KUBN 2 row adds 0.
                Select Case intK
                  Case 1 : '              A.SIIRE
                  Case 2
                    '2022/06/01 インボイス対応
                    If gblnBudumi Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN ,0 ),0))  " & _
                                           "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN ,0 ),0))  " & _
                                           "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0)) AS " & strCol
                    End If
                    '2009/02/13
                  Case 3 : ' 現金部門計
                    '2022/06/01 インボイス対応
                    If gblnBudumi Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN ,0 ),0)) AS " & strCol
                    End If
                  Case 4 : '              A.TAXKKIN
                    '2022/06/01 インボイス対応
                    If gblnBudumi Then
                        ' The KUBN 20 term yields 0 when gblnKubn20_Out has already removed those
                        ' rows in the WHERE clause.
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,20,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,20,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0)) AS " & strCol
                    End If
                  Case 5 : '              A.NEBIKI
                    ' These three sums have no KUBN filter, so every row that passes the WHERE
                    ' list contributes.
                    mstrSQL_Item = mstrSQL_Item & " ,+SUM(NVL(A.NEBIKI ,0 )) " & _
                                                    "  +SUM(NVL(A.TESURYO,0 )) " & _
                                                    "  +SUM(NVL(A.SORYO  ,0 )) AS " & strCol
                  Case 6 : '              A.SIHARAIKIN(3・4を除く）　'2009/02/13 元に戻す
                    ' The KUBN codes 30 to 39 here are the same range listed in the WHERE clause,
                    ' so the WHERE clause excludes no payment row this sum could use.
                    mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) " & _
                                                      "  +SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & strCol
                  ' Details 13 and 14 take KUBN 11 and 12 alone. Only the totals builder's WHERE
                  ' admits those codes.
                  Case 13
                    '2022/06/01 インボイス対応
                    If gblnBudumi Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TSKKEIN ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TKKEIN ,0 ),0)) AS " & strCol
                    End If
                  Case 14
                    '2022/06/01 インボイス対応
                    If gblnBudumi Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TSKKEIN ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TKKEIN ,0 ),0)) AS " & strCol
                    End If
                  Case 15
                    '2022/06/01 インボイス対応
                    If gblnBudumi Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_SK ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) " & _
                                                          "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) AS " & strCol
                    End If
                  Case 16 : '              A.MEMO
                    ' A MAX over text with ' ' as the default gives one memo per group. This is
                    ' the text column that subDtb_Total skips.
                    mstrSQL_Item = mstrSQL_Item & " , MAX(NVL(A.MEMO ,' ' )) AS " & strCol
                  Case 19 : '              SIIRE
                    ' The alias follows the expression without AS, which SQL accepts as a column
                    ' alias.
                    mstrSQL_Item = mstrSQL_Item & " ,MAX(NVL(A.SIIRE ,0 )) " & strCol
                    '2009/02/13
                    '2022/06/01 インボイス対応
                  Case 22 ' 合計支払額
                    ' Details 22 to 25 use the same KUBN groupings as details 2, 3, 13 and 14, but
                    ' on the TKKEIS/TSKKEIS columns.
                    If gblnBudumi Then
                         mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIS ,0 ),0))  " & _
                                                      "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIS  ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIS ,0 ),0))  " & _
                                                      "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIS  ,0 ),0)) AS " & strCol
                    End If

                  Case 23 : ' 現金部門計
                    '2022/06/01 インボイス対応
                    If gblnBudumi Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIS ,0 ),0)) " & _
                                                        "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIS  ,0 ),0)) " & _
                                                        "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIS ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIS ,0 ),0)) " & _
                                                        "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIS  ,0 ),0)) " & _
                                                        "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIS ,0 ),0)) AS " & strCol
                    End If
                  Case 24
                    '2022/06/01 インボイス対応
                    If gblnBudumi Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TSKKEIS ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TKKEIS ,0 ),0)) AS " & strCol
                    End If
                  Case 25
                    If gblnBudumi Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TSKKEIS ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TKKEIS ,0 ),0)) AS " & strCol
                    End If
                End Select
            End If
        Next intK

    End Sub
    '########################################################################################
    '　売掛・小売補正を取得
    '########################################################################################
    Private Sub subKA伝票明細を取得(ByVal int取得 As Integer)

        mstrSQL = ""

        mstrSQL_Head = " SELECT "

        ' This builder uses hint index 6, where the SITZT builders use 7.
        mstrSQL_Head = mstrSQL_Head & gParaヒント(6).strHinto

        mstrSQL_Item = ""

        ' SITZM is read row by row without aggregation, so mstrSQL_Group never reaches this query.
        mstrSQL_From = " FROM  SITZM A "

        ' LEFT JOIN keeps rows that have no matching SYOHN or BUMON row. Their names come back as
        ' ' ' through the NVL columns added after subKA繰越_Where.
        If gblnGetNm Then

            If gintSyohnTenpoLock = 1 Then
                ' Here the product lookup ignores the row's store and uses the TENPO 0 entry.
                mstrSQL_From += " LEFT JOIN SYOHN ON (SYOHN.KAISYA=A.KAISYA AND SYOHN.TENPO=0 AND SYOHN.CD=A.JAN) "
            Else
                mstrSQL_From += " LEFT JOIN SYOHN ON (SYOHN.KAISYA=A.KAISYA AND SYOHN.TENPO=A.TENPO AND SYOHN.CD=A.JAN) "
            End If
            mstrSQL_From += " LEFT JOIN BUMON ON (BUMON.KAISYA=A.KAISYA AND BUMON.CD=A.BUMON) "

        End If

        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社


        If gintUriITAK_ON = 0 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "
        Else
            ' 売上　請求時にデータ移送　会社・店舗　移動支払データのみ対応
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

        ' Only KUBN 1 to 3 and MKUBN 0 or 1 reach the detail list, so details 2 and 3 below are
        ' the only KUBN-split amounts.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3 )"

        mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"

        If gintITAK_Off = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If


        mstrSQL_Group = ""
        Call subTable_Chk_Clear()
        ' The order matches the totals builder: join conditions, then the base helper, columns and
        ' carry-over conditions.
        Call subKA明細KAURKAN_ADD()

        Call sub買掛_基本()

        Call subKA買掛_明細(int取得)

        Call subKA繰越_Where()

        If gblnGetNm Then
            ' The name columns are appended after every other item, so they come last in the
            ' select list.
            mstrSQL_Item = mstrSQL_Item & " , NVL(SYOHN.NM   ,' ')  AS   SYOHNNM "
            mstrSQL_Item = mstrSQL_Item & " , NVL(BUMON.NM   ,' ')  AS   BUMONNM "
        End If


        ' mstrSQL_Group is left out, since this query has no aggregates.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where

    End Sub
    '########################################################################################
    '　小計
    '########################################################################################
    Private Sub subKA明細KAURKAN_ADD()

        ' This builds the same Z view and join conditions as subKA合計KAURKAN_ADD. Detail rows from
        ' SITZM and sums from SITZT are therefore limited by the same KAURKAN rows and date
        ' window.
        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZSIIRE ,Y.TTENPO as ZTTENPO ,Y.SDATE as ZSDATE ,Y.EDATE as ZEDATE  FROM KAURKAN Y  "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社 & _
                                      "   AND Y.TENPO  = "  & gintIni店舗 & _
                                      "   AND Y.TNMTNO = "  & gintIni端末 & " ) Z"

        ' The same SIIRE/CYOUAI switch applies as in the totals helper.
        If gbln帳合Type = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.SIIRE "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.CYOUAI "
        End If


        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO =  A.TENPO "


        ' The date window is inclusive at both ends, as in the totals helper.
        If gblnKAUTKAN_Date_OFF = False Then
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZSDATE <= A.DDATE "
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZEDATE >= A.DDATE "
        Else
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngFrom & " <= A.DDATE "
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngTo & " >= A.DDATE "
        End If


    End Sub

    '########################################################################################
    '　大計
    '########################################################################################
    Private Sub subKA買掛_明細(ByVal int取得 As Integer)
        Dim intK As Integer
        Dim strBase As String

        ' The alias prefix and naming match subKA買掛_合計, so per-row and summed values land in the
        ' same named columns.
        strBase = mstr取得(int取得)

        Dim strCol As String

        ' Nothing here is summed. Each DECODE gives the row's own amount or 0.
        For intK = 1 To C_明細

            If gPara明細(intK).blnGetFlag Then

                strCol = strBase & mstr明細(intK)

                Select Case intK
                  Case 1 : '              A.SIIRE
                    '2022/06/01 インボイス対応
                  Case 2
                    If gblnBudumi Then
                        ' Detail 2 is non-zero only for KUBN 1 rows.
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.SDKEIN ,0 ),0) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.DKEIN ,0 ),0) AS " & strCol
                    End If
                  Case 3 
                    '2022/06/01 インボイス対応
                    If gblnBudumi Then
                        ' For any single row at most one of the two DECODEs is non-zero. Example:
                        ' a KUBN 3 row with DKEIN 120 gives detail 3 = 0 + 120 = 120 and detail 2
                        ' = 0.
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.SDKEIN ,0 ),0) " & _
                                                      "  + DECODE (A.KUBN ,3 ,NVL(A.SDKEIN ,0 ),0) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.DKEIN ,0 ),0) " & _
                                                      "  + DECODE (A.KUBN ,3 ,NVL(A.DKEIN ,0 ),0) AS " & strCol
                    End If
                  Case 9 : '              A.KOSU
                    ' Details 9 to 12 are the row's raw values, with nulls turned into 0.
                    mstrSQL_Item = mstrSQL_Item & " ,NVL(A.KOSU  ,0 ) AS " & strCol
                  Case 10 : '              A.GYO
                    mstrSQL_Item = mstrSQL_Item & " ,NVL(A.GYO  ,0 ) AS " & strCol
                  Case 11 : '              A.BUMON
                    mstrSQL_Item = mstrSQL_Item & " ,NVL(A.BUMON ,0 ) AS " & strCol
                  Case 12 : '              A.JAN
                    ' This alias follows without AS, as do details 13 and 19.
                    mstrSQL_Item = mstrSQL_Item & " ,NVL(A.JAN ,0 ) " & strCol
                  Case 13 : '              A.DKINN
                    '2022/06/01 インボイス対応
                    If gblnBudumi Then
                        ' Detail 13 here is the row's DKINN/SDKINN, not a KUBN 11 sum as in the
                        ' totals query.
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.SDKINN ,0 ) " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.DKINN ,0 ) " & strCol
                    End If

                  Case 19
                    ' The supplier is always A.SIIRE, even when gbln帳合Type makes the join match on
                    ' CYOUAI.
                    mstrSQL_Item = mstrSQL_Item & " ,NVL(A.SIIRE ,0 ) " & strCol
                End Select
            End If
        Next intK

    End Sub
    '########################################################################################
    '　買掛残高を取得
    '########################################################################################
    Private Sub subKA買掛残高を取得(ByVal int取得 As Integer)
        '//////////////////////////////////////////////////////////////
        mstrSQL = ""

        mstrSQL_Head = " SELECT "

        ' Like the totals query, this one uses hint index 7 and the same DELDATE and ITAK rules.
        mstrSQL_Head += gParaヒント(7).strHinto

        mstrSQL_Item = ""

        mstrSQL_From = " FROM  SITZT A "

        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社

        If gintUriITAK_ON = 0 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

        If gblnKubn20_Out = False Then
            ' KUBN 11 and 12 are absent here. The balance sums therefore never include rows the
            ' totals query reaches through details 13, 14, 24 and 25.
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,20,21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,   21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        End If

        If gintITAK_Off = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If

        mstrSQL_Group = ""
        Call subTable_Chk_Clear()
        Call subKA残高KAURKAN_ADD()

        Call sub買掛_基本()

        ' Columns come from subKA残高_アイテム rather than subKA買掛_合計, and they are placed in the same
        ' step of the sequence.
        Call subKA残高_アイテム(int取得)

        Call subKA繰越_Where()

        ' This uses the same clause-order concatenation as the totals builder.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
    '########################################################################################
    '　小計
    '########################################################################################
    Private Sub subKA残高KAURKAN_ADD()

        ' This Z view carries SIMEDATE and SDATE but no EDATE, because the balance window is
        ' bounded by those two dates.
        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZSIIRE ,Y.TTENPO as ZTTENPO , Y.SIMEDATE as ZSIMEDATE , Y.SDATE as ZSDATE　 FROM KAURKAN Y  "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社 & _
                                        "   AND Y.TENPO  = " & gintIni店舗 & _
                                        "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"

        If gbln帳合Type = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.SIIRE "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIIRE  = A.CYOUAI "
        End If


        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "

        ' DDATE must be strictly after ZSIMEDATE and before ZSDATE, with ZSDATE included when
        ' gblnKAZanGetEDateIN is True. Example: SIMEDATE 100 and SDATE 200 keep DDATE 101 to 199,
        ' or 101 to 200 with the flag set.
        If gblnKAUTKAN_Date_OFF = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIMEDATE < A.DDATE "
            If gblnKAZanGetEDateIN = False Then
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE    > A.DDATE "
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE    >= A.DDATE "
            End If
        Else
            ' With the global range the lower bound is also strict. For example, lngFrom 100
            ' excludes DDATE 100 itself.
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngFrom & " < A.DDATE "
            If gblnKAZanGetEDateIN = False Then
                mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngTo & " > A.DDATE "
            Else
                mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngTo & " >= A.DDATE "
            End If
        End If

    End Sub

End Class
