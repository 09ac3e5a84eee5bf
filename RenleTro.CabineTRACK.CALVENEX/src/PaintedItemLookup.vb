' Keeps a local SQL Server Compact cache of host SQL Server tables and answers lookups from the
' host when possible, falling back to that cache. CheckCacheVersion compares a one-line version
' file with SchemaVersion. On a mismatch or a missing file it backs up and deletes the cache file,
' and CopyHostTable then recreates the file when it is missing and bulk-copies every table in the
' shared TableRegistry. Each public Lookup or Get method builds a host connection and calls a
' same-purpose helper; only if that returns False does it build a cache connection and call the
' same helper again. The result reports its source through RetrievedFromHost, and its age through
' LocalCopyTimestamp, which is the current time for host data and _bulkCopyTimeStamp for cached
' data.
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports System.IO
Imports RenleTro.Data.Misc
Imports RenleTro.Logger

Partial Public Class PaintedItemLookup

#Region "Embedded SQL"
    ''' <summary>
    ''' The SQL text is kept as constants in pairs per table: a CREATE TABLE statement and a SELECT
    ''' naming the table's columns, with column types and widths fixed here.
    ''' </summary>
    Private Const MasterTableSchema As String = "CREATE TABLE MasterTable ( [TYPE] [nchar](6) NOT NULL, [LocationID] [nchar](2) NOT NULL, [Code] [nchar](10) NOT NULL, [CodeData] [nchar](50) NOT NULL, [CodeData2] [nchar](50) NOT NULL )"
    Private Const MasterTableSelect As String = "SELECT [TYPE], [LocationID], [Code], [CodeData], [CodeData2] FROM MasterTable"
    Private Const MasterTableXRefSchema As String = "CREATE TABLE MasterTableXRef ( [GroupingType] [nchar](12) NOT NULL, [LocationID] [nchar](2) NOT NULL, [Code1] [nchar](10) NOT NULL, [Code2] [nchar](10) NOT NULL )"
    Private Const MasterTableXRefSelect As String = "SELECT [GroupingType], [LocationID], [Code1], [Code2] FROM MasterTableXRef"
    Private Const PaintedItemStructureSchema As String = "CREATE TABLE [PaintedItemStructure] ( [ComponentItemBase] nchar(13) NOT NULL, [ComponentItemDescription] nchar(30) NOT NULL, [ParentItemColor] nchar(5) NOT NULL, [ParentItemBase] nchar(13) NOT NULL, [ParentItemDescription] nchar(30) NOT NULL )"
    Private Const PaintedItemStructureSelect As String = "SELECT [ComponentItemBase], [ComponentItemDescription], [ParentItemColor], [ParentItemBase], [ParentItemDescription] FROM PaintedItemStructure"
    Private Const RFIDItemBaseSchema As String = "CREATE TABLE [RFIDItemBase] ( [ItemBase] nchar(13) NOT NULL, [Description] nchar(30) NOT NULL, [Length] numeric(6,3) NOT NULL, [Width] numeric(6,3) NOT NULL, [Thickness] numeric(6,3) NOT NULL, [Species] nchar(5) NOT NULL, [SpeciesCharacteristic] nchar(10) NOT NULL, [ExteriorColor] nchar(10) NOT NULL, [FinishingCharacteristic] nchar(10) NOT NULL, [Style] nchar(5) NOT NULL, [InsertProfile] nchar(5) NOT NULL, [InsertCharacteristic] nchar(10) NOT NULL, [InsertLength] numeric(6,3), [InsertWidth] numeric(6,3), [InsertThickness] numeric(6,3), [ProductGroup] nchar(20) NOT NULL, [SubType1] nchar(25) NULL, [PickLocation] nchar(11) NULL, [Department] nchar(6) NULL, [ModularLength] nchar(10) NULL, [ModularWidth] nchar(10) NULL, [ModularDetail] nchar(6) NULL, [SpecialCharacteristics] nchar(30) NULL, [InsertType] nchar(10) NULL, [InsideProfileHZ] nchar(5) NULL, [InsideProfileVT] nchar(5) NULL, [OutSideProfileHZ] nchar(5) NULL, [OutSideProfileVT] nchar(5) NULL, [SubType2] nchar(25) NULL, [ModularDetailCharacteristics] nvarchar(37) NULL )"
    Private Const RFIDItemBaseSelect As String = "SELECT [ItemBase],[Description],[Length],[Width],[Thickness],[Species],[SpeciesCharacteristic],[ExteriorColor],[FinishingCharacteristic],[Style],[InsertProfile],[InsertCharacteristic],[InsertLength],[InsertWidth],[InsertThickness],[ProductGroup],[SubType1],[PickLocation],[Department],[ModularLength],[ModularWidth],[ModularDetail],[SpecialCharacteristics],[InsertType],[InsideProfileHZ],[InsideProfileVT],[OutSideProfileHZ],[OutSideProfileVT],[SubType2] FROM [RFIDItemBase]"
    Private Const RFIDProcessCodeSchema As String = "CREATE TABLE [RFIDProcessCode] ( [ProductGroup] [nchar](30) Not NULL, [FinishingCharacteristic] [nchar](10) Not NULL, [ProcessCode] [int] Not NULL )"
    Private Const RFIDProcessCodeSelect As String = "SELECT [ProductGroup],[FinishingCharacteristic],[ProcessCode] FROM [RFIDProcessCode]"
    Private Const RFIDKronosBadgeNoSchema As String = "CREATE TABLE [RFIDKronosBadgeNo] ( [Badge_Number] [nchar](10) Not NULL, [Employee_Name] [nchar] (30) Not NULL, [Location] [nchar] (3) Not NULL )"
    Private Const RFIDKronosBadgeNoSelect As String = "SELECT [Badge_Number],[Employee_Name],[Location] FROM [RFIDKronosBadgeNo]"
    Private Const RFIDBadgeNoRightsSchema As String = "CREATE TABLE [RFIDBadgeNoRights] ( [Badge_Number] [nchar](10) Not NULL, [ReadLocation] [nchar] (10) Not NULL )"
    Private Const RFIDBadgeNoRightsSelect As String = "SELECT [Badge_Number],[ReadLocation] FROM [RFIDBadgeNoRights]"
    Private Const RFIDReadLocationSchema As String = "CREATE TABLE [RFIDReadLocation] ( [RFIDAntennaID] [int] Not NULL, [ReadLocation] [nchar](10) Not NULL, [TransactionStyle] [nchar](10) Not NULL, [PPHLocation] [nchar](10) Not NULL, [DefaultPalletID] [nchar](8) Not NULL, [AuditType] [nchar](10) Not NULL, [ItemLevel] [nchar](1) Not NULL, [TransactionMode] [nchar](1) Not NULL, [InventoryStatus] [nchar](10) Not NULL, [Active] [bit] Not NULL, [Description] [nchar](40) Not NULL, [PlantArea] [nchar](3) Not NULL, [PalletIDSuffix] [nchar](3) Not NULL, [RepairPriorityType] [nvarchar](5) NULL )"
    Private Const RFIDReadLocationSelect As String = "SELECT [RFIDAntennaID],[ReadLocation],[TransactionStyle],[PPHLocation],[DefaultPalletID],[AuditType],[ItemLevel],[TransactionMode],[InventoryStatus],[Active],[Description],[PlantArea],[PalletIDSuffix],[RepairPriorityType] FROM [RFIDReadLocation]"
