' Stand-in for System.Data.OracleClient.OracleConnection. No Oracle server runs here: the
' connection opens the SQLite file named by "Data Source=<file>" through Mono.Data.Sqlite, and
' adds the Oracle functions NVL and DECODE that the project's SQL calls.
Imports System.Data
Imports Mono.Data.Sqlite

Public Class OracleConnection

    Public Property ConnectionString As String

    Friend mcnnSqlite As SqliteConnection

    Shared Sub New()
        SqliteFunction.RegisterFunction(GetType(FncNVL))
        SqliteFunction.RegisterFunction(GetType(FncDECODE))
    End Sub

    Public Sub Open()
        mcnnSqlite = New SqliteConnection(ConnectionString)
        mcnnSqlite.Open()
    End Sub

    Public Sub Close()
        If mcnnSqlite IsNot Nothing Then mcnnSqlite.Close()
    End Sub

    Public Function BeginTransaction() As OracleTransaction
        Return New OracleTransaction(mcnnSqlite.BeginTransaction())
    End Function

    'NVL(値, 代替値)
    <SqliteFunction(Name:="NVL", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Private Class FncNVL
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return args(1)
            Return args(0)
        End Function
    End Class

    'DECODE(値, 検索1, 結果1 [, 検索2, 結果2 ...] [, 既定値])
    <SqliteFunction(Name:="DECODE", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Private Class FncDECODE
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            For intI As Integer = 1 To args.Length - 2 Step 2
                If FncEqual(args(0), args(intI)) Then Return args(intI + 1)
            Next
            If args.Length Mod 2 = 0 Then Return args(args.Length - 1)
            Return DBNull.Value
        End Function

        Private Shared Function FncEqual(ByVal objA As Object, ByVal objB As Object) As Boolean
            If IsDBNull(objA) OrElse IsDBNull(objB) Then Return IsDBNull(objA) AndAlso IsDBNull(objB)
            If IsNumeric(objA) AndAlso IsNumeric(objB) Then Return CDec(objA) = CDec(objB)
            Return objA.ToString() = objB.ToString()
        End Function
    End Class

End Class
