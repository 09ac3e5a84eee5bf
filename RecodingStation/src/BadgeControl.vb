Imports System.Threading
Imports RenleTro
Imports RenleTro.Logger
Imports RenleTro.Threading
Imports Recoding_Station.UI.Kiosk

''' <summary>
''' This class initiates and maintains a serial connection to the scanner, and works with
''' the Main class to keep track of the active state.
''' </summary>
''' <remarks></remarks>
Public Class BadgeControl
    Inherits ThreadManager

#Region " Class and Override Members "

    ''' <summary>
    ''' A user-defined name for this object, used to identify which object has printed the latest output if there are multiple objects in existence.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property Name() As String
        Get
            Return "Badge Control"
        End Get
    End Property

    ''' <summary>
    ''' Begin running a thread that constantly attempts to connect to the scanner, and when successful, initializes and enters a loop.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub ThreadMain()

        Try

            ' The array order fixes the WaitAny result: 0 is shutdown, 1 is the inactivity timer
            ' reset, 2 is a barcode read.
            Dim waitHandles As WaitHandle() = {Me.ShutdownEvent, mInactiveEvent, mBarcodeRead}
            Dim exitFlag As Boolean = False
            Dim waitResult As Integer = -1
            Do
                Try
                    ' Shutdown only ends the loop after the current pass, so a pending reconnect
                    ' attempt still runs once more.
                    If Me.ShutdownEvent.WaitOne(0, False) Then
                        exitFlag = True
                    End If

                    ' With no reader configured, the loop only times inactivity and never tries to
                    ' connect.
                    If mNoBadgeReader OrElse IsConnected Then
                        ' The timeout is the time left before inactivity. A timeout, or a wake-up
                        ' from either event, makes the loop recompute it.
                        waitResult = WaitHandle.WaitAny(waitHandles, Me.MillisecondsUntilInactive, False)
                        Select Case waitResult
                            Case 0       'Shutdown event

                            Case 1       'mInactive event
                                ' Both events are manual-reset. Without the Reset, WaitAny would
                                ' return at once on every pass and spin.
                                mInactiveEvent.Reset()

                            Case 2       'mBarcodeRead (a barcode has been sent and is waiting to be read)
                                mBarcodeRead.Reset()
                        End Select
                    Else
                        ' On failure this sleeps about a second, which limits reconnect attempts
                        ' to roughly one per second.
                        InitializeBarcodeReader()
                    End If

                    ' TimeSpan.MinValue disables the timeout. The 500 ms margin counts a wait that
                    ' ended just short of the deadline as expired. Inactivity is raised once per
                    ' active period, because the state drops to Inactive right after.
                    If mActivityTimeout <> TimeSpan.MinValue AndAlso mCurrentState = RunState.Active AndAlso Me.MillisecondsUntilInactive < 500 Then
                        RaiseEvent Inactivity(Me)
                        mCurrentState = RunState.Inactive
                    End If

                Catch ex As Exception
                    AppLogger.LogMsg(LogLevel.Warn, Session.KioskBadgeControlErrorInThreadLoop, ex)
                End Try
            Loop While Not exitFlag

            If mBarcodeCom IsNot Nothing Then
                mBarcodeCom.Disconnect()
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warn, Session.KioskBadgeControlErrorInThreadLoop, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Attempts to connect and initialize the barcode reader and/or receiver.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeBarcodeReader()

        Dim strError As String = Nothing
        ' A location id takes priority over a COM port. The property setters clear the other
        ' value, so normally only one is set.
        If mLocationId <> -1 Then
            strError = ConnectToReceiver(mLocationId)
        ElseIf Not String.IsNullOrEmpty(mComPort) Then
            strError = ConnectToScanner(mComPort)
        Else
            strError = "No Com Port or Location Id specified."
        End If

        If Not String.IsNullOrEmpty(strError) Then
            Thread.Sleep(1000) 'Wait another second
        Else
            If mBarcodeCom.IsConnected Then
            End If
        End If

    End Sub

    ''' <summary>
    ''' Connects and initializes the scanner if a com port is specified.
    ''' </summary>
    ''' <param name="ComPortName"></param>
    ''' <returns>An error message or Nothing if successful.</returns>
    ''' <remarks></remarks>
    Private Function ConnectToScanner(ByVal ComPortName As String) As String

        ' The BarcodeComm instance is reused across reconnects, so its handler is attached only
        ' once. An existing connection is closed before the next attempt.
        If mBarcodeCom Is Nothing Then
            mBarcodeCom = New BarcodeComm
            AddHandler mBarcodeCom.RxBarcode, AddressOf Onmybarcodexbarcode_RxBarcode
        Else
            mBarcodeCom.Disconnect()
        End If

        If Not String.IsNullOrEmpty(ComPortName) Then
            mBarcodeCom.Connect(ComPortName)
        End If
        If Not mBarcodeCom.IsConnected Then
            Return "Unable to connect to scanner."
        End If
        Return Nothing

    End Function

    ''' <summary>
    ''' Connects and initializes the barcode reader that receives input from scanners.
    ''' </summary>
    ''' <param name="locationId">The location id to connect to.</param>
    ''' <returns>An error message or Nothing if successful.</returns>
    ''' <remarks></remarks>
    Private Function ConnectToReceiver(ByVal locationId As Integer) As String

        If mBarcodeCom Is Nothing Then
            mBarcodeCom = New BarcodeComm
            AddHandler mBarcodeCom.RxBarcode, AddressOf Onmybarcodexbarcode_RxBarcode
        Else
            mBarcodeCom.Disconnect()
        End If

        If locationId >= 0 Then
            ' The USB receiver link is fixed at 9600 baud, 8 data bits, no parity, 1 stop bit,
            ' with XON/XOFF flow control.
            Dim ftdiConnection As New RenleTro.FTDI.FTDIUSBConnection(CUInt(locationId), 9600, RenleTro.FTDI.FTDI.Data_Bits.BITS_8, RenleTro.FTDI.FTDI.Parity.NONE, RenleTro.FTDI.FTDI.Stop_Bits.STOP_BIT_1, RenleTro.FTDI.FTDI.Flow_Control.XON_XOFF)
            mBarcodeCom.Connect(ftdiConnection)
        End If
        If Not mBarcodeCom.IsConnected Then
            Return "Unable to connect to scanner."
        End If
        Return Nothing

    End Function

#End Region

#Region " Fields and Constructors "

    Protected mComPort As String = ""
    ''' <summary>
    ''' -1 means no USB location is set. Valid ids are 0 or greater.
    ''' </summary>
    Protected mLocationId As Integer = -1
    Protected mNoBadgeReader As Boolean = False

    Protected mBarcodeCom As BarcodeComm

    Protected mLastActivityTime As DateTime

    Protected mActivityTimeout As TimeSpan
    Protected mUser As CabineTRACK.CALVENEX.CALVENEXUser
    Protected mInactiveEvent As ManualResetEvent
    Protected mBarcodeRead As ManualResetEvent
    Protected mCurrentState As RunState = RunState.Inactive

    ''' <summary>
    ''' Timeouts are clamped to 30 seconds through 12 hours. TimeSpan.MinValue is exempt and means
    ''' never go inactive.
    ''' </summary>
    Friend Shared ReadOnly InactivityMax As New TimeSpan(12, 0, 0)
    Friend Shared ReadOnly InactivityMin As New TimeSpan(0, 0, 30)

    Protected Enum RunState
        Inactive = 0
        Active = 1
        LoggedOut = 2
        LoggedIn = 3
    End Enum

    ''' <summary>
    ''' Sets the flag for using serial ports as the input source.
    ''' </summary>
    ''' <param name="ComPort">The com port to connect to.</param>
    ''' <param name="ActivityTimeout">The time period the badge control will wait to be "inactive" before signalling an inactivity event.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ComPort As String, ByVal ActivityTimeout As TimeSpan)
        Me.New(ActivityTimeout)

        Me.ComPort = ComPort
        mNoBadgeReader = False
    End Sub

    ''' <summary>
    ''' Sets the flag for using USB as the input source.
    ''' </summary>
    ''' <param name="LocationId">The location id to connect to.</param>
    ''' <param name="ActivityTimeout">The time period the badge control will wait to be "inactive" before signalling an inactivity event.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal LocationId As UInteger, ByVal ActivityTimeout As TimeSpan)
        Me.New(ActivityTimeout)

        Me.LocationId = LocationId
        mNoBadgeReader = False
    End Sub

    ''' <summary>
    ''' Sets the flag for using USB as the input source. Reader id will be discovered through autoconnect.
    ''' </summary>
    ''' <param name="ActivityTimeout">The time period the badge control will wait to be "inactive" before signalling an inactivity event.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal ActivityTimeout As TimeSpan)

        mComPort = Nothing
        mLocationId = -1
        mNoBadgeReader = True

        ' The parameter is passed ByRef, so the local ActivityTimeout is replaced by the clamped
        ' value before it is stored. For example, 10 s becomes 30 s.
        NormalizeInactivityTimespan(ActivityTimeout)
        mActivityTimeout = ActivityTimeout

        mInactiveEvent = New ManualResetEvent(False)
        mBarcodeRead = New ManualResetEvent(False)
        mLastActivityTime = Now

    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Handles a barcode read.
    ''' </summary>
    ''' <param name="sender">The BadgeControl that raised the event (usually Me).</param>
    ''' <param name="BarcodeData">The string received.</param>
    ''' <remarks></remarks>
    Public Delegate Sub RxBarcodeDelegate(ByVal sender As BadgeControl, ByVal BarcodeData As String)

    ''' <summary>
    ''' Handles inactivity.
    ''' </summary>
    ''' <param name="sender">The BadgeControl that raised the event (usually Me).</param>
    ''' <remarks></remarks>
    Public Delegate Sub InactivityDelegate(ByVal sender As BadgeControl)

    ''' <summary>
    ''' Is raised on every barcode read.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event RxBarcode As RxBarcodeDelegate

    ''' <summary>
    ''' Is raised when no barcode action has occured in the specified timeout amount.
    ''' </summary>
    ''' <remarks></remarks>
    Public Event Inactivity As InactivityDelegate

#End Region

#Region " External Functions / Properties "

    ''' <summary>
    ''' Changes the state to active and restarts the activity timers.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ActivityOccured()
        mLastActivityTime = Now
        If mCurrentState <> RunState.Active Then
            mCurrentState = RunState.Active
        End If
    End Sub

    ''' <summary>
    ''' Sets the AWCUSer object, which can come from another location's log in.
    ''' </summary>
    ''' <param name="User"></param>
    ''' <remarks></remarks>
    Public Sub LogInUser(ByVal User As CabineTRACK.CALVENEX.CALVENEXUser)
        mUser = User

        Me.ActivityOccured()
    End Sub

    ''' <summary>
    ''' Sets the current user to nothing and the current state to Inactive.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub LogOutUser()
        mUser = Nothing
        ' Setting Inactive directly means no Inactivity event fires until the next activity makes
        ' the state Active again.
        mCurrentState = RunState.Inactive
    End Sub

    ''' <summary>
    ''' Gets the last barcode or badge read. Useful for non-event cases like checking the barcode to prevent double-processing.
    ''' </summary>
    ''' <param name="BarcodeData">The string received.</param>
    ''' <param name="BarcodeTimestamp">The time the barcode was received.</param>
    ''' <remarks></remarks>
    Public Sub GetLastBarcodeData(ByRef BarcodeData As String, ByRef BarcodeTimestamp As Date)

        If mBarcodeCom IsNot Nothing Then mBarcodeCom.GetLastBarcodeData(BarcodeData, BarcodeTimestamp)

    End Sub

    ''' <summary>
    ''' Clears the last barcode or badge reader. Useful for non-event cases like checking the barcode to prevent double-processing.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearLastBarcodeData()

        If mBarcodeCom IsNot Nothing Then mBarcodeCom.ClearLastBarcodeData()

    End Sub

    ''' <summary>
    ''' The current serial port name for this computer, usually "COM#", that is checked for a scanner.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ComPort() As String
        Get
            Return mComPort
        End Get
        Set(ByVal value As String)
            mComPort = value
            mLocationId = -1    'Valid values are 0 or greater
        End Set
    End Property

    ''' <summary>
    ''' The USB location id of the barcode receiver.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property LocationId() As UInteger
        Get
            Return CUInt(mLocationId And UInteger.MaxValue) ' -1 (none) reads as UInteger.MaxValue
        End Get
        Set(ByVal value As UInteger)
            ' CInt throws OverflowException for values above Integer.MaxValue.
            mLocationId = CInt(value)
            mComPort = Nothing
        End Set
    End Property

    ''' <summary>
    ''' Gets whether this object is currently connected to a scanner ( and is running the main thread loop).
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            Return mBarcodeCom IsNot Nothing AndAlso mBarcodeCom.IsConnected()
        End Get
    End Property

    Public Shared Sub NormalizeInactivityTimespan(ByRef value As TimeSpan)
        If value = TimeSpan.MinValue Then
            Return
        End If
        If value.CompareTo(InactivityMin) < 0 Then
            value = InactivityMin
        ElseIf value.CompareTo(InactivityMax) > 0 Then
            value = InactivityMax
        End If
    End Sub

    ''' <summary>
    ''' Gets/sets the maximum allowed time between activity. When this time has elapsed, raise the inactivation event.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ActivityTimeout() As TimeSpan
        Get
            Return mActivityTimeout
        End Get
        Set(ByVal value As TimeSpan)
            NormalizeInactivityTimespan(value)
            mActivityTimeout = value
            ' Wakes the thread loop so the wait is recomputed with the new timeout instead of
            ' finishing the old one.
            mInactiveEvent.Set()
        End Set
    End Property

    ''' <summary>
    ''' Gets how many milliseconds until the barcode reader will raise the inactivity event.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property MillisecondsUntilInactive() As Integer
        Get
            Try
                Dim milliseconds As Integer = Integer.MaxValue
                ' When the state is not Active, the wait is the full timeout. When the timeout is
                ' disabled, it is Integer.MaxValue ms, about 24.8 days.
                If Me.mActivityTimeout <> TimeSpan.MinValue Then

                    milliseconds = CInt(Me.mActivityTimeout.TotalMilliseconds)
                    If mCurrentState = RunState.Active Then
                        ' Remaining time equals the timeout minus idle time. For example, 30 s
                        ' minus 12 s gives 18000 ms. An overdue result is clamped to 0 so WaitAny
                        ' returns immediately. The 12-hour maximum, 43,200,000 ms, fits in an
                        ' Integer.
                        milliseconds = CInt(Me.mActivityTimeout.Subtract(TimeSinceLastActivity()).TotalMilliseconds)
                        AppLogger.LogMsg(LogLevel.Diag, Session.KioskBadgeControlDumpWaitTime, milliseconds.ToString)
                        If milliseconds < 0 Then
                            milliseconds = 0
                        End If
                    End If
                End If

                Return milliseconds
            Catch ex As Exception
                AppLogger.LogMsg(LogLevel.Warn, Session.KioskBadgeControlDumpException, ex)
            End Try

            ' After an exception this returns 0, so the caller's wait ends at once and the value
            ' is recomputed on the next pass.
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the TimeSpan since the last activity action.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TimeSinceLastActivity() As System.TimeSpan
        Get
            ' System-wide keyboard and mouse idle time also counts as activity. mLastActivityTime
            ' only moves forward. For example, 40 s idle gives now minus 40 s, which is used if it
            ' is later than the stored time.
            Dim lastInputTime As DateTime = DateTime.Now.AddSeconds(0 - Misc.GetIdleSeconds())
            If lastInputTime.CompareTo(mLastActivityTime) >= 0 Then
                mLastActivityTime = lastInputTime
            End If

            Return Now.Subtract(mLastActivityTime)
        End Get
    End Property

    ''' <summary>
    ''' Retrieved the DateTime of the maximum tolerated activity.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TimeoutTime() As DateTime
        Get
            Return mLastActivityTime.Add(mActivityTimeout)
        End Get
    End Property

    ''' <summary>
    ''' Retrieves the active state.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsActive() As Boolean
        Get
            Return mCurrentState = RunState.Active
        End Get
    End Property

    ''' <summary>
    ''' Gets the current USer CALVENEXUser object.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CurrentUser() As CabineTRACK.CALVENEX.CALVENEXUser
        Get
            Return mUser
        End Get
    End Property

#End Region

#Region " Delegator Functions and Threads "

    Private Sub Onmybarcodexbarcode_RxBarcode(ByVal sender As BarcodeComm, ByVal data As String)
        ' Activity is recorded before the event is raised, so handlers see the Active state.
        ' Setting mBarcodeRead then wakes the loop to restart the timeout from this read.
        Me.ActivityOccured()
        RaiseEvent RxBarcode(Me, data)
        mBarcodeRead.Set()
    End Sub


    Private Sub myBarcodeCom_SwitchChanged(ByVal sender As BarcodeControl, ByVal Dip1 As Boolean, ByVal Dip2 As Boolean)
        AppLogger.LogMsg(LogLevel.Diag, Session.KioskBadgeControlSwitchState, Dip1, Dip2)
    End Sub

    Private Sub mBarcodeCom_TrailerDataReceived(ByVal sender As BarcodeControl, ByVal Data As String)
        ' Unlike the barcode handler, this does not call ActivityOccured, so it wakes the loop
        ' without resetting the activity time.
        RaiseEvent RxBarcode(Me, Data)
        mBarcodeRead.Set()
    End Sub

#End Region

End Class
