' Stand-in for System.Data.OracleClient.OracleTransaction: a SQLite transaction on the connection.
Imports Mono.Data.Sqlite

Public Class OracleTransaction

    Private ReadOnly mtrnSqlite As SqliteTransaction

    Friend Sub New(ByVal trnSqlite As SqliteTransaction)
        mtrnSqlite = trnSqlite
    End Sub

    Public Sub Commit()
        mtrnSqlite.Commit()
    End Sub

    Public Sub Rollback()
        mtrnSqlite.Rollback()
    End Sub

End Class
