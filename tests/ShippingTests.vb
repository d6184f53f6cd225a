Imports Xunit
Imports Data_M = clsJYTZM.ClsJYTZM.Data_M

Public Class ShippingTests
    ' Opens the store, customer, JAN and supplier ranges of the shipping screens to every value.
    Private Shared Sub OpenRanges(obj As ClsJYTZM)
        obj.mintTenpoFrom = 0 : obj.mintTenpoTo = 9999
        obj.mlngKyakuFrom = 0 : obj.mlngKyakuTo = 9999
        obj.mlngJanFrom = 0 : obj.mlngJanTo = 9999999999999
        obj.mintSiireFrom = 0 : obj.mintSiireTo = 999
    End Sub

    <Fact>
    Public Sub ShippingRequestsAreListedUntilSent()
        Dim obj = Open(Masters)
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .intKUBN = 1, .lngKYAKU = 100, .lngCCD = 200, .lngJAN = 4901, .decKOSU = 2, .intEDATE = 20261220},
            New Data_M With {.intGYO = 2, .intKUBN = 1, .lngKYAKU = 999, .lngCCD = 200, .lngJAN = 999, .decKOSU = 1, .intEDATE = 20261218},
            New Data_M With {.intGYO = 3, .intKUBN = 2, .lngKYAKU = 100, .lngCCD = 200, .lngJAN = 4901, .intEDATE = 20261225},
            New Data_M With {.intGYO = 4, .intKUBN = 1, .lngKYAKU = 100, .lngCCD = 300, .lngJAN = 4901, .intEDATE = 20261230})
        obj.mintTenpoFrom = 0 : obj.mintTenpoTo = 9999
        obj.mlngKyakuFrom = 100 : obj.mlngKyakuTo = 250
        Dim dt As New DataTable()

        Assert.True(obj.Fnc出荷取得(dt))
        Dim rows = dt.Select("", "GYO")
        Assert.Equal({1D, 2D}, rows.Select(Function(r) CDec(r("GYO"))))
        Assert.Equal({"発注元B", "商品A", "客A", "1200"}, {rows(0)("CNM"), rows(0)("JNM"), rows(0)("KNM"), CStr(rows(0)("DKIN"))})
        Assert.Equal({" ", " "}, {rows(1)("JNM"), rows(1)("KNM")})
        ' Another store's slip with the same date and SEQ does not count.
        Dim udtOtherStore = Slip : udtOtherStore.intTENPO = 5
        Add(obj, udtOtherStore, New Data_M With {.intGYO = 1, .intKUBN = 2, .intEDATE = 20261201})
        Assert.Equal(20261218, obj.FncSEQ_SIIRE_ALL_Check())

        obj.mudtKey.intGyo = 2
        Assert.True(obj.FncJYTZM_ENDFLAG_UP())
        Assert.True(obj.Fnc出荷取得(dt))
        Assert.Equal({1D}, Column(dt, "GYO"))
        Assert.Equal(20261220, obj.FncSEQ_SIIRE_ALL_Check())
    End Sub

    <Fact>
    Public Sub ReshippingListsSentRequestsOnlyWhenUnconditional()
        Dim obj = Open(Masters)
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .intKUBN = 1, .lngKYAKU = 100, .lngCCD = 200, .lngJAN = 4901, .intEDATE = 20261220},
            New Data_M With {.intGYO = 2, .intKUBN = 1, .lngKYAKU = 100, .lngCCD = 200, .lngJAN = 999, .intEDATE = 20261220},
            New Data_M With {.intGYO = 3, .intKUBN = 1, .lngKYAKU = 999, .lngCCD = 100, .lngJAN = 4901, .intEDATE = 20261220, .intSENDFLAG = 1})
        OpenRanges(obj)
        Dim dt As New DataTable()

        Assert.True(obj.Fnc出荷取得_F1405MK(dt))
        Assert.Equal({1D}, Column(dt, "GYO"))
        Assert.Equal({" ", "区分五"}, {dt.Rows(0)("CSKUBNNM"), dt.Rows(0)("KSKUBNNM")})

        obj.mblnUnconditionalF1405MK = True
        Assert.True(obj.Fnc出荷取得_F1405MK(dt))
        Dim rows = dt.Select("", "GYO")
        Assert.Equal({1D, 3D}, rows.Select(Function(r) CDec(r("GYO"))))
        Assert.Equal({"区分五", " "}, {rows(1)("CSKUBNNM"), rows(1)("KSKUBNNM")})
    End Sub

    <Fact>
    Public Sub ShippingListHoldsTheTypesFlagged()
        Dim obj = Open(Masters)
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .lngKYAKU = 100, .lngJAN = 4901, .intSIIRE = 300, .decKOSU = 1},
            New Data_M With {.intGYO = 2, .lngKYAKU = 100, .lngJAN = 4901, .intSIIRE = 300, .decKOSU = 1, .intHDATE = 20261216},
            New Data_M With {.intGYO = 3, .lngKYAKU = 999, .lngJAN = 999, .intSIIRE = 999, .decKOSU = 1, .intHDATE = 20261216, .intEDATE = 20261217})
        OpenRanges(obj)
        Dim dt As New DataTable()

        obj.mblnFlag1 = True : obj.mblnFlag2 = True : obj.mblnFlag3 = True
        Assert.True(obj.Fnc出荷取得_F1407MK(dt))
        Assert.Equal(3, dt.Rows.Count)

        obj.mblnFlag2 = False
        Assert.True(obj.Fnc出荷取得_F1407MK(dt))
        Dim rows = dt.Select("", "GYO")
        Assert.Equal({1D, 3D}, rows.Select(Function(r) CDec(r("GYO"))))
        Assert.Equal({"商品A", "仕入先C", "客A"}, {rows(0)("NAME"), rows(0)("SNAME"), rows(0)("JNAME")})
        Assert.Equal({" ", " ", " "}, {rows(1)("NAME"), rows(1)("SNAME"), rows(1)("JNAME")})
    End Sub

    <Fact>
    Public Sub ShippingListAddsRowsAfterAnEmptyQuery()
        Dim obj = Open(Masters)
        Add(obj, Slip, New Data_M With {.intGYO = 2, .lngKYAKU = 100, .lngJAN = 4901, .intSIIRE = 300, .decKOSU = 1, .intHDATE = 20261216})
        OpenRanges(obj)
        Dim dt As New DataTable()

        ' The slip's one line is of the kind that only mblnFlag2 selects, as the previous test
        ' shows. The row must still come through although mblnFlag1, also set, matches no such
        ' line.
        obj.mblnFlag1 = True : obj.mblnFlag2 = True
        Assert.True(obj.Fnc出荷取得_F1407MK(dt))
        Assert.Equal({"2", "商品A"}, {CStr(dt.Rows(0)("GYO")), dt.Rows(0)("NAME")})
    End Sub

    <Fact>
    Public Sub RequestSentSetsSendFlagAndTaxShare()
        Dim obj = Open()
        Add(obj, Slip, Line(1), Line(2))
        obj.mudtKey.intGyo = 2
        Assert.True(obj.Fnc受注別出荷依頼_UpDate(8))
        Assert.Equal("1 8", Scalar(obj, "SELECT SENDFLAG || ' ' || TAXANBN FROM JYTZM WHERE GYO = 2"))
        Assert.Equal("0 0", Scalar(obj, "SELECT SENDFLAG || ' ' || TAXANBN FROM JYTZM WHERE GYO = 1"))
    End Sub

    <Fact>
    Public Sub OrderConfirmationListsAndConfirmsLines()
        Dim obj = Open(Masters)
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .lngKYAKU = 100, .lngJAN = 4901, .intSIIRE = 300, .decKOSU = 3},
            New Data_M With {.intGYO = 2, .lngKYAKU = 999, .lngJAN = 4901, .intSIIRE = 999, .decKOSU = 1},
            New Data_M With {.intGYO = 3, .lngKYAKU = 100, .lngJAN = 999, .intSIIRE = 300, .decKOSU = 1})
        obj.mintTenpoFrom = 0 : obj.mintTenpoTo = 9999
        obj.mintSiireFrom = 0 : obj.mintSiireTo = 999
        obj.mintBumonFrom = 0 : obj.mintBumonTo = 999
        Dim dt As New DataTable()

        Assert.True(obj.Fnc受注確定取得(dt))
        Dim rows = dt.Select("", "GYO")
        Assert.Equal({1D, 2D}, rows.Select(Function(r) CDec(r("GYO"))))
        Assert.Equal({"3600", "商品A", "客A", "仕入先C"}, {CStr(rows(0)("DKEI")), rows(0)("JNAME"), rows(0)("KNAME"), rows(0)("SNAME")})

        ' Argument 0 writes gintHDATE, gintHADENP and gintHAGYO to the line and sets KAKFLAG 1,
        ' leaving SIIRE at 300. Argument 1 sets KAKFLAG 2, SENDFLAG 1, EDATE today and SIIRE from
        ' gintSiire.
        obj.gintHDATE = 20261216 : obj.gintHADENP = 55 : obj.gintHAGYO = 2
        obj.mudtKey.intGyo = 1
        Assert.True(obj.Fnc受注後処理(0))
        obj.gintSiire = 301
        obj.mudtKey.intGyo = 2
        Assert.True(obj.Fnc受注後処理(1))
        Assert.Equal("1 0 0 300 20261216 55 2", Scalar(obj, "SELECT KAKFLAG || ' ' || SENDFLAG || ' ' || EDATE || ' ' || SIIRE || ' ' || HDATE || ' ' || HADENP || ' ' || HAGYO FROM JYTZM WHERE GYO = 1"))
        Assert.Equal("2 1 " & Today & " 301", Scalar(obj, "SELECT KAKFLAG || ' ' || SENDFLAG || ' ' || EDATE || ' ' || SIIRE FROM JYTZM WHERE GYO = 2"))
        Assert.True(obj.Fnc受注確定取得(dt))
        Assert.Equal(0, dt.Rows.Count)
    End Sub

    <Fact>
    Public Sub ConfirmedQuantityIsSummedPerStoreAndJan()
        Dim obj = Open(Masters)
        Add(obj, Slip,
            New Data_M With {.intGYO = 1, .lngJAN = 4901, .intSIIRE = 300, .decNOKOSU = 9},
            New Data_M With {.intGYO = 2, .lngJAN = 4901, .intKAKFLAG = 1, .intEDATE = 20261201, .decNOKOSU = 2},
            New Data_M With {.intGYO = 3, .lngJAN = 4901, .intEDATE = 20261202, .decNOKOSU = 3},
            New Data_M With {.intGYO = 4, .lngJAN = 4901, .intEDATE = 20261202, .intUDATE = 20261203, .decNOKOSU = 7},
            New Data_M With {.intGYO = 5, .lngJAN = 999, .decNOKOSU = 4})
        obj.mintTenpoFrom = 0 : obj.mintTenpoTo = 9999
        obj.mintSiireFrom = 0 : obj.mintSiireTo = 999
        obj.mintBumonFrom = 0 : obj.mintBumonTo = 999
        Dim dt As New DataTable()

        Assert.True(obj.Fnc確定数量取得(dt))
        ' JAN 999 has no confirmed line and shows 0.
        Assert.Equal({"10 999 0", "10 4901 5"}, dt.Select("", "JAN").Select(Function(r) CDec(r("TENPO")) & " " & CDec(r("JAN")) & " " & CDec(r("KOSU"))))
    End Sub
End Class
