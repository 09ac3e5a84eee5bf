Imports System.IO

Partial Public Class PaintedItemLookup

    ''' <summary>
    ''' Column names the loaders read; the queries in My.Resources name their columns so.
    ''' </summary>
    Private Const MI_ITEM_BASE As String = "ComponentItemBase"
    Private Const MI_ITEM_DESCRIPTION As String = "ComponentItemDescription"
    Private Const MI_PROCESS_CODE As String = "ComponentItemProcessCode"
    Private Const MI_ITEM_LENGTH As String = "Length"
    Private Const MI_ITEM_WIDTH As String = "Width"
    Private Const AI_ITEM_COLOR As String = "ParentItemColor"
    Private Const AI_ITEM_BASE As String = "ParentItemBase"
    Private Const AI_ITEM_TITLE As String = "ParentItemDescription"
    Private Const AI_PROCESS_CODE As String = "ParentItemProcessCode"
    Private Const MI_TYPE As String = "TYPE"
    Private Const MI_LOCATIONID As String = "LocationID"
    Private Const MI_CODE As String = "Code"
    Private Const MI_CODE_DATA As String = "CodeData"
    Private Const MI_CODE_DATA2 As String = "CodeData2"

    Private NotInheritable Class IIChar
        Public Const II_PRODLN As String = "Style"
    End Class
    Private NotInheritable Class MIChar
        Public Const MI_GRUP2_1 As String = "ProductGroup"
    End Class
    Private NotInheritable Class OTChar
        Public Const OT_DETAIL_CHARACTERISTICS As String = "ModularDetailCharacteristics"
    End Class

    ''' <summary>
    ''' WHERE fragments for GetListOfMasterItemsFromDB, one per master table record type.
    ''' </summary>
    Private Const cszRecordType_COLOR As String = "WHERE RTRIM([TYPE]) = 'COLOR'"
    Private Const cszRecordType_GLZCLR As String = "WHERE RTRIM([TYPE]) = 'GLZCLR'"
    Private Const cszRecordType_WW2GLZ As String = "WHERE RTRIM([TYPE]) = 'WW2GLZ'"
    Private Const cszRecordType_SPCCHRCLR As String = "WHERE RTRIM([TYPE]) = 'SPCCHR'"
    Private Const cszRecordType_ANTCFG As String = "WHERE RTRIM([TYPE]) = 'ANTCFG'"

    ''' <summary>
    ''' One item base record and, as ParentItemNR, the process code of its product group and
    ''' finishing characteristic. {0} is the item base as a SQL literal.
    ''' </summary>
    Private Const sqlLookForPaintedItemData As String =
        "SELECT i.*, pc.ProcessCode AS ParentItemNR FROM RFIDItemBase i LEFT JOIN RFIDProcessCode pc " &
        "ON RTRIM(pc.ProductGroup) = RTRIM(i.ProductGroup) AND RTRIM(pc.FinishingCharacteristic) = RTRIM(i.FinishingCharacteristic) " &
        "WHERE RTRIM(i.ItemBase) = {0}"

    ' The users as TryLoadCalvenexUser reads them (host or cache), found by full read location.
    Private Const tblCALVENEXUserSchema As String = "CREATE TABLE [tblCALVENEXUser] ( [badgenumber] [nchar](10) NOT NULL, [employeename] [nchar](30) NOT NULL, [readlocation] [nchar](10) NULL, [fullreadlocation] [nchar](10) NOT NULL )"
    Private Const tblCALVENEXUserSelect As String = "SELECT [badgenumber],[employeename],[readlocation],[fullreadlocation] FROM [tblCALVENEXUser]"
    ' The item and painted-item tables as the lookups in PaintedItemLookup.RfidTagTables read them (host or cache).
    Private Const tbl_rfid_item_baseSchema As String = "CREATE TABLE [tbl_rfid_item_base] ( [rfid_tag] nchar(13) NOT NULL, [item_base] nchar(13) NOT NULL, [status] int NULL, [conversion_factor] numeric(6,3) NULL )"
    Private Const tbl_rfid_item_baseSelect As String = "SELECT [rfid_tag],[item_base],[status],[conversion_factor] FROM [tbl_rfid_item_base]"
    Private Const tbl_painted_item_lookupSchema As String = "CREATE TABLE [tbl_painted_item_lookup] ( [rfid_tag] nchar(13) NOT NULL, [component_item_base] nchar(13) NOT NULL, [component_item_description] nchar(30) NULL, [parent_item_color] nchar(5) NULL, [parent_item_base] nchar(13) NOT NULL, [parent_item_description] nchar(30) NULL )"
    Private Const tbl_painted_item_lookupSelect As String = "SELECT [rfid_tag],[component_item_base],[component_item_description],[parent_item_color],[parent_item_base],[parent_item_description] FROM [tbl_painted_item_lookup]"

    ''' <summary>
    ''' The registry of cache tables, each with its CREATE and its host SELECT.
    ''' </summary>
    Shared Sub New()
        TableRegistry = New SortedList(Of String, SQLTableInfo)
        For Each Info As SQLTableInfo In {
            New SQLTableInfo("MasterTable", MasterTableSchema, MasterTableSelect),
            New SQLTableInfo("MasterTableXRef", MasterTableXRefSchema, MasterTableXRefSelect),
            New SQLTableInfo("PaintedItemStructure", PaintedItemStructureSchema, PaintedItemStructureSelect),
            New SQLTableInfo("RFIDItemBase", RFIDItemBaseSchema, RFIDItemBaseSelect),
            New SQLTableInfo("RFIDProcessCode", RFIDProcessCodeSchema, RFIDProcessCodeSelect),
            New SQLTableInfo("RFIDKronosBadgeNo", RFIDKronosBadgeNoSchema, RFIDKronosBadgeNoSelect),
            New SQLTableInfo("RFIDBadgeNoRights", RFIDBadgeNoRightsSchema, RFIDBadgeNoRightsSelect),
            New SQLTableInfo("RFIDReadLocation", RFIDReadLocationSchema, RFIDReadLocationSelect),
            New SQLTableInfo("tblCALVENEXUser", tblCALVENEXUserSchema, tblCALVENEXUserSelect),
            New SQLTableInfo("tbl_rfid_item_base", tbl_rfid_item_baseSchema, tbl_rfid_item_baseSelect),
            New SQLTableInfo("tbl_painted_item_lookup", tbl_painted_item_lookupSchema, tbl_painted_item_lookupSelect)}
            TableRegistry.Add(Info.TableName, Info)
        Next
    End Sub

    ''' <summary>
    ''' Host connection string, and the folder of the local cache (HostCache.sdf and its version
    ''' file). A cache of another schema version is set aside here.
    ''' </summary>
    Public Sub New(ByVal DBConnectString As String, ByVal DataDirectory As String)
        Me.CoreSqlConnectString = DBConnectString
        _localDbPath = Path.Combine(DataDirectory, HostCacheFileName)
        _versionFilePath = Path.Combine(DataDirectory, HostCacheVersionKey & ".txt")
        _localHostDbConnectString = "Data Source=" & _localDbPath
        CheckCacheVersion()
    End Sub

End Class
