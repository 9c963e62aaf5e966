' A form that carries shared settings, database handles and result fields, and a set of functions
' that read and rebuild the KAURKAN table in Oracle from the SITZT, URTZT and TENPO tables. Most
' functions build their statement in the shared mstrSQL field and then run it through
' fncSQL_Read_Exec or FncSQL_Write_Exec; the read functions then take their results from mdrdMate
' and close it. FncSIIRE_SDateEDate_Get returns its dates through gintSDATE and gintEDATE rather
' than its return value. FncKAURKAN_URInsert_H1112MT runs its own command on gcnnMate under
' mtrnOracle, so that transaction must be open before it is called. The eight public arrays mirror
' the KAURKAN columns and are emptied or sized together by the two array subs.
Imports Oracle.DataAccess.Client

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class mFrm買掛売掛明細
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pbrsyori As System.Windows.Forms.ProgressBar

    Public gintDataTableNo As Integer           'データテーブル番号
    Public gintBaraType As Integer              '表示Type
    Public gblnFrmDisp As Boolean               '表示状態

    Public gintTanaDate As Integer              '５棚対象年月

    Public gblnKAUTKAN_Date_OFF As Boolean = False      '月報作成用
    Public gblnKAZanGetEDateIN As Boolean = False       '月報作成用
    Public gblnKAZanGetSDateOut As Boolean = False      '月報作成用

    Public gblnGetUkin As Boolean = False               'None:F'0404_GET,1=F0803_GET
    Public gblnIsF0910IS As Boolean = False
    Public gblnGetNm As Boolean = False                 '担当者ID　ON:01 OFF:10

    '//ADD 2009/08/21 IS31-24030
    Public gPara基本(C_基本) As 基本項目
    ''' <summary>
    ''' Like gPara基本, each of these arrays is declared with an upper bound, so it has one more slot
    ''' than the constant's value.
    ''' </summary>
    Public gPara取得(C_取得) As 取得項目
    Public gPara明細(C_明細) As 明細項目
    Public gParaソート(C_ソート) As ソート項目
    Public gParaヒント(C_ヒント) As ヒント項目
    '//ADD END 2009/08/21 IS31-24030

    Public gblnDkubn0_Get As Boolean            '返品取得 True:Get False:NonGet
    Public gintMax As Integer

    Public gblnAutoRun As Boolean = False               '自動init Run：TRUE
    ''' <summary>
    ''' Parallel arrays, one for each KAURKAN column in the order the INSERT statements list them
    ''' (KAISYA, TENPO, TNMTNO, TTENPO, CD, SIMEDATE, SDATE, EDATE). SubKAURKAN_配列_Clear and
    ''' SubKAURKAN_配列_Redim always resize all eight together, so one index refers to the same row in
    ''' every array.
    ''' </summary>
    Public mintKAISYA() As Integer
    Public mintTENPO() As Integer
    Public mintTNMTNO() As Integer
    Public mintTTENPO() As Integer
    Public mlngCD() As Long
    Public mintSIMEDATE() As Integer
    Public mintSDATE() As Integer
    Public mintEDATE() As Integer

    Public gblnDkubn3_Dkubn0_Get As Boolean = False

    Public gblnCancel As Boolean

    Public gintRowCo As Integer
    Public gudtOutTable_1 As New DataTable      '抽出log
    Public gudtOutTable_2 As New DataTable      '抽出log
    Public gudtOutTable_3 As New DataTable      '抽出log
    Public gudtOutTable_4 As New DataTable      '抽出log
    Public gudtOutTable_5 As New DataTable      '抽出log
    '//ADD 2009/08/21 IS31-24030
    Public gintSDATE As Integer
    ''' <summary>
    ''' Output of FncSIIRE_SDateEDate_Get, together with gintSDATE. Both are reset to 0 on every
    ''' call and are filled only when a non-null minimum is read, so check that function's Boolean
    ''' result before using them.
    ''' </summary>
    Public gintEDATE As Integer
    '定数
    Private Const C_日付 As Integer = 1
    Private Const C_店舗 As Integer = 3
    Private Const C_仕入 As Integer = 7
    Private Const C_顧客 As Integer = 12

    ''' <summary>
    ''' These are upper bounds, so arrays declared with them hold one more element. C_基本 = 25 gives
    ''' gPara基本 26 entries.
    ''' </summary>
    Private Const C_基本 As Integer = 25

    Private Const C_ソート As Integer = 5
    Private Const C_ヒント As Integer = 10

    Public gstrName As String = "Mate_VB BUMON_OUT"
    Public gstrVER As String = "Ver 評価版 "
    '2007/06/12 プログラムID追加
    Public gstrPGMID As String = "Frm買掛売掛明細"

    '操作に関する処理
    Public gobjCommDB As New clsCommDB.mclsCommDB   'クラスオブジェクト作成
    Public gobjCommDBI As New clsCommDB.mclsCommDB   'クラスオブジェクト作成

    'Iniファイル設定項目
    Public gstrIni名称 As String            '端末名称1
    Public gstrIni端末名称 As String        '端末名称
    Public glngIni担当者 As Long            '担当者
    Public gintInt複数起動 As Integer       '１－１０

    Public gstrIniオラクル As String        'オラクル

    Public gstrIniCSV_READ_PATH As String
    Public gstrIniCSV_READ_PATHLast As String       'Last
    Public gintIniCSV_READ_Last As Integer
    Public gstrIniCSV_WRITE_PATH As String
    Public gstrIniCSV_WRITE_PATHLast As String       'Last
    Public gintIniCSV_WRITE_Last As Integer
    Public gstrIniEXCEL_PATH As String
    Public gstrIniPDF_PATH As String
    Public gstrIniLOG_PATH As String     'Log出力パス
    Public gstrIniLOG As String         'Log出力fileName
    Public gintIni端末Level As Integer      '端末Level
    Public gintIni担当Level As Integer      '担当Level
    Public gintIniメンテMode As Integer     'メンテナンスMode
    Public gblnIni実行chk As Boolean        '実行時のチェック
    Public gintIniSuperPassWord As Integer   'スーパーパスワード
    Public gintIniPrintNo As Integer        'Print停止No

    Public gintIni検索 As Integer        'オラクル検索方法

    Public gstrAPL_PATH As String

    Public gintSTART_Date As Integer        'SYSDATE取得用
    Public gintSTART_Time As Integer        'SYSDATE取得用

    ''オープン接続
    Public gcnnMate As New OracleConnection
    Public gcnnMateI As New OracleConnection
    ''OracleCommand オブジェクトを作成
    Public gcmdMate As New OracleCommand()
    Public gcmdMateI As New OracleCommand()

    '目録更新関連の取得処理に使用
    Public mobjKMF As New clsKMF.mclsKMF
    Private mbln強制終了 As Boolean = False



    Private mblnDBOpen As Boolean
    Private mstr基本(C_基本) As String        '条件項目の格納
    Private mstr明細(C_明細) As String        '参照項目の格納
    Private mstr取得(C_取得) As String        '取得項目の格納
    ''' <summary>
    ''' Sized by C_基本 like mstr基本, so both have slots 0 to 25.
    ''' </summary>
    Private mintGroup(C_基本) As Integer      'グループ集計の条件項目

    Private mintGROUP_Max As Integer

    Private mstrSQL_Item0 As String    'SQL文生成用
    Private mstrSQL_Item1 As String    'SQL文生成用
    Private mstrSQL_From0 As String    'SQL文生成用
    Private mstrSQL_From1 As String    'SQL文生成用
    Private mstrSQL_From2 As String    'SQL文生成用
    Private mstrSQL_Where0 As String   'SQL文生成用
    Private mstrSQL_Where1 As String   'SQL文生成用

    ''' <summary>
    ''' Declared with bound 10, so it holds 11 flags, indexed 0 to 10.
    ''' </summary>
    Private blnTable(10) As Boolean               'データテーブル宣言状況チェック用

    Private strSORT As String         'データテーブルのSORT用

    '////////////////////////////////////////////////////////////////
    '提二次対応再度取得用
    '////////////////////////////////////////////////////////////////
    '追加情報
    Private mdrdMate As OracleDataReader       'OracleDataReader
    ''' <summary>
    ''' FncKAURKAN_URInsert_H1112MT attaches its command to this transaction and rolls it back on
    ''' failure. It must therefore be open on gcnnMate before that call.
    ''' </summary>
    Public mtrnOracle As OracleTransaction    'OracleTransaction
    '追加情報の終わり

    '提二次対応再度取得用
    Private mdrdMateI As OracleDataReader       'OracleDataReader
    Public mtrnOracleI As OracleTransaction    'OracleTransaction

    '共通DB接続
    Public mobjSNAME As New clsSNAME.mclsSNAME   'クラスオブジェクト作成
    Public gintITAK_Off As Integer = 0
    Public gintUriITAK_ON As Integer = 0
    Public gintURSyoriTenpo As Integer = 0
    Public gblnBudumi As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Returns the latest SITZT.DDATE that is strictly earlier than intDate, for this company,
    ''' supplier intSiire, KUBN 0 and undeleted rows, with stores limited to intTenpoS through
    ''' intTenpoE inclusive. It returns 0 when nothing matches and -1 when the read fails. Example:
    ''' DDATE values 100, 150 and 200 with intDate 200 give 150.
    ''' </summary>
    Public Function FncSIIRE_SIME_Date_Get(intSiire As Integer,
                                            intDate As Integer,
                                            intTenpoS As Integer,
                                            intTenpoE As Integer) As Integer

        FncSIIRE_SIME_Date_Get = 0
        ' mstrSQL is a shared buffer, and every function that uses it resets it first. Without the
        ' reset, text left from the previous statement would be prepended.
        mstrSQL = ""
        mstrSQL = mstrSQL & "SELECT "

        ' An aggregate with no GROUP BY still returns one row when no rows match, and MAX is then
        ' NULL. That is why the IsDBNull check below, and not HasRows, is what catches a supplier
        ' with no records.
        mstrSQL = mstrSQL & "  MAX(NVL(A.DDATE  , 0)) AS DDATE "
        mstrSQL = mstrSQL & " FROM SITZT A "
        '他テーブル参照
        '店舗参照があり
        mstrSQL = mstrSQL & " WHERE  A.KAISYA  = " & gintIni会社
        mstrSQL = mstrSQL & "   AND  A.DELDATE = 0 "
        mstrSQL = mstrSQL & "   AND  A.SIIRE = " & intSiire
        mstrSQL = mstrSQL & "   AND  A.KUBN = 0 "

        ' A strict "<" means a DDATE equal to intDate is not counted.
        mstrSQL = mstrSQL & "   AND  A.DDATE < " & intDate
        mstrSQL = mstrSQL & "   AND  A.TENPO BETWEEN " & intTenpoS & " AND " & intTenpoE

        If fncSQL_Read_Exec() = True Then
            With mdrdMate
                If .HasRows = True Then
                    If .Read Then
                        If IsDBNull(mdrdMate("DDATE")) Then
                            'SIIRE Master登録なし
                            FncSIIRE_SIME_Date_Get = 0
                        Else
                            FncSIIRE_SIME_Date_Get = mdrdMate("DDATE")
                        End If
                    End If
                Else
                    'KAURTN Master登録なし
                    FncSIIRE_SIME_Date_Get = 0

                End If
            End With
        Else
            ' -1 keeps a failed read apart from 0, which means no matching date.
            FncSIIRE_SIME_Date_Get = -1
        End If

        ' Runs on every path so the shared reader is closed before the next query. The ?. operator
        ' skips the call while mdrdMate is still Nothing.
        mdrdMate?.Close()

    End Function


    '更新処理８
    Public Function FncKAURkan_Delete(intTENPO As Integer, intTNMTNO As Integer) As Boolean

        ' Deletes every KAURKAN row for this company, TENPO and TNMTNO, whatever its TTENPO or CD.
        ' The initial True is always replaced by the write result.
        FncKAURkan_Delete = True

        mstrSQL = ""
        mstrSQL = mstrSQL & " DELETE FROM  KAURKAN "
        '参照
        mstrSQL = mstrSQL & "   WHERE  KAISYA = " & gintIni会社
        mstrSQL = mstrSQL & "     AND  TENPO  = " & intTENPO
        mstrSQL = mstrSQL & "     AND  TNMTNO = " & intTNMTNO

        FncKAURkan_Delete = fncSQL_Write_Exec()

    End Function

    '追加
    Public Function FncKAURKAN_Insert(intTENPO As Integer, intTNMTNO As Integer,
                                        intSIIRE As Integer, intSIMEDATE As Integer,
                                        intSDATE As Integer, intEDATE As Integer) As Boolean

        ' Inserts a single KAURKAN row with CD set to intSIIRE. The result is whatever the write
        ' executor reports.
        FncKAURKAN_Insert = True

        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT INTO  KAURKAN  ( "
        mstrSQL = mstrSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE ) VALUES ( "
        mstrSQL = mstrSQL & "  " & gintIni会社
        mstrSQL = mstrSQL & " ," & intTENPO
        mstrSQL = mstrSQL & " ," & intTNMTNO
        ' TTENPO is written as a fixed 0, not taken from a parameter.
        mstrSQL = mstrSQL & " ,0 "
        mstrSQL = mstrSQL & " ," & intSIIRE
        mstrSQL = mstrSQL & " ," & intSIMEDATE
        mstrSQL = mstrSQL & " ," & intSDATE
        mstrSQL = mstrSQL & " ," & intEDATE
        mstrSQL = mstrSQL & " ) "

        FncKAURKAN_Insert = fncSQL_Write_Exec()


    End Function

    Public Function FncSIIRE_SDateEDate_Get(intTENPO As Integer, intTNMTNO As Integer,
                                            intTTENPO As Integer, intSIIRE As Integer) As Boolean

        ' Returns False on a failed read, on no row, or on a NULL minimum; in each of those cases
        ' gintSDATE and gintEDATE stay at the 0 set below. SDATE and EDATE are minimised
        ' separately, so they can come from different rows. Example: rows (10, 40) and (20, 30)
        ' give gintSDATE 10 and gintEDATE 30.
        FncSIIRE_SDateEDate_Get = True
        gintSDATE = 0
        gintEDATE = 0
        mstrSQL = ""
        mstrSQL = mstrSQL & "SELECT "

        mstrSQL = mstrSQL & "  MIN(NVL(A.SDATE  , 0)) AS S_DATE "
        mstrSQL = mstrSQL & " ,MIN(NVL(A.EDATE  , 0)) AS E_DATE "
        mstrSQL = mstrSQL & " FROM KAURKAN A "
        '他テーブル参照
        '店舗参照があり
        mstrSQL = mstrSQL & " WHERE  A.KAISYA  = " & gintIni会社
        mstrSQL = mstrSQL & "   AND  A.TENPO  = " & intTENPO
        mstrSQL = mstrSQL & "   AND  A.TNMTNO = " & intTNMTNO
        ' Passing 99999 drops the TTENPO condition, so the minimum is taken over every TTENPO
        ' under this TENPO and TNMTNO.
        If intTTENPO <> 99999 Then
            mstrSQL = mstrSQL & "   AND  A.TTENPO = " & intTTENPO
        End If
        mstrSQL = mstrSQL & "   AND  A.CD = " & intSIIRE

        If fncSQL_Read_Exec() = True Then
            With mdrdMate
                If .HasRows = True Then
                    If .Read Then
                        ' Only S_DATE is checked because, with NVL inside MIN, both columns are
                        ' NULL together, which happens only when no row matches.
                        If IsDBNull(mdrdMate("S_DATE")) Then
                            'KAURTN Master登録なし
                            FncSIIRE_SDateEDate_Get = False
                        Else
                            gintSDATE = mdrdMate("S_DATE")
                            gintEDATE = mdrdMate("E_DATE")
                        End If
                    End If
                Else
                    'KAURTN Master登録なし
                    FncSIIRE_SDateEDate_Get = False
                End If
            End With
        Else
            FncSIIRE_SDateEDate_Get = False
        End If

        mdrdMate?.Close()


    End Function

    '«二次対応①Ver17.02»----------------------------STR
    'TTENPO=99999も６×３履歴追加
    Public Function FncKAURKAN_KaInsert(intTENPO As Integer,
                                        intTNMTNO As Integer,
                                        intSIIRE As Integer,
                                        intTTENPO_S As Integer,
                                        intTTENPO_E As Integer,
                                        intSDATE As Integer,
                                        intEDATE As Integer) As Boolean

        ' Inserts one KAURKAN row for each TENPO code in the range intTTENPO_S through intTTENPO_E
        ' (inclusive), not a single row. SIMEDATE is that store's latest SITZT.S_DATE that is
        ' strictly before intSDATE for supplier intSIIRE, or 0. Example: for range 1 to 3, where
        ' store 2 has S_DATE 50 and 80 and intSDATE is 80, store 2 gets 50 and stores 1 and 3 get
        ' 0.
        FncKAURKAN_KaInsert = True

        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT INTO  KAURKAN  ( "
        mstrSQL = mstrSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE )  "

        mstrSQL = mstrSQL & " SELECT "
        mstrSQL = mstrSQL & gintIni会社
        mstrSQL = mstrSQL & ", " & intTENPO           '店舗ｺｰﾄﾞ
        mstrSQL = mstrSQL & ", " & intTNMTNO            'Max取引番号
        mstrSQL = mstrSQL & ", Z.TENPO "                         '送り先店舗ｺｰﾄﾞ
        mstrSQL = mstrSQL & ", " & intSIIRE '請求先ｺｰﾄﾞ
        ' The inner NVL turns a NULL column into 0. The outer NVL turns the MAX of a store with no
        ' joined SITZT row into 0.
        mstrSQL = mstrSQL & ", NVL(MAX(NVL(B.S_DATE, 0 )),0) "    '最終締日
        mstrSQL = mstrSQL & ", " & intSDATE
        mstrSQL = mstrSQL & ", " & intEDATE

        mstrSQL = mstrSQL & " FROM SITZT B , "
        mstrSQL = mstrSQL & "( SELECT A.CD AS TENPO FROM TENPO A "
        mstrSQL = mstrSQL & " WHERE A.KAISYA = " & gintIni会社
        mstrSQL &= "   AND A.CD BETWEEN " & intTTENPO_S & " AND " & intTTENPO_E
        mstrSQL = mstrSQL & ") Z "
        ' Every condition on B carries (+), including the constant filters, so the filters belong
        ' to the outer join. A store whose SITZT rows all fail them is still inserted with 0
        ' instead of being dropped.
        mstrSQL = mstrSQL & " WHERE " & gintIni会社 & " = B.KAISYA(+)   "
        mstrSQL = mstrSQL & " AND Z.TENPO = B.TENPO(+) "
        mstrSQL = mstrSQL & " AND " & intSIIRE & " = B.SIIRE(+) "
        mstrSQL = mstrSQL & " AND 0 = B.DELDATE(+) "
        mstrSQL = mstrSQL & " AND 0 = B.KUBN(+) "
        mstrSQL = mstrSQL & " AND " & intSDATE & " > B.S_DATE(+)"
        ' Grouping by the store code from Z produces exactly one inserted row per store in the
        ' range.
        mstrSQL = mstrSQL & " GROUP BY  Z.TENPO  "

        If FncSQL_Write_Exec() Then
        Else
            FncKAURKAN_KaInsert = False
        End If

    End Function
    '«二次対応①Ver17.02»----------------------------END

    Public Function FncKAURKAN_URInsert(intTENPO As Integer, intTNMTNO As Integer, lngKYAKU As Long, intTTENPO_S As Integer, intTTENPO_E As Integer, intSDATE As Integer, intEDATE As Integer) As Boolean
        '87から上がた移行 目録のマスタにRecordあり
        FncKAURKAN_URInsert = True

        ' Same row-per-store insert as FncKAURKAN_KaInsert, but it reads URTZT, matches lngKYAKU
        ' against KYAKU, and also requires DKUBN 100 inside the outer join.
        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT INTO  KAURKAN  ( "
        mstrSQL = mstrSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE )  "

        mstrSQL = mstrSQL & " SELECT "
        mstrSQL = mstrSQL & gintIni会社
        mstrSQL = mstrSQL & ", " & intTENPO           '店舗ｺｰﾄﾞ

        mstrSQL = mstrSQL & ", " & intTNMTNO            'Max取引番号
        mstrSQL = mstrSQL & ", Z.TENPO "                         '送り先店舗ｺｰﾄﾞ
        mstrSQL = mstrSQL & ", " & lngKYAKU '請求先ｺｰﾄﾞ
        mstrSQL = mstrSQL & ", NVL(MAX(NVL(B.S_DATE, 0 )),0) "    '最終締日
        mstrSQL = mstrSQL & ", " & intSDATE
        mstrSQL = mstrSQL & ", " & intEDATE

        mstrSQL = mstrSQL & " FROM URTZT B , "
        mstrSQL = mstrSQL & "( SELECT A.CD AS TENPO FROM TENPO A "
        mstrSQL = mstrSQL & " WHERE A.KAISYA = " & gintIni会社
        mstrSQL &= "   AND A.CD BETWEEN " & intTTENPO_S & " AND " & intTTENPO_E
        mstrSQL = mstrSQL & ") Z "
        mstrSQL = mstrSQL & " WHERE " & gintIni会社 & " = B.KAISYA(+)   "
        mstrSQL = mstrSQL & " AND Z.TENPO = B.TENPO(+) "
        mstrSQL = mstrSQL & " AND " & lngKYAKU & " = B.KYAKU(+) "
        mstrSQL = mstrSQL & " AND 0 = B.DELDATE(+) "
        mstrSQL = mstrSQL & " AND 0 = B.KUBN(+) "
        mstrSQL = mstrSQL & " AND 100 = B.DKUBN(+)"
        mstrSQL = mstrSQL & " AND " & intSDATE & " > B.S_DATE(+)"
        mstrSQL = mstrSQL & " GROUP BY  Z.TENPO  "

        If FncSQL_Write_Exec() Then
            '1行の場合だけを想定している
        Else
            FncKAURKAN_URInsert = False
        End If

    End Function

    Public Function FncKAURKAN_URInsert_F1112MT(intTENPO As Integer, intTNMTNO As Integer, lngKYAKU As Long, intTTENPO_S As Integer, intTTENPO_E As Integer, intSDATE As Integer, intEDATE As Integer) As Boolean
        '1011移行 C日　顧コード店舗単位目録のマスタにRecordなし
        FncKAURKAN_URInsert_F1112MT = True

        ' Differs from FncKAURKAN_URInsert only in the SDATE column. SDATE gets the same latest
        ' S_DATE as SIMEDATE, and intSDATE is used only as the cutoff date.
        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT INTO  KAURKAN  ( "
        mstrSQL = mstrSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE )  "

        mstrSQL = mstrSQL & " SELECT "
        mstrSQL = mstrSQL & gintIni会社
        mstrSQL = mstrSQL & ", " & intTENPO           '店舗ｺｰﾄﾞ
        mstrSQL = mstrSQL & ", " & intTNMTNO            'Max取引番号
        mstrSQL = mstrSQL & ", Z.TENPO "                         '送り先店舗ｺｰﾄﾞ
        mstrSQL = mstrSQL & ", " & lngKYAKU '請求先ｺｰﾄﾞ
        mstrSQL = mstrSQL & ", NVL(MAX(NVL(B.S_DATE, 0 )),0) "    '最終締日
        mstrSQL = mstrSQL & ", NVL(MAX(NVL(B.S_DATE, 0 )),0) "    'セント日付は対象日付までの最終締
        mstrSQL = mstrSQL & ", " & intEDATE

        mstrSQL = mstrSQL & " FROM URTZT B , "
        mstrSQL = mstrSQL & "( SELECT A.CD AS TENPO FROM TENPO A "
        mstrSQL = mstrSQL & " WHERE A.KAISYA = " & gintIni会社
        mstrSQL &= "   AND A.CD BETWEEN " & intTTENPO_S & " AND " & intTTENPO_E
        mstrSQL = mstrSQL & ") Z "
        mstrSQL = mstrSQL & " WHERE " & gintIni会社 & " = B.KAISYA(+)   "
        mstrSQL = mstrSQL & " AND Z.TENPO = B.TENPO(+) "
        mstrSQL = mstrSQL & " AND " & lngKYAKU & " = B.KYAKU(+) "
        mstrSQL = mstrSQL & " AND 0 = B.DELDATE(+) "
        mstrSQL = mstrSQL & " AND 0 = B.KUBN(+) "
        mstrSQL = mstrSQL & " AND 100 = B.DKUBN(+)"
        mstrSQL = mstrSQL & " AND " & intSDATE & " > B.S_DATE(+)"
        mstrSQL = mstrSQL & " GROUP BY  Z.TENPO  "

        If FncSQL_Write_Exec() Then
            '1行の場合だけを想定している
        Else
            FncKAURKAN_URInsert_F1112MT = False
        End If

    End Function

    Public Function FncKAURKAN_URInsert_H1112MT(
                                    ByVal intTENPO As Integer,
                                    ByVal intTNMTNO As Integer,
                                    ByVal lngKYAKU As IEnumerable(Of Long),
                                    ByVal intTTENPO_S As Integer,
                                    ByVal intTTENPO_E As Integer,
                                    ByVal intSDATE As Integer,
                                    ByVal intEDATE As Integer) As Boolean
        '1112移行 セント日付は対象日以前の最終締日を退避
        '目録のマスタにRecordなし

        FncKAURKAN_URInsert_H1112MT = True

        ' Works in two steps. First it inserts, for every customer code in lngKYAKU and every
        ' store in the range, a row with SIMEDATE and SDATE set to 0. Then an UPDATE fills both
        ' with the latest URTZT.S_DATE before intSDATE. Example: 3 codes and 4 stores insert 12
        ' rows.
        Dim strSQL As String = ""

        ' Uses a local strSQL rather than mstrSQL, and runs the statement directly on gcnnMate
        ' instead of through the shared write executor.
        strSQL &= " INSERT INTO  KAURKAN  ( "
        strSQL &= " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE )  "

        strSQL &= " SELECT "
        strSQL &= gintIni会社
        strSQL &= ", " & intTENPO           '店舗ｺｰﾄﾞ
        strSQL &= ", " & intTNMTNO            'Max取引番号
        strSQL &= ", CD "                         '送り先店舗ｺｰﾄﾞ
        strSQL &= ", :KYAKU1"
        strSQL &= ", 0 "    '最終締日
        strSQL &= ", 0 "    'セント日付は対象日付までの最終締
        strSQL &= ", " & intEDATE
        strSQL &= " FROM TENPO "
        strSQL &= " WHERE KAISYA = " & gintIni会社
        strSQL &= "   AND CD BETWEEN " & intTTENPO_S & " AND " & intTTENPO_E

        Try

            Using cmd As OracleCommand = gcnnMate.CreateCommand
                cmd.Transaction = mtrnOracle
                cmd.CommandText = strSQL
                ' With array binding, the single statement runs once for each element of the bound
                ' array. lngKYAKU is enumerated here and again by ToArray, so it must yield the
                ' same items both times.
                cmd.ArrayBindCount = lngKYAKU.Count

                cmd.Parameters.Add(
                            New OracleParameter(
                                            "KYAKU1",
                                            OracleDbType.Int64,
                                            lngKYAKU.ToArray,
                                            ParameterDirection.Input))

                '2010/04/22 403障害以後
                cmd.ExecuteNonQuery()

            End Using

        Catch ex As Exception
            '取消処理。Rollbackする
            mtrnOracle.Rollback()

            'Log表示
            gobjCommDB.psbログ出力ERR("," & gstrPGMID, strSQL, Nothing)

            '失敗した時の処理
            FncKAURKAN_URInsert_H1112MT = False
        End Try

        ' The UPDATE runs only when the insert succeeded.
        If FncKAURKAN_URInsert_H1112MT = True Then
            mstrSQL = ""
            ' The update is correlated on K.TTENPO and K.CD, and grouping by U.KYAKU under U.KYAKU
            ' = K.CD yields at most one row. Example: URTZT S_DATE values 30, 60 and 90 with
            ' intSDATE 90 set SIMEDATE and SDATE to 60.
            mstrSQL = mstrSQL & " UPDATE KAURKAN K SET (SIMEDATE,SDATE)=( "
            mstrSQL = mstrSQL & " SELECT "
            '変更日付以前の締日
            mstrSQL = mstrSQL & "   NVL(MAX(NVL(U.S_DATE, 0 )),0) ,NVL(MAX(NVL(U.S_DATE, 0 )),0) "    'セント日付は対象日付までの最終締
            mstrSQL = mstrSQL & " FROM "
            mstrSQL = mstrSQL & "   URTZT U  "
            mstrSQL = mstrSQL & " WHERE "
            mstrSQL = mstrSQL & "   K.KAISYA = " & gintIni会社
            mstrSQL = mstrSQL & "   AND K.TENPO = " & intTENPO
            mstrSQL = mstrSQL & "   AND K.TNMTNO = " & intTNMTNO
            mstrSQL = mstrSQL & "   AND U.KAISYA = K.KAISYA  "
            mstrSQL = mstrSQL & "   AND U.S_DATE < " & intSDATE
            mstrSQL = mstrSQL & "   AND U.TENPO = K.TTENPO  "
            mstrSQL = mstrSQL & "   AND U.KUBN = 0  "
            mstrSQL = mstrSQL & "   AND U.KYAKU=K.CD "
            mstrSQL = mstrSQL & "   AND U.DELDATE = 0  "
            mstrSQL = mstrSQL & "   AND U.DKUBN = 100  "
            mstrSQL = mstrSQL & " GROUP BY U.KYAKU "

            mstrSQL = mstrSQL & " ) "
            ' The EXISTS repeats the subquery's conditions, so rows with no earlier URTZT record
            ' keep the 0 from the insert. Any row already stored under this TENPO and TNMTNO is
            ' recalculated too, not just the new ones.
            mstrSQL = mstrSQL & " WHERE EXISTS ( "
            mstrSQL = mstrSQL & " SELECT 1 "
            mstrSQL = mstrSQL & " FROM "
            mstrSQL = mstrSQL & "   URTZT U  "
            mstrSQL = mstrSQL & " WHERE "
            mstrSQL = mstrSQL & "   K.KAISYA = " & gintIni会社
            mstrSQL = mstrSQL & "   AND K.TENPO = " & intTENPO
            mstrSQL = mstrSQL & "   AND K.TNMTNO = " & intTNMTNO
            mstrSQL = mstrSQL & "   AND U.KAISYA = K.KAISYA  "
            mstrSQL = mstrSQL & "   AND U.S_DATE < " & intSDATE
            mstrSQL = mstrSQL & "   AND U.TENPO = K.TTENPO  "
            mstrSQL = mstrSQL & "   AND U.KUBN = 0  "
            mstrSQL = mstrSQL & "   AND U.KYAKU=K.CD "
            mstrSQL = mstrSQL & "   AND U.DELDATE = 0  "
            mstrSQL = mstrSQL & "   AND U.DKUBN = 100  "
            mstrSQL = mstrSQL & " )"

            FncKAURKAN_URInsert_H1112MT = fncSQL_Write_Exec()
        End If

    End Function

    '«二次対応Q16 Ver23.10.27» ------------STR
    Public Function FncKAURKAN_Insert_ITAKUToS(intTENPO As Integer, intTNMTNO As Integer,
                                            intTTENPO As Integer,
                                            intSIIRE As Integer,
                                            intSDATE As Integer, intEDATE As Integer) As Boolean


        ' Inserts one row with an explicit TTENPO, SIMEDATE set to 0, and the given SDATE and
        ' EDATE. It returns False only if the write fails.
        FncKAURKAN_Insert_ITAKUToS = True

        mstrSQL = ""
        mstrSQL = mstrSQL & " INSERT INTO  KAURKAN  ( "
        mstrSQL = mstrSQL & " KAISYA ,TENPO , TNMTNO ,TTENPO ,CD ,SIMEDATE ,SDATE ,EDATE  "
        mstrSQL = mstrSQL & "     )  VALUES (  "
        mstrSQL = mstrSQL & gintIni会社
        mstrSQL = mstrSQL & ", " & intTENPO
        mstrSQL = mstrSQL & ", " & intTNMTNO
        mstrSQL = mstrSQL & ", " & intTTENPO
        mstrSQL = mstrSQL & ", " & intSIIRE
        mstrSQL = mstrSQL & ", 0 "    '最終締日
        mstrSQL = mstrSQL & ", " & intSDATE
        mstrSQL = mstrSQL & ", " & intEDATE
        mstrSQL = mstrSQL & " ) "

        If FncSQL_Write_Exec() Then
            '1行の場合だけを想定している
        Else
            FncKAURKAN_Insert_ITAKUToS = False
        End If

    End Function
    '«二次対応Q16 Ver23.10.27» ------------END

    Public Sub SubKAURKAN_配列_Clear()

        ' ReDim with bound -1 leaves zero-length arrays, not Nothing. Loops over them run zero
        ' times and UBound returns -1.
        ReDim mintKAISYA(-1)
        ReDim mintTENPO(-1)
        ReDim mintTNMTNO(-1)
        ReDim mintTTENPO(-1)
        ReDim mlngCD(-1)
        ReDim mintSIMEDATE(-1)
        ReDim mintSDATE(-1)
        ReDim mintEDATE(-1)
    End Sub

    Public Sub SubKAURKAN_配列_Redim(ByVal intMax As Integer)

        ' There is no Preserve, so earlier contents are discarded. intMax is an upper bound, so
        ' intMax 4 gives each array 5 slots.
        ReDim mintKAISYA(intMax)
        ReDim mintTENPO(intMax)
        ReDim mintTNMTNO(intMax)
        ReDim mintTTENPO(intMax)
        ReDim mlngCD(intMax)
        ReDim mintSIMEDATE(intMax)
        ReDim mintSDATE(intMax)
        ReDim mintEDATE(intMax)

    End Sub

End Class
