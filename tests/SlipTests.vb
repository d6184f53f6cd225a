Imports Xunit

Public Class SlipTests
    <Fact>
    Public Sub RegisteredSlipIsReadBack()
        Dim obj = Open()
        ' FncJYTZMLast_Gyo_Get reads the slip's highest GYO. The insert then numbers the lines
        ' given with GYO 0 after it, which gives 1 and 2 on this empty slip.
        obj.FncJYTZMLast_Gyo_Get()
        ' mudtM is used from index 1, and mintM_udt_Max is the last index written.
        ReDim obj.mudtM(2)
        obj.mudtM(1) = Line(0, 4901234567894, 2)
        obj.mudtM(2) = Line(0, 4909876543210, 1.5D)
        obj.mintM_udt_Max = 2
        Assert.True(obj.FncJYTZM_Insert_Syori_Main())
        obj.mtrnOracle.Commit()

        Assert.True(obj.FncJYTZM_DATA_Get_Main())
        ' mintM_Raed_Max is the count read, with the lines in mudtM(1) onward.
        Assert.Equal(2, obj.mintM_Raed_Max)
        Assert.Equal({1, 2}, {obj.mudtM(1).intGYO, obj.mudtM(2).intGYO})
        Assert.Equal({4901234567894, 4909876543210}, {obj.mudtM(1).lngJAN, obj.mudtM(2).lngJAN})
        Assert.Equal({2D, 1.5D}, {obj.mudtM(1).decKOSU, obj.mudtM(2).decKOSU})
    End Sub
End Class

