' Drives a serial or FTDI USB RFID reader from one worker thread that owns the MercuryComm link.
' Public Start and Stop calls turn into CtrlEvent items on a blocking queue. ThreadMain connects
' by trying baud rates in turn, drains the queue through HandleEvent, then waits on a set of
' manual-reset events. While one of those events stays set, its handler (write, recode, finish
' recode, kill or plain polling) runs again on every pass, until a stop, completion or the
' one-shot process timeout resets it. Per-tag progress across passes lives in WriteTagRecord
' entries in mWriteTagMgr, which move from Read or WriteError through WriteSuccess to Verified
' once a later read shows the new EPC. Results go out as events raised by the worker's handlers.
Imports System.Threading
Imports RenleTro.Threading
Imports RenleTro.Utility
Imports RenleTro.Logger
Imports RenleTro.FTDI
Imports RenleTro.RFID
Imports RenleTro.RFID.ThingMagic
Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.CabineTRACK.CALVENEX

Public Class M5eControl
    Inherits ThreadManager

#Region "Constructor"

    ''' <summary>
    ''' Only builds state and opens no reader; the worker makes the connection later in
    ''' ConnectReader, so mMercuryComm stays Nothing until that first attempt.
    ''' </summary>
    Public Sub New()
        mMercuryComm = Nothing
        mComPort = Nothing
        mSerialNumber = Nothing
        Me.mEventQueue = New BlockingQueue(Of CtrlEvent)
        Me.mReadTagStopped = New AutoResetEvent(False)
        Me.mWriteTagStopped = New AutoResetEvent(False)
        Me.mKillTagStopped = New AutoResetEvent(False)
        Me.mWakeupInterval = DEFAULT_WAKEUP_INTERVAL_MS
        Me.mAntenna = 1
        Me.mGen2Session = C1G2.Session.S0
        Me.mGen2Target = C1G2.Target.A
        ' Gen2 defaults of session S0, target A and starting Q 3; they reach the reader only when
        ' PrepareToReadTags runs.
        Me.mGen2StartingQ = 3

        Me.mCurrentState = CtrlState.Initializing
        Me.mKillTagEvent = New ManualResetEvent(False)
        Me.mRecodeTagEvent = New ManualResetEvent(False)
        Me.mFinishRecodeTagEvent = New ManualResetEvent(False)
        Me.mWriteTagEvent = New ManualResetEvent(False)
        Me.mPollReaderEvent = New ManualResetEvent(False)
        Me.mWriteTagMgr = New WriteTagManager()
        Me.mRecodeCount = 0
        ' Created disabled, with due time and period both -1. Each operation start re-arms it as a
        ' one-shot with Change(mProcessTimeOut_ms, -1). When it fires, mGetReaderStatus runs on a
        ' thread-pool thread and only queues ProcessTimeout, so the worker is what acts on the
        ' timeout.
        Me.mProcessTimeOutTimer = New System.Threading.Timer(AddressOf mGetReaderStatus, Nothing, -1, -1)

        ' Baud rates tried in this order when connecting. The first rate at which the reader
        ' answers is used, then the link is moved to 115200.
        Me.BaudRateList = New List(Of Integer)

        Me.BaudRateList.Add(9600)
        Me.BaudRateList.Add(19200)
        Me.BaudRateList.Add(38400)
        Me.BaudRateList.Add(57600)
        Me.BaudRateList.Add(115200)
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' ComPort and SerialNumber exclude each other: setting either clears the other. ConnectReader
    ''' takes the FTDI serial number route when SerialNumber is set, else the COM port. A new value
    ''' is read on the next connection attempt; it is not applied to a live link.
    ''' </summary>
    Public Property ComPort As String
        Get
            Return Me.mComPort
        End Get

        Set(ByVal Value As String)
            Me.mComPort = Value
            Me.mSerialNumber = Nothing
        End Set
    End Property

    Public Property SerialNumber As String
        Get
            Return Me.mSerialNumber
        End Get

        Set(ByVal Value As String)
            Me.mSerialNumber = Value
            Me.mComPort = Nothing
        End Set
    End Property

    ''' <summary>
    ''' ThreadMain uses this each pass to choose between servicing events and calling ConnectReader.
    ''' </summary>
    Public ReadOnly Property IsConnected As Boolean
        Get
            Return (Me.mMercuryComm IsNot Nothing AndAlso Me.mMercuryComm.IsConnected)
        End Get
    End Property

    ''' <summary>
    ''' Set False when an operation starts. Set True when it stops, ends or times out, and after a
    ''' successful connect. A stop while continuous reading is still on returns to ReadingTag and
    ''' leaves this unchanged.
    ''' </summary>
    Public ReadOnly Property IsIdle As Boolean
        Get
            Return Me.mIsIdle
        End Get
    End Property

    ''' <summary>
    ''' The reader only receives a new power at the next PrepareToReadTags, that is, at connect or
    ''' at the next operation start.
    ''' </summary>
    Public Property TxPower As Double
        Get
            Return Me.mTxPower_dBm
        End Get

        Set(ByVal Value As Double)
            ' Clamps into the reader's limits first; for example, with limits 5 and 30 dBm a
            ' request for 35 is stored as 30. The limits are read from mMercuryComm, so this
            ' setter needs that object to exist; before the first connection attempt it is Nothing
            ' and the call throws.
            ValidateRfidTxPower(Value)

            Me.mTxPower_dBm = Value
        End Set
    End Property

    Public Property Antenna As Antennas
        Get
            Return Me.mAntenna
        End Get

        Set(ByVal Value As Antennas)
            ' Used for both ports of SetSingleTagAntennaPort at the next PrepareToReadTags.
            Me.mAntenna = Value
        End Set

    End Property

    Public ReadOnly Property MinTxPower_dBm As Double
        Get
            Return Me.mMercuryComm.MinTxPower_dBm
        End Get
    End Property

    Public ReadOnly Property MaxTxPower_dBm As Double
        Get
            Return Me.mMercuryComm.MaxTxPower_dBm
        End Get
    End Property

    Public Property Gen2Session As C1G2.Session
        Get
            Return Me.mGen2Session
        End Get

        Set(ByVal Value As C1G2.Session)
            Me.mGen2Session = Value
        End Set
    End Property

    Public Property Gen2Target As C1G2.Target
        Get
            Return Me.mGen2Target
        End Get

        Set(ByVal Value As C1G2.Target)
            Me.mGen2Target = Value
        End Set
    End Property

    Public Property Gen2StartingQ As Byte
        Get
            Return Me.mGen2StartingQ
        End Get

        Set(ByVal Value As Byte)
            ' Only 0 to 15 is accepted. A larger value such as 20 is dropped silently and the
            ' previous Q is kept.
            If Value >= 0 AndAlso Value <= 15 Then
                Me.mGen2StartingQ = Value
            End If
        End Set
    End Property

    Private Const MODULE_NAME As String = "M5eControl"

    Public Overrides ReadOnly Property Name As String
        Get
            Return MODULE_NAME
        End Get
    End Property
#End Region

#Region " Events "

    Public Delegate Sub ConnectionStatusChangedDelegate(ByVal IsConnected As Boolean)
    Public Delegate Sub FinishActivityDelegate(ByVal sender As M5eControl, ByVal FinishAct As FinishActivity)
    Public Delegate Sub KillTagResponseDelegate(ByVal sender As M5eControl, ByVal TagKilled As EPCEncoding, ByVal Status As Boolean, ByVal FailedMsg As String)
    Public Delegate Sub RFIDProcessTimeoutDelegate(ByVal sender As M5eControl)
    Public Delegate Sub RFIDTagReadDelegate(ByVal sender As M5eControl, ByVal CALVENEXTag As IAWCTag)
    Public Delegate Sub RFIDTagsReadDelegate(ByVal sender As M5eControl, ByVal TagList As List(Of C1G2.RFIDTag))
    Public Delegate Sub ReaderInformationChangeDelegate(ByVal sender As M5eControl, ByVal ReaderInfo As ReaderInformation)
    Public Delegate Sub RecodeResponseDelegate(ByVal sender As M5eControl, ByVal Status As Boolean, ByVal TagRec As WriteTagRecord, ByVal FailedMsg As String)
    Public Delegate Sub RewriteResponseDelegate(ByVal sender As M5eControl, ByVal Status As Boolean, ByVal TagRec As TagRecord, ByVal FailedMsg As String)
    Public Delegate Sub StatusChangeDelegate(ByVal sender As M5eControl, ByVal Status As CtrlState)
    Public Delegate Sub TagWriteResponseDelegate(ByVal sender As Object, ByVal TagRec As WriteTagRecord)

    ''' <summary>
    ''' These events are raised by the worker's handlers, so subscribers run on the worker thread,
    ''' block its polling loop while they run, and must marshal to a UI thread themselves.
    ''' </summary>
    Public Event ConnectionStatusChanged As ConnectionStatusChangedDelegate
    Public Event FinishAction As FinishActivityDelegate
    Public Event TagWriteResponse As TagWriteResponseDelegate
    Public Event RFIDTagRead As RFIDTagReadDelegate
    Public Event RecodeResponse As RecodeResponseDelegate
    Public Event RewriteResponse As RewriteResponseDelegate
    Public Event RFIDTagsRead As RFIDTagsReadDelegate
    Public Event StatusChange As StatusChangeDelegate
    Public Event KillTagResponse As KillTagResponseDelegate
    Public Event RFIDProcessTimeout As RFIDProcessTimeoutDelegate
    Public Event ReaderInformationChange As ReaderInformationChangeDelegate

#End Region

#Region " Public Functions "

    ''' <summary>
    ''' One-shot TID read: the worker does a single inventory and raises RFIDTagsRead once, unlike
    ''' StartReadTag, which keeps polling.
    ''' </summary>
    Public Sub ReadTag()
        ReadTag(DEFAULT_READ_TAG_TIMEOUT)
    End Sub

    Public Sub ReadTag(ByVal Timeout_ms As UShort)
        Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTag, Timeout_ms))
    End Sub

    ''' <summary>
    ''' Starts continuous EPC polling: the worker sets mPollReaderEvent and, on each later pass with
    ''' no higher-priority event set, runs PollReaderForTagId. TimeOut_ms goes into a field shared
    ''' with the other Start calls, and the worker reads it only when it handles the queued event.
    ''' So if StartReadTag(5000) and then StartWriteTag(2000) are queued before the worker runs,
    ''' both operations use 2000. A value of -1 means no timeout.
    ''' </summary>
    Public Sub StartReadTag(ByVal TimeOut_ms As Integer)
        Me.mProcessTimeOut_ms = TimeOut_ms
        Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagStart))
    End Sub

    ''' <summary>
    ''' Queues the stop and waits for the worker to set mReadTagStopped when it handles it. Returns
    ''' False after Timeout_ms (default 1500) if the worker has not got there yet, for instance
    ''' while it is inside a read or while disconnected, since the queue is only drained when
    ''' connected; the stop stays queued and still takes effect later.
    ''' </summary>
    Public Function StopReadTagWithWait(Optional ByVal Timeout_ms As Integer = 1500) As Boolean
        Dim RetVal As Boolean = False

        StopReadTag()
        If Me.mReadTagStopped.WaitOne(Timeout_ms, False) Then
            RetVal = True
        Else
            AppLogger.LogMsgUncond(LogLevel.Warn, "Read tag did not stop")
        End If

        Return RetVal

    End Function

    Public Sub StopReadTag()
        Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReadTagStop))
    End Sub

    ''' <summary>
    ''' Forgets every per-tag write record and the current-tag marker, so the next write treats all
    ''' tags as new. Write and rewrite starts keep the existing manager, while recode and finish
    ''' starts replace it themselves. This method replaces the fields directly from the calling
    ''' thread rather than through the queue.
    ''' </summary>
    Public Sub ClearWriteTagBuffer()
        Me.mNewTagDataHexString = Nothing
        Me.mWriteTagMgr = New WriteTagManager()
    End Sub

    ''' <summary>
    ''' Starts a single-tag write of NewTag. The worker then runs HandleTagWrite each pass until the
    ''' tag is verified, an error response ends it, it is stopped, or the process timeout fires.
    ''' </summary>
    Public Sub StartWriteTag(ByVal TimeOut_ms As Integer, ByVal NewTag As EPCglobal.TDS.EPCEncoding)
        Me.mProcessTimeOut_ms = TimeOut_ms
        Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.WriteTagStart, NewTag))
    End Sub

    ''' <summary>
    ''' Same flow as StartWriteTag, but the tag in the field must already be an IAWCTag of the same
    ''' concrete type as NewTag. Its MfrCode, PlantCode, StationId, ShiftDate, Shift and
    ''' SerialNumber are kept, and the rest comes from NewTag.
    ''' </summary>
    Public Sub StartReWriteTag(ByVal TimeOut_ms As Integer, ByVal NewTag As EPCglobal.TDS.EPCEncoding)
        Me.mProcessTimeOut_ms = TimeOut_ms
        Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ReWriteTagStart, NewTag))
    End Sub

    Public Function StopWriteTagWithWait(Optional ByVal Timeout_ms As Integer = 1500) As Boolean
        Dim RetVal As Boolean = False

        StopWriteTag()
        If Me.mWriteTagStopped.WaitOne(Timeout_ms, False) Then
            RetVal = True
        Else
            AppLogger.LogMsgUncond(LogLevel.Warn, "Write tag did not stop")
        End If

        Return RetVal
    End Function

    Public Sub StopWriteTag()
        Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.WriteTagStop))
    End Sub

    ''' <summary>
    ''' Recodes tags carrying CurrentItemNum to NewItemNum and NewProcCode. NumTagsToRecode 0 means
    ''' no limit, so the run ends only through StopWriteTag; otherwise it stops itself once that
    ''' many tags are verified. There is no process timeout, and the worker copies the request
    ''' object.
    ''' </summary>
    Public Sub StartRecodeTag(ByVal CurrentItemNum As String, ByVal NewItemNum As String, ByVal NewProcCode As ProcessCodes, ByVal NumTagsToRecode As Integer)
        Dim RecodeTagReq As New RecodeTagRequest(CurrentItemNum, NewItemNum, NewProcCode, NumTagsToRecode)

        Me.mProcessTimeOut_ms = -1 ' No process timeout for recode tag
        Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.RecodeTagStart, RecodeTagReq))
    End Sub

    ''' <summary>
    ''' Builds the item-number map before queueing the run. In a normal finish the key is the
    ''' component base and the value the parent base, so a tag showing a component number is
    ''' rewritten to its parent; an unrecode reverses this. For a repeated parent, unrecode keeps
    ''' the first pair. A repeated component in normal mode makes SortedList.Add throw here, on the
    ''' calling thread. A Nothing list only logs an error and queues nothing.
    ''' </summary>
    Public Sub StartFinishRecodeTag(ByVal PaintedItemList As List(Of PaintedItemRecord), ByVal NumTagsToProcess As Integer, ByVal IsGlaze As Boolean, ByVal IsUnRecode As Boolean, ByVal IsSPCCHR As Boolean)
        Me.mFinishTagReq = New FinishTagRequest(NumTagsToProcess, IsGlaze, IsUnRecode, IsSPCCHR)
        Me.mProcessTimeOut_ms = -1 ' No process timeout for finish recode

        If PaintedItemList IsNot Nothing Then
            'Convert the list of item pairs into sorted lists for the parent, list item pairs for the component and parent
            For Each PaintItem As PaintedItemRecord In PaintedItemList
                If Not Me.mFinishTagReq.IsUnRecode Then
                    'Normal finish
                    Me.mFinishTagReq.FinishRecodeList.Add(PaintItem.ComponentItemBase, PaintItem.ParentItemBase)
                ElseIf Not Me.mFinishTagReq.FinishRecodeList.ContainsKey(PaintItem.ParentItemBase) Then
                    'Need to ensure no dups
                    Me.mFinishTagReq.FinishRecodeList.Add(PaintItem.ParentItemBase, PaintItem.ComponentItemBase)
                End If
            Next

            Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.FinishRecodeStart, Me.mFinishTagReq))

        Else
            AppLogger.LogMsg(LogLevel.Error, "Paint Item List is nothing")

        End If
    End Sub

    ''' <summary>
    ''' Each start gives one kill attempt: the worker's result event queues KillTagStop on the very
    ''' next pass.
    ''' </summary>
    Public Sub StartKillTag(ByVal TimeOut_ms As Integer, ByVal TagToKill As C1G2.RFIDTag)
        Me.mProcessTimeOut_ms = TimeOut_ms
        Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.KillTagStart, TagToKill))
    End Sub

    Public Function StopKillTagWithWait(Optional ByVal Timeout_ms As Integer = 1500) As Boolean
        Dim RetVal As Boolean = False

        StopKillTag()
        If Me.mKillTagStopped.WaitOne(Timeout_ms, False) Then
            RetVal = True
        Else
            AppLogger.LogMsgUncond(LogLevel.Warn, "Kill tag did not stop")
        End If

        Return RetVal
    End Function
    Public Sub StopKillTag()
        Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.KillTagStop))
    End Sub

