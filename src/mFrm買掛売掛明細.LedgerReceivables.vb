' Builds Oracle-style SELECT text for receivables totals, slip details and balances by filling the
' shared fragments mstrSQL_Head, mstrSQL_Item, mstrSQL_From, mstrSQL_Where and mstrSQL_Group, then
' joining them into mstrSQL. Each entry method resets those fragments and fixes the base tables
' and row codes. It then adds a KAURKAN join that ties rows to a customer, store and date window,
' calls an item builder that adds one column per flagged gPara明細 entry, and applies the store
' filter. Helpers only append to whatever the fragments already hold, so the reset must come first
' and the final concatenation last. Total builders sum values filtered by KUBN or DKUBN codes,
' while the detail builder returns raw row values.
Partial Public Class mFrm買掛売掛明細
    Inherits Form

    ''' <summary>
    ''' Appends a KAURKAN subquery Z to the comma-separated FROM list, plus WHERE conditions tying
    ''' each A row to a customer, store and date window. Each KMF customer is mapped to a KAURKAN
    ''' code: its UOYACD when that is non-null and non-zero, otherwise its own CD. For example, CD
    ''' 12 with UOYACD 7 matches KAURKAN CD 7, while CD 12 with UOYACD 0 matches CD 12. Grouping by
    ''' code, customer and TTENPO gives one Z row per combination, with the largest SDATE and EDATE.
    ''' </summary>
    Private Sub subUR合計KAURKAN_ADD()

        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZCD , K.CD as ZKYAKU " & _
                                            ",Y.TTENPO as ZTTENPO , MAX(Y.SDATE) as ZSDATE ,MAX(Y.EDATE) as ZEDATE "
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y , KMF K "
        ' KAURKAN rows are limited to the company, store and terminal held in the gintIni values,
        ' so the windows come from that terminal's entries only.
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        mstrSQL_From = mstrSQL_From & "   AND Y.CD = DECODE(NVL(K.UOYACD, 0), 0, NVL(K.CD, 0), NVL(K.UOYACD, 0)) "
        mstrSQL_From = mstrSQL_From & "   GROUP BY Y.CD , K.CD , Y.TTENPO "


        mstrSQL_From = mstrSQL_From & " ) Z"

        ' Z was added as a plain comma join, so these WHERE conditions are its only link to A;
        ' without them, every A row would pair with every Z row.
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZKYAKU  = A.KYAKU "
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "
        ' When gblnKAUTKAN_Date_OFF is False, S_DATE must lie between ZSDATE and ZEDATE. ZSDATE is
        ' inclusive, or exclusive when gblnKAZanGetSDateOut is True. For example, ZSDATE 100 and
        ' ZEDATE 130 keep S_DATE 100 to 130, or 101 to 130. Otherwise the From and To of
        ' gPara基本(1) are used inclusively, and Z still restricts customer and store.
        If gblnKAUTKAN_Date_OFF = False Then
            'KAURKAN 日付条件
            If gblnKAZanGetSDateOut = False Then
                mstrSQL_Where = mstrSQL_Where & "  AND   Z.ZSDATE <= A.S_DATE "
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE < A.S_DATE "
            End If
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZEDATE >= A.S_DATE "

        Else
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngFrom & " <= A.S_DATE "
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngTo & " >= A.S_DATE "
        End If
    End Sub
    '************************************************************
    '「伝票全合計」用のアイテムを取得
    '************************************************************
    Private Sub subUR合計_アイテム(ByVal int取得 As Integer)
        Dim str前 As String
        Dim i As Integer

        ' Each alias is the mstr取得 entry chosen by int取得 followed by the item's mstr明細 entry, so
        ' int取得 sets the prefix of every column this call adds.
        str前 = mstr取得(int取得)

        ' A column is added only for items whose blnGetFlag is True and whose Case appends text.
        ' Every fragment begins with a comma and lands after whatever mstrSQL_Item already holds.
        For i = 1 To C_明細
            If gPara明細(i).blnGetFlag = True Then
                Dim strAs書 As String
                'それぞれ取得するアイテムの構文を追加する
                strAs書 = str前 & mstr明細(i)
                ' The nested DECODEs filter inside SUM: a row adds its value only when its codes
                ' match, otherwise 0, and NVL turns nulls into 0. Items 3 and 7 both take DATA1 of
                ' DKUBN 3 rows but split them by KUBN 2 and KUBN 1. For example, rows (KUBN 2,
                ' DKUBN 3, DATA1 300) and (KUBN 1, DKUBN 3, DATA1 50) give item 3 = 300 and item 7
                ' = 50.
                Select Case i
                    Case 1
                        '総額･･･配列１
                        '↓売掛経過用に新設
                    Case 2
                        '売上額
                    Case 3
                        '売上割引
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & strAs書
                    ' Item 4 sums DATA10 of DKUBN 0 rows whatever their KUBN.
                    Case 4
                        '入金額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,NVL(A.DATA10 ,0 ),0)) AS " & strAs書
                    Case 5
                        '客数･･･配列５
                    Case 6
                        '客単価･･･配列６
                    Case 7
                        '値引額･･･配列７
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & strAs書
                    ' Item 8 sums DATA1 of KUBN 30 rows. When gblnIsF0910IS is True, only DKUBN 30
                    ' to 38 count, which leaves out the DKUBN 39 rows that item 9 sums, so the two
                    ' items do not overlap in that mode.
                    Case 8
                        '消費税
                        If gblnIsF0910IS = False Then
                            '消費税対応前
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & strAs書
                        Else
                            mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN, 30, CASE WHEN A.DKUBN BETWEEN 30 AND 38 THEN NVL(A.DATA1,0) " & _
                                                                " ELSE 0 END , 0 )) AS " & strAs書
                        End If
                    Case 9
                        '内消費税
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,30 ,DECODE(A.DKUBN,39,NVL(A.DATA1,0 ),0),0)) AS " & strAs書
                    Case 10
                        '外売上額
                    Case 11
                        '売上割戻
                    Case 12
                        '外売上 消費税
                    Case 13
                        '外売上 内消費税
                    Case 14
                        '内売掛残高
                        '売上額，仮入金額
                    Case 15
                        '商品券売上額
                    Case 16
                        '傾向事項
                        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO1  ,' ')) AS " & strAs書
                    ' Items 16 and 17 use MIN because the memo columns are text; MIN picks one
                    ' memo per group, and NVL supplies a single space for nulls.
                    Case 17
                        '伝票備考
                        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO2  ,' ')) AS " & strAs書
                    Case 18
                        '仮税金額
                        '総売上額のみにする 0906
                    Case 19
                        '仮税立替額
                        '総売上額のみにする 0906
                    Case 20
                        '仮入金額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA10, 0)) "
                        ' The previous fragment ends without an alias, so this line continues one
                        ' expression: item 20 is the sum of DATA10 plus the sum of DATA11, for
                        ' example 400 + 100 = 500 under one alias.
                        mstrSQL_Item = mstrSQL_Item & "   +SUM( NVL(A.DATA11, 0)) AS " & strAs書
                    Case 21
                        '手数料売上
                        'gblnINQMOD と 売掛残高経過 は使用不可 0802
                    Case 22
                        '手数料 消費税
                        'gblnINQMOD と 売掛残高経過 は使用不可 0802
                    Case 23
                        '残高_部門
                        'gblnINQMOD と 売掛残高経過 は使用不可 0802
                    Case 24
                        '残高_得意先
                        'gblnINQMOD と 売掛残高経過 は使用不可 0802
                    Case 25
                        '売掛残高
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA7, 0) ) AS " & strAs書
                    ' Items 26 and 27, like 25 above, sum DATA8 and DATA9 as stored, with no KUBN
                    ' or DKUBN filter.
                    Case 26
                        '翌日繰越
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA8, 0) ) AS " & strAs書
                    Case 27
                        '翌月繰越
                        mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA9, 0) ) AS " & strAs書
                    Case Else
                End Select
            End If
        Next
    End Sub
    '************************************************************
    '「伝票合計」用のWHERE条件の設定
    '************************************************************
    Private Sub subUR合計_Where()
        ' Only gPara基本 entries with blnWhereFlag True are examined, and only index 2, the store
        ' range, adds a condition; indexes 1 and 3 to 6 add nothing here.
        Dim i As Integer

        For i = 1 To C_基本
            With gPara基本(i)
                If .blnWhereFlag = True Then
                    Select Case i
                        Case 5, 6
                            '客数、客単価･･･配列5，６  何もしない
                        Case 1
                            '期間･･･配列1 指定しない
                        Case 2
                            '店舗･･･配列2
                            If .lngFrom = .lngTo Then
                                ' Equal bounds give an equality test; for example, From 5 and To 5
                                ' give A.TENPO = 5.
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
                            Else
                                ' From 0 with To at 99999 or more is taken as every store and adds
                                ' no condition. Any other range becomes an inclusive BETWEEN; for
                                ' example, 1 to 10 gives BETWEEN 1 AND 10.
                                If .lngFrom = 0 And .lngTo >= 99999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If

                        Case 3
                            '販売区分･･･配列3
                        Case 4
                            '商品分類･･･配列4
                    End Select
                End If
            End With
        Next
    End Sub
    '************************************************************
    '売掛統合売上  伝票合計
    '************************************************************
    Private Sub subUR伝票合計_Aを取得(ByVal int取得 As Integer)

        '　WHERE カラムの初期化
        mstrSQL = ""
        ' Every fragment is reset here because helpers only concatenate onto current values;
        ' leftovers from an earlier query would otherwise merge into this statement.
        mstrSQL_Head = " SELECT "
        ' The text in gParaヒント(5) goes right after SELECT; the total and balance queries use index
        ' 5, and the detail query uses index 4.
        mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
        mstrSQL_Item = "" ''「伝票合計」テーブルは追加明細を取得しない
        mstrSQL_From = " FROM  URTZT A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        ' This DKUBN list matches the DKUBN codes that subUR合計_アイテム_A tests, so rows with other
        ' codes, which no item would count, are excluded.
        mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 0,3,30,31,32,33,34,35,36,37,38,39,40 )"
        mstrSQL_Group = ""
        Call subTable_Chk_Clear()
        '▲▲ 共通部分処理 ▲▲

        Call subUR合計KAURKAN_ADD_A()

        ' When gblnDkubn3_Dkubn0_Get is True, a second INNER JOIN keeps only A rows whose slip
        ' also has a non-deleted DKUBN 3 row with non-zero DATA1.
        If gblnDkubn3_Dkubn0_Get = True Then
            Call subUR合計_Dkubn3_Only()
        End If

        '▼▼ 共通部分処理 ▼▼
        '共通のテーブル　WHERE カラムの作成
        Call subUR売掛_基本_A()
        ' This query uses subUR合計_アイテム_A, whose DKUBN tests match the code list above, not
        ' subUR合計_アイテム.
        Call subUR合計_アイテム_A(int取得)
        '▲▲ 共通部分処理 ▲▲

        Call subUR合計_Where()

        ' Pieces are joined as head, items, FROM, WHERE, grouping; mstrSQL_Group stays empty
        ' unless a called helper fills it.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
    ''' <summary>
    ''' Joins KAURKAN with an ANSI INNER JOIN, without the KMF code mapping or grouping, so A.KYAKU
    ''' must equal the KAURKAN CD itself. A row is kept when SIMEDATE &lt; S_DATE ≤ EDATE; for
    ''' example, SIMEDATE 100 and EDATE 130 keep S_DATE 101 to 130. An A row that falls in two
    ''' windows for the same customer and store is returned once per window.
    ''' </summary>
    Private Sub subUR合計KAURKAN_ADD_A()
        ' The join text follows FROM URTZT A directly so its ON clause can refer to A. If a
        ' comma-joined table were appended first, the ON clause would bind to that table instead.
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT Y.CD as ZKYAKU ,Y.TTENPO as ZTTENPO , Y.SIMEDATE as ZSIMEDATE " & _
                                            ", Y.EDATE as ZEDATE FROM KAURKAN Y  "

        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"
        mstrSQL_From = mstrSQL_From & "  ON (     Z.ZTTENPO   =  A.TENPO "
        mstrSQL_From = mstrSQL_From & "       AND Z.ZKYAKU    =  A.KYAKU "

        mstrSQL_From = mstrSQL_From & "       AND Z.ZSIMEDATE <  A.S_DATE "
        mstrSQL_From = mstrSQL_From & "       AND Z.ZEDATE    >= A.S_DATE ) "
    End Sub
    ''' <summary>
    ''' Adds an INNER JOIN to F, the company's non-deleted DKUBN 3 rows, matched on date, store,
    ''' register, customer and slip. A rows with no such companion drop out, and each further
    ''' matching F row repeats the A row in the sums.
    ''' </summary>
    Private Sub subUR合計_Dkubn3_Only()
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT E.S_DATE as S_DATE ,E.TENPO as TENPO , E.REGNO as REGNO " & _
                                            ",E.KYAKU as KYAKU ,E.DENP as DENP "
        mstrSQL_From = mstrSQL_From & "   FROM URTZT E  "

        mstrSQL_From = mstrSQL_From & " WHERE E.KAISYA = " & gintIni会社
        ' DATA1 <> 0 excludes both zero and null DATA1, since a comparison with null is never
        ' true.
        mstrSQL_From = mstrSQL_From & "   AND ( E.DKUBN = 3 AND E.DATA1 <> 0 ) "
        mstrSQL_From = mstrSQL_From & "   AND E.DELDATE = 0 ) F"
        mstrSQL_From = mstrSQL_From & "  ON (     F.S_DATE =  A.S_DATE "
        mstrSQL_From = mstrSQL_From & "       AND F.TENPO  =  A.TENPO "
        mstrSQL_From = mstrSQL_From & "       AND F.REGNO  =  A.REGNO "
        mstrSQL_From = mstrSQL_From & "       AND F.KYAKU  =  A.KYAKU "
        mstrSQL_From = mstrSQL_From & "       AND F.DENP   =  A.DENP  ) "
    End Sub
    '************************************************************
    '「伝票全合計」用のアイテムを取得
    '************************************************************
    Private Sub subUR合計_アイテム_A(ByVal int取得 As Integer)
        Dim str前 As String
        Dim i As Integer

        str前 = mstr取得(int取得)

        For i = 1 To C_明細
            If gPara明細(i).blnGetFlag = True Then
                Dim strAs書 As String
                'それぞれ取得するアイテムの構文を追加する
                strAs書 = str前 & mstr明細(i)
                ' Each item sums one DATA column for one code and adds 0 otherwise. Items 1 to 5
                ' take DATA7 to DATA11 of DKUBN 0 rows, and item 6 takes DATA1 of DKUBN 3. Item 8
                ' tests KUBN 30 rather than DKUBN. Items 9 to 15 and 18 to 21 take DATA1 of DKUBN
                ' 30 to 40 in that order. For example, a DKUBN 0 row with DATA7 500 adds 500 to
                ' item 1 and nothing to the DATA1 items.
                Select Case i
                    Case 1
                        '総額･･･配列１
                        '↓売掛経過用に新設
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,Coalesce(A.DATA7 ,0 ),0)) AS " & strAs書
                    Case 2
                        '売上額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,Coalesce(A.DATA8 ,0 ),0)) AS " & strAs書
                    Case 3
                        '売上割引
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,Coalesce(A.DATA9 ,0 ),0)) AS " & strAs書
                    Case 4
                        '入金額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,Coalesce(A.DATA10 ,0 ),0)) AS " & strAs書
                    Case 5
                        '客数･･･配列５
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,Coalesce(A.DATA11 ,0 ),0)) AS " & strAs書
                    Case 6
                        '客単価･･･配列６
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,3,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    Case 7
                        '値引額･･･配列７
                        '総額にふくんでいるので ここにはない
                    Case 8
                        '消費税
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,30,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    Case 9
                        '内消費税
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,30,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    Case 10
                        '外売上額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,31,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    Case 11
                        '売上割戻
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,32,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    Case 12
                        '外売上 消費税
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,33,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    Case 13
                        '外売上 内消費税
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,34,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    Case 14
                        '内売掛残高
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,35,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                        '売上額，仮入金額
                    Case 15
                        '商品券売上額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,36,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    ' Items 7, 16, 17 and 22 to 27 add no column in this builder, so flagging them
                    ' leaves this query unchanged.
                    Case 16
                        '傾向事項
                        '仮想項目なので取得不要
                    Case 17
                        '伝票備考
                        '仮想項目なので取得不要
                    Case 18
                        '仮税金額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,37,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    Case 19
                        '仮税立替額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,38,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    Case 20
                        '仮入金額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,39,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    Case 21
                        '手数料売上
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,40,Coalesce(A.DATA1 ,0 ),0)) AS " & strAs書
                    Case 22
                        '手数料 消費税
                        '仮想項目なので取得不要
                    Case 23
                        '残高_部門
                        '仮想項目なので取得不要
                    Case 24
                        '残高_得意先
                        '仮想項目なので取得不要
                    Case 25
                        '売掛残高
                    Case 26
                        '翌日繰越
                        '仮想項目なので取得不要
                    Case 27
                        '翌月繰越
                        '仮想項目なので取得不要
                    Case Else
                End Select
            End If
        Next
    End Sub
    '************************************************************
    '売掛統合売上 伝票合計
    '************************************************************
    Private Sub subUR伝票合計_Bを取得(ByVal int取得 As Integer)

        '　WHERE カラムの初期化
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
        mstrSQL_Item = "" ''「伝票合計」テーブルは追加明細を取得しない
        mstrSQL_From = " FROM  URTZT A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        ' Only KUBN 0, DKUBN 100 rows are read, a different row set from the _A total, and
        ' subUR合計_アイテム_B sums their DATA1 to DATA5 directly.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN = 0 and A.DKUBN = 100 "
        mstrSQL_Group = ""
        Call subTable_Chk_Clear()
        '▼▼ 共通部分処理 ▼▼

        Call subUR合計KAURKAN_ADD_B()

        '共通のテーブル　WHERE カラムの作成
        Call subUR売掛_基本_A()
        ' The _B item builder is paired with the KUBN 0, DKUBN 100 rows; this query has no DKUBN 3
        ' companion-join option.
        Call subUR合計_アイテム_B(int取得)
        '▲▲ 共通部分処理 ▲▲

        Call subUR合計_Where()

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub
    ''' <summary>
    ''' Keeps only A rows dated exactly on a KAURKAN EDATE for the same customer and store, with no
    ''' SIMEDATE bound. For example, EDATE 130 keeps S_DATE 130 and drops 129.
    ''' </summary>
    Private Sub subUR合計KAURKAN_ADD_B()
        mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
        mstrSQL_From = mstrSQL_From & " SELECT Y.CD as ZKYAKU ,Y.TTENPO as ZTTENPO , Y.EDATE as ZEDATE FROM KAURKAN Y  "

        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"
        mstrSQL_From = mstrSQL_From & "  ON (     Z.ZTTENPO = A.TENPO "
        mstrSQL_From = mstrSQL_From & "       AND Z.ZKYAKU  = A.KYAKU "
        mstrSQL_From = mstrSQL_From & "       AND Z.ZEDATE  = A.S_DATE ) "
    End Sub
    '************************************************************
    '「伝票全合計」用のアイテムを取得
    '************************************************************
    Private Sub subUR合計_アイテム_B(ByVal int取得 As Integer)
        Dim str前 As String
        Dim i As Integer

        str前 = mstr取得(int取得)

        For i = 1 To C_明細
            If gPara明細(i).blnGetFlag = True Then
                Dim strAs書 As String
                'それぞれ取得するアイテムの構文を追加する
                strAs書 = str前 & mstr明細(i)
                ' Only items 1 to 5 produce columns, each the plain sum of DATA1 to DATA5 with
                ' nulls as 0. Every other flagged item is skipped, so the same flags give a
                ' different column set than the _A total.
                Select Case i
                    Case 1
                        '総額･･･配列１
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA1 ,0 )) AS " & strAs書
                        '↓売掛経過用に新設
                    Case 2
                        '売上額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA2 ,0 )) AS " & strAs書
                    Case 3
                        '売上割引
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA3 ,0 )) AS " & strAs書
                    Case 4
                        '入金額
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA4 ,0 )) AS " & strAs書
                    Case 5
                        '客数･･･配列５
                        mstrSQL_Item = mstrSQL_Item & " , +SUM(Coalesce(A.DATA5 ,0 )) AS " & strAs書
                    Case 6
                        '客単価･･･配列６
                    Case 7
                        '値引額･･･配列７

                    Case 8
                        '消費税
                    Case 9
                        '内消費税
                    Case 10
                        '外売上額
                    Case 11
                        '売上割戻
                    Case 12
                        '外売上 消費税
                    Case 13
                        '外売上 内消費税
                    Case 14
                        '内売掛残高
                        '売上額，仮入金額
                    Case 15
                        '商品券売上額
                    Case 16
                        '傾向事項
                    Case 17
                        '伝票備考
                    Case 18
                        '仮税金額
                    Case 19
                        '仮税立替額
                    Case 20
                        '仮入金額
                    Case 21
                        '手数料売上
                    Case 22
                        '手数料 消費税
                    Case 23
                        '残高_部門
                    Case 24
                        '残高_得意先
                    Case 25
                        '売掛残高
                    Case 26
                        '翌日繰越
                    Case 27
                        '翌月繰越
                    Case Else
                End Select
            End If
        Next
    End Sub
    '************************************************************
    '売掛統合売上 伝票明細 を取得
    '************************************************************
    Private Sub subUR伝票明細を取得(ByVal int取得 As Integer)

        '　WHERE カラムの初期化
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(4).strHinto
        mstrSQL_Item = ""
        ' A is matched to B on company, date, store, register, KUBN, customer and slip, with B
        ' limited to DKUBN 3. The (+) marks make C and D outer lookups, so a row with no product
        ' or department match is still returned, with blank names.
        mstrSQL_From = " FROM  URTZM A , URTZT B , SYOHN C , BUMON D "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
        ' Only KUBN 1 or 2 and MKUBN 0 or 1 rows are read; items 3, 7, 23 and 24 split amounts
        ' between these two KUBN values.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1 , 2 )"
        mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"

        mstrSQL_Where = mstrSQL_Where & "  AND A.KAISYA = B.KAISYA "
        mstrSQL_Where = mstrSQL_Where & "  AND A.S_DATE = B.S_DATE "
        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = B.TENPO "
        mstrSQL_Where = mstrSQL_Where & "  AND A.REGNO  = B.REGNO "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN   = B.KUBN "
        mstrSQL_Where = mstrSQL_Where & "  AND A.KYAKU  = B.KYAKU "
        mstrSQL_Where = mstrSQL_Where & "  AND A.DENP   = B.DENP "
        mstrSQL_Where = mstrSQL_Where & "  AND 3        = B.DKUBN "

        ' C and D are keyed on the configured company value rather than A.KAISYA; A.KAISYA is
        ' already limited to that same value above.
        mstrSQL_Where = mstrSQL_Where & "  AND  " & gintIni会社 & " = C.KAISYA(+)"

        ' With gintSyohnTenpoLock 1, every row looks products up under store 0; otherwise under
        ' the row's own store, where a missing product gives a blank SYOHNNM.
        If gintSyohnTenpoLock = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND  0 = C.TENPO(+)"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO    = C.TENPO(+)"
        End If
        mstrSQL_Where = mstrSQL_Where & "  AND  A.JAN    = C.CD(+)"
        mstrSQL_Where = mstrSQL_Where & "  AND  " & gintIni会社 & " = D.KAISYA(+)"
        mstrSQL_Where = mstrSQL_Where & "  AND  A.BUMON  = D.CD(+)"

        ' No grouping is used, each qualifying row is one result row, and subUR売掛_明細 selects raw
        ' values rather than sums.
        mstrSQL_Group = ""

        Call subTable_Chk_Clear()
        '▼▼ 共通部分処理 ▼▼
        Call subUR明細KAURKAN_ADD()

        '共通のテーブル　WHERE カラムの作成
        Call subUR売掛_基本()
        Call subUR売掛_明細(int取得)
        '▲▲ 共通部分処理 ▲▲
        mstrSQL_Item = mstrSQL_Item & " , NVL(C.NM   ,' ')  AS   SYOHNNM "
        mstrSQL_Item = mstrSQL_Item & " , NVL(D.NM   ,' ')  AS   BUMONNM "
        Call sub売掛_Where()
        ' mstrSQL_Group is not concatenated here, so anything a helper put there does not reach
        ' the detail query.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where
    End Sub
    'KAURKANテーブルの追加
    Private Sub subUR明細KAURKAN_ADD()

        ' Builds the same Z subquery, customer-to-code mapping and date window as
        ' subUR合計KAURKAN_ADD. The two copies are separate, so a change must be made in both to
        ' keep detail and total rows consistent.
        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZCD , K.CD as ZKYAKU " & _
                                            ",Y.TTENPO as ZTTENPO , MAX(Y.SDATE) as ZSDATE ,MAX(Y.EDATE) as ZEDATE "
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y , KMF K "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        mstrSQL_From = mstrSQL_From & "   AND Y.CD = DECODE(NVL(K.UOYACD, 0), 0, NVL(K.CD, 0), NVL(K.UOYACD, 0)) "
        mstrSQL_From = mstrSQL_From & "   GROUP BY Y.CD , K.CD , Y.TTENPO "

        mstrSQL_From = mstrSQL_From & " ) Z"

        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZKYAKU  = A.KYAKU "
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "

        If gblnKAUTKAN_Date_OFF = False Then
            'KAURKAN 日付条件
            If gblnKAZanGetSDateOut = False Then
                mstrSQL_Where = mstrSQL_Where & "  AND   Z.ZSDATE <= A.S_DATE "
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE < A.S_DATE "
            End If
            mstrSQL_Where = mstrSQL_Where & " AND Z.ZEDATE >= A.S_DATE "

        Else
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngFrom & " <= A.S_DATE "
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngTo & " >= A.S_DATE "
        End If

    End Sub
    '************************************************************
    '売掛統合売上 伝票明細　アイテムを取得
    '************************************************************
    Private Sub subUR売掛_明細(ByVal int取得 As Integer)
        Dim str前 As String
        Dim i As Integer

        str前 = mstr取得(int取得)

        For i = 1 To C_明細
            If gPara明細(i).blnGetFlag = True Then
                Dim strAs書 As String
                'それぞれ取得するアイテムの構文を追加する
                strAs書 = str前 & mstr明細(i)
                ' Items copy single row values with nulls as 0. Items 3 and 7 take URKEIS only for
                ' KUBN 2 or KUBN 1, and items 23 and 24 do the same with URKEI. For example, a
                ' KUBN 1 row with URKEIS 80 shows 0 for item 3 and 80 for item 7.
                Select Case i
                    Case 1
                        '総額･･･配列１
                        '↓売掛経過用に新設
                    Case 2
                        '売上額
                    Case 3
                        '売上割引
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.URKEIS ,0 ),0) AS " & strAs書
                    Case 4
                        '入金額
                        'DB上にないため加工が必要
                    Case 5
                        '客数･･･配列５
                        'DB上にないため加工が必要
                    Case 6
                        '客単価･･･配列６
                    Case 7
                        '値引額･･･配列７
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.URKEIS ,0 ),0) AS " & strAs書
                    Case 8
                        '消費税
                        'DB上にないため加工が必要
                    Case 9
                        '内消費税
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.KOSU  ,0 ) AS " & strAs書
                    Case 10
                        '外売上額
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.GYO  ,0 ) AS " & strAs書
                    Case 11
                        '売上割戻
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.BUMON ,0 ) AS " & strAs書
                    ' Some fragments put the alias directly after the expression without AS;
                    ' Oracle accepts this, giving the same column name.
                    Case 12
                        '外売上 消費税
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.JAN ,0 ) " & strAs書
                    Case 13
                        '外売上 内消費税
                        'DB上にないため加工が必要
                    Case 14
                        '内売掛残高
                        'DB上にないため加工が必要
                        '売上額，仮入金額
                    Case 15
                        '商品券売上額
                        'DB上にないため加工が必要
                    Case 16
                        '傾向事項
                        'DB上にないため加工が必要
                    Case 17
                        '伝票備考
                        'DB上にないため加工が必要
                    Case 18
                        '仮税金額
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKINS ,0 ) " & strAs書
                    Case 19
                        '仮税立替額
                        'DB上にないため加工が必要
                    Case 20
                        '仮入金額
                        'DB上にないため加工が必要
                    Case 21
                        '手数料売上
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.TAXKUBN ,0 ) " & strAs書
                    Case 22
                        '手数料 消費税
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKIN ,0 ) " & strAs書
                    Case 23
                        '残高_部門
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.URKEI ,0 ),0) AS " & strAs書
                    Case 24
                        '残高_得意先
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.URKEI ,0 ),0) AS " & strAs書
                    Case 25
                        '売掛残高
                        'DB上にないため加工が必要
                    Case 26
                        '翌日繰越
                        'DB上にないため加工が必要
                    Case 27
                        '翌月繰越
                        'DB上にないため加工が必要

                    Case 29
                        ''[入金額]
                        If gblnGetUkin = False Then Exit Select
                        ' Reached only when gblnGetUkin is True; otherwise Exit Select leaves the
                        ' Select and item 29 adds no column. Item 30 follows the same rule.
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.UKIN ,0 ) " & strAs書
                    Case 30
                        ''[入金額 消費税]
                        If gblnGetUkin = False Then Exit Select
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.UKINS ,0 ) " & strAs書
                    Case 31
                        ''[値引額]
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.NEBK ,0 ) " & strAs書
                    Case 32
                        ''[値引額 消費税]
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.NEBKS ,0 ) " & strAs書
                    ' A null DATEPAIED is returned as 0, so an unset date reads as 0.
                    Case 33
                        ''[入金完了日付]
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.DATEPAIED ,0 ) " & strAs書
                    Case 34
                        ''[承認ポイント]
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.APPLYPOINT ,0 ) " & strAs書
                End Select
            End If
        Next
    End Sub
    '************************************************************
    '「伝票全合計」用のWHERE条件の設定
    '************************************************************
    Private Sub subUR明細_Where()
        Dim i As Integer

        ' Applies the same store rule as subUR合計_Where to mstrSQL_Where: equality for equal
        ' bounds, nothing for 0 up to 99999 or more, and BETWEEN otherwise.
        For i = 1 To C_基本
            With gPara基本(i)
                If .blnWhereFlag = True Then
                    Select Case i
                        Case 5, 6
                            '客数、客単価･･･配列5，６  何もしない
                        Case 1
                            '期間･･･配列1 指定しない
                        Case 2
                            '店舗･･･配列2
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
                            Else
                                If .lngFrom = 0 And .lngTo >= 99999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If

                        Case 3
                            '販売区分･･･配列3
                        Case 4
                            '商品分類･･･配列4
                    End Select
                End If
            End With
        Next
    End Sub
    '************************************************************
    '売掛統合売上 売掛残高データを取得
    '************************************************************
    Private Sub subUR売掛残高を取得(ByVal int取得 As Integer)
        ' Builds the balance query from URTZT rows joined to KMF B for names, together with the Z
        ' subquery. Names are looked up with Z.ZCD, the mapped KAURKAN code, against B.CCD, not
        ' with A.KYAKU.
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  URTZT A , KMF B "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "

        ' Setting gblnDkubn0_Get adds DKUBN 0 rows; otherwise only DKUBN 3 and 30 to 40 are read.
        If gblnDkubn0_Get = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 3,30,31,32,33,34,35,36,37,38,39,40 )"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 0,3,30,31,32,33,34,35,36,37,38,39,40 )"
        End If

        mstrSQL_Where = mstrSQL_Where & "  AND  " & gintIni会社 & " = B.KAISYA(+)"
        ' This condition names Z, which only subUR残高KAURKAN_ADD adds to FROM, so that call must
        ' run before mstrSQL is assembled for the statement to be valid.
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZCD    = B.CCD(+)"

        mstrSQL_Group = ""
        Call subTable_Chk_Clear()
        Call subUR残高KAURKAN_ADD()
        Call subUR売掛_基本()
        Call subUR売掛残高_アイテム(int取得)
        ' MIN keeps the name columns as aggregate expressions, and NVL gives a single space where
        ' the outer join finds no KMF row.
        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.NM   ,' ')) AS   KYAKUNM "
        mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.KANA ,' ')) AS   KYAKUKANA "
        Call subUR売掛残高_Where()
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
    End Sub
    ''' <summary>
    ''' Z here carries the largest SIMEDATE and SDATE per code, customer and store, using the same
    ''' UOYACD-or-CD mapping as the other KAURKAN helpers.
    ''' </summary>
    Private Sub subUR残高KAURKAN_ADD()

        mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZCD , K.CD as ZKYAKU " & _
                                            ",Y.TTENPO as ZTTENPO , MAX(Y.SIMEDATE) as ZSIMEDATE , MAX(Y.SDATE) as ZSDATE　"
        mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y , KMF K "
        mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
        mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
        mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
        mstrSQL_From = mstrSQL_From & "   AND Y.CD = DECODE(NVL(K.UOYACD, 0), 0, NVL(K.CD, 0), NVL(K.UOYACD, 0)) "
        mstrSQL_From = mstrSQL_From & "   GROUP BY Y.CD , K.CD , Y.TTENPO "

        mstrSQL_From = mstrSQL_From & " ) Z"

        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZKYAKU  = A.KYAKU "
        mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "

        ' When date conditions are on, rows must fall after ZSIMEDATE and before ZSDATE, or on
        ' ZSDATE too when gblnKAZanGetEDateIN is True. For example, ZSIMEDATE 100 and ZSDATE 130
        ' keep S_DATE 101 to 129, or 101 to 130.
        If gblnKAUTKAN_Date_OFF = False Then
            '2000.09.18
            'KAURKAN 日付条件
            mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSIMEDATE < A.S_DATE "
            If gblnKAZanGetEDateIN = False Then
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE    > A.S_DATE "
            Else
                mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZSDATE    >= A.S_DATE "
            End If
        Else
            ' Otherwise the period bounds of gPara基本(1) replace Z's dates with the same
            ' strictness: From is exclusive here, unlike the inclusive From in the other KAURKAN
            ' helpers. For example, From 100 and To 130 keep 101 to 129, or 101 to 130 with
            ' gblnKAZanGetEDateIN.
            mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngFrom & " < A.S_DATE "
            If gblnKAZanGetEDateIN = False Then
                mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngTo & " > A.S_DATE "
            Else
                mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngTo & " >= A.S_DATE "
            End If
        End If

    End Sub
End Class
