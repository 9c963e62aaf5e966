' A calling program: payables (買掛) by store and supplier for April 2024, carry-forward, balance and
' slip totals, read back from gudtOutTable_1.
Imports Frm買掛売掛明細

Module Program

    Sub Main()
        Using frm As New mFrm買掛売掛明細()
            frm.subPara_new()
            frm.gPara基本(2).intGroup = 0                   ' group by store
            frm.gPara基本(3).intGroup = 1                   ' then by supplier
            With frm.gPara基本(1)                           ' slip dates
                .blnWhereFlag = True
                .lngFrom = 20240401
                .lngTo = 20240430
            End With
            With frm.gPara基本(2)                           ' every store
                .blnWhereFlag = True
                .lngTo = 99999
            End With
            With frm.gPara基本(3)                           ' every supplier
                .blnWhereFlag = True
                .lngTo = 999999
            End With
            For i As Integer = 1 To 3                       ' K_KURI, K_ZZAN, K_MEISAI
                frm.gPara取得(i).blnGetFlag = True
            Next
            For i As Integer = 1 To 6                       ' _KURI .. _HARAI
                frm.gPara明細(i).blnGetFlag = True
            Next
            frm.gintDataTableNo = 1
            frm.ShowDialog()

            Dim table As DataTable = frm.gudtOutTable_1
            Console.WriteLine(String.Join(vbTab, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName)))
            For Each row As DataRow In table.Rows
                Console.WriteLine(String.Join(vbTab, row.ItemArray))
            Next
            Console.WriteLine("rows: " & frm.gintRowCo & "  gblnCancel: " & frm.gblnCancel)
        End Using
    End Sub

End Module