#End Region

#Region " Thread Main "
    ''' <summary>
    '''  Processes events coming into the CTRL whether they be from the GUI or other.
    ''' </summary>
    Protected Overrides Sub ThreadMain()
        ' Order matters: WaitAny returns the lowest index among signalled handles. Shutdown
        ' therefore beats queued work, and writing, recoding, finishing and killing each win over
        ' plain polling at index 6. The manual-reset events stay set between passes, so the
        ' matching handler runs again every pass until something resets it.
        Dim EventList() As Threading.WaitHandle = {ShutdownEvent, Me.mEventQueue.WaitDequeue, Me.mWriteTagEvent, Me.mRecodeTagEvent,
                                                    Me.mFinishRecodeTagEvent, Me.mKillTagEvent, Me.mPollReaderEvent}
        Dim Shutdown As Boolean
        Dim WakeupReason As Integer = -1

        Shutdown = False
        Do
            Try
                ' Each pass first waits up to 100 ms for shutdown, which also paces the polling
                ' loops. On shutdown only the write and poll events are reset before the loop
                ' exits and the reader is disconnected.
                If ShutdownEvent.WaitOne(100, False) Then
                    Shutdown = True
                    Me.mWriteTagEvent.Reset()
                    Me.mPollReaderEvent.Reset()
                ElseIf Me.IsConnected Then
                    ' All queued commands are handled before waiting. A stop queued by a handler
                    ' during the previous pass therefore resets its event before WaitAny can run
                    ' that handler again.
                    While Not Me.mEventQueue.IsEmpty
                        HandleEvent(Me.mEventQueue.Dequeue())
                    End While

                    ' With no operation event set, this blocks for mWakeupInterval (60000 ms by
                    ' default); with one set, it returns at once.
                    WakeupReason = WaitHandle.WaitAny(EventList, Me.mWakeupInterval, False)

                    Select Case WakeupReason
                        ' Shutdown and queue wakeups need no work here, because the next pass's
                        ' shutdown check and queue drain deal with them.
                        Case 0 ' Shutdown Event

                        Case 1 ' Wait Dequeue

                        Case 2 ' Write Tag Event
                            HandleTagWrite()

                        Case 3 ' Recode Tag Event
                            HandleRecodeWrite()
                        Case 4 ' Finish Recode Tag Event
                            HandleFinishRecode()
                        Case 5 ' Kill Tag Event
                            ' A kill attempt only queues its result. On the next pass the drain
                            ' loop handles TagKilled or TagKillFailed, which calls StopKillTag.
                            ' The KillTagStop it queues is picked up by the same While loop and
                            ' resets mKillTagEvent before WaitAny.
                            Dim EPCTag As EPCEncoding = Nothing
                            Dim FailedMsg As String = Nothing
                            If TryKillTag(Me.mTagToKill, EPCTag, FailedMsg) Then
                                Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.TagKilled, EPCTag))
                            Else
                                Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.TagKillFailed, FailedMsg))
                            End If

                        Case 6 ' Poll Reader Event
                            PollReaderForTagId(DEFAULT_READ_TAG_TIMEOUT)

                        ' Nothing happened for the whole wakeup interval, so reading the
                        ' temperature serves as a health check. On failure the state becomes
                        ' Faulted and the reader is disconnected, so that the reconnect branch can
                        ' run on a later pass.
                        Case WaitHandle.WaitTimeout
                            If Not Me.mMercuryComm.GetCurrentTemperature(Me.mTempDegreesC) Then
                                Me.SetState(CtrlState.Faulted)
                                Me.DisconnectReader()
                            End If
                    End Select
                Else
                    ' Wait for com port connection
                    Me.ConnectReader()
                End If
            Catch ex As Exception
                ' An exception from any handler marks the controller Faulted and the loop carries
                ' on. The operation event that was set stays set, so the same handler runs again
                ' on the next pass.
                Me.SetState(M5eControl.CtrlState.Faulted)
                AppLogger.LogMsg(LogLevel.Info, "Exception in M5eControl:Exception:{0}", ex.Message)
            End Try
        Loop Until Shutdown

        Me.DisconnectReader()
        Me.SetState(CtrlState.Stopped)
    End Sub

#Region "Thread Main Functions"

#Region " Event Handling "

    ''' <summary>
    ''' Runs only on the worker thread. It starts and stops operations by setting or resetting the
    ''' manual-reset events ThreadMain waits on, arming or disarming the shared timeout timer, and
    ''' updating state and mIsIdle.
    ''' </summary>
    Private Sub HandleEvent(ByVal Ev As CtrlEvent)

        Select Case Ev.EventId
            Case CtrlEventId.ReadTagStart
                ' Reader settings are sent again at every start, so property changes made since
                ' the last operation apply. The result is not checked, so the operation starts
                ' even if a setting call failed.
                Me.PrepareToReadTags()
                Me.mPollReaderEvent.Set()
                Me.mIsIdle = False
                Me.SetState(CtrlState.ReadingTag)

                ' A mProcessTimeOut_ms of -1 leaves the timer disabled.
                Me.mProcessTimeOutTimer.Change(Me.mProcessTimeOut_ms, -1)

            Case CtrlEventId.ReadTag
                ' Reads 6 TID words; the timeout is the UShort queued by ReadTag.
                ReadRFIDTags(6, CUShort(Ev.Data))

            Case CtrlEventId.ReadTagStop
                ' The timer is shared, so stopping reads also cancels a timeout armed by any other
                ' running operation.
                Me.mProcessTimeOutTimer.Change(-1, -1)
                Me.mPollReaderEvent.Reset()
                Me.SetState(CtrlState.Idle)
                Me.mIsIdle = True
                Me.mReadTagStopped.Set()

            Case CtrlEventId.FinishRecodeStart
                StartFinishRecode(TryCast(Ev.Data, FinishTagRequest))

            Case CtrlEventId.RecodeTagStart
                HandleRecodeTagStart(TryCast(Ev.Data, RecodeTagRequest))

            Case CtrlEventId.WriteTagStart, CtrlEventId.ReWriteTagStart
                ' Write and rewrite share this path. mTagRewrite tells HandleTagWriteNewTag
                ' whether the tag must already be an IAWCTag.
                Me.mTagDataToWrite = CType(Ev.Data, EPCEncoding)
                Me.mTagRewrite = (Ev.EventId = CtrlEventId.ReWriteTagStart)

                Me.mIsIdle = False
                Me.SetState(CtrlState.WritingTag)
                Me.PrepareToReadTags()
                Me.mWriteTagEvent.Set()
                Me.mProcessTimeOutTimer.Change(Me.mProcessTimeOut_ms, -1)

            Case CtrlEventId.KillTagStart
                Me.mTagToKill = CType(Ev.Data, C1G2.RFIDTag)
                Me.mIsIdle = False
                Me.SetState(CtrlState.KillingTag)
                Me.PrepareToReadTags()
                Me.mKillTagEvent.Set()
                Me.mProcessTimeOutTimer.Change(Me.mProcessTimeOut_ms, -1)

            Case CtrlEventId.TagKilled
                Me.StopKillTag()
                RaiseEvent KillTagResponse(Me, TryCast(Ev.Data, EPCEncoding), True, Nothing)

            Case CtrlEventId.TagKillFailed
                Me.StopKillTag()
                RaiseEvent KillTagResponse(Me, Nothing, False, Ev.Data.ToString)

            ' One stop serves write, rewrite, recode and finish runs: it resets all three
            ' write-type events together and sets mWriteTagStopped for StopWriteTagWithWait. If
            ' continuous reading was also running, the state goes back to ReadingTag instead of
            ' Idle.
            Case CtrlEventId.WriteTagStop, CtrlEventId.ReWriteTagStop, CtrlEventId.RecodeTagStop, CtrlEventId.FinishRecodeStop
                Me.mProcessTimeOutTimer.Change(-1, -1)
                Me.mWriteTagEvent.Reset()
                Me.mRecodeTagEvent.Reset()
                Me.mFinishRecodeTagEvent.Reset()
                If Me.mPollReaderEvent.WaitOne(0, False) Then
                    ' If the poll reader event is signaled then we were probably reading tags
                    Me.SetState(CtrlState.ReadingTag)
                Else
                    Me.mIsIdle = True
                    Me.SetState(CtrlState.Idle)
                End If

                Me.mWriteTagStopped.Set()

            Case CtrlEventId.KillTagStop
                Me.mProcessTimeOutTimer.Change(-1, -1)
                Me.mKillTagEvent.Reset()
                If Me.mPollReaderEvent.WaitOne(0, False) Then
                    ' If the poll reader event is signaled then we were probably reading tags
                    Me.SetState(CtrlState.ReadingTag)
                Else
                    Me.mIsIdle = True
                    Me.SetState(CtrlState.Idle)
                End If
                Me.mKillTagStopped.Set()

            ' A timeout ends continuous reading and every write-type loop at once and goes Idle.
            ' Callers learn of it only through RFIDProcessTimeout.
            Case CtrlEventId.ProcessTimeout
                Me.mIsIdle = True
                Me.mPollReaderEvent.Reset()
                Me.mWriteTagEvent.Reset()
                Me.mRecodeTagEvent.Reset()
                Me.mFinishRecodeTagEvent.Reset()

                Me.SetState(CtrlState.Idle)
                RaiseEvent RFIDProcessTimeout(Me)

        End Select
    End Sub

