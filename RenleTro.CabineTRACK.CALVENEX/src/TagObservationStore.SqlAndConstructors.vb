Imports System.IO
Imports System.Threading

Partial Public Class TagObservationStore

    ''' <summary>
    ''' These names match the TagObservationLog and TagObservationLogDetail columns; the last two
    ''' match INFORMATION_SCHEMA result columns.
    ''' </summary>
    Private Const COL_TIMESTAMP As String = "Timestamp"
    Private Const COL_TAGID As String = "TagId"
    Private Const COL_STATIONNAME As String = "StationName"
    Private Const COL_READERID As String = "ReaderId"
    Private Const COL_ANTENNA As String = "Antenna"
    Private Const COL_OBSTYPE As String = "ObsType"
    Private Const COL_LOCATION As String = "Location"
    Private Const COL_USERID As String = "UserId"
    Private Const COL_LOCATIONCODE As String = "LocationCode"
    Private Const COL_DEFECTCODE As String = "DefectCode"
    Private Const COL_COMMENT As String = "Comment"
    Private Const COL_GROUPID As String = "GroupId"
    Private Const COL_PROVIDERBASEDSCRAP As String = "ProviderBasedScrap"
    Private Const COL_CODE3 As String = "Code3"
    Private Const COL_CODE4 As String = "Code4"
    Private Const COL_IDENTKEY As String = "IdentKey"
    Private Const COL_CODE1 As String = "Code1"
    Private Const COL_CODE2 As String = "Code2"
    Private Const COL_FLAG1 As String = "Flag1"
    Private Const COL_TABLE_NAME As String = "TABLE_NAME"
    Private Const COL_COLUMN_NAME As String = "COLUMN_NAME"

    ''' <summary>
    ''' These queries read the database's own schema. For a table and column pair, the COUNT(*)
    ''' query returns 0 when the column is absent and 1 when it exists.
    ''' </summary>
    Private Const SCHEMA_SQL_TABLES As String = "SELECT TABLE_NAME FROM INFORMATION_SCHEMA.TABLES"
    ''' <summary>{0} the table name as a SQL literal.</summary>
    Private Const SCHEMA_SQL_COLUMNS_OF_TABLE As String = "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = {0}"
    ''' <summary>{0} the table name, {1} the column name, as SQL literals.</summary>
    Private Const SCHEMA_SQL_COLUMN_OF_TABLE As String = "SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = {0} AND COLUMN_NAME = {1}"

    ''' <summary>
    ''' This counts only the main log rows; detail rows are stored separately.
    ''' </summary>
    Private Const COUNTTAGOBSCOUNT As String = "SELECT COUNT(*) FROM TagObservationLog"
    ''' <summary>{0} to {14}: the values as SQL literals, in the column order of the CREATE.</summary>
    Private Const CMDTAGOBSINSERT As String =
        "INSERT INTO TagObservationLog (Timestamp, TagId, StationName, ReaderId, Antenna, ObsType, Location, UserId, " &
        "LocationCode, DefectCode, Comment, GroupId, ProviderBasedScrap, Code3, Code4) " &
        "VALUES ({0}, {1}, {2}, {3}, {4}, {5}, {6}, {7}, {8}, {9}, {10}, {11}, {12}, {13}, {14})"
    ''' <summary>
    ''' {0} is the IdentKey of the parent TagObservationLog row, so the parent must be inserted
    ''' first to have a key to pass.
    ''' </summary>
    Private Const CMDTAGOBSSUBCODEINSERT As String = "INSERT INTO TagObservationLogDetail (IdentKey, Code1, Code2, Flag1) VALUES ({0}, {1}, {2}, {3})"
    ''' <summary>Oldest first: the first row read is the oldest observation.</summary>
    Private Const CMDTAGOBSGETOLDEST As String = "SELECT * FROM TagObservationLog ORDER BY IdentKey"
    ''' <summary>
    ''' The detail rows for one observation are fetched by the IdentKey of the log row read just
    ''' before.
    ''' </summary>
    Private Const CMDTAGOBSGETOLDESTSUB As String = "SELECT * FROM TagObservationLogDetail WHERE IdentKey = {0}"
    ''' <summary>
    ''' This delete and the detail delete below take the same IdentKey, so one observation is
    ''' removed from both tables.
    ''' </summary>
    Private Const CMDTAGOBSDELETE As String = "DELETE FROM TagObservationLog WHERE IdentKey = {0}"
    Private Const CMDTAGOBSDELETESUB As String = "DELETE FROM TagObservationLogDetail WHERE IdentKey = {0}"

    ''' <summary>The copy of a database of another version: {0} that version.</summary>
    Private Const CALVENEX_DBFILE_OLDVERSION_TEMPLATE As String = "TagObservationStoreCALVENEX-{0}.sdf.bak"
    ''' <summary>
    ''' HH is the 24-hour clock and fff gives three millisecond digits, so 2:05:07.3 PM formats as
    ''' 14:05:07.300.
    ''' </summary>
    Private Const SQLCE_DATETIME_FORMAT As String = "yyyy-MM-dd HH:mm:ss.fff"

    ''' <summary>
    ''' The shared constructor runs once, before the type is first used, so every instance sees the
    ''' same schema list. A SortedList keeps its keys in order, and adding a duplicate key throws.
    ''' </summary>
    Shared Sub New()
        AppTableSchema = New SortedList(Of String, TABLE_SCHEMA)
        ' New List copies the column names, so changing ColumnNames later leaves the source
        ' collection as it was.
        AppTableSchema.Add("TagObservationLog", New TABLE_SCHEMA("TagObservationLog", CALVENEX_CREATE_TAGOBSERVATIONLOG) With {
                           .ColumnNames = New List(Of String)(CALVENEX_TABLE_TAGOBSERVATIONLOG_SCHEMA)})
        ' The detail table also gets a list holding one extra SQL statement; the main table is
        ' created without one.
        AppTableSchema.Add("TagObservationLogDetail", New TABLE_SCHEMA("TagObservationLogDetail", CALVENEX_CREATE_TAGOBSERVATIONLOGDETAIL,
                           New List(Of String) From {CALVENEX_FK_TAGOBSERVATIONLOGDETAIL_TAGOBSERVATIONLOG}) With {
                           .ColumnNames = New List(Of String)(CALVENEX_TABLE_TAGOBSERVATIONLOGDETAIL_SCHEMA)})
    End Sub

    ''' <summary>
    ''' The store lives in DataDirectory: TagObservationStoreCALVENEX.sdf and its version file.
    ''' </summary>
    Public Sub New(ByVal DataDirectory As String)
        ' Only the paths are built here; nothing checks that DataDirectory exists.
        DBFilename = Path.Combine(DataDirectory, CALVENEX_DBFILE)
        DBFileVersionFile = Path.Combine(DataDirectory, KEY_DBVERSION & ".txt")
        ConnectionString = "Data Source=" & DBFilename
        dbMgr = New DBManager()
        ' The event starts unsignalled, so a wait on it blocks until something calls Set.
        waitTagsAvailable = New ManualResetEvent(False)
    End Sub

End Class
