' Stand-in for System.Data.OracleClient.OracleCommand and its parameter collection. Each run
' makes a fresh SQLite command, so a reader left open blocks nothing, and turns the Oracle forms
' that SQLite lacks into SQLite's own: "WHERE ROWNUM = 1" and "UPDATE table alias SET".
' The transaction is the connection's own in SQLite, so Transaction is only kept.
Imports System.Data
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Public Class OracleCommand

    Public Property CommandText As String
    Public Property CommandType As CommandType = CommandType.Text
    Public Property Connection As OracleConnection
    Public Property Transaction As OracleTransaction
    Public ReadOnly Property Parameters As New OracleParameterCollection

    Public Function ExecuteReader() As OracleDataReader
        Return New OracleDataReader(FncSqlite_Command().ExecuteReader())
    End Function

    Public Function ExecuteNonQuery() As Integer
        Using cmdSqlite As SqliteCommand = FncSqlite_Command()
            Return cmdSqlite.ExecuteNonQuery()
        End Using
    End Function

    Public Function ExecuteScalar() As Object
        Using cmdSqlite As SqliteCommand = FncSqlite_Command()
            Return cmdSqlite.ExecuteScalar()
        End Using
    End Function

    Private Function FncSqlite_Command() As SqliteCommand
        Dim strSQL As String = CommandText
        strSQL = Regex.Replace(strSQL, "WHERE\s+ROWNUM\s*=\s*1", "LIMIT 1", RegexOptions.IgnoreCase)
        strSQL = Regex.Replace(strSQL, "UPDATE\s+(\w+)\s+(?!SET\b)(\w+)\s+SET\b", "UPDATE $1 AS $2 SET", RegexOptions.IgnoreCase)

        Dim cmdSqlite As SqliteCommand = Connection.mcnnSqlite.CreateCommand()
        cmdSqlite.CommandText = strSQL
        For Each objParam As KeyValuePair(Of String, Object) In Parameters.mlstParam
            cmdSqlite.Parameters.AddWithValue(":" & objParam.Key, If(objParam.Value, DBNull.Value))
        Next
        Return cmdSqlite
    End Function

End Class

' :NAME parameters, added by name without the colon as the Oracle provider takes them.
Public Class OracleParameterCollection

    Friend ReadOnly mlstParam As New List(Of KeyValuePair(Of String, Object))

    Public Sub AddWithValue(ByVal strName As String, ByVal objValue As Object)
        mlstParam.Add(New KeyValuePair(Of String, Object)(strName, objValue))
    End Sub

End Class
