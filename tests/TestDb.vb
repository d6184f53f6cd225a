' Test helper: a new database file with the schema, and a ClsJYTZM joined to it as a host
' joins it (connection opened, sub初期設定, mtrnOracle begun, mintKaisya and mudtKey set).
Imports System.IO

Friend Module TestDb
    Friend ReadOnly Slip As New ClsJYTZM.Data_Key With {.intKAISYA = 1, .intS_DATE = 20261215, .intTENPO = 10, .intSEQ = 1}

    Friend ReadOnly Today As Integer = CInt(Now.ToString("yyyyMMdd"))

    ' Master rows shared by the tests; KYAKU, CCD and JAN 999 have none.
    Friend Const Masters As String =
        "INSERT INTO KMF (KAISYA, CCD, NM, NM2, ZIPCD, ADDR1, ADDR2, ADDR3, BKKUBN, SKUBN1) VALUES (1, 100, '客A', '客A様', '100-0001', '東京都', '千代田区', '1-1', 1, 5);" &
        "INSERT INTO KMF (KAISYA, CCD, NM, BKKUBN, SKUBN1) VALUES (1, 200, '発注元B', 0, 0);" &
        "INSERT INTO SYOHN (KAISYA, TENPO, CD, NM, SIIRE, TEIKA, DKIN, DKINS, HTDATE) VALUES (1, 10, 4901, '商品A', 300, 1200, 1200, 1320, 20270101);" &
        "INSERT INTO SIIRE (KAISYA, CD, NM) VALUES (1, 300, '仕入先C');" &
        "INSERT INTO TENPO (KAISYA, CD, NM) VALUES (1, 10, '本店');" &
        "INSERT INTO BUMON (KAISYA, CD, NM) VALUES (1, 5, '部門五');" &
        "INSERT INTO SNAME (KAISYA, MAIN, SUB, NM) VALUES (1, 91, 5, '区分五')"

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

    ' Writes the lines through ClsJYTZM.Insert, then points mudtKey back at Slip.
    Friend Sub Add(obj As ClsJYTZM, key As ClsJYTZM.Data_Key, ParamArray lines As ClsJYTZM.Data_M())
        For Each udtLine In lines
            Xunit.Assert.True(obj.Insert(key, udtLine))
        Next
        obj.mudtKey = Slip
    End Sub

    Friend Function Column(dtbTable As DataTable, strName As String) As Object()
        Return dtbTable.Rows.Cast(Of DataRow)().Select(Function(r) r(strName)).ToArray()
    End Function
End Module
