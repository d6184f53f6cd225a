' Stand-in for ODP.NET's OracleDataReader. It holds every row of the result, read from SQLite
' when the command ran, typed as ODP.NET gives them: a number as Decimal (a column that holds
' 3 in one row and 1.5 in another gives both as Decimal), text as String, null as DBNull.
' A column that neither a row nor a declared type shows (an expression with no rows, or only
' nulls) is Object, so that a table loaded from it takes any later value.
' The rows have no keys or constraints, so a DataTable loaded from it gets none.
Imports System.Data.Common
Imports Mono.Data.Sqlite

Public Class OracleDataReader
    Inherits DbDataReader

    Private ReadOnly mrdrRows As DataTableReader

    Friend Sub New(rdr As SqliteDataReader)
        Dim rows As New List(Of Object())
        While rdr.Read()
            Dim values(rdr.FieldCount - 1) As Object
            rdr.GetValues(values)
            rows.Add(values)
        End While

        Dim table As New DataTable()
        For i = 0 To rdr.FieldCount - 1
            ' A name that stands twice gets a number, as DataTable.Load gives it.
            Dim name = rdr.GetName(i)
            Dim suffix = 0
            While table.Columns.Contains(name)
                suffix += 1
                name = rdr.GetName(i) & suffix
            End While
            table.Columns.Add(name, ColumnType(rows, i, rdr.GetDataTypeName(i)))
        Next
        For Each values In rows
            table.Rows.Add(values.Select(Function(v, i) ToColumnType(v, table.Columns(i).DataType)).ToArray())
        Next
        mrdrRows = table.CreateDataReader()
    End Sub

    ' Text wherever a row holds text; else a number, or the declared type where every row is null,
    ' or Object where SQLite declares none.
    Private Shared Function ColumnType(rows As List(Of Object()), i As Integer, declared As String) As Type
        If rows.Any(Function(v) TypeOf v(i) Is String) Then Return GetType(String)
        If rows.Any(Function(v) Not Convert.IsDBNull(v(i))) Then Return GetType(Decimal)
        If declared = "" Then Return GetType(Object)
        Return If(declared.ToUpperInvariant().Contains("CHAR"), GetType(String), GetType(Decimal))
    End Function

    Private Shared Function ToColumnType(value As Object, type As Type) As Object
        If Convert.IsDBNull(value) Then Return value
        If type Is GetType(String) Then Return Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
        Return Convert.ToDecimal(value, Globalization.CultureInfo.InvariantCulture)
    End Function

    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return mrdrRows.Depth
        End Get
    End Property

    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return mrdrRows.FieldCount
        End Get
    End Property

    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return mrdrRows.HasRows
        End Get
    End Property

    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return mrdrRows.IsClosed
        End Get
    End Property

    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return mrdrRows.RecordsAffected
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
        Get
            Return mrdrRows(ordinal)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(name As String) As Object
        Get
            Return mrdrRows(name)
        End Get
    End Property

    Public Overrides Sub Close()
        mrdrRows.Close()
    End Sub

    Public Overrides Function Read() As Boolean
        Return mrdrRows.Read()
    End Function

    Public Overrides Function NextResult() As Boolean
        Return mrdrRows.NextResult()
    End Function

    Public Overrides Function GetSchemaTable() As DataTable
        Return mrdrRows.GetSchemaTable()
    End Function

    Public Overrides Function GetName(ordinal As Integer) As String
        Return mrdrRows.GetName(ordinal)
    End Function

    Public Overrides Function GetOrdinal(name As String) As Integer
        Return mrdrRows.GetOrdinal(name)
    End Function

    Public Overrides Function GetDataTypeName(ordinal As Integer) As String
        Return mrdrRows.GetDataTypeName(ordinal)
    End Function

    Public Overrides Function GetFieldType(ordinal As Integer) As Type
        Return mrdrRows.GetFieldType(ordinal)
    End Function

    Public Overrides Function GetValue(ordinal As Integer) As Object
        Return mrdrRows.GetValue(ordinal)
    End Function

    Public Overrides Function GetValues(values() As Object) As Integer
        Return mrdrRows.GetValues(values)
    End Function

    Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
        Return mrdrRows.IsDBNull(ordinal)
    End Function

    Public Overrides Function GetString(ordinal As Integer) As String
        Return mrdrRows.GetString(ordinal)
    End Function

    Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
        Return mrdrRows.GetDecimal(ordinal)
    End Function

    Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
        Return mrdrRows.GetBoolean(ordinal)
    End Function

    Public Overrides Function GetByte(ordinal As Integer) As Byte
        Return mrdrRows.GetByte(ordinal)
    End Function

    Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
        Return mrdrRows.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetChar(ordinal As Integer) As Char
        Return mrdrRows.GetChar(ordinal)
    End Function

    Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
        Return mrdrRows.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetDateTime(ordinal As Integer) As Date
        Return mrdrRows.GetDateTime(ordinal)
    End Function

    Public Overrides Function GetDouble(ordinal As Integer) As Double
        Return mrdrRows.GetDouble(ordinal)
    End Function

    Public Overrides Function GetFloat(ordinal As Integer) As Single
        Return mrdrRows.GetFloat(ordinal)
    End Function

    Public Overrides Function GetGuid(ordinal As Integer) As Guid
        Return mrdrRows.GetGuid(ordinal)
    End Function

    Public Overrides Function GetInt16(ordinal As Integer) As Short
        Return mrdrRows.GetInt16(ordinal)
    End Function

    Public Overrides Function GetInt32(ordinal As Integer) As Integer
        Return mrdrRows.GetInt32(ordinal)
    End Function

    Public Overrides Function GetInt64(ordinal As Integer) As Long
        Return mrdrRows.GetInt64(ordinal)
    End Function

    Public Overrides Function GetEnumerator() As IEnumerator
        Return mrdrRows.GetEnumerator()
    End Function
End Class
