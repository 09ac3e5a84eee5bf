' Each public lookup here fills a ByRef result with item, colour, pallet or master-list records,
' trying the host SQL Server database first and the local SQL Server Compact database second. The
' work is handed to a loader helper that takes the connection, and the first attempt that returns
' True decides the outputs. When the host answers, RetrievedFromHost is True and
' LocalCopyTimestamp is the current time. When the local database answers, RetrievedFromHost is
' False and the timestamp comes from _bulkCopyTimeStamp. When both attempts fail, the method
' returns False with DateTime.MinValue. The last two methods skip the fallback and run one
' hand-built query on a connection the caller supplies.
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.Data.SqlServerCe
Imports RenleTro.Data
Imports RenleTro.Logger

Partial Public Class PaintedItemLookup

#Region " Public API"
    ''' <summary>
    ''' Return list of GlazeItemRecords
    ''' retrieved from the tblMasterItemList with given ParentItemColor
    ''' </summary>
    Public Function GetGlazeItems(ByVal ParentItemColor As String, ByRef GlazedItemList As List(Of GlazeItemRecord), _
                                                                    ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        ' The host and local attempts share one Try, so an exception from the host attempt jumps
        ' straight to the Catch and the local database is never tried; the local copy is used only
        ' when the host helper returns False without throwing.
        Try
            Dim cnHost As New SqlConnection(Me._hostConnectString)
            If LoadGlazeItems(cnHost, ParentItemColor, GlazedItemList) = True Then
                ' A host hit is live data, so the timestamp is the moment of the call and not a
                ' stored copy time.
                RetrievedFromHost = True : LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            ' The same ParentItemColor and the same GlazedItemList reference go to the local
            ' attempt, so the loader's overload for the Compact connection fills the caller's
            ' list.
            Dim cnLocal As New SqlCeConnection(Me._localHostDbConnectString)
            If LoadGlazeItems(cnLocal, ParentItemColor, GlazedItemList) = True Then
                ' The stored _bulkCopyTimeStamp is reported instead of the current time, so a
                ' caller can show the age of the data it got from the local copy.
                RetrievedFromHost = False : LocalCopyTimestamp = Me._bulkCopyTimeStamp : Return True
            End If
        Catch ex As Exception
            ' The exception is logged and swallowed, so the caller sees only the False return
            ' below and never the exception itself.
            AppLogger.LogMsg(LogLevel.ERR, "GetGlazeItems2() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        ' On failure only LocalCopyTimestamp is reset; RetrievedFromHost keeps whatever value the
        ' caller passed in, so callers should check the return value before reading it.
        LocalCopyTimestamp = DateTime.MinValue : Return False
    End Function

    ''' <summary>
    ''' Return PaintedItemRecord retrieved from the tblMasterItemList with matching componentItem and parentitemcolor
    ''' </summary>
    Public Function GetPaintedItemByComponentItemAndParentItemColor(ByVal ComponentItem As String, ByVal ParentItemColor As String, _
                                                                    ByRef PaintedItem As PaintedItemRecord, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        ' The same host-then-local order as GetGlazeItems, but the helper returns a single
        ' PaintedItemRecord matched on both ComponentItem and ParentItemColor.
        Try
            Dim cnHost As New SqlConnection(Me._hostConnectString)
            If FindPaintedItem(cnHost, ComponentItem, ParentItemColor, PaintedItem) = True Then
                ' A True return needs both keys to match on the host; a host miss falls through to
                ' the local database with the same two keys.
                RetrievedFromHost = True : LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim cnLocal As New SqlCeConnection(Me._localHostDbConnectString)
            If FindPaintedItem(cnLocal, ComponentItem, ParentItemColor, PaintedItem) = True Then
                RetrievedFromHost = False : LocalCopyTimestamp = Me._bulkCopyTimeStamp : Return True
            End If
        Catch ex As Exception
            ' Reached only through an exception; a plain miss in both databases skips the log and
            ' just returns False.
            AppLogger.LogMsg(LogLevel.ERR, "GetPaintedItemByComponentItemAndParentItemColor2() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        LocalCopyTimestamp = DateTime.MinValue : Return False
    End Function

    ''' <summary>
    ''' Return list of MasterItemRecords
    ''' retrieved from the tblMasterItemList with (recordtype=COLOR)
    ''' </summary>
    Public Function GetColorsFromMasterTable(ByRef MasterColorList As List(Of MasterItemRecord), _
                                             ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        ' The COLOR, GLZCLR, WW2GLZ, SPCCHRCLR and ANTCFG lookups differ only in the record-type
        ' constant handed to RunMasterItemQuery, so a change to the fallback flow has to be made
        ' in each of them.
        Try
            Dim cnHost As New SqlConnection(Me._hostConnectString)
            ' cszRecordType_COLOR picks which master-list rows RunMasterItemQuery returns into
            ' MasterColorList.
            If RunMasterItemQuery(cnHost, cszRecordType_COLOR, MasterColorList) = True Then
                RetrievedFromHost = True : LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim cnLocal As New SqlCeConnection(Me._localHostDbConnectString)
            If RunMasterItemQuery(cnLocal, cszRecordType_COLOR, MasterColorList) = True Then
                RetrievedFromHost = False : LocalCopyTimestamp = Me._bulkCopyTimeStamp : Return True
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "GetColorsFromMasterTable2() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        LocalCopyTimestamp = DateTime.MinValue : Return False
    End Function
    ''' <summary>
    ''' Return list of MasterItemRecords
    ''' retrieved from the tblMasterItemList with (recordtype=GLZCLR)
    ''' </summary>
    Public Function GetGlazeColorsFromMasterTable(ByRef MasterGlazeColorList As List(Of MasterItemRecord), _
                                                  ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        Try
            Dim cnHost As New SqlConnection(Me._hostConnectString)
            ' The same flow as the colour lookup, filtered by cszRecordType_GLZCLR.
            If RunMasterItemQuery(cnHost, cszRecordType_GLZCLR, MasterGlazeColorList) = True Then
                RetrievedFromHost = True : LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim cnLocal As New SqlCeConnection(Me._localHostDbConnectString)

            If RunMasterItemQuery(cnLocal, cszRecordType_GLZCLR, MasterGlazeColorList) = True Then
                RetrievedFromHost = False : LocalCopyTimestamp = Me._bulkCopyTimeStamp : Return True
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "GetGlazeColorsFromMasterTable2() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        LocalCopyTimestamp = DateTime.MinValue : Return False
    End Function
    ''' <summary>
    ''' Return list of MasterItemRecords
    ''' retrieved from the tblMasterItemList with the WW2GLZ record type
    ''' </summary>
    Public Function GetWW2GLZColorsFromMasterTable(ByRef MasterGlazeColorList As List(Of MasterItemRecord), _
                                                   ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        Try
            Dim cnHost As New SqlConnection(Me._hostConnectString)
            ' The caller's list parameter is named MasterGlazeColorList here, but it receives rows
            ' of the WW2GLZ record type.
            If RunMasterItemQuery(cnHost, cszRecordType_WW2GLZ, MasterGlazeColorList) = True Then
                RetrievedFromHost = True : LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim cnLocal As New SqlCeConnection(Me._localHostDbConnectString)

            If RunMasterItemQuery(cnLocal, cszRecordType_WW2GLZ, MasterGlazeColorList) = True Then
                RetrievedFromHost = False : LocalCopyTimestamp = Me._bulkCopyTimeStamp : Return True
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "GetWW2GLZColorsFromMasterTable2() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        LocalCopyTimestamp = DateTime.MinValue : Return False
    End Function

    ''' <summary>
    ''' Return list of MasterItemRecords
    ''' retrieved from the tblMasterItemList with (recordtype=SPCCHRCLR)
    ''' </summary>
    Public Function GetSPCCHRColorsFromMasterTable(ByRef MasterSPCCHRColorList As List(Of MasterItemRecord), _
                                                           ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        Try
            Dim cnHost As New SqlConnection(Me._hostConnectString)
            ' SPCCHRCLR rows go into MasterSPCCHRColorList through the same host-first,
            ' local-second sequence.
            If RunMasterItemQuery(cnHost, cszRecordType_SPCCHRCLR, MasterSPCCHRColorList) = True Then
                RetrievedFromHost = True : LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim cnLocal As New SqlCeConnection(Me._localHostDbConnectString)
            If RunMasterItemQuery(cnLocal, cszRecordType_SPCCHRCLR, MasterSPCCHRColorList) = True Then
                RetrievedFromHost = False : LocalCopyTimestamp = Me._bulkCopyTimeStamp : Return True
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "GetSPCCHRColorsFromMasterTable() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        LocalCopyTimestamp = DateTime.MinValue : Return False
    End Function

    ''' <summary>
    ''' Return list of MasterItemRecords
    ''' retrieved from the tblMasterItemList with (recordtype=ANTCFG)
    ''' </summary>
    Public Function GetANTCFGFromMasterTable(ByRef MasterANTCFGList As List(Of MasterItemRecord), _
                                                     ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        Try
            Dim cnHost As New SqlConnection(Me._hostConnectString)
            ' ANTCFG rows are read the same way; only the constant and the log text differ from
            ' the other record-type lookups.
            If RunMasterItemQuery(cnHost, cszRecordType_ANTCFG, MasterANTCFGList) = True Then
                RetrievedFromHost = True : LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim cnLocal As New SqlCeConnection(Me._localHostDbConnectString)
            If RunMasterItemQuery(cnLocal, cszRecordType_ANTCFG, MasterANTCFGList) = True Then
                RetrievedFromHost = False : LocalCopyTimestamp = Me._bulkCopyTimeStamp : Return True
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "GetANTCFGFromMasterTable() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        LocalCopyTimestamp = DateTime.MinValue : Return False
    End Function

    ''' <summary>
    ''' Return list of MasterItemRecords
    ''' retrieved from the tblMasterItemList with specific recordtype,codedata2
    ''' </summary>
    Public Function GetItemsFromMasterTable(ByVal RecordType As String, ByVal CodeData2 As String, _
                                               ByRef MasterList As List(Of MasterItemRecord), _
                                               ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        Try
            Dim cnHost As New SqlConnection(Me._hostConnectString)
            ' This overload filters on both RecordType and CodeData2 through FindMasterItems,
            ' while the overload below passes only RecordType to RunMasterItemQuery.
            If FindMasterItems(cnHost, RecordType, CodeData2, MasterList) = True Then
                RetrievedFromHost = True : LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim cnLocal As New SqlCeConnection(Me._localHostDbConnectString)
            ' The local attempt uses the same pair of filter values, so host and local results are
            ' selected the same way.
            If FindMasterItems(cnLocal, RecordType, CodeData2, MasterList) = True Then
                RetrievedFromHost = False : LocalCopyTimestamp = Me._bulkCopyTimeStamp : Return True
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "GetItemsFromMasterTable3() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        LocalCopyTimestamp = DateTime.MinValue : Return False
    End Function

    ''' <summary>
    ''' Return list of MasterItemRecords
    ''' retrieved from the tblMasterItemList with given recordtype.
    ''' </summary>
    Public Function GetItemsFromMasterTable(ByVal RecordType As String, _
                                               ByRef MasterList As List(Of MasterItemRecord), _
                                               ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        Try
            Dim cnHost As New SqlConnection(Me._hostConnectString)
            ' Any record type may be passed here; the dedicated wrappers above are this call with
            ' a fixed constant.
            If RunMasterItemQuery(cnHost, RecordType, MasterList) = True Then
                RetrievedFromHost = True : LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim cnLocal As New SqlCeConnection(Me._localHostDbConnectString)

            If RunMasterItemQuery(cnLocal, RecordType, MasterList) = True Then
                RetrievedFromHost = False : LocalCopyTimestamp = Me._bulkCopyTimeStamp : Return True
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "GetItemsFromMasterTable2Filters() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        LocalCopyTimestamp = DateTime.MinValue : Return False
    End Function

    ''' <summary>
    ''' Return list of MasterItemRecords
    ''' retrieved from the tblMasterItemList joined with tblXRefGroupingItem tables.
    ''' </summary>
    Public Function GetItemsFromMasterTableXRefGroupingTypeCode1(ByVal GroupingType As String, ByVal Code1 As String, _
                                                                    ByRef MasterList As List(Of MasterItemRecord), _
                                                                    ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        Try
            Dim cnHost As New SqlConnection(Me._hostConnectString)
            ' ReadMasterItems receives the grouping type and code pair used to select rows from
            ' the master list joined with the cross-reference grouping table.
            If ReadMasterItems(cnHost, GroupingType, Code1, MasterList) = True Then
                RetrievedFromHost = True : LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim cnLocal As New SqlCeConnection(Me._localHostDbConnectString)
            If ReadMasterItems(cnLocal, GroupingType, Code1, MasterList) = True Then
                RetrievedFromHost = False : LocalCopyTimestamp = Me._bulkCopyTimeStamp : Return True
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "GetItemsFromMasterTableXRefGroupingTypeCode1() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        LocalCopyTimestamp = DateTime.MinValue : Return False
    End Function


    ''' <summary>
    ''' Looks up the items of a glaze pallet by PalletID and returns them as a list. It follows the
    ''' same host-first, then local, fallback and the same timestamp rules as the methods above.
    ''' </summary>
    Public Function LookupGlazePalletByPalletID(ByVal PalletID As String, ByRef GlazePallet As List(Of GlazePalletItemRecord), _
                                                ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        Try
            Dim cnHost As New SqlConnection(Me._hostConnectString)
            ' ReadPalletItems fills GlazePallet; a False return, and not an exception, is what
            ' lets the local database be tried.
            If ReadPalletItems(cnHost, PalletID, GlazePallet) = True Then
                RetrievedFromHost = True : LocalCopyTimestamp = DateTime.Now
                Return True
            End If

            Dim cnLocal As New SqlCeConnection(Me._localHostDbConnectString)
            If ReadPalletItems(cnLocal, PalletID, GlazePallet) = True Then
                RetrievedFromHost = False : LocalCopyTimestamp = Me._bulkCopyTimeStamp : Return True
            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.ERR, "GetItemsFromMasterTableXRefGroupingTypeCode1() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        LocalCopyTimestamp = DateTime.MinValue : Return False
    End Function


    ''' <summary>
    ''' Reads the first tblCALVENEXUser row whose fullreadlocation equals FullReadLocation and
    ''' returns it in User; a False return leaves User as the caller passed it.
    ''' </summary>
    Private Function TryLoadCalvenexUser(ByVal Connection As IDbConnection, ByVal FullReadLocation As String, ByRef User As CALVENEXUser) As Boolean

        ' Single quotes are doubled so the value stays inside the SQL literal, for example O'Hara
        ' becomes O''Hara.
        Dim szQuery = String.Format("SELECT badgenumber, employeename, readlocation FROM tblCALVENEXUser WHERE fullreadlocation = '{0}'", _
                                    Replace(FullReadLocation, "'", "''"))

        ' bAutoClose records whether this method opened the connection, so a connection the caller
        ' passed in already open is left open afterwards.
        Dim bAutoClose As Boolean = False
        Dim dlrData As IDataReader = Nothing
        Try
            ' Only a Closed connection is opened; any other state is used as it is.
            If Connection.State = ConnectionState.Closed Then
                Connection.Open()
                bAutoClose = True
            End If

            Dim dlrcCommand As IDbCommand = Connection.CreateCommand()
            dlrcCommand.CommandText = szQuery

            dlrData = dlrcCommand.ExecuteReader()
            ' Only the first row is read; further rows with the same fullreadlocation are ignored.
            If dlrData.Read() = True Then
                User = New CALVENEXUser()
                ' Each column goes through SqlConnectionManager.GetStringValue, with "" passed as
                ' the fallback argument.
                User.BadgeNumber = SqlConnectionManager.GetStringValue(dlrData("badgenumber"), "", True)
                User.EmployeeName = SqlConnectionManager.GetStringValue(dlrData("employeename"), "", True)
                User.ReadLocation = SqlConnectionManager.GetStringValue(dlrData("readlocation"), "", True)
                Return True
            End If
        Catch ex As Exception
            ' Open, command and read failures all end here and lead to the False return below.
            AppLogger.LogMsg(LogLevel.ERR, "GetCALVENEXUser() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        Finally
            ' The Finally also runs after the Return True above, so the reader and a connection
            ' opened here are already closed when the caller gets the result.
            If dlrData IsNot Nothing Then dlrData.Close()
            If bAutoClose = True Then
                Connection.Close()
            End If
        End Try

        ' Reached when no row matched or an exception was logged.
        Return False
    End Function
    ''' <summary>
    ''' Return PalletIDSuffix associated with the given CALVENEX
    ''' </summary>
    Public Function LookupPalletIDSuffix(ByVal Connection As IDbConnection, ByVal ReadLocation As String, ByRef PalletIDSuffix As String) As Boolean
        ' Returns the palletidsuffix mapped to ReadLocation in tblCALVENEXStationMap, reading
        ' through whatever connection the caller supplies.
        Dim cszQuery As String = "SELECT tblCALVENEXStationMap.palletidsuffix FROM tblCALVENEXStationMap WHERE tblCALVENEXStationMap.readlocation = '{0}'"
        ' The output is set before any query runs, so every False return leaves the literal text
        ' "NULL" in PalletIDSuffix and not Nothing.
        PalletIDSuffix = "NULL"

        ' ReadLocation is formatted by AsValueString with the arguments 10 and False before it is
        ' placed between the quotes in cszQuery.
        Dim szReadLocation As String = SqlConnectionManager.AsValueString(ReadLocation, 10, False)

        Dim szQuery As String = String.Format(cszQuery, szReadLocation)

        Try
            ' The connection is opened when Closed but never closed here, so it stays open after
            ' the call and the caller owns closing it.
            If Connection.State = ConnectionState.Closed Then
                Connection.Open()
            End If

            Dim cmdCommand As IDbCommand = Connection.CreateCommand()
            cmdCommand.CommandText = szQuery

            Dim rdrRecords As IDataReader = cmdCommand.ExecuteReader()
            ' The inner Try closes the reader on every path, including the Return True below and a
            ' failed cast.
            Try
                If rdrRecords.Read() = True Then
                    ' CType to String throws on a database null, which the inner Catch logs and
                    ' turns into a False return; Trim removes padding around the stored suffix.
                    PalletIDSuffix = CType(rdrRecords("palletidsuffix"), String).Trim()
                    Return True
                End If
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.ERR, "LookupPalletIDSuffix() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
            Finally
                rdrRecords.Close()
            End Try
        Catch ex As Exception
            ' The outer Catch handles failures before a reader exists, such as opening the
            ' connection or running the command.
            AppLogger.LogMsg(LogLevel.ERR, "LookupPalletIDSuffix() - unexpected failure." + Chr(10) + " Exception details: {0}", ex)
        End Try

        ' Reached when no station-map row matched or either Catch ran, with PalletIDSuffix still
        ' "NULL".
        Return False
    End Function

#End Region

End Class
