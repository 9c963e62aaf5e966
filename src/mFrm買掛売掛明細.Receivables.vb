' Builds Oracle SELECT statements for a receivables and payables ledger: carry-forward balances,
' slip totals, slip lines and DKUBN 0 amounts. Each builder resets the shared fragments
' mstrSQL_Head, mstrSQL_Item, mstrSQL_From, mstrSQL_Where and mstrSQL_Group, then calls helpers
' that only append to them. The helpers run in a fixed order: grouping keys, then extra FROM
' views, then item columns, then WHERE conditions. The fragments are then joined into mstrSQL for
' the caller. The choices come from form-wide settings: mintGroup picks the grouping keys, gPara明細
' get flags pick the columns, and gPara基本 WHERE flags with their From/To bounds pick the filters.
Option Strict Off
Option Explicit On

Imports clsCommDB
Imports clsKMF
Imports clsSNAME

Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports Oracle.DataAccess.Client

Partial Public Class mFrm買掛売掛明細
	Inherits System.Windows.Forms.Form
	
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           TABLE  SELECT 項目設定
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub subUR売掛残高_アイテム(ByVal int取得 As Integer)
		' Appends one aggregate column for each detail item whose get flag is set, aliased as
		' mstr取得(int取得) followed by mstr明細(i). Every fragment starts with a comma, so the head
		' must already end in a column. VB's Select Case does not fall through, so the empty cases
		' (2, 5, 6, 9 to 12) add nothing even when flagged, and so does any number not listed.
		Dim i As Integer
		Dim strAS As String
		Dim str前 As String
		
		' --------------------------------------------------------------------- 項目設定 start
		str前 = mstr取得(int取得)
		
		For i = 1 To C_明細
			If gPara明細(i).blnGetFlag = TRUE Then
				strAS = str前 & mstr明細(i)
				
				Select Case i
					' Carry-forward adds the DKUBN 3 amounts of KUBN 1 and KUBN 2 and subtracts
					' every KUBN 30 amount. Rows (KUBN 2, DKUBN 3, DATA1 500), (KUBN 1, DKUBN 3,
					' DATA1 200) and (KUBN 30, DATA1 100) give 500 + 200 - 100 = 600. The KUBN 30
					' term does not test DKUBN.
					Case 1
						' 売掛繰越
						
						mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) "
						mstrSQL_Item = mstrSQL_Item & "   +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) "
						mstrSQL_Item = mstrSQL_Item & "   -SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & strAS
						
					Case 2
					Case 3
						' 売上
						mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & strAS
					' Sums DATA10 of DKUBN 0 rows whatever their KUBN, so a query whose WHERE
					' excludes DKUBN 0 gets 0 here.
					Case 4
						' 入金
						mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,NVL(A.DATA10 ,0 ),0)) AS " & strAS
					Case 5
					Case 6
					Case 7
						' 仕入
						mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & strAS
					Case 8
						' 返品
						mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & strAS
					Case 9
					Case 10
					Case 11
					Case 12
						
					Case 16
						' 摘要１
						mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO1  ,' ')) AS " & strAS
					Case 17
						' 摘要２
						mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO2  ,' ')) AS " & strAS
						
					' Adds DATA10 and DATA11 over every row of the group with no DKUBN test, so it
					' covers rows that the item 4 column leaves out.
					Case 20
						' 現金額計
						mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA10, 0) ) "
						mstrSQL_Item = mstrSQL_Item & "   +SUM( NVL(A.DATA11, 0) ) AS " & strAS
						
					Case 25
						' 現金
						mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA7, 0) ) AS " & strAS
					Case 26
						' 手形
						mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA8, 0) ) AS " & strAS
					Case 27
						' 小切手
						mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA9, 0) ) AS " & strAS
				End Select
			End If
		Next 
	End Sub
	
	
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           TABLE  SELECT  Ｗhere 設定
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub subUR売掛残高_Where()
		
		' Only the store range (item 2) becomes a condition; other flagged items add nothing.
		' Equal bounds give an equality, a 0 lower bound with an upper bound of 99999 or more adds
		' nothing, and any other pair gives BETWEEN. For example, 3 to 3 yields A.TENPO = 3 and 1
		' to 5 yields BETWEEN 1 AND 5.
		Dim i As Integer
		'UPGRADE_WARNING: 配列 gPara基本() の下限が 1 から 0 に変わりました。 このコードを実行するとエラーになる可能性があります。 を click してください。
		For i = 1 To C_基本
			With gPara基本(i)
				If .blnWhereFlag = TRUE Then
					Select Case i
						Case 5
							' 伝票区分
						Case 6
							' 行
						Case 1
							' 日付
						Case 2
							' 店舗
							If .lngFrom = .lngTo Then
								mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
							Else
								If .lngFrom = 0 And .lngTo >= 99999 Then
								Else
									mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO  BETWEEN " & .lngFrom & " AND " & .lngTo
								End If
							End If
						Case 3
						Case 4
					End Select
				End If
			End With
		Next 
		
		'--------------------------------------------------------------------- Where設定 end
	End Sub
	
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           売掛 繰越 金額を集計
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub subUR繰越残高を取得(ByVal int取得 As Integer)
		
		' Builds the carry-forward query over the opening rows of URTZT (KUBN 0, DKUBN 100). It
		' ties them to customers through the KAURKAN view Z and takes names from KMF B. Every
		' fragment is reset here because each helper called below only appends.
		mstrSQL = ""
		
		mstrSQL_Head = " SELECT "
		mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
		
		mstrSQL_Item = ""
		
		' ------------------------------------------------------------ FROM設定 start
		mstrSQL_From = " FROM  URTZT A , KMF B "
		' ------------------------------------------------------------ FROM設定 end
		
		' ------------------------------------------------------------ WHERE設定 start
		mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
		mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN = 0 AND  DKUBN = 100 "
		' Oracle (+) makes KMF an outer join: a Z code with no KMF row still returns, and the NVL
		' below gives it a blank name. The condition uses Z.ZCD before Z is in the FROM, so
		' subUR繰越KAURKAN_ADD must run before mstrSQL is assembled.
		mstrSQL_Where = mstrSQL_Where & "  AND  " & gintIni会社 & " = B.KAISYA(+)"
		mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZCD    = B.CCD(+)"
		' ------------------------------------------------------------ WHERE設定 end
		
		'---
		mstrSQL_Group = ""
		'---
		
		' ///////////////////////////////////////////////////////////////////////
		subTable_Chk_Clear()
		
		' //////////////////////////////////////////////////////////////////////////////////////////
		'           売掛残高_繰越額取得条件の 設定
		' //////////////////////////////////////////////////////////////////////////////////////////
		' 最終日付、店、客を指定（条件は、帳票印字条件の終了日付より過去全期間）
		' 最終日付は担当部門週（ＳＩＭ）より取得指定の為　斜線週が必須
		
		' ----------------------------------------------------------- 前週　FROM
		subUR繰越KAURKAN_ADD()
		
		' ////////////////////////////////////////////////////////////////////////
		subUR売掛_基本()
		' --------------------------------------------------------------------- 項目設定 start
		sub売掛繰越_アイテム(int取得)
		
		'---取引先名等  20110923        start
		mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.NM   ,' ')) AS   KYAKUNM "
		' MIN lets these non-key columns appear in the grouped query; it takes the smallest value
		' among the B rows of each group.
		mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(B.KANA ,' ')) AS   KYAKUKANA "
		'---取引先名等  20110923        end
		mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
		
	End Sub
	
	''' <summary>
	''' Adds view Z for this company, store and terminal. It maps each KAURKAN code to every KMF
	''' customer whose parent code equals it; a customer with UOYACD 0 or null is its own parent.
	''' Customers 100 (no parent) and 205 (UOYACD 100), with a KAURKAN row for 100, give Z rows (ZCD
	''' 100, ZKYAKU 100) and (ZCD 100, ZKYAKU 205). MAX(SIMEDATE) keeps one closing date for each
	''' code, customer and store.
	''' </summary>
	Private Sub subUR繰越KAURKAN_ADD()
		
		mstrSQL_From = mstrSQL_From & " ,(SELECT Y.CD as ZCD , K.CD as ZKYAKU ,Y.TTENPO as ZTTENPO , MAX(Y.SIMEDATE) as ZSIMEDATE "
		mstrSQL_From = mstrSQL_From & " FROM KAURKAN Y , KMF K "
		mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
		mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
		mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末
		mstrSQL_From = mstrSQL_From & "   AND Y.CD = DECODE(NVL(K.UOYACD, 0), 0, NVL(K.CD, 0), NVL(K.UOYACD, 0)) "
		mstrSQL_From = mstrSQL_From & "   GROUP BY Y.CD , K.CD , Y.TTENPO "
		mstrSQL_From = mstrSQL_From & " ) Z"
		
		' Slips match Z by store and by child customer, so one parent code gathers the opening
		' rows of all its children.
		mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZTTENPO = A.TENPO "
		mstrSQL_Where = mstrSQL_Where & "  AND  Z.ZKYAKU  = A.KYAKU "
		'UPGRADE_WARNING: 配列 gPara基本() の下限が 1 から 0 に変わりました。 このコードを実行するとエラーになる可能性があります。 を click してください。
		If gblnKAUTKAN_Date_OFF = False Then
			' With the flag False, only opening rows dated on Z's latest closing date count. With
			' it True, rows dated on the report's lower date bound, gPara基本(1).lngFrom, count
			' instead.
			mstrSQL_Where = mstrSQL_Where & " AND Z.ZSIMEDATE = A.S_DATE "
		Else
			mstrSQL_Where = mstrSQL_Where & " AND " & gPara基本(1).lngFrom & " = A.S_DATE "
		End If
		
	End Sub
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           売掛 基本項目  設定
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub subUR売掛_基本()
		' Appends the keys mintGroup(0) to mintGroup(mintGROUP_Max), each as a head column aliased
		' by mstr基本(j) and as the same expression in GROUP BY. Store and customer keys come from
		' Z, so the parent code can be the key. Entry 0 opens GROUP BY without a comma. Example:
		' mintGroup = {2, 4} gives head columns NVL(Z.ZTTENPO,0) and NVL(Z.ZCD,0) and ' GROUP BY
		' Z.ZTTENPO , Z.ZCD'.
		Dim i As Integer
		Dim j As Integer
		
		For i = 0 To mintGROUP_Max
			j = mintGroup(i)
			
			If i = 0 Then
				mstrSQL_Group = mstrSQL_Group & " GROUP BY  "
			Else
				' Keys that emit nothing below must also be skipped here, or a bare comma is left
				' in both head and GROUP BY. Key 13 is exempt from the C_ヒント test because it emits
				' a column.
				If j = 3 Or j = 7 Or (j > C_ヒント AndAlso j <> 13) Then
				Else
					mstrSQL_Head = mstrSQL_Head & " , "
					mstrSQL_Group = mstrSQL_Group & " , "
				End If
			End If
			
			Select Case j
				Case 1
					mstrSQL_Head = mstrSQL_Head & " NVL(A.S_DATE ,0 ) AS  " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.S_DATE "
				Case 2
					mstrSQL_Head = mstrSQL_Head & " NVL(Z.ZTTENPO ,0 ) AS  " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " Z.ZTTENPO "
				Case 3
					' 取引区分
				Case 4
					mstrSQL_Head = mstrSQL_Head & " NVL(Z.ZCD,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " Z.ZCD "
				Case 5
					mstrSQL_Head = mstrSQL_Head & " NVL(A.KUBN,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.KUBN "
				Case 6
					mstrSQL_Head = mstrSQL_Head & " NVL(A.DENP,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.DENP "
				Case 7
					
				Case 8
					mstrSQL_Head = mstrSQL_Head & " NVL(A.DKUBN,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.DKUBN "
				Case 9
					mstrSQL_Head = mstrSQL_Head & " NVL(A.REGNO,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.REGNO "
				Case 10
					mstrSQL_Head = mstrSQL_Head & " NVL(A.GYO,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.GYO "
					
				' Key 13 groups by the child customer Z.ZKYAKU, whereas key 4 groups by the parent
				' code Z.ZCD.
				Case 13
					mstrSQL_Head = mstrSQL_Head & " NVL(Z.ZKYAKU,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " Z.ZKYAKU "
				Case Else
			End Select
		Next 
		
	End Sub
	''' <summary>
	''' A variant of the carry-forward query without KMF. Z comes from KAURKAN alone and is joined
	''' with an explicit INNER JOIN, so a KAURKAN code matches slips of that exact customer only,
	''' with no parent-to-child fan-out and no names.
	''' </summary>
	Private Sub subUR繰越残高_Aを取得(ByVal int取得 As Integer)
		
		mstrSQL = ""
		
		mstrSQL_Head = " SELECT "
		mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
		
		mstrSQL_Item = ""
		
		' ------------------------------------------------------------ FROM設定 start
		mstrSQL_From = " FROM  URTZT A "
		' ------------------------------------------------------------ FROM設定 end
		
		' ------------------------------------------------------------ WHERE設定 start
		mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
		' These are the same opening rows as in subUR繰越残高を取得; the store, customer and date ties
		' sit in the join's ON clause instead.
		mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN = 0 AND  DKUBN = 100 "
		' ------------------------------------------------------------ WHERE設定 end
		
		'---
		mstrSQL_Group = ""
		'---
		
		' ///////////////////////////////////////////////////////////////////////
		subTable_Chk_Clear()
		
		' //////////////////////////////////////////////////////////////////////////////////////////
		'           売掛残高_繰越額取得条件の 設定
		' //////////////////////////////////////////////////////////////////////////////////////////
		' 最終日付、店、客を指定（条件は、帳票印字条件の終了日付より過去全期間）
		' 最終日付は担当部門週（ＳＩＭ）より取得指定の為　斜線週が必須
		
		' ----------------------------------------------------------- 前週　FROM
		subUR繰越KAURKAN_ADD_A()
		
		' ////////////////////////////////////////////////////////////////////////
		subUR売掛_基本_A()
		' --------------------------------------------------------------------- 項目設定 start
		sub売掛繰越_アイテム_A(int取得)
		
		mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
		
	End Sub
	
	''' <summary>
	''' Unlike subUR繰越KAURKAN_ADD, Z here is not grouped and takes no MAX(SIMEDATE). A slip matches
	''' any KAURKAN row with its store, customer and date, and gblnKAUTKAN_Date_OFF has no effect.
	''' </summary>
	Private Sub subUR繰越KAURKAN_ADD_A()
		
		mstrSQL_From = mstrSQL_From & " INNER JOIN ( "
		mstrSQL_From = mstrSQL_From & " SELECT Y.CD as ZKYAKU ,Y.TTENPO as ZTTENPO , Y.SIMEDATE as ZSIMEDATE FROM KAURKAN Y  "
		mstrSQL_From = mstrSQL_From & " WHERE Y.KAISYA = " & gintIni会社
		mstrSQL_From = mstrSQL_From & "   AND Y.TENPO  = " & gintIni店舗
		mstrSQL_From = mstrSQL_From & "   AND Y.TNMTNO = " & gintIni端末 & " ) Z"
		mstrSQL_From = mstrSQL_From & "  ON (     Z.ZTTENPO = A.TENPO "
		mstrSQL_From = mstrSQL_From & "       AND Z.ZKYAKU  = A.KYAKU "
		mstrSQL_From = mstrSQL_From & "       AND Z.ZSIMEDATE = A.S_DATE  ) "
		
		
	End Sub
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           売掛 基本項目  設定
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub subUR売掛_基本_A()
		' Handles keys the same way as subUR売掛_基本, but store and customer come from A, so grouping
		' is by the slip's own customer. Keys 4 and 13 both emit A.KYAKU, each under its own
		' alias.
		Dim i As Integer
		Dim j As Integer
		
		For i = 0 To mintGROUP_Max
			j = mintGroup(i)
			
			If i = 0 Then
				mstrSQL_Group = mstrSQL_Group & " GROUP BY  "
			Else
				If j = 3 Or j = 7 Or (j > C_ヒント AndAlso j <> 13) Then
				Else
					mstrSQL_Head = mstrSQL_Head & " , "
					mstrSQL_Group = mstrSQL_Group & " , "
				End If
			End If
			
			Select Case j
				Case 1
					mstrSQL_Head = mstrSQL_Head & " NVL(A.S_DATE ,0 ) AS  " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.S_DATE "
				Case 2
					mstrSQL_Head = mstrSQL_Head & " NVL(A.TENPO ,0 ) AS  " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.TENPO "
				Case 3
					' 取引区分
				Case 4
					mstrSQL_Head = mstrSQL_Head & " NVL(A.KYAKU,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.KYAKU "
					
				Case 5
					mstrSQL_Head = mstrSQL_Head & " NVL(A.KUBN,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.KUBN "
				Case 6
					mstrSQL_Head = mstrSQL_Head & " NVL(A.DENP,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.DENP "
				Case 7
					
				Case 8
					mstrSQL_Head = mstrSQL_Head & " NVL(A.DKUBN,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.DKUBN "
				Case 9
					mstrSQL_Head = mstrSQL_Head & " NVL(A.REGNO,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.REGNO "
				Case 10
					mstrSQL_Head = mstrSQL_Head & " NVL(A.GYO,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.GYO "
					
				Case 13
					mstrSQL_Head = mstrSQL_Head & " NVL(A.KYAKU,  0 ) AS " & mstr基本(j)
					mstrSQL_Group = mstrSQL_Group & " A.KYAKU "
				Case Else
			End Select
		Next 
		
	End Sub
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           売掛 TABLE  SELECT 項目設定
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub sub売掛繰越_アイテム_A(ByVal int取得 As Integer)
		' Emits at most one column: the plain sum of DATA1 over the matched opening rows, aliased
		' from mstr取得(int取得) and mstr明細(1). It does so only when detail item 1 is flagged; all
		' other flags are ignored here.
		Dim strAS As String
		Dim str前 As String
		
		' --------------------------------------------------------------------- 項目設定 start
		str前 = mstr取得(int取得)
		
		
		'UPGRADE_WARNING: 配列 gPara明細() の下限が 1 から 0 に変わりました。 このコードを実行するとエラーになる可能性があります。 を click してください。
		If gPara明細(1).blnGetFlag = TRUE Then
			strAS = str前 & mstr明細(1)
			' 売掛繰越
			mstrSQL_Item = mstrSQL_Item & " ,+SUM(Coalesce(A.DATA1 ,0 ))　AS " & strAS
		End If
	End Sub
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           売掛 伝票合計を集計
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub sub売掛の伝票合計を取得(ByVal int取得 As Integer)
		
		' Builds the slip-total query over URTZT rows, grouped by the chosen keys and limited by
		' the report's date, store and customer ranges. Order matters: sub売掛明細_From adds Z before
		' sub売掛_Where adds A.KYAKU = Z.ZKYAKU, which refers to it.
		mstrSQL = ""
		
		mstrSQL_Head = " SELECT "
		mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
		
		mstrSQL_Item = ""
		
		' ------------------------------------------------------------ FROM設定 start
		mstrSQL_From = " FROM  URTZT A "
		' ------------------------------------------------------------ FROM設定 end
		
		' ------------------------------------------------------------ WHERE設定 start
		mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
		' DKUBN 0 rows are the only ones the item 4 column sums, so with gblnDkubn0_Get False that
		' column comes out 0. A DKUBN 0 row with DATA10 300 adds 300 only when the flag is True.
		If gblnDkubn0_Get = False Then
			mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 3,30,31,32,33,34,35,36,37,38,39,40 )"
		Else
			mstrSQL_Where = mstrSQL_Where & "  AND A.DKUBN IN ( 0,3,30,31,32,33,34,35,36,37,38,39,40 )"
		End If
		' ------------------------------------------------------------ WHERE設定 end
		
		'---
		mstrSQL_Group = ""
		'---
		
		' ///////////////////////////////////////////////////////////////////////
		subTable_Chk_Clear()
		
		' //////////////////////////////////////////////////////////////////////////////////////////
		'           売掛 帳票ペインにてグルーピング（％項目以外）された基本項目  設定
		' //////////////////////////////////////////////////////////////////////////////////////////
		sub売掛_基本()
		
		sub売掛明細_From()
		
		' --------------------------------------------------------------------- 項目設定 start
		sub売掛_アイテム(int取得)
		
		' --------------------------------------------------------------------- Where設定 start
		sub売掛_Where()
		
		mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
		
	End Sub
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           売掛 TABLE  FROM 設定
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub sub売掛明細_From()

		' Appends Z, the customers of this company with KAKFLG 0, narrowed by the customer and
		' customer class ranges. Only item 4's WHERE flag ties the slips to Z, so without it Z is
		' left out, as it would cross join every slip.
		If gPara基本(4).blnWhereFlag = False Then Exit Sub
		mstrSQL_From = mstrSQL_From & " ,( SELECT  "
		mstrSQL_From = mstrSQL_From & "  NVL(X.CD,0 ) AS ZKYAKU "
		mstrSQL_From = mstrSQL_From & "  FROM KMF X "
		mstrSQL_From = mstrSQL_From & " WHERE X.KAISYA = " & gintIni会社
		mstrSQL_From = mstrSQL_From & "   AND X.KAKFLG = 0 "
		
		With gPara基本(4)
			' This customer range compares the parent
			' code. A single code 100 therefore also picks up every customer whose UOYACD is 100.
			' The no-limit bound here is 999999, one digit more than the store and customer class
			' bounds.
			If .lngFrom = .lngTo Then
				'帳票で親なし指定
				mstrSQL_From = mstrSQL_From & "  AND DECODE(NVL(X.UOYACD,0),0,NVL(X.CD,0),NVL(X.UOYACD,0)) = " & .lngFrom
			Else
				If .lngFrom = 0 And .lngTo >= 999999 Then
				Else
					'帳票で親なし指定
					mstrSQL_From = mstrSQL_From & "  AND DECODE(NVL(X.UOYACD,0),0,NVL(X.CD,0),NVL(X.UOYACD,0)) BETWEEN " & .lngFrom & " AND " & .lngTo
				End If
			End If
		End With
		
		' The customer class range (item 11) acts only inside Z and only when its own WHERE flag
		' is set. It therefore has no effect when item 4's flag is off, because the sub has
		' already exited. An equal pair gives '=', and 0 to 99999 or more adds nothing.
		With gPara基本(11)
			If .blnWhereFlag = True Then
				If .lngFrom = .lngTo Then
					mstrSQL_From = mstrSQL_From & "  AND  X.KYAKUKUBN = " & .lngFrom
				Else
					If .lngFrom = 0 And .lngTo >= 99999 Then
					Else
						mstrSQL_From = mstrSQL_From & "  AND  X.KYAKUKUBN BETWEEN " & .lngFrom & " AND " & .lngTo
					End If
				End If
			End If
		End With
		' Grouping by X.CD leaves one Z row per code, so the join on A.KYAKU = Z.ZKYAKU never
		' repeats a slip, even if KMF holds a code more than once.
		mstrSQL_From = mstrSQL_From & "　GROUP BY X.CD "
		mstrSQL_From = mstrSQL_From & "  ) Z "
		
	End Sub
	
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           売掛 TABLE  SELECT 項目設定
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub sub売掛_アイテム(ByVal int取得 As Integer)
		' Emits the same columns as subUR売掛残高_アイテム, except that item 1 (carry-forward) adds
		' nothing. These totals therefore hold only the selected slips. As there, empty cases add
		' no column because Select Case does not fall through.
		Dim i As Integer
		Dim strAS As String
		Dim str前 As String
		
		' --------------------------------------------------------------------- 項目設定 start
		str前 = mstr取得(int取得)
		
		For i = 1 To C_明細
			If gPara明細(i).blnGetFlag = TRUE Then
				strAS = str前 & mstr明細(i)
				
				Select Case i
					Case 1
						' 売掛繰越
						
					Case 2
					Case 3
						' 売上
						mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,2 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & strAS
					Case 4
						' 入金
						mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.DKUBN ,0,NVL(A.DATA10 ,0 ),0)) AS " & strAS
					Case 5
					Case 6
					Case 7
						' 仕入
						mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,1 ,DECODE(A.DKUBN,3,NVL(A.DATA1,0 ),0),0)) AS " & strAS
					Case 8
						' 返品
						mstrSQL_Item = mstrSQL_Item & " , +SUM(DECODE (A.KUBN ,30,NVL(A.DATA1 ,0 ),0)) AS " & strAS
					Case 9
					Case 10
					Case 11
					Case 12
						
					Case 16
						' 摘要１
						mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO1  ,' ')) AS " & strAS
					Case 17
						' 摘要２
						mstrSQL_Item = mstrSQL_Item & " , MIN(NVL(A.MEMO2  ,' ')) AS " & strAS
						
					Case 20
						' 現金額計
						mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA10, 0)) "
						mstrSQL_Item = mstrSQL_Item & "   +SUM( NVL(A.DATA11, 0)) AS " & strAS
						
					Case 25
						' 現金
						mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA7, 0) ) AS " & strAS
					Case 26
						' 手形
						mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA8, 0) ) AS " & strAS
					Case 27
						' 小切手
						mstrSQL_Item = mstrSQL_Item & " , +SUM( NVL(A.DATA9, 0) ) AS " & strAS
				End Select
			End If
		Next 
	End Sub
	
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           売掛 TABLE  SELECT  Ｗhere 設定
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub sub売掛_Where()
		
		' Adds the date range (item 1), the store range (item 2) and, for item 4, the join from
		' slips to Z; items 3, 5 and 6 add nothing. Every range follows one rule: equal bounds
		' give '=', a 0 lower bound with the no-limit upper value adds nothing, and anything else
		' gives BETWEEN. The no-limit value is eight nines for the date and five nines for the
		' store, so 0 to 99999999 sets no date condition.
		Dim i As Integer
		'UPGRADE_WARNING: 配列 gPara基本() の下限が 1 から 0 に変わりました。 このコードを実行するとエラーになる可能性があります。 を click してください。
		For i = 1 To C_基本
			With gPara基本(i)
				If .blnWhereFlag = TRUE Then
					Select Case i
						Case 5
							' 伝票区分
						Case 6
							' 行
						Case 1
							' 日付
							If .lngFrom = .lngTo Then
								mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE = " & .lngFrom
							Else
								If .lngFrom = 0 And .lngTo >= 99999999 Then
								Else
									mstrSQL_Where = mstrSQL_Where & "  AND  A.S_DATE BETWEEN " & .lngFrom & " AND " & .lngTo
								End If
							End If
						Case 2
							' 店舗
							If .lngFrom = .lngTo Then
								mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
							Else
								If .lngFrom = 0 And .lngTo >= 99999 Then
								Else
									mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO BETWEEN " & .lngFrom & " AND " & .lngTo
								End If
							End If
						Case 3
						Case 4
							' Customer bounds are not tested here; they are applied inside Z, and
							' this line only joins to it.
							mstrSQL_Where = mstrSQL_Where & "  AND  A.KYAKU = Z.ZKYAKU "
					End Select
				End If
			End With
		Next 
		
		'--------------------------------------------------------------------- Where設定 end
	End Sub
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           売掛 伝票明細を集計
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub sub売掛の伝票明細を取得(ByVal int取得 As Integer)
		
		' Builds the line-level query. URTZM lines A are joined to their URTZT header B on
		' company, date, store, register, KUBN, customer and slip, keeping only lines whose header
		' has DKUBN 3. It uses hint 4 where the total queries use hint 5.
		mstrSQL = ""
		
		mstrSQL_Head = " SELECT "
		mstrSQL_Head = mstrSQL_Head & gParaヒント(4).strHinto
		
		mstrSQL_Item = ""
		
		' ------------------------------------------------------------ FROM設定 start
		mstrSQL_From = " FROM  URTZM A , URTZT B "
		' ------------------------------------------------------------ FROM設定 end
		
		' ------------------------------------------------------------ WHERE設定 start
		mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
		' KUBN 1 and 2 are the two values that sub売掛_明細 uses to split its paired columns.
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
		' ------------------------------------------------------------ WHERE設定 end
		
		'---
		mstrSQL_Group = ""
		'---
		
		' ///////////////////////////////////////////////////////////////////////
		subTable_Chk_Clear()
		
		' //////////////////////////////////////////////////////////////////////////////////////////
		'           売掛 帳票ペインにてグルーピング（％項目以外）された基本項目  設定
		' //////////////////////////////////////////////////////////////////////////////////////////
		sub売掛_基本()
		
		sub売掛明細_From()
		
		
		' --------------------------------------------------------------------- 項目設定 start
		sub売掛_明細(int取得)
		
		' mstrSQL_Group is left out of the final string, so no GROUP BY applies and each line is
		' its own row. sub売掛_Where's conditions use alias A, which here is the URTZM line, so the
		' ranges test the line's own date, store and customer.
		sub売掛_Where()
		mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where
		
	End Sub
	
	
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           売掛 TABLE  SELECT 項目設定
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub sub売掛_明細(ByVal int取得 As Integer)
		' Appends unaggregated line columns for each flagged detail item, aliased from
		' mstr取得(int取得) and mstr明細(i); item 1 and unlisted items add nothing. Paired columns split
		' on A.KUBN: a line with KUBN 2 and URKEIS 1000 shows 1000 under item 3 and 0 under item
		' 7.
		Dim i As Integer
		Dim strAS As String
		Dim str前 As String
		
		' --------------------------------------------------------------------- 項目設定 start
		str前 = mstr取得(int取得)
		
		For i = 1 To C_明細
			If gPara明細(i).blnGetFlag = TRUE Then
				strAS = str前 & mstr明細(i)
				
				Select Case i
					Case 1
						'                USEQ
					Case 3
						' 売上(消費税抜)
						mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.URKEIS ,0 ),0) AS " & strAS
					Case 7
						' 仕入(消費税抜)
						mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.URKEIS ,0 ),0) AS " & strAS
					Case 9
						' 個数
						mstrSQL_Item = mstrSQL_Item & " ,NVL(A.KOSU  ,0 ) AS " & strAS
					Case 10
						' 行№
						
						mstrSQL_Item = mstrSQL_Item & " ,NVL(A.GYO  ,0 ) AS " & strAS
					Case 11
						' 部門　
						mstrSQL_Item = mstrSQL_Item & " ,NVL(A.BUMON ,0 ) AS " & strAS
					Case 12
						' ＪＡＮ
						mstrSQL_Item = mstrSQL_Item & " ,NVL(A.JAN ,0 ) " & strAS
					Case 18
						' 金額 回収委託金額とは別(消費税別)
						mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKINS ,0 ) " & strAS
					Case 21
						' 税計算の区分
						mstrSQL_Item = mstrSQL_Item & " ,NVL(A.TAXKUBN ,0 ) " & strAS
					Case 22
						' 金額
						mstrSQL_Item = mstrSQL_Item & " ,NVL(A.URKIN ,0 ) " & strAS
					Case 23
						' 売上(消費税込)
						mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.URKEI ,0 ),0) AS " & strAS
					Case 24
						' 仕入(消費税込)
						mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.URKEI ,0 ),0) AS " & strAS
					Case 29
						' 回収委託金額　　消費税別
						If gblnGetUkin = False Then
							Continue For
						End If
						mstrSQL_Item = mstrSQL_Item & " ,NVL(A.UKIN ,0 ) " & strAS
					Case 30
						' 回収委託金額　　消費税込
						If gblnGetUkin = True Then
							mstrSQL_Item = mstrSQL_Item & " ,NVL(A.UKINS ,0 ) " & strAS
						End If
				End Select
			End If
		Next 
		
	End Sub
	' //////////////////////////////////////////////////////////////////////////////////////////
	'           売掛 前残高分の伝票明細を集計
	' //////////////////////////////////////////////////////////////////////////////////////////
	Private Sub sub売掛前残高分の伝票明細を取得(ByVal int取得 As Integer)
		
		' The same line query as sub売掛の伝票明細を取得, except for the FROM helper (sub売掛_From) and WHERE
		' helper (sub売掛残高_Where) it calls. As there, mstrSQL_Group is not appended.
		mstrSQL = ""
		
		mstrSQL_Head = " SELECT "
		mstrSQL_Head = mstrSQL_Head & gParaヒント(4).strHinto
		
		mstrSQL_Item = ""
		
		' ------------------------------------------------------------ FROM設定 start
		mstrSQL_From = " FROM  URTZM A , URTZT B "
		' ------------------------------------------------------------ FROM設定 end
		
		' ------------------------------------------------------------ WHERE設定 start
		mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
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
		' ------------------------------------------------------------ WHERE設定 end
		
		'---
		mstrSQL_Group = ""
		'---
		
		' ///////////////////////////////////////////////////////////////////////
		subTable_Chk_Clear()
		
		' //////////////////////////////////////////////////////////////////////////////////////////
		'           売掛 帳票ペインにてグルーピング（％項目以外）された基本項目  設定
		' //////////////////////////////////////////////////////////////////////////////////////////
		sub売掛_基本()
		
		'売掛前残分----------------------------------------FROM
		sub売掛_From()
		
		' --------------------------------------------------------------------- 項目設定 start
		sub売掛_明細(int取得)
		
		' ------------------------------------------ Where設定 start
		sub売掛残高_Where()
		
		mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where
		
	End Sub
	
	''' <summary>
	''' Builds a grouped query over URTZT rows with DKUBN 0, the same rows the item 4 column sums.
	''' The WHERE refers to Z.ZTENPO from the start, so the FROM assembled below must define an
	''' alias Z with a ZTENPO column, or the statement fails.
	''' </summary>
	Private Sub sub対象額残高を取得(ByVal int取得 As Integer)
		
		
		mstrSQL = ""
		
		mstrSQL_Head = " SELECT "
		mstrSQL_Head = mstrSQL_Head & gParaヒント(5).strHinto
		
		mstrSQL_Item = ""
		
		' ------------------------------------------------------------ FROM設定 start
		mstrSQL_From = " FROM  URTZT A "
		' ------------------------------------------------------------ FROM設定 end
		
		' ------------------------------------------------------------ WHERE設定 start
		mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社 & " AND A.DELDATE = 0 "
		mstrSQL_Where = mstrSQL_Where & "   AND A.DKUBN = 0 "
		mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = Z.ZTENPO "
		' ------------------------------------------------------------ WHERE設定 end
		
		'---
		mstrSQL_Group = ""
		'---
		
		' ///////////////////////////////////////////////////////////////////////
		subTable_Chk_Clear()
		
		' //////////////////////////////////////////////////////////////////////////////////////////
		' 売掛残高の条件を直接指定
		' //////////////////////////////////////////////////////////////////////////////////////////
		' 最終日付、店、客を指定（条件は、帳票印字条件の終了日付より過去全期間）
		' 最終日付は担当部門週（ＳＩＭ）より取得指定の為　斜線週が必須
		' ////////////////////////////////////////////////////////////////////////
		sub売掛_基本()
		
		sub売掛_From()
		
		' --------------------------------------------------------------------- 項目設定 start
		sub売掛残高_アイテム(int取得)
		
		' --------------------------------------------------------------------- Where設定 start
		sub対象額残高_Where()
		
		' Unlike the line queries, this one keeps mstrSQL_Group, so one row comes back for each
		' combination of group keys.
		mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
		
	End Sub
	
End Class
