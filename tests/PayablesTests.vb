Public Class PayablesTests

    <Fact>
    Sub Carry_forward_balance_and_slip_sums_by_supplier()
        Reset("INSERT INTO TENPO VALUES (1,1)", "INSERT INTO SIIRE VALUES (1,100,900)",
              "INSERT INTO SITZT (KAISYA,TENPO,DDATE,SIIRE,KUBN,ZAN) VALUES (1,1,20240331,100,0,5000)")
        Dim frm = NewForm(1, 2, 3)
        Dim table = Show(frm)
        Assert.Equal(5000D, Row(table, 1L, 100L)("K_KURI_KURI"))
    End Sub

End Class
