' Keeps a persistent queue of RFID tag observations in a SQL Server Compact file, along with a
' list of code/flag sub-records for each observation. Open first checks a version text file beside
' the database and, on any mismatch, backs up and deletes the .sdf. It then creates the file and
' tables if needed, checks that every expected table exists, and loads the row count into memory.
' Append writes rows through the nested DBManager. GetOldest hands back a record with its
' IdentKey, which the caller passes to DeleteTagObservation once it is done with the record. The
' in-memory count drives a ManualResetEvent, so consumers can block on TagsAvailable until rows
' exist.
Imports System.Data.SqlServerCe
Imports System.IO
Imports System.Threading
Imports RenleTro.Data
Imports RenleTro.Logger
Imports RenleTro.RFID.EPCglobal.TDS

Public Class TagObservationStore

    Private Const CALVENEX_DBFILE As String = "TagObservationStoreCALVENEX.sdf"
    ''' <summary>
    ''' Written as the first line of the version file and compared to it exactly, so any other text
    ''' there, even with extra spaces, forces the database to be re-created.
    ''' </summary>
    Private Const CALVENEX_DBVERSION As String = "1.3"
    Private Const KEY_DBVERSION As String = "DBVersion"

    ''' <summary>
    ''' Holds one table's name, its CREATE statement, and the statements that must run right after
    ''' that CREATE succeeds, such as constraints.
    ''' </summary>
    Private Class TABLE_SCHEMA

        Public Name As String
        Public ColumnNames As List(Of String)
        Public CreateSql As String
        Public PostCreateSqls As List(Of String)

        Public Sub New(ByVal TableName As String,
                       ByVal PrimarySchema As String)
            Me.Name = TableName
            Me.CreateSql = PrimarySchema
            Me.PostCreateSqls = New List(Of String)
        End Sub

        ''' <summary>
        ''' Keeps the caller's list object itself in place of the empty list, so later changes to
        ''' that list show up here.
        ''' </summary>
        Public Sub New(ByVal TableName As String,
                       ByVal PrimarySchema As String,
                       ByVal SecondarySchema As List(Of String))
            Me.New(TableName, PrimarySchema)
            Me.PostCreateSqls = SecondarySchema
        End Sub

        Public Function HasColumns(ByVal AllCreateStatements As List(Of String)) As Boolean

            Return False

        End Function

    End Class

    ''' <summary>
    ''' IDENTITY(1,1) numbers rows from 1, so InsertObservation can treat a last-identity value of 0
    ''' as meaning no row was keyed.
    ''' </summary>
    Private Const CALVENEX_CREATE_TAGOBSERVATIONLOG As String = _
                                "CREATE TABLE TagObservationLog ( " & _
                                "Timestamp datetime NOT NULL, " & _
                                "TagId nvarchar(60) NOT NULL, " & _
                                "StationName nvarchar(20) NOT NULL, " & _
                                "ReaderId int NOT NULL, " & _
                                "Antenna int NOT NULL, " & _
                                "ObsType nchar(16) NOT NULL, " & _
                                "Location nvarchar(20), " & _
                                "UserId nvarchar(25), " & _
                                "LocationCode nvarchar(10), " & _
                                "DefectCode nvarchar(10), " & _
                                "Comment nvarchar(50), " & _
                                "GroupId nvarchar(10), " & _
                                "ProviderBasedScrap bit, " & _
                                "Code3 nvarchar(30), " & _
                                "Code4 nvarchar(30), " & _
                                "IdentKey int IDENTITY(1,1) PRIMARY KEY " & _
                                ")"
    ''' <summary>
    ''' Lists the same columns, in the same order, as the CREATE statement above.
    ''' </summary>
    Private Shared CALVENEX_TABLE_TAGOBSERVATIONLOG_SCHEMA() As String = _
        {COL_TIMESTAMP, _
         COL_TAGID, _
         COL_STATIONNAME, _
         COL_READERID, _
         COL_ANTENNA, _
         COL_OBSTYPE, _
         COL_LOCATION, _
         COL_USERID, _
         COL_LOCATIONCODE, _
         COL_DEFECTCODE, _
         COL_COMMENT, _
         COL_GROUPID, _
         COL_PROVIDERBASEDSCRAP, _
         COL_CODE3, _
         COL_CODE4, _
         COL_IDENTKEY}

    ''' <summary>
    ''' Each observation can own any number of rows here, all carrying its IdentKey.
    ''' </summary>
    Private Const CALVENEX_CREATE_TAGOBSERVATIONLOGDETAIL As String = _
                                "CREATE TABLE TagObservationLogDetail ( " & _
                                "IdentKey int NOT NULL, " & _
                                "Code1 nvarchar(10) NOT NULL, " & _
                                "Code2 nvarchar(10) NOT NULL, " & _
                                "Flag1 bit NULL " & _
                                ");"
    Private Shared CALVENEX_TABLE_TAGOBSERVATIONLOGDETAIL_SCHEMA() As String = _
        {COL_IDENTKEY, _
         COL_CODE1, _
         COL_CODE2, _
         COL_FLAG1}


    ''' <summary>
    ''' ON DELETE CASCADE removes an observation's detail rows when its TagObservationLog row is
    ''' deleted; the referenced table must already exist before this statement runs.
    ''' </summary>
    Private Const CALVENEX_FK_TAGOBSERVATIONLOGDETAIL_TAGOBSERVATIONLOG As String = _
        " ALTER TABLE " & _
        "[TagObservationLogDetail] " & _
            "ADD CONSTRAINT " & _
            "[FK_TagObservationLogDetail_TagObservationLog] " & _
            "FOREIGN KEY " & _
            "([IdentKey]) " & _
            "REFERENCES [TagObservationLog]([IdentKey]) " & _
            "ON DELETE CASCADE " & _
            "ON UPDATE NO ACTION;"

    ''' <summary>
    ''' Keyed by table name. Both EnsureSchema and CreateSchema create tables in key order, and
    ''' TagObservationLog sorts before TagObservationLogDetail because a prefix sorts first.
    ''' </summary>
    Private Shared AppTableSchema As SortedList(Of String, TABLE_SCHEMA)

    Private DBFilename As String
    Private DBFileVersionFile As String
    Private ConnectionString As String
    ''' <summary>
    ''' Becomes True only when EnsureSchema succeeds, and Close clears it, so each reopen checks the
    ''' tables again.
    ''' </summary>
    Private SchemaChecked As Boolean
    Private dbMgr As DBManager
    ''' <summary>
    ''' Kept signaled exactly while TagObsCount is above zero; the TagObsCount setter does this.
    ''' </summary>
    Private waitTagsAvailable As ManualResetEvent
    Private m_TagObsCount As Integer

    Public ReadOnly Property TagObservationCount() As Integer
        Get
            Return TagObsCount
        End Get
    End Property

    Public ReadOnly Property IsEmpty() As Boolean
        Get
            Return TagObsCount = 0
        End Get
    End Property

    ''' <summary>
    ''' Lets a consumer wait for rows instead of polling IsEmpty; the handle stays signaled until
    ''' the count drops to 0.
    ''' </summary>
    Public ReadOnly Property TagsAvailable() As WaitHandle
        Get
            Return waitTagsAvailable
        End Get
    End Property

    Public Sub Open()
        '
        ' Open the database.  Create the database if it does not yet
        ' exist.  Create/Update the database schema if need be.
        '

        VerifyDBFileVersion()

        ' This check must come after VerifyDBFileVersion, because a version mismatch deletes the
        ' .sdf. For example, a version file reading 1.2 gets the old file deleted, so the file is
        ' missing here and is rebuilt with the current schema.
        If Not dbMgr.DatabaseExists(DBFilename) Then
            dbMgr.CreateDatabase2(DBFilename, ConnectionString)
        End If
        ' This can also run when CreateDatabase2 failed; IsOpen below decides whether the store
        ' has any rows.
        dbMgr.OpenDatabase(ConnectionString)

        If dbMgr.IsOpen() Then

            '
            ' Make sure the schema is up to date
            '
            If Not SchemaChecked Then
                ' If EnsureSchema fails, SchemaChecked stays False, so the next Open tries again.
                SchemaChecked = dbMgr.EnsureSchema()
            End If

            '
            ' Update the number of tag observations in memory.
            '
            TagObsCount = dbMgr.CountStoredObservations()
        Else
            '
            ' No observations if the database did not open.
            '
            TagObsCount = 0
        End If

    End Sub

    ''' <summary>
    ''' The first line of the version file must equal CALVENEX_DBVERSION exactly. A missing file
    ''' counts as a mismatch labelled "-none-". In that case any existing .sdf is still copied
    ''' aside and deleted.
    ''' </summary>
    Private Sub VerifyDBFileVersion()
        '
        ' Verify that the installed .sdf file matches the specified DB version.
        '

        '
        ' Get the db file being used.
        '
        Dim WrongVersion As Boolean = False
        Dim WrongVersionString As String = ""

        ' Makes sure the database folder exists, so the copy, delete and database creation that
        ' follow have somewhere to work.
        Dim DBPath As String = Path.GetDirectoryName(DBFilename)
        If Not Directory.Exists(DBPath) Then
            Directory.CreateDirectory(DBPath)
        End If

        If File.Exists(DBFileVersionFile) Then
            Using VersionReader As New StreamReader(DBFileVersionFile)
                ' ReadLine returns Nothing for an empty file, and VB compares Nothing as an empty
                ' string, so an empty version file also counts as a mismatch.
                WrongVersionString = VersionReader.ReadLine()
                If WrongVersionString <> CALVENEX_DBVERSION Then
                    WrongVersion = True
                End If
            End Using
        Else
            '
            ' if the file does not exist, no version
            ' 
            WrongVersionString = "-none-"
            WrongVersion = True
        End If

        If WrongVersion Then

            AppLogger.LogMsgUncond(LogLevel.INFO,
                                    "DBFILE: DB File version mismatch ({0} != {1}) re-creating database file.", WrongVersionString, CALVENEX_DBVERSION)

            '
            ' Wipe out current one and create a new version
            '
            Dim WrongUpgradeFile As String
            ' The backup is named after the version that was found, for example "-none-" when
            ' there was no version file. Overwrite is True, so a second backup of the same version
            ' replaces the first.
            WrongUpgradeFile = Path.Combine(Path.GetDirectoryName(DBFileVersionFile),
                                            String.Format(CALVENEX_DBFILE_OLDVERSION_TEMPLATE, WrongVersionString))

            If File.Exists(DBFilename) Then
                File.Copy(DBFilename, WrongUpgradeFile, True)
            End If

            ' File.Delete does not throw when the file is missing, as long as its folder exists,
            ' which it now does.
            File.Delete(DBFilename)

            ' The new version is written only after the old file is gone, so a failure before this
            ' point leaves the mismatch in place for the next Open.
            Using VersionWriter As New StreamWriter(DBFileVersionFile, False, System.Text.Encoding.UTF8)
                VersionWriter.WriteLine(CALVENEX_DBVERSION)
            End Using

            AppLogger.LogMsgUncond(LogLevel.INFO,
                                    "DBFILE: Upgraded DB File version ({0} -> {1}) re-created database file.", WrongVersionString, CALVENEX_DBVERSION)
        End If
    End Sub

    Public Sub Close()
        '
        ' Close the database
        '
        dbMgr.CloseDatabase()
        ' Forces the next Open to check the tables again.
        SchemaChecked = False
    End Sub

    ''' <summary>
    ''' The count goes up by one only when DBManager reports full success. Any failure re-reads the
    ''' count from the table, because a failed insert can still leave its main row stored.
    ''' </summary>
    Public Sub Append(ByVal TagObs As TagObservation)
        '
        ' Add TagObs to the list.
        '
        If (dbMgr.InsertObservation(TagObs)) Then
            TagObsCount = TagObsCount + 1
        Else
            AppLogger.LogMsg(LogLevel.ERROR, "TagObservationStore:Append - failed to add observation to database: {0}", TagObs)
            TagObsCount = dbMgr.CountStoredObservations()
        End If
    End Sub

    ''' <summary>
    ''' ReadOldest assigns TagObs only when it reads a row, so when there are no rows, TagObs keeps
    ''' whatever value the caller passed in.
    ''' </summary>
    Public Function GetOldest(ByRef Identity As Integer, ByRef TagObs As TagObservation) As Boolean
        '
        ' Retrieve the oldest tag observation record.  If there
        ' are no records left, TagObs = Nothing and the function
        ' will return False.
        '
        Return dbMgr.ReadOldest(Identity, TagObs)
    End Function

    ''' <summary>
    ''' With a count of 3, a successful delete gives 2. A failed delete re-reads the true count from
    ''' the table instead of guessing.
    ''' </summary>
    Public Sub DeleteTagObservation(ByVal Identity As Integer)
        If (dbMgr.DeleteById(Identity)) Then
            TagObsCount = TagObsCount - 1
        Else
            AppLogger.LogMsg(LogLevel.ERROR, "TagObservationStore:DeleteTagObservation - failed to delete observation: id={0}", Identity)
            TagObsCount = dbMgr.CountStoredObservations()
        End If
    End Sub

    ''' <summary>
    ''' Every assignment re-syncs waitTagsAvailable. Going from 1 to 0 resets it, so waiters on
    ''' TagsAvailable block; any value above 0 sets it and releases all of them.
    ''' </summary>
    Private Property TagObsCount() As Integer
        Get
            Return m_TagObsCount
        End Get
        Set(ByVal value As Integer)
            m_TagObsCount = value
            If m_TagObsCount > 0 Then
                waitTagsAvailable.Set()
            Else
                waitTagsAvailable.Reset()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Wraps the shared SQL CE connection held by the base class and turns each store operation
    ''' into SQL text. Each public call logs its errors and returns a failure value instead of
    ''' throwing.
    ''' </summary>
    Private Class DBManager
        Inherits SqlCeConnectionManager

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Existence is judged only by the file being present; whether the file actually opens is
        ''' left to OpenDatabase.
        ''' </summary>
        Public Function DatabaseExists(ByVal DBFilename As String) As Boolean
            '
            ' Can the database be opened.  Return False if it
            ' cannot be opened, True if it can.
            '
            Return File.Exists(DBFilename)
        End Function

        ''' <summary>
        ''' The list is created before the query runs, so on a failure the caller gets False and an
        ''' empty or partly filled list.
        ''' </summary>
        Public Function GetTableNames(ByRef TableNames As List(Of String)) As Boolean
            TableNames = Nothing
            Try
                TableNames = New List(Of String)
                Dim DataReader As IDataReader = MyBase.ExecuteQuery(SCHEMA_SQL_TABLES)
                While DataReader.Read()
                    TableNames.Add(SqlConnectionManager.GetStringValue(DataReader.Item(COL_TABLE_NAME), "", True))
                End While
                DataReader.Close()
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERROR, "Failed(2) to query database schema:{0}", ex)
            End Try
            Return False
        End Function

        Public Function GetColumnNames(ByVal TableName As String, ByRef ColumnNames As List(Of String)) As Boolean
            ColumnNames = Nothing
            Try
                ColumnNames = New List(Of String)
                Dim DataReader As IDataReader = MyBase.ExecuteQuery(String.Format(SCHEMA_SQL_COLUMNS_OF_TABLE, SqlConnectionManager.AsValueString(TableName, 128, False)))
                While DataReader.Read()
                    ColumnNames.Add(SqlConnectionManager.GetStringValue(DataReader.Item(COL_COLUMN_NAME), "", True))
                End While
                DataReader.Close()
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERROR, "Failed(3) to query database schema:{0}", ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' The return value only says whether the query ran. Exists is True when exactly one column
        ''' matches, so a count of 0 gives Exists False with a return of True.
        ''' </summary>
        Public Function ColumnExists(ByVal TableName As String, ByVal ColumnName As String, ByRef Exists As Boolean) As Boolean
            Exists = False
            Try
                Dim Count As Integer = 0
                Count = MyBase.ExecuteCountQuery(String.Format(SCHEMA_SQL_COLUMN_OF_TABLE, SqlConnectionManager.AsValueString(TableName, 128, False), SqlConnectionManager.AsValueString(ColumnName, 128, False)))
                Exists = (Count = 1)
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERROR, "Failed(1) to query database schema:{0}", ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Adds only the tables that are missing and never changes existing ones. A failed CREATE
        ''' is logged and the loop goes on with the remaining tables, but the result is then False.
        ''' The result is also False when the connection is closed or the table list cannot be read.
        ''' </summary>
        Public Function EnsureSchema() As Boolean
            '
            ' Validate that the database contains the specified schema.  If
            ' altered or the schema does not match the expected schema add
            ' any missing tables.
            '
            Dim RetVal As Boolean = False
            Dim TableNames As List(Of String) = Nothing

            If Not MyBase.IsOpen Then
                Return False
            End If

            If GetTableNames(TableNames) Then
                RetVal = True

                For Each KvP In AppTableSchema
                    If Not TableNames.Contains(KvP.Key) Then
                        AppLogger.LogMsg(LogLevel.INFO, "TBLSCHEMAVRFY: Table {0} does not exist in the database.  Attempting to create it.", KvP.Key)

                        Try
                            ' Post-create statements run only when this CREATE succeeds, since
                            ' both share one Try block.
                            MyBase.ExecuteNonQuery(KvP.Value.CreateSql)

                            For Each SecondaryTableCreate As String In KvP.Value.PostCreateSqls
                                '
                                ' Extra tables or special statements
                                '
                                MyBase.ExecuteNonQuery(SecondaryTableCreate)
                            Next
                            AppLogger.LogMsg(LogLevel.INFO, "TBLSCHEMAVRFY: Re-created table {0}.", KvP.Key)

                        Catch ex As Exception
                            AppLogger.LogMsg(LogLevel.WARNING, "TBLSCHEMAVRFY: Failed to re-create table ({0}), abandoning save.", ex)
                            RetVal = False
                        End Try

                    End If
                Next

            End If

            Return RetVal
        End Function

        ''' <summary>
        ''' SqlCeEngine creates only an empty file, so a separate connection is opened to add the
        ''' tables. CreateSchema logs its own per-table failures, so True here means the file was
        ''' made; any missing tables are later added by EnsureSchema during Open.
        ''' </summary>
        Public Function CreateDatabase2(ByVal DBFile As String, ByVal ConnStr As String) As Boolean
            Try
                '
                ' Make sure that the directory exists
                '
                Dim DBPath As String = Path.GetDirectoryName(DBFile)
                If Not Directory.Exists(DBPath) Then
                    Directory.CreateDirectory(DBPath)
                End If

                Using sqlEngine As New SqlCeEngine(ConnStr)
                    sqlEngine.CreateDatabase()
                End Using
                Using sqlConn As New SqlCeConnection(ConnStr)
                    sqlConn.Open()
                    CreateSchema(sqlConn)
                End Using
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERROR, "Failed to create database/schema:{0}", ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Each table has its own Try block, so one failed table does not stop the others, but the
        ''' post-create statements of a table whose CREATE failed are skipped.
        ''' </summary>
        Private Function CreateSchema(ByVal SqlConn As SqlCeConnection) As Boolean
            Try
                For Each TableSchema As TABLE_SCHEMA In AppTableSchema.Values
                    Try
                        ' A single command is reused for the CREATE and each post-create statement
                        ' by swapping its CommandText.
                        Dim SqlCmd As SqlCeCommand = SqlConn.CreateCommand()
                        SqlCmd.CommandText = TableSchema.CreateSql
                        SqlCmd.ExecuteNonQuery()

                        For Each SecondaryTableCreate As String In TableSchema.PostCreateSqls
                            SqlCmd.CommandText = SecondaryTableCreate
                            SqlCmd.ExecuteNonQuery()
                        Next
                    Catch ex As Exception
                        AppLogger.LogMsg(LogLevel.ERROR, "Failed to create database tables:{0}", ex)
                    End Try
                Next
                Return True
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERROR, "Failed to create database tables:{0}", ex)
            End Try

            Return False
        End Function

        Public Function CountStoredObservations() As Integer
            '
            ' Return the number of tag observations in the database.
            ' Good for initialization of the in-memory queue.
            '
            Return MyBase.ExecuteSingleIntegerQuery(COUNTTAGOBSCOUNT)
        End Function

        Public Function InsertObservation(ByVal TagObs As TagObservation) As Boolean
            Dim RetVal As Boolean = False
            Try
                ' Each length matches its column's width, such as 60 for TagId and 20 for
                ' StationName. The last argument is True exactly for the columns the table allows
                ' to be NULL.
                Dim Sql As String = _
                    String.Format(CMDTAGOBSINSERT, _
                                  AsValueString(TagObs.Timestamp, SQLCE_DATETIME_FORMAT, False), _
                                  AsValueString(TagObs.EPCData, 60, False), _
                                  AsValueString(TagObs.StationName, 20, False), _
                                  AsValueString(TagObs.ReaderId), _
                                  AsValueString(TagObs.Antenna), _
                                  AsValueString(TagObs.ObsTypeAsString, 16, False), _
                                  AsValueString(TagObs.Location, 20, True), _
                                  AsValueString(TagObs.UserId, 25, True), _
                                  AsValueString(TagObs.LocationCode, 10, True), _
                                  AsValueString(TagObs.DefectCode, 10, True), _
                                  AsValueString(TagObs.Comment, 50, True), _
                                  AsValueString(TagObs.GroupId, 10, True), _
                                  AsValueString(TagObs.ProviderBasedScrap), _
                                  AsValueString(TagObs.Code3, 30, True), _
                                  AsValueString(TagObs.Code4, 30, True))

                ' Success means exactly one row was affected.
                RetVal = (MyBase.ExecuteNonQuery(Sql) = 1)

                ' Without sub-codes, or after a failed main insert, no identity lookup is needed.
                If (TagObs.SubCodes Is Nothing OrElse TagObs.SubCodes.Count = 0 OrElse Not RetVal) Then
                    Return RetVal
                End If

                ' Read right after the insert on the same connection, so it is the new row's
                ' IdentKey. Because IDENTITY starts at 1, a value of 0 means no key was obtained.
                Dim IdentityKey As Integer = MyBase.GetLastIdentity()
                RetVal = (IdentityKey <> 0)

                '
                ' Save the extra data.
                '
                If RetVal Then
                    ' Each sub-code becomes one detail row under the parent's key. RetVal is
                    ' overwritten on each pass, so it reflects the last insert.
                    For Each SubCode As TagObservation.CALVENEXCodeFlag In TagObs.SubCodes
                        Sql = _
                            String.Format(CMDTAGOBSSUBCODEINSERT, _
                                      AsValueString(IdentityKey), _
                                      AsValueString(SubCode.Code1, 10, False), _
                                      AsValueString(SubCode.Code2, 10, False), _
                                      AsValueString(SubCode.Flag1))
                        RetVal = (MyBase.ExecuteNonQuery(Sql) = 1)
                    Next
                End If

                Return RetVal

            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERROR, "Failed to add tag observation to database: {0}", ex.Message)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Works in two phases. The main row is read and its reader closed, then the detail rows
        ''' are fetched by the IdentKey found in that row.
        ''' </summary>
        Public Function ReadOldest(ByRef Identity As Integer, ByRef TagObs As TagObservation) As Boolean
            Dim RetVal As Boolean = False
            Try
                Dim DataReader As SqlCeDataReader = MyBase.ExecuteQuery(CMDTAGOBSGETOLDEST)
                If (DataReader IsNot Nothing) Then
                    Try
                        If DataReader.Read() Then

                            Identity = CInt(DataReader.Item(COL_IDENTKEY))

                            TagObs = New TagObservation()

                            TagObs.Timestamp = GetDateValue(DataReader.Item(COL_TIMESTAMP), DateTime.MinValue)
                            ' TagId is rebuilt by parsing the stored text that InsertObservation
                            ' wrote from EPCData.
                            EPCEncodingFactory.TryParse(GetStringValue(DataReader.Item(COL_TAGID), Nothing), TagObs.TagId)
                            TagObs.StationName = GetStringValue(DataReader.Item(COL_STATIONNAME), "")
                            TagObs.ReaderId = GetIntegerValue(DataReader.Item(COL_READERID), -1)
                            TagObs.Antenna = GetIntegerValue(DataReader.Item(COL_ANTENNA), -1)
                            TagObs.SetObsType(GetStringValue(DataReader.Item(COL_OBSTYPE), Nothing, True))
                            TagObs.Location = GetStringValue(DataReader.Item(COL_LOCATION), Nothing)
                            TagObs.UserId = GetStringValue(DataReader.Item(COL_USERID), Nothing)
                            TagObs.LocationCode = GetStringValue(DataReader.Item(COL_LOCATIONCODE), Nothing)
                            TagObs.DefectCode = GetStringValue(DataReader.Item(COL_DEFECTCODE), Nothing)
                            TagObs.Comment = GetStringValue(DataReader.Item(COL_COMMENT), Nothing)
                            TagObs.GroupId = GetStringValue(DataReader.Item(COL_GROUPID), Nothing)
                            TagObs.ProviderBasedScrap = GetBooleanValue(DataReader.Item(COL_PROVIDERBASEDSCRAP), False)
                            TagObs.Code3 = GetStringValue(DataReader.Item(COL_CODE3), Nothing)
                            TagObs.Code4 = GetStringValue(DataReader.Item(COL_CODE4), Nothing)

                            RetVal = True
                        End If
                    Catch ex As Exception
                        AppLogger.LogMsg(LogLevel.ERROR, "Failed to read database record: {0}", ex)
                        RetVal = False
                    Finally
                        DataReader.Close()
                    End Try

                    If RetVal Then

                        Try
                            Dim Sql As String = String.Format(CMDTAGOBSGETOLDESTSUB, Identity)
                            DataReader = MyBase.ExecuteQuery(Sql)
                            ' The list is created before any detail rows are read, so after a
                            ' success SubCodes is an empty list rather than Nothing when no detail
                            ' rows exist.
                            TagObs.SubCodes = New List(Of RenleTro.CabineTRACK.CALVENEX.TagObservation.CALVENEXCodeFlag)
                            While DataReader.Read()
                                Dim CALVENEXSub As New RenleTro.CabineTRACK.CALVENEX.TagObservation.CALVENEXCodeFlag
                                CALVENEXSub.Code1 = GetStringValue(DataReader.Item(COL_CODE1), Nothing)
                                CALVENEXSub.Code2 = GetStringValue(DataReader.Item(COL_CODE2), Nothing)
                                CALVENEXSub.Flag1 = GetBooleanValue(DataReader.Item(COL_FLAG1), Nothing)
                                TagObs.SubCodes.Add(CALVENEXSub)
                            End While
                        Catch ex As Exception
                            AppLogger.LogMsg(LogLevel.ERROR, "Failed to read database record: {0}", ex)
                            ' Here TagObs has already been assigned, but the caller still gets
                            ' False.
                            RetVal = False
                        Finally
                            DataReader.Close()
                        End Try

                    End If
                End If
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERROR, "Failed to read database record: {0}", ex)
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' The result comes only from the main-row delete, which must remove exactly one row.
        ''' </summary>
        Public Function DeleteById(ByVal Identity As Integer) As Boolean
            Dim RetVal As Boolean
            Try
                Dim Sql As String = String.Format(CMDTAGOBSDELETE, AsValueString(Identity))
                RetVal = (MyBase.ExecuteNonQuery(Sql) = 1)

                Sql = String.Format(CMDTAGOBSDELETESUB, AsValueString(Identity))
                ' Detail rows are deleted whatever the first result was, and this row count is not
                ' checked, so removing zero rows is not a failure.
                MyBase.ExecuteNonQuery(Sql)
                Return RetVal
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERROR, "Failed to delete tag observation from database: id={0}", ex)
            End Try
            Return False
        End Function

    End Class


End Class
