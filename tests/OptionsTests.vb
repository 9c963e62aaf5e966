''' <summary>The company options that Load reads from SNAME.</summary>
Public Class OptionsTests

    <Fact>
    Sub ITAK_off_UriITAK_on_and_the_product_store_lock()
        Reset("INSERT INTO SNAME VALUES (1,999,259,0,1), (1,999,260,0,1), (1,999,40,1,0)",
              "INSERT INTO TENPO VALUES (1,1)", "INSERT INTO SIIRE VALUES (1,100,900)",
              "INSERT INTO KAURKAN VALUES (1,1,1,1,100,20240315,20240401,20240430)",
              "INSERT INTO SITZT (KAISYA,TENPO,DDATE,SIIRE,KUBN,TKKEIN,ITAK,DELDATE) VALUES
               (1,1,20240405,100,1,1000,0,0), (1,1,20240406,100,1,200,1,0), (1,1,20240407,100,1,30,0,1109)",
              "INSERT INTO SITZM (KAISYA,TENPO,DDATE,SIIRE,KUBN,GYO,DKEIN,JAN) VALUES (1,1,20240405,100,1,1,1200,4901)",
              "INSERT INTO SYOHN VALUES (1,1,4901,'お茶'), (1,0,4901,'本部のお茶')")
        Dim frm = NewForm(3, 34)
        frm.gblnGetNm = True
        Dim table = Show(frm)

        ' 1030 is 1000 + 30: the ITAK 1 slip of 200 is left out, while the slip with a DELDATE
        ' still counts.
        Assert.Equal(1030D, Value(table, "K_MEISAI_SIIRE", 1L, 100L))
        ' With these options the store 0 name is expected, where LedgerTests expects the store 1
        ' one.
        Assert.Equal("本部のお茶", Value(table, "SYOHNNM", 1L, 100L))
    End Sub

End Class
