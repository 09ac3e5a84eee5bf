' Stand-in for SQL Server Compact (System.Data.SqlServerCe, a Windows-only engine): the classes that the
' station calls, handing on to SQLite (Microsoft.Data.Sqlite). The .sdf file is a SQLite database. Only
' the SQL CE dialect that the callers send is translated: IDENTITY keys, @@IDENTITY, INFORMATION_SCHEMA
' views and ALTER TABLE ... ADD CONSTRAINT ... FOREIGN KEY ... ON DELETE CASCADE.
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

''' <summary>
''' Maps the SQL Server Compact calls onto Microsoft.Data.Sqlite: SqlCeConnection opens the .sdf
''' file as a SQLite database, SqlCeCommand rewrites its text through Translate whenever CommandText
''' is set, and its readers come back wrapped in SqlCeDataReader, which converts each value by its
''' column's declared type.
''' </summary>
Public Class SqlCeEngine
    Implements IDisposable

    Private ReadOnly mConnectionString As String

    Public Sub New(ByVal ConnectionString As String)
        mConnectionString = ConnectionString
    End Sub

    ''' <summary>Creates the empty database file; throws when it exists already.</summary>
    Public Sub CreateDatabase()
        Dim file As String = SqlCeConnection.DataSourceOf(mConnectionString)
        ' SQL CE throws SqlCeException for an existing file, but this stub throws IOException.
        If IO.File.Exists(file) Then Throw New IO.IOException("The database file already exists: " & file)
        Using c As New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = file, .Pooling = False}.ToString())
            c.Open()
            Using cmd = c.CreateCommand()
                cmd.CommandText = "PRAGMA user_version = 1"
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>Each call opens and closes its own file handle, so nothing is held here.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub
End Class

Public Class SqlCeConnection
    Inherits SqliteConnection

    ''' <summary>Opens an existing file only, as SQL CE does.</summary>
    Public Sub New(ByVal ConnectionString As String)
        MyBase.New(New SqliteConnectionStringBuilder With {.DataSource = DataSourceOf(ConnectionString), .Mode = SqliteOpenMode.ReadWrite, .Pooling = False}.ToString())
    End Sub

    Friend Shared Function DataSourceOf(ByVal ConnectionString As String) As String
        Dim b As New DbConnectionStringBuilder() With {.ConnectionString = ConnectionString}
        For Each key In {"Data Source", "DataSource"}
            If b.ContainsKey(key) Then Return CStr(b(key))
        Next
        Throw New ArgumentException("No Data Source in the connection string")
    End Function

    Public Shadows Function CreateCommand() As SqlCeCommand
        Return New SqlCeCommand() With {.Connection = Me}
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return CreateCommand()
    End Function
End Class

