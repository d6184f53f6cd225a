' Test helper: a new database file with the schema, and a ClsJYTZM joined to it as a host
' joins it (connection opened, sub初期設定, mtrnOracle begun, mintKaisya and mudtKey set).
Imports System.IO

Friend Module TestDb
    Friend ReadOnly Slip As New ClsJYTZM.Data_Key With {.intKAISYA = 1, .intS_DATE = 20261215, .intTENPO = 10, .intSEQ = 1}

    ' strMasters runs before sub初期設定, so it may hold the SNAME rows read there.
    Friend Function Open(Optional strMasters As String = "") As ClsJYTZM
        Dim obj As New ClsJYTZM()
        Dim strBase = Path.Combine(Path.GetTempPath(), "clsJYTZM.Tests." & Guid.NewGuid().ToString("N"))
        obj.mcnnMate.ConnectionString = "Data Source=" & strBase & ".db"
        obj.mobjcommDB.mstrLogFile = strBase & ".log"
        obj.mcnnMate.Open()
        Exec(obj, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "JYTZM.sql")) & ";" & strMasters)
        obj.sub初期設定()
        obj.mtrnOracle = obj.mcnnMate.BeginTransaction()
        obj.mintKaisya = 1
        obj.mudtKey = Slip
        Return obj
    End Function

    Friend Sub Exec(obj As ClsJYTZM, strSQL As String)
        For Each strStatement In strSQL.Split(";"c).Where(Function(s) s.Trim() <> "")
            Using cmd = obj.mcnnMate.CreateCommand()
                cmd.CommandText = strStatement
                cmd.ExecuteNonQuery()
            End Using
        Next
    End Sub

    Friend Function Scalar(obj As ClsJYTZM, strSQL As String) As Object
        Using cmd = obj.mcnnMate.CreateCommand()
            cmd.CommandText = strSQL
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Friend Function Log(obj As ClsJYTZM) As String
        Return If(File.Exists(obj.mobjcommDB.mstrLogFile), File.ReadAllText(obj.mobjcommDB.mstrLogFile), "")
    End Function

    Friend Function Line(intGYO As Integer, Optional lngJAN As Long = 0, Optional decKOSU As Decimal = 1) As ClsJYTZM.Data_M
        Return New ClsJYTZM.Data_M With {.intGYO = intGYO, .intKUBN = 1, .lngJAN = lngJAN, .decKOSU = decKOSU}
    End Function
End Module
