' Builds the Oracle SELECT text for payables (買掛) queries in the form's module-level strings
' mstrSQL_Head, mstrSQL_Item, mstrSQL_From, mstrSQL_Where and mstrSQL_Group. The two entry
' routines reset those strings, write the fixed head, FROM and base WHERE, then call helpers that
' append column expressions and filter conditions, and finally join the pieces into mstrSQL. The
' slip-detail query reads SITZM row by row, while the balance query reads SITZT and also appends
' mstrSQL_Group. The helpers only ever append, so the order in which the entry routines call them
' sets the order of the SELECT text.
Option Strict Off
Option Explicit On
Partial Public Class mFrm買掛売掛明細
	Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Appends one aggregated column to mstrSQL_Item for each item index whose gPara明細 entry is
    ''' flagged for fetching. Each expression starts with a comma and a unary plus, so it needs an
    ''' earlier column in the list. Most cases sum an amount only for rows with chosen KUBN values,
    ''' using DECODE to yield 0 for other rows and NVL to treat NULL amounts as 0. Indexes that have
    ''' no Case branch add nothing.
    ''' </summary>
    Private Sub sub買掛_合計(ByVal int取得 As Integer)

        Dim i As Integer
        Dim strBase As String
        Dim strCol As String


        ' The alias prefix depends on int取得, so the same item index yields different column names
        ' for different fetch kinds; the full alias is this prefix joined to mstr明細(i).
        strBase = mstr取得(int取得)

        i = 1

        Do Until i > C_明細


            '----------------------------------------------------
            '   読み込んでない時
            '----------------------------------------------------
            If gPara明細(i).blnGetFlag = False Then
                ' The label sits just before the increment, so a skipped index still advances and
                ' the loop ends after C_明細.
                GoTo Loop_End
            End If
            '----------------------------------------------------
            '   変数の設定
            '----------------------------------------------------
            strCol = strBase & mstr明細(i)
            '----------------------------------------------------
            '   項目を拾う時
            '----------------------------------------------------
            Select Case i
                ' Index 1 and every index without a Case branch append no column even when
                ' flagged.
                Case 1 '項目なし
                    '-----------------------------------------------------------------------------------------

                Case 2
                    ' gblnBudumi picks the TSK* amount columns over the TK* ones. Example: rows
                    ' with KUBN 1 at 100, KUBN 21 at 50 and KUBN 2 at 30 give 100 + 50 + 0 = 150
                    ' for this column.
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIN ,0 ),0))  "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIN  ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIN ,0 ),0))  "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIN  ,0 ),0)) AS " & strCol
                    End If


                ' The credit-side total adds KUBN 2, 23 and 3 rows; KUBN 1 and 21 rows fall to 0
                ' here.
                Case 3
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIN ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIN  ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIN ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIN ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIN  ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIN ,0 ),0)) AS " & strCol
                    End If


                ' The tax total takes KUBN 20 and 29 rows as well as 1, 2 and 3, from the TAXSKKIN
                ' or TAXKKIN column.
                Case 4
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,20,NVL(A.TAXSKKIN ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXSKKIN ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXSKKIN ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXSKKIN ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXSKKIN ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,20,NVL(A.TAXKKIN ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,29 ,NVL(A.TAXKKIN ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,1 ,NVL(A.TAXKKIN ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.TAXKKIN ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TAXKKIN ,0 ),0)) AS " & strCol
                    End If

                ' These three sums apply no KUBN filter, so every row in the group adds its
                ' NEBIKI, TESURYO and SORYO.
                Case 5
                    mstrSQL_Item = mstrSQL_Item & " ,+SUM(NVL(A.NEBIKI ,0 )) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(NVL(A.TESURYO,0 )) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(NVL(A.SORYO  ,0 )) AS " & strCol

                ' Only KUBN values 30 to 39 add their SKEI amount; each value needs its own DECODE
                ' term.
                Case 6
                    mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,30,NVL(A.SKEI   ,0 ),0)) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,31,NVL(A.SKEI   ,0 ),0)) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,32,NVL(A.SKEI   ,0 ),0)) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,33,NVL(A.SKEI   ,0 ),0)) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,34,NVL(A.SKEI   ,0 ),0)) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,35,NVL(A.SKEI   ,0 ),0)) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,36,NVL(A.SKEI   ,0 ),0)) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,37,NVL(A.SKEI   ,0 ),0)) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,38,NVL(A.SKEI   ,0 ),0)) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,39,NVL(A.SKEI   ,0 ),0)) AS " & strCol

                Case 7
                    mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TUKEIN ,0 ),0))  "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TUKEIN  ,0 ),0)) AS " & strCol

                    '項目１３－１４

                Case 13
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TSKKEIN ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TKKEIN ,0 ),0)) AS " & strCol
                    End If


                Case 14
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TSKKEIN ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TKKEIN ,0 ),0)) AS " & strCol
                    End If

                Case 15
                    mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,2 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) "
                    mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.SZEI_TAISYO_K ,0 ),0)) AS " & strCol

                ' MAX returns one text value per group, with a single space standing in for NULL
                ' memos.
                Case 16
                    mstrSQL_Item = mstrSQL_Item & " , MAX(NVL(A.MEMO ,' ' )) AS " & strCol

                ' Oracle accepts an alias without AS, so strCol still names this column.
                Case 19
                    mstrSQL_Item = mstrSQL_Item & " ,MAX(NVL(A.SIIRE ,0 )) " & strCol

                Case 22
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEIS ,0 ),0))  "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEIS  ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEIS ,0 ),0))  "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEIS  ,0 ),0)) AS " & strCol
                    End If

                Case 23
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TSKKEIS ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TSKKEIS  ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TSKKEIS ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,2 ,NVL(A.TKKEIS ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,23 ,NVL(A.TKKEIS  ,0 ),0)) "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,3 ,NVL(A.TKKEIS ,0 ),0)) AS " & strCol
                    End If

                Case 24
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TSKKEIS ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,11 ,NVL(A.TKKEIS ,0 ),0)) AS " & strCol
                    End If


                Case 25
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TSKKEIS ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,12 ,NVL(A.TKKEIS ,0 ),0)) AS " & strCol
                    End If


                Case 28
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TSKKEI ,0 ),0))  "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TSKKEI  ,0 ),0)) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,+SUM(DECODE (A.KUBN ,1 ,NVL(A.TKKEI ,0 ),0))  "
                        mstrSQL_Item = mstrSQL_Item & "  +SUM(DECODE (A.KUBN ,21 ,NVL(A.TKKEI  ,0 ),0)) AS " & strCol
                    End If


            End Select

            '----------------------------------------------------
Loop_End:
            i = i + 1
        Loop
        '----------------------------------------------------
    End Sub

    ''' <summary>
    ''' Appends one AND condition to mstrSQL_Where for each basic condition that is flagged, using
    ''' gPara基本(i).lngFrom and lngTo. Equal bounds give an equality test, and other bounds give
    ''' BETWEEN. A range from 0 up to or past the field's upper limit adds no condition at all. The
    ''' numbers go straight into the SQL text.
    ''' </summary>
    Private Sub sub買掛_Where()

        Dim i As Integer

        i = 1

        Do Until i > C_基本
            With gPara基本(i)
                ' Entries without blnWhereFlag add nothing, whatever their bounds hold.
                If .blnWhereFlag = True Then
                    Select Case i

                        Case 1 '伝票日付
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.DDATE = " & .lngFrom
                            Else
                                ' Example: 0 to 99999999 adds no filter, 5 to 5 adds "A.DDATE =
                                ' 5", and 3 to 8 adds "BETWEEN 3 AND 8". If From is greater than
                                ' To, BETWEEN matches no rows.
                                If .lngFrom = 0 And .lngTo >= 99999999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.DDATE BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If

                        Case 2 '店番
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO = " & .lngFrom
                            Else
                                If .lngFrom = 0 And .lngTo >= 99999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.TENPO BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If

                        Case 3
                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND A.SIIRE = " & .lngFrom
                            Else
                                If .lngFrom = 0 And .lngTo >= 999999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.SIIRE  BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If

                        ' Indexes 4 to 6 add no filter. Because Select Case takes the first branch
                        ' that matches, the C_顧客 branch below is reached only when that constant
                        ' is not 1 to 6.
                        Case 4

                        Case 5

                        Case 6

                            '	項目１２


                        Case C_顧客

                            If .lngFrom = .lngTo Then
                                mstrSQL_Where = mstrSQL_Where & "  AND A.CYOUAI = " & .lngFrom
                            Else
                                If .lngFrom = 0 And .lngTo >= 999999 Then
                                Else
                                    mstrSQL_Where = mstrSQL_Where & "  AND  A.CYOUAI  BETWEEN " & .lngFrom & " AND " & .lngTo
                                End If
                            End If

                    End Select
                End If
            End With
            i = i + 1
        Loop

    End Sub

    '============================================================================
    '
    '   買掛の伝票明細を取得
    '
    '============================================================================

    Private Sub sub買掛の伝票明細を取得(ByVal int取得 As Integer)
        ' Every fragment is module-level and filled by appending, so each one is reset here before
        ' any helper runs.
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        ' Hint slot 6 belongs to this slip-detail query and is placed right after SELECT.
        mstrSQL_Head = mstrSQL_Head & gParaヒント(6).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  SITZM A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社
        ' With gintUriITAK_ON set, rows whose DELDATE is 1109 are read along with undeleted ones.
        If gintUriITAK_ON = 0 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

        ' This query reads only KUBN 1, 2 and 3, so any term in the per-row helper that tests
        ' another KUBN value gives 0.
        mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3 )"
        mstrSQL_Where = mstrSQL_Where & "  AND A.MKUBN IN ( 0 , 1 )"

        ' gintITAK_Off = 1 drops rows whose ITAK is 1.
        If gintITAK_Off = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If

        mstrSQL_Group = ""


        ' The base WHERE set above must come before sub買掛_Where, which only appends AND clauses.
        ' Item helpers add their columns in the order they are called.
        Call subTable_Chk_Clear()
        Call sub買掛_基本()
        Call sub買掛_明細(int取得)
        Call sub買掛_Where()
        ' mstrSQL_Group is not part of this statement, so the query returns one row per matching
        ' SITZM row.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where
    End Sub

    ''' <summary>
    ''' Per-row counterpart of sub買掛_合計: it builds the same kind of alias but appends plain DECODE
    ''' or NVL expressions without SUM. The slip-detail query therefore returns one value per slip
    ''' line.
    ''' </summary>
    Private Sub sub買掛_明細(ByVal int取得 As Integer)
        Dim i As Integer

        Dim strBase As String
        Dim strCol As String

        strBase = mstr取得(int取得)

        i = 1

        Do Until i > C_明細


            '----------------------------------------------------
            '   読み込んでない時
            '----------------------------------------------------
            If gPara明細(i).blnGetFlag = False Then
                GoTo Loop_End
            End If
            '----------------------------------------------------
            '   変数の設定
            '----------------------------------------------------
            strCol = strBase & mstr明細(i)
            '----------------------------------------------------
            '   項目を拾う時
            '----------------------------------------------------
            Select Case i
                Case 1 '項目なし

                ' Only KUBN 1 rows carry an amount here; a KUBN 2 or 3 row shows 0 in this column.
                Case 2 '借方金額
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.SDKEIN ,0 ),0) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.DKEIN ,0 ),0) AS " & strCol
                    End If

                Case 3 '項目貸方金額
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.SDKEIN ,0 ),0) "
                        mstrSQL_Item = mstrSQL_Item & "  + DECODE (A.KUBN ,3 ,NVL(A.SDKEIN ,0 ),0) AS " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,2 ,NVL(A.DKEIN ,0 ),0) "
                        mstrSQL_Item = mstrSQL_Item & "  + DECODE (A.KUBN ,3 ,NVL(A.DKEIN ,0 ),0) AS " & strCol
                    End If

                Case 7
                    mstrSQL_Item = mstrSQL_Item & " ,DECODE (A.KUBN ,1 ,NVL(A.UKEIN ,0 ),0) AS " & strCol

                Case 9
                    mstrSQL_Item = mstrSQL_Item & " ,NVL(A.KOSU  ,0 ) AS " & strCol

                Case 10
                    mstrSQL_Item = mstrSQL_Item & " ,NVL(A.GYO  ,0 ) AS " & strCol

                Case 11
                    mstrSQL_Item = mstrSQL_Item & " ,NVL(A.BUMON ,0 ) AS " & strCol

                Case 12
                    ' The alias follows without AS, which Oracle accepts.
                    mstrSQL_Item = mstrSQL_Item & " ,NVL(A.JAN ,0 ) " & strCol


                Case 13
                    If gblnBudumi = True Then
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.SDKINN ,0 ) " & strCol
                    Else
                        mstrSQL_Item = mstrSQL_Item & " ,NVL(A.DKINN ,0 ) " & strCol
                    End If

                Case 19
                    mstrSQL_Item = mstrSQL_Item & " ,NVL(A.SIIRE ,0 ) " & strCol


            End Select

            '----------------------------------------------------
