''' <summary>
''' Payables and receivables inside the ledger windows of KAURKAN (store 1, terminal 1
''' of Setting.xml), and the flags that move those windows.
''' </summary>
Public Class LedgerTests

    ' Supplier 100 at store 1: last closing 20240315, window from 20240401 to 20240430. A closing, a
    ' purchase in the balance window, a return on the window's start, a purchase in it and one after,
    ' a slip line, and the names of its product and department.
    Private Shared ReadOnly Payables As String() = {
        "INSERT INTO TENPO VALUES (1,1)", "INSERT INTO SIIRE VALUES (1,100,900)",
        "INSERT INTO KAURKAN VALUES (1,1,1,1,100,20240315,20240401,20240430)",
        "INSERT INTO SITZT (KAISYA,TENPO,DDATE,SIIRE,CYOUAI,KUBN,ZAN,TKKEIN,TAXKKIN) VALUES
         (1,1,20240315,100,900,0,5000,0,0), (1,1,20240320,100,900,1,0,1000,100), (1,1,20240401,100,900,3,0,10,1),
         (1,1,20240405,100,900,1,0,2000,200), (1,1,20240501,100,900,1,0,9000,900)",
        "INSERT INTO SITZM (KAISYA,TENPO,DDATE,SIIRE,KUBN,GYO,DKEIN,JAN,BUMON) VALUES (1,1,20240405,100,1,1,1200,4901,5)",
        "INSERT INTO SYOHN VALUES (1,1,4901,'お茶'), (1,0,4901,'本部のお茶')", "INSERT INTO BUMON VALUES (1,5,'飲料')"}

    ' Customer 10 (code 10) and its branch 11 at store 1, the same window for 10. Carry-forwards of
    ' both on 20240315, a sale of the branch in the balance window, a sale on the window's start, two
    ' returns, a payment row (DKUBN 0), a closing on the window's end, and a slip line.
    Private Shared ReadOnly Receivables As String() = {
        "INSERT INTO TENPO VALUES (1,1)",
        "INSERT INTO KMF (KAISYA,CD,CCD,UOYACD,NM,KANA) VALUES (1,10,10,0,'山田商店','ﾔﾏﾀﾞ'), (1,11,11,10,'山田支店','ﾔﾏﾀﾞｼﾃﾝ')",
        "INSERT INTO KAURKAN VALUES (1,1,1,1,10,20240315,20240401,20240430)",
        "INSERT INTO URTZT (KAISYA,S_DATE,TENPO,REGNO,KUBN,DKUBN,KYAKU,DENP,DATA1,DATA2,DATA7,DATA10,DATA11) VALUES
         (1,20240315,1,0,0,100,10,0,4000,0,0,0,0), (1,20240315,1,0,0,100,11,0,600,0,0,0,0),
         (1,20240320,1,1,2,3,11,1,500,0,0,0,0), (1,20240401,1,1,2,3,10,2,800,0,0,0,0),
         (1,20240410,1,1,30,31,10,3,50,0,0,0,0), (1,20240411,1,1,30,39,10,5,5,0,0,0,0),
         (1,20240412,1,1,0,0,10,4,0,0,70,100,7), (1,20240430,1,0,0,100,10,0,9000,9,0,0,0)",
        "INSERT INTO URTZM (KAISYA,S_DATE,TENPO,REGNO,KUBN,KYAKU,DENP,GYO,URKEIS,JAN,BUMON) VALUES (1,20240401,1,1,2,10,2,1,700,4901,5)",
        "INSERT INTO SYOHN VALUES (1,1,4901,'お茶')", "INSERT INTO BUMON VALUES (1,5,'飲料')"}

    ''' <summary>Receivables are grouped by store and customer.</summary>
    Private Shared Function UrForm(ParamArray items() As Integer) As mFrm買掛売掛明細
        ' Starts from NewForm's grouping by store (0) and supplier (1), then takes the supplier
        ' key out with 99 and makes the customer (4) the second key, so Value reads these tables
        ' by store and customer; 明細 8 is added to the 1 to 6 that NewForm turns on.
        Dim frm = NewForm(items)
        frm.gPara基本(3).intGroup = 99
        frm.gPara基本(4).intGroup = 1
        frm.gPara明細(8).blnGetFlag = True
        Return frm
    End Function

    <Fact>
    Sub Payables_inside_each_ledger_window()
        Reset(Payables)
        Dim frm = NewForm(31, 32, 33, 34)
        ' gblnGetNm fills SYOHNNM and BUMONNM, which are read at the end of this test.
        frm.gblnGetNm = True
        Dim table = Show(frm)

        Assert.Equal(1, table.Rows.Count)
        ' 5000 is the ZAN of the 20240315 closing, the SIMEDATE held in KAURKAN.
        Assert.Equal(5000D, Value(table, "KA_KURI_KURI", 1L, 100L))
        ' 1100 is TKKEIN 1000 plus TAXKKIN 100 of the 20240320 purchase, which lies between the
        ' closing and the window start; the 20240401 return is left for the window.
        Assert.Equal(1100D, Value(table, "KA_ZZAN_KURI", 1L, 100L))
        ' Inside 20240401 to 20240430 there is the purchase of 2000, the return of 10 on the start
        ' date and tax of 200 + 1 = 201; the 20240501 purchase counts nowhere.
        Assert.Equal({2000D, 10D, 201D}, {"_SIIRE", "_HENPIN", "_TAX"}.Select(Function(c) Value(table, "KA_MEISAI" & c, 1L, 100L)))
        Assert.Equal(1200D, Value(table, "KA_SITZM_SIIRE", 1L, 100L))
        ' The store 1 product name is expected here, not the store 0 one; OptionsTests expects the
        ' reverse with its SNAME rows.
        Assert.Equal({"お茶", "飲料"}, {"SYOHNNM", "BUMONNM"}.Select(Function(c) Value(table, c, 1L, 100L)))
    End Sub

    <Fact>
    Sub Payables_windows_with_the_end_date_in_or_from_the_date_range()
        Reset(Payables)
        Dim frm = NewForm(32)
        ' The expected 1111 is 1100 plus the 20240401 return's 10 and tax of 1, so with this flag
        ' the slip on the window's start date joins the balance.
        frm.gblnKAZanGetEDateIN = True
        Assert.Equal(1111D, Value(Show(frm), "KA_ZZAN_KURI", 1L, 100L))

        frm = NewForm(31, 32, 33)
        ' With the KAURKAN dates off, the given range 20240320 to 20240405 is used: its purchases
        ' give 1000 + 2000 = 3000, no carry-forward is expected, and the expected 11 equals the
        ' 20240401 return's 10 plus its tax of 1.
        frm.gblnKAUTKAN_Date_OFF = True
        frm.gPara基本(1).lngFrom = 20240320
        frm.gPara基本(1).lngTo = 20240405
        Dim table = Show(frm)
        Assert.Equal(0D, Value(table, "KA_KURI_KURI", 1L, 100L))
        Assert.Equal(11D, Value(table, "KA_ZZAN_KURI", 1L, 100L))
        Assert.Equal(3000D, Value(table, "KA_MEISAI_SIIRE", 1L, 100L))
    End Sub

    <Fact>
    Sub Receivables_inside_each_ledger_window()
        Reset(Receivables)
        Dim table = Show(UrForm(51, 52, 53, 54, 55, 56, 57))

        ' Branch 11 has UOYACD 10 and is counted under customer 10, so there is one row and the
        ' carry-forward is 4000 + 600 = 4600.
        Assert.Equal(1, table.Rows.Count)
        Assert.Equal(4600D, Value(table, "UR_KURI_KURI", 1L, 10L))
        Assert.Equal({"山田商店", "ﾔﾏﾀﾞ"}, {"KYAKUNM", "KYAKUKANA"}.Select(Function(c) Value(table, c, 1L, 10L)))
        ' 500 is the branch's sale of 20240320, inside the balance window.
        Assert.Equal(500D, Value(table, "UR_ZZAN_HENPIN", 1L, 10L))
        ' 800 is the sale on the window's start; 55 is DATA1 50 + 5 of the KUBN 30 rows of
        ' 20240410 and 20240411.
        Assert.Equal({800D, 55D}, {"_HENPIN", "_NYUKIN"}.Select(Function(c) Value(table, "UR_MEISAI" & c, 1L, 10L)))
        Assert.Equal({700D, "お茶", "飲料"}, {"UR_URTZM_HENPIN", "SYOHNNM", "BUMONNM"}.Select(Function(c) Value(table, c, 1L, 10L)))
        ' Unlike UR_KURI_KURI, this is the 20240315 carry-forward of customer 10 alone, without
        ' the branch's 600.
        Assert.Equal(4000D, Value(table, "UR_ZAN_A_KURI", 1L, 10L))
        ' 70, 100 and 7 are DATA7, DATA10 and DATA11 of the DKUBN 0 row; 800 equals DATA1 of the
        ' sale on 20240401.
        Assert.Equal({70D, 100D, 7D, 800D}, {"_KURI", "_TAX", "_SONOTA", "_HARAI"}.Select(Function(c) Value(table, "UR_URTZT_A" & c, 1L, 10L)))
        ' 9000 and 9 are DATA1 and DATA2 of the closing on the window's end date.
        Assert.Equal({9000D, 9D}, {"_KURI", "_SIIRE"}.Select(Function(c) Value(table, "UR_URTZT_B" & c, 1L, 10L)))

        Dim frm = UrForm(55)
        ' Group 2 on parameter 13 adds GUKOCD as a third key; a single row with GUKOCD 10 is
        ' expected.
        frm.gPara基本(13).intGroup = 2
        Assert.Equal({"1,10,10,4000"}, Show(frm).Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r("GTENPO"), r("GKAYKU"), r("GUKOCD"), CInt(r("UR_ZAN_A_KURI")))))
    End Sub

    <Fact>
    Sub Receivables_windows_with_the_start_date_out_the_end_date_in_or_from_the_date_range()
        Reset(Receivables)
        Dim frm = UrForm(53)
        ' The only sale in the window is on its start date, so leaving the start out gives 0.
        frm.gblnKAZanGetSDateOut = True
        Assert.Equal(0D, Value(Show(frm), "UR_MEISAI_HENPIN", 1L, 10L))

        frm = UrForm(52)
        ' 1300 is the balance window's 500 plus the 800 on the start date, matching the payables
        ' case with the same flag.
        frm.gblnKAZanGetEDateIN = True
        Assert.Equal(1300D, Value(Show(frm), "UR_ZZAN_HENPIN", 1L, 10L))

        frm = UrForm(53)
        ' Taken from the given range, 500 of 20240320 and 800 of 20240401 make 1300.
        frm.gblnKAUTKAN_Date_OFF = True
        frm.gPara基本(1).lngFrom = 20240320
        frm.gPara基本(1).lngTo = 20240405
        Assert.Equal(1300D, Value(Show(frm), "UR_MEISAI_HENPIN", 1L, 10L))
    End Sub

    <Fact>
    Sub Receivables_rules_for_DKUBN_3_slips_and_the_F0910_tax()
        Reset(Receivables)
        Dim frm = UrForm(56)
        ' With this flag the A carry-forward of 70 is no longer expected, while the 800 stays.
        frm.gblnDkubn3_Dkubn0_Get = True
        Dim table = Show(frm)
        Assert.Equal({0D, 800D}, {"_KURI", "_HARAI"}.Select(Function(c) Value(table, "UR_URTZT_A" & c, 1L, 10L)))

        frm = UrForm(53)
        ' 50 is only the 20240410 row; the 5 of the DKUBN 39 row, counted with items 51 to 57, is
        ' not expected here.
        frm.gblnIsF0910IS = True
        Assert.Equal(50D, Value(Show(frm), "UR_MEISAI_NYUKIN", 1L, 10L))
    End Sub

End Class