Public Class SqlCeCommand
    Inherits SqliteCommand

    Public Overrides Property CommandText As String
        Get
            Return MyBase.CommandText
        End Get
        Set(ByVal value As String)
            MyBase.CommandText = Translate(value)
        End Set
    End Property

    Public Shadows Function ExecuteReader() As SqlCeDataReader
        Return New SqlCeDataReader(MyBase.ExecuteReader())
    End Function

    Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
        Return New SqlCeDataReader(MyBase.ExecuteReader(behavior))
    End Function

    Private Const Name As String = "\[?(\w+)\]?"
    Private Shared ReadOnly Identity As New Regex("\bint\s+IDENTITY\s*\(\s*\d+\s*,\s*\d+\s*\)\s+PRIMARY\s+KEY", RegexOptions.IgnoreCase)
    Private Shared ReadOnly ForeignKey As New Regex("^\s*ALTER\s+TABLE\s+" & Name & "\s+ADD\s+CONSTRAINT\s+" & Name & "\s+FOREIGN\s+KEY\s*\(\s*" & Name & "\s*\)\s*REFERENCES\s+" & Name & "\s*\(\s*" & Name & "\s*\)\s*ON\s+DELETE\s+CASCADE(\s+ON\s+UPDATE\s+NO\s+ACTION)?\s*;?\s*$", RegexOptions.IgnoreCase)
    Private Const SchemaTables As String = "(SELECT name AS TABLE_NAME, 'TABLE' AS TABLE_TYPE FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite_%')"
    Private Const SchemaColumns As String = "(SELECT m.name AS TABLE_NAME, p.name AS COLUMN_NAME, p.cid + 1 AS ORDINAL_POSITION, p.type AS DATA_TYPE, CASE p.""notnull"" WHEN 0 THEN 'YES' ELSE 'NO' END AS IS_NULLABLE FROM sqlite_master m JOIN pragma_table_info(m.name) p WHERE m.type = 'table' AND m.name NOT LIKE 'sqlite_%')"

    ''' <summary>The SQL CE statement as SQLite runs it.</summary>
    Friend Shared Function Translate(ByVal Sql As String) As String
        If Sql Is Nothing Then Return Nothing
        Dim fk = ForeignKey.Match(Sql)
        ' Only the delete cascade survives, as a trigger, so unlike SQL CE a child row with no
        ' matching parent is never refused.
        If fk.Success Then
            ' SQLite cannot add a constraint to a table; a trigger does the cascade.
            Return String.Format("CREATE TRIGGER [{1}] AFTER DELETE ON [{3}] BEGIN DELETE FROM [{0}] WHERE [{2}] = OLD.[{4}]; END",
                                 fk.Groups(1).Value, fk.Groups(2).Value, fk.Groups(3).Value, fk.Groups(4).Value, fk.Groups(5).Value)
        End If
        ' The IDENTITY seed and increment are dropped, so SQLite numbers keys from 1 in steps of
        ' 1, where SQL CE honours both (IDENTITY(100,10) gives 100, 110).
        Sql = Identity.Replace(Sql, "INTEGER PRIMARY KEY AUTOINCREMENT")
        Sql = Regex.Replace(Sql, "@@IDENTITY\b", "last_insert_rowid()", RegexOptions.IgnoreCase)
        ' These views have only the columns in SchemaTables and SchemaColumns, fewer than in SQL
        ' CE, and DATA_TYPE keeps the declared length, e.g. nvarchar(50).
        Sql = Regex.Replace(Sql, "\bINFORMATION_SCHEMA\.TABLES\b", SchemaTables, RegexOptions.IgnoreCase)
        Return Regex.Replace(Sql, "\bINFORMATION_SCHEMA\.COLUMNS\b", SchemaColumns, RegexOptions.IgnoreCase)
    End Function
End Class

Public Class SqlCeParameter
    Inherits SqliteParameter

    Public Sub New(ByVal Name As String, ByVal Value As Object)
        MyBase.New(Name, Value)
    End Sub
End Class

''' <summary>Rows of a query, with each value in the .NET type of the column's declared SQL CE type
''' (int: Integer, bit: Boolean, datetime: Date, numeric: Decimal), as SQL CE gives them.</summary>
Public Class SqlCeDataReader
    Inherits DbDataReader
    Private ReadOnly r As SqliteDataReader

    Friend Sub New(ByVal Reader As SqliteDataReader)
        r = Reader
    End Sub

    Public Overrides Function GetValue(ByVal i As Integer) As Object
        If r.IsDBNull(i) Then Return DBNull.Value
        Dim t As String = r.GetDataTypeName(i).ToLowerInvariant().Trim("["c, "]"c)
        If t.StartsWith("int") Then Return r.GetInt32(i)
        If t.StartsWith("bit") Then Return r.GetBoolean(i)
        If t.StartsWith("datetime") Then Return r.GetDateTime(i)
        If t.StartsWith("numeric") OrElse t.StartsWith("decimal") Then Return r.GetDecimal(i)
        ' Other declared types keep SQLite's own value, so smallint and tinyint columns give Long,
        ' where SQL CE gives Short and Byte.
        Return r.GetValue(i)
    End Function

    Default Public Overrides ReadOnly Property Item(ByVal i As Integer) As Object
        Get
            Return GetValue(i)
        End Get
    End Property
    Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
        Get
            Return GetValue(r.GetOrdinal(name))
        End Get
    End Property
    Public Overrides Function GetValues(ByVal values() As Object) As Integer
        Dim n As Integer = Math.Min(values.Length, r.FieldCount)
        For i = 0 To n - 1
            values(i) = GetValue(i)
        Next
        Return n
    End Function
    Public Overrides Function Read() As Boolean
        Return r.Read()
    End Function
    Public Overrides Sub Close()
        r.Close()
    End Sub
    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return r.Depth
        End Get
    End Property
    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return r.FieldCount
        End Get
    End Property
    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return r.HasRows
        End Get
    End Property
    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return r.IsClosed
        End Get
    End Property
    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return r.RecordsAffected
        End Get
    End Property
    Public Overrides Function NextResult() As Boolean
        Return r.NextResult()
    End Function
    Public Overrides Function GetName(ByVal i As Integer) As String
        Return r.GetName(i)
    End Function
    Public Overrides Function GetOrdinal(ByVal name As String) As Integer
        Return r.GetOrdinal(name)
    End Function
    Public Overrides Function GetDataTypeName(ByVal i As Integer) As String
        Return r.GetDataTypeName(i)
    End Function
    Public Overrides Function GetFieldType(ByVal i As Integer) As Type
        ' Reports SQLite's type, so an int column shows Long although GetValue returns Integer,
        ' which is what SQL CE reports.
        Return r.GetFieldType(i)
    End Function
    Public Overrides Function IsDBNull(ByVal i As Integer) As Boolean
        Return r.IsDBNull(i)
    End Function
    Public Overrides Function GetBoolean(ByVal i As Integer) As Boolean
        Return r.GetBoolean(i)
    End Function
    Public Overrides Function GetByte(ByVal i As Integer) As Byte
        Return r.GetByte(i)
    End Function
    Public Overrides Function GetBytes(ByVal i As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return r.GetBytes(i, dataOffset, buffer, bufferOffset, length)
    End Function
    Public Overrides Function GetChar(ByVal i As Integer) As Char
        Return r.GetChar(i)
    End Function
    Public Overrides Function GetChars(ByVal i As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
        Return r.GetChars(i, dataOffset, buffer, bufferOffset, length)
    End Function
    Public Overrides Function GetDateTime(ByVal i As Integer) As Date
        Return r.GetDateTime(i)
    End Function
    Public Overrides Function GetDecimal(ByVal i As Integer) As Decimal
        Return r.GetDecimal(i)
    End Function
    Public Overrides Function GetDouble(ByVal i As Integer) As Double
        Return r.GetDouble(i)
    End Function
    Public Overrides Function GetFloat(ByVal i As Integer) As Single
        Return r.GetFloat(i)
    End Function
    Public Overrides Function GetGuid(ByVal i As Integer) As Guid
        Return r.GetGuid(i)
    End Function
    Public Overrides Function GetInt16(ByVal i As Integer) As Short
        Return r.GetInt16(i)
    End Function
    Public Overrides Function GetInt32(ByVal i As Integer) As Integer
        Return r.GetInt32(i)
    End Function
    Public Overrides Function GetInt64(ByVal i As Integer) As Long
        Return r.GetInt64(i)
    End Function
    Public Overrides Function GetString(ByVal i As Integer) As String
        Return r.GetString(i)
    End Function
    Public Overrides Function GetEnumerator() As IEnumerator
        Return New DbEnumerator(Me)
    End Function
End Class
