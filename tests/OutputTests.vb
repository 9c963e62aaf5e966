''' <summary>The total columns, and grouping, sort order and output slot.</summary>
Public Class OutputTests

    ' Supplier 100 at stores 1 and 2, supplier 200 at store 1: a purchase before April at store 1 and
    ' purchases in April, two of them on one supplier and store.
    Private Shared ReadOnly Purchases As String() = {
        "INSERT INTO TENPO VALUES (1,1),(1,2)", "INSERT INTO SIIRE VALUES (1,100,900),(1,200,900)",
        "INSERT INTO SITZT (KAISYA,TENPO,DDATE,SIIRE,KUBN,TKKEIN,TKKEI) VALUES
         (1,1,20240320,100,1,1000,900), (1,1,20240405,100,1,2500,2300), (1,1,20240406,200,1,1500,1400),
         (1,1,20240407,200,1,2500,2400), (1,2,20240405,100,1,3000,2800)"}

    <Fact>
    Sub Totals_add_and_subtract_other_columns()
        Reset(Purchases)
        Dim frm = NewForm(2, 3, 41)
        frm.gPara取得(3).intTotal41 = 1
        frm.gPara取得(2).intTotal41 = 2
        frm.gPara明細(28).blnGetFlag = True
        Dim table = Show(frm)

        Assert.Equal(1500D, Value(table, "TOT1_SIIRE", 1L, 100L))
        Assert.Equal(4000D, Value(table, "TOT1_SIIRE", 1L, 200L))
        Assert.Equal(3800D, Value(table, "TOT1_TKKEI", 1L, 200L))
    End Sub

    <Fact>
    Sub One_row_per_group_in_sort_order_in_the_chosen_slot()
        Reset(Purchases)
        Dim frm = NewForm(3)
        frm.gintDataTableNo = 3
        frm.gParaソート(1).blnSort_Flag = True
        frm.gParaソート(1).strSort_Name = "K_MEISAI_SIIRE"
        frm.gParaソート(1).intSort_Type = 1
        Dim table = Show(frm)

        Assert.Equal(3, frm.gintRowCo)
        Assert.Equal(0, frm.gudtOutTable_1.Rows.Count)
        Assert.Equal({"1,200,4000", "2,100,3000", "1,100,2500"},
                     table.Rows.Cast(Of DataRow).Select(Function(r) String.Join(",", r("GTENPO"), r("GSIIRE"), CInt(r("K_MEISAI_SIIRE")))))

        ' With no group keys the sort string ends at the last sort name.
        frm = NewForm(3)
        frm.gPara基本(2).intGroup = 99
        frm.gPara基本(3).intGroup = 99
        frm.gParaソート(1).blnSort_Flag = True
        frm.gParaソート(1).strSort_Name = "K_MEISAI_SIIRE"
        Assert.Equal(0, Show(frm).Rows.Count)
    End Sub

End Class
