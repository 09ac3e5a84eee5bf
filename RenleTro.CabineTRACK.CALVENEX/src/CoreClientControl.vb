' Runs a background worker that keeps a logged-on service client to the core and forwards tag
' observations to it, while also fronting a local cache of paint, item and master tables. Callers
' hand observations to LogTagObservation, which queues them in memory. The worker moves them into
' a disk-backed store whenever the core is unreachable, and once a logon succeeds it sends them
' from the store first. Restart records a new endpoint and signals the worker, which tears down
' the old client, builds a new one and retries the logon on a timer chosen by the last error.
' Station status set by callers is pushed by the worker under a shared lock, and every lookup
' method returns False when no table cache exists.
Imports System.ServiceModel
Imports System.IO
Imports System.Threading
Imports RenleTro.Logger
Imports RenleTro.Utility
Imports RenleTro.Threading


#Region "CoreClientControl class"

Public Class CoreClientControl : Inherits ThreadManager

#Region "Private Enums, Constants, Data Members, Properties"

    ''' <summary>
    ''' MinimumDelay and MaximumDelay bound a time of day: ApplyTimeRanage clamps a TimeSpan into
    ''' the 00:00:00 to 23:59:59 range before GetNextRandomCopyTime adds it to a date.
    ''' </summary>
    Friend Shared ReadOnly MinimumDelay As TimeSpan = New TimeSpan(0, 0, 0)
    Friend Shared ReadOnly MaximumDelay As TimeSpan = New TimeSpan(23, 59, 59)

    '  Private Enums
    '  =============

    ' Private Constants
    ' =================
    '
    Private Const m_MinConsecutiveFailedAttemptBeforeRecyle As Integer = 6
    Private Const m_MinEmptyBufferBeforeStopLogging As Integer = 4

    ' Session Id related constants
    '  ---------------------------
    Private Const m_SessionIdRetrievalFrequency As Integer = 15000  ' 15 seconds
    ''' <summary>
    ''' Five seconds: both the worker's first WaitAny timeout and the logon retry gap after a
    ''' DatabaseError or ServerFault reply.
    ''' </summary>
    Private Const m_SessionIdRetrievalFrequencyAfterDBFailure As Integer = 5000  ' 5 seconds
    ''' <summary>
    ''' One minute: the logon retry gap after a NotAuthorized reply.
    ''' </summary>
    Private Const m_SessionIdRetrievalFrequencyAfterServerFault As Integer = 60000  ' 1 minute
    Private Const m_SessionId_RefreshFrequency As Integer = 1440000 '24 minuets

    ''' <summary>
    ''' Minimum milliseconds, measured by the Accum stopwatch in ThreadMain, between logon attempts
    ''' while disconnected. ThreadMain starts it at 1, so the first attempt is almost immediate. A
    ''' logon error raises it to 5000 or 60000, and nothing in this class sets it back to 1.
    ''' </summary>
    Private m_ReTryTime As Integer

    ' Connection Endpoint retrieval related constants
    '  ----------------------------------------------
    Private Const m_ConnectionRetrievalFrequencyWaitHandle As Integer = 1000
    ''' <summary>
    ''' Configuration name used together with an address built from a host and port; the endpoint
    ''' settings come from this configured entry while the explicit address replaces its own.
    ''' </summary>
    Private Const m_DefaultEndPointConfigName As String = "netTCP_LocalHost"
    ''' <summary>
    ''' Address template with two placeholders, filled with the host and then the port by the
    ''' IP/port Restart overload.
    ''' </summary>
    Private Const m_DefaultEndPointAddrString As String = "net.tcp://{0}:{1}/CabineTRACK/CabineTRACKData"

    ' End Points
    '  ---------

    Private m_EndPointConfigName As String
    ''' <summary>
    ''' When Nothing, clients are built from m_EndPointConfigName alone and take their address from
    ''' configuration; when set, it overrides that configured address. The worker and both one-off
    ''' request methods make this same choice.
    ''' </summary>
    Private m_DefaultEndpointAddress As EndpointAddress

    ' DataMembers
    ' ===========
    '
    Private m_CoreClient As CabineTRACKDataClient
    Private m_Session_Id As String
    ''' <summary>
    ''' Reply from the latest StationLogOn_v2 call, error or not. TestForValidLogon reads it to gate
    ''' the one-off requests, and it also serves as the lock object in TestForValidLogon and
    ''' TryForSessionId.
    ''' </summary>
    Private m_StationLogOnReply As StationLogOnReply
    Private m_StationId As String
    ''' <summary>
    ''' Updated from each logon reply by SetLastError, and set to NoResponse with the exception text
    ''' when the logon call throws.
    ''' </summary>
    Private m_LastErrorCode As ErrorCode
    Private m_LastErrorMessage As String
    Private m_BinaryDataLoggersSN As String
    ''' <summary>
    ''' Full path of the BinaryLoggers folder under the common application-data path; the disk store
    ''' and the table cache are both rooted here.
    ''' </summary>
    Private m_DataDirectory As String
    '
    ' This is the in-memory volitile store of
    ' TagObservations
    '
    Private m_VolatileTagObservations As BlockingQueue(Of TagObservation)
    '
    ' This is the non-volatile store of tag observations
    '
    Private m_TagObservations As TagObservationStore
    '
    ' This contains the tables that are cached in the database
    Private m_PaintedItemLookup As PaintedItemLookup
    '
    ' This tracks the number of sucessive failured used to determine
    ' when to recycle (recreate) the CoreClient
    Protected mConsecutiveFailedAttempts As Integer


    '
    ' Internal events used to control this Thread
    '
    Private m_SessionUpdateDue As DateTime
    Private m_LastSessionEventTime As DateTime
    ''' <summary>
    ''' Manual-reset signal that makes the worker drop its client and build a new one. The Restart
    ''' overloads set it, and so does the worker itself after a thrown or rejected logon or a failed
    ''' status push. Only the worker resets it.
    ''' </summary>
    Private m_RestartEvent As ManualResetEvent
    ''' <summary>
    ''' Manual-reset signal that a status push is due; it is also the SyncLock object guarding
    ''' m_StationStatus.
    ''' </summary>
    Private m_UpdateStationInfoEvent As ManualResetEvent
    '
    ' This contains the key station info to be updated every so often
    Private m_StationStatus As ClientStatus

#End Region

    '  Public Delegates
    '  ================
    '
    Public Delegate Sub ConnectionStatusChangedDelegate(ByVal sender As Object, _
                                                        ByVal IsConnected As Boolean, _
                                                        ByVal Reply As StationLogOnReply)
    ''' <summary>
    ''' Every raise in this class passes False for Buffered.
    ''' </summary>
    Public Delegate Sub DuplicateTagProducedDelegate(ByVal TagObs As TagObservation, ByVal Buffered As Boolean)
    ''' <summary>
    ''' TagObsCount carries the disk store's count after the send, even when the observation came
    ''' straight from the memory queue.
    ''' </summary>
    Public Delegate Sub TagObservationSentDelegate(ByVal sender As Object, ByVal TagObsCount As Integer)
    ''' <summary>
    ''' Raised once per observation moved from memory to disk, carrying the store's new count.
    ''' </summary>
    Public Delegate Sub TagObservationStoredDelegate(ByVal sender As Object, ByVal TagObsCount As Integer)

    '  Public Events
    '  =============
    '
    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event TagObservationSent As TagObservationSentDelegate
    Public Event TagObservationStored As TagObservationStoredDelegate
    Public Event DuplicateTagProduced As DuplicateTagProducedDelegate


    ''' <summary>
    ''' Builds, once per process, the folder CommonApplicationData\company\product from the
    ''' assembly's company and product names. Each name is trimmed and passed through
    ''' Misc.RemoveIllegalCharsInFileName with "_". Later calls return the cached string, and the
    ''' folder is not created here.
    ''' </summary>
    Public Shared Function GetCommonAppDataPath() As String
        ' Static local keeps the result across calls; Nothing means it has not been built yet.
        Static CommonAppDataPath As String = Nothing

        If (CommonAppDataPath Is Nothing) Then
            CommonAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            CommonAppDataPath = Path.Combine(CommonAppDataPath, Misc.RemoveIllegalCharsInFileName(My.Application.Info.CompanyName.Trim(), "_"))
            CommonAppDataPath = Path.Combine(CommonAppDataPath, Misc.RemoveIllegalCharsInFileName(My.Application.Info.ProductName.Trim(), "_"))
        End If
        Return CommonAppDataPath
    End Function


#Region "Public Constructor, Destructor"


    '  Public Constructors/Destructor
    '  ==============================
    '
    '
    ' Have to override constructor here because no default constructor defined on base class
    Public Sub New(ByVal IPAddress As String, _
                   ByVal Port As Integer)
        ' Chains to the three-argument constructor with Nothing for the database connection
        ' string.
        MyClass.New(IPAddress, Port, Nothing)
    End Sub

    ''' <summary>
    ''' Shared constructor setup: the memory queue, the BinaryLoggers data folder (created if
    ''' absent), the disk store rooted there, and the table cache when a connection string is
    ''' supplied. A blank or whitespace string leaves m_PaintedItemLookup Nothing, which makes every
    ''' lookup method return False.
    ''' </summary>
    Private Sub CommonConstructorCode(ByVal DBConnectString As String)
        '
        ' Create BlockingQueue and BinaryDataLogger
        m_VolatileTagObservations = New BlockingQueue(Of TagObservation)(m_ConnectionRetrievalFrequencyWaitHandle)

        ' Note: Manage.GetCommonAppDataPath is NOT subject to Impersonate
        m_DataDirectory = Path.GetFullPath(Path.Combine(GetCommonAppDataPath(), "BinaryLoggers"))

        '
        ' make sure that the path exists
        If (Directory.Exists(m_DataDirectory) = False) Then
            ' CreateDirectory also builds any missing parent folders, so the company and product
            ' levels appear on first run.
            Directory.CreateDirectory(m_DataDirectory)
        End If
        '
        Me.m_TagObservations = New TagObservationStore(m_DataDirectory)

        If (String.IsNullOrWhiteSpace(DBConnectString) = False) Then
            Me.m_PaintedItemLookup = New PaintedItemLookup(DBConnectString, Me.m_DataDirectory)
        Else
            Me.m_PaintedItemLookup = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Passes an empty connection string, which removes any existing table cache in the overload
    ''' below.
    ''' </summary>
    Public Sub Restart(ByVal IPAddress As String, _
                       ByVal Port As Integer)
        Restart(IPAddress, Port, String.Empty)
    End Sub

    ''' <summary>
    ''' Points the worker at net.tcp on the given host and port and signals it; the switch happens
    ''' on the worker thread on its next pass. A non-blank connection string creates the cache if
    ''' needed or redirects an existing one, while a blank one discards the cache.
    ''' </summary>
    Public Sub Restart(ByVal IPAddress As String, _
                       ByVal Port As Integer, _
                       ByVal CoreDBConnectionString As String)

        m_DefaultEndpointAddress = New EndpointAddress(New Uri( _
                               String.Format(m_DefaultEndPointAddrString, IPAddress, Port)))

        ' The IP/port form always pairs the address with the built-in configuration name, so that
        ' endpoint entry has to exist in the application's configuration.
        m_EndPointConfigName = m_DefaultEndPointConfigName

        If (String.IsNullOrWhiteSpace(CoreDBConnectionString) = False) Then
            '
            If (Me.m_PaintedItemLookup Is Nothing) Then Me.m_PaintedItemLookup = New PaintedItemLookup(CoreDBConnectionString, Me.m_DataDirectory)
            ' An existing cache is kept and only its connection string is replaced.
            Me.m_PaintedItemLookup.CoreSqlConnectString = CoreDBConnectionString
        Else
            Me.m_PaintedItemLookup = Nothing
        End If

        ' Signalling here leaves the teardown of the current client and the new logon to the
        ' worker's next pass.
        Me.m_RestartEvent.Set()

    End Sub

    '
    '
    Public Sub Restart(ByVal EndPointName As String)
        ' An empty connection string in this form keeps the current cache as it is, unlike the
        ' IP/port overload.
        Restart(EndPointName, String.Empty)
    End Sub
    ''' <summary>
    ''' Uses a named endpoint from configuration, including its address, by clearing
    ''' m_DefaultEndpointAddress.
    ''' </summary>
    Public Sub Restart(ByVal EndPointName As String, _
                       ByVal CoreDBConnectionString As String)

        m_EndPointConfigName = EndPointName
        '
        '
        m_DefaultEndpointAddress = Nothing

        If (String.IsNullOrWhiteSpace(CoreDBConnectionString) = False) Then
            '
            If (Me.m_PaintedItemLookup Is Nothing) Then Me.m_PaintedItemLookup = New PaintedItemLookup(CoreDBConnectionString, Me.m_DataDirectory)
            Me.m_PaintedItemLookup.CoreSqlConnectString = CoreDBConnectionString
        End If

        Me.m_RestartEvent.Set()

    End Sub

