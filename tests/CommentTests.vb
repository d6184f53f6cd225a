Imports Xunit
Imports Data_M = clsJYTZM.ClsJYTZM.Data_M

Public Class CommentTests
    <Fact>
    Public Sub InitialisationTakesDateMonitorNumberAndLockNumbers()
        ' The expected 4 is VALUE2 of the SNAME row with MAIN 999 and SUB 40, not VALUE1's 3. The
        ' same row stored under company 2 leaves the field at 0, so the lookup is bound to the
        ' instance's company.
        Dim obj = Open("INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1, VALUE2) VALUES (1, 999, 40, 3, 4)")
        ' mintSysDate (yyyyMMdd) and mintSysTime (HHmmss) are joined back into one date. The time
        ' is padded to six digits because a time before 10:00, such as 93015, has only five.
        Dim dtmSys = Date.ParseExact(obj.mintSysDate & obj.mintSysTime.ToString("000000"), "yyyyMMddHHmmss", Nothing)
        Assert.InRange((Now - dtmSys).TotalSeconds, 0, 60)
        Assert.Equal(4, obj.mintSyohnTenpoLock_Zaiko)

        Dim objOtherCompany = Open("INSERT INTO SNAME (KAISYA, MAIN, SUB, VALUE1, VALUE2) VALUES (2, 999, 40, 3, 4)")
        Assert.Equal(0, objOtherCompany.mintSyohnTenpoLock_Zaiko)
        ' Two instances must draw different monitor sequence numbers.
        Assert.NotEqual(obj.mintMoniterSEQ, objOtherCompany.mintMoniterSEQ)
    End Sub

    <Fact>
    Public Sub CommentTitlesAreReadOnceForAllSix()
        ' The titles are the NM of the SNAME rows with MAIN 351 and SUB 1 to 6. The SUB 4 row
        ' belongs to company 2, so title 4 is expected to be empty rather than '他社'.
        Dim obj = Open("INSERT INTO SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 351, 1, '担当');" &
                       "INSERT INTO SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 351, 2, '配送');" &
                       "INSERT INTO SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 351, 3, '支払');" &
                       "INSERT INTO SNAME (KAISYA, MAIN, SUB, NM) VALUES (2, 351, 4, '他社');" &
                       "INSERT INTO SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 351, 5, '包装');" &
                       "INSERT INTO SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 351, 6, '備考')")
        Assert.Equal("担当", obj.CommentTitle1)
        ' Every row is renamed after the first title has been read, yet the other five keep their
        ' old names, so all six were fetched no later than that first read.
        Exec(obj, "UPDATE SNAME SET NM = '変更'")
        Assert.Equal({"配送", "支払", "", "包装", "備考"}, {obj.CommentTitle2, obj.CommentTitle3, obj.CommentTitle4, obj.CommentTitle5, obj.CommentTitle6})
    End Sub

    <Fact>
    Public Sub OrderSlipForWebServiceTotalsItsLiveTopLevelLines()
        Dim obj = Open(Masters)
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .lngKYAKU = 100, .lngJAN = 4901, .decURKEN = 100, .decURKES = 110},
            New Data_M With {.intGYO = 1, .intBGYO = 1, .lngKYAKU = 100, .lngJAN = 4901, .decURKEN = 50, .decURKES = 55},
            New Data_M With {.intGYO = 2, .lngKYAKU = 100, .intBUMON = 5, .decURKEN = 200, .decURKES = 220},
            New Data_M With {.intGYO = 3, .lngKYAKU = 100, .lngJAN = 4901, .decURKEN = 1000, .decURKES = 1100})
        Exec(obj, "UPDATE JYTZM SET DELDATE = 20261215 WHERE GYO = 3")
        Dim dt As New DataTable()

        Assert.True(obj.Load受注伝票WS(Slip, dt))
        ' Only the two live top-level lines come back, and the line without a JAN takes its name
        ' from its department.
        Assert.Equal({"商品A", "部門五"}, Column(dt, "SYOHN"))
        Assert.Equal({"客A", "客A様", "100-0001", "東京都"}, {dt.Rows(0)("NM"), dt.Rows(0)("NM2"), dt.Rows(0)("ZIPCD"), dt.Rows(0)("ADDR1")})
        ' The second row also carries the totals: URKEN 100 + 200 = 300 and URKES 110 + 220 = 330.
        ' These leave out the sub-line's 50 and 55 and the deleted line's 1000 and 1100.
        Assert.Equal({300D, 330D}, {CDec(dt.Rows(1)("SUBTOTAL")), CDec(dt.Rows(1)("TOTAL"))})
    End Sub

    <Fact>
    Public Sub ShippingRequestForWebServiceHoldsOnlyTheKeyedLines()
        Dim obj = Open(Masters)
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .lngKYAKU = 100, .lngJAN = 4901, .decURKEN = 100},
            New Data_M With {.intGYO = 2, .lngKYAKU = 100, .lngJAN = 4901, .decURKEN = 200})
        Dim udtKey = Slip
        udtKey.intGyo = 2
        Dim dt As New DataTable()

        Assert.True(obj.Load出荷依頼書WS({udtKey}, dt))
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal(200D, CDec(dt.Rows(0)("SUBTOTAL")))
        ' An empty key array still succeeds, and it leaves dt without rows even though dt held the
        ' previous result.
        Assert.True(obj.Load出荷依頼書WS(New ClsJYTZM.Data_Key() {}, dt))
        Assert.Equal(0, dt.Rows.Count)
    End Sub

    <Fact>
    Public Sub CommentsOfASaleComeFromItsOrder()
        ' Sale DENP 10 stores 20261215 in SKEIANBN and 1 in MIXANBN, the date and SEQ of Slip.
        ' DENP 9 stores both values negated, and each sale is expected to give the same comments.
        Dim obj = Open("INSERT INTO URTZM (KAISYA, S_DATE, TENPO, REGNO, DENP, KUBN, BGYO, MIXANBN, SKEIANBN, DELDATE) VALUES (1, 20261216, 10, 1, 9, 1, 0, -1, -20261215, 0);" &
                       "INSERT INTO URTZM (KAISYA, S_DATE, TENPO, REGNO, DENP, KUBN, BGYO, MIXANBN, SKEIANBN, DELDATE) VALUES (1, 20261216, 10, 1, 10, 1, 0, 1, 20261215, 0)")
        Add(obj, Slip, New Data_M With {.intGYO = 1, .strCOMMENT1 = "至急", .strCOMMENT6 = "再送"})

        Dim negated = obj.GetCommentByUrtzm(20261216, 10, 1, 9, 1)
        Assert.Equal({"至急", "再送"}, {negated.Comment1, negated.Comment6})
        Assert.Equal("至急", obj.GetCommentByUrtzm(20261216, 10, 1, 10, 1).Comment1)
        ' A sale with no URTZM row gives an empty Comment1, not Nothing.
        Assert.Equal("", obj.GetCommentByUrtzm(20261216, 10, 1, 11, 1).Comment1)
    End Sub
End Class
