' Stand-in for System.Data.OracleClient.OracleDataReader: a DbDataReader over the SQLite reader,
' so DataTable.Load takes it. Closing it closes the SQLite reader.
Imports System.Data
Imports System.Data.Common
Imports Mono.Data.Sqlite

Public Class OracleDataReader
    Inherits DbDataReader

    Private ReadOnly mdrdSqlite As SqliteDataReader

    Friend Sub New(ByVal drdSqlite As SqliteDataReader)
        mdrdSqlite = drdSqlite
    End Sub

    Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
        Get
            Return mdrdSqlite(ordinal)
        End Get
    End Property
    Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return mdrdSqlite(name)
        End Get
    End Property
    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return mdrdSqlite.Depth
        End Get
    End Property
    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return mdrdSqlite.FieldCount
        End Get
    End Property
    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return mdrdSqlite.HasRows
        End Get
    End Property
    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return mdrdSqlite.IsClosed
        End Get
    End Property
    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return mdrdSqlite.RecordsAffected
        End Get
    End Property

    Public Overrides Sub Close()
        mdrdSqlite.Close()
    End Sub
    Public Overrides Function Read() As Boolean
        Return mdrdSqlite.Read()
    End Function
    Public Overrides Function NextResult() As Boolean
        Return mdrdSqlite.NextResult()
    End Function
    ''' <summary>
    ''' Hands back the SQLite reader's schema table, so column types and schema columns are SQLite's
    ''' rather than those the Oracle provider reports.
    ''' </summary>
    Public Overrides Function GetSchemaTable() As DataTable
        Return mdrdSqlite.GetSchemaTable()
    End Function
    Public Overrides Function GetEnumerator() As IEnumerator
        Return New DbEnumerator(Me)
    End Function
    Public Overrides Function GetName(ByVal ordinal As Integer) As String
        Return mdrdSqlite.GetName(ordinal)
    End Function
    Public Overrides Function GetOrdinal(ByVal name As String) As Integer
        Return mdrdSqlite.GetOrdinal(name)
    End Function
    ''' <summary>
    ''' Type names come from SQLite, such as a column's declared type, where the Oracle provider
    ''' gives names such as NUMBER or VARCHAR2.
    ''' </summary>
    Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
        Return mdrdSqlite.GetDataTypeName(ordinal)
    End Function
    Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
        Return mdrdSqlite.GetFieldType(ordinal)
    End Function
    Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
        Return mdrdSqlite.GetValue(ordinal)
    End Function
    Public Overrides Function GetValues(ByVal values() As Object) As Integer
        Return mdrdSqlite.GetValues(values)
    End Function
    Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
        Return mdrdSqlite.IsDBNull(ordinal)
    End Function
    Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
        Return mdrdSqlite.GetBoolean(ordinal)
    End Function
    Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
        Return mdrdSqlite.GetByte(ordinal)
    End Function
    Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return mdrdSqlite.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function
    Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
        Return mdrdSqlite.GetChar(ordinal)
    End Function
    Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return mdrdSqlite.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function
    Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
        Return mdrdSqlite.GetDateTime(ordinal)
    End Function
    Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
        Return mdrdSqlite.GetDecimal(ordinal)
    End Function
    Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
        Return mdrdSqlite.GetDouble(ordinal)
    End Function
    Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
        Return mdrdSqlite.GetFloat(ordinal)
    End Function
    Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
        Return mdrdSqlite.GetGuid(ordinal)
    End Function
    Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
        Return mdrdSqlite.GetInt16(ordinal)
    End Function
    Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
        Return mdrdSqlite.GetInt32(ordinal)
    End Function
    Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
        Return mdrdSqlite.GetInt64(ordinal)
    End Function
    Public Overrides Function GetString(ByVal ordinal As Integer) As String
        Return mdrdSqlite.GetString(ordinal)
    End Function

End Class
