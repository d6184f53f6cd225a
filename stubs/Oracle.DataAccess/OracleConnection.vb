' Stand-in for ODP.NET's OracleConnection and the Oracle server behind it: the connection
' string names a SQLite database file ("Data Source=orders.db") that Mono.Data.Sqlite opens.
Imports Mono.Data.Sqlite

Public Class OracleConnection
    Friend ReadOnly Sqlite As New SqliteConnection()

    Shared Sub New()
        ' Oracle's functions that SQLite lacks are known to every connection opened after this.
        SqliteFunction.RegisterFunction(GetType(NvlFunction))
        SqliteFunction.RegisterFunction(GetType(DecodeFunction))
    End Sub

    Public Property ConnectionString As String
        Get
            Return Sqlite.ConnectionString
        End Get
        Set(value As String)
            Sqlite.ConnectionString = value
        End Set
    End Property

    Public Sub Open()
        Sqlite.Open()
    End Sub

    Public Sub Close()
        Sqlite.Close()
    End Sub

    Public Function BeginTransaction() As OracleTransaction
        Return New OracleTransaction(Sqlite.BeginTransaction())
    End Function

    Public Function CreateCommand() As OracleCommand
        Return New OracleCommand With {.Connection = Me}
    End Function
End Class

' Stand-in for ODP.NET's OracleTransaction over a SQLite transaction.
Public Class OracleTransaction
    Private ReadOnly mtrnSqlite As SqliteTransaction

    Friend Sub New(trn As SqliteTransaction)
        mtrnSqlite = trn
    End Sub

    Public Sub Commit()
        mtrnSqlite.Commit()
    End Sub

    Public Sub Rollback()
        mtrnSqlite.Rollback()
    End Sub
End Class