#End Region

#Region " State Operations "

    ''' <summary>
    ''' StatusChange fires only on a real change, so repeated Faulted calls during a bad period
    ''' raise a single event.
    ''' </summary>
    Protected Sub SetState(ByVal NewState As CtrlState)
        If Me.mCurrentState <> NewState Then
            RaiseEvent StatusChange(Me, NewState)
        End If
        Me.mCurrentState = NewState
    End Sub

    Private Sub ConnectReader()
        ' PortName carries an error text, and Nothing means connected. The connect helpers
        ' overwrite BaudRate with the rate that worked.
        Dim PortName As String = Nothing
        Dim BaudRate As Integer = 9600

        Me.SetState(CtrlState.Initializing)

        If Not String.IsNullOrEmpty(Me.mSerialNumber) Then
            PortName = ConnectReaderSerialNumber(Me.mSerialNumber, BaudRate)
        ElseIf Not String.IsNullOrEmpty(Me.mComPort) Then
            PortName = ConnectReaderOnPort(Me.mComPort, BaudRate)
        Else
            PortName = "No COM port or Serial Number Specified"
        End If

        ' On failure the state becomes Faulted and the thread sleeps 1 s, so ThreadMain's
        ' reconnect attempts come about once a second.
        If Not String.IsNullOrEmpty(PortName) Then
            Me.SetState(CtrlState.Faulted)
            Thread.Sleep(1000)
            Return
        End If

        ' For example, a reader found at 38400 is told to switch to 115200; one already at 115200
        ' is sent nothing.
        If BaudRate <> 115200 Then
            Me.mMercuryComm.SetBaudRate(115200)
        End If

        ' If configuration fails the link is dropped, so a later pass reconnects from scratch. On
        ' success the reader info is announced and the controller is marked idle, while the state
        ' stays Initializing until an operation starts.
        If Not Me.ConfigureReader() Then
            Me.DisconnectReader()
        Else
            RaiseEvent ConnectionStatusChanged(True)
            RaiseEvent ReaderInformationChange(Me, Me.mMercuryComm.ReaderInfo)
            Me.mIsIdle = True
        End If
    End Sub

    ''' <summary>
    ''' Keeps one MercuryComm for the controller's lifetime and disconnects it before each attempt.
    ''' Tries each rate in BaudRateList in order, stops at the first that connects and hands it back
    ''' through BaudRate. ConnectionStatusChanged is raised with the outcome either way.
    ''' </summary>
    Private Function ConnectReaderOnPort(ByVal ComPort As String, ByRef BaudRate As Integer) As String
        If Me.mMercuryComm Is Nothing Then
            Me.mMercuryComm = New MercuryComm()
        Else
            Me.mMercuryComm.Disconnect()
        End If

        If Not String.IsNullOrEmpty(ComPort) Then
            For Each aBaudRate As Integer In BaudRateList
                Me.mMercuryComm.Connect(ComPort, aBaudRate)
                If Me.mMercuryComm.IsConnected Then
                    BaudRate = aBaudRate
                    Exit For
                End If
            Next
        End If
        RaiseEvent ConnectionStatusChanged(Me.mMercuryComm.IsConnected)

        If Not Me.mMercuryComm.IsConnected Then Return "Could not connect to reader"

        Return Nothing
    End Function
    ''' <summary>
    ''' Same scan as ConnectReaderOnPort, but each rate opens a new FTDIUSBConnection for the serial
    ''' number with 8 data bits, no parity and 1 stop bit.
    ''' </summary>
    Private Function ConnectReaderSerialNumber(ByVal SerialNumber As String, ByRef BaudRate As Integer) As String
        If Me.mMercuryComm Is Nothing Then
            Me.mMercuryComm = New MercuryComm()
        Else
            Me.mMercuryComm.Disconnect()
        End If

        If Not String.IsNullOrEmpty(SerialNumber) Then
            For Each aBaudRate As Integer In BaudRateList
                Dim FTDIConn As New RenleTro.FTDI.FTDIUSBConnection(SerialNumber, aBaudRate, FTDI.Data_Bits.BITS_8, FTDI.Parity.NONE, FTDI.Stop_Bits.STOP_BITS_1)
                Me.mMercuryComm.Connect(FTDIConn)
                If Me.mMercuryComm.IsConnected Then
                    BaudRate = aBaudRate
                    Exit For
                End If
            Next
        End If

        RaiseEvent ConnectionStatusChanged(Me.mMercuryComm.IsConnected)

        If Not Me.mMercuryComm.IsConnected Then Return "Could not connect to reader"

        Return Nothing
    End Function

    ''' <summary>
    ''' Always returns 0. It raises ConnectionStatusChanged(False) even when the link was already
    ''' down.
    ''' </summary>
    Private Function DisconnectReader() As Integer
        If Me.mMercuryComm IsNot Nothing AndAlso Me.mMercuryComm.IsConnected Then Me.mMercuryComm.Disconnect()

        RaiseEvent ConnectionStatusChanged(False)

        Return 0
    End Function

    ''' <summary>
    ''' Each step runs only if all earlier ones succeeded, ending with PrepareToReadTags. The region
    ''' sent is whatever GetValidRegion left in CurrentRegion, which starts as NA.
    ''' </summary>
    Private Function ConfigureReader() As Boolean
        Dim RetVal As Boolean = False
        Dim CurrentRegion As RegionCodes = RegionCodes.NA

        Me.mMercuryComm.GetValidRegion(CurrentRegion)

        RetVal = Me.mMercuryComm.SetCurrentTagProtocol(5)
        If RetVal Then
            RetVal = Me.mMercuryComm.SetCurrentRegion(CurrentRegion)
        End If

        If RetVal Then
            RetVal = Me.mMercuryComm.SetReaderConfiguration(ReaderConfigCode.ReaderStatistics, 1)
        End If

        If RetVal Then
            RetVal = Me.mMercuryComm.SetReaderConfiguration(ReaderConfigCode.TagReadData, 1)
        End If

        If RetVal Then
            RetVal = Me.PrepareToReadTags()
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Sends the stored power multiplied by 100 for both reading and writing, so 27.5 dBm goes out
    ''' as 2750. It then sets the antenna for both ports, followed by Gen2 session, tag select 0,
    ''' target and starting Q. It stops at the first failed call and returns False; ConfigureReader
    ''' is the only caller that checks the result.
    ''' </summary>
    Private Function PrepareToReadTags() As Boolean
        Dim RetVal As Boolean

        RetVal = False

        RetVal = Me.mMercuryComm.SetWriteTxPower(mTxPower_dBm * 100)
        If RetVal Then
            RetVal = Me.mMercuryComm.SetReadTxPower(mTxPower_dBm * 100)
        End If

        If RetVal Then
            RetVal = Me.mMercuryComm.SetSingleTagAntennaPort(Me.mAntenna, Me.mAntenna)
        End If

        If RetVal Then
            RetVal = Me.mMercuryComm.SetProtocolConfiguration(ProtocolValue.EPCGen2,
                                                              ProtocolOpcode.Session,
                                                              Nothing,
                                                              Me.mGen2Session)
        End If

        If RetVal Then
            RetVal = Me.mMercuryComm.SetProtocolConfiguration(ProtocolValue.EPCGen2,
                                                              ProtocolOpcode.TagSelect,
                                                              0,
                                                              Nothing)
        End If

        If RetVal Then
            RetVal = Me.mMercuryComm.SetProtocolConfiguration(ProtocolValue.EPCGen2,
                                                              ProtocolOpcode.CurrentTarget,
                                                              1,
                                                              Me.mGen2Target)
        End If

        If RetVal Then
            RetVal = Me.mMercuryComm.SetProtocolConfiguration(ProtocolValue.EPCGen2,
                                                              ProtocolOpcode.StartingQAlgorithm,
                                                              Nothing,
                                                              Me.mGen2StartingQ)
        End If
        Return RetVal
    End Function

    ''' <summary>
    ''' Clamps in place through ByRef; a value already inside the range is left as it is.
    ''' </summary>
    Private Sub ValidateRfidTxPower(ByRef aTxPower As Double)
        If aTxPower < Me.MinTxPower_dBm Then
            aTxPower = Me.MinTxPower_dBm
        ElseIf aTxPower > Me.MaxTxPower_dBm Then
            aTxPower = Me.MaxTxPower_dBm
        End If
    End Sub

    ''' <summary>
    ''' Resets the verified count and gives the run a fresh record manager, so tags handled in an
    ''' earlier run count as new again.
    ''' </summary>
    Private Sub StartFinishRecode(ByVal FinishTagReq As FinishTagRequest)
        Me.mRecodeCount = 0
        Me.mFinishTagReq = FinishTagReq
        Me.mWriteTagMgr = New WriteTagManager()
        Me.mIsIdle = False
        Me.SetState(CtrlState.WritingTag)
        Me.PrepareToReadTags()
        Me.mFinishRecodeTagEvent.Set()
        Me.mProcessTimeOutTimer.Change(Me.mProcessTimeOut_ms, -1)
    End Sub

    ''' <summary>
    ''' Works on a copy of the request, so its counters belong to the worker alone. It returns
    ''' False, and HandleEvent does not use the result.
    ''' </summary>
    Protected Function HandleRecodeTagStart(ByVal RecodeTagReq As RecodeTagRequest) As Boolean
        Me.mRecodeCount = 0
        Me.mRecodeTagReq = New RecodeTagRequest(RecodeTagReq)
        Me.mWriteTagMgr = New WriteTagManager()
        Me.mIsIdle = False
        Me.SetState(CtrlState.WritingTag)
        Me.PrepareToReadTags()
        Me.mRecodeTagEvent.Set()
        Me.mProcessTimeOutTimer.Change(Me.mProcessTimeOut_ms, -1)

        Return False
    End Function

#End Region