#End Region

#Region "Public Properties"


    ''' <summary>
    ''' True only while the worker's client is in the Opened state. No client, or one that is still
    ''' Created, closing, closed or Faulted, reports False. A WCF client opens implicitly on its
    ''' first call, so a freshly built client counts as disconnected until the logon call.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            If (Me.m_CoreClient IsNot Nothing) Then
                Return (Me.m_CoreClient.State = ServiceModel.CommunicationState.Opened)
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Counts only the disk store; observations still waiting in the memory queue are not included.
    ''' </summary>
    Public ReadOnly Property TagObservationCount() As Integer
        Get
            Return Me.m_TagObservations.TagObservationCount
        End Get
    End Property

    ''' <summary>
    ''' Measured from m_SessionUpdateDue, which ThreadMain sets once at startup, so this is the time
    ''' since the worker began. Before that the field holds DateTime's default, and the span is very
    ''' large.
    ''' </summary>
    Public ReadOnly Property UpTime() As TimeSpan
        Get
            Return DateTime.Now - Me.m_SessionUpdateDue
        End Get
    End Property

    Public Overloads Overrides ReadOnly Property Name() As String
        Get
            Return "CoreClientControl"
        End Get
    End Property
    '
    ' This returns the current error code
    Public ReadOnly Property LastErrorCode() As ErrorCode
        Get
            Return Me.m_LastErrorCode
        End Get
    End Property
    '
    ' This returns the current error message
    Public ReadOnly Property LastErrorMessage() As String
        Get
            Return Me.m_LastErrorMessage
        End Get
    End Property
