''' <summary>
''' KAURKAN maintenance inside the caller's transaction, and the supplier closing
''' lookups: the public functions, called as a caller does before ShowDialog.
''' </summary>
Public Class MaintenanceTests

    ''' <summary>A form with the caller's open connection, company 1 and, if asked, a transaction.</summary>
    Private Shared Function CallerForm(Optional transaction As Boolean = True) As mFrm買掛売掛明細
        Dim frm As New mFrm買掛売掛明細()
        frm.gcnnMate = Connect()
        ' The maintenance calls run inside mtrnOracle, which the tests then commit; the lookup
        ' test passes False.
        If transaction Then frm.mtrnOracle = frm.gcnnMate.BeginTransaction()
        frm.gintIni会社 = 1
        Return frm
    End Function

    ''' <summary>
    ''' The ORDER BY makes Rows come back in a fixed order to compare with.
    ''' </summary>
    Private Const Ledger As String = "SELECT KAISYA,TENPO,TNMTNO,TTENPO,CD,SIMEDATE,SDATE,EDATE FROM KAURKAN ORDER BY TNMTNO,TTENPO,CD"

    <Fact>
    Sub Ledger_windows_from_the_last_closings()
        Reset("INSERT INTO TENPO VALUES (1,1),(1,2)",
              "INSERT INTO SITZT (KAISYA,TENPO,DDATE,S_DATE,SIIRE,KUBN) VALUES (1,1,20240315,20240315,100,0), (1,1,20240401,20240401,100,0)",
              "INSERT INTO URTZT (KAISYA,S_DATE,TENPO,KUBN,DKUBN,KYAKU) VALUES (1,20240315,1,0,100,10), (1,20240320,1,0,3,10)",
              "INSERT INTO KAURKAN VALUES (1,1,1,1,100,0,0,0)")
        Dim frm = CallerForm()
        ' Removes the preset row with zero dates, whose key the next call writes again.
        Assert.True(frm.FncKAURkan_Delete(1, 1))
        ' Writes rows for TTENPO 1 and 2: store 1's last closing before 20240401 is 20240315,
        ' because the closing on 20240401 itself is not counted; store 2 has none, so its closing
        ' is 0.
        Assert.True(frm.FncKAURKAN_KaInsert(1, 1, 100, 1, 2, 20240401, 20240430))
        Assert.True(frm.FncKAURKAN_URInsert(1, 2, 10, 1, 1, 20240401, 20240430))
        ' This call is expected to start the window at the closing 20240315 rather than at the
        ' given 20240401.
        Assert.True(frm.FncKAURKAN_URInsert_F1112MT(1, 3, 10, 1, 1, 20240401, 20240430))
        ' Customer 10 comes out as in the call before; customer 11 has no URTZT rows, so both its
        ' closing and its start are 0.
        Assert.True(frm.FncKAURKAN_URInsert_H1112MT(1, 4, {10L, 11L}, 1, 1, 20240401, 20240430))
        ' Rows reads over a new connection, which sees only committed rows.
        frm.mtrnOracle.Commit()

        Assert.Equal({"1,1,1,1,100,20240315,20240401,20240430", "1,1,1,2,100,0,20240401,20240430",
                      "1,1,2,1,10,20240315,20240401,20240430", "1,1,3,1,10,20240315,20240315,20240430",
                      "1,1,4,1,10,20240315,20240315,20240430", "1,1,4,1,11,0,0,20240430"}, Rows(Ledger))
    End Sub

    <Fact>
    Sub Ledger_rows_one_by_one_and_by_arrays()
        Reset()
        Dim frm = CallerForm()
        Assert.True(frm.FncKAURKAN_Insert(1, 1, 200, 20240315, 20240401, 20240430))
        Assert.True(frm.FncKAURKAN_Insert_ITAKUToS(1, 1, 3, 100, 20240401, 20240430))
        frm.SubKAURKAN_配列_Clear()
        ' Redim(1) gives slots 0 and 1, which are filled below; gintMax tells the array insert how
        ' many of them to write.
        frm.SubKAURKAN_配列_Redim(1)
        For i = 0 To 1
            frm.mintKAISYA(i) = 1
            frm.mintTENPO(i) = 1
            frm.mintTNMTNO(i) = 5 + i
            frm.mintTTENPO(i) = 1
            frm.mlngCD(i) = 10 + i
            frm.mintSIMEDATE(i) = 20240315
            frm.mintSDATE(i) = 20240401
            frm.mintEDATE(i) = 20240430
        Next
        frm.gintMax = 2
        Assert.True(frm.FncKAURKAN_配列_Insert())
        frm.mtrnOracle.Commit()
        Assert.Equal({"1,1,1,0,200,20240315,20240401,20240430", "1,1,1,3,100,0,20240401,20240430",
                      "1,1,5,1,10,20240315,20240401,20240430", "1,1,6,1,11,20240315,20240401,20240430"}, Rows(Ledger))

        ' The commit above ended the transaction, so a new one is needed.
        frm.mtrnOracle = frm.gcnnMate.BeginTransaction()
        frm.SubKAURKAN_配列_Redim(0)
        frm.mintKAISYA(0) = 1
        frm.mintTENPO(0) = 1
        frm.mintTNMTNO(0) = 5
        frm.gintMax = 1
        Assert.True(frm.FncKAURKAN_配列_Delete())
        ' Removes both TNMTNO 1 rows, leaving only TNMTNO 6.
        Assert.True(frm.FncKAURkan_Delete(1, 1))
        frm.mtrnOracle.Commit()
        Assert.Equal({"1,1,6,1,11,20240315,20240401,20240430"}, Rows(Ledger))
    End Sub

    <Fact>
    Sub A_failing_statement_rolls_back_is_logged_and_returns_False()
        Reset()
        Dim frm = CallerForm()
        Assert.True(frm.FncKAURKAN_Insert(1, 1, 200, 20240315, 20240401, 20240430))
        frm.SubKAURKAN_配列_Redim(1)
        ' gintMax 3 is beyond the two slots, so the insert fails; the empty ledger then shows that
        ' the row inserted earlier in the same transaction is rolled back too.
        frm.gintMax = 3
        Dim logBefore = LogText().Length

        Assert.False(frm.FncKAURKAN_配列_Insert())
        Assert.Empty(Rows(Ledger))
        Assert.Contains("ERR Frm買掛売掛明細  INSERT INTO  KAURKAN", LogText().Substring(logBefore))
    End Sub

    <Fact>
    Sub Supplier_closing_dates()
        Reset("INSERT INTO SITZT (KAISYA,TENPO,DDATE,SIIRE,KUBN) VALUES
               (1,1,20240229,100,0), (1,1,20240315,100,0), (1,1,20240401,100,0), (1,2,20240320,100,0), (1,1,20240330,100,1)",
              "INSERT INTO KAURKAN VALUES (1,1,1,1,100,0,20240101,20240131), (1,1,1,2,100,0,20240201,20240115)")
        Dim frm = CallerForm(transaction:=False)

        ' The latest KUBN 0 slip before 20240401 is expected; 20240401 itself and the KUBN 1 slip
        ' of 20240330 do not count.
        Assert.Equal(20240315, frm.FncSIIRE_SIME_Date_Get(100, 20240401, 1, 1))
        Assert.Equal(20240320, frm.FncSIIRE_SIME_Date_Get(100, 20240401, 1, 2))
        ' A supplier with no closing gives 0.
        Assert.Equal(0, frm.FncSIIRE_SIME_Date_Get(200, 20240401, 1, 2))

        ' With 99999 the earliest SDATE and the earliest EDATE over both rows are expected, each
        ' taken from a different row.
        Assert.True(frm.FncSIIRE_SDateEDate_Get(1, 1, 99999, 100))
        Assert.Equal({20240101, 20240115}, {frm.gintSDATE, frm.gintEDATE})
        Assert.True(frm.FncSIIRE_SDateEDate_Get(1, 1, 2, 100))
        Assert.Equal({20240201, 20240115}, {frm.gintSDATE, frm.gintEDATE})
        ' There is no row for supplier 999, so the call returns False and both dates are reset to
        ' 0.
        Assert.False(frm.FncSIIRE_SDateEDate_Get(1, 1, 1, 999))
        Assert.Equal({0, 0}, {frm.gintSDATE, frm.gintEDATE})
    End Sub

    <Fact>
    Sub A_closing_lookup_that_cannot_read_gives_minus_1()
        Dim frm As New mFrm買掛売掛明細()
        ' With no connection set, the lookups give -1 and False.
        Assert.Equal(-1, frm.FncSIIRE_SIME_Date_Get(100, 20240401, 1, 1))
        Assert.False(frm.FncSIIRE_SDateEDate_Get(1, 1, 1, 100))
    End Sub

End Class
