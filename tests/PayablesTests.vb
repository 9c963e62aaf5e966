''' <summary>Payables (買掛) by supplier, and the rules its queries rest on.</summary>
Public Class PayablesTests

    ' Store 1, suppliers 100 and 200 under 帳合 900: closings (KUBN 0) on 20240229 and 20240315, a
    ' purchase before the last closing, movements after it, the slips of April and one after, and
    ' two slip lines.
    Private Shared ReadOnly Slips As String() = {
        "INSERT INTO TENPO VALUES (1,1)",
        "INSERT INTO SIIRE VALUES (1,100,900),(1,200,900)",
        "INSERT INTO SITZT (KAISYA,TENPO,DDATE,S_DATE,SIIRE,CYOUAI,KUBN,GYO,ZAN,TKKEIN,TAXKKIN,TSKKEIN,TAXSKKIN,SKEI) VALUES
         (1,1,20240229,20240229,100,900,0,0,4000,0,0,0,0,0), (1,1,20240315,20240315,100,900,0,0,5000,0,0,0,0,0),
         (1,1,20240315,20240315,200,900,0,0,1000,0,0,0,0,0), (1,1,20240310,20240310,100,900,1,0,0,700,70,0,0,0),
         (1,1,20240320,20240320,100,900,1,0,0,1000,100,1100,110,0), (1,1,20240325,20240325,100,900,30,0,0,0,0,0,0,300),
         (1,1,20240322,20240322,100,900,3,0,0,50,5,0,0,0),
         (1,1,20240405,20240405,100,900,1,0,0,2000,200,2200,220,0), (1,1,20240410,20240410,100,900,2,0,0,500,50,550,55,0),
         (1,1,20240412,20240412,100,900,20,0,0,0,60,0,66,0), (1,1,20240415,20240415,100,900,31,0,0,0,0,0,0,800),
         (1,1,20240501,20240501,100,900,1,0,0,9000,900,0,0,0), (1,1,20240405,20240405,200,900,1,0,0,400,40,0,0,0)",
        "INSERT INTO SITZM (KAISYA,TENPO,DDATE,SIIRE,CYOUAI,KUBN,GYO,DKEIN,SDKEIN) VALUES
         (1,1,20240405,100,900,1,1,1200,1320), (1,1,20240410,100,900,2,2,300,330)"}

    ''' <summary>Grouped by store, supplier and line (GYO), so that slip lines keep rows of their own.</summary>
    Private Shared Function ByLine(frm As mFrm買掛売掛明細) As mFrm買掛売掛明細
        ' Group 2 on parameter 10 makes GYO a third key, so Value needs it: 0 for slip rows, and 1
        ' or 2 for the slip lines.
        frm.gPara基本(10).intGroup = 2
        Return frm
    End Function

    <Fact>
    Sub Carry_forward_balance_slip_sums_and_lines_by_supplier()
        Reset(Slips)
        Dim table = Show(ByLine(NewForm(1, 2, 3, 4)))

        ' The last closing's ZAN for each supplier: 5000 for 100 and 1000 for 200.
        Assert.Equal(5000D, Value(table, "K_KURI_KURI", 1L, 100L, 0L))
        Assert.Equal(1000D, Value(table, "K_KURI_KURI", 1L, 200L, 0L))
        ' After the 20240315 closing and before April come a purchase of 1000, tax of 100 + 5 =
        ' 105 and a payment of 300; the purchase of 20240310 is before the closing and left out.
        Assert.Equal({855D, 1000D, 105D, 300D}, {"_KURI", "_SIIRE", "_TAX", "_HARAI"}.Select(Function(c) Value(table, "K_ZZAN" & c, 1L, 100L, 0L)))
        ' In April there is a purchase of 2000, a return of 500, tax of 200 + 50 + 60 = 310 with
        ' the KUBN 20 slip, and a payment of 800; the 20240501 purchase is outside.
        Assert.Equal({2000D, 500D, 310D, 800D}, {"_SIIRE", "_HENPIN", "_TAX", "_HARAI"}.Select(Function(c) Value(table, "K_MEISAI" & c, 1L, 100L, 0L)))
        Assert.Equal(400D, Value(table, "K_MEISAI_SIIRE", 1L, 200L, 0L))
        Assert.Equal(1200D, Value(table, "K_SITZM_SIIRE", 1L, 100L, 1L))
        Assert.Equal(300D, Value(table, "K_SITZM_HENPIN", 1L, 100L, 2L))
    End Sub

    <Fact>
    Sub By_帳合_the_suppliers_of_one_CYOUAI_count_as_one()
        Reset(Slips)
        Dim frm = NewForm(1, 2, 3)
        ' The 帳合 900 key sums both suppliers: 5000 + 1000 carried forward and 2000 + 400 in April;
        ' supplier 200 adds nothing to the 855.
        frm.gbln帳合Type = True
        frm.gPara基本(3).intGroup = 99
        frm.gPara基本(12).intGroup = 1
        frm.gPara基本(12).blnWhereFlag = True
        Dim table = Show(frm)

        Assert.Equal(1, table.Rows.Count)
        Assert.Equal(6000D, Value(table, "K_KURI_KURI", 1L, 900L))
        Assert.Equal(855D, Value(table, "K_ZZAN_KURI", 1L, 900L))
        Assert.Equal(2400D, Value(table, "K_MEISAI_SIIRE", 1L, 900L))
    End Sub

    <Fact>
    Sub Budumi_reads_the_S_columns()
        Reset(Slips)
        Dim frm = ByLine(NewForm(3, 4))
        ' The S columns are read instead: TSKKEIN 2200, TAXSKKIN 220 + 55 + 66 = 341, and SDKEIN
        ' 1320 of GYO 1.
        frm.gblnBudumi = True
        Dim table = Show(frm)

        Assert.Equal(2200D, Value(table, "K_MEISAI_SIIRE", 1L, 100L, 0L))
        Assert.Equal(341D, Value(table, "K_MEISAI_TAX", 1L, 100L, 0L))
        Assert.Equal(1320D, Value(table, "K_SITZM_SIIRE", 1L, 100L, 1L))
    End Sub

    <Fact>
    Sub Kubn20_Out_leaves_out_the_KUBN_20_tax()
        Reset(Slips)
        Dim frm = NewForm(3)
        ' 250 = 200 + 50, because the 60 of the KUBN 20 slip is dropped.
        frm.gblnKubn20_Out = True
        Assert.Equal(250D, Value(Show(frm), "K_MEISAI_TAX", 1L, 100L))
    End Sub

    <Fact>
    Sub Single_date_and_store_with_a_supplier_range()
        Reset(Slips)
        Dim frm = NewForm(3)
        ' To is set before From, with both on 20240405; the supplier range 150 to 300 leaves only
        ' supplier 200 and its 400.
        frm.gPara基本(1).lngTo = 20240405
        frm.gPara基本(1).lngFrom = 20240405
        frm.gPara基本(2).lngFrom = 1
        frm.gPara基本(2).lngTo = 1
        frm.gPara基本(3).lngFrom = 150
        frm.gPara基本(3).lngTo = 300
        Dim table = Show(frm)

        Assert.Equal(1, table.Rows.Count)
        Assert.Equal(400D, Value(table, "K_MEISAI_SIIRE", 1L, 200L))
    End Sub

End Class
