' Part of the stand-in for the plant's host (see Program.vb): the one SQLite database behind the SQL
' Server (TDS) side and the data service side, the T-SQL the callers send translated to SQLite, and
' the stored procedures (kept as SQL in the HostProcedure table of the seed script).
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

''' <summary>One result of a statement: named columns with rows, or (no columns) a row count.</summary>
Public Class DbResult
    Public Names As New List(Of String)
    Public Types As New List(Of String)
    Public Rows As New List(Of Object())
    Public Count As Integer = -1
End Class

Public Module HostDb
    Private Conn As SqliteConnection
    Private ReadOnly Gate As New Object

    ''' <summary>Opens the database file; a new file is filled from the seed script.</summary>
    Public Sub Open(ByVal DbPath As String, ByVal SeedScript As String)
        Dim IsNew As Boolean = Not IO.File.Exists(DbPath)
        Conn = New SqliteConnection("Data Source=" & DbPath)
        Conn.Open()
        ' SQL Server compares text without case and without trailing blanks; the seed declares its
        ' key columns with this collation.
        Conn.CreateCollation("CI", Function(a, b) String.Compare(a.TrimEnd(), b.TrimEnd(), StringComparison.OrdinalIgnoreCase))
        If IsNew Then Execute(IO.File.ReadAllText(SeedScript), Nothing)
    End Sub

    ''' <summary>T-SQL to SQLite, only the forms that the callers send.</summary>
    Public Function Translate(ByVal Sql As String) As String
        Const IC As RegexOptions = RegexOptions.IgnoreCase
        Dim s As String = Regex.Replace(Sql, "(?<![\w'])N'", "'")
        s = Regex.Replace(s, "\bGETDATE\(\)", "strftime('%Y-%m-%d %H:%M:%f','now','localtime')", IC)
        s = Regex.Replace(s, "\bISNULL\(", "IFNULL(", IC)
        s = Regex.Replace(s, "(\[?\w+\]?\.)?\[?dbo\]?\.", "", IC)
        s = Regex.Replace(s, "\bSET\s+\w+\s+(ON|OFF)\b;?", "", IC)
        Dim m As Match = Regex.Match(s, "\bSELECT\s+TOP\s*\(?\s*(\d+)\s*\)?", IC)
        If m.Success Then s = s.Remove(m.Index, m.Length).Insert(m.Index, "SELECT ").TrimEnd(" "c, ";"c, vbCr, vbLf) & " LIMIT " & m.Groups(1).Value
        Return s
    End Function

    ''' <summary>
    ''' Runs one batch with named parameters (names with their @). Returns its result sets, then
    ''' the count of changed rows when something was changed or nothing was selected.
    ''' </summary>
    Public Function Execute(ByVal Sql As String, ByVal Params As IDictionary(Of String, Object)) As List(Of DbResult)
        Dim Results As New List(Of DbResult)
        SyncLock Gate
            Using Cmd As SqliteCommand = Conn.CreateCommand()
                Cmd.CommandText = Translate(Sql)
                If Params IsNot Nothing Then
                    For Each p In Params
                        Cmd.Parameters.AddWithValue(p.Key, ToSqlite(p.Value))
                    Next
                End If
                Using r As SqliteDataReader = Cmd.ExecuteReader()
                    Do
                        If r.FieldCount = 0 Then Continue Do
                        Dim Res As New DbResult
                        For i As Integer = 0 To r.FieldCount - 1
                            Res.Names.Add(r.GetName(i))
                            Res.Types.Add(TypeName(r, i))
                        Next
                        While r.Read()
                            Dim Row(r.FieldCount - 1) As Object
                            r.GetValues(Row)
                            If Res.Rows.Count = 0 Then
                                For i As Integer = 0 To r.FieldCount - 1
                                    Res.Types(i) = TypeName(r, i)
                                Next
                            End If
                            Res.Rows.Add(Row)
                        End While
                        Results.Add(Res)
                    Loop While r.NextResult()
                    If r.RecordsAffected >= 0 OrElse Results.Count = 0 Then Results.Add(New DbResult With {.Count = r.RecordsAffected})
                End Using
            End Using
        End SyncLock
        Return Results
    End Function

    ''' <summary>The declared type of a column, else the type of its value in the current row.</summary>
    Private Function TypeName(ByVal r As SqliteDataReader, ByVal i As Integer) As String
        Try
            Return r.GetDataTypeName(i).ToUpperInvariant()
        Catch ex As Exception
            Return "TEXT"
        End Try
    End Function

    ''' <summary>Dates are stored as sortable text; a decimal that is a whole number as an integer.</summary>
    Private Function ToSqlite(ByVal v As Object) As Object
        If v Is Nothing Then Return DBNull.Value
        If TypeOf v Is Date Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is Decimal Then
            Dim d As Decimal = CDec(v)
            If d = Decimal.Truncate(d) AndAlso d >= Long.MinValue AndAlso d <= Long.MaxValue Then Return CLng(d)
            Return d.ToString(CultureInfo.InvariantCulture)
        End If
        Return v
    End Function

    ''' <summary>
    ''' Runs a stored procedure of the HostProcedure table. Arguments without a name take the
    ''' procedure's parameters in order.
    ''' </summary>
    Public Function CallProcedure(ByVal Name As String, ByVal Args As List(Of KeyValuePair(Of String, Object))) As List(Of DbResult)
        Dim Found As List(Of DbResult) = Execute("SELECT Params, Body FROM HostProcedure WHERE Name = @n", New Dictionary(Of String, Object) From {{"@n", Name}})
        If Found(0).Rows.Count = 0 Then Throw New InvalidOperationException(String.Format("Could not find stored procedure '{0}'.", Name))
        Dim Names() As String = CStr(Found(0).Rows(0)(0)).Split(","c)
        Dim Params As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For i As Integer = 0 To Args.Count - 1
            Params(If(String.IsNullOrEmpty(Args(i).Key), Names(i).Trim(), Args(i).Key)) = Args(i).Value
        Next
        Return Execute(CStr(Found(0).Rows(0)(1)), Params)
    End Function

    Public Function IsProcedure(ByVal Name As String) As Boolean
        Return Execute("SELECT 1 FROM HostProcedure WHERE Name = @n", New Dictionary(Of String, Object) From {{"@n", Name}})(0).Rows.Count > 0
    End Function
End Module
