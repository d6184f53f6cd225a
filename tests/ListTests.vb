Imports Xunit
Imports Data_M = clsJYTZM.ClsJYTZM.Data_M

Public Class ListTests
    <Fact>
    Public Sub F7205MKListsShippedLinesUntilPosted()
        Dim obj = Open(Masters)
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .lngKYAKU = 100, .lngCCD = 200, .lngJAN = 4901, .intDEDATE = 20261210, .intUDATE = 20261209},
            New Data_M With {.intGYO = 2, .lngKYAKU = 999, .lngCCD = 200, .lngJAN = 4901, .intDEDATE = 20261210, .intUDATE = 20261209},
            New Data_M With {.intGYO = 3, .lngKYAKU = 100, .lngCCD = 999, .lngJAN = 999, .intDEDATE = 20261211, .intUDATE = 20261209},
            New Data_M With {.intGYO = 4, .lngKYAKU = 100, .lngCCD = 200, .lngJAN = 4901, .intDEDATE = 20261230, .intUDATE = 20261209})
        ' Every range below is opened wide except the dates, so customer 999 is inside its range.
        obj.gintTenpo_S = 0 : obj.gintTenpo_E = 9999
        obj.gintSDate_S = 20261201 : obj.gintSDate_E = 20261220
        obj.mlngKyakuFrom = 0 : obj.mlngKyakuTo = 9999
        obj.mlngCcdFrom = 0 : obj.mlngCcdTo = 9999
        obj.mIntBkkubnFrom = 0 : obj.mIntBkkubnTo = 9
        Dim dt As New DataTable()

        Assert.True(obj.FncJYTZM_F7205MK_Get(dt))
        Assert.Equal({1D, 3D}, Column(dt, "GYO"))
        Assert.Equal({"客A", "発注元B", "商品A"}, {dt.Rows(0)("KYAKUNM"), dt.Rows(0)("CCDNM"), dt.Rows(0)("JANNM")})
        ' A code with no name comes back as a single space, not as an empty string.
        Assert.Equal({" ", " "}, {dt.Rows(1)("CCDNM"), dt.Rows(1)("JANNM")})

        obj.mudtKey.intGyo = 1
        Assert.True(obj.FncJYTZM_DCSVDATE_UP_Row(dt.Rows(0)))
        Assert.Equal(Today & " 1", Scalar(obj, "SELECT DCSVDATE || ' ' || ENDFLAG FROM JYTZM WHERE GYO = 1"))
        Assert.True(obj.FncJYTZM_F7205MK_Get(dt))
        Assert.Equal({3D}, Column(dt, "GYO"))
    End Sub

    <Fact>
    Public Sub F7208MKListsOpenLinesOfOneStoreAndJanUntilClosed()
        Dim obj = Open(Masters)
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .lngKYAKU = 999, .lngJAN = 4901, .decKOSU = 1},
            New Data_M With {.intGYO = 2, .lngKYAKU = 100, .lngJAN = 4901, .decKOSU = 2},
            New Data_M With {.intGYO = 3, .lngKYAKU = 100, .lngJAN = 4902, .decKOSU = 1})
        Add(obj, New ClsJYTZM.Data_Key With {.intKAISYA = 1, .intS_DATE = 20261215, .intTENPO = 20, .intSEQ = 1},
            New Data_M With {.intGYO = 1, .lngKYAKU = 100, .lngJAN = 4901, .decKOSU = 1})
        obj.gintTenpo_S = 10 : obj.glngSYOHN = 4901
        Dim dt As New DataTable()

        Assert.True(obj.FncJYTZM_F7208MK_Get(dt))
        Assert.Equal({1D, 2D}, Column(dt, "GYO"))
        ' Unlike the F7205MK listing, customer 999 does not drop the line here; its name is just
        ' blank.
        Assert.Equal({" ", "客A"}, Column(dt, "KYAKUNM"))

        obj.mudtKey.intGyo = 1
        Assert.True(obj.FncJYTZM_F7208MK_UP_Row(dt.Rows(0)))
        Assert.Equal("1 " & Today & " 0", Scalar(obj, "SELECT ENDFLAG || ' ' || DCSVDATE || ' ' || KOSU FROM JYTZM WHERE TENPO = 10 AND GYO = 1"))
        Assert.True(obj.FncJYTZM_F7208MK_Get(dt))
        Assert.Equal({2D}, Column(dt, "GYO"))
    End Sub

    <Fact>
    Public Sub F7203MKListsLinesByCustomerUntilDeliveryDataMade()
        Dim obj = Open(Masters)
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .lngKYAKU = 200, .lngJAN = 4901, .intNODATE = 20261220},
            New Data_M With {.intGYO = 2, .lngKYAKU = 100, .lngJAN = 4901, .intNODATE = 20261221},
            New Data_M With {.intGYO = 3, .lngKYAKU = 999, .lngJAN = 999, .intNODATE = 20261222},
            New Data_M With {.intGYO = 4, .lngKYAKU = 100, .lngJAN = 4901, .intNODATE = 20270105})
        obj.gintTenpo_S = 0 : obj.gintTenpo_E = 9999
        obj.gintSDate_S = 20261201 : obj.gintSDate_E = 20261231
        obj.mlngKyakuFrom = 0 : obj.mlngKyakuTo = 9999
        Dim dt As New DataTable()

        Assert.True(obj.FncJYTZM_F7203MK_Get(dt))
        Assert.Equal({2D, 1D, 3D}, Column(dt, "GYO"))
        Assert.Equal({"客A", "発注元B", " "}, Column(dt, "KYAKUNM"))
        Assert.Equal({"入力", " "}, {dt.Rows(0)("MEMO"), dt.Rows(0)("KOMENTO")})

        obj.mudtKey.intGyo = 2
        Assert.True(obj.FncJYTZM_EDATE_UP(20261215, 20261230))
        Assert.Equal("20261215 20261230", Scalar(obj, "SELECT NCSVDATE || ' ' || NODATE FROM JYTZM WHERE GYO = 2"))
        Assert.True(obj.FncJYTZM_F7203MK_Get(dt))
        Assert.Equal({1D, 3D}, Column(dt, "GYO"))
    End Sub

    <Fact>
    Public Sub F7202MKCountsAndFindsOpenSlips()
        Dim obj = Open()
        Add(obj, Slip, Line(1), Line(2))
        Add(obj, New ClsJYTZM.Data_Key With {.intKAISYA = 1, .intS_DATE = 20261214, .intTENPO = 10, .intSEQ = 2}, Line(1))
        ' SEQ 3's only line has an EDATE, and every count below leaves that slip out.
        Add(obj, New ClsJYTZM.Data_Key With {.intKAISYA = 1, .intS_DATE = 20261215, .intTENPO = 10, .intSEQ = 3},
            New Data_M With {.intGYO = 1, .intEDATE = 20261215})
        obj.gintTenpo_S = 0 : obj.gintTenpo_E = 9999
        obj.gintSDate_S = 0 : obj.gintSDate_E = 99999999
        obj.gintDenp_S = 0 : obj.gintDenp_E = 99999999

        ' Slip's two lines count once, so the result is a number of slips: SEQ 1 and SEQ 2.
        Assert.Equal(2, obj.FncF7202MK_Denp_Count())

        obj.gintDenp_S = 2 : obj.gintDenp_E = 3
        Assert.Equal(1, obj.FncF7202MK_Denp_Count())
        Assert.True(obj.FncF7202MK_Denp_Get())
        ' gintDenp_S and gintDenp_E bound the SEQ. Of SEQ 2 and 3 only SEQ 2 is open, and its date
        ' and SEQ are loaded into mudtKey.
        Assert.Equal({20261214, 2}, {obj.mudtKey.intS_DATE, obj.mudtKey.intSEQ})
    End Sub

    <Fact>
    Public Sub F7202MKListsProvisionalOrderLinesAndUpdatesThem()
        Dim obj = Open(Masters)
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .lngKYAKU = 100, .lngJAN = 4901, .intSIIRE = 300, .intHDATE = 20261210, .intHADENP = 77},
            New Data_M With {.intGYO = 2, .lngKYAKU = 100, .lngJAN = 999, .intSIIRE = 999, .intHDATE = 20261210, .intHADENP = 77, .intNODATE = 20261225},
            New Data_M With {.intGYO = 3, .lngKYAKU = 999, .lngJAN = 4901, .intHDATE = 20261210, .intHADENP = 77},
            New Data_M With {.intGYO = 4, .lngKYAKU = 200, .lngJAN = 4901, .intHDATE = 20261210, .intHADENP = 77},
            New Data_M With {.intGYO = 5, .lngKYAKU = 100, .lngJAN = 4901, .intHDATE = 20261210, .intHADENP = 78})
        Dim dt As New DataTable()

        Assert.True(obj.FncJYTZM_F7202MK_Get_Hacyu(dt, 20261210, 77))
        Assert.Equal({1D, 2D}, Column(dt, "GYO"))
        Assert.Equal({20270101D, 20261225D}, Column(dt, "NODATE"))
        Assert.Equal({"本店", "仕入先C", "商品A"}, {dt.Rows(0)("TENPONM"), dt.Rows(0)("SIIRENM"), dt.Rows(0)("JANNM")})
        Assert.Equal({" ", " "}, {dt.Rows(1)("SIIRENM"), dt.Rows(1)("JANNM")})

        obj.mudtKey.intGyo = 1
        Assert.True(obj.FncJYTZM_DDATE_UP(20261228))
        obj.mudtKey.intGyo = 2
        Assert.True(obj.FncJYTZM_DELETE_UP())
        Assert.True(obj.FncJYTZM_F7202MK_Get_Jytzm(dt, 20261215, 1))
        Assert.Equal({1D, 5D}, Column(dt, "GYO"))
        Assert.Equal({20261228D, 20270101D}, Column(dt, "NODATE"))
    End Sub

    <Fact>
    Public Sub ReservationListsFilterOnlyWhenNarrowed()
        Dim obj = Open("INSERT INTO YSYO_M (KAISYA, DENP, SDATE, CD, NM, KOSU, DELDATE) VALUES (1, 500, 20261201, 4901, '予約A', 5, 0);" &
                       "INSERT INTO YSYO_M (KAISYA, DENP, SDATE, CD, NM, KOSU, DELDATE) VALUES (1, 501, 20261202, 4902, '予約B', 2, 0)")
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .intKUBN = 2, .intYSYODENP = 500, .decKOSU = 3},
            New Data_M With {.intGYO = 2, .intKUBN = 1, .intYSYODENP = 501, .decKOSU = 1})
        obj.gintSDate_S = 0 : obj.gintSDate_E = 99999999
        obj.glngSyohn_S = 0 : obj.glngSyohn_E = 9999999999999
        Dim dt As New DataTable()

        ' The narrow listing keeps only reservation 500, and its YKOSU is 3, the KOSU of the line
        ' that points to it.
        Assert.True(obj.Fnc予約一覧表_Data_Get(dt))
        Assert.Equal({500D}, Column(dt, "YSYODENP"))
        Assert.Equal(3D, CDec(dt.Rows(0)("YKOSU")))
        Assert.True(obj.Fnc予約一覧表_Data_GetAll(dt))
        ' Row order is not asserted here, so the rows are sorted by YSYODENP before they are
        ' compared.
        Assert.Equal({500D, 501D}, dt.Select("", "YSYODENP").Select(Function(r) CDec(r("YSYODENP"))))

        obj.gintSDate_S = 20261202 : obj.gintSDate_E = 20261231
        ' The date range is matched against YSYO_M's SDATE: from 20261202 onward only 501 remains.
        ' The JAN range is matched against CD: 4901 alone keeps 500.
        Assert.True(obj.Fnc予約一覧表_Data_GetAll(dt))
        Assert.Equal({501D}, Column(dt, "YSYODENP"))
        obj.gintSDate_S = 0 : obj.gintSDate_E = 99999999
        obj.glngSyohn_S = 4901 : obj.glngSyohn_E = 4901
        Assert.True(obj.Fnc予約一覧表_Data_GetAll(dt))
        Assert.Equal({500D}, Column(dt, "YSYODENP"))
    End Sub

    <Fact>
    Public Sub OrderResultsFilterOnlyWhenNarrowed()
        ' The added SYOHN row for store 0 names JAN 4901 '商品A本部'. SNAME takes that name rather
        ' than the '商品A' that other listings show, and KNAME is the name of CCD 200, not of
        ' customer 100.
        Dim obj = Open(Masters & ";INSERT INTO SYOHN (KAISYA, TENPO, CD, NM) VALUES (1, 0, 4901, '商品A本部')")
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .intKUBN = 1, .lngKYAKU = 100, .lngCCD = 200, .lngJAN = 4901},
            New Data_M With {.intGYO = 2, .intKUBN = 2, .lngKYAKU = 999, .lngCCD = 999, .lngJAN = 999})
        obj.gintKubn_S = 0 : obj.gintKubn_E = 99
        obj.gintTenpo_S = 0 : obj.gintTenpo_E = 9999
        obj.gintSDate_S = 0 : obj.gintSDate_E = 99999999
        obj.glngKmf_S = 0 : obj.glngKmf_E = 9999999999999
        obj.glngSyohn_S = 0 : obj.glngSyohn_E = 9999999999999
        Dim dt As New DataTable()

        Assert.True(obj.Fnc受注結果_Data_Get(dt))
        Dim rows = dt.Select("", "GYO")
        Assert.Equal({"商品A本部", "発注元B"}, {rows(0)("SNAME"), rows(0)("KNAME")})
        Assert.Equal({" ", " "}, {rows(1)("SNAME"), rows(1)("KNAME")})

        obj.gintKubn_S = 2 : obj.gintKubn_E = 2
        Assert.True(obj.Fnc受注結果_Data_Get(dt))
        Assert.Equal({2D}, Column(dt, "GYO"))
        obj.gintKubn_S = 0 : obj.gintKubn_E = 99
        obj.glngKmf_S = 50 : obj.glngKmf_E = 150
        Assert.True(obj.Fnc受注結果_Data_Get(dt))
        Assert.Equal({1D}, Column(dt, "GYO"))
    End Sub
End Class