Loop_End:
            i = i + 1
        Loop
        '----------------------------------------------------
    End Sub

    '============================================================================
    '
    '   買掛の買掛残高を取得
    '
    '   int取得：取得項目
    '
    '============================================================================

    Private Sub sub買掛の買掛残高を取得(ByVal int取得 As Integer)
        ' Resets every fragment for the balance query, which reads SITZT under hint slot 7.
        mstrSQL = ""
        mstrSQL_Head = " SELECT "
        mstrSQL_Head = mstrSQL_Head & gParaヒント(7).strHinto
        mstrSQL_Item = ""
        mstrSQL_From = " FROM  SITZT A "
        mstrSQL_Where = " WHERE A.KAISYA = " & gintIni会社
        If gintUriITAK_ON = 0 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE = 0 "
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.DELDATE IN( 0, 1109 )"
        End If

        ' Setting gblnKubn20_Out leaves KUBN 20 rows out. The tax column built by sub買掛_合計 still
        ' tests for 20, which then adds 0.
        If gblnKubn20_Out = False Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,20,21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        Else
            mstrSQL_Where = mstrSQL_Where & "  AND A.KUBN IN ( 1,2,3,   21,23,29,30,31,32,33,34,35,36,37,38,39 )"
        End If


        If gintITAK_Off = 1 Then
            mstrSQL_Where = mstrSQL_Where & "  AND A.ITAK != 1 "
        End If
        ' This join refers to alias Z, so the FROM helper chosen below must add a table with that
        ' alias.
        mstrSQL_Where = mstrSQL_Where & "  AND A.TENPO  = Z.ZTENPO "
        mstrSQL_Group = ""
        Call subTable_Chk_Clear()
        Call sub買掛_基本()
        ' gbln帳合Type decides which FROM helper builds the joined tables.
        If gbln帳合Type = False Then
            Call sub買掛_From()
        Else
            Call sub買掛帳合_From()
        End If
        Call sub買掛残高_アイテム(int取得)
        Call sub買掛残高_Where()
        ' Unlike the slip-detail query, this statement appends mstrSQL_Group, so whatever the
        ' helpers placed there ends the SQL.
        mstrSQL = mstrSQL_Head & mstrSQL_Item & mstrSQL_From & mstrSQL_Where & mstrSQL_Group
    End Sub

End Class
