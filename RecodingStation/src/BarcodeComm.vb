' Wraps a barcode reader reached through a byte stream, either a serial port or an FTDI USB
' connection. The Connect overloads store serial settings, drop any previous stream, adopt the new
' one, attach the line handler, open it and then verify the reader; IsConnected reports True only
' while that check holds. During verification, received lines are queued as command replies; at
' other times each line becomes the last scan under a lock and raises RxBarcode. The shared Detect
' methods probe a port or FTDI device with a temporary instance and disconnect it in a Finally
' block.
#Region " Imports "

Imports System.IO.Ports
Imports RenleTro
Imports RenleTro.CabineTRACK.CALVENEX.Utility
Imports RenleTro.Logger

#End Region ' Imports

Public Class BarcodeComm

#Region " Constructors "

  Public Sub New()
    mLineDelimiter = ASCII_CR
    ' Holds reply lines that arrive while mCommandMode is set; VerifyBarcodeReader drains it after
    ' sending its commands.
    mLineQueue = New Utility.BlockingQueue(Of String)(20)
  End Sub

#End Region ' Constructors

#Region " Properties "

  Public Property PortName As String
    Get
      Return mPortName
    End Get
    Set(ByVal value As String)
      mPortName = value
    End Set
  End Property
  Public Property BaudRate As Integer
    Get
      Return mBaudRate
    End Get
    Set(ByVal value As Integer)
      mBaudRate = value
    End Set
  End Property
  Public Property Parity As Parity
    Get
      Return mParity
    End Get
    Set(ByVal value As System.IO.Ports.Parity)
      mParity = value
    End Set
  End Property
  Public Property DataBits As Integer
    Get
      Return mDataBits
    End Get
    Set(ByVal value As Integer)
      mDataBits = value
    End Set
  End Property
  Public Property StopBits As StopBits
    Get
      Return mStopBits
    End Get
    Set(ByVal value As System.IO.Ports.StopBits)
      mStopBits = value
    End Set
  End Property
  Public ReadOnly Property IsConnected As Boolean
    Get
      ' An open stream is not enough: mConnectionStatus must also be True, so a port that opened
      ' but failed verification reports False.
      Return (mCom IsNot Nothing) AndAlso
             mCom.IsConnected AndAlso
             mConnectionStatus
    End Get
  End Property

