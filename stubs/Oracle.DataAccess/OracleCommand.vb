' Stand-in for ODP.NET's OracleCommand: runs the Oracle SQL on the SQLite connection behind
' its OracleConnection. SQLite's transaction belongs to the connection, so every command of
' a connection runs in the transaction begun on it, and one whose transaction has ended
' still runs.
Imports Mono.Data.Sqlite

Public Class OracleCommand
    Implements IDisposable

    Public Property CommandText As String
    Public Property CommandType As CommandType = CommandType.Text
    Public Property Connection As OracleConnection
    Public Property Transaction As OracleTransaction
    Public ReadOnly Property Parameters As New List(Of OracleParameter)

    Public Function ExecuteNonQuery() As Integer
        Using cmd = MakeSqliteCommand()
            Return cmd.ExecuteNonQuery()
        End Using
    End Function

    ' The rows are read at once, so a reader left open holds nothing on the connection.
    Public Function ExecuteReader() As OracleDataReader
        Using cmd = MakeSqliteCommand(), rdr = cmd.ExecuteReader()
            Return New OracleDataReader(rdr)
        End Using
    End Function

    Public Function ExecuteScalar() As Object
        Using rdr = ExecuteReader()
            Return If(rdr.Read(), rdr.GetValue(0), Nothing)
        End Using
    End Function

    Private Function MakeSqliteCommand() As SqliteCommand
        Dim cmd = Connection.Sqlite.CreateCommand()
        cmd.CommandText = OracleSql.ToSqlite(CommandText)
        For Each prm In Parameters
            cmd.Parameters.Add(New SqliteParameter(":" & prm.ParameterName.TrimStart(":"c), prm.Value))
        Next
        Return cmd
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

' Stand-in for ODP.NET's OracleParameter: a value bound to :ParameterName in the SQL.
Public Class OracleParameter
    Public Property ParameterName As String
    Public Property Value As Object

    Public Sub New(name As String, value As Object)
        ParameterName = name
        Me.Value = value
    End Sub
End Class
