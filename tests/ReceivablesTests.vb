''' <summary>
''' Receivables (売掛) by customer and store; tax and target balances; the
''' customer range given by customer code.
''' </summary>
Public Class ReceivablesTests

    ' Store 1, customers 10 (code 5010) and 20 (code 5020). Customer 10: carry-forwards (KUBN 0,
    ' DKUBN 100) on 20240229 and 20240315, a sale before the last one, a sale, a purchase and a
    ' return after it, the slips of April with a payment (DKUBN 0), and two slip lines.
    Private Shared ReadOnly Slips As String() = {
        "INSERT INTO TENPO VALUES (1,1)",
        "INSERT INTO KMF (KAISYA,CD,CCD,UOYACD,NM) VALUES (1,10,5010,0,'山田商店'),(1,20,5020,0,'川村商店')",
        "INSERT INTO URTZT (KAISYA,S_DATE,TENPO,REGNO,KUBN,DKUBN,KYAKU,DENP,DATA1,DATA10) VALUES
         (1,20240229,1,0,0,100,10,0,3000,0), (1,20240315,1,0,0,100,10,0,4000,0), (1,20240310,1,1,2,3,10,1,999,0),
         (1,20240320,1,1,2,3,10,2,500,0), (1,20240322,1,1,1,3,10,3,100,0), (1,20240325,1,1,30,30,10,4,200,0),
         (1,20240405,1,1,2,3,10,5,800,0), (1,20240410,1,1,30,31,10,6,50,0), (1,20240412,1,1,0,0,10,7,0,600),
         (1,20240405,1,1,2,3,20,8,7000,0)",
        "INSERT INTO URTZM (KAISYA,S_DATE,TENPO,REGNO,KUBN,KYAKU,DENP,GYO,URKEIS) VALUES
         (1,20240405,1,1,2,10,5,1,700), (1,20240320,1,1,2,10,2,1,450)"}

    Private Shared Function Form(ParamArray items() As Integer) As mFrm買掛売掛明細
        ' Codes 5010 to 5010 select only customer 10, and 明細 7 and 8 are added.
        Dim frm = ByCustomer(NewForm(items), 5010, 5010)
        frm.gPara明細(7).blnGetFlag = True
        frm.gPara明細(8).blnGetFlag = True
        Return frm
    End Function

    <Fact>
    Sub Carry_forward_balance_slip_sums_and_lines_by_customer()
        Reset(Slips)
        Dim table = Show(Form(11, 12, 13, 14, 15))

        Assert.Equal(1, table.Rows.Count)
        ' The carry-forward of 20240315, the later of the two.
        Assert.Equal(4000D, Value(table, "U_KURI_KURI", 1L, 10L))
        ' After the closing and before April there is a sale of 500, a KUBN 1 row of 100 and a
        ' payment of 200, and 500 + 100 - 200 = 400; the 999 of 20240310 is before the closing.
        Assert.Equal({400D, 500D, 100D, 200D}, {"_KURI", "_HENPIN", "_URI", "_NYUKIN"}.Select(Function(c) Value(table, "U_ZZAN" & c, 1L, 10L)))
        ' Without gblnDkubn0_Get, the DATA10 600 of the DKUBN 0 row gives no tax.
        Assert.Equal({800D, 50D, 0D}, {"_HENPIN", "_NYUKIN", "_TAX"}.Select(Function(c) Value(table, "U_MEISAI" & c, 1L, 10L)))
        Assert.Equal(700D, Value(table, "U_URTZM_HENPIN", 1L, 10L))
        ' 450 is the slip line of 20240320, inside the balance window.
        Assert.Equal(450D, Value(table, "U_ZURTZM_HENPIN", 1L, 10L))

        ' Without the customer flag the slips of every customer count, each once.
        Dim byStore = NewForm(13)
        ' 7800 is 800 + 7000 from customers 10 and 20 at store 1.
        byStore.gPara基本(3).intGroup = 99
        Assert.Equal(7800D, Value(Show(byStore), "U_MEISAI_HENPIN", 1L))
    End Sub

    <Fact>
    Sub Dkubn0_Get_adds_the_payments()
        Reset(Slips)
        Dim frm = Form(13)
        frm.gblnDkubn0_Get = True
        frm.gPara明細(20).blnGetFlag = True
        Dim table = Show(frm)
        ' 600 is DATA10 of the DKUBN 0 row, given both as tax and as 明細 20.
        Assert.Equal({600D, 600D}, {"_TAX", "_KARINYUKIN"}.Select(Function(c) Value(table, "U_MEISAI" & c, 1L, 10L)))
    End Sub

    <Fact>
    Sub Customer_codes_become_internal_codes_before_the_queries()
        Reset(Slips)
        Dim frm = ByCustomer(NewForm(13), 5020, 5020)
        Dim table = Show(frm)

        ' Show leaves the internal code 20 in place of 5020.
        Assert.Equal(20L, frm.gPara基本(4).lngFrom)
        Assert.Equal(20L, frm.gPara基本(4).lngTo)
        Assert.Equal(1, table.Rows.Count)
        Assert.Equal(7000D, Value(table, "U_MEISAI_HENPIN", 1L, 20L))
    End Sub

    <Fact>
    Sub Tax_and_target_balances_up_to_the_start_and_their_slip_totals()
        Reset("INSERT INTO TENPO VALUES (1,1)", "INSERT INTO KMF (KAISYA,CD,CCD,UOYACD) VALUES (1,10,5010,0)",
              "INSERT INTO URTZT (KAISYA,S_DATE,TENPO,KUBN,DKUBN,KYAKU,DATA1,DATA10) VALUES
               (1,20240315,1,0,100,10,0,0), (1,20240310,1,0,0,10,0,1), (1,20240320,1,0,0,10,0,20),
               (1,20240401,1,0,0,10,0,300), (1,20240410,1,0,0,10,0,4000), (1,20240412,1,30,31,10,50000,0)")
        ' DATA10 is 1, 20, 300 and 4000 on 20240310, 20240320, 20240401 and 20240410, and the
        ' closing is on 20240315.
        Dim table = Show(Form(22, 23, 24, 25))

        ' 320 = 20 + 300, counted after the closing up to the start date; 4300 = 300 + 4000,
        ' counted inside April; the 1 before the closing is left out.
        Assert.Equal({320D, 4300D, 320D, 4300D}, {"U_TAX_SIME", "U_TAX_HANI", "U_SIME", "U_HANI"}.Select(Function(c) Value(table, c & "_TAX", 1L, 10L)))
        Assert.Equal(0D, Value(table, "U_TAX_HANI_NYUKIN", 1L, 10L))
        ' 50000 is DATA1 of the KUBN 30 row, which counts here but not in U_TAX_HANI_NYUKIN.
        Assert.Equal(50000D, Value(table, "U_HANI_NYUKIN", 1L, 10L))
    End Sub

End Class