#End Region


    Private Const HostCacheFileName As String = "HostCache.sdf"
    ''' <summary>
    ''' The first line of the version file is compared exactly with this value, so changing it (for
    ''' example to "1.9") makes the next CheckCacheVersion back up and delete the cache file.
    ''' </summary>
    Private Const SchemaVersion As String = "1.8"
    Private Const HostCacheVersionKey As String = "DBVersionHostCache"


    ''' <summary>
    ''' Shared by every instance; as a SortedList keyed by string, CopyHostTable walks its Values in
    ''' key order, not in registration order.
    ''' </summary>
    Private Shared TableRegistry As SortedList(Of String, SQLTableInfo)

    Private _hostConnectString As String
    ''' <summary>
    ''' While False, CopyHostTable calls CreateMissingTables before copying any table.
    ''' </summary>
    Private _databaseReady As Boolean
    ''' <summary>
    ''' Full path of the cache file; CheckCacheVersion creates its directory and may delete the
    ''' file, and CopyHostTable recreates it when absent.
    ''' </summary>
    Private _localDbPath As String
    ''' <summary>
    ''' Text file whose first line holds the schema version the cache file was built for; the backup
    ''' copy is written to this file's directory.
    ''' </summary>
    Private _versionFilePath As String
    Private _localHostDbConnectString As String
    ''' <summary>
    ''' Set after each table that copies successfully, so it holds the time of the latest successful
    ''' table copy in this instance. Until one succeeds it keeps the DateTime default,
    ''' DateTime.MinValue, and cache hits report that value.
    ''' </summary>
    Private _bulkCopyTimeStamp As DateTime

    ''' <summary>
    ''' Connection string used for every host query and as the source of the bulk copy.
    ''' </summary>
    Public Property CoreSqlConnectString() As String
        Get
            Return _hostConnectString
        End Get
        Set(ByVal v As String)
            ' Stores the result of SetSqlConnectTimeout(v, 2), not v itself, so the getter returns
            ' that processed string rather than the exact value assigned.
            _hostConnectString = SetSqlConnectTimeout(v, 2)
        End Set
    End Property

#Region "Constructor, etc."

    ''' <summary>
    ''' Makes sure the cache file matches SchemaVersion. It only deletes a stale file and rewrites
    ''' the version file; it does not create tables, so CopyHostTable must run afterwards to rebuild
    ''' the cache. Exceptions from the file operations are not caught and reach the caller.
    ''' </summary>
    Private Sub CheckCacheVersion()
        Dim DoCreateTable As Boolean = False
        Dim CurrentDBVersion As String = ""

        ' The cache file's directory must exist before the version file and the backup can be
        ' written, and before CopyHostTable can create the database file there.
        Dim FilePath As String = Path.GetDirectoryName(_localDbPath)
        If Not Directory.Exists(FilePath) Then
            Directory.CreateDirectory(FilePath)
        End If

        ' VB treats a Nothing string as empty in comparisons, so an empty version file (ReadLine
        ' returns Nothing) counts as a mismatch and causes recreation. The StreamReader detects
        ' the UTF-8 byte order mark written below, so the mark does not become part of the line.
        If File.Exists(_versionFilePath) Then
            Using sr As StreamReader = New StreamReader(_versionFilePath)
                CurrentDBVersion = sr.ReadLine
                If CurrentDBVersion <> SchemaVersion Then
                    DoCreateTable = True
                End If
            End Using
        Else
            ' The file does not exist. Create the DB
            CurrentDBVersion = "(nonexistent)"
            DoCreateTable = True
        End If

        If DoCreateTable Then
            AppLogger.LogMsgUncond(LogLevel.Information, "Recreating the localhost cache database file. Old version: ""{0}"" New version: ""{1}""", CurrentDBVersion, SchemaVersion)

            ' With an old version of "1.7" the backup is "HostCache-1.7.sdf.bak" next to the
            ' version file. Overwrite is allowed, so a later upgrade from the same version
            ' replaces the earlier backup.
            Dim BakDBName As String = Path.Combine(Path.GetDirectoryName(_versionFilePath), String.Format("HostCache-{0}.sdf.bak", CurrentDBVersion))
            If File.Exists(_localDbPath) Then
                File.Copy(_localDbPath, BakDBName, True)
            End If
            ' File.Delete does not throw when the file is absent, so this line also runs when
            ' there was nothing to back up.
            File.Delete(_localDbPath)

            ' The new version is written only after the copy and the delete. If either of them
            ' throws, the version file keeps its old value and the next check tries again.
            Using sw As StreamWriter = New StreamWriter(_versionFilePath, False, System.Text.Encoding.UTF8)
                sw.WriteLine(SchemaVersion)
            End Using

            AppLogger.LogMsgUncond(LogLevel.Information, "Recreating localhost cache file complete. Old version: ""{0}"" New version: ""{1}""", CurrentDBVersion, SchemaVersion)
        End If
    End Sub

#End Region

#Region "Host table copy"

    ''' <summary>
    ''' Refreshes every registered cache table from the host, table by table. It returns False when
    ''' a table fails to copy or an exception escapes the loop.
    ''' </summary>
    Public Function CopyHostTable() As Boolean
        ' TableResult is initialised to True and is combined into AllTablesCopied on each success.
        Dim TableResult As Boolean = True
        ' Starts True and is cleared by any table that fails; the loop still continues, so one bad
        ' table does not stop the others from being refreshed.
        Dim AllTablesCopied As Boolean = True

        ' Runs outside the Try, so a failure to create the file propagates to the caller instead
        ' of producing a False return.
        If Not File.Exists(_localDbPath) Then
            CreateDatabaseFile(_localDbPath, _localHostDbConnectString)
        End If

        Try
            ' The same two connection objects are passed to BulkCopyTable for every table in the
            ' loop.
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If Not _databaseReady Then
                CreateMissingTables()
            End If

            Dim StartTime As DateTime = DateTime.Now
            Dim TotalElapsed As TimeSpan
            ' Each registered table is copied on its own and timed; the arguments 60 and 1000 are
            ' passed through to BulkCopyTable unchanged.
            For Each TableInfo As SQLTableInfo In TableRegistry.Values
                Dim TableStartTime As DateTime = DateTime.Now
                Dim Copied As Boolean = BulkCopyTable(HostSqlConnection, TableInfo.SelectStatement, LocalSqlConnection, TableInfo.TableName, 60, 1000)
                Dim TableElapsed As TimeSpan = DateTime.Now - TableStartTime
                AppLogger.LogMsg(LogLevel.Information, "Bulk copy of table ""{0}"" {1}. Elapsed: {2}", TableInfo.TableName, If(Copied, "succeeded", "FAILED"), TableElapsed)
                If Not Copied Then
                    AppLogger.LogMsg(LogLevel.Warning, "Unable to copy host table ""{0}"" to the localhost cache.", TableInfo.TableName)
                    AllTablesCopied = False
                Else
                    ' Updated per table, not once per run. After a partial failure it therefore
                    ' reflects the last table that did copy, and cached lookups report that time
                    ' even though some tables may be stale.
                    _bulkCopyTimeStamp = DateTime.Now
                    AllTablesCopied = AllTablesCopied And TableResult
                End If
            Next
            TotalElapsed = DateTime.Now - StartTime
            AppLogger.LogMsg(LogLevel.Information, "Copy of host tables to the localhost cache complete. Elapsed: {0}", TotalElapsed)
            ' True only if every table copied. An exception anywhere in the loop skips this return
            ' and falls through to the Catch and the final False.
            Return AllTablesCopied

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.CopyHostTable(): {0}", ex)
        End Try

        Return False
    End Function

#End Region

#Region "User lookup"

    ''' <summary>
    ''' Host-first lookup of a badge number. If TryLoadCalvenexUser succeeds on the host, the user
    ''' comes from there with the current time; otherwise the same helper is called against the
    ''' cache. An exception from either call goes straight to the Catch, so no further source is
    ''' tried. On failure LocalCopyTimestamp becomes DateTime.MinValue and RetrievedFromHost keeps
    ''' its incoming value.
    ''' </summary>
    Public Function LookupUser(ByVal BadgeNumber As String, ByRef User As CALVENEXUser, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            If TryLoadCalvenexUser(HostSqlConnection, BadgeNumber, User) Then
                RetrievedFromHost = True
                ' Host data is reported as current as of this call.
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            ' Reached only when the host call returned False without throwing.
            If TryLoadCalvenexUser(LocalSqlConnection, BadgeNumber, User) Then
                RetrievedFromHost = False
                ' Cached data is dated by the last successful bulk copy in this instance, not by
                ' when the row was actually copied.
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.LookupUser(): {0}", ex)
        End Try

        LocalCopyTimestamp = Nothing
        Return False
    End Function


    ''' <summary>
    ''' Calls a private overload of the same name that takes a connection and has one fewer
    ''' argument; VB picks it by the parameter list, not this public method.
    ''' </summary>
    Public Function LookupPalletIDSuffix(ByVal ReadLocation As String, ByRef PalletIDSuffix As String, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            ' Same host-then-cache order as LookupUser, with the same outputs on success and
            ' failure.
            If LookupPalletIDSuffix(HostSqlConnection, ReadLocation, PalletIDSuffix) Then
                RetrievedFromHost = True
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If LookupPalletIDSuffix(LocalSqlConnection, ReadLocation, PalletIDSuffix) Then
                RetrievedFromHost = False
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.LookupUser(): {0}", ex)
        End Try

        LocalCopyTimestamp = Nothing
        Return False

    End Function


    ''' <summary>
    ''' Uses the three-argument TryLoadItem, which returns only the item record, first on the host
    ''' and then on the cache.
    ''' </summary>
    Public Function LookupRFIDItemBase(ByVal ItemBase As String, ByRef RFIDItemBase As RFIDItemBaseRecord, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            If TryLoadItem(HostSqlConnection, ItemBase, RFIDItemBase) Then
                RetrievedFromHost = True
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If TryLoadItem(LocalSqlConnection, ItemBase, RFIDItemBase) Then
                RetrievedFromHost = False
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.LookupUser(): {0}", ex)
        End Try

        LocalCopyTimestamp = Nothing
        Return False

    End Function


    ''' <summary>
    ''' Uses the four-argument TryLoadItem overload, which also fills ProcessCode. When both sources
    ''' fail, only False is returned; LocalCopyTimestamp and the other ByRef outputs keep whatever
    ''' the caller or the helpers left in them.
    ''' </summary>
    Public Function LookupRFIDItemBasePlusProcCode(ByVal ItemBase As String, ByRef RFIDItemBase As RFIDItemBaseRecord, ByRef ProcessCode As Byte, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            If TryLoadItem(HostSqlConnection, ItemBase, RFIDItemBase, ProcessCode) Then
                RetrievedFromHost = True
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If TryLoadItem(LocalSqlConnection, ItemBase, RFIDItemBase, ProcessCode) Then
                RetrievedFromHost = False
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.LookupRFIDItemBasePlusProcCode(): {0}", ex)
        End Try

        Return False

    End Function


    ''' <summary>
    ''' LoadRfidItem fills the record, ProcessCode and ZAxis in one call per source. When both
    ''' sources fail, the ByRef outputs are not reset here.
    ''' </summary>
    Public Function LookupRFIDItemBasePlusProcCodeZAxis(ByVal ItemBase As String, ByRef RFIDItemBase As RFIDItemBaseRecord, ByRef ProcessCode As Byte, ByRef ZAxis As Decimal, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            If LoadRfidItem(HostSqlConnection, ItemBase, RFIDItemBase, ProcessCode, ZAxis) Then
                RetrievedFromHost = True
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If LoadRfidItem(LocalSqlConnection, ItemBase, RFIDItemBase, ProcessCode, ZAxis) Then
                RetrievedFromHost = False
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.LookupRFIDItemBasePlusProcCodeZAxis(): {0}", ex)
        End Try

        Return False

    End Function


    ''' <summary>
    ''' Only the process code is fetched through LoadItemStatus, without returning the item record;
    ''' it follows the usual host-then-cache order.
    ''' </summary>
    Public Function LookupProcessCodeFromItemBase(ByVal ItemBase As String, ByRef ProcessCode As Byte, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            If LoadItemStatus(HostSqlConnection, ItemBase, ProcessCode) Then
                RetrievedFromHost = True
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If LoadItemStatus(LocalSqlConnection, ItemBase, ProcessCode) Then
                RetrievedFromHost = False
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.LookupProcessCodeFromItemBase(): {0}", ex)
        End Try

        LocalCopyTimestamp = Nothing
        Return False

    End Function


    ''' <summary>
    ''' Fills ItemBaseList through TryLoadItemRecords. The list is passed ByRef, so the helper may
    ''' replace the caller's list as well as fill it.
    ''' </summary>
    Public Function GetRFIDItemBases(ByRef ItemBaseList As List(Of RFIDItemBaseRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            If TryLoadItemRecords(HostSqlConnection, ItemBaseList) Then
                RetrievedFromHost = True
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If TryLoadItemRecords(LocalSqlConnection, ItemBaseList) Then
                RetrievedFromHost = False
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.GetRFIDItemBases(): {0}", ex)
        End Try

        LocalCopyTimestamp = Nothing
        Return False

    End Function


    ''' <summary>
    ''' Matches on both the component and the parent item base through LoadPaintedItemByParent,
    ''' trying the host and then the cache.
    ''' </summary>
    Public Function LookupPaintedItemRecord(ByVal ComponentItemBase As String, ByVal ParentItemBase As String, ByRef PaintedItemRec As PaintedItemRecord, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            If LoadPaintedItemByParent(HostSqlConnection, ComponentItemBase, ParentItemBase, PaintedItemRec) Then
                RetrievedFromHost = True
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If LoadPaintedItemByParent(LocalSqlConnection, ComponentItemBase, ParentItemBase, PaintedItemRec) Then
                RetrievedFromHost = False
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.LookupPaintedItemRecord(): {0}", ex)
        End Try

        LocalCopyTimestamp = Nothing
        Return False

    End Function


    ''' <summary>
    ''' Matches on the component item base alone through LoadPaintedItem; which row comes back when
    ''' several share a component is decided by that helper.
    ''' </summary>
    Public Function LookupComponentItemBase(ByVal ComponentItemBase As String, ByRef PaintedItemRec As PaintedItemRecord, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            If LoadPaintedItem(HostSqlConnection, ComponentItemBase, PaintedItemRec) Then
                RetrievedFromHost = True
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If LoadPaintedItem(LocalSqlConnection, ComponentItemBase, PaintedItemRec) Then
                RetrievedFromHost = False
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.LookupComponentItemBase(): {0}", ex)
        End Try

        LocalCopyTimestamp = Nothing
        Return False

    End Function


    ''' <summary>
    ''' The list of parent item colors comes from LoadParentItemColors; any removal of duplicates
    ''' happens in that helper, not here.
    ''' </summary>
    Public Function GetUniqueParentItemColors(ByRef ParentItemColorList As List(Of String), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            If LoadParentItemColors(HostSqlConnection, ParentItemColorList) Then
                RetrievedFromHost = True
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If LoadParentItemColors(LocalSqlConnection, ParentItemColorList) Then
                RetrievedFromHost = False
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.GetUniqueParentItemColors(): {0}", ex)
        End Try

        LocalCopyTimestamp = Nothing
        Return False

    End Function


    ''' <summary>
    ''' Filters painted items by ParentItemColor through GetPaintedItems2, which takes a connection
    ''' and is tried on the host first, then on the cache.
    ''' </summary>
    Public Function GetPaintedItems(ByVal ParentItemColor As String, ByRef PaintedItemList As List(Of PaintedItemRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            If GetPaintedItems2(HostSqlConnection, ParentItemColor, PaintedItemList) Then
                RetrievedFromHost = True
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If GetPaintedItems2(LocalSqlConnection, ParentItemColor, PaintedItemList) Then
                RetrievedFromHost = False
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.GetPaintedItems(): {0}", ex)
        End Try

        LocalCopyTimestamp = Nothing
        Return False

    End Function


    ''' <summary>
    ''' Fills a list of FinishPaintedItemRecord for one parent color through GetFinishPaintedItems,
    ''' with the same host-then-cache fallback and the same timestamp rules as the other lookups.
    ''' </summary>
    Public Function GetFinishPaintedItemColorByParent(ByVal ParentItemColor As String, ByRef FinishPaintedItemList As List(Of FinishPaintedItemRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean

        Try
            Dim HostSqlConnection As System.Data.SqlClient.SqlConnection = New System.Data.SqlClient.SqlConnection(_hostConnectString)
            If GetFinishPaintedItems(HostSqlConnection, ParentItemColor, FinishPaintedItemList) Then
                RetrievedFromHost = True
                LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim LocalSqlConnection As System.Data.SqlServerCe.SqlCeConnection = New System.Data.SqlServerCe.SqlCeConnection(_localHostDbConnectString)
            If GetFinishPaintedItems(LocalSqlConnection, ParentItemColor, FinishPaintedItemList) Then
                RetrievedFromHost = False
                LocalCopyTimestamp = _bulkCopyTimeStamp
                Return True
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Error, "EXCEPTION in Paint.GetFinishPaintedItemColorByParent(): {0}", ex)
        End Try

        LocalCopyTimestamp = Nothing
        Return False

    End Function
#End Region

End Class
