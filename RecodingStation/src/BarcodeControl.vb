Imports System.IO.Ports
Imports RenleTro
Imports RenleTro.Logger
Imports System.Text


Public Class BarcodeControl
  Inherits Communications.SerialConnection

#Region " Constructors "


  Public Sub New(ByVal PortName As String)
    ' Fixed settings: 9600 baud, no parity, 8 data bits, one stop bit, XON/XOFF. Lines end at CR.
    MyBase.New(PortName, 9600, Parity.None, 8, IO.Ports.StopBits.One, Handshake.XOnXOff)
    MyBase.LineDelimiter = ASCII_CR
  End Sub


#End Region ' Constructors

#Region " Events "

  Public Delegate Sub StatusChangedDelegate(ByVal sender As BarcodeControl, ByVal IsConnected As Boolean)

  Public Delegate Sub RxBarcodeDelegate(ByVal sender As BarcodeControl, ByVal BarcodeData As String)

  ''' <summary>Connection Status Change</summary>
  Public Event StatusChanged As StatusChangedDelegate

  ''' <summary>
  ''' Occurs when new data is received from the barcode reader.
  ''' </summary>
  Public Event RxBarcode As RxBarcodeDelegate


#End Region

#Region " Public Methods "

  ''' <summary>
  ''' Gets the most recently scannd barcode data.
  ''' </summary>
  ''' <param name="BarcodeData">
  ''' Copies Most Recent Barcode Data to this field.
  ''' </param>
  Public Sub GetLastBarcodeData(ByRef BarcodeData As String, ByRef BarcodeTimestamp As Date)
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
      mLastBarcodeScan = Nothing
      ' Nothing for a Date gives Date.MinValue, so a cleared timestamp reads as MinValue rather
      ' than the time of clearing.
      mLastBarcodeTimestamp = Nothing
    End SyncLock
  End Sub

#End Region ' Public Methods

#Region " Protected Methods "

  Protected Overrides Sub OnConnectionStatusChanged(ByVal IsConnected As Boolean)
    RaiseEvent StatusChanged(Me, IsConnected)
  End Sub
  Protected Overrides Sub OnDataRx(ByVal Data() As Byte, ByVal Count As Integer)

  End Sub
  ''' <summary>
  ''' Every received line counts as a scan, because this class has no command mode.
  ''' </summary>
  Protected Overrides Sub OnLineRx(ByVal Line As String)

    SyncLock mLockObj
      mLastBarcodeScan = Line
      mLastBarcodeTimestamp = Date.Now
    End SyncLock

    RaiseEvent RxBarcode(Me, Line)
  End Sub


#End Region

#Region " Shared Methods "

  Public Shared Function DetectReader(ByRef ComPort As String) As Boolean

    Dim rtn As Boolean = False
    Dim PortName As String = ComPort
    ' Probes with a bare SerialPort, so OnLineRx and RxBarcode never fire for the reader's
    ' replies.
    Dim m_SerialPort As System.IO.Ports.SerialPort = New System.IO.Ports.SerialPort(PortName, 9600, IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One)
    m_SerialPort.Handshake = System.IO.Ports.Handshake.XOnXOff

    Try

      m_SerialPort.Open()
      m_SerialPort.Write(BARCODE_ENABLE)
      System.Threading.Thread.Sleep(500)
      m_SerialPort.Write(BARCODE_VERIFY_PRODUCT_ID)
      System.Threading.Thread.Sleep(750)
      m_SerialPort.Write(BARCODE_SET_DEFAULT)
      ' Only bytes that arrived during the waits are read. The port is read only when at least one
      ' byte is waiting.
      System.Threading.Thread.Sleep(500)
      Dim datalen As Integer
      datalen = m_SerialPort.BytesToRead
      If datalen > 0 Then
        Dim buf(datalen - 1) As Byte
        Dim data As String
        data = m_SerialPort.ReadExisting
        If (data.Contains(BARCODE_ID_PATTERN)) Then
          rtn = True
        End If
      End If

    Catch ex As Exception
      LogMsg(LogLevel.Exception, "Exception (Port: {0}): {1}", ComPort, ex.Message)
    Finally
      ' Closes the port even when opening, writing or reading throws.
      m_SerialPort.Close()
    End Try

    Return rtn
  End Function
  ''' <summary>
  ''' Detect USB Reader by looking for product ID on an either
  ''' Attached or Detached Device.
  ''' </summary>
  Public Shared Function DetectUSBReader(ByRef LocationId As UInteger,
                                        Optional ByRef ComPort As String = Nothing) As Boolean
    'Declare an empty but valid device list
    Dim Rtrn As Boolean = False
    Dim NumDevs As UInteger = 0
    Dim devices As List(Of FTDI.FTDI.DeviceInfo) = Nothing
    Dim Status As FTDI.FTDI.StatusCode = 0
    'Get the number of FTDI Devices
    If FTDI.FTDIUSBPort.GetNumberAttachedDevices(NumDevs, Status) Then
      Status = 0
      If FTDI.FTDIUSBPort.GetDeviceList(devices, Status) Then
        'Places the device description of device unique to reader into buffer
        For Each dv As FTDI.FTDI.DeviceInfo In devices
          'Found BarcodeComm
          If dv.ID = 67330049 Then
            ' Probes each matching FTDI device directly. LocationId and ComPort (that device's COM
            ' name) are set only when the reply contains the pattern, so the last passing device
            ' wins.
            Dim ft As New FTDI.FTDIUSBPort
            ft.Connect(dv.LocId)
            ft.Write(BARCODE_ENABLE)
            System.Threading.Thread.Sleep(500)
            ft.Write(BARCODE_VERIFY_PRODUCT_ID)
            System.Threading.Thread.Sleep(750)
            ft.Write(BARCODE_SET_DEFAULT)
            System.Threading.Thread.Sleep(500)
            Dim datalen As Integer
            datalen = ft.BytesToRead
            If datalen > 0 Then
              Dim buf(datalen - 1) As Byte
              Dim data As String
              ft.Read(buf, 0, datalen)
              ' The reply bytes are decoded as UTF-8 before the pattern search.
              data = System.Text.Encoding.UTF8.GetString(buf)
              If (data.Contains(BARCODE_ID_PATTERN)) Then
                LocationId = dv.LocId
                ft.GetCOMPort(ComPort)
                Rtrn = True
              End If
            End If
            ft.Disconnect()
          End If
        Next
      End If
    End If
    Return Rtrn
  End Function

#End Region ' Shared Methods

#Region " Private Members "

  Protected mLockObj As Object = New System.Object
  Protected mLastBarcodeScan As String
  Protected mLastBarcodeTimestamp As Date

#End Region ' Private Members

End Class
