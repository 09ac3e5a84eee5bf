Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports RenleTro.Logger

Namespace Data

    ''' <summary>
    ''' Holds only shared helpers and keeps no state between calls.
    ''' </summary>
    Public NotInheritable Class Misc
        ''' <summary>The SQL Server connection string with its connect timeout set to Seconds.</summary>
        Public Shared Function SetSqlConnectTimeout(ByVal ConnectionString As String, ByVal Seconds As Integer) As String
            ' The builder parses the string and writes it back with only ConnectTimeout replaced,
            ' so every other setting carries over; a string it cannot parse makes it throw.
            Return New SqlConnectionStringBuilder(ConnectionString) With {.ConnectTimeout = Seconds}.ConnectionString
        End Function

        ''' <summary>Replaces the rows of DestTable with the rows that SelectSql reads from Source, in one
        ''' transaction on Dest, so a failed copy leaves the table as it was. Columns go by name; the
        ''' commands time out after TimeoutSeconds; BatchSize rows are written per progress log line.
        ''' False, logged, on failure.</summary>
        Public Shared Function BulkCopyTable(ByVal Source As IDbConnection, ByVal SelectSql As String, ByVal Dest As IDbConnection,
                                             ByVal DestTable As String, ByVal TimeoutSeconds As Integer, ByVal BatchSize As Integer) As Boolean
            ' Connections that the caller already has open are left open; only those opened here
            ' are closed in the Finally, whether the copy succeeds or not.
            Dim openedSource As Boolean = Source.State = ConnectionState.Closed
            Dim openedDest As Boolean = Dest.State = ConnectionState.Closed
            Try
                If openedSource Then Source.Open()
                If openedDest Then Dest.Open()
                ' If anything throws before the commit, the transaction is disposed uncommitted,
                ' which rolls back the delete and every insert done so far.
                Using sel = Source.CreateCommand(), tx = Dest.BeginTransaction()
                    sel.CommandText = SelectSql
                    sel.CommandTimeout = TimeoutSeconds
                    Using reader = sel.ExecuteReader(), del = Dest.CreateCommand(), ins = Dest.CreateCommand()
                        del.Transaction = tx
                        del.CommandText = "DELETE FROM [" & DestTable & "]"
                        ' The delete runs inside the transaction before any insert, so once
                        ' committed the table holds only the copied rows.
                        del.ExecuteNonQuery()
                        ' Parameter names are positional: a 3-column select gives @p0, @p1, @p2,
                        ' matched to the reader's columns by index in the row loop.
                        Dim names = Enumerable.Range(0, reader.FieldCount).Select(Function(i) "@p" & i).ToArray()
                        ins.Transaction = tx
                        ins.CommandTimeout = TimeoutSeconds
                        Dim columns = Enumerable.Range(0, reader.FieldCount).Select(Function(i) "[" & reader.GetName(i) & "]")
                        ins.CommandText = "INSERT INTO [" & DestTable & "] (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", names) & ")"
                        For Each n In names
                            Dim p = ins.CreateParameter()
                            p.ParameterName = n
                            ' The parameters are made once and reused for every row; only their
                            ' values change per row.
                            ins.Parameters.Add(p)
                        Next
                        Dim rows As Integer = 0
                        While reader.Read()
                            For i = 0 To names.Length - 1
                                CType(ins.Parameters(i), IDataParameter).Value = reader.GetValue(i)
                            Next
                            ins.ExecuteNonQuery()
                            rows += 1
                            ' With BatchSize 500, a line is logged after rows 500, 1000 and so on;
                            ' a final partial batch gets no line.
                            If rows Mod BatchSize = 0 Then AppLogger.LogMsg(LogLevel.Debug, "Copying {0}: {1} rows", DestTable, rows)
                        End While
                    End Using
                    tx.Commit()
                End Using
                Return True
            Catch ex As Exception
                ' The exception itself is formatted, so the log holds its full text rather than
                ' only its message.
                AppLogger.LogMsg(LogLevel.Error, "Copy of table {0} failed: {1}", DestTable, ex)
                Return False
            Finally
                If openedSource Then Source.Close()
                If openedDest Then Dest.Close()
            End Try
        End Function
    End Class

End Namespace