#Region " Read Tag handling "

    ''' <summary>
    '''   Reads the tags in the field and reports them.
    ''' </summary>
    Private Sub ReadRFIDTags(ByVal TidLength As Byte, Optional ByVal Timeout_ms As UInt16 = DEFAULT_READ_TAG_TIMEOUT)
        ' One TID inventory of TidLength 16-bit words from word 0, then the reader buffer is
        ' drained batch by batch until it reports no tags left. Only the last comm call's result
        ' decides whether to fault, and a no-tags status is not a fault. RFIDTagsRead is raised
        ' even after a failure, possibly with an empty list.
        Dim TagList As New List(Of C1G2.RFIDTag)
        Dim FilteredTagList As New List(Of C1G2.RFIDTag)
        Dim TotalTagCount As Byte = 0
        Dim ReadTagResult As Boolean = False
        Dim tReadCount As Integer = 0
        ' Static, so one AntennaSelection value, 0, is shared by every call.
        Static TA As AntennaSelection = 0

        Try

            ReadTagResult = Me.mMercuryComm.ClearTagBuffer()

            ReadTagResult = Me.mMercuryComm.ReadTagMultipleWithData(TA, C1G2.MemoryBank.TID, 0, TidLength, Timeout_ms, TotalTagCount)

            If TotalTagCount > 0 Then
                Do
                    ReadTagResult = Me.mMercuryComm.GetTagsInBuffer(MetaDataFlags.SerializedTid Or MetaDataFlags.TagData, TagList)

                    ReadTagResult = Me.mMercuryComm.GetNumberTagsInBuffer(tReadCount)

                    FilteredTagList.AddRange(TagList)

                Loop While (tReadCount > 0)
            End If
            If Not ReadTagResult Then
                If Me.mMercuryComm.LastStatusCode <> MercuryComm.StatusCode.ERROR_MSG_NO_TAGS_FOUND Then
                    Me.SetState(CtrlState.Faulted)
                End If
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Info, "ReadRFIDTags::Exception {0}", ex.Message)
            Me.SetState(CtrlState.Faulted)
        End Try

        RaiseEvent RFIDTagsRead(Me, FilteredTagList)

    End Sub

    ''' <summary>
    ''' Reads EPCs without metadata. Unlike ReadRFIDTags, it drains the buffer only if the inventory
    ''' call succeeded and counted tags. It runs on every pass while mPollReaderEvent is set, so
    ''' listeners get an RFIDTagsRead, often with an empty list, about every 100 ms plus the read
    ''' time.
    ''' </summary>
    Private Sub PollReaderForTagId(Optional ByVal Timeout_ms As UInt16 = DEFAULT_READ_TAG_TIMEOUT)
        Dim TagList As New List(Of C1G2.RFIDTag)
        Dim FilteredTagList As New List(Of C1G2.RFIDTag)
        Dim TotalTagCount As Byte
        Dim ReadTagResult As Boolean = False
        Dim tReadCount As Integer = 0

        Try

            ReadTagResult = Me.mMercuryComm.ClearTagBuffer()
            ReadTagResult = Me.mMercuryComm.ReadTagMultiple(Timeout_ms, TotalTagCount)

            If ReadTagResult AndAlso TotalTagCount > 0 Then
                Do
                    ReadTagResult = Me.mMercuryComm.GetTagsInBuffer(MetaDataFlags.None, TagList)            ' I want the EPC

                    ReadTagResult = Me.mMercuryComm.GetNumberTagsInBuffer(tReadCount)

                    FilteredTagList.AddRange(TagList)
                Loop While (tReadCount > 0)
            End If


            If Not ReadTagResult Then
                If Me.mMercuryComm.LastStatusCode <> MercuryComm.StatusCode.ERROR_MSG_NO_TAGS_FOUND Then
                    Me.SetState(CtrlState.Faulted)
                End If
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Info, "Exception {0}::PollReaderForTagId", ex.Message)
            Me.SetState(CtrlState.Faulted)
        End Try


        RaiseEvent RFIDTagsRead(Me, FilteredTagList)
    End Sub

#End Region

#Region " Write and Recode Tag Handling "

    ''' <summary>
    ''' Recode and finish write only part of the EPC: the subset of GetFullData starting at word 1,
    ''' with 5 as the second argument for CALVENEX128 and 3 for CALVENEX96, written from EPC offset 2. A
    ''' tag of any other type gets no write and the result is False, which callers record as
    ''' WriteError.
    ''' </summary>
    Private Function WriteTagRecordEPC(ByVal WriteRec As WriteTagRecord) As Boolean
        Dim RetVal As Boolean = False

        ' Offset 2 is the first EPC word in Gen2 EPC memory, after CRC and PC, so the PC word on
        ' the tag is left untouched. WriteTagEPC starts at word 1 instead.
        If TypeOf WriteRec.OriginalTag Is CALVENEX128 Then
            RetVal = C1G2WriteTagEPC(WriteRec.TIDAsBytes, 2UI, ArrayEx.GetSubset(Of UShort)(CType(WriteRec.NewTag, EPCMemory).GetFullData(), 1, 5))
        ElseIf TypeOf WriteRec.OriginalTag Is CALVENEX96 Then
            RetVal = C1G2WriteTagEPC(WriteRec.TIDAsBytes, 2UI, ArrayEx.GetSubset(Of UShort)(CType(WriteRec.NewTag, EPCMemory).GetFullData(), 1, 3))
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' One recode pass. A tag seen for the first time is classified and, if eligible, written in
    ''' HandleRecodeTagItem. A known tag in Read or WriteError is written again. A WriteSuccess tag
    ''' is compared against NewTag and becomes Verified, which counts toward completion. A write is
    ''' therefore confirmed only on a later pass, from a fresh read.
    ''' </summary>
    Private Sub HandleRecodeWrite()
        Dim TagList As List(Of C1G2.RFIDTag) = Nothing

        Try
            ' A False result skips the whole pass. An empty list with True, for example when every
            ' tag read failed VerifySerializedTID, raises RecodeResponse with no record.
            If PollReaderForTagsC1G2(6, POLL_READER_TIMEOUT_MS, TagList) Then
                If TagList.Count = 0 Then
                    RaiseEvent RecodeResponse(Me, False, Nothing, "")
                    Exit Sub
                End If

                For Each TA As C1G2.RFIDTag In TagList
                    ' Records are added under WriteRec.TIDAsString but looked up by the tag's
                    ' TagDataHexString. Those two strings must agree for a tag to be recognised on
                    ' later passes.
                    If Not Me.mWriteTagMgr.ContainsKey(TA.TagDataHexString) Then
                        HandleRecodeTagItem(TA)
                    Else
                        Dim WriteRec As WriteTagRecord
                        WriteRec = Me.mWriteTagMgr(TA.TagDataHexString)

                        Select Case WriteRec.Status
                            Case WriteTagRecord.TagStatus.Read, WriteTagRecord.TagStatus.WriteError
                                If WriteTagRecordEPC(WriteRec) Then
                                    WriteRec.LastError = Nothing
                                    WriteRec.ErrorCode = WriteTagRecord.TagError.None
                                    WriteRec.Status = WriteTagRecord.TagStatus.WriteSuccess

                                Else
                                    WriteRec.Status = WriteTagRecord.TagStatus.WriteError
                                    WriteRec.LastError = "Write Error"

                                    RaiseEvent RecodeResponse(Me, False, WriteRec, WriteRec.LastError)
                                End If

                            Case WriteTagRecord.TagStatus.WriteSuccess

                                ' Compares the EPC just read with the intended NewTag; on a
                                ' mismatch the write is retried at once within this pass.
                                If Not TA.EPCData.Equals(WriteRec.NewTag) Then
                                    AppLogger.LogMsgUncond(LogLevel.Error, "Write tag did not match")
                                    WriteRec.Status = WriteTagRecord.TagStatus.WriteError

                                    'Try again to write id but will be up to the user to tell us to stop writing tags.
                                    If WriteTagRecordEPC(WriteRec) Then
                                        WriteRec.LastError = Nothing
                                        WriteRec.ErrorCode = WriteTagRecord.TagError.None
                                        WriteRec.Status = WriteTagRecord.TagStatus.WriteSuccess

                                    Else
                                        WriteRec.Status = WriteTagRecord.TagStatus.WriteError
                                        WriteRec.LastError = "Write Error"

                                        RaiseEvent RecodeResponse(Me, False, WriteRec, WriteRec.LastError)
                                    End If

                                Else
                                    WriteRec.Status = WriteTagRecord.TagStatus.Verified
                                    WriteRec.ErrorCode = WriteTagRecord.TagError.Success
                                    WriteRec.LastError = Nothing

                                    RaiseEvent RecodeResponse(Me, True, WriteRec, Nothing)
                                    ' Example: with NumberTagsToRecode 2, the second verified tag
                                    ' makes IsComplete True. StopWriteTag queues the stop, and
                                    ' Return skips the remaining tags and this tag's
                                    ' UpsertTagRecord. With 0, the And test is False, so the run
                                    ' never ends on its own.
                                    Me.mRecodeTagReq.IncrementTagsComplete()
                                    If Me.mRecodeTagReq.NumberTagsToRecode > 0 And Me.mRecodeTagReq.IsComplete() Then
                                        StopWriteTag()
                                        Return 'Don't update any more status...
                                    End If
                                End If
                            Case WriteTagRecord.TagStatus.Verified
                                'Already verified...no need to do anything.

                            Case WriteTagRecord.TagStatus.AlreadyCALVENEXTag

                            Case WriteTagRecord.TagStatus.NotCALVENEXTag
                                'Not a supported tag...no need to do anything...
                            Case WriteTagRecord.TagStatus.Visibility

                            Case WriteTagRecord.TagStatus.WrongItemNumber

                        End Select
                        ' Statuses with no action here, such as Verified, NotCALVENEXTag or
                        ' TooManyTagsPresented, are stored unchanged. A rejected tag therefore
                        ' stays rejected for the rest of the request.
                        Me.mWriteTagMgr.UpsertTagRecord(WriteRec)


                    End If
                Next 'End of tag loop

            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warn, "HandleTagWrite Exception: {0}", ex)
        End Try

    End Sub

    'ReCodeTagTask is started through the StartRecodeTag Method. If a selected tag is read that matches the old itemnumber and is of type CALVENEX128 or CALVENEX96 then only that 
    'esstntial data for the tag will be copied to the new CALVENEXTag instance.  The new CALVENEXTag will be what is actually written to the tag.
    Private Function HandleRecodeTagItem(ByVal TA As C1G2.RFIDTag) As Boolean
        Dim RetVal As Boolean = False
        Dim WriteRec As WriteTagRecord
        Dim NewTag As IAWCTag
        Dim CALVENEXTag As IAWCTag

        CALVENEXTag = TryCast(TA.EPCData, IAWCTag)

        If CALVENEXTag Is Nothing Then
            WriteRec = New WriteTagRecord(TA.EPCData, TA.TagData)

            WriteRec.Status = WriteTagRecord.TagStatus.NotCALVENEXTag
            WriteRec.LastError = "Not a supported tag"
            RetVal = True
            RaiseEvent RecodeResponse(Me, False, WriteRec, WriteRec.LastError)

        ElseIf CALVENEXTag.ItemNumber <> Me.mRecodeTagReq.CurrentItemNumber Then
            WriteRec = New WriteTagRecord(CALVENEXTag, TA.TagData)

            ' An item-number mismatch is stored as AlreadyCALVENEXTag, a status HandleRecodeWrite
            ' leaves unchanged on later passes, so the tag stays rejected.
            WriteRec.Status = WriteTagRecord.TagStatus.AlreadyCALVENEXTag
            WriteRec.LastError = "Wrong Item Number on tag"
            RetVal = True
            RaiseEvent RecodeResponse(Me, False, WriteRec, WriteRec.LastError)

        Else

            ' NewTag is built from the tag just read by the matching copy constructor; only
            ' ProcCode and ItemNumber are then set here.
            NewTag = Nothing
            'Create one tag with new item number
            If TypeOf (CALVENEXTag) Is CALVENEX128 Then
                NewTag = New CALVENEX128(CType(CALVENEXTag, CALVENEX128))
            ElseIf TypeOf (CALVENEXTag) Is CALVENEX96 Then
                NewTag = New CALVENEX96(CType(CALVENEXTag, CALVENEX96))
            End If

            NewTag.ProcCode = Me.mRecodeTagReq.NewProcessCode

            Try
                ' The ItemNumber setter can throw EPCFieldInvalidException, which the catch turns
                ' into RecodeLookupFailed. RFIDTagRead reports the original tag only when the new
                ' number was accepted.
                NewTag.ItemNumber = Me.mRecodeTagReq.NewItemNumber
                WriteRec = New WriteTagRecord(CALVENEXTag, TA.TagData, NewTag)
                RaiseEvent RFIDTagRead(Me, CALVENEXTag)

            Catch ex2 As EPCglobal.TDS.EPCFieldInvalidException
                WriteRec = New WriteTagRecord(CALVENEXTag, TA.TagData)
                WriteRec.Status = WriteTagRecord.TagStatus.RecodeLookupFailed
                WriteRec.LastError = "Failed to Item Number Lookup"
                RetVal = True
                RaiseEvent RecodeResponse(Me, False, WriteRec, WriteRec.LastError)

            End Try

        End If

        If Not RetVal Then

            ' Capacity check. With NumberTagsToRecode 2, one tag verified (complete 1) and one
            ' written but not yet verified (in process 1) give 1 + 1 = 2, which is not below 2. A
            ' third new tag is therefore stored as TooManyTagsPresented and stays so for the rest
            ' of the run.
            If Me.mRecodeTagReq.CanProcessMoreTags = False Then
                WriteRec.Status = WriteTagRecord.TagStatus.TooManyTagsPresented
                WriteRec.LastError = "We have enough tags"
                RaiseEvent RecodeResponse(Me, False, WriteRec, WriteRec.LastError)
            ElseIf EPCglobal.TDS.EPCMemory.Compare(CALVENEXTag, WriteRec.NewTag) <> 0 Then

                Me.mRecodeTagReq.CanProcessMoreTags()

                ' Counted as in process before the write, whatever the write's outcome.
                Me.mRecodeTagReq.IncrementTagsInProcess()
                If WriteTagRecordEPC(WriteRec) Then
                    WriteRec.LastError = Nothing
                    WriteRec.ErrorCode = WriteTagRecord.TagError.None
                    WriteRec.Status = WriteTagRecord.TagStatus.WriteSuccess

                Else
                    WriteRec.LastError = "Write Error"
                    WriteRec.Status = WriteTagRecord.TagStatus.WriteError

                    RaiseEvent RecodeResponse(Me, False, WriteRec, WriteRec.LastError)
                End If
            Else
                WriteRec.Status = WriteTagRecord.TagStatus.Verified
            End If
        End If

        ' Add rather than upsert, since this runs only for tags the manager did not yet hold.
        Me.mWriteTagMgr.Add(WriteRec.TIDAsString, WriteRec)

        Return RetVal 'false - continue on, true - it failed short circuit the rest of the tests
    End Function

    ''' <summary>
    ''' Finish pass, shaped like HandleRecodeWrite: first-seen tags go to HandleFinishRecodeItem and
    ''' known tags advance one step. Verified, NotCALVENEXTag, Visibility and RecodeLookupFailed
    ''' records are skipped outright by Continue For, with no upsert. Statuses without a case here,
    ''' such as WrongItemNumber, are stored back unchanged.
    ''' </summary>
    Private Sub HandleFinishRecode()
        Dim TagList As List(Of C1G2.RFIDTag) = Nothing

        Try
            If PollReaderForTagsC1G2(6, POLL_READER_TIMEOUT_MS, TagList) Then
                If TagList.Count = 0 Then
                    RaiseEvent RecodeResponse(Me, False, Nothing, "")
                    Exit Sub
                End If

                For Each TA As C1G2.RFIDTag In TagList
                    If Not Me.mWriteTagMgr.ContainsKey(TA.TagDataHexString) Then
                        HandleFinishRecodeItem(TA)
                    Else
                        Dim WriteRec As WriteTagRecord = Me.mWriteTagMgr(TA.TagDataHexString)

                        Select Case WriteRec.Status
                            Case WriteTagRecord.TagStatus.Verified, WriteTagRecord.TagStatus.NotCALVENEXTag, WriteTagRecord.TagStatus.Visibility, WriteTagRecord.TagStatus.RecodeLookupFailed
                                Continue For

                            Case WriteTagRecord.TagStatus.Read, WriteTagRecord.TagStatus.WriteError
                                If WriteTagRecordEPC(WriteRec) Then
                                    WriteRec.Status = WriteTagRecord.TagStatus.WriteSuccess
                                Else
                                    WriteRec.LastError = "Write Error"
                                    WriteRec.Status = WriteTagRecord.TagStatus.WriteError

                                    RaiseEvent RecodeResponse(Me, False, WriteRec, WriteRec.LastError)

                                End If
                            Case WriteTagRecord.TagStatus.WriteSuccess
                                If Not TA.EPCData.Equals(WriteRec.NewTag) Then
                                    AppLogger.LogMsgUncond(LogLevel.Error, "Write tag did not match")
                                    WriteRec.Status = WriteTagRecord.TagStatus.WriteError

                                    'Try again to write id but will be up to the user to tell us to stop writing tags.

                                    If WriteTagRecordEPC(WriteRec) Then
                                        WriteRec.Status = WriteTagRecord.TagStatus.WriteSuccess
                                    Else
                                        WriteRec.LastError = "Write Error"
                                        WriteRec.Status = WriteTagRecord.TagStatus.WriteError

                                        RaiseEvent RecodeResponse(Me, False, WriteRec, WriteRec.LastError)

                                    End If

                                Else
                                    ' Only this verification raises the write FinishAction and
                                    ' counts. With NumTagsToProcess 3, the third verified tag
                                    ' queues StopWriteTag and returns. With 0, the run never stops
                                    ' on count.
                                    WriteRec.Status = WriteTagRecord.TagStatus.Verified
                                    WriteRec.ErrorCode = WriteTagRecord.TagError.Success
                                    OnFinishTagWritten(WriteRec)
                                    Me.mRecodeCount += 1
                                    If Me.mFinishTagReq.NumTagsToProcess > 0 And Me.mRecodeCount >= Me.mFinishTagReq.NumTagsToProcess Then
                                        StopWriteTag()
                                        Return 'Don't update any more status...
                                    End If

                                End If
                        End Select
                        Me.mWriteTagMgr.UpsertTagRecord(WriteRec)

                    End If
                Next 'End of tag loop

            End If
        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warn, "HandleFinishRecode Exception: {0}", ex)
        End Try
    End Sub


    ''' <summary>
    ''' Decides what happens to a tag seen for the first time in a finish run. Non-IAWCTag tags are
    ''' rejected, and their RecodeResponse carries no record. Every IAWCTag first raises a
    ''' visibility FinishAction with its RSSI. ProcCodeCheck then tells whether the tag already has
    ''' the wanted finish; if so it is stored as Visibility. Otherwise its item number is mapped
    ''' through FinishRecodeList, and a copy with the new item number and process code is written.
    ''' </summary>
    Private Function HandleFinishRecodeItem(ByVal TA As C1G2.RFIDTag) As Boolean
        Dim RetVal As Boolean = False
        Dim WriteRec As WriteTagRecord
        Dim NewTag As IAWCTag
        Dim CALVENEXTag As IAWCTag
        Dim FinishTag As Boolean = False
        Dim OldProcCode As ProcessCodes

        CALVENEXTag = TryCast(TA.EPCData, IAWCTag)

        If CALVENEXTag Is Nothing Then
            WriteRec = New WriteTagRecord(TA.EPCData, TA.TagData)

            WriteRec.Status = WriteTagRecord.TagStatus.NotCALVENEXTag
            WriteRec.LastError = "Not a supported tag"
            WriteRec.ErrorCode = WriteTagRecord.TagError.NotCALVENEXTag
            RetVal = True
            RaiseEvent RecodeResponse(Me, False, Nothing, WriteRec.LastError)
            ' Jumping with RetVal True skips all writing; the record is only stored.
            GoTo Next1

        Else
            OnFinishTagRead(CALVENEXTag, TA.RSSI)
        End If

        'Check if tag is already finished...
        OldProcCode = CALVENEXTag.ProcCodeCheck
        ' Whether the tag already shows the wanted finish, by old code: Single is done only in an
        ' unrecode. Double is done when neither unrecode nor glaze, or on an SPCCHR change. Glaze
        ' is done unless unrecoding, or on an SPCCHR change. SCRAP is always done. NoMark, like
        ' any code without a case, is not done.
        Select Case OldProcCode

            Case ProcessCodes.Single
                If Me.mFinishTagReq.IsUnRecode Then
                    FinishTag = True
                End If

            Case ProcessCodes.Double
                ' AndAlso binds tighter than OrElse, so this reads (not unrecode and not glaze) or
                ' SPCCHR change.
                If (Not Me.mFinishTagReq.IsUnRecode) AndAlso (Not Me.mFinishTagReq.IsGlaze) OrElse Me.mFinishTagReq.IsSPCCHRChange Then
                    FinishTag = True
                End If

            Case ProcessCodes.Glaze
                If Not Me.mFinishTagReq.IsUnRecode OrElse Me.mFinishTagReq.IsSPCCHRChange Then
                    FinishTag = True
                End If

            Case ProcessCodes.SCRAP
                'Treat as verified (SCRAP should never be a result of processing a finish recode)
                FinishTag = True
            Case ProcessCodes.NoMark
                'Fall through and change to proper proc code

        End Select

        If FinishTag Then
            'We got what we want...let anyone who needs to know see this..
            GoTo FinishProcess
        End If

        'If necessary get to new ItemNumber before we make new TAgs...
        Dim ItemRefId As String = Nothing
        ' Example, normal finish with the pair component A, parent B: a tag showing item A gets
        ' item number B. If the tag's number is not a key in the list, the tag is stored as
        ' WrongItemNumber and left unwritten.
        If TryGetItemCrossRefId(CALVENEXTag.ItemNumber, ItemRefId) Then

            ' The new process code is chosen as follows: an SPCCHR change gives Single; an
            ' unrecode gives Double for glaze, else Single; a normal finish gives Glaze for glaze,
            ' else Double.
            NewTag = Nothing
            'Create one tag with new item number
            If TypeOf (CALVENEXTag) Is CALVENEX128 Then
                NewTag = New CALVENEX128(CType(CALVENEXTag, CALVENEX128))
            ElseIf TypeOf (CALVENEXTag) Is CALVENEX96 Then
                NewTag = New CALVENEX96(CType(CALVENEXTag, CALVENEX96))
            End If

            'Create one tag with new item number and Op Code
            If Me.mFinishTagReq.IsSPCCHRChange Then
                'We missed SPCCHR and just need to flip Flag
                NewTag.ProcCode = ProcessCodes.Single
            ElseIf Me.mFinishTagReq.IsUnRecode Then
                'UnRecode
                If Me.mFinishTagReq.IsGlaze Then
                    NewTag.ProcCode = ProcessCodes.Double
                Else
                    NewTag.ProcCode = ProcessCodes.Single
                End If
            Else
                'Finish Normal Recode or Glazing
                If Me.mFinishTagReq.IsGlaze Then
                    NewTag.ProcCode = ProcessCodes.Glaze
                Else
                    NewTag.ProcCode = ProcessCodes.Double
                End If
            End If
            NewTag.ItemNumber = ItemRefId
            WriteRec = New WriteTagRecord(TA.EPCData, TA.TagData, NewTag)
        Else
            'Must be a picked item
            WriteRec = New WriteTagRecord(TA.EPCData, TA.TagData)
            WriteRec.Status = WriteTagRecord.TagStatus.WrongItemNumber
            WriteRec.LastError = "Failed to Item Number Lookup"
            WriteRec.ErrorCode = WriteTagRecord.TagError.RecodeLookupFailed
            RaiseEvent RecodeResponse(Me, False, WriteRec, WriteRec.LastError)
            RetVal = True
        End If
        GoTo Next1

