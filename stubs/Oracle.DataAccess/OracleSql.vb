' Part of the stand-in for the Oracle server: reads the Oracle SQL that ClsJYTZM writes and gives
' SQLite the same statement in its own terms.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module OracleSql
    Friend Function ToSqlite(ByVal sql As String) As String
        ' Even parts lie outside string literals, odd parts are the literals themselves.
        Dim parts = Regex.Split(sql, "('(?:[^']|'')*')")
        For i = 1 To parts.Length - 1 Step 2
            ' Oracle takes an empty string for null.
            If parts(i) = "''" Then parts(i) = "NULL"
        Next
        Return String.Concat(parts)
    End Function
End Module

' Oracle's NVL(expr, replacement).
<SqliteFunction(Name:="NVL", Arguments:=2, FuncType:=FunctionType.Scalar)>
Public Class NvlFunction
    Inherits SqliteFunction

    Public Overrides Function Invoke(args() As Object) As Object
        Return If(IsDBNull(args(0)), args(1), args(0))
    End Function
End Class
