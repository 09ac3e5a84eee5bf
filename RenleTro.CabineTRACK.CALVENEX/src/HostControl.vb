' Runs a background loop (ThreadMain, driven by ThreadManager) that keeps this station logged on
' to a host service and forwards tag observations to it. Other threads call LogTagObservation,
' SetStationStatus and Restart, which fill a bounded in-memory queue or set wait handles that wake
' the loop through WaitAny. While the host is unreachable, queued observations are moved into a
' persistent TagObservationStore. After reconnecting, that backlog is sent oldest-first before any
' new queue entries, so the host receives observations in order. The item lookup wrappers forward
' to a PaintedItemLookup that the loop replaces on each reconfiguration and refreshes from the
' host on a schedule, and the loop's events report connection changes, sent and stored counts, and
' duplicates.
Imports System.Threading
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports RenleTro.Utility
Imports System.IO

Partial Public Class HostControl
    Inherits ThreadManager

    'By definition, Timespan.Zero.TotalHours = 0.==> Change from "zero" to "midnight", using whole days minus 1 sec.
    Friend Shared ReadOnly MinRefreshDelay As TimeSpan = New TimeSpan(0, 0, 0)
    ''' <summary>
    ''' Bounds that LimitTo24Hours uses to clamp the time of day that GetNextLocalRestartTime adds
    ''' to midnight; the upper bound of 23:59:59 keeps the result on the same calendar day before
    ''' any one-day rollover.
    ''' </summary>
    Friend Shared ReadOnly MaxRefreshDelay As TimeSpan = New TimeSpan(23, 59, 59)

    '//CONSTANTS
    Private Const MAX_CONSECUTIVE_FAILED_ATTEMPTS As Integer = 6
    ''' <summary>
    ''' Once more consecutive host-table copies fail than this count (that is, on the fifth
    ''' failure), ThreadMain stops retrying hourly, logs a warning and defers the next attempt to
    ''' the morning window.
    ''' </summary>
    Private Const MAX_CONSECUTIVE_FAILED_ATTEMPTS_WARNING As Integer = 4
    Private Const UNAVAILABLE_HOST_RETRY_INTERVAL_MILLISECONDS As Integer = 1000


    '//FIELDS
    Private mHostUnavailableRetryMilliseconds As Integer
    Private mDBCipherPassword As String
    ''' <summary>
    ''' Written by Restart on the caller's thread; the loop reads it when it handles the
    ''' reconfiguration signal, and GetTagRepairCount and GetGlazePalletByPalletID read it to build
    ''' their own per-call clients.
    ''' </summary>
    Private mHostURI As Uri
    Private mHostDBConnectionString As String
    ''' <summary>
    ''' Bounded queue filled by LogTagObservation; its WaitDequeue handle is one of the handles the
    ''' loop waits on. An entry leaves the queue only after the host accepts it (Peek, then Dequeue)
    ''' or when it is moved into the persistent store while offline.
    ''' </summary>
    Private mLocalTagStore As BlockingQueue(Of TagObservation)
    Private mHostComm As HostComm
    ''' <summary>
    ''' Set when ThreadMain starts; UpTime is measured from it.
    ''' </summary>
    Private mStartTime As Date
    Private mLastHostLogon As Date
    ''' <summary>
    ''' Set by Restart; the loop resets it, logs off, points HostComm at mHostURI and builds a new
    ''' PaintedItemLookup.
    ''' </summary>
    Private mConnectionStatusChange As ManualResetEvent
    ''' <summary>
    ''' Serves both as the signal that the status needs sending and as the lock object guarding
    ''' mStationStatus, so the status fields are never sent half-updated.
    ''' </summary>
    Private mStationStatusChanged As ManualResetEvent
    Private mStationStatus As ClientStatus
    ''' <summary>
    ''' Persistent backlog that ThreadMain opens before its loop and closes after it. While the
    ''' backlog is non-empty, in-memory entries are not sent directly.
    ''' </summary>
    Private mTagObservationStore As TagObservationStore
    ''' <summary>
    ''' Replaced by the loop on every reconfiguration. While it is Nothing, every lookup wrapper
    ''' returns False without calling anything.
    ''' </summary>
    Private mItemLookup As PaintedItemLookup

    ''' <summary>
    ''' Counts failed CopyHostTable calls. It is reset to zero both after a success and after the
    ''' warning that defers retries.
    ''' </summary>
    Protected mConsecutiveFailedAttempts As Integer

    '//PROPERTIES
    Public ReadOnly Property IsConnected As Boolean
        Get
            ' Reports False when no HostComm exists yet, rather than throwing.
            Return (mHostComm IsNot Nothing) AndAlso mHostComm.IsConnected()
        End Get
    End Property

    Public ReadOnly Property TagObservationCount As Integer
        Get
            ' Counts only the persistent backlog, not entries still waiting in the in-memory
            ' queue.
            Return mTagObservationStore.TagObservationCount
        End Get
    End Property

    Public ReadOnly Property UpTime As TimeSpan
        Get
            ' Until ThreadMain sets mStartTime, the field holds the default Date, so the value is
            ' measured from that default.
            Return DateTime.Now - mStartTime
        End Get
    End Property

    Public Overrides ReadOnly Property Name As String
        Get
            Return "HostControl"
        End Get
    End Property

    '//DELEGATES
    Public Delegate Sub ConnectionStatusChangedDelegate(ByVal sender As Object, ByVal IsConnected As Boolean, ByVal Reply As StationLogOnReply)
    Public Delegate Sub TagObservationSentDelegate(ByVal sender As Object, ByVal TagObsCount As Integer)
    Public Delegate Sub TagObservationStoredDelegate(ByVal sender As Object, ByVal TagObsCount As Integer)
    ''' <summary>
    ''' Buffered is True when the duplicate came straight from the in-memory queue and False when it
    ''' came from the persistent backlog.
    ''' </summary>
    Public Delegate Sub DuplicateTagProducedDelegate(ByVal TagObs As TagObservation, ByVal Buffered As Boolean)

    '//EVENTS
    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    ''' <summary>
    ''' All of these events are raised from ThreadMain, so handlers run synchronously on the worker
    ''' thread, and a slow handler delays sending and waiting.
    ''' </summary>
    Public Event TagObservationSent As TagObservationSentDelegate
    Public Event TagObservationStored As TagObservationStoredDelegate
    Public Event DuplicateTagProduced As DuplicateTagProducedDelegate

    ''' <summary>
    ''' Caches the path in a Static local on the first call; later calls return that same string.
    ''' Trim strips invalid path characters only from the ends of the company and product names, so
    ''' an invalid character in the middle of a name stays in the path.
    ''' </summary>
    Public Shared Function GetCommonAppDataPath() As String

        'In release, writing to ApplicationData requires Administrator privilege (they don't want "standard
        'user" types seeing the encryption key). Instead, common data goes into the All Users folders.

        Static strCommonAppDataPath As String = Nothing
        If strCommonAppDataPath Is Nothing Then
            'Note that we're making an assumption here that the user never touches the folders beneath the
            'CommonAppData folder, and also assuming that anyone who knows enough scripting to figure out how to 
            'change the compnay or product name knows enough to delete the old data.
            strCommonAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            ' The company and product folders are nested under the common application data folder,
            ' giving CommonAppData\Company\Product.
            strCommonAppDataPath = Path.Combine(strCommonAppDataPath, My.Application.Info.CompanyName.Trim(Path.GetInvalidPathChars()))
            strCommonAppDataPath = Path.Combine(strCommonAppDataPath, My.Application.Info.ProductName.Trim(Path.GetInvalidPathChars()))
        End If

        Return strCommonAppDataPath
    End Function

    Private Shared Function GetHostEndpoint(ByVal s As String, ByVal HostPort As Integer) As String
        Return "net.tcp://" & s & ":" & HostPort.ToString & "/CabineTRACKData"
    End Function

    Public Sub New(ByVal HostUri As Uri)
        ' Chains to the two-argument constructor, passing Nothing as the second argument.
        MyClass.New(HostUri, Nothing)
    End Sub
    Public Sub Restart(ByVal Host As String, ByVal Port As Integer, ByVal HostDBConnectionString As String)
        ' New Uri throws if the host and port do not form a valid URI, and in that case nothing is
        ' stored or signalled.
        Restart(New Uri(GetHostEndpoint(Host, Port)), HostDBConnectionString)
    End Sub
    Public Sub Restart(ByVal HostUri As Uri, ByVal HostDBConnectionString As String)
        ' Only stores the new settings and signals the loop. The logoff, the endpoint change and
        ' the new lookup happen on the worker thread at the top of its next pass.
        mHostURI = HostUri
        mHostDBConnectionString = HostDBConnectionString
        mConnectionStatusChange.Set()
    End Sub

    Public Sub SetStationStatus(ByVal IsEnabled As Boolean, ByVal IsRunning As Boolean, ByVal ReaderOnLine As Boolean)
        ' Holds the same lock the loop takes before sending, so all three flags reach the host
        ' together. Setting the event also wakes the loop from WaitAny.
        SyncLock mStationStatusChanged
            mStationStatus.IsEnabled = IsEnabled
            mStationStatus.IsRunning = IsRunning
            mStationStatus.ReaderOnLine = ReaderOnLine
            mStationStatusChanged.Set()
        End SyncLock
    End Sub

    'Get Data from Host Painted Item Table
    Public Function LookupUser(ByVal BadgeNumber As String, ByRef User As CALVENEXUser, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        ' Each lookup wrapper below forwards its arguments unchanged to the current mItemLookup
        ' and returns its result. With no lookup yet, it returns False and leaves the ByRef
        ' arguments as the caller passed them.
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.LookupUser(BadgeNumber, User, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    'Get Data from Host Painted Item Table
    Public Function LookupPalletIDSuffix(ByVal ReadLocation As String, ByRef PalletIDSuffix As String, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.LookupPalletIDSuffix(ReadLocation, PalletIDSuffix, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    'Get Data from Host Painted Item Table
    Public Function LookupItemBase(ByVal ItemBase As String, ByRef RFIDItemBase As RFIDItemBaseRecord, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            ' The public name differs from the method it calls: this forwards to
            ' LookupRFIDItemBase.
            Return mItemLookup.LookupRFIDItemBase(ItemBase, RFIDItemBase, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function
    Public Function GetRFIDItemBases(ByRef ItemBaseList As List(Of RFIDItemBaseRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.GetRFIDItemBases(ItemBaseList, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function LookupRFIDItemBasePlusProcCode(ByVal ItemBase As String, ByRef RFIDItemBase As RFIDItemBaseRecord, ByRef ProcessCode As Byte, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.LookupRFIDItemBasePlusProcCode(ItemBase, RFIDItemBase, ProcessCode, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function LookupRFIDItemBasePlusProcCodeZAxis(ByVal ItemBase As String, ByRef RFIDItemBase As RFIDItemBaseRecord, ByRef ProcessCode As Byte, ByRef ZAxis As Decimal, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.LookupRFIDItemBasePlusProcCodeZAxis(ItemBase, RFIDItemBase, ProcessCode, ZAxis, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function LookupProcessCodeFromItemBase(ByVal ItemBase As String, ByRef ProcessCode As Byte, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.LookupProcessCodeFromItemBase(ItemBase, ProcessCode, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function LookupPaintedItemRecord(ByVal ComponentItemBase As String, ByVal ParentItemBase As String, ByRef PaintedItemRec As PaintedItemRecord, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.LookupPaintedItemRecord(ComponentItemBase, ParentItemBase, PaintedItemRec, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function LookupComponentItemBase(ByVal ComponentItemBase As String, ByRef PaintedItemRec As PaintedItemRecord, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.LookupComponentItemBase(ComponentItemBase, PaintedItemRec, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function GetAllPaintedItems(ByRef PaintedItemList As List(Of PaintedItemRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            ' Passes Nothing as the color filter to the same GetPaintedItems call that
            ' GetByParentItemColor makes with a color.
            Return mItemLookup.GetPaintedItems(Nothing, PaintedItemList, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function GetByParentItemColor(ByVal ParentItemColor As String, ByRef PaintedItemList As List(Of PaintedItemRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.GetPaintedItems(ParentItemColor, PaintedItemList, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function GetGlazeItemsByParentItemColor(ByVal ParentItemColor As String, ByRef GlazedItemList As List(Of GlazeItemRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.GetGlazeItems(ParentItemColor, GlazedItemList, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function GetPaintedItemByComponentItemAndParentItemColor(ByVal ComponentItemBase As String, ByVal ParentItemColor As String, ByRef PaintedItem As PaintedItemRecord, ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.GetPaintedItemByComponentItemAndParentItemColor(ComponentItemBase, ParentItemColor, PaintedItem, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function GetUniqueParentItemColors(ByRef ParentItemColorList As List(Of String), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.GetUniqueParentItemColors(ParentItemColorList, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function GetColorsFromMasterTable(ByRef MasterColorList As List(Of MasterItemRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.GetColorsFromMasterTable(MasterColorList, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function GetGlazeColorsFromMasterTable(ByRef MasterGlazeColorList As List(Of MasterItemRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.GetGlazeColorsFromMasterTable(MasterGlazeColorList, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function GetWW2GLZColorsFromMasterTable(ByRef MasterGlazeColorList As List(Of MasterItemRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.GetWW2GLZColorsFromMasterTable(MasterGlazeColorList, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function GetSPCCHRColorsFromMasterTable(ByRef MasterSPCCHRColorList As List(Of MasterItemRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.GetSPCCHRColorsFromMasterTable(MasterSPCCHRColorList, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    'Getting Host Data from the Painted Item Master Item Table using Master-Code table and
    'Return the List of the ANTCFG records in Master Item List
    Public Function GetANTCFGFromMasterTable(ByRef MasterANTCFGList As List(Of MasterItemRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            Return mItemLookup.GetANTCFGFromMasterTable(MasterANTCFGList, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If

    End Function

    '//CALVENEX Painted Items Console Version 3.13.3.0 IR #221
    Public Function GetItemsFromMasterTable(ByVal RecordType As String, ByVal CodeData2 As String, ByRef MasterList As List(Of MasterItemRecord), ByRef RetrievedFromHost As Boolean, ByRef LocalCopyTimestamp As DateTime) As Boolean
        If mItemLookup IsNot Nothing Then
            ' RecordType and CodeData2 are passed through unchanged as the selection criteria.
            Return mItemLookup.GetItemsFromMasterTable(RecordType, CodeData2, MasterList, RetrievedFromHost, LocalCopyTimestamp)
        Else
            Return False
        End If
    End Function

    Public Function GetTagRepairCount(ByVal TagUniqueId As ULong) As Integer
        Dim nCount As Integer = -1
        ' Opens a separate client per call, bound to the current mHostURI, independent of the
        ' loop's HostComm connection.
        Dim Client As New CabineTRACKDataClient(HostComm.BindingEndpointName, mHostURI.ToString)
        Try
            ' A successful call closes the client gracefully. Any exception aborts it instead,
            ' because closing a faulted WCF channel can itself throw.
            nCount = Client.GetTagRepairCount(TagUniqueId)
            Client.Close()
        Catch ex As Exception
            Client.Abort()
            ' Any exception leads to a return of -1.
            nCount = -1
            AppLogger.LogMsg(LogLevel.Error, "Suspect error on Host: GetTagRepairCount", ex)
        Finally
            Client = Nothing
        End Try
        Return nCount
    End Function

    Public Function GetGlazePalletByPalletID(ByVal PalletID As String, ByRef reply As GlazePalletListResponse) As Boolean
        reply = Nothing
        ' Same per-call client pattern as GetTagRepairCount.
        Dim Client As New CabineTRACKDataClient(HostComm.BindingEndpointName, mHostURI.ToString)
        Try
            reply = Client.GetGlazePalletByPalletID(PalletID)
            Client.Close()
        Catch ex As Exception
            Client.Abort()
            ' An exception becomes a ServerFault reply carrying the exception message, so the
            ' caller always receives a reply object.
            reply = New GlazePalletListResponse(ErrorCode.ServerFault, ex.Message)
            AppLogger.LogMsg(LogLevel.Error, "Suspect error on Host: GetGlazePalletByPalletID", ex)
        Finally
            Client = Nothing
        End Try
        If reply Is Nothing Then
            ' A Nothing reply from the host is also turned into a ServerFault, so the IsError
            ' check below never sees Nothing.
            reply = New GlazePalletListResponse(ErrorCode.ServerFault, "Unable to process the Server Request.")
        End If

        Return Not reply.IsError
    End Function

    Public Function LogTagObservation(ByVal TagObs As TagObservation) As Boolean
        If (Not mLocalTagStore.IsFull) Then
            ' Enqueues a clone rather than the caller's object. The worker thread sends or stores
            ' it later, so this returns True on enqueue, not on delivery.
            mLocalTagStore.Enqueue(TagObs.Clone)
            Return True
        Else
            AppLogger.LogMsgUncond(LogLevel.Info, "Dropping TagObs. Tag Store is full: " & mLocalTagStore.Count.ToString)
            ' When the queue is full, the observation is dropped and logged unconditionally, and
            ' the caller gets False.
            Return False
        End If
    End Function

    '//METHODS
    Protected Overrides Sub ThreadMain()

        mStartTime = DateTime.Now
        mLastHostLogon = DateTime.Now.Subtract(New TimeSpan(0, 0, 10))
        ' Opened before the loop and closed only after it exits, so the backlog is available on
        ' every pass.
        mTagObservationStore.Open()

        ' Any of these handles wakes the wait early. The loop only compares the wait result with
        ' WaitTimeout, then re-checks each condition itself with WaitOne(0).
        Dim arrHandles As WaitHandle() = New WaitHandle() {mStationStatusChanged, mLocalTagStore.WaitDequeue, _
                                                           mConnectionStatusChange, MyBase.ShutdownEvent}
        Dim blnThreadShutdownRequested As Boolean = False
        Dim blnPrevHostConnected As Boolean = False
        ' Measures time since the last failed logon and is compared with
        ' mHostUnavailableRetryMilliseconds to space out logon attempts.
        Dim sw As New Stopwatch
        ' Starts as True so the first pass tries to log on immediately.
        Dim blnLogOn As Boolean = True
        ' Delays the first host-table refresh until 30 seconds after start.
        Dim dtNextColorListRefresh As DateTime = DateTime.Now.AddSeconds(30)
        Dim Reply As StationLogOnReply = Nothing
        Do

            Try
                Dim blnHostConnected As Boolean
                'Is Connection Status Changing?
                If mConnectionStatusChange.WaitOne(0, False) Then
                    ' Resetting before acting means a Restart that arrives during this handling
                    ' sets the event again, and it is handled on the next pass.
                    mConnectionStatusChange.Reset()
                    RaiseEvent ConnectionStatusChanged(Me, False, Nothing)
                    If Me.IsConnected Then
                        mHostComm.StationLogOff()
                    End If
                    mHostComm.SetEndpointUri(mHostURI)
                    ' Other threads calling the lookup wrappers switch to this new instance as
                    ' soon as the field is assigned.
                    mItemLookup = New PaintedItemLookup(mHostDBConnectionString, mDataDirectory)
                    ' Forces a logon attempt on this same pass against the new endpoint.
                    blnLogOn = True
                End If

                'Get the current connection status, 
                'and if the connection status is (new or) changed then notfied the registered Event Handlers
                blnHostConnected = (mHostComm.IsConnected())
                'Try to logon only if it is still offline.
                If (Not blnHostConnected) Then
                    'If already Disconnected AND the time exceeded allowability, reset the clock
                    If (sw.ElapsedMilliseconds > mHostUnavailableRetryMilliseconds) Then
                        ' For example, with a 1000 ms retry interval and 1200 ms elapsed since a
                        ' failed logon, the clock is cleared and another logon is allowed. A
                        ' reset, stopped stopwatch reads 0, so it never triggers this branch.
                        sw.Reset()
                        blnLogOn = True
                    End If
                    'Try to connect only once a cycle
                    If (blnLogOn) Then
                        ' The reply is kept and passed to ConnectionStatusChanged when the state
                        ' flips.
                        Reply = mHostComm.StationLogOn()
                        blnHostConnected = (mHostComm.IsConnected())
                        If (Not blnHostConnected) Then
                            'Start the clock on time disconnected, and don't return
                            sw.Reset()
                            ' A failed logon starts the retry clock, so the next attempt waits a
                            ' full interval.
                            sw.Start()
                        End If
                        ' Limits the loop to one attempt per retry interval, no matter how often
                        ' signals wake it.
                        blnLogOn = False
                    End If
                End If
                ' Raises ConnectionStatusChanged only when the state actually changes, compared
                ' with the previous pass.
                If (blnHostConnected <> blnPrevHostConnected) Then
                    If (blnHostConnected) Then
                        ' On reconnect, the status signal is set so the current station status is
                        ' sent in this same pass.
                        mStationStatusChanged.Set()
                    Else
                        sw.Reset()
                        ' Losing the connection starts the retry clock, so reconnection waits one
                        ' interval.
                        sw.Start()
                    End If
                    RaiseEvent ConnectionStatusChanged(Me, blnHostConnected, Reply)
                    blnPrevHostConnected = blnHostConnected 'new status
                End If

                'If connected to the Host
                'Need to update the server with the local changes
                If (blnHostConnected) Then

                    'Is the station status changing?
                    If mStationStatusChanged.WaitOne(0, False) Then
                        ' Reset happens inside the lock, so a change that SetStationStatus makes
                        ' after the send simply sets the event again and is not lost.
                        SyncLock mStationStatusChanged
                            mStationStatus.UpTime = Me.UpTime
                            mHostComm.SetStationStatus(mStationStatus)
                            mStationStatusChanged.Reset()
                        End SyncLock
                    End If

                    'Update the oldest local tag with the host
                    'and if the oldest local tag has been successfully updated with the host is removed 
                    If (Not mTagObservationStore.IsEmpty) Then
                        Dim intTagIndex As Integer = 0
                        Dim objOldestTag As TagObservation = Nothing
                        ' Sends one backlog record per pass, oldest first.
                        If (mTagObservationStore.GetOldest(intTagIndex, objOldestTag)) Then
                            Dim blnDuplicateTag As Boolean = False
                            If mHostComm.LogTagObservation(objOldestTag, blnDuplicateTag) Then
                                ' The record is deleted only after the host accepts it. A failed
                                ' send leaves it in place, and the same record is retried on the
                                ' next pass.
                                mTagObservationStore.DeleteTagObservation(intTagIndex)
                                RaiseEvent TagObservationSent(Me, mTagObservationStore.TagObservationCount)
                                If blnDuplicateTag Then
                                    '//Console Axis Plus Version 4.2.0.0 IR#196, 208 
                                    '//Pass all duplicate tags on
                                    RaiseEvent DuplicateTagProduced(objOldestTag, False)
                                End If
                            End If
                        End If
                    End If

                    'Send a tag to the host and if it is successfully updates
                    If (mTagObservationStore.IsEmpty) AndAlso (Not mLocalTagStore.IsEmpty) Then
                        Dim blnDuplicateTag As Boolean = False
                        ' Peek, then Dequeue after success, so an entry leaves memory only once
                        ' the host has it. The backlog-empty condition above preserves arrival
                        ' order.
                        If mHostComm.LogTagObservation(mLocalTagStore.Peek, blnDuplicateTag) Then
                            Dim objTag As TagObservation = mLocalTagStore.Dequeue()
                            ' The count passed is the backlog size, which is zero on this path.
                            RaiseEvent TagObservationSent(Me, mTagObservationStore.TagObservationCount)
                            If blnDuplicateTag Then
                                '//Console Axis Plus Version 4.2.0.0 IR#196, 208 
                                '//Pass all duplicate tags on
                                RaiseEvent DuplicateTagProduced(objTag, True)
                            End If
                        End If
                    End If


                    'Console Axis Plus Version 4.1.0.0 Ticket # 2335 
                    'Refresh the lookup table data every X number of seconds only if
                    'it is properly working everytime on X seconds 
                    If (mItemLookup IsNot Nothing) And (DateTime.Now >= dtNextColorListRefresh) Then

                        'Checking the availability of proper data connection to RFID Host DB 
                        'Getting the complete copy of painted Item lookup for the very first time. 
                        If mItemLookup.CopyHostTable Then

                            'Set the next refresh time
                            dtNextColorListRefresh = GetNextLocalRestartTime()
                            'If working properly, set the Refresh interval to Refresh the forlder again
                            AppLogger.LogMsg(LogLevel.Info, "Re-copy Host Table after {0} consecutive failed attempts.  Next restart is scheduled for {1}.", mConsecutiveFailedAttempts.ToString, dtNextColorListRefresh.ToString)
                            ' The logged count is the number of failures before this success; it
                            ' is then cleared.
                            mConsecutiveFailedAttempts = 0
                        Else
                            'This is to avoid the condithion that the operator 
                            'turns off the client machine after checking it in. 
                            mConsecutiveFailedAttempts += 1
                            ' For example, failures one to four each schedule a retry one hour
                            ' later. The fifth exceeds the warning limit, so the next attempt
                            ' moves to the morning window and the count restarts from zero.
                            If (mConsecutiveFailedAttempts > MAX_CONSECUTIVE_FAILED_ATTEMPTS_WARNING) Then
                                'Set the next refresh time
                                dtNextColorListRefresh = GetNextLocalRestartTime()

                                AppLogger.LogMsg(LogLevel.Warning, "Unable to re-copy Host Table after {0} consecutive failed attempts.  Next restart is scheduled for {1}.", mConsecutiveFailedAttempts.ToString, dtNextColorListRefresh.ToString)
                                mConsecutiveFailedAttempts = 0
                            Else
                                dtNextColorListRefresh = DateTime.Now.AddHours(1)
                            End If
                        End If
                    End If

                ElseIf (Not mLocalTagStore.IsEmpty) Then
                    'If local store is not empty then, update our local store
                    mTagObservationStore.Append(mLocalTagStore.Dequeue)
                    ' While offline, one queued entry per pass is moved into the persistent store,
                    ' so it survives the in-memory queue. The event reports the new backlog size.
                    RaiseEvent TagObservationStored(Me, mTagObservationStore.TagObservationCount)
                End If

                'Check if has been requested to shutdown the thread and if yes, then shutdown the thread
                If (MyBase.ShutdownEvent.WaitOne(0, False)) Then
                    ' The loop ends only after this pass's work is done; the logoff and the store
                    ' close follow the loop.
                    blnThreadShutdownRequested = True
                Else
                    Dim intTimeoutms As Integer
                    If mHostComm.IsConnected() Then
                        If mTagObservationStore.IsEmpty Then
                            'Check the Station Status every 30 seconds
                            intTimeoutms = 30000
                        Else
                            'Sync existing queued tag observation to the host as quickly as possible
                            intTimeoutms = 10 'ms
                        End If
                    Else
                        ' For example, with a 1000 ms interval and 300 ms elapsed since the failed
                        ' logon, the loop waits 700 ms and wakes exactly when the next logon is
                        ' allowed.
                        intTimeoutms = CInt(mHostUnavailableRetryMilliseconds - sw.ElapsedMilliseconds)
                        If intTimeoutms <= 0 Then
                            ' An overdue retry still waits 10 ms, which avoids a zero or negative
                            ' timeout.
                            intTimeoutms = 10 'ms
                        End If
                    End If
                    ' A signal from any handle returns early; otherwise the wait lasts the chosen
                    ' timeout.
                    Dim intWaitHandleIndex As Integer = WaitHandle.WaitAny(arrHandles, intTimeoutms, False)
                    If (intWaitHandleIndex = WaitHandle.WaitTimeout) Then 'Timeout (Neither signal nor Request)
                        ' A quiet timeout while connected sends the status with the current uptime
                        ' as a heartbeat, for example every 30 seconds when the backlog is empty.
                        If blnHostConnected Then
                            ' The same lock as SetStationStatus, as in the send above.
                            SyncLock mStationStatusChanged
                                mStationStatus.UpTime = Me.UpTime
                                If Not mHostComm.SetStationStatus(mStationStatus) Then
                                    blnHostConnected = False
                                End If
                            End SyncLock
                        End If
                    End If
                End If
            Catch ex As Exception
                ' The exception is logged and the loop continues. Because the wait is skipped for
                ' that pass, the next pass starts immediately.
                AppLogger.LogMsg(LogLevel.Fatal, "HostControl.ThreadMain:Unhandled exception: {0}", ex)
            End Try

        Loop Until blnThreadShutdownRequested

        If mHostComm.IsConnected() Then
            ' Logs off before closing the store, so the host is told the station is leaving.
            mHostComm.StationLogOff()
        End If


        mTagObservationStore.Close()

    End Sub

    Private Function GetNextLocalRestartTime() As DateTime
        'Connect at a random time (between 6:00 and 7:00)
        ' In order to separate the heavy-load activity of 200 CALVENEX machine per hour 
        Dim random As New Random
        ' Next(60) picks a minute from 0 to 59, so the time falls between 06:00:30 and 06:59:30.
        ' This spreads many machines' reloads across the hour.
        Dim min As Integer = random.Next(60)
        Dim ts As TimeSpan = New TimeSpan(6, min, 30)
        ' The clamp leaves these values unchanged, since every time from 06:00 to 06:59 lies
        ' within the bounds.
        LimitTo24Hours(ts)
        Dim today As Date = Date.Now.Date
        Dim localRestartTime As DateTime = today.Add(ts)
        ' A time less than one hour away, or already past, moves to tomorrow. For example, at
        ' 05:40 a pick of 06:25:30 is 45 minutes away, so tomorrow 06:25:30 is used; at 10:00,
        ' today's time is already past, so it also moves to tomorrow.
        If localRestartTime.Subtract(DateTime.Now).TotalHours < 1 Then
            localRestartTime = localRestartTime.AddDays(1)
        End If

        Return localRestartTime
    End Function

    ''' <summary>
    ''' Clamps to the range 00:00:00 to 23:59:59. For example, a 25-hour span becomes 23:59:59 and a
    ''' negative span becomes zero.
    ''' </summary>
    Private Shared Sub LimitTo24Hours(ByRef ts As TimeSpan)
        If ts.CompareTo(MinRefreshDelay) < 0 Then
            ts = MinRefreshDelay
        Else
            If ts.CompareTo(MaxRefreshDelay) > 0 Then
                ts = MaxRefreshDelay
            End If
        End If
    End Sub

End Class
