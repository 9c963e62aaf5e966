' Builds Oracle SELECT statements for receivable (URTZT) and payable (SITZT) detail lists and
' leaves the finished text in mstrSQL for the caller to run. Each entry method resets the shared
' pieces mstrSQL_Head, _Item, _From, _Where and _Group, calls subTable_Chk_Clear, and adds break
' keys with a base routine. It then widens the FROM clause, appends aggregate columns and appends
' range or join conditions. Last, it concatenates the pieces in clause order. Conditions come from
' gPara基本 entries (blnWhereFlag, lngFrom, lngTo). The balance and carry-forward queries join each
' row to the derived table Z, which holds the latest KUBN 0 / DKUBN 100 date for each customer and
' store before the start date.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic
Imports clsCommDB

Partial Public Class mFrm買掛売掛明細
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Builds the receivable slip-total query: undeleted rows of the company with DKUBN 0 or 30 to
	''' 40, grouped by the chosen break keys. The steps must run in this order: sub売掛_基本 appends to
	''' the freshly reset Head and Group strings, and the item and where builders append after it.
	''' int取得 is passed on to the item builder.
	''' </summary>
	Private Sub sub対象額伝票合計を取得(ByVal int取得 As Integer)
		mstrSQL = ""
		
		mstrSQL_Head = " SELECT "
		mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
		
		mstrSQL_Item = ""
		
		mstrSQL_From = " FROM  URTZT A "
		
		mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
		'売掛の対象額用伝票区分取込


        mstrSQL_Where &= "  AND A.DKUBN IN ( 0,30,31,32,33,34,35,36,37,38,39,40 )"

        mstrSQL_Group = ""

        subTable_Chk_Clear()

        sub売掛_基本()

        sub売掛明細_From()

        sub売掛_アイテム(int取得)

        sub対象額伝票合計_Where()

        ' Pieces are joined in SQL clause order, so each builder only has to append to its own
        ' piece.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
		
	End Sub
	
	''' <summary>
	''' Appends a balance window that runs through lngFrom. It keeps rows dated after the pair's
	''' latest KUBN 0 / DKUBN 100 date in Z and on or before lngFrom, and ties store and customer to
	''' Z. Only entries with blnWhereFlag set contribute, and lngTo is not read.
	''' </summary>
	Private Sub sub対象額残高_Where()
		
		Dim i As Integer
		
		For i = 1 To C_基本
			
			With gPara基本(i)
				
				If .blnWhereFlag = True Then
					
					Select Case i
						Case 5, 6 '区分と
							'ブレイクには適用しない
						Case 1 '日付
							
							' Z.ZS_DATE is 0 for a customer/store pair with no such row, so every
							' row up to lngFrom then passes.
							mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE > Z.ZS_DATE "
							
							mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE <= " & .lngFrom
							
						Case 2 '店舗
							
							mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "
							
						Case 3 '債権部門
							
						Case 4 '得意先(社）
							mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "
						Case Else
					End Select
					
				End If
				
			End With
			
		Next 
		
	End Sub
	
	''' <summary>
	''' Appends range filters for the slip-total query. Date and store follow the same three-way
	''' rule. Equal bounds give an equality test, and the full range (0 to 99999999 for dates, 0 to
	''' 99999 for stores) adds nothing. Anything else becomes an inclusive BETWEEN. Example: store
	''' From 3, To 3 gives A.TENPO = 3, and From 3, To 8 gives A.TENPO BETWEEN 3 AND 8.
	''' </summary>
	Private Sub sub対象額伝票合計_Where()
        Dim i As Integer
        For i = 1 To C_基本
            With gPara基本(i)

                If .blnWhereFlag = True Then

                    Select Case i
                        Case 5, 6 '区分と
                            'ブレイクには適用しない
                        Case 1 '日付

                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE = " & .lngFrom
                            ElseIf .lngFrom = 0 And .lngTo >= 99999999 Then
                            Else
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE" & _
                                " BETWEEN " & .lngFrom & _
                                " AND " & .lngTo

                            End If
                        Case 2 '店舗

                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
                            ElseIf .lngFrom = 0 And .lngTo >= 99999 Then
                            Else
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO" & _
                                " BETWEEN " & .lngFrom & _
                                " AND " & .lngTo
                            End If
                        Case 3 '債権部門

                        Case 4 '得意先(社）
                            ' The customer is not range-filtered here; it is only tied to
                            ' Z.ZKYAKU, so the customer restriction comes from the rows of Z.
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "

                        Case Else

                    End Select

                End If

            End With

        Next

    End Sub
	
	''' <summary>
	''' Builds the receivable balance query: undeleted rows of the company joined to Z on store and
	''' grouped by the break keys. Balance columns come from sub売掛残高_アイテム, and the before-period
	''' window comes from sub売掛残高_Where.
	''' </summary>
	Private Sub sub売掛の売掛残高を取得(ByVal int取得 As Integer)
		
		'----------------------------------------------------------
		'データ項目   ０：売掛区分＆伝票
		'                         対象額    ＝ 発生額 ー 入金額
		'                         消費税額　＝ 消費税発生額 ー 消費税入金額
		'
		'抽出条件     ０：売掛区分＆伝票
		'                         日付区分　＝売り上がった日付を探す時の条件
		'                         本部区分　＝売り上がった債権部門を探す時の条件
		'
		'                         発生額 ＝
		'
		'----------------------------------------------------------
		mstrSQL = ""
		
		mstrSQL_Head = " SELECT "
		mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
		
		mstrSQL_Item = ""
		
		mstrSQL_From = " FROM  URTZT A "
		
		mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
		'売掛の売掛残高用伝票区分取込
		
#If cloud_ver = False Then
        ' With cloud_ver False, DKUBN 3 and 30 to 40 are read, plus DKUBN 0 when gblnDkubn0_Get is
        ' True. With cloud_ver True, no DKUBN condition is added.
        If gblnDkubn0_Get = False Then '売掛明細区分は、".KUBN = 10"の時、".dkubn = 0"も抽出
            mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 3,30,31,32,33,34,35,36,37,38,39,40 )"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 0,3,30,31,32,33,34,35,36,37,38,39,40 )"
        End If