#End Region ' Properties
#Region " Public Methods "
#Region " Connect/Disconnect "

  Protected Function VerifyBarcodeReader() As Boolean
    Dim Rtrn As Boolean = False
    '=============================================================================
    'Modified code to verify if barcode is connected.
    'This will allow for dynamic port connect/disconnect
    '=============================================================================
    mCommandMode = True
    ' Command mode is already on here, so replies reach mLineQueue through mCom_LineRx instead of
    ' being reported as scans.
    If mCom.IsConnected Then
      Try
        mCom.Send(BARCODE_ENABLE)
        ' The pauses give the reader time to answer each command; the queue is only read after all
        ' three sends, about 1.75 seconds in total.
        System.Threading.Thread.Sleep(500)
        mCom.Send(BARCODE_VERIFY_PRODUCT_ID)
        System.Threading.Thread.Sleep(750)
        mCom.Send(BARCODE_SET_DEFAULT)
        System.Threading.Thread.Sleep(500)
        Dim reply As String = ""
        ' Joins every queued line with no separator, so the pattern check below sees all replies
        ' as one string.
        While mLineQueue.Count > 0
          reply &= mLineQueue.Dequeue
        End While
        If (reply.Contains(BARCODE_ID_PATTERN)) Then
          Rtrn = True
        End If
      Catch ex As Exception
        LogMsg(LogLevel.Exception, "Exception (Port: {0}): {1}", mPortName, ex.Message)
      End Try
    End If
    ' Reached even after an exception, because the Catch block logs the error and does not
    ' rethrow; later lines are then treated as scans again.
    mCommandMode = False
    Return Rtrn
  End Function

  Private Function HandleConnectionStatusChange() As Boolean
    ' Reset first so a stream that is not open leaves the status False without attempting
    ' verification.
    mConnectionStatus = False
    If mCom.IsConnected Then
      mConnectionStatus = VerifyBarcodeReader()
    End If
    Return mConnectionStatus
  End Function

  Private Sub HandleNewConnection(ByVal e As Communications.ByteStreamIO)
    'We have a new Connection
    'Set new
    mCom = e
    ' The delimiter and handler are set before the stream is opened, so lines that arrive as soon
    ' as it opens are split and routed.
    mCom.LineDelimiter = mLineDelimiter
    AddHandler mCom.LineRx, AddressOf mCom_LineRx
    If Not e.IsConnected Then
      e.Connect()
    End If
  End Sub

  Private Sub ConnectSerial(ByVal PortName As String,
                            ByVal BaudRate As Integer,
                            Optional ByVal Parity As Parity = Parity.None,
                            Optional DataBits As Integer = 8,
                            Optional StopBits As StopBits = StopBits.One)

    ' Releases the previous stream so only one port is held and handled at a time.
    Disconnect()

    '-- Select Serial and make connection on port.
    Dim tmpSerial As New Communications.SerialConnection(PortName, BaudRate, Parity, DataBits, StopBits)

    Connect(tmpSerial)

  End Sub

  Public Overloads Sub Connect(ByVal ByteStreamObject As Communications.ByteStreamIO)

    Disconnect()
    HandleNewConnection(ByteStreamObject)

    ' The Boolean result is not used here; callers read the outcome through IsConnected.
    HandleConnectionStatusChange()

  End Sub

  Public Overloads Sub Connect()
    ' Uses the stored field values, which default to 9600 baud, 8 data bits, no parity and one
    ' stop bit.
    ConnectSerial(mPortName, mBaudRate, mParity, mDataBits, mStopBits)
  End Sub

  Public Overloads Sub Connect(ByVal PortName As String)
    mPortName = PortName
    Connect()
  End Sub

  Public Overloads Sub Connect(ByVal PortName As String, ByVal BaudRate As Integer)
    mPortName = PortName
    mBaudRate = BaudRate
    Connect()
  End Sub
  '---------------------------------------------------------------------------------------------------------------------------------------------------------
  'This method is required to support the older code base.
  Public Overloads Sub Connect(ByVal PortName As String, ByVal BaudRate As Integer, ByVal Parity As System.IO.Ports.Parity, ByVal DataBits As Integer, ByVal StopBits As System.IO.Ports.StopBits, ByVal HandShaking As System.IO.Ports.Handshake)
    ' These fields are stored before the chained Connect calls, which end in the parameterless
    ' overload that reads them.
    mParity = Parity
    mDataBits = DataBits
    mStopBits = StopBits
    Connect(PortName, BaudRate)
  End Sub
  '---------------------------------------------------------------------------------------------------------------------------------------------------------

  Public Sub Disconnect()
    'Disconnect port if connected and release resource
    If mCom IsNot Nothing Then
      ' The handler is removed before the stream is closed and disposed, so late lines from the
      ' old stream are not processed.
      RemoveHandler mCom.LineRx, AddressOf mCom_LineRx
      mCom.Disconnect()
      mCom.Dispose()
    End If
  End Sub

#End Region ' Connect/Disconnect

  Public Delegate Sub StatusChangedDelegate(ByVal sender As BarcodeComm, ByVal IsConnected As Boolean)

  Public Delegate Sub RxBarcodeDelegate(ByVal sender As BarcodeComm, ByVal BarcodeData As String)

  ''' <summary>A Status Change has occured.</summary>
  Public Event StatusChanged As StatusChangedDelegate

  ''' <summary>
  ''' Occurs when new data is received from the barcode reader.
  ''' </summary>
  Public Event RxBarcode As RxBarcodeDelegate
  ''' <summary>
  ''' Gets the most recently scannd barcode data.
  ''' </summary>
  ''' <param name="BarcodeData">
  ''' Copies Most Recent Barcode Data to this field.
  ''' </param>
  Public Sub GetLastBarcodeData(ByRef BarcodeData As String, ByRef BarcodeTimestamp As Date)
    ' Taken under the same lock as mCom_LineRx, so the scan text and its timestamp are always
    ' returned as a matching pair.
    SyncLock mLockObj
      BarcodeData = Me.mLastBarcodeScan
      BarcodeTimestamp = mLastBarcodeTimestamp
    End SyncLock
  End Sub
  ''' <summary>
  ''' Clears the Last Barcode Data
  ''' </summary>
  ''' <remarks>Clearing sets Last Barcode data to Empty string.</remarks>
  Public Sub ClearLastBarcodeData()
    SyncLock mLockObj
      ' Sets the scan to Nothing and records when the clear happened as the timestamp.
      mLastBarcodeScan = Nothing
      mLastBarcodeTimestamp = Now
    End SyncLock
  End Sub

#End Region ' Public Methods

