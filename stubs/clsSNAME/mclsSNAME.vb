' Stand-in for mclsSNAME of the maker's name-master library clsSNAME: reads the name master
' SNAME (KAISYA, MAIN, SUB, NM, VALUE1, VALUE2) through the connection it is given.
Imports clsCommDB
Imports Oracle.DataAccess.Client

Public Class mclsSNAME
    Public Structure udtSNAME
        Public mintKAISYA As Integer
        Public mintMAIN As Integer
        Public mlngSUB As Long
        Public mdecVALUE1 As Decimal
        Public mdecVALUE2 As Decimal
    End Structure

    Public mcnnMate As OracleConnection
    Public mobjcommDB As mclsCommDB
    Public mintKaisya As Integer
    Public mudtSNAME(0) As udtSNAME

    'mudtSNAME(0) の会社・MAIN・SUB の行から VALUE1, VALUE2 を取得。行があれば True
    Public Function fncその他名_get() As Boolean
        Dim strSQL = "SELECT NVL(VALUE1, 0) AS VALUE1, NVL(VALUE2, 0) AS VALUE2 FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB = :SUB"
        Try
            Using cmd = mcnnMate.CreateCommand()
                cmd.CommandText = strSQL
                cmd.Parameters.Add(New OracleParameter("KAISYA", mudtSNAME(0).mintKAISYA))
                cmd.Parameters.Add(New OracleParameter("MAIN", mudtSNAME(0).mintMAIN))
                cmd.Parameters.Add(New OracleParameter("SUB", mudtSNAME(0).mlngSUB))
                Dim rdr = cmd.ExecuteReader()
                fncその他名_get = rdr.Read()
                If fncその他名_get Then
                    mudtSNAME(0).mdecVALUE1 = rdr("VALUE1")
                    mudtSNAME(0).mdecVALUE2 = rdr("VALUE2")
                End If
                rdr.Close()
            End Using
        Catch ex As Exception
            mobjcommDB.psbログ出力ERR("clsSNAME", strSQL, ex)
            Return False
        End Try
    End Function

    'mintKaisya の MAIN の行のうち SUB が範囲内のものを SUB(Integer), NM(String) で取得。読込できれば True
    Public Function fncMainDBTable(ByVal dtbTable As DataTable, ByVal intMain As Integer, ByVal lngSubFrom As Long, ByVal lngSubTo As Long) As Boolean
        Dim strSQL = "SELECT SUB, NVL(NM, ' ') AS NM FROM SNAME WHERE KAISYA = :KAISYA AND MAIN = :MAIN AND SUB BETWEEN :SUBFROM AND :SUBTO ORDER BY SUB"
        Try
            Using cmd = mcnnMate.CreateCommand()
                cmd.CommandText = strSQL
                cmd.Parameters.Add(New OracleParameter("KAISYA", mintKaisya))
                cmd.Parameters.Add(New OracleParameter("MAIN", intMain))
                cmd.Parameters.Add(New OracleParameter("SUBFROM", lngSubFrom))
                cmd.Parameters.Add(New OracleParameter("SUBTO", lngSubTo))
                Dim rdr = cmd.ExecuteReader()
                dtbTable.Reset()
                dtbTable.Columns.Add("SUB", GetType(Integer))
                dtbTable.Columns.Add("NM", GetType(String))
                While rdr.Read()
                    dtbTable.Rows.Add(CInt(rdr("SUB")), CStr(rdr("NM")))
                End While
                rdr.Close()
            End Using
            Return True
        Catch ex As Exception
            mobjcommDB.psbログ出力ERR("clsSNAME", strSQL, ex)
            Return False
        End Try
    End Function
End Class
