' Part of the stand-in for the Oracle server: reads the Oracle SQL that ClsJYTZM writes and gives
' SQLite the same statement in its own terms.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Module OracleSql
    Friend Function ToSqlite(ByVal sql As String) As String
        ' Even parts lie outside string literals, odd parts are the literals themselves.
        Dim parts = Regex.Split(sql, "('(?:[^']|'')*')")
        For i = 0 To parts.Length - 1
            If i Mod 2 = 1 Then
                ' Oracle takes an empty string for null.
                If parts(i) = "''" Then parts(i) = "NULL"
            Else
                ' Oracle reads a number followed straight by a keyword ("999AND") as two tokens.
                parts(i) = Regex.Replace(parts(i), "(?<![\w.])(\d+(?:\.\d+)?)(?=[A-Za-z_])", "$1 ")
            End If
        Next
        sql = String.Concat(parts)
        If Regex.IsMatch(sql, "^\s*SELECT\b", RegexOptions.IgnoreCase) AndAlso Depths(sql).Where(Function(d, i) d >= 0 AndAlso String.CompareOrdinal(sql, i, "(+)", 0, 3) = 0).Any() Then
            sql = OuterJoins(sql)
        End If
        Return sql
    End Function

    ' Oracle's outer joins in a comma FROM list: the conditions on X.COL(+) join X as a LEFT JOIN,
    ' after the tables they name; every other condition stays in the WHERE, also one on X.
    Private Function OuterJoins(ByVal sql As String) As String
        Dim intFrom = FindTop(sql, "\bFROM\b", 0)
        Dim intWhere = FindTop(sql, "\bWHERE\b", intFrom)
        Dim intTail = FindTop(sql, "\b(GROUP|ORDER)\s+BY\b", intWhere)
        If intTail < 0 Then intTail = sql.Length

        Dim joins As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
        Dim filters As New List(Of String)
        For Each strCond In Conditions(sql.Substring(intWhere + 5, intTail - intWhere - 5))
            Dim m = Regex.Match(strCond, "(\w+)\s*\.\s*\w+\s*\(\+\)")
            If m.Success Then
                If Not joins.ContainsKey(m.Groups(1).Value) Then joins.Add(m.Groups(1).Value, New List(Of String))
                joins(m.Groups(1).Value).Add(strCond.Replace("(+)", ""))
            Else
                filters.Add(strCond)
            End If
        Next

        Dim items = SplitTop(sql.Substring(intFrom + 4, intWhere - intFrom - 4), ",")
        Dim aliasOf = Function(strItem As String) Regex.Match(strItem, "(\w+)\s*$").Groups(1).Value
        Dim placed As New HashSet(Of String)(items.Select(aliasOf).Where(Function(a) Not joins.ContainsKey(a)), StringComparer.OrdinalIgnoreCase)
        Dim strFrom = String.Join(",", items.Where(Function(t) placed.Contains(aliasOf(t))))
        Dim pending = items.Where(Function(t) Not placed.Contains(aliasOf(t))).ToList()
        While pending.Count > 0
            ' A table is joined once every other outer table its conditions name is in place.
            Dim strItem = pending.FirstOrDefault(Function(t) joins(aliasOf(t)).
                SelectMany(Function(c) Regex.Matches(c, "(\w+)\s*\.").Cast(Of Match)().Select(Function(r) r.Groups(1).Value)).
                All(Function(a) placed.Contains(a) OrElse Not joins.ContainsKey(a) OrElse String.Equals(a, aliasOf(t), StringComparison.OrdinalIgnoreCase)))
            If strItem Is Nothing Then strItem = pending(0)
            strFrom &= " LEFT JOIN " & strItem & " ON " & String.Join(" AND ", joins(aliasOf(strItem)))
            placed.Add(aliasOf(strItem))
            pending.Remove(strItem)
        End While

        Return sql.Substring(0, intFrom) & "FROM " & strFrom & " " &
            If(filters.Count > 0, "WHERE " & String.Join(" AND ", filters) & " ", "") & sql.Substring(intTail)
    End Function

    ' The conditions joined by AND at the top of a WHERE; the AND of a BETWEEN stays inside its condition.
    Private Function Conditions(ByVal strWhere As String) As List(Of String)
        Dim result As New List(Of String)
        Dim blnBetween = False
        For Each strPart In SplitTop(strWhere, "\bAND\b")
            If blnBetween Then
                result(result.Count - 1) &= " AND " & strPart
                blnBetween = False
            Else
                result.Add(strPart)
                blnBetween = FindTop(strPart, "\bBETWEEN\b", 0) >= 0
            End If
        Next
        Return result
    End Function

    ' Parenthesis depth of each character; -1 inside a string literal.
    Private Function Depths(ByVal sql As String) As Integer()
        Dim result(sql.Length - 1) As Integer
        Dim intDepth = 0
        Dim blnQuoted = False
        For i = 0 To sql.Length - 1
            If sql(i) = "'"c Then blnQuoted = Not blnQuoted
            If Not blnQuoted AndAlso sql(i) = ")"c Then intDepth -= 1
            result(i) = If(blnQuoted OrElse sql(i) = "'"c, -1, intDepth)
            If Not blnQuoted AndAlso sql(i) = "("c Then intDepth += 1
        Next
        Return result
    End Function

    ' Where the pattern first stands outside any parenthesis and literal, from intStart on; -1 if nowhere.
    Private Function FindTop(ByVal sql As String, ByVal strPattern As String, ByVal intStart As Integer) As Integer
        Dim depth = Depths(sql)
        For Each m As Match In Regex.Matches(sql, strPattern, RegexOptions.IgnoreCase)
            If m.Index >= intStart AndAlso depth(m.Index) = 0 Then Return m.Index
        Next
        Return -1
    End Function

    Private Function SplitTop(ByVal sql As String, ByVal strPattern As String) As List(Of String)
        Dim result As New List(Of String)
        Dim depth = Depths(sql)
        Dim intStart = 0
        For Each m As Match In Regex.Matches(sql, strPattern, RegexOptions.IgnoreCase)
            If depth(m.Index) = 0 Then
                result.Add(sql.Substring(intStart, m.Index - intStart))
                intStart = m.Index + m.Length
            End If
        Next
        result.Add(sql.Substring(intStart))
        Return result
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

' Oracle's DECODE(expr, search, result, ..., default): a null matches a null, numbers compare as numbers.
<SqliteFunction(Name:="DECODE", Arguments:=-1, FuncType:=FunctionType.Scalar)>
Public Class DecodeFunction
    Inherits SqliteFunction

    Public Overrides Function Invoke(args() As Object) As Object
        For i = 1 To args.Length - 2 Step 2
            If Matches(args(0), args(i)) Then Return args(i + 1)
        Next
        Return If(args.Length Mod 2 = 0, args(args.Length - 1), DBNull.Value)
    End Function

    Private Shared Function Matches(value As Object, search As Object) As Boolean
        If IsDBNull(value) OrElse IsDBNull(search) Then Return IsDBNull(value) AndAlso IsDBNull(search)
        If IsNumeric(value) AndAlso IsNumeric(search) AndAlso Not (TypeOf value Is String AndAlso TypeOf search Is String) Then
            Return CDec(value) = CDec(search)
        End If
        Return CStr(value) = CStr(search)
    End Function
End Class