#End Region

#Region "Public Methods"

    '  Public Methods
    '  ==============
    '
    Public Function LogTagObservation(ByVal TagObs As TagObservation) As Boolean
        '
        ' Always add to the blocking queue regardless of connection status
        If (Not Me.m_VolatileTagObservations.IsFull) Then
            ' The object returned by TagObs.Clone is queued rather than TagObs itself. When the
            ' queue is full the observation is not kept, a message is logged, and False tells the
            ' caller.
            m_VolatileTagObservations.Enqueue(TagObs.Clone, m_ConnectionRetrievalFrequencyWaitHandle)
            Return True
        Else
            AppLogger.LogMsgUncond(LogLevel.Info, "Volatile TagObservations filled up, new TagObservations not added. Count=" & m_VolatileTagObservations.Count.ToString)
            Return False
        End If
    End Function
    '
    '
    Public Sub SetStationStatus(ByVal IsEnabled As Boolean, ByVal IsRunning As Boolean, ByVal ReaderOnLine As Boolean)
        ' Writes the three flags under the same lock the worker holds while sending them, then
        ' sets the event; the worker sends on its next connected pass, not here.
        SyncLock (Me.m_UpdateStationInfoEvent)
            Me.m_StationStatus.IsEnabled = IsEnabled
            Me.m_StationStatus.IsRunning = IsRunning
            Me.m_StationStatus.ReaderOnLine = ReaderOnLine
            Me.m_UpdateStationInfoEvent.Set()
        End SyncLock
    End Sub
    '
    '
    Public Function LookupUser(ByVal BadgeNumber As String, _
                               ByRef User As CALVENEXUser, _
                               ByRef RetrievedFromHost As Boolean, _
                               ByRef LocalCopyTimestamp As DateTime) As Boolean
        ' Every lookup below follows this pattern: forward to the table cache, or return False
        ' when no cache exists, leaving the ByRef outputs untouched. RetrievedFromHost and
        ' LocalCopyTimestamp are filled by the cache and never examined in this class.
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.LookupUser(BadgeNumber, User, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    '
    '
    Public Function LookupPalletIDSuffix(ByVal ReadLocation As String, _
                                         ByRef PalletIDSuffix As String, _
                                         ByRef RetrievedFromHost As Boolean, _
                                         ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.LookupPalletIDSuffix(ReadLocation, PalletIDSuffix, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    '
    '
    Public Function LookupItemBase(ByVal ItemBase As String, _
                                     ByRef RFIDItemBase As RFIDItemBaseRecord, _
                                     Optional ByRef RetrievedFromHost As Boolean = False, _
                                     Optional ByRef LocalCopyTimestamp As DateTime = Nothing) As Boolean
        ' RetrievedFromHost and LocalCopyTimestamp are optional here, so callers that do not need
        ' them may omit them.
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.LookupRFIDItemBase(ItemBase, RFIDItemBase, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    '
    '
    Public Function GetRFIDItemBases(ByRef ItemBaseList As List(Of RFIDItemBaseRecord), _
                                     ByRef RetrievedFromHost As Boolean, _
                                     ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetRFIDItemBases(ItemBaseList, RetrievedFromHost, LocalCopyTimestamp)
        End If
        '
        ' no m_PaintedItemLookup
        Return False
    End Function
    '
    '
    Public Function LookupRFIDItemBasePlusProcCode(ByVal ItemBase As String, _
                                                   ByRef RFIDItemBase As RFIDItemBaseRecord, _
                                                   ByRef ProcessCode As Byte, _
                                                   ByRef RetrievedFromHost As Boolean, _
                                                   ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.LookupRFIDItemBasePlusProcCode(ItemBase, RFIDItemBase, ProcessCode, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    Public Function LookupRFIDItemBasePlusProcCodeZAxis(ByVal ItemBase As String, _
                                                   ByRef RFIDItemBase As RFIDItemBaseRecord, _
                                                   ByRef ProcessCode As Byte, _
                                                   ByRef ZAxis As Decimal, _
                                                   ByRef RetrievedFromHost As Boolean, _
                                                   ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.LookupRFIDItemBasePlusProcCodeZAxis(ItemBase, _
                                                                              RFIDItemBase, _
                                                                              ProcessCode, _
                                                                              ZAxis, _
                                                                              RetrievedFromHost, _
                                                                              LocalCopyTimestamp)
        End If

        Return False
    End Function
    '
    '
    Public Function LookupProcessCodeFromItemBase(ByVal ItemBase As String, _
                                                  ByRef ProcessCode As Byte, _
                                                  Optional ByRef RetrievedFromHost As Boolean = False, _
                                                  Optional ByRef LocalCopyTimestamp As DateTime = Nothing) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.LookupProcessCodeFromItemBase(ItemBase, ProcessCode, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    '
    '
    Public Function LookupPaintedItemRecord(ByVal ComponentItemBase As String, _
                                     ByVal ParentItemBase As String, _
                                     ByRef PaintedItemRec As PaintedItemRecord, _
                                     ByRef RetrievedFromHost As Boolean, _
                                     ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.LookupPaintedItemRecord(ComponentItemBase, ParentItemBase, PaintedItemRec, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function

    Public Function LookupComponentItemBase(ByVal ComponentItemBase As String, _
                                     ByRef PaintedItemRec As PaintedItemRecord, _
                                     ByRef RetrievedFromHost As Boolean, _
                                     ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.LookupComponentItemBase(ComponentItemBase, PaintedItemRec, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    '
    '
    Public Function GetAllPaintedItems(ByRef PaintedItemList As List(Of PaintedItemRecord), _
                                    ByRef RetrievedFromHost As Boolean, _
                                    ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            ' Same cache call as GetByParentItemColor, but with Nothing in place of a parent
            ' colour.
            Return Me.m_PaintedItemLookup.GetPaintedItems(Nothing, PaintedItemList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function

    '
    '
    Public Function GetByParentItemColor(ByVal ParentItemColor As String, _
                                    ByRef PaintedItemList As List(Of PaintedItemRecord), _
                                    Optional ByRef RetrievedFromHost As Boolean = False, _
                                    Optional ByRef LocalCopyTimestamp As DateTime = Nothing) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetPaintedItems(ParentItemColor, PaintedItemList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function

    Public Function GetFinishPaintedItemColorsByParent(ByVal ParentItemColor As String, _
                                                ByRef FinishPaintedItemList As List(Of FinishPaintedItemRecord), _
                                                ByRef RetrievedFromHost As Boolean, _
                                                ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetFinishPaintedItemColorByParent(ParentItemColor, FinishPaintedItemList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function

    Public Function GetGlazeItemsByParentItemColor(ByVal ParentItemColor As String, _
                                                ByRef GlazedItemList As List(Of GlazeItemRecord), _
                                                ByRef RetrievedFromHost As Boolean, _
                                                ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetGlazeItems(ParentItemColor, GlazedItemList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function

    Public Function GetPaintedItemByComponentItemAndParentItemColor(ByVal ComponentItemBase As String, ByVal ParentItemColor As String, _
                                    ByRef PaintedItem As PaintedItemRecord, _
                                    Optional ByRef RetrievedFromHost As Boolean = False, _
                                    Optional ByRef LocalCopyTimestamp As DateTime = Nothing) As Boolean

        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetPaintedItemByComponentItemAndParentItemColor(ComponentItemBase, ParentItemColor, _
                                                                                          PaintedItem, RetrievedFromHost, LocalCopyTimestamp)
        End If
        Return False
    End Function

    '
    '
    Public Function GetUniqueParentItemColors(ByRef ParentItemColorList As List(Of String), _
                                    ByRef RetrievedFromHost As Boolean, _
                                    ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetUniqueParentItemColors(ParentItemColorList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    '
    '
    Public Function GetColorsFromMasterTable(ByRef MasterColorList As List(Of MasterItemRecord), _
                                             ByRef RetrievedFromHost As Boolean, _
                                             ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetColorsFromMasterTable(MasterColorList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function

    Public Function GetGlazeColorsFromMasterTable(ByRef MasterGlazeColorList As List(Of MasterItemRecord), _
                                                     ByRef RetrievedFromHost As Boolean, _
                                                     ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetGlazeColorsFromMasterTable(MasterGlazeColorList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    '
    '
    Public Function GetWW2GLZColorsFromMasterTable(ByRef MasterGlazeColorList As List(Of MasterItemRecord), _
                                                     ByRef RetrievedFromHost As Boolean, _
                                                     ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetWW2GLZColorsFromMasterTable(MasterGlazeColorList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    Public Function GetSPCCHRColorsFromMasterTable(ByRef MasterSPCCHRColorList As List(Of MasterItemRecord), _
                                                            ByRef RetrievedFromHost As Boolean, _
                                                            ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetSPCCHRColorsFromMasterTable(MasterSPCCHRColorList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function

    Public Function GetANTCFGFromMasterTable(ByRef MasterANTCFGList As List(Of MasterItemRecord), _
                                                         ByRef RetrievedFromHost As Boolean, _
                                                         ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetANTCFGFromMasterTable(MasterANTCFGList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    '
    '
    Public Function GetItemsFromMasterTable(ByVal RecordType As String, _
                                            ByVal CodeData2 As String, _
                                            ByRef MasterList As List(Of MasterItemRecord), _
                                            ByRef RetrievedFromHost As Boolean, _
                                            ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetItemsFromMasterTable(RecordType, CodeData2, MasterList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    ''' <summary>
    ''' Overload without CodeData2; it forwards to the cache's matching overload.
    ''' </summary>
    Public Function GetItemsFromMasterTable(ByVal RecordType As String, _
                                            ByRef MasterList As List(Of MasterItemRecord), _
                                            ByRef RetrievedFromHost As Boolean, _
                                            ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetItemsFromMasterTable(RecordType, MasterList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function
    '
    '
    Public Function GetItemsFromMasterTableXRefGroupingTypeCode1(ByVal GroupingType As String, _
                                            ByVal Code1 As String, _
                                            ByRef MasterList As List(Of MasterItemRecord), _
                                            ByRef RetrievedFromHost As Boolean, _
                                            ByRef LocalCopyTimestamp As DateTime) As Boolean
        If (Me.m_PaintedItemLookup IsNot Nothing) Then
            Return Me.m_PaintedItemLookup.GetItemsFromMasterTableXRefGroupingTypeCode1(GroupingType, Code1, MasterList, RetrievedFromHost, LocalCopyTimestamp)
        End If

        Return False
    End Function

#End Region

#Region "ThreadManager overrides"

    ''' <summary>
    ''' Asks the core for a tag's repair count over its own short-lived client, separate from the
    ''' worker's m_CoreClient. It only calls once the worker holds an error-free logon reply. It
    ''' returns -1 both when no logon exists and when the call throws. A throw also aborts this
    ''' client and tears down the worker's client through ClearSessionId, so the worker has to log
    ''' on again.
    ''' </summary>
    Public Function GetTagRepairCount(ByVal TagUniqueId As System.UInt64) As Integer
        Dim RetVal As Integer = -1
        Dim CoreClient As CabineTRACKDataClient

        If (Me.m_DefaultEndpointAddress Is Nothing) Then
            CoreClient = New CabineTRACKDataClient(Me.m_EndPointConfigName)
        Else
            CoreClient = New CabineTRACKDataClient(Me.m_EndPointConfigName, Me.m_DefaultEndpointAddress)
        End If

        Try

            If (Me.TestForValidLogon()) Then
                RetVal = CoreClient.GetTagRepairCount(TagUniqueId)
            End If
            ' Close runs on the success path, including when the logon check skipped the call; the
            ' catch uses Abort instead.
            CoreClient.Close()

        Catch ex As Exception
            RetVal = -1
            CoreClient.Abort()
            Me.ClearSessionId()
            AppLogger.LogMsg(LogLevel.Error, "Tag Repait Count Request failed due to ", ex)
        Finally
            CoreClient = Nothing
        End Try
        Return RetVal
    End Function


    ''' <summary>
    ''' Fetches a glaze pallet list over its own short-lived client. reply is never Nothing on
    ''' return: a missing logon yields NotAuthorized, and a thrown call or a Nothing result yields
    ''' ServerFault. The return value is Not reply.IsError. A throw also tears down the worker's
    ''' client through ClearSessionId.
    ''' </summary>
    Public Function GetGlazePalletByPalletID(ByVal PalletID As String, ByRef reply As GlazePalletListResponse) As Boolean
        reply = Nothing

        Dim CoreClient As CabineTRACKDataClient

        If (Me.m_DefaultEndpointAddress Is Nothing) Then
            CoreClient = New CabineTRACKDataClient(Me.m_EndPointConfigName)
        Else
            CoreClient = New CabineTRACKDataClient(Me.m_EndPointConfigName, Me.m_DefaultEndpointAddress)
        End If

        Try

            If (Me.TestForValidLogon()) Then
                reply = CoreClient.GetGlazePalletByPalletID(PalletID)
            Else
                reply = New GlazePalletListResponse(ErrorCode.NotAuthorized, "No logon to core")
            End If
            CoreClient.Close()

        Catch ex As Exception
            CoreClient.Abort()
            Me.ClearSessionId()
            reply = New GlazePalletListResponse(ErrorCode.ServerFault, ex.Message)
            AppLogger.LogMsg(LogLevel.Error, "Glaze Pallet Request failed due to ", ex)
        Finally
            CoreClient = Nothing
        End Try
        If (reply Is Nothing) Then
            reply = New GlazePalletListResponse(ErrorCode.ServerFault, "Null Reference for GlazePalletListResponse")
        End If
        Return Not reply.IsError
    End Function

    '
    '   This is the Thread entry point, override of ThreadManager
    Protected Overloads Overrides Sub ThreadMain()
        ' Worker loop run by ThreadManager. Each pass polls shutdown for 10 ms and then handles a
        ' pending restart. It then either tries to log on (disconnected) or sends station status,
        ' stored and queued observations and the periodic table copy (connected). Finally it
        ' blocks in WaitAny until one of four handles fires or WaitTime elapses. An exception in a
        ' pass is logged and the loop carries on. Only the shutdown path ends it, after which the
        ' client is logged off and released.
        Dim i As Integer
        Dim WaitHandles() As WaitHandle
        Dim Exiting As Boolean
        Dim WaitingToRestart As Boolean
        Dim Accum As Stopwatch
        Dim WaitTime As Integer
        Dim NextPaintedItemCopy As DateTime


        'DEBUG Stub
        If ThreadScaffold(AppLogRole.CALVENEX) = True Then
            ' When ThreadScaffold returns True, neither the store's Open nor the loop runs.
            Exit Sub
        End If

        '
        ' One time initialization
        '
        '       When will next session Id update occur?
        Me.m_SessionUpdateDue = DateTime.Now
        Me.m_LastSessionEventTime = DateTime.Now.Subtract(New TimeSpan(0, 0, 10))
        ' Opens the disk store before any pass can append to it or read from it.
        Me.m_TagObservations.Open()

        ' The index WaitAny returns is only compared with WaitTimeout. Which handle woke the loop
        ' does not matter, because each pass rechecks every condition itself. Manual-reset events
        ' stay signalled until the code resets them, so they keep waking the wait until handled.
        WaitHandles = {Me.m_UpdateStationInfoEvent, _
                       Me.m_VolatileTagObservations.WaitDequeue, _
                      Me.m_RestartEvent, _
                      Me.ShutdownEvent}

        Exiting = False
        WaitingToRestart = False


        Accum = New Stopwatch
        ' While disconnected, the wait lasts at most 5 s. The connected branch switches this to 15
        ' s, and nothing sets it back after a later disconnect.
        WaitTime = m_SessionIdRetrievalFrequencyAfterDBFailure
        ' The first table copy is attempted 30 seconds after start, provided the worker is
        ' connected by then; later times come from GetNextRandomCopyTime or a 10-minute retry.
        NextPaintedItemCopy = DateTime.Now.AddSeconds(30)

        ' 1 ms makes the wait before the first logon effectively nothing.
        Me.m_ReTryTime = 1

        Accum.Start()

        Do
            Try
                ' On shutdown, the whole memory queue goes to disk, not just 26 items, because the
                ' limit passed is the queue's full count.
                If (Me.ShutdownEvent.WaitOne(10, False)) Then
                    Exiting = True

                    If (Not Me.m_VolatileTagObservations.IsEmpty) Then
                        Me.CopyVolatileTagObsToStore(Me.m_VolatileTagObservations.Count)
                    End If
                    '
                    ' Don't exit here, do a orderly loop exit
                    '
                Else
                    ' A restart is handled before the connected check. The pass that sees it
                    ' therefore runs against the new, not-yet-opened client and takes the logon
                    ' branch.
                    If (Me.m_RestartEvent.WaitOne(0, False)) Then
                        ' Here we will dispose of the current Web client after logging out (if already logged in)
                        ' and will create the new.
                        Me.ClearSessionId()
                        '
                        ' clear the current state of the signal
                        Me.m_RestartEvent.Reset()

                        '
                        ' Must have a valid logon to do pretty much anything
                        '
                        RaiseEvent ConnectionStatusChanged(Me, False, Nothing)

                        ' Same endpoint choice as the one-off request methods: the configuration
                        ' name alone, or the configuration name plus an explicit address.
                        If (Me.m_DefaultEndpointAddress Is Nothing) Then
                            Me.m_CoreClient = New CabineTRACKDataClient(Me.m_EndPointConfigName)
                        Else
                            Me.m_CoreClient = New CabineTRACKDataClient(Me.m_EndPointConfigName, Me.m_DefaultEndpointAddress)
                        End If

                        '
                        ' (re) starts this timer
                        Accum = Stopwatch.StartNew
                    End If

                    ' Disconnected branch. Up to 26 queued observations move to disk on each pass,
                    ' so the memory queue keeps draining while the core is away.
                    If (Me.IsConnected = False) Then     ' no valid session id, try to obtain
                        '
                        ' the core is not there
                        '
                        Me.CopyVolatileTagObsToStore(25)
                        ' WaitingToRestart becomes True only after a successful logon, so this
                        ' block reports a lost connection once per drop rather than on every
                        ' disconnected pass.
                        If (WaitingToRestart) Then
                            '
                            ' restart the timer so that next disconnect can be given a 5 second delay
                            Accum = Stopwatch.StartNew
                            '
                            ' tell everyone that we are now disconnected
                            RaiseEvent ConnectionStatusChanged(Me, False, Nothing)
                            '
                            ' only want to send the message one time and
                            ' have seen a weird endless loop of disconnect connect messages.
                            WaitingToRestart = False
                        End If

                        ' 
                        ' Rule is wait at least 5 seconds
                        If (Accum.ElapsedMilliseconds > Me.m_ReTryTime) Then
                            ' Reset zeroes and stops the stopwatch. The failure and rejection
                            ' paths below restart it, so the next gap counts from this attempt.
                            ' After a successful logon it is restarted only when the drop is
                            ' noticed.
                            Accum.Reset()
                            ' TryForSessionId is True when the core replied to the logon, with
                            ' or without an error. On failure the timer restarts and the next
                            ' attempt waits another m_ReTryTime.
                            If (Not Me.TryForSessionId) Then
                                '
                                ' failed to log on, give it a kick up the rear end
                                Accum = Stopwatch.StartNew
                            Else     ' pick up in StationLogOnReply

                                '
                                ' what kind of error did we get here?, treatment depends on the type
                                If Me.m_StationLogOnReply.IsError Then
                                    ' Error codes not listed here keep the previous m_ReTryTime,
                                    ' which starts at 1 ms.
                                    Select Case Me.m_StationLogOnReply.ErrCode
                                        '
                                        ' For now any Error == Logon down time
                                        Case ErrorCode.NotAuthorized        ' due to core restart usually?
                                            ' NotAuthorized waits the one-minute gap, despite the
                                            ' constant's name.
                                            Me.m_ReTryTime = m_SessionIdRetrievalFrequencyAfterServerFault
                                        Case ErrorCode.DatabaseError        ' database!!!
                                            Me.m_ReTryTime = m_SessionIdRetrievalFrequencyAfterDBFailure
                                        Case ErrorCode.ServerFault          ' core code produced exception
                                            ' Probably a annoying coding bug or network BS error???
                                            Me.m_ReTryTime = m_SessionIdRetrievalFrequencyAfterDBFailure
                                    End Select
                                    Accum = Stopwatch.StartNew
                                    ' The rejected logon left the channel open; the restart drops
                                    ' it, so the next logon waits m_ReTryTime.
                                    Me.m_RestartEvent.Set()

                                Else
                                    '
                                    ' Session Id no - error, ready to send information to the host
                                    WaitingToRestart = True
                                    '
                                    ' tell the update status event that it needs to get it's info out
                                    Me.m_UpdateStationInfoEvent.Set()
                                    ' Listeners receive the logon reply along with the connected
                                    ' state.
                                    RaiseEvent ConnectionStatusChanged(Me, True, Me.m_StationLogOnReply)
                                End If
                            End If
                        End If

                    Else

                        ' Connected branch. A pending status push goes out first. The event is
                        ' reset before sending, so a SetStationStatus call that arrives during the
                        ' send sets it again for the next pass.
                        If (Me.m_UpdateStationInfoEvent.WaitOne(0, False)) Then
                            Me.m_UpdateStationInfoEvent.Reset()

                            Me.StationUpdateStatusVer4()

                        End If
                        '
                        ' the core is there

                        If (Me.m_TagObservations.IsEmpty = False) Then
                            '
                            ' OK log all obs from the local file
                            Me.CopyVolatileTagObsToStore(25)

                            ' The present logic is that if the table difference is large
                            '   (8 hours) then have to make clear space. 
                            ' The existing implementation of clear space is to remove the oldest
                            '   tags.

                            Dim TagObsOrder As Integer = 0
                            Dim TagObs As TagObservation = Nothing
                            Dim StationLogReply As StationReply_v2

                            ' Queued items are appended to the store before sending, and sending
                            ' then draws from the store through GetOldest, so nothing bypasses the
                            ' store while it holds items. The loop makes at most 26 attempts,
                            ' because i is checked against 25 before its increment.
                            i = 0
                            While (m_TagObservations.IsEmpty = False) AndAlso (i <= 25)
                                i = i + 1
                                ' A False from GetOldest just uses up one of the 26 iterations.
                                If (m_TagObservations.GetOldest(TagObsOrder, TagObs)) Then
                                    ' A throw here abandons the pass with the record still in the
                                    ' store.
                                    StationLogReply = m_CoreClient.LogTagObservation_v2(TagObs)
                                    ' A DuplicateTagProduced error is treated like a success: the
                                    ' record is deleted and DuplicateTagProduced is raised as
                                    ' well. Any other error leaves the record in place, so the
                                    ' next iteration sends it again.
                                    Dim IsDuplicate As Boolean = (StationLogReply.IsError AndAlso (StationLogReply.ErrCode = ErrorCode.DuplicateTagProduced))

                                    '
                                    ' Called when everything with the TagObs is OK still some caveats
                                    If (IsDuplicate OrElse StationLogReply.IsError = False) Then

                                        ' Copy sucessful
                                        '   so delete the existing tag
                                        m_TagObservations.DeleteTagObservation(TagObsOrder)
                                        RaiseEvent TagObservationSent(Me, m_TagObservations.TagObservationCount)
                                        If (IsDuplicate) Then
                                            '
                                            ' from the duplicate revenue protection
                                            RaiseEvent DuplicateTagProduced(TagObs, False)
                                        End If
                                    End If
                                End If
                            End While
                        Else
                            ' Checks the current state of the blocking queue
                            ' and if tag observations available attempt to log
                            ' them at the core
                            i = 0
                            ' Empty disk store: send straight from memory. Peek leaves the item
                            ' queued until the core accepts it, so a rejected reply resends the
                            ' same item on the next iteration, at most 26 times per pass. A thrown
                            ' call leaves it queued too.
                            While (Me.m_VolatileTagObservations.IsEmpty = False) AndAlso (i <= 25)
                                i = i + 1
                                Dim StationReply As StationReply_v2 = Me.m_CoreClient.LogTagObservation_v2(Me.m_VolatileTagObservations.Peek())
                                Dim IsDuplicate As Boolean = (StationReply.IsError AndAlso (StationReply.ErrCode = ErrorCode.DuplicateTagProduced))
                                If (IsDuplicate OrElse (StationReply.IsError = False)) Then
                                    Dim TagObs As TagObservation = Me.m_VolatileTagObservations.Dequeue()
                                    ' The count reported is the disk store's, which this
                                    ' memory-queue send does not change.
                                    RaiseEvent TagObservationSent(Me, Me.m_TagObservations.TagObservationCount())
                                    If (IsDuplicate) Then
                                        RaiseEvent DuplicateTagProduced(TagObs, False)
                                    End If
                                End If
                            End While
                        End If
                        '
                        ' To copy Paint tables from to the Core upon timer expiry.
                        ' This code would set the timer to reset on next attempt
                        ' irrespective of the success of the attempt
                        '
                        If (Not Me.m_PaintedItemLookup Is Nothing And DateTime.Now >= NextPaintedItemCopy) Then
                            '
                            ' This will try to copy the Host Paint and related tables 
                            ' to the local SQL CE database
                            '
                            If Me.m_PaintedItemLookup.CopyHostTable() Then
                                ' Success schedules the next copy for a random minute between
                                ' 06:00 and 07:00, and the log reports how many failures came
                                ' before it.
                                NextPaintedItemCopy = GetNextRandomCopyTime()
                                AppLogger.LogMsg(LogLevel.Info, "Paint based processing connected to core after {0} tries. Next attempt at {1}", mConsecutiveFailedAttempts.ToString, NextPaintedItemCopy.ToString)
                                '
                                ' Copy was successful reset mConsecutiveFailedAttempts to 0
                                mConsecutiveFailedAttempts = 0
                            Else
                                '
                                ' Run another copy attempt if reasonables
                                mConsecutiveFailedAttempts += 1
                                ' Worked example: failures one to four each retry after 10
                                ' minutes; the fifth pushes the next attempt to the next random
                                ' morning slot and resets the count.
                                If (mConsecutiveFailedAttempts > 4) Then
                                    ' Purpose of the time here is that if the atempt to get fresh data from Core
                                    ' fails more than a few consective times return usings data
                                    ' This could be important 
                                    NextPaintedItemCopy = GetNextRandomCopyTime()

                                    AppLogger.LogMsg(LogLevel.Warning, "Paint based processing DID NOT connects to core after {0} tries. Next attempt at {1}", mConsecutiveFailedAttempts.ToString, NextPaintedItemCopy.ToString)
                                    mConsecutiveFailedAttempts = 0     ' Reset all ready for the next time around
                                Else
                                    NextPaintedItemCopy = DateTime.Now.AddMinutes(10)
                                End If
                            End If
                        End If
                        ' Once a connected pass has run, every later wait uses 15 s.
                        WaitTime = m_SessionIdRetrievalFrequency
                    End If
                    i = WaitHandle.WaitAny(WaitHandles, WaitTime, False)
                    ' A timeout with no handle signalled still pushes station status when
                    ' connected, so an idle station reports roughly every 15 seconds.
                    If (i = WaitHandle.WaitTimeout) Then
                        If (Me.IsConnected()) Then
                            Me.StationUpdateStatusVer4()

                        End If
                    End If
                End If
            Catch ex As Exception
                ' Logged at Fatal but not rethrown. The Do continues, and since WaitAny is skipped
                ' after a throw, the next pass starts at once.
                AppLogger.LogMsg(LogLevel.Fatal, "Error in thread managed loop", ex)
            End Try

        Loop Until (Exiting = True)

        ' clean up our mess
        Me.ClearSessionId()

    End Sub

#End Region

#Region "Private methods"

    ''' <summary>
    ''' True only when a logon reply exists and carries no error; GetTagRepairCount and
    ''' GetGlazePalletByPalletID call it from caller threads.
    ''' </summary>
    Private Function TestForValidLogon() As Boolean
        SyncLock (Me.m_StationLogOnReply)
            Return ((Me.m_StationLogOnReply IsNot Nothing) AndAlso Me.m_StationLogOnReply.IsError = False)
        End SyncLock
    End Function

    ''' <summary>
    ''' Logon replies are passed here as a CoreMessage, and only their code and text are kept.
    ''' </summary>
    Private Sub SetLastError(ByVal StationLogOnMessage As CoreMessage)
        Me.m_LastErrorCode = StationLogOnMessage.ErrCode
        Me.m_LastErrorMessage = StationLogOnMessage.ErrMsg
    End Sub

    ''' <summary>
    ''' Logs off only when the channel is Opened, then closes it. A Faulted channel is aborted,
    ''' because closing a faulted WCF channel throws, and any exception along the way also ends in
    ''' Abort. The Finally leaves m_CoreClient Nothing, so IsConnected stays False until a restart
    ''' builds a new client.
    ''' </summary>
    Private Sub ClearSessionId()
        '
        ' This code restructured to be more clean and cope
        ' with both CommunicationState.Faulted State and others.
        Try
            If (m_CoreClient Is Nothing = False) Then
                If (m_CoreClient.State <> ServiceModel.CommunicationState.Faulted) Then
                    If Me.IsConnected Then
                        Me.m_CoreClient.StationLogOff()
                    End If
                    m_CoreClient.Close()
                Else
                    m_CoreClient.Abort()
                End If
            End If

        Catch ex As Exception
            m_CoreClient.Abort()
        Finally
            Me.m_CoreClient = Nothing
        End Try

        Me.m_Session_Id = Nothing

    End Sub

    ''' <summary>
    ''' Moves observations from the memory queue to the disk store one Dequeue and Append at a time,
    ''' raising TagObservationStored after each. The loop test is CopyCount &lt;= max, so up to max
    ''' + 1 items move: a call with 25 moves at most 26. It returns the number moved, and an empty
    ''' queue returns 0.
    ''' </summary>
    Private Function CopyVolatileTagObsToStore(ByVal max As Integer) As Integer
        Dim CopyCount As Integer

        CopyCount = 0
        '
        ' Algorithim will copy from the main LIFO to non-volatile store
        While (Not Me.m_VolatileTagObservations.IsEmpty) AndAlso (CopyCount <= max)
            CopyCount = CopyCount + 1
            Me.m_TagObservations.Append(Me.m_VolatileTagObservations.Dequeue)
            RaiseEvent TagObservationStored(Me, Me.m_TagObservations.TagObservationCount)
        End While

        Return CopyCount

    End Function


    ' Strictly this is not the session Id but the reconnection Id
    Private Function TryForSessionId() As Boolean

        ' True whenever the core answered, even with an error reply; the caller inspects
        ' m_StationLogOnReply to tell a rejection from a good logon.
        Dim retVal As Boolean = False

        Try
            '
            ' Should not have a valid log on at this point
            Dim LastErrCode As ErrorCode = Me.m_StationLogOnReply.ErrCode
            SyncLock (Me.m_StationLogOnReply)
                ' On a freshly built client this is the first call, so it also opens the channel
                ' implicitly, which is what later makes IsConnected True.
                Me.m_StationLogOnReply = Me.m_CoreClient.StationLogOn_v2()
                retVal = (Me.m_StationLogOnReply IsNot Nothing)
                ' SetLastError runs for every reply received, including error replies, so
                ' LastErrorCode follows the latest logon answer.
                SetLastError(Me.m_StationLogOnReply)
            End SyncLock

        Catch ex As Exception
            ' Any throw, including one from a client that is Nothing, records NoResponse and
            ' requests a restart, so the next pass builds a new client. The False result makes the
            ' caller restart its retry timer.
            Me.m_LastErrorCode = ErrorCode.NoResponse
            Me.m_LastErrorMessage = ex.Message
            m_RestartEvent.Set()
        End Try

        Return retVal

    End Function

    ''' <summary>
    ''' Pushes the current ClientStatus with SetStationStatus_v2 and does not read a reply. A throw,
    ''' including one from a client that is Nothing, sets m_RestartEvent, so the worker rebuilds the
    ''' client and logs on again.
    ''' </summary>
    Private Sub StationUpdateStatusVer4()

        ' should have checked for valid client earlier
        ' We do not care about the reply since we are one way
        Try
            ' The same lock as SetStationStatus, so the three fields go out together.
            SyncLock (Me.m_UpdateStationInfoEvent)
                m_CoreClient.SetStationStatus_v2(Me.m_StationStatus)
            End SyncLock
        Catch ex As Exception
            ' problem at the other end, restart to check session Id status
            m_RestartEvent.Set()
        End Try
    End Sub

    ''' <summary>
    ''' Picks the next table-copy time: 06:mm:30 on today's date, with mm drawn from 0 to 59, moved
    ''' to tomorrow when it is less than one hour away. Example: at 05:30 with mm = 20, 06:20:30 is
    ''' 50 minutes ahead, so the result is 06:20:30 tomorrow. At 14:00 the difference is negative,
    ''' so tomorrow's slot is used as well.
    ''' </summary>
    Private Function GetNextRandomCopyTime() As DateTime
        Dim _timeOffset As Integer = New Random().Next(60)
        Dim CopyTimeOfDay As New TimeSpan(6, _timeOffset, 30)
        ' These values lie between 06:00:30 and 06:59:30, inside the 0 to 23:59:59 range, so the
        ' clamp leaves them unchanged.
        ApplyTimeRanage(CopyTimeOfDay)

        Dim dtAfterTimeNow As DateTime = DateTime.Now.Date.Add(CopyTimeOfDay)
        If (dtAfterTimeNow.Subtract(DateTime.Now).TotalHours < 1) Then
            dtAfterTimeNow = dtAfterTimeNow.AddDays(1)
        End If
        Return dtAfterTimeNow


    End Function

    ''' <summary>
    ''' Clamps Value in place: a negative span becomes zero, and anything past 23:59:59 becomes
    ''' 23:59:59.
    ''' </summary>
    Private Shared Sub ApplyTimeRanage(ByRef Value As TimeSpan)

        If (Value.CompareTo(MinimumDelay) < 0) Then
            Value = MinimumDelay
        ElseIf (Value.CompareTo(MaximumDelay) > 0) Then
            Value = MaximumDelay
        End If

    End Sub

#End Region

End Class

#End Region
