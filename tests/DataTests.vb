Imports System.Data.SqlServerCe
Imports System.IO
Imports RenleTro.Data
Imports Xunit

Public Class DataTests

    <Fact>
    Public Sub AsValueStringQuotesCutsAndNulls()
        ' The value is cut to the length before the apostrophe is doubled: "O'Brien" cut to 4 is
        ' "O'Br", giving 'O''Br'.
        Assert.Equal("'O''Br'", SqlConnectionManager.AsValueString("O'Brien", 4, False))
        ' With the last argument True, Nothing and Date.MinValue become NULL; with False, Nothing
        ' becomes an empty quoted string.
        Assert.Equal("NULL", SqlConnectionManager.AsValueString(CStr(Nothing), 10, True))
        Assert.Equal("''", SqlConnectionManager.AsValueString(CStr(Nothing), 10, False))
        Assert.Equal("'2026-01-02 03:04:05'", SqlConnectionManager.AsValueString(#1/2/2026 3:04:05 AM#, "yyyy-MM-dd HH:mm:ss", False))
        Assert.Equal("NULL", SqlConnectionManager.AsValueString(Date.MinValue, "yyyy", True))
        ' True is written as 1, and ULong.MaxValue keeps all its digits without overflow.
        Assert.Equal("1", SqlConnectionManager.AsValueString(True))
        Assert.Equal("18446744073709551615", SqlConnectionManager.AsValueString(ULong.MaxValue))
    End Sub

    <Fact>
    Public Sub GetValuesFallBackOnNullAndTrimPadding()
        ' The True flag trims trailing padding; without it the padding stays.
        Assert.Equal("ab", SqlConnectionManager.GetStringValue("ab   ", Nothing, True))
        Assert.Equal("ab   ", SqlConnectionManager.GetStringValue("ab   ", Nothing))
        ' DBNull gives back the fallback, here Nothing; the other calls show Long, Long and Double
        ' values converted to Integer, Boolean and Decimal.
        Assert.Null(SqlConnectionManager.GetStringValue(DBNull.Value, Nothing, True))
        Assert.Equal(255, SqlConnectionManager.GetIntegerValue(DBNull.Value, 255))
        Assert.Equal(7, SqlConnectionManager.GetIntegerValue(7L, 0))
        Assert.True(SqlConnectionManager.GetBooleanValue(1L, False))
        Assert.Equal(1.5D, SqlConnectionManager.GetDecimalValue(1.5R, 0D))
        Assert.Equal(Date.MinValue, SqlConnectionManager.GetDateValue(DBNull.Value, Date.MinValue))
        ' AsSqlParameter cuts "abcdef" to 3 characters; with the nullable flag True, Nothing
        ' becomes DBNull.Value.
        Dim p = SqlCeConnectionManager.AsSqlParameter("@A", "abcdef", 3, False)
        Assert.Equal("abc", p.Value)
        Assert.Equal(DBNull.Value, SqlConnectionManager.AsSqlParameter("@B", Nothing, 3, True).Value)
        ' The timeout of 30 already in the string is set to 2.
        Assert.Contains("Connect Timeout=2", Misc.SetSqlConnectTimeout("Data Source=127.0.0.1,1433;Connect Timeout=30", 2))
    End Sub

    Private Shared Function NewDatabase() As String
        ' A unique file name keeps each database new; creating one over an existing file throws
        ' IOException, as the test checks.
        Dim file As String = Path.Combine(Path.GetTempPath(), "datatests-" & Guid.NewGuid().ToString("N") & ".sdf")
        Dim cs As String = "Data Source=" & file & ";Persist Security Info=False"
        Call New SqlCeEngine(cs).CreateDatabase()
        Return cs
    End Function

    <Fact>
    Public Sub SqlCeStoreInsertsWithIdentityAndCascades()
        Dim db As New SqlCeConnectionManager()
        ' A missing database file makes OpenDatabase return False rather than throw.
        Assert.False(db.OpenDatabase("Data Source=" & Path.Combine(Path.GetTempPath(), "missing-" & Guid.NewGuid().ToString("N") & ".sdf")))
        Dim cs = NewDatabase()
        Assert.Throws(Of IOException)(Sub() Call New SqlCeEngine(cs).CreateDatabase())
        Assert.True(db.OpenDatabase(cs))
        Try
            ' IDENTITY(1,1) numbers rows 1 and 2 in insert order, so after the two inserts
            ' GetLastIdentity returns 2, the row for "B'C".
            db.ExecuteNonQuery("CREATE TABLE Log ( Timestamp datetime NOT NULL, TagId nvarchar(60) NOT NULL, Flag bit, IdentKey int IDENTITY(1,1) PRIMARY KEY )")
            db.ExecuteNonQuery("CREATE TABLE Detail ( IdentKey int NOT NULL, Code1 nvarchar(10) NOT NULL );")
            ' ON DELETE CASCADE is what empties Detail when the Log row is deleted below.
            db.ExecuteNonQuery(" ALTER TABLE [Detail] ADD CONSTRAINT [FK_Detail_Log] FOREIGN KEY ([IdentKey]) REFERENCES [Log]([IdentKey]) ON DELETE CASCADE ON UPDATE NO ACTION;")
            ' The count of 2 is Log and Detail, the only tables created.
            Assert.Equal(2, db.ExecuteCountQuery("SELECT COUNT(*) FROM INFORMATION_SCHEMA.TABLES"))
            Assert.Equal(1, db.ExecuteCountQuery("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = 'Log' AND COLUMN_NAME = 'Flag'"))
            For Each tag In {"A", "B'C"}
                ' "B'C" is sent as 'B''C' and reads back unchanged as B'C.
                Assert.Equal(1, db.ExecuteNonQuery(String.Format("INSERT INTO Log (Timestamp, TagId, Flag) VALUES ({0}, {1}, {2})",
                    SqlConnectionManager.AsValueString(#1/2/2026 3:04:05 AM#, "yyyy-MM-dd HH:mm:ss", False),
                    SqlConnectionManager.AsValueString(tag, 60, False), SqlConnectionManager.AsValueString(True))))
            Next
            Dim id = db.GetLastIdentity()
            Assert.Equal(2, id)
            db.ExecuteNonQuery(String.Format("INSERT INTO Detail VALUES ({0}, 'x')", id))
            Using r As SqlCeDataReader = db.ExecuteQuery("SELECT * FROM Log WHERE IdentKey = " & id)
                Assert.True(r.Read())
                Assert.Equal(#1/2/2026 3:04:05 AM#, r("Timestamp"))
                Assert.Equal("B'C", r("TagId"))
                Assert.Equal(True, r("Flag"))
                Assert.Equal(2, r("IdentKey"))
            End Using
            Assert.Equal(1, db.ExecuteNonQuery("DELETE FROM Log WHERE IdentKey = " & id))
            Assert.Equal(0, db.ExecuteSingleIntegerQuery("SELECT COUNT(*) FROM Detail"))
        Finally
            ' CloseDatabase sits in Finally so the file is released even when an assert fails.
            db.CloseDatabase()
        End Try
        Assert.False(db.IsOpen)
    End Sub

    <Fact>
    Public Sub BulkCopyReplacesRowsOrKeepsThemOnFailure()
        ' Two new databases get the same table T: the source holds N values 1, 2, 3 and the
        ' destination one row with N 9.
        Dim src As New SqlCeConnection(NewDatabase())
        Dim dst As New SqlCeConnection(NewDatabase())
        For Each c In {src, dst}
            c.Open()
            Dim cmd = c.CreateCommand()
            cmd.CommandText = "CREATE TABLE T ( [Code] [nchar](10) NOT NULL, [N] [int] NOT NULL, [Extra] nvarchar(5) NULL )"
            cmd.ExecuteNonQuery()
            cmd.CommandText = If(c Is src, "INSERT INTO T VALUES ('a', 1, NULL), ('b', 2, NULL), ('c', 3, NULL)", "INSERT INTO T VALUES ('old', 9, NULL)")
            cmd.ExecuteNonQuery()
            c.Close()
        Next
        ' The sum of N identifies which rows the destination holds; dst is opened and closed
        ' around each query so it is closed again before the next copy.
        Dim count As Func(Of Integer) = Function()
                                             dst.Open()
                                             Dim cmd = dst.CreateCommand()
                                             cmd.CommandText = "SELECT SUM(N) FROM T"
                                             Dim n = CInt(cmd.ExecuteScalar())
                                             dst.Close()
                                             Return n
                                         End Function
        ' A row that cannot be written rolls back the delete too.
        Assert.False(Misc.BulkCopyTable(src, "SELECT Code, NULL AS N FROM T", dst, "T", 60, 1000))
        Assert.Equal(9, count())
        ' The select may leave out a column of the table.
        Assert.True(Misc.BulkCopyTable(src, "SELECT Code, N FROM T", dst, "T", 60, 2))
        Assert.Equal(6, count())
    End Sub

End Class
