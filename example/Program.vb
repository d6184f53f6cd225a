' The host's part, and no more: a new database file with the schema, then a two-line slip
' registered through ClsJYTZM, committed, read back and printed.
Imports System.IO

Module Program
    Sub Main()
        Dim strDir = AppDomain.CurrentDomain.BaseDirectory
        Dim strDb = Path.Combine(strDir, "orders.db")
        ' Starts each run from an empty database; File.Delete raises no error when the file does
        ' not exist yet.
        File.Delete(strDb)

        Dim objJYTZM As New clsJYTZM.ClsJYTZM()
        With objJYTZM
            .mcnnMate.ConnectionString = "Data Source=" & strDb
            .mcnnMate.Open()
            ' The schema script is split on semicolons and run one statement at a time, skipping
            ' the blank piece after the last semicolon.
            For Each strDDL In File.ReadAllText(Path.Combine(strDir, "JYTZM.sql")).Split(";"c)
                If strDDL.Trim() <> "" Then
                    Using cmd = .mcnnMate.CreateCommand()
                        cmd.CommandText = strDDL
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            Next

            .sub初期設定()
            .mtrnOracle = .mcnnMate.BeginTransaction()
            .mintKaisya = 1
            .mudtKey = New clsJYTZM.ClsJYTZM.Data_Key With {.intKAISYA = 1, .intS_DATE = 20261215, .intTENPO = 10, .intSEQ = 1}
            .FncJYTZMLast_Gyo_Get()

            ' ReDim gives indices 0 to 2, and only 1 and 2 are filled; mintM_udt_Max = 2 marks the
            ' last line to insert.
            ReDim .mudtM(2)
            .mudtM(1).intKUBN = 1
            .mudtM(1).lngJAN = 4901234567894
            .mudtM(1).decKOSU = 2
            .mudtM(1).decUKIN = 150
            .mudtM(2).intKUBN = 1
            .mudtM(2).lngJAN = 4909876543210
            .mudtM(2).decKOSU = 1.5D
            .mudtM(2).decUKIN = 980
            .mintM_udt_Max = 2
            ' On failure the program returns before Commit, so neither line is committed.
            If Not .FncJYTZM_Insert_Syori_Main() Then
                Console.WriteLine("registration failed")
                Return
            End If
            .mtrnOracle.Commit()

            .FncJYTZM_DATA_Get_Main()
            ' The loop reads up to mintM_Raed_Max, the count set by the read-back call.
            For i = 1 To .mintM_Raed_Max
                Console.WriteLine("GYO {0}  JAN {1}  KOSU {2}  UKIN {3}", .mudtM(i).intGYO, .mudtM(i).lngJAN, .mudtM(i).decKOSU, .mudtM(i).decUKIN)
            Next
            .mcnnMate.Close()
        End With
    End Sub
End Module