#End If

        ' The store join is added unconditionally, so Z's store column limits rows even when the
        ' store criterion is off.
        mstrSQL_Where &= "  AND A.TENPO  = Z.ZTENPO "
		
		mstrSQL_Group = ""
		
		subTable_Chk_Clear()
		
		sub売掛_基本()
		
		sub売掛_From()
		
		sub売掛残高_アイテム(int取得)
		
		sub売掛残高_Where()
		
		mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
		
	End Sub
	
	''' <summary>
	''' Appends one aggregate column for each detail index i whose gPara明細(i).blnGetFlag is set. Its
	''' alias is the prefix mstr取得(int取得) followed by mstr明細(i). Indices with no code under their
	''' Case (2, 5, 6, and any not listed) add nothing even when selected.
	''' </summary>
	Private Sub sub売掛残高_アイテム(ByVal int取得 As Integer)
		
		Dim i As Integer
		Dim str項目名 As String
		Dim str前 As String

        str前 = mstr取得(int取得)

        For i = 1 To C_明細

            If gPara明細(i).blnGetFlag = True Then

                str項目名 = str前 & mstr明細(i)

                Select Case i

                    Case 1 '消費税区分＆対象額

                        ' Target amount = DATA1 of KUBN 1 and KUBN 2 rows with DKUBN 3, minus
                        ' DATA1 of KUBN 30 rows; NVL turns nulls into 0. Example: KUBN 1 = 100,
                        ' KUBN 2 = 50, KUBN 30 = 20 gives 100 + 50 − 20 = 130, and KUBN 1 or 2
                        ' rows with another DKUBN add 0.
                        mstrSQL_Item = mstrSQL_Item & " , " & "+SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) "

                        mstrSQL_Item = mstrSQL_Item & "   +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) "

                        mstrSQL_Item = mstrSQL_Item & "   -SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & str項目名

                    Case 2 '消費税区分＆消費税

                    Case 3 '売掛区分＆売上高

                        mstrSQL_Item = mstrSQL_Item & " , " & "+SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & str項目名

                    Case 4 '売掛区分＆売掛金元帳-伝票№

                        ' Sums DATA10 only for DKUBN 0 rows; every other DKUBN contributes 0.
                        mstrSQL_Item = mstrSQL_Item & " , " & "+SUM(DECODE (A.DKUBN ,0,NVL(A.DATA10 ,0 ),0)) AS " & str項目名

                    Case 5, 6


                    Case 7 '一般　消費税控除対象額

                        mstrSQL_Item = mstrSQL_Item & " , " & "+SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & str項目名

                    Case 8 '一般　消費税

                        mstrSQL_Item = mstrSQL_Item & " , " & "+SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & str項目名


                    Case 16 '摘要１

                        ' MIN picks one memo per group; nulls are read as a single space, so an
                        ' all-null group yields ' '.
                        mstrSQL_Item = mstrSQL_Item & " , " & "MIN(NVL(A.MEMO1  ,' ')) AS " & str項目名

                    Case 17 '摘要２

                        mstrSQL_Item = mstrSQL_Item & " , " & "MIN(NVL(A.MEMO2  ,' ')) AS " & str項目名

                    Case 20

                        ' Sums DATA10 and DATA11 over every row of the group, with no KUBN or
                        ' DKUBN filter.
                        mstrSQL_Item = mstrSQL_Item & " , " & "+SUM( NVL(A.DATA10, 0) ) "
                        mstrSQL_Item = mstrSQL_Item & "   +SUM( NVL(A.DATA11, 0) ) AS " & str項目名

                    Case 25 '経理用　売掛　入金　消費

                        ' Cases 25 to 27 each sum one raw column (DATA7, DATA8, DATA9) over the
                        ' whole group, with no KUBN filter.
                        mstrSQL_Item = mstrSQL_Item & " , " & "+SUM( NVL(A.DATA7, 0) ) AS " & str項目名

                    Case 26 '経理用　売掛　売上　消費

                        mstrSQL_Item = mstrSQL_Item & " , " & "+SUM( NVL(A.DATA8, 0) ) AS " & str項目名

                    Case 27 '経理用　売掛　前受　消費

                        mstrSQL_Item = mstrSQL_Item & " , " & "+SUM( NVL(A.DATA9, 0) ) AS " & str項目名

                End Select

            End If

        Next

    End Sub

	''' <summary>
	''' Appends the window for the balance brought into the period: rows dated after Z.ZS_DATE and
	''' strictly before lngFrom, so the start date itself is left to the period. Example: ZS_DATE 5
	''' and lngFrom 10 sum the rows dated 6 to 9.
	''' </summary>
	Private Sub sub売掛残高_Where()
		
		Dim i As Integer
		
		For i = 1 To C_基本
			With gPara基本(i)
				If .blnWhereFlag = True Then
					Select Case i
						Case 5, 6 '区分
							'ブレイクには適用しない
						Case 1 '日付
							mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE > Z.ZS_DATE "
							mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE < " & .lngFrom
						Case 2 '店舗
							mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "
						Case 3 '債権部門
						Case 4 '得意先(社）
							mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "
					End Select
				End If
			End With
		Next 
		
	End Sub
	
	''' <summary>
	''' Builds the tax balance query from DKUBN 0 rows only, joined to Z on store, and reuses the
	''' balance column builder sub売掛残高_アイテム. Its window, from sub消費税残高_Where, includes lngFrom
	''' itself, unlike the receivable balance.
	''' </summary>
	Private Sub sub消費税残高を取得(ByVal int取得 As Integer)
		
		'----------------------------------------------------------
		'データ項目   ０：消費税残高
		'                         消費税額　＝ 消費税発生額 ー 消費税入金額
		'
		'抽出条件     ０：売掛区分＆伝票
		'                         日付区分　＝売り上がった日付を探す時の条件
		'                         本部区分　＝売り上がった債権部門を探す時の条件
		'
		'                         発生額 ＝
		'
		'----------------------------------------------------------
		mstrSQL = ""
		
		mstrSQL_Head = " SELECT "
		mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
		
		mstrSQL_Item = ""
		
		mstrSQL_From = " FROM  URTZT A "
		
		mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
		'消費税の消費税区分
		
		mstrSQL_Where = mstrSQL_Where & "   AND A.DKUBN = 0 "
		mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = Z.ZTENPO "
		
		mstrSQL_Group = ""
		
		subTable_Chk_Clear()
		
		sub売掛_基本()
		
		sub売掛_From()
		
		sub売掛残高_アイテム(int取得)
		
		sub消費税残高_Where()
		
		mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
		
	End Sub
	
	''' <summary>
	''' Builds the tax slip-total query from DKUBN 0 rows only, with the detail FROM clause, the
	''' general item builder and the inclusive From/To filters of sub消費税伝票合計_Where.
	''' </summary>
	Private Sub sub消費税伝票合計を取得(ByVal int取得 As Integer)
		
		'----------------------------------------------------------
		'データ項目   ０：消費税
		'                         対象額    ＝ 発生額 ー 入金額
		'                         消費税額　＝ 消費税発生額 ー 消費税入金額
		'
		'抽出条件     ０：売掛区分＆伝票
		'                         日付区分　＝売り上がった日付を探す時の条件
		'                         本部区分　＝売り上がった債権部門を探す時の条件
		'
		'----------------------------------------------------------
		mstrSQL = ""
		
		mstrSQL_Head = " SELECT "
		mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
		
		mstrSQL_Item = ""
		
		mstrSQL_From = " FROM  URTZT A "
		
		mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
		
		'消費税の消費税区分
		
		mstrSQL_Where = mstrSQL_Where & "   AND A.DKUBN = 0 "
		mstrSQL_Group = ""
		
		subTable_Chk_Clear()
		
		sub売掛_基本()
		
		sub売掛明細_From()
		
		sub売掛_アイテム(int取得)
		
		sub消費税伝票合計_Where()
		
		mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
		
	End Sub
	
	''' <summary>
	''' Same window as sub対象額残高_Where: after Z.ZS_DATE up to and including lngFrom, with store and
	''' customer tied to Z.
	''' </summary>
	Private Sub sub消費税残高_Where()
		
		Dim i As Integer
		
		For i = 1 To C_基本
			With gPara基本(i)
				If .blnWhereFlag = True Then
					Select Case i
						Case 5, 6 '区分と
							'ブレイクには適用しない
						Case 1 '日付
							mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE > Z.ZS_DATE "
							mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE <= " & .lngFrom
						Case 2 '店舗
							mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "
						Case 3 '債権部門
						Case 4 '得意先(社）
							mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "
						Case Else
					End Select
				End If
			End With
		Next 
		
	End Sub
	
	''' <summary>
	''' Same rules as sub対象額伝票合計_Where: equality for equal bounds, nothing for the full range,
	''' BETWEEN otherwise, and a customer match to Z.
	''' </summary>
	Private Sub sub消費税伝票合計_Where()
		
		Dim i As Integer
		
		For i = 1 To C_基本
			With gPara基本(i)
				If .blnWhereFlag = True Then
					Select Case i
						Case 5, 6 '区分と
							'ブレイクには適用しない
						Case 1 '日付
							If .lngFrom = .lngTo Then
								mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE = " & .lngFrom
							ElseIf .lngFrom = 0 And .lngTo >= 99999999 Then 
							Else
								mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE" & " BETWEEN " & .lngFrom & " AND " & .lngTo
							End If
						Case 2 '店舗
							If .lngFrom = .lngTo Then
								mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
							ElseIf .lngFrom = 0 And .lngTo >= 99999 Then 
							Else
								mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO" & " BETWEEN " & .lngFrom & " AND " & .lngTo
							End If
						Case 3 '債権部門
						Case 4 '得意先(社）
							mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "
						Case Else
					End Select
				End If
			End With
		Next 
		
	End Sub
	
	''' <summary>
	''' Builds the carry-forward query from KUBN 0 / DKUBN 100 rows only, joined to Z on store. When
	''' the date criterion is set, sub売掛繰越_Where keeps the rows dated exactly Z.ZS_DATE, the latest
	''' such date before the start for each pair. sub売掛繰越_アイテム sums their DATA1.
	''' </summary>
	Private Sub sub売掛の繰越残高を取得(ByVal int取得 As Integer)
		
		'----------------------------------------------------------
		'データ項目   ０：売掛区分＆伝票
		'                         対象額    ＝ 発生額 ー 入金額
		'                         消費税額　＝ 消費税発生額 ー 消費税入金額
		'
		'抽出条件     ０：売掛区分＆伝票
		'                         日付区分　＝売り上がった日付を探す時の条件
		'                         本部区分　＝売り上がった債権部門を探す時の条件
		'
		'                         発生額 ＝
		'
		'----------------------------------------------------------
		mstrSQL = ""
		
		mstrSQL_Head = " SELECT "
		mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
		
		mstrSQL_Item = ""
		
		mstrSQL_From = " FROM  URTZT A "
		
		mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
		mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN = 0 AND  DKUBN = 100 "
		
        mstrSQL_Where &= "  AND A.TENPO  = Z.ZTENPO "

        mstrSQL_Group = ""
		
		subTable_Chk_Clear()
		
		sub売掛_基本()
		
		sub売掛_From()
		
		sub売掛繰越_アイテム(int取得)
		
		sub売掛繰越_Where()
		
		mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
		
	End Sub
	
	''' <summary>
	''' Appends the derived table Z: one row per customer and store pair. Its ZS_DATE is the latest
	''' date of a KUBN 0 / DKUBN 100 row before gPara基本(1).lngFrom, or 0 when there is none. X
	''' cross-joins KMF customers (kakflg 0, optionally limited by gPara基本(11)) with every TENPO
	''' store of the company. N is outer-joined with Oracle (+), so pairs without such a row still
	''' appear.
	''' </summary>
	Private Sub sub売掛_From()
		
		mstrSQL_From = mstrSQL_From & " ,(SELECT "
		mstrSQL_From = mstrSQL_From & "    NVL(X.Wcd ,0 )      AS ZKYAKU "
        mstrSQL_From &= "   ,NVL(X.VCD ,0)       AS ZTENPO "
        ' MAX over the outer-joined NDATE collapses each pair to one date, and NVL turns a missing
        ' date into 0.
        mstrSQL_From &= "   ,MAX(NVL(N.NDATE,0)) AS ZS_DATE "


        mstrSQL_From &= "   FROM "
        mstrSQL_From &= "       ( SELECT  NVL(W.CD ,0) AS WCD , NVL(V.CD,0) AS VCD , NVL(W.UOYACD,0) AS WUOYACD "

        mstrSQL_From &= "           FROM  KMF W , TENPO V "
        mstrSQL_From &= "          WHERE W.KAISYA = " & gintIni会社
        mstrSQL_From &= "            AND W.kakflg = 0 "

        With gPara基本(11)

            If .blnWhereFlag = True Then

                If .lngFrom = .lngTo Then

                    mstrSQL_From = mstrSQL_From & "  AND  W.KYAKUKUBN = " & .lngFrom

                ElseIf .lngFrom = 0 And .lngTo >= 99999 Then
                Else
                    mstrSQL_From = mstrSQL_From & "  AND  W.KYAKUKUBN" & " BETWEEN " & .lngFrom & " AND " & .lngTo
                End If
            End If
        End With

        mstrSQL_From = mstrSQL_From & "            AND V.KAISYA = " & gintIni会社
        mstrSQL_From &= "                                     ) X "
        mstrSQL_From &= "      ,( select NVL(M.KYAKU,0) AS NKYAKU ,NVL(M.TENPO,0) AS NTENPO "
        mstrSQL_From &= "              ,NVL(MAX(M.S_DATE),0) AS NDATE "
        mstrSQL_From &= "          FROM URTZT M "
        mstrSQL_From &= "         WHERE M.KAISYA = " & gintIni会社 & " AND M.DELDATE = 0 "
        ' The start date is read here even when the date criterion's blnWhereFlag is off.
        mstrSQL_From &= "           AND M.S_DATE <" & gPara基本(1).lngFrom
        mstrSQL_From &= "           AND M.KUBN = 0 "
        mstrSQL_From &= "           AND M.DKUBN = 100 "
        mstrSQL_From &= "         GROUP BY M.KYAKU , M.TENPO  ) N "
        mstrSQL_From &= " WHERE X.wCD     = N.Nkyaku(+) "
        mstrSQL_From &= "   AND X.VCD     = N.NTENPO(+) "

        With gPara基本(2)
            If .blnWhereFlag = True Then
                If .lngFrom = .lngTo Then
                    mstrSQL_From = mstrSQL_From & "  AND  X.VCD = " & .lngFrom
                ElseIf .lngFrom = 0 And .lngTo >= 99999 Then
                Else
                    mstrSQL_From = mstrSQL_From & "  AND  X.VCD" & " BETWEEN " & .lngFrom _
                                                            & " AND " & .lngTo
                End If
            End If
        End With
        '基本(4)は内部コードに変更になっている
        With gPara基本(4)
            ' The customer criterion is applied whether or not its blnWhereFlag is set. It
            ' compares WUOYACD when nonzero, else the customer's own code. Example: CD 120 with
            ' UOYACD 100 matches From 100, To 100, while CD 120 with UOYACD 0 needs 120 in range.
            ' The range 0 to 9999999999999 adds nothing.
            If .lngFrom = .lngTo Then
                mstrSQL_From = mstrSQL_From & "  AND DECODE(NVL(X.WUOYACD,0),0,NVL(X.WCD,0),NVL(X.WUOYACD,0)) = " & .lngFrom

            ElseIf .lngFrom = 0 And .lngTo >= 9999999999999 Then
            Else
                mstrSQL_From = mstrSQL_From & "  AND DECODE(NVL(X.WUOYACD,0),0,NVL(X.WCD,0),NVL(X.WUOYACD,0))" & " BETWEEN " & .lngFrom _
                                                        & " AND " & .lngTo

            End If
        End With
        ' Grouping by customer and store keeps Z at one row per pair.
        mstrSQL_From &= " GROUP BY X.WCD , X.VCD "
        mstrSQL_From &= "  ) Z "


    End Sub

	''' <summary>
	''' Produces only detail 1 for the carry-forward query: a plain DATA1 sum with no KUBN split,
	''' since the WHERE already limits rows to KUBN 0 / DKUBN 100.
	''' </summary>
	Private Sub sub売掛繰越_アイテム(ByVal int取得 As Integer)
		
		Dim str項目名 As String
		Dim str前 As String
		
		str前 = mstr取得(int取得)
		
		If gPara明細(1).blnGetFlag = True Then
			
			str項目名 = str前 & mstr明細(1)
			
			mstrSQL_Item = mstrSQL_Item & " ,+SUM(NVL(A.DATA1 ,0 ))　AS " & str項目名
			
		End If
		
	End Sub
	
	''' <summary>
	''' Adds the break keys mintGroup(0) to mintGroup(mintGROUP_Max) to both the SELECT list and
	''' GROUP BY, in that order. Index 0 opens GROUP BY without a comma. Later keys get a comma on
	''' both sides unless the key is 3, 7 or above C_ヒント. Example: mintGroup = {2, 4} gives
	''' NVL(A.TENPO,0) AS …, NVL(A.KYAKU,0) AS … and GROUP BY A.TENPO , A.KYAKU.
	''' </summary>
	Private Sub sub売掛_基本()
		
		Dim i As Integer
		Dim int基本 As Integer
		
		For i = 0 To mintGROUP_Max
			
			int基本 = mintGroup(i)
			
			If i = 0 Then
				mstrSQL_Group = mstrSQL_Group & " GROUP BY  "
			ElseIf int基本 = 3 Or int基本 = 7 Or int基本 > C_ヒント Then 
			Else
				mstrSQL_Head = mstrSQL_Head & " , "
				mstrSQL_Group = mstrSQL_Group & " , "
			End If
			
			Select Case int基本
				Case 1 '日付区分
					mstrSQL_Head = mstrSQL_Head & " NVL(A.S_DATE ,0 ) AS  " & mstr基本(int基本)
					mstrSQL_Group = mstrSQL_Group & " A.S_DATE "
				Case 2 '店舗
					mstrSQL_Head = mstrSQL_Head & " NVL(A.TENPO ,0 ) AS  " & mstr基本(int基本)
					mstrSQL_Group = mstrSQL_Group & " A.TENPO "
				Case 3 '債権部門
				Case 4 '得意先
					mstrSQL_Head = mstrSQL_Head & " NVL(A.KYAKU,  0 ) AS " & mstr基本(int基本)
					mstrSQL_Group = mstrSQL_Group & " A.KYAKU "
				Case 5 '初期　売掛　区分
					mstrSQL_Head = mstrSQL_Head & " NVL(A.KUBN,  0 ) AS " & mstr基本(int基本)
					mstrSQL_Group = mstrSQL_Group & " A.KUBN "
				Case 6 '初期　売掛　伝票四
					mstrSQL_Head = mstrSQL_Head & " NVL(A.DENP,  0 ) AS " & mstr基本(int基本)
					mstrSQL_Group = mstrSQL_Group & " A.DENP "
				' Keys 3 and 7 select nothing, which is why the separator step above skips them;
				' key 8 is the one that selects DKUBN.
				Case 7 '初期　売掛　伝票区分
				Case 8 '初期　売掛　伝票区分
					mstrSQL_Head = mstrSQL_Head & " NVL(A.DKUBN,  0 ) AS " & mstr基本(int基本)
					mstrSQL_Group = mstrSQL_Group & " A.DKUBN "
				Case 9 '請求№
					mstrSQL_Head = mstrSQL_Head & " NVL(A.REGNO,  0 ) AS " & mstr基本(int基本)
					mstrSQL_Group = mstrSQL_Group & " A.REGNO "
				Case 10 '請求行;
					mstrSQL_Head = mstrSQL_Head & " NVL(A.GYO,  0 ) AS " & mstr基本(int基本)
					mstrSQL_Group = mstrSQL_Group & " A.GYO "
				Case Else
			End Select
			
		Next 

    End Sub

    ''' <summary>
    ''' Keeps only rows dated exactly Z.ZS_DATE, the latest KUBN 0 / DKUBN 100 date before the
    ''' start, and ties store and customer to Z.
    ''' </summary>
    Private Sub sub売掛繰越_Where()

        Dim i As Integer

        For i = 1 To C_基本
            With gPara基本(i)
                If .blnWhereFlag = True Then
                    Select Case i
                        Case 5, 6

                        Case 1 '日付
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE = Z.ZS_DATE "
                        Case 2 '店舗
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = Z.ZTENPO "
                        Case 3 '債権部門
                        Case 4 '得意先(社）
                            mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "
                        Case Else
                    End Select
                End If
            End With
        Next


    End Sub

    ''' <summary>
    ''' Builds the payable slip-total query on SITZT with hint 7. It adds no derived table and
    ''' leaves the break keys, totals and filters to sub買掛_基本, sub買掛_合計 and sub買掛_Where.
    ''' </summary>
    Private Sub sub買掛の伝票合計を取得(ByVal int取得 As Integer)

        mstrSQL = ""

        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(7).strHinto

        mstrSQL_Item = ""

        mstrSQL_From = " FROM  SITZT A "

        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社

        '買掛消込

        If gintUriITAK_ON = 0 Then
            '買掛の対象額用伝票区分取込
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "
        Else
            ' When gintUriITAK_ON is nonzero, rows with DELDATE 1109 are read as well as undeleted
            ' ones.
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

#If cloud_ver = False Then
        ' Under cloud_ver False, KUBN 20 is left out when gblnKubn20_Out is True. Under cloud_ver
        ' True, no KUBN filter is added.
        If gblnKubn20_Out = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,11,12,20,21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,11,12,   21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        End If
#End If

        ' With gintITAK_Off at 1, rows whose ITAK is 1 are dropped; rows with a null ITAK also
        ' fail the != test in SQL.
        If gintITAK_Off = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If

        mstrSQL_Group = ""

        subTable_Chk_Clear()

        sub買掛_基本()

        sub買掛_合計(int取得)

        sub買掛_Where()

        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group

    End Sub

End Class