#Region " Protected Methods "

  Protected Sub mCom_LineRx(ByVal sender As Communications.ByteStreamIO,
                              ByVal Line As String)
    ' While verifying, a line is only queued; no RxBarcode event is raised and the last scan stays
    ' unchanged.
    If ((mCommandMode)) Then
      mLineQueue.Enqueue(Line)
      Exit Sub
    End If
    SyncLock mLockObj
      mLastBarcodeScan = Line
      mLastBarcodeTimestamp = Date.Now
    End SyncLock

    ' Raised after the lock is released, so handler code does not run while holding mLockObj.
    RaiseEvent RxBarcode(Me, Line)

  End Sub

#End Region

#Region " Shared Methods "
  Public Shared Function DetectReader(ByRef ComPort As String) As Boolean
    Dim detected As Boolean = False
    Dim BC As BarcodeComm = New BarcodeComm
    Try
      BC.mHandShake = Handshake.XOnXOff
      BC.Connect(ComPort)
      ' True only if the port opened and the reader returned the ID pattern; ComPort itself is not
      ' changed.
      detected = BC.IsConnected
    Catch ex As Exception
      LogMsg(LogLevel.Exception, "Exception (Port: {0}): {1}", ComPort, ex.Message)
    Finally
      BC.Disconnect()
      BC = Nothing
    End Try
    Return detected
  End Function
  ''' <summary>
  ''' Detect USB Reader by looking for product ID on an either
  ''' Attached or Detached Device.
  ''' </summary>
  Public Shared Function DetectUSBReader(ByRef LocationId As UInteger,
                                        Optional ByRef ComPort As String = Nothing) As Boolean
    'Declare an empty but valid device list
    Dim result As Boolean = False
    Dim NumDevs As UInteger = 0
    Dim devices As List(Of RenleTro.FTDI.FTDI.DeviceInfo) = Nothing
    Dim Status As FTDI.FTDI.StatusCode = 0
    'Get the number of FTDI Devices
    If FTDI.FTDIUSBPort.GetNumberAttachedDevices(NumDevs, Status) Then
      Status = 0
      If FTDI.FTDIUSBPort.GetDeviceList(devices, Status) Then
        'Places the device description of device unique to reader into buffer
        For Each dv As FTDI.FTDI.DeviceInfo In devices
          'Found BarcodeComm
          If dv.ID = 67330049 Then
            ' Each matching device gets a temporary 9600 baud, 8N1, XON/XOFF connection. A device
            ' that passes sets result and LocationId; one that fails after it changes neither.
            Dim BC As New BarcodeComm
            Dim usbConnection As FTDI.FTDIUSBConnection = _
              New FTDI.FTDIUSBConnection(dv.LocId,
                                           9600,
                                           FTDI.FTDI.Data_Bits.BITS_8,
                                           FTDI.FTDI.Parity.NONE,
                                           FTDI.FTDI.Stop_Bits.STOP_BITS_1,
                                           FTDI.FTDI.Flow_Control.XON_XOFF)
            Try
              BC.Connect(usbConnection)
              ' Both statements after Then belong to the single-line If, so LocationId changes
              ' only when verification succeeds.
              If BC.IsConnected Then result = True : LocationId = dv.LocId
            Finally
              BC.Disconnect()
            End Try
            BC = Nothing
          End If
        Next
      End If
    End If
    Return result
  End Function

#End Region ' Shared Methods

#Region " Private Members "

  ''' <summary>
  ''' Guards mLastBarcodeScan and mLastBarcodeTimestamp together.
  ''' </summary>
  Protected mLockObj As Object = New System.Object
  Protected mCom As RenleTro.Communications.ByteStreamIO
  Protected mLineDelimiter As String = ASCII_CR
  Protected mLastBarcodeScan As String
  Protected mLastBarcodeTimestamp As Date
  ''' <summary>
  ''' When True, incoming lines are treated as command replies; VerifyBarcodeReader sets and clears
  ''' it.
  ''' </summary>
  Protected mCommandMode As Boolean = False
  Protected mPortName As String
  Protected mBaudRate As Integer = 9600
  Protected mParity As System.IO.Ports.Parity = Parity.None
  Protected mStopBits As System.IO.Ports.StopBits = System.IO.Ports.StopBits.One
  Protected mDataBits As Integer = 8
  Protected mHandShake As System.IO.Ports.Handshake = Handshake.XOnXOff
  ''' <summary>
  ''' Result of the last verification; combined with the stream state in IsConnected.
  ''' </summary>
  Protected mConnectionStatus As Boolean = False
  Protected mLineQueue As Utility.BlockingQueue(Of String)

#End Region ' Private Members

End Class
