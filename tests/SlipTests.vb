Imports Xunit

Public Class SlipTests
    <Fact>
    Public Sub RegisteredSlipIsReadBack()
        Dim obj = Open()
        obj.FncJYTZMLast_Gyo_Get()
        ReDim obj.mudtM(2)
        obj.mudtM(1) = Line(0, 4901234567894, 2)
        obj.mudtM(2) = Line(0, 4909876543210, 1.5D)
        obj.mintM_udt_Max = 2
        Assert.True(obj.FncJYTZM_Insert_Syori_Main())
        obj.mtrnOracle.Commit()

        Assert.True(obj.FncJYTZM_DATA_Get_Main())
        Assert.Equal(2, obj.mintM_Raed_Max)
        Assert.Equal({1, 2}, {obj.mudtM(1).intGYO, obj.mudtM(2).intGYO})
        Assert.Equal({4901234567894, 4909876543210}, {obj.mudtM(1).lngJAN, obj.mudtM(2).lngJAN})
        Assert.Equal({2D, 1.5D}, {obj.mudtM(1).decKOSU, obj.mudtM(2).decKOSU})
    End Sub
End Class