Public Class SlipMaintenanceTests
    ''' <summary>
    ''' Reloads the slip named by mudtKey and returns the GYO of each line read, in the order they
    ''' were read.
    ''' </summary>
    Private Shared Function LiveGyo(obj As ClsJYTZM) As Integer()
        Assert.True(obj.FncJYTZM_DATA_Get_Main())
        Return Enumerable.Range(1, obj.mintM_Raed_Max).Select(Function(i) obj.mudtM(i).intGYO).ToArray()
    End Function

    <Fact>
    Public Sub LoadedLinesFollowGyoOrderWithoutDeletedLines()
        Dim obj = Open()
        Add(obj, Slip, Line(2, 4902), Line(1, 4901), Line(3, 4903))
        Add(obj, New ClsJYTZM.Data_Key With {.intKAISYA = 1, .intS_DATE = 20261215, .intTENPO = 20, .intSEQ = 1}, Line(1, 5001))
        Exec(obj, "UPDATE JYTZM SET DELDATE = 20261215 WHERE GYO = 3")

        Assert.Equal({1, 2}, LiveGyo(obj))
        obj.mudtKey.intTENPO = 0
        Assert.True(obj.FncJYTZM_DATA_Get_Main())
        Assert.Equal(3, obj.mintM_Raed_Max)
        Assert.Equal({4901L, 4902L, 5001L}, {obj.mudtM(1).lngJAN, obj.mudtM(2).lngJAN, obj.mudtM(3).lngJAN})
    End Sub

    <Fact>
    Public Sub RegistrationNumbersLinesAfterTheSlipsHighest()
        Dim obj = Open()
        Add(obj, Slip, Line(4))
        Assert.True(obj.FncJYTZMLast_Gyo_Get())
        ReDim obj.mudtM(3)
        obj.mudtM(1) = Line(0, 4901)
        obj.mudtM(2) = Line(0, 4902)
        ' A line with intchkDelete 1 is skipped at registration. Only two lines are added,
        ' numbered 5 and 6 after the existing 4 with no gap, and the log reports 2 added.
        obj.mudtM(2).intchkDelete = 1
        obj.mudtM(3) = Line(0, 4903)
        obj.mintM_udt_Max = 3
        Assert.True(obj.FncJYTZM_Insert_Syori_Main())
        Assert.Equal({4, 5, 6}, LiveGyo(obj))
        Assert.Contains("2件追加登録しました。", Log(obj))

        obj.mudtKey.intSEQ = 2
        Assert.True(obj.FncJYTZMLast_Gyo_Get())
        ReDim obj.mudtM(1)
        obj.mudtM(1) = Line(9, 4901)
        obj.mintM_udt_Max = 1
        ' On the empty SEQ 2 slip, the first insert ignores the line's own GYO 9 and numbers it 1.
        ' With mblnInsertItemGyo set, the second insert keeps GYO 9.
        Assert.True(obj.FncJYTZM_Insert_Syori_Main())
        obj.mblnInsertItemGyo = True
        obj.mudtM(1) = Line(9, 4902)
        Assert.True(obj.FncJYTZM_Insert_Syori_Main())
        Assert.Equal({1, 9}, LiveGyo(obj))
    End Sub

    <Fact>
    Public Sub SlipChangeUpdatesDeletesAndAddsLines()
        Dim obj = Open()
        Add(obj, Slip, Line(1, 4901), Line(2, 4902))
        obj.FncJYTZM_DATA_Get_Main()
        obj.FncJYTZMLast_Gyo_Get()
        ' ReDim Preserve keeps the two lines just read in mudtM(1) and mudtM(2), so they can be
        ' edited in place; a plain ReDim would clear them.
        ReDim Preserve obj.mudtM(3)
        obj.mudtM(1).decKOSU = 5
        obj.mudtM(2).intchkDelete = 1
        obj.mudtM(3) = Line(0, 4903)
        obj.mintM_udt_Max = 3

        Assert.True(obj.FncJYTZM_Update_Syori_Main())
        Assert.Equal({1, 3}, LiveGyo(obj))
        Assert.Equal({5D, 4903D}, {obj.mudtM(1).decKOSU, obj.mudtM(2).lngJAN})
    End Sub

    <Fact>
    Public Sub DeletionMarksTheLinesThenTheWholeSlip()
        Dim obj = Open()
        Add(obj, Slip, Line(1), Line(2), Line(3))
        obj.FncJYTZM_DATA_Get_Main()
        obj.mintM_udt_Max = 2

        Assert.True(obj.FncJYTZM_Delete_Syori_Main())
        Assert.Equal({3}, LiveGyo(obj))
        Assert.True(obj.FncJYTZM_Delete_Syori_SEQ())
        ' All three rows stay in the table with a DELDATE, so these deletions mark lines rather
        ' than remove them. Delete(Slip) further down removes rows outright.
        Assert.Equal(3L, Scalar(obj, "SELECT COUNT(*) FROM JYTZM WHERE DELDATE > 0"))
    End Sub

    <Fact>
    Public Sub CheckCountsLiveLinesOfTheGyo()
        Dim obj = Open()
        Add(obj, Slip, Line(1), Line(2))
        Exec(obj, "UPDATE JYTZM SET DELDATE = 20261215 WHERE GYO = 2")
        obj.mintGyo = 1
        ' The result is the number of live lines with GYO mintGyo, so a deleted line gives 0 and a
        ' failed read gives -1.
        Assert.Equal(1, obj.FncJYTZM_Check())
        obj.mintGyo = 2
        Assert.Equal(0, obj.FncJYTZM_Check())
    End Sub

    <Fact>
    Public Sub LinesAndSlipsByKey()
        Dim obj = Open()
        Assert.True(obj.Insert(Slip, Line(1, 4901)))
        Assert.True(obj.Insert(Slip, Line(2, 4902)))
        Assert.True(obj.Update(Slip, Line(1, 4901, 4)))
        Assert.Equal(4D, CDec(Scalar(obj, "SELECT KOSU FROM JYTZM WHERE GYO = 1")))

        Assert.True(obj.SetDELDATE(Slip))
        Assert.Equal(2L, Scalar(obj, "SELECT COUNT(*) FROM JYTZM WHERE DELDATE > 0"))
        Assert.True(obj.Delete(Slip))
        Assert.Equal(0L, Scalar(obj, "SELECT COUNT(*) FROM JYTZM"))
    End Sub

    <Fact>
    Public Sub KeysOfASeqArePerDateAndStore()
        Dim obj = Open()
        Add(obj, Slip, Line(1), Line(2))
        Add(obj, New ClsJYTZM.Data_Key With {.intKAISYA = 1, .intS_DATE = 20261215, .intTENPO = 20, .intSEQ = 1}, Line(1))
        Add(obj, New ClsJYTZM.Data_Key With {.intKAISYA = 1, .intS_DATE = 20261216, .intTENPO = 10, .intSEQ = 1}, Line(1))
        Add(obj, New ClsJYTZM.Data_Key With {.intKAISYA = 1, .intS_DATE = 20261216, .intTENPO = 10, .intSEQ = 2}, Line(1))

        ' Slip's two lines give a single key, and SEQ 2 of 20261216 gives none. Order is not
        ' asserted, so the keys are sorted first.
        Dim keys = obj.GetKeys(1, 1).OrderBy(Function(k) k.intS_DATE).ThenBy(Function(k) k.intTENPO).ToArray()
        Assert.Equal({"20261215 10", "20261215 20", "20261216 10"}, keys.Select(Function(k) k.intS_DATE & " " & k.intTENPO))
        Assert.All(keys, Sub(k) Assert.Equal(1, k.intSEQ))
    End Sub

    <Fact>
    Public Sub ReservedQuantityCountsUncommittedLiveLines()
        Dim obj = Open()
        Dim udtLine = Line(1, 4901, 3)
        udtLine.intYSYODENP = 500
        Add(obj, Slip, udtLine)
        udtLine.intGYO = 2 : udtLine.decKOSU = 2
        Add(obj, Slip, udtLine)
        udtLine.intGYO = 3 : udtLine.decKOSU = 7
        Add(obj, Slip, udtLine)
        Exec(obj, "UPDATE JYTZM SET DELDATE = 20261215 WHERE GYO = 3")

        ' The sum is 3 + 2 = 5, without the deleted line's 7. A reservation with no lines gives 0.
        Assert.Equal(5D, obj.GetYoyakuKosu(1, 500))
        Assert.Equal(0D, obj.GetYoyakuKosu(1, 501))
    End Sub

    <Fact>
    Public Sub FailedWriteRollsBackAndLogsFailedReadGivesMinusOne()
        Dim obj = Open()
        Dim dt As New DataTable()
        Assert.Equal(-1, obj.FncSQL_DataTable_EXEC("SELECT * FROM NOSUCH", dt))
        Assert.Equal(-1, obj.FncSQL_DataTable_EXEC_ADD("SELECT * FROM NOSUCH", dt))

        Assert.True(obj.Insert(Slip, Line(1)))
        Assert.False(obj.Insert(Slip, Line(1)))
        Assert.Equal(0L, Scalar(obj, "SELECT COUNT(*) FROM JYTZM"))
        Assert.Contains("ERR clsJYTZM  INSERT INTO JYTZM", Log(obj))

        ' Still no reader was ever opened on this instance: each read reports its failure.
        Exec(obj, "DROP TABLE JYTZM")
        ' The counting reads report failure as -1 and the Boolean reads as False.
        Assert.Equal(-1, obj.FncJYTZM_Check())
        Assert.Equal(-1, obj.FncF7202MK_Denp_Count())
        Assert.False(obj.FncF7202MK_Denp_Get())
        Assert.False(obj.FncJYTZM_DATA_Get_Main())
        Assert.False(obj.FncJYTZMLast_Gyo_Get())
        ' FncSEQ_SIIRE_ALL_Check reports failure as 0, not -1.
        Assert.Equal(0, obj.FncSEQ_SIIRE_ALL_Check())
    End Sub
End Class