FinishProcess:
        ' The tag is already in the wanted state. It is stored as Visibility with RetVal True, so
        ' it is never written and later passes skip it.
        WriteRec = New WriteTagRecord(TA.EPCData, TA.TagData)
        WriteRec.ErrorCode = WriteTagRecord.TagError.None

        WriteRec.LastError = "Did not change"
        WriteRec.Status = WriteTagRecord.TagStatus.Visibility
        RetVal = True

Next1:
        If Not RetVal Then

            ' When Compare returns 0, the mapped tag already carries the new data. It is stored as
            ' Verified without the write FinishAction and without counting.
            If EPCMemory.Compare(CALVENEXTag, WriteRec.NewTag) <> 0 Then
                If WriteTagRecordEPC(WriteRec) Then
                    WriteRec.LastError = Nothing
                    WriteRec.ErrorCode = WriteTagRecord.TagError.None
                    WriteRec.Status = WriteTagRecord.TagStatus.WriteSuccess

                Else
                    WriteRec.LastError = "Write Error"
                    WriteRec.Status = WriteTagRecord.TagStatus.WriteError

                    RaiseEvent RecodeResponse(Me, False, WriteRec, WriteRec.LastError)

                End If
            Else
                WriteRec.Status = WriteTagRecord.TagStatus.Verified
            End If
        End If
        Me.mWriteTagMgr.Add(WriteRec.TIDAsString, WriteRec)

        Return RetVal
    End Function

    ''' <summary>
    ''' Ends a single-tag write. It reports the record, clears the write loop and the timeout, and
    ''' returns to ReadingTag if polling is still on, else Idle. Unlike the WriteTagStop path, it
    ''' does not set mWriteTagStopped.
    ''' </summary>
    Private Sub FinishTagResponse(ByVal TagRec As WriteTagRecord)
        RaiseEvent TagWriteResponse(Me, TagRec)
        Me.mWriteTagEvent.Reset()
        Me.mProcessTimeOutTimer.Change(-1, -1)
        If Me.mPollReaderEvent.WaitOne(0, False) Then
            ' If the poll reader event is signaled then we were probably reading tags
            Me.SetState(CtrlState.ReadingTag)
        Else
            Me.mIsIdle = True
            Me.SetState(CtrlState.Idle)
        End If
    End Sub

    ''' <summary>
    ''' One pass of the single-tag write; mNewTagDataHexString remembers which tag the operation is
    ''' working on across passes. More than one valid tag, or a tag other than the one started on,
    ''' ends the operation with a NewTagError response. A first-seen tag goes to
    ''' HandleTagWriteNewTag and is answered on the next pass. An empty read does nothing, so the
    ''' loop waits for a stop or the timeout.
    ''' </summary>
    Private Function HandleTagWrite() As Boolean
        Dim RetVal As Boolean = False
        Dim IsNewTag As Boolean = False
        Dim TagList As List(Of C1G2.RFIDTag) = Nothing

        Try
            ' Uses the 500 ms read timeout, where recode and finish passes use 300 ms.
            If PollReaderForTagsC1G2(6, DEFAULT_READ_TAG_TIMEOUT, TagList) AndAlso TagList.Count <> 0 Then
                If TagList.Count > 1 Then
                    Dim ErrRec As WriteTagRecord = Nothing
                    If Not String.IsNullOrEmpty(Me.mNewTagDataHexString) AndAlso Me.mWriteTagMgr.ContainsKey(Me.mNewTagDataHexString) Then
                        ErrRec = Me.mWriteTagMgr(Me.mNewTagDataHexString)
                        ErrRec.LastError = "Too many tags in field: " & TagList.Count.ToString()
                        ErrRec.ErrorCode = WriteTagRecord.TagError.NewTagError
                    Else
                        ErrRec = New WriteTagRecord("Too many tags in field: " & TagList.Count.ToString(), WriteTagRecord.TagError.NewTagError)
                    End If
                    Me.mNewTagDataHexString = Nothing
                    FinishTagResponse(ErrRec)
                    Return False
                End If

                Dim TA As C1G2.RFIDTag = TagList(0)
                Dim WriteRec As WriteTagRecord = Nothing
                ' Example: tag X was being written and tag Y is now the only one read. The
                ' operation ends with a tag-changed error instead of starting on Y.
                If Not String.IsNullOrWhiteSpace(Me.mNewTagDataHexString) AndAlso Me.mNewTagDataHexString <> TA.TagDataHexString Then
                    AppLogger.LogMsg(LogLevel.Warn, "Tag in field changed from {0} to {1}", Me.mNewTagDataHexString, TA.TagDataHexString)
                    If Me.mWriteTagMgr.ContainsKey(Me.mNewTagDataHexString) Then
                        WriteRec = Me.mWriteTagMgr(Me.mNewTagDataHexString)
                        WriteRec.ErrorCode = WriteTagRecord.TagError.NewTagError
                        WriteRec.LastError = "Tag changed during write: " & WriteRec.TIDAsString & " -> " & TA.TagDataHexString
                    Else
                        WriteRec = New WriteTagRecord("Tag changed: " & Me.mNewTagDataHexString & " -> " & TA.TagDataHexString, WriteTagRecord.TagError.NewTagError)
                    End If
                    Me.mNewTagDataHexString = Nothing
                    FinishTagResponse(WriteRec)
                    Return False
                End If

                ' IsNewTag makes this pass skip the status Select. A tag HandleTagWriteNewTag
                ' already found Verified is therefore answered on the next pass, with
                ' AlreadyVerified.
                If Not Me.mWriteTagMgr.ContainsKey(TA.TagDataHexString) Then
                    HandleTagWriteNewTag(TA)
                    IsNewTag = True
                End If

                WriteRec = Me.mWriteTagMgr(TA.TagDataHexString)
                Me.mNewTagDataHexString = TA.TagDataHexString

                If Not IsNewTag Then
                    Select Case WriteRec.Status
                        ' Also reached for a tag verified in an earlier write run, because write
                        ' starts keep the record manager until ClearWriteTagBuffer.
                        Case WriteTagRecord.TagStatus.Verified
                            WriteRec.LastError = "Tag already verified"
                            WriteRec.ErrorCode = WriteTagRecord.TagError.AlreadyVerified
                            Me.mNewTagDataHexString = Nothing
                            FinishTagResponse(WriteRec)

                        Case WriteTagRecord.TagStatus.AlreadyCALVENEXTag, WriteTagRecord.TagStatus.NotCALVENEXTag
                            Me.mNewTagDataHexString = Nothing
                            FinishTagResponse(WriteRec)

                        Case WriteTagRecord.TagStatus.Read, WriteTagRecord.TagStatus.WriteError
                            ' Writes the full data from EPC word 1 through WriteTagEPC, unlike the
                            ' recode paths, which write from word 2.
                            If WriteTagEPC(WriteRec.TIDAsBytes, CType(WriteRec.NewTag, EPCMemory).GetFullData()) Then
                                WriteRec.Status = WriteTagRecord.TagStatus.WriteSuccess
                            Else
                                WriteRec.Status = WriteTagRecord.TagStatus.WriteError
                            End If

                        Case WriteTagRecord.TagStatus.WriteSuccess
                            If Not TA.EPCData.Equals(WriteRec.NewTag) Then
                                WriteRec.Status = WriteTagRecord.TagStatus.WriteError
                                If WriteTagEPC(WriteRec.TIDAsBytes, CType(WriteRec.NewTag, EPCMemory).GetFullData()) Then
                                    WriteRec.Status = WriteTagRecord.TagStatus.WriteSuccess
                                Else
                                    WriteRec.Status = WriteTagRecord.TagStatus.WriteError
                                End If
                            Else
                                Me.mWriteTagEvent.Reset()
                                WriteRec.Status = WriteTagRecord.TagStatus.Verified
                                WriteRec.ErrorCode = WriteTagRecord.TagError.Success
                                Me.mNewTagDataHexString = Nothing
                                FinishTagResponse(WriteRec)
                            End If

                    End Select
                End If

                Me.mWriteTagMgr.UpsertTagRecord(WriteRec)
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Warn, "Exception in HandleTagWrite: {0}", ex)
            RetVal = False
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Inventory with TID data on antenna selection 0, reading TidLength words from TID word 0,
    ''' then a drain of the reader buffer. Tags whose TagData fails Functions.VerifySerializedTID
    ''' are dropped. The return value is the last comm call's result, so a read that found no tags
    ''' also returns False, but neither no-tags status code sets Faulted. TagList is replaced with a
    ''' new list at the start.
    ''' </summary>
    Private Function PollReaderForTagsC1G2(ByVal TidLength As Byte, ByVal Timeout_ms As UInt16, ByRef TagList As List(Of C1G2.RFIDTag)) As Boolean
        TagList = New List(Of C1G2.RFIDTag)
        Dim BufferTagList As New List(Of C1G2.RFIDTag)
        Dim NumberTagsSeen As Byte = 0
        Dim RetVal As Boolean = False
        Dim NumberTags As Integer = 0

        Try
            RetVal = Me.mMercuryComm.ClearTagBuffer()

            RetVal = Me.mMercuryComm.ReadTagMultipleWithData(0, C1G2.MemoryBank.TID, 0, TidLength, Timeout_ms, NumberTagsSeen)

            If RetVal AndAlso NumberTagsSeen > 0 Then
                Do
                    RetVal = Me.mMercuryComm.GetTagsInBuffer(MetaDataFlags.SerializedTid Or MetaDataFlags.TagData, BufferTagList)

                    For Each tag As C1G2.RFIDTag In BufferTagList
                        If Functions.VerifySerializedTID(tag.TagData) Then
                            TagList.Add(tag)
                        End If
                    Next
                    RetVal = Me.mMercuryComm.GetNumberTagsInBuffer(NumberTags)

                Loop While (NumberTags > 0)

            End If

            If Not RetVal Then
                If Me.mMercuryComm.LastStatusCode <> MercuryComm.StatusCode.ERROR_MSG_NO_TAGS_FOUND AndAlso Me.mMercuryComm.LastStatusCode <> MercuryComm.StatusCode.ERROR_MSG_NO_TAGS_FOUND_INVENTORY_CMD Then
                    Me.SetState(CtrlState.Faulted)
                End If
            End If

        Catch ex As Exception
            AppLogger.LogMsg(LogLevel.Info, "Exception in PollReaderForTagsC1G2 {0}", ex.Message)
            Me.SetState(CtrlState.Faulted)
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Builds the record for a first-seen tag, with mTagDataToWrite as NewTag, and writes it if
    ''' eligible. A plain write refuses a tag that is already an IAWCTag. A rewrite refuses a tag
    ''' that is not one, or one of a different concrete type. A tag that already equals NewTag is
    ''' marked Verified without a write.
    ''' </summary>
    Protected Function HandleTagWriteNewTag(ByVal TA As C1G2.RFIDTag) As Boolean
        Dim RetVal As Boolean = False
        Dim WriteRec As WriteTagRecord
        Dim CALVENEXTag As IAWCTag

        WriteRec = New WriteTagRecord(TA.EPCData, TA.TagData, Me.mTagDataToWrite)

        CALVENEXTag = TryCast(TA.EPCData, IAWCTag)

        If CALVENEXTag IsNot Nothing AndAlso Not Me.mTagRewrite Then
            WriteRec.LastError = "Already CALVENEX Tag"
            WriteRec.Status = WriteTagRecord.TagStatus.AlreadyCALVENEXTag
            RetVal = True
        ElseIf CALVENEXTag Is Nothing AndAlso Me.mTagRewrite Then
            WriteRec.LastError = "Already CALVENEX Tag"
            WriteRec.Status = WriteTagRecord.TagStatus.NotCALVENEXTag
            RetVal = True
        End If

        If Not RetVal AndAlso Me.mTagRewrite Then
            ' The GetType comparison is exact, so CALVENEX96 data cannot rewrite an CALVENEX128 tag,
            ' or the reverse.
            If Not Me.mTagDataToWrite.GetType Is CALVENEXTag.GetType() Then
                WriteRec.LastError = "Already CALVENEX Tag"
                WriteRec.Status = WriteTagRecord.TagStatus.CALVENEXEncodingMismatch
                RetVal = True
            Else
                Dim TmpTag As IAWCTag
                ' Changes made through TmpTag act on the object WriteRec.NewTag returns, which is
                ' what gets written below.
                TmpTag = CType(WriteRec.NewTag, IAWCTag)
                TmpTag.MfrCode = CALVENEXTag.MfrCode
                TmpTag.PlantCode = CALVENEXTag.PlantCode
                TmpTag.StationId = CALVENEXTag.StationId
                TmpTag.ShiftDate = CALVENEXTag.ShiftDate
                TmpTag.Shift = CALVENEXTag.Shift
                TmpTag.SerialNumber = CALVENEXTag.SerialNumber

            End If
        End If

        If Not RetVal Then

            'Check to see if tag is already written...
            If CALVENEXTag IsNot Nothing AndAlso CALVENEXTag.Equals(WriteRec.NewTag) Then
                WriteRec.Status = WriteTagRecord.TagStatus.Verified
            Else
                If WriteTagEPC(WriteRec.TIDAsBytes, CType(WriteRec.NewTag, EPCMemory).GetFullData()) Then
                    WriteRec.Status = WriteTagRecord.TagStatus.WriteSuccess
                Else
                    WriteRec.Status = WriteTagRecord.TagStatus.WriteError

                End If
            End If

        End If
        Me.mWriteTagMgr.Add(WriteRec.TIDAsString, WriteRec)

        Return RetVal 'false - continue on, true - it failed short circuit the rest of the tests
    End Function

    Private Function WriteTagEPC(ByVal TID As Byte(), ByVal NewTagId As UInt16()) As Boolean
        Return C1G2WriteTagEPC(TID, 1UI, NewTagId)
    End Function

    ''' <summary>
    ''' Writes NewTagId into the EPC bank from word EpcCopyToOffset. The select filter compares the
    ''' first 96 bits of TagData with TID, so only the tag whose 6-word TID was read is addressed (6
    ''' × 16 = 96 bits). 1000 is passed as the command timeout, and any exception gives False.
    ''' </summary>
    Private Function C1G2WriteTagEPC(ByVal TID As Byte(), ByVal EpcCopyToOffset As UInt32, ByVal NewTagId As UInt16()) As Boolean
        Dim RetVal As Boolean = False
        Try
            ' Erase the tag buffer.
            Me.mMercuryComm.ClearTagBuffer()

            Dim tFilter As New SelectFilter(SelectContents.TagData, False, False, 0, 96, TID)
            RetVal = Me.mMercuryComm.C1G2WriteMemoryBank(EpcCopyToOffset, C1G2.MemoryBank.EPC, 0, tFilter, NewTagId, 1000)

        Catch ex As Exception
            RetVal = False
        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Single-tag write with read-back. It needs exactly one tag by count and by buffer contents,
    ''' checks the tag's type against mTagRewrite, writes TagEPC's full data from EPC word 1 with no
    ''' select filter, then re-reads TIDs. It succeeds only if some tag's EPC equals TagEPC.
    ''' TagResult is filled before the write, so it is set even when the write fails.
    ''' </summary>
    Private Function TryRecodeTag(ByVal TagEPC As EPCglobal.TDS.EPCEncoding, ByRef TagResult As WriteTagResult, ByRef LastError As String) As Boolean
        Dim TagList As List(Of C1G2.RFIDTag)
        Dim TagCount As Byte

        Try
            LastError = Nothing

            Me.mMercuryComm.ClearTagBuffer()

            If Not Me.mMercuryComm.ReadTagMultiple(DEFAULT_READ_TAG_TIMEOUT, TagCount) Then
                LastError = "Could not find one tag in field"
                Return False

            ElseIf TagCount = 0 Then ' Should never be 0 if the call above successfully returns...
                LastError = "Could not find one tag in field"
                Return False

            ElseIf TagCount > 1 Then
                LastError = "Too many tags in field. Add an antenna and try again."
                Return False
            End If

            TagList = Nothing
            If Not Me.mMercuryComm.GetTagsInBuffer(MetaDataFlags.None, TagList) Then
                LastError = "Could not find one read tag."
                Return False
            End If

            If TagList Is Nothing OrElse TagList.Count = 0 Then
                LastError = "No tags were found."
                Return False
            End If

            If TagList.Count > 1 Then
                LastError = "Too many tags found."
                Return False
            End If

            Dim EPCData As EPCEncoding = TagList.Item(0).EPCData
            Dim EPCTag As CALVENEX96 = TryCast(EPCData, CALVENEX96)

            Dim WRecode As Boolean = (EPCTag IsNot Nothing)

            ' A CALVENEX96 tag is refused for a plain write and required for a rewrite. A rewrite
            ' keeps the tag's identity fields on TagEPC, the same set HandleTagWriteNewTag copies.
            If WRecode AndAlso Not Me.mTagRewrite Then
                LastError = "Tag to recode is not a new tag requires 96"
                Return False
            ElseIf Not WRecode AndAlso Me.mTagRewrite Then
                LastError = "Tag to rerecode is not an extended tag requires 128"
                Return False
            End If

            If Me.mTagRewrite Then
                Dim TmpTag As CALVENEX96
                TmpTag = CType(TagEPC, CALVENEX96)
                TmpTag.MfrCode = EPCTag.MfrCode
                TmpTag.PlantCode = EPCTag.PlantCode
                TmpTag.StationId = EPCTag.StationId
                TmpTag.ShiftDate = EPCTag.ShiftDate
                TmpTag.Shift = EPCTag.Shift
                TmpTag.SerialNumber = EPCTag.SerialNumber

            End If

            TagResult = New WriteTagResult(EPCData, TagEPC)

            If Not Me.mMercuryComm.C1G2WriteMemoryBank(1UI, C1G2.MemoryBank.EPC, 0, TagEPC.GetFullData()) Then
                LastError = "Write error"
                Return False
            End If

            ' Now read and try to find the tag that was just written.
            If Not PollReaderForTagsC1G2(6, DEFAULT_READ_TAG_TIMEOUT, TagList) Then
                LastError = "No tag found during verification."
                Return False
            End If

            For Each tTagData As C1G2.RFIDTag In TagList
                If tTagData.EPCData.Equals(TagEPC) Then
                    Return True
                End If
            Next

            ' If we get here - then there is a problem...The tag we just wrote cannot be found.
            LastError = "Bad verification"
            Return False

        Catch ex As Exception
            LastError = "Cannot write tag"
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Kills TagToKill if it is in the field. Without MultiTagScanning, exactly one valid tag may
    ''' be present and it must match by TagDataHexString; with it, the first matching tag in the
    ''' list is used. The kill password is first written to Reserved memory from word 0, where Gen2
    ''' keeps it. Write power is then raised to the reader maximum for the kill, and set back to
    ''' mTxPower_dBm after a success or a failed kill.
    ''' </summary>
    Private Function TryKillTag(ByVal TagToKill As C1G2.RFIDTag, ByRef EPCTag As EPCEncoding, ByRef LastError As String) As Boolean
        Dim aSelect As SelectFilter

        Try
            EPCTag = Nothing
            LastError = Nothing

            Dim TagList As List(Of C1G2.RFIDTag) = Nothing
            If Not PollReaderForTagsC1G2(6, DEFAULT_READ_TAG_TIMEOUT, TagList) Then
                LastError = "No tags found"
                Return False
            End If

            If TagList Is Nothing OrElse TagList.Count = 0 Then
                LastError = "No tags were found."
                Return False
            End If

            If Not App.Configuration.MultiTagScanning AndAlso TagList.Count > 1 Then
                LastError = "Too many tags found."
                Return False
            End If

            aSelect = Nothing
            If Not App.Configuration.MultiTagScanning Then

                ' Just take the first one that was read and verify
                ' that it is the tag to kill.
                Dim foundTag As C1G2.RFIDTag = TagList.Item(0)
                If foundTag.TagDataHexString <> TagToKill.TagDataHexString Then
                    LastError = "Tag doesn't match"
                    Return False
                End If

                ' The filter matches the tag's whole TagData, TagDataLength bits from bit 0, so
                ' only that tag receives the password write and the kill.
                aSelect = New SelectFilter(SelectContents.TagData, False, False, 0, TagToKill.TagDataLength, TagToKill.TagDataBytes)
                If Not Me.mMercuryComm.C1G2WriteMemoryBank(0UI, C1G2.MemoryBank.Reserved, 0,
                        aSelect, KILL_PASSWORD_ARRAY, DEFAULT_READ_TAG_TIMEOUT) Then
                    LastError = "Could not build kill  Tag: " & CType(Me.mMercuryComm.LastStatusCode, UInt32).ToString
                    Return False
                End If

                Me.mMercuryComm.SetWriteTxPower(Me.mMercuryComm.MaxTxPower_dBm * 100)
                If Not Me.mMercuryComm.C1G2KillTag(KILL_PASSWORD, aSelect) Then
                    LastError = "Could not kill Tag: " & CType(Me.mMercuryComm.LastStatusCode, UInt32).ToString
                    Me.mMercuryComm.SetWriteTxPower(Me.mTxPower_dBm * 100)
                    Return False
                End If

                Me.mMercuryComm.SetWriteTxPower(Me.mTxPower_dBm * 100)
                EPCTag = foundTag.EPCData
                Return True
            Else
                For Each aTag As C1G2.RFIDTag In TagList
                    If aTag.TagDataHexString = TagToKill.TagDataHexString Then
                        aSelect = New SelectFilter(SelectContents.TagData, False, False, 0, TagToKill.TagDataLength, TagToKill.TagDataBytes)
                        If Not Me.mMercuryComm.C1G2WriteMemoryBank(0UI, C1G2.MemoryBank.Reserved, 0,
                                aSelect, KILL_PASSWORD_ARRAY, DEFAULT_READ_TAG_TIMEOUT) Then
                            LastError = "Could not build kill  Tag: " & CType(Me.mMercuryComm.LastStatusCode, UInt32).ToString
                            Return False
                        End If

                        Me.mMercuryComm.SetWriteTxPower(Me.mMercuryComm.MaxTxPower_dBm * 100)
                        If Not Me.mMercuryComm.C1G2KillTag(KILL_PASSWORD, aSelect) Then
                            LastError = "Could not kill Tag: " & CType(Me.mMercuryComm.LastStatusCode, UInt32).ToString
                            Me.mMercuryComm.SetWriteTxPower(Me.mTxPower_dBm * 100)
                            Return False
                        End If

                        Me.mMercuryComm.SetWriteTxPower(Me.mTxPower_dBm * 100)
                        EPCTag = aTag.EPCData
                        Return True
                    End If
                Next
            End If

        Catch ex As Exception
            LastError = "Cannot kill tag"
            Return False
        End Try

        ' Reached only in multi-tag mode, when no tag in the list matched.
        LastError = "Tag doesn't match"
        Return False
    End Function

#End Region

#End Region

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Failure sets Faulted; success announces the reader info again.
    ''' </summary>
    Private Sub GetBootLoaderInformation()
        If Not Me.mMercuryComm.GetBootLoaderVersion() Then
            Me.SetState(CtrlState.Faulted)
            Return
        End If

        RaiseEvent ReaderInformationChange(Me, Me.mMercuryComm.ReaderInfo)

    End Sub

    ''' <summary>
    ''' Timer callback on a thread-pool thread. It only queues ProcessTimeout, so all state changes
    ''' stay on the worker; Value is Nothing, as passed when the timer was created.
    ''' </summary>
    Private Sub mGetReaderStatus(ByVal Value As Object)
        Me.mEventQueue.Enqueue(New CtrlEvent(CtrlEventId.ProcessTimeout))
    End Sub

    ''' <summary>
    ''' Looks ItemRefId up in the current FinishRecodeList, so mFinishTagReq must be set, which
    ''' StartFinishRecode does before any finish pass. NewItemRefId is Nothing when the key is
    ''' absent.
    ''' </summary>
    Protected Function TryGetItemCrossRefId(ByVal ItemRefId As String, ByRef NewItemRefId As String) As Boolean
        Dim RetVal As Boolean = False

        NewItemRefId = Nothing

        If Me.mFinishTagReq.FinishRecodeList.ContainsKey(ItemRefId) Then
            NewItemRefId = Me.mFinishTagReq.FinishRecodeList(ItemRefId)
            RetVal = True

        End If

        Return RetVal

    End Function

#End Region

#Region "Helper Classes"

    ''' <summary>
    ''' Visibility observation for each first-seen IAWCTag in a finish run. ReaderId and Antenna are
    ''' fixed at 1 whatever mAntenna holds, and the timestamp is local time from Now.
    ''' </summary>
    Protected Sub OnFinishTagRead(ByVal CALVENEXTag As IAWCTag, ByVal RSSI As SByte)
        Dim RecodeComp As New FinishActivity

        RecodeComp.TagObs.Timestamp = Now
        RecodeComp.TagObs.ObsType = TagObservation.ObservationType.Visibility
        RecodeComp.TagObs.ReaderId = 1
        RecodeComp.TagObs.Antenna = 1
        RecodeComp.TagObs.TagId = CALVENEXTag
        RecodeComp.RSSI = RSSI

        RaiseEvent FinishAction(Me, RecodeComp)

    End Sub
    ''' <summary>
    ''' Repair observation with IsWrite True, carrying the new tag. It is raised once per tag, when
    ''' its finish write is verified.
    ''' </summary>
    Private Sub OnFinishTagWritten(ByVal TagRec As WriteTagRecord)
        Dim RecodeComp As New FinishActivity

        RecodeComp.IsWrite = True
        RecodeComp.TagObs.Timestamp = Now
        RecodeComp.TagObs.ObsType = TagObservation.ObservationType.Repair
        RecodeComp.TagObs.ReaderId = 1
        RecodeComp.TagObs.Antenna = 1
        RecodeComp.TagObs.TagId = TagRec.NewTag

        RaiseEvent FinishAction(Me, RecodeComp)

    End Sub

#End Region

#Region " Public Shared Functions "
    ''' <summary>
    ''' Opens its own MercuryComm on ComPort through the single-argument Connect, reports
    ''' IsConnected and disconnects. It touches no controller state, and any exception gives False.
    ''' </summary>
    Public Shared Function DetectReader(ByVal ComPort As String) As Boolean
        Dim RetVal As Boolean = False
        Dim aMercury As MercuryComm

        aMercury = New MercuryComm()

        Try
            aMercury.Connect(ComPort)
            RetVal = aMercury.IsConnected

            aMercury.Disconnect()
            aMercury = Nothing

        Catch ex As Exception
            RetVal = False
        End Try

        Return RetVal
    End Function
#End Region

#Region " Public Types "

    ''' <summary>
    ''' Commands and results carried through mEventQueue and handled one at a time by HandleEvent on
    ''' the worker.
    ''' </summary>
    Public Enum CtrlEventId
        ReadTagStart
        ReadTagStop
        ReadTag
        TagRead

        WriteTagStart
        WriteTagStop
        ReWriteTagStart
        ReWriteTagStop
        RecodeTagStart
        RecodeTagStop
        FinishRecodeStart
        FinishRecodeStop

        KillTagStart
        KillTagStop
        TagKilled
        TagKillFailed
        ProcessTimeout
        GetReaderStatus
    End Enum

    ''' <summary>
    ''' Reported through StatusChange. Faulted is set by read errors, handler exceptions, failed
    ''' connects and failed health checks, and it lasts until another state is set.
    ''' </summary>
    Public Enum CtrlState
        Idle
        Initializing

        ReadingTag
        WritingTag

        Gen2Inventory
        Gen2AutoInventory
        GetReaderStatus
        Gen2WriteEPC
        KillingTag

        Stopped
        Faulted
    End Enum

    Public Class CtrlEvent
        Public EventId As CtrlEventId
        ''' <summary>
        ''' Payload by event: the UShort timeout for ReadTag; the EPCEncoding for WriteTagStart,
        ''' ReWriteTagStart and TagKilled; a RecodeTagRequest; a FinishTagRequest; the RFIDTag for
        ''' KillTagStart; and the failure text for TagKillFailed.
        ''' </summary>
        Public Data As Object

        Public Sub New(ByVal EventId As CtrlEventId)
            Me.New(EventId, Nothing)
        End Sub

        Public Sub New(ByVal EventId As CtrlEventId, ByVal Data As Object)
            Me.EventId = EventId
            Me.Data = Data
        End Sub

        Public Overrides Function ToString() As String
            Dim ReturnVal As String = Me.EventId.ToString

            If Me.Data IsNot Nothing Then
                ReturnVal &= ":Data - " & Me.Data.ToString()
            End If

            Return ReturnVal
        End Function
    End Class

    ''' <summary>
    ''' Snapshot of one tag read. The constructors set only the tag, antenna, RSSI and, optionally,
    ''' the serialized TID; the other fields keep their defaults.
    ''' </summary>
    Public Class TagActivity
        Public EPCTag As EPCEncoding
        Public Antenna As Integer
        Public RSSI As SByte
        Public SerializedTID As List(Of UInt16)
        Public ReadCount As Integer
        Public Frequency As UInteger
        Public TimeStamp As UInteger
        Public Phase As UInt16
        Public ProtocolID As Byte
        Public TagDataLength As UInt16
        Public TagData As UInt16()
        Public GPIO As Byte
        Public Gen2TagAccessStatus As C1G2.AccessStatus
        Public Gen2AccessDataError As C1G2.ErrorCodes
        Public Gen2WriteResult As C1G2.WriteResult
        Public Gen2Handle As UInt16

        Public Sub New(ByVal Tag As EPCMemory, ByVal Ant As Integer, ByVal RSSI As SByte)
            ' The tag is passed through EPCEncodingFactory.Create rather than stored as given.
            Me.EPCTag = EPCEncodingFactory.Create(Tag)
            Me.Antenna = Ant
            Me.RSSI = RSSI
        End Sub

        Public Sub New(ByVal Tag As EPCMemory, ByVal Ant As Integer, ByVal RSSI As SByte, ByVal SerializedTID As List(Of UInt16))
            Me.New(Tag, Ant, RSSI)
            ' Copied into a new list, so later changes to the caller's list do not show here.
            If SerializedTID IsNot Nothing Then
                Me.SerializedTID = New List(Of UInt16)
                Me.SerializedTID.AddRange(SerializedTID)
            End If
        End Sub

        Public ReadOnly Property SerializedTIDString As String
            Get
                ' Nothing for a missing or empty TID list, else the ArrayEx.AsString form of its
                ' words.
                If SerializedTID Is Nothing OrElse SerializedTID.Count = 0 Then
                    Return Nothing
                Else
                    Return ArrayEx.AsString(Me.SerializedTID.ToArray, ", ", "")
                End If
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim RetVal As String = ""
            ' Any exception while formatting gives "No tag" instead of propagating.
            Try
                If Me.EPCTag IsNot Nothing Then
                    RetVal = String.Format("Tag:{0}-Ant:{1}-RSSI:{2}", Me.EPCTag.ToString, Me.Antenna, RSSI)

                    If Me.SerializedTID IsNot Nothing Then
                        RetVal &= ",SerTID:[" & ArrayEx.AsString(Me.SerializedTID.ToArray, ", ", "") & "]"
                    End If
                Else
                    RetVal = "No tag"
                End If
            Catch ex As Exception
                RetVal = "No tag"
            End Try
            Return RetVal
        End Function
    End Class

    Public Class WriteTagResult
        Public OriginalTag As EPCEncoding
        Public NewTag As EPCEncoding

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Both tags pass through EPCEncodingFactory.Create.
        ''' </summary>
        Public Sub New(ByVal OriginalTag As EPCEncoding, ByVal NewTag As EPCEncoding)
            Me.OriginalTag = EPCEncodingFactory.Create(OriginalTag)
            Me.NewTag = EPCEncodingFactory.Create(NewTag)
        End Sub
    End Class

    ''' <summary>
    ''' Settings of one finish run. FinishRecodeList maps the item number read from a tag to the one
    ''' to write: component to parent normally, parent to component when IsUnRecode.
    ''' NumTagsToProcess 0 means no count limit.
    ''' </summary>
    Public Class FinishTagRequest
        Public IsUnRecode As Boolean = False
        Public IsGlaze As Boolean = False
        Public IsSPCCHRChange As Boolean = False
        Public NumTagsToProcess As Integer
        Public ColorCode As String
        Public FinishRecodeList As SortedList(Of String, String)

        Public Sub New(ByVal NumTagsToProcess As Integer, ByVal IsGlaze As Boolean, ByVal IsUnRecode As Boolean, ByVal IsSPCCHRChange As Boolean)
            Me.NumTagsToProcess = NumTagsToProcess
            Me.IsGlaze = IsGlaze
            Me.IsUnRecode = IsUnRecode
            Me.IsSPCCHRChange = IsSPCCHRChange
            FinishRecodeList = New SortedList(Of String, String)

        End Sub
    End Class

    ''' <summary>
    ''' Tracks a recode run, where NumberTagsToRecode 0 means unlimited. A tag counts as in process
    ''' from its write attempt until IncrementTagsComplete moves it to complete at verification.
    ''' CanProcessMoreTags counts both kinds; IsComplete counts only completed tags.
    ''' </summary>
    Protected Class RecodeTagRequest
        Public CurrentItemNumber As String
        Public NewItemNumber As String
        Public NewProcessCode As ProcessCodes
        Public NumberTagsToRecode As Integer = 0
        Private NumberTagsInProcess As Integer = 0
        Private NumberTagsComplete As Integer = 0

        Public Sub IncrementTagsComplete()
            NumberTagsInProcess -= 1
            NumberTagsComplete += 1
        End Sub

        Public Sub IncrementTagsInProcess()
            NumberTagsInProcess += 1
        End Sub
        Public Function IsComplete() As Boolean
            Return NumberTagsComplete >= NumberTagsToRecode
        End Function

        Public Function CanProcessMoreTags() As Boolean
            Return NumberTagsToRecode = 0 OrElse (NumberTagsComplete + NumberTagsInProcess) < NumberTagsToRecode
        End Function

        Public Sub New(ByVal CurrentItemNumber As String, ByVal NewItemNumber As String, ByVal NewProcessCode As ProcessCodes, ByVal NumberTagsToRecode As Integer)
            Me.CurrentItemNumber = CurrentItemNumber
            Me.NewItemNumber = NewItemNumber
            Me.NewProcessCode = NewProcessCode
            Me.NumberTagsToRecode = NumberTagsToRecode
            Me.NumberTagsInProcess = 0
            Me.NumberTagsComplete = 0

        End Sub

        ''' <summary>
        ''' Copies the counters too. The worker takes its copy when handling RecodeTagStart, when
        ''' StartRecodeTag has just created the request with both counters at 0.
        ''' </summary>
        Public Sub New(ByVal NewValue As RecodeTagRequest)
            Me.CurrentItemNumber = NewValue.CurrentItemNumber
            Me.NewItemNumber = NewValue.NewItemNumber
            Me.NewProcessCode = NewValue.NewProcessCode
            Me.NumberTagsToRecode = NewValue.NumberTagsToRecode

            Me.NumberTagsComplete = NewValue.NumberTagsComplete
            Me.NumberTagsInProcess = NewValue.NumberTagsInProcess
        End Sub
    End Class

    ''' <summary>
    ''' FinishAction payload; the copy constructor takes TagObs.Clone() instead of sharing the
    ''' source's observation.
    ''' </summary>
    Public Class FinishActivity
        Public IsWrite As Boolean = False
        Public TagObs As TagObservation 'Current tag
        Public RSSI As SByte

        Public Sub New()
            Me.TagObs = New TagObservation
        End Sub

        Public Sub New(ByVal Src As FinishActivity)
            Me.TagObs = Src.TagObs.Clone()
            Me.RSSI = Src.RSSI
            Me.IsWrite = Src.IsWrite
        End Sub

        Public Overrides Function ToString() As String
            Return String.Format("TagObs: {0} - RSSI: {1}", TagObs.ToString, RSSI.ToString)
        End Function
    End Class

#End Region

#Region " Private/Protected Members "
    Protected Const MIN_WAKEUP_INTERVAL_MS As Integer = 10000
    Protected Const MAX_WAKEUP_INTERVAL_MS As Integer = 60000
    ''' <summary>
    ''' Default WaitAny timeout, so with no operation running the temperature health check comes
    ''' about once a minute.
    ''' </summary>
    Protected Const DEFAULT_WAKEUP_INTERVAL_MS As Integer = 60000

    Protected mWakeupInterval As Integer

    ''' <summary>
    ''' 500 ms inventory timeout, used by ReadTag's default, continuous polling, single-tag writes
    ''' and kill attempts.
    ''' </summary>
    Private Const DEFAULT_READ_TAG_TIMEOUT As Integer = 500
    ''' <summary>
    ''' 300 ms inventory used on each recode and finish pass.
    ''' </summary>
    Private Const POLL_READER_TIMEOUT_MS As Integer = 300

    Protected mMercuryComm As MercuryComm
    Protected mComPort As String
    Protected mSerialNumber As String

    Protected mAntenna As Antennas

    Protected mTempDegreesC As Byte
    Protected mTxPower_dBm As Double

    ''' <summary>
    ''' Sent with the kill command. KILL_PASSWORD_ARRAY holds the same value as two 16-bit words,
    ''' high word first, for the Reserved-memory write, so the two must change together.
    ''' </summary>
    Protected Const KILL_PASSWORD As UInt32 = &H12345678UI

    Protected Shared ReadOnly KILL_PASSWORD_ARRAY() As UShort = New UShort() {&H1234, &H5678}

    Protected mGen2StartingQ As Byte
    Protected mGen2Session As C1G2.Session
    Protected mGen2Target As C1G2.Target

    ''' <summary>
    ''' Hex TagData of the tag the current single-tag write works on; set to Nothing whenever a
    ''' write response ends the operation.
    ''' </summary>
    Private mNewTagDataHexString As String
    ''' <summary>
    ''' Per-tag write records keyed by TID string. Replaced at each recode and finish start and by
    ''' ClearWriteTagBuffer; kept across write and rewrite starts.
    ''' </summary>
    Protected mWriteTagMgr As WriteTagManager
    Protected mTagDataToWrite As EPCEncoding
    Protected mTagRewrite As Boolean
    Protected mFinishTagReq As FinishTagRequest
    ' Keep the recode data from the user side so the running thread can look at it
    ' so it knows if a tag needs to be recoded after reading
    Protected mRecodeTagReq As RecodeTagRequest

    ''' <summary>
    ''' Tags verified in the current finish run; reset by StartFinishRecode.
    ''' </summary>
    Protected mRecodeCount As Integer

    ''' <summary>
    ''' Tag for the pending kill attempt, taken from the KillTagStart event.
    ''' </summary>
    Protected mTagToKill As C1G2.RFIDTag

    ' Immediate event coming in from GUI/External
    Protected mEventQueue As BlockingQueue(Of CtrlEvent)

    ' Internal current state of device Connecting, Idle, Verifying Tags
    Protected mCurrentState As CtrlState
    Protected mIsIdle As Boolean

    Protected mProcessTimeOutTimer As System.Threading.Timer      'Timeouts for operations that might required a forced shutdown
    Protected mProcessTimeOut_ms As Integer       'Timeout used to set up the mProcessTimeOutTimer

    ''' <summary>
    ''' Manual-reset: while set, ThreadMain runs the matching handler again every pass. They are
    ''' reset only by HandleEvent's stop and timeout cases, FinishTagResponse, HandleTagWrite and
    ''' the shutdown branch.
    ''' </summary>
    Protected mKillTagEvent As ManualResetEvent
    Protected mRecodeTagEvent As ManualResetEvent
    Protected mFinishRecodeTagEvent As ManualResetEvent
    Protected mWriteTagEvent As ManualResetEvent
    Protected mPollReaderEvent As ManualResetEvent
    ''' <summary>
    ''' Auto-reset: set by the worker when it handles the matching stop, releasing one caller
    ''' waiting in the StopReadTagWithWait, StopWriteTagWithWait or StopKillTagWithWait method.
    ''' </summary>
    Protected mReadTagStopped As AutoResetEvent
    Protected mWriteTagStopped As AutoResetEvent
    Protected mKillTagStopped As AutoResetEvent

    Protected Const ThreadSleep As Integer = 250

    Protected BaudRateList As List(Of Integer)

#End Region
End Class
