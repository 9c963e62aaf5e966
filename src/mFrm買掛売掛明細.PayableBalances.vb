' Builds the text of an Oracle-style SQL query (DECODE, NVL, (+) outer joins) that totals payable
' records from SITZT, assembling it from shared string fields: head, item, from, where and group.
' sub買掛の繰越残高を取得 clears these fields and then fills them in a set order: key columns and GROUP BY,
' then a derived table Z, then the summed columns, then the join conditions. It finishes by
' joining the pieces into mstrSQL. Z pairs every store with a supplier, or with a chain code
' (CYOUAI) when gbln帳合Type is set, and carries each pair's latest KUBN 0 date before the cutoff in
' gPara基本(1).lngFrom. The balance-column and Where builders use Z.ZDDATE as a lower date bound, so
' they sum only the movements after that carry-forward row. The structures hold the per-key
' filters, per-column flags and hint text that these builders read from the gPara arrays.
Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form

    Public Structure 基本項目

        'WHERE句
        Public intGroup As Integer          'GROUP項目
        ''' <summary>
        ''' When set on gPara基本(i), the Where builders add key i's join to Z; the From builders read
        ''' lngFrom/lngTo as a range whether or not it is set.
        ''' </summary>
        Public blnWhereFlag As Boolean      'とりあたす
        ''' <summary>
        ''' Key 1's lngFrom is the cutoff date: carry-forward rows must be strictly before it, and
        ''' movements in the balance query are also strictly before it.
        ''' </summary>
        Public lngFrom As Long              'Ｆｒｏｍ
        Public lngTo As Long                'Ｔｏ

    End Structure
    '###########################################################

    Public Structure 取得項目
        'Select--------------------------------------------------
        'SELECT項目
        Public blnGetFlag As Boolean        'とりあたす

        'SUM項目
        Public intTotal41 As Integer        'サムアイテム
        Public intTotal42 As Integer        'サムアイテム
        Public intTotal43 As Integer        'サムアイテム
        Public intTotal44 As Integer        'サムアイテム
        Public intTotal45 As Integer        'サムアイテム
        Public intTotal46 As Integer        'サムアイテム
        Public intTotal47 As Integer        'サムアイテム
        Public intTotal48 As Integer        'サムアイテム
        Public intTotal49 As Integer        'サムアイテム

    End Structure

    '###########################################################

    Public Structure 明細項目

        ''' <summary>
        ''' In gPara明細(i), this decides whether detail column i gets a summed SELECT expression;
        ''' unflagged columns add nothing.
        ''' </summary>
        Public blnGetFlag As Boolean

    End Structure

    '###########################################################

    Public Structure ソート項目
        Public blnSort_Flag As Boolean
        Public strSort_Name As String
        Public intSort_Type As Integer
    End Structure

    '###########################################################

    Public Structure ヒント項目

        ''' <summary>
        ''' Pasted right after " SELECT " with no separator, so any text here must bring its own
        ''' trailing space; the carry-forward query uses entry 7.
        ''' </summary>
        Public strHinto As String

    End Structure

    '###########################################################

    '***************************************************************************************************************
    '***************************************************************************************************************

    Private Sub sub買掛残高_アイテム(ByVal int取得 As Integer)

        ' Walks detail columns 1..C_明細; only indexes 1, 2, 3, 4, 6 and 15 write SQL, and any other
        ' flagged index adds no column.
        Dim lngI As Integer
        Dim str取得フィールド As String
        Dim str取得項目名 As String

        ' Each alias is this prefix plus mstr明細(i); for example, prefix "P" with column name "A"
        ' gives alias "PA", so aliases differ for each int取得.
        str取得項目名 = mstr取得(int取得)

        For lngI = 1 To C_明細

            ' Each expression starts with " ,", so the SELECT list must already hold a column from
            ' sub買掛_基本 before these are added.
            If gPara明細(lngI).blnGetFlag Then

                ' Only the last term of each multi-line expression carries "AS" and this alias;
                ' the earlier lines are joined into one arithmetic expression.
                str取得フィールド = str取得項目名 & mstr明細(lngI)

                Select Case lngI

                    ' Balance: adds amount and tax for KUBN 1, 2 and 3, tax only for 20 and 29,
                    ' amount only for 21 and 23, then subtracts SKEI for KUBN 30 to 39. For
                    ' example, a KUBN 1 row with amount 1000 and tax 100, plus a KUBN 30 row with
                    ' SKEI 600, gives 1000 + 100 - 600 = 500.
                    Case 1
                        '取得元フィールド
                        '+支払残高

                        If gblnBudumi Then

                            ' gblnBudumi switches the source columns to TSKKEIN/TAXSKKIN instead
                            ' of TKKEIN/TAXKKIN; the SKEI payment terms are the same in both
                            ' branches.
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            ' DECODE yields the value only when KUBN matches and 0 otherwise, and
                            ' NVL turns a null amount into 0, so each SUM counts just its own
                            ' record type.
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) "      '仕入時の税額

                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) "      '返品時の税額

                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0)) "

                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXSKKIN ,0 ),0)) " '税計上時の　調整として値引き返品残高が入る：転記

                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) " 'KUBN 1,2,3,29 上記でまとめて

                            '支払額を引く
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0))" & " AS " & str取得フィールド '支払い変動額はマイナス
                        Else
                            ' Same formula as the gblnBudumi branch, built on TKKEIN/TAXKKIN.
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) "      '仕入時の税額

                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) "      '返品時の税額

                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0)) "

                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,20,NVL(A.TAXKKIN ,0 ),0)) " '税計上時の　調整として値引き返品残高が入る：転記

                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) " 'KUBN 1,2,3,29 上記でまとめて

                            '支払額を引く
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  -SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0))" & " AS " & str取得フィールド '支払い変動額はマイナス

                        End If

                    ' Purchase amount: KUBN 1 and 21 amounts only, with no tax, from the column
                    ' pair chosen by gblnBudumi.
                    Case 2
                        '取得元フィールド
                        'TKKEIN
                        '検索時に-をプラスに

                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0))" & " AS " & str取得フィールド
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN ,0 ),0))  "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0))" & " AS " & str取得フィールド
                        End If

                    ' Return amount: amounts from KUBN 2, 23 and 3, with no tax.
                    Case 3
                        '取得元フィールド
                        '返品額
                        If gblnBudumi Then
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN ,0 ),0))" & " AS " & str取得フィールド
                        Else
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) "
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN ,0 ),0))" & " AS " & str取得フィールド
                        End If
                    ' Tax total: the tax column for KUBN 1, 2, 29 and 3; these are the tax terms
                    ' of the Case 1 balance apart from KUBN 20.
                    Case 4
                        '取得元フィールド
                        'TAXKKIN
                        '検索時に-をプラスに
                        If gblnBudumi Then
                            '前回
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) "      '仕入時の税
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) "      '返品時の税額
                            '転記
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) " 'KUBN 1,2,3,29 上記でまとめて
                            '当期
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0))" & " AS " & str取得フィールド '黒いリブの（-）部分は転記のタイミングで先方側でもたれている
                        Else
                            '前回
                            mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) "      '仕入時の税
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) "      '返品時の税額
                            '転記
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) " 'KUBN 1,2,3,29 上記でまとめて
                            '当期
                            mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0))" & " AS " & str取得フィールド '黒いリブの（-）部分は転記のタイミングで先方側でもたれている
                        End If

                    ' Index 5 writes no expression, so flagging it adds no column to the result.
                    Case 5
                        '取得元フィールド
                        '+仕入額
                        'マスター設定なし
                    Case 6
                        '取得元フィールド
                        'SKEI
                        '検索時に-をプラスに
                        '支払い残高
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                        ' Case 6 sums SKEI for KUBN 30 to 39 as a positive figure, the same terms
                        ' Case 1 subtracts, and does not depend on gblnBudumi.
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0))" & " AS " & str取得フィールド

                    Case 15

                        ' Case 15 sums SZEI_TAISYO_K for KUBN 1, 2 and 3 only, with no gblnBudumi
                        ' switch.
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_K ,0 ),0))" & " AS " & str取得フィールド

                End Select
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds the joins between the movement rows A and Z for each flagged key in 1..C_基本; keys with
    ''' no Case, or an empty Case, add nothing.
    ''' </summary>
    Private Sub sub買掛残高_Where()

        Dim lngI As Integer
        For lngI = 1 To C_基本

            With gPara基本(lngI)

                If .blnWhereFlag Then

                    Select Case lngI

                        Case 1 '処理日
                            ' The window is open at both ends: with ZDDATE 100 and lngFrom 200,
                            ' rows dated 101 to 199 are counted, and the carry-forward row itself
                            ' (dated 100) is not counted again.
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.DDATE > Z.ZDDATE "
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.DDATE < " & .lngFrom
                        Case 2 '店コード
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "
                        Case 3 '仕入先コード
                            ' Z has ZSIIRE only in supplier mode (sub買掛_From); in chain mode the
                            ' join goes through ZCYOUAI under key C_顧客 instead.
                            If Not gbln帳合Type Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.SIIRE = Z.ZSIIRE "
                            End If
                        Case 4 '伝票日付
                        Case 5 '検収区分
                        Case 6 '伝票番号
                        Case C_顧客
                            If gbln帳合Type Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.CYOUAI = Z.ZCYOUAI "
                            End If
                    End Select

                End If

            End With
        Next

    End Sub

    ''' <summary>
    ''' Builds mstrSQL for the carry-forward balance; the builders must run in the order shown,
    ''' because each one appends to fields the earlier ones have set.
    ''' </summary>
    Private Sub sub買掛の繰越残高を取得(ByVal int取得 As Integer)

        ' Every piece is reset first, because all the builders append with &= and would otherwise
        ' carry over text from a previous query.
        mstrSQL = ""
        mstrSQL_Head = " SELECT "

        '●ヒントをヘッドに
        mstrSQL_Head = mstrSQL_Head & gParaヒント(7).strHinto

        mstrSQL_Item = ""
        ' A trailing FROM with no comma; each From builder adds the derived table Z with a leading
        ' comma, giving an implicit join.
        mstrSQL_From = " FROM  SITZT A "

        ' Keeps only KUBN 0 rows of the company that are not deleted (DELDATE 0); these are the
        ' stored carry-forward balances.
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0  "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN = 0 "

        ' The store join is always present here; sub買掛繰越_Where adds the same condition again when
        ' key 2 is flagged.
        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = Z.ZTENPO "

        ' Emptied so sub買掛_基本 can open it with " GROUP BY ".
        mstrSQL_Group = ""

        subTable_Chk_Clear()

        ' Must come before the item builder: it puts the first key column into the head, and the
        ' summed columns rely on that with their leading comma.
        Call sub買掛_基本()

        ' The Z builder must match the mode the Where builders check: ZSIIRE is built only by
        ' sub買掛_From and ZCYOUAI only by sub買掛帳合_From.
        If Not gbln帳合Type Then
            Call sub買掛_From()
        Else
            Call sub買掛帳合_From()
        End If

        Call sub買掛繰越_アイテム(int取得)
        Call sub買掛繰越_Where()

        ' Joined in clause order: SELECT plus hint and keys, summed items, FROM, WHERE, GROUP BY.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub

    ''' <summary>
    ''' Z is the cross product X of every supplier code and every store of the company, left outer
    ''' joined (+) to N, each pair's latest KUBN 0 date before the cutoff. NVL gives ZDDATE 0 to a
    ''' pair that has no carry-forward row, so every pair still appears once.
    ''' </summary>
    Private Sub sub買掛_From()
        '店 仕入＆発生マトリクスクエリー
        mstrSQL_From = mstrSQL_From & " ,( SELECT "
        mstrSQL_From = mstrSQL_From & "     NVL(X.Wcd ,0 )  AS ZSIIRE "
        mstrSQL_From = mstrSQL_From & "    ,NVL(X.VCD ,0)   AS ZTENPO "
        mstrSQL_From = mstrSQL_From & "    ,NVL(N.NDDATE,0) AS ZDDATE "
        mstrSQL_From = mstrSQL_From & "    FROM "
        mstrSQL_From = mstrSQL_From & "        ( SELECT NVL(W.CD ,0) AS WCD , NVL(V.CD,0) AS VCD  "
        mstrSQL_From = mstrSQL_From & "            FROM SIIRE W , TENPO V "
        mstrSQL_From = mstrSQL_From & "           WHERE W.KAISYA = " & gintIni会社 '仕入先No順
        mstrSQL_From = mstrSQL_From & "             AND V.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "                                                  ) X "
        mstrSQL_From = mstrSQL_From & "       ,( SELECT  "
        mstrSQL_From = mstrSQL_From & "                NVL(M.SIIRE ,0 ) AS NSIIRE ,NVL(M.TENPO ,0) AS NTENPO  "
        mstrSQL_From = mstrSQL_From & "               ,MAX(NVL(M.DDATE,0)) AS NDDATE "
        mstrSQL_From = mstrSQL_From & "             FROM SITZT M "
        mstrSQL_From = mstrSQL_From & "            WHERE M.KAISYA = " & gintIni会社 & " AND M.DELDATE = 0 "
        mstrSQL_From = mstrSQL_From & "              AND M.KUBN = 0 "
        ' Strictly before the cutoff, so a carry-forward row dated on the cutoff day itself is not
        ' chosen.
        mstrSQL_From = mstrSQL_From & "              AND M.DDATE < " & gPara基本(1).lngFrom
        mstrSQL_From = mstrSQL_From & "            GROUP BY M.SIIRE , M.TENPO  ) N"
        mstrSQL_From = mstrSQL_From & "         WHERE X.wCD = N.NSIIRE(+) "
        mstrSQL_From = mstrSQL_From & "           AND X.VCD = N.NTENPO(+) "

        ' The store limit is applied only when key 2 is flagged.
        With gPara基本(2)

            If .blnWhereFlag Then
                ' For example, 5..5 becomes "= 5", 3..8 becomes "BETWEEN 3 AND 8", and 0..99999 or
                ' higher counts as all stores and adds nothing.
                If .lngFrom = .lngTo Then
                    mstrSQL_From = mstrSQL_From & "  AND  X.VCD   = " & .lngFrom
                Else
                    If .lngFrom = 0 And .lngTo >= 99999 Then
                    Else
                        mstrSQL_From = mstrSQL_From & "  AND  X.VCD  BETWEEN " & .lngFrom & " AND " & .lngTo
                    End If
                End If
            End If

        End With

        ' The supplier range is applied whatever key 3's flag says; 0..999999 or higher adds
        ' nothing.
        With gPara基本(3)

            If .lngFrom = .lngTo Then
                mstrSQL_From = mstrSQL_From & "  AND X.WCD   = " & .lngFrom
            Else
                If .lngFrom = 0 And .lngTo >= 999999 Then
                Else
                    mstrSQL_From = mstrSQL_From & "  AND  X.WCD  BETWEEN " & .lngFrom & " AND " & .lngTo
                End If
            End If
        End With
        ' Closes the derived table; its alias Z is the name the Where builders join against.
        mstrSQL_From = mstrSQL_From & "  ) Z "

    End Sub

    ''' <summary>
    ''' Chain-mode Z: X is grouped by CYOUAI and store, so a chain shared by many suppliers still
    ''' gives one row per chain and store; N takes the latest carry-forward date per chain and
    ''' store.
    ''' </summary>
    Private Sub sub買掛帳合_From()
        '店 帳合単位　仕入＆発生マトリクスクエリー
        mstrSQL_From = mstrSQL_From & " ,( SELECT "
        mstrSQL_From = mstrSQL_From & "     NVL(X.WCYOUAI ,0) AS ZCYOUAI "
        mstrSQL_From = mstrSQL_From & "    ,NVL(X.VCD     ,0) AS ZTENPO "
        mstrSQL_From = mstrSQL_From & "    ,NVL(N.NDDATE  ,0) AS ZDDATE "
        mstrSQL_From = mstrSQL_From & "    FROM "
        mstrSQL_From = mstrSQL_From & "        ( SELECT NVL(W.CYOUAI ,0) AS WCYOUAI , NVL(V.CD,0) AS VCD  "
        mstrSQL_From = mstrSQL_From & "            FROM SIIRE W , TENPO V "
        mstrSQL_From = mstrSQL_From & "           WHERE W.KAISYA = " & gintIni会社 '仕入先No順
        mstrSQL_From = mstrSQL_From & "             AND V.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "           GROUP BY W.CYOUAI , V.CD               ) X "
        mstrSQL_From = mstrSQL_From & "       ,( SELECT  "
        mstrSQL_From = mstrSQL_From & "                NVL(M.CYOUAI,0 ) AS NCYOUAI ,NVL(M.TENPO ,0) AS NTENPO  "
        mstrSQL_From = mstrSQL_From & "               ,MAX(NVL(M.DDATE,0)) AS NDDATE "
        mstrSQL_From = mstrSQL_From & "             FROM SITZT M "
        mstrSQL_From = mstrSQL_From & "            WHERE M.KAISYA = " & gintIni会社 & " AND M.DELDATE = 0 "
        mstrSQL_From = mstrSQL_From & "              AND M.KUBN = 0 "
        mstrSQL_From = mstrSQL_From & "              AND M.DDATE < " & gPara基本(1).lngFrom
        mstrSQL_From = mstrSQL_From & "            GROUP BY M.CYOUAI , M.TENPO  ) N"
        mstrSQL_From = mstrSQL_From & "         WHERE X.WCYOUAI = N.NCYOUAI(+) "
        mstrSQL_From = mstrSQL_From & "           AND X.VCD = N.NTENPO(+) "

        With gPara基本(2)

            If .blnWhereFlag Then
                If .lngFrom = .lngTo Then
                    mstrSQL_From = mstrSQL_From & "  AND  X.VCD   = " & .lngFrom
                Else
                    If .lngFrom = 0 And .lngTo >= 99999 Then
                    Else
                        mstrSQL_From = mstrSQL_From & "  AND  X.VCD  BETWEEN " & .lngFrom & " AND " & .lngTo
                    End If
                End If
            End If

        End With

        ' The chain range comes from key C_顧客 and is applied whatever its flag says, using the
        ' same equality, BETWEEN and full-range rules as the supplier range.
        With gPara基本(C_顧客)

            If .lngFrom = .lngTo Then
                mstrSQL_From = mstrSQL_From & "  AND X.WCYOUAI   = " & .lngFrom
            Else
                If .lngFrom = 0 And .lngTo >= 999999 Then
                Else
                    mstrSQL_From = mstrSQL_From & "  AND  X.WCYOUAI  BETWEEN " & .lngFrom & " AND " & .lngTo
                End If
            End If
        End With
        mstrSQL_From = mstrSQL_From & "  ) Z "

    End Sub

    ''' <summary>
    ''' The carry-forward query returns only detail column 1, as the sum of ZAN over the chosen
    ''' rows; other detail flags add nothing here.
    ''' </summary>
    Private Sub sub買掛繰越_アイテム(ByVal int取得 As Integer)

        Dim str取得フィールド As String
        Dim str取得項目名 As String

        str取得項目名 = mstr取得(int取得)

        If gPara明細(1).blnGetFlag Then

            str取得フィールド = str取得項目名 & mstr明細(1)

            mstrSQL_Item = mstrSQL_Item & " ,+SUM(NVL(A.ZAN ,0 ))　AS " & str取得フィールド

        End If

    End Sub

    ''' <summary>
    ''' Builds the key columns of the SELECT list and the GROUP BY list side by side from
    ''' mintGroup(0..mintGROUP_Max), so the two lists always stay aligned. For example, mintGroup
    ''' {2, 3} gives "NVL(A.TENPO,0) AS …, NVL(A.SIIRE,0) AS …" and " GROUP BY A.TENPO , A.SIIRE".
    ''' </summary>
    Private Sub sub買掛_基本()  '通常モード

        Dim lngI As Integer
        Dim intFld As Integer

        For lngI = 0 To mintGROUP_Max
            intFld = mintGroup(lngI)

            ' Entry 0 writes the GROUP BY keyword and no separator, so it has to be a field that
            ' emits a column for both lists to start with a column.
            If lngI = 0 Then
                mstrSQL_Group = mstrSQL_Group & " GROUP BY  "
            Else
                '集計から消すフィールドは省く  計上＆計上区分　残高＆残高区分 科目＆補助科目　明細No
                If intFld = 4 Or intFld = 11 Or intFld > C_顧客 Then
                Else
                    mstrSQL_Head = mstrSQL_Head & " , "
                    mstrSQL_Group = mstrSQL_Group & " , "

                End If
            End If

            Select Case intFld
                Case 1
                    '処理日
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.DDATE ,0 ) AS  " & mstr基本(intFld)
                    mstrSQL_Group = mstrSQL_Group & " A.DDATE "

                Case 2
                    '店コード
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.TENPO ,0 ) AS  " & mstr基本(intFld)
                    mstrSQL_Group = mstrSQL_Group & " A.TENPO "

                Case 3
                    '仕入れ先コード
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.SIIRE,  0 ) AS " & mstr基本(intFld)
                    mstrSQL_Group = mstrSQL_Group & " A.SIIRE "

                ' Field 4 emits nothing, matching its exclusion from the separators above.
                Case 4
                    '伝票日付

                Case 5
                    '検収区分
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.KUBN,  0 ) AS " & mstr基本(intFld)
                    mstrSQL_Group = mstrSQL_Group & " A.KUBN "

                Case 6
                    '伝票番号
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.DENP,  0 ) AS " & mstr基本(intFld)
                    mstrSQL_Group = mstrSQL_Group & " A.DENP "

                Case 7
                    'SEQ
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.SEQ ,  0 ) AS " & mstr基本(intFld)
                    mstrSQL_Group = mstrSQL_Group & " A.SEQ "

                Case 8
                    ' 発注区分
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.DKUBN ,  0 ) AS " & mstr基本(intFld)
                    mstrSQL_Group = mstrSQL_Group & " A.DKUBN "

                Case 9
                    ' 問屋伝票番号
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.REGNO ,  0 ) AS " & mstr基本(intFld)
                    mstrSQL_Group = mstrSQL_Group & " A.REGNO "

                Case 10
                    ' 行　番号
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.GYO   ,  0 ) AS " & mstr基本(intFld)
                    mstrSQL_Group = mstrSQL_Group & " A.GYO   "

                Case C_顧客
                    ' 顧客帳合
                    mstrSQL_Head = mstrSQL_Head & " NVL(A.CYOUAI,  0 ) AS " & mstr基本(intFld)
                    mstrSQL_Group = mstrSQL_Group & " A.CYOUAI"

            End Select

        Next
    End Sub

    ''' <summary>
    ''' The carry-forward Where: each flagged key adds its join to Z, and keys 4 to 11 add nothing.
    ''' </summary>
    Private Sub sub買掛繰越_Where()

        Dim lngI As Integer
        For lngI = 1 To C_基本

            With gPara基本(lngI)

                If .blnWhereFlag Then

                    Select Case lngI

                        Case 1 '処理日
                            ' Equality with Z.ZDDATE keeps only each pair's latest carry-forward
                            ' row; a pair whose ZDDATE is 0 matches only rows dated 0.
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.DDATE = Z.ZDDATE "
                        Case 2 '店コード
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "
                        Case 3 '仕入先コード
                            ' The supplier join is used only in supplier mode, because ZSIIRE
                            ' exists only in the Z built by sub買掛_From.
                            If Not gbln帳合Type Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.SIIRE = Z.ZSIIRE "
                            End If
                        Case 4 '伝票日付
                        Case 5 '検収区分
                        Case 6 '伝票番号
                        Case 7 'SEQ
                        Case 8 '発注区分
                        Case 9 '問屋伝票番号
                        Case 10 '行　番号
                        Case 11 '明細No
                        Case C_顧客 '顧客帳合
                            ' The chain join is used only in chain mode, matching the Z built by
                            ' sub買掛帳合_From.
                            If gbln帳合Type Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.CYOUAI = Z.ZCYOUAI "
                            End If
                    End Select

                End If

            End With
        Next

    End Sub

End Class

Public Class Par最終売掛締め日取得

End Class
