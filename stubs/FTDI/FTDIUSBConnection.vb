' Stand-in for the FTDI USB serial driver library: a device's byte stream, carried over TCP on
' 127.0.0.1 to the port that the device's FTDI_DEVICES entry names (see FTDI.vb and README).
' The line settings have no meaning on TCP.
Public Class FTDIUSBConnection
    Inherits RenleTro.Communications.ByteStreamIO

    Private ReadOnly mIsDevice As Predicate(Of FTDI.DeviceInfo)
    Private ReadOnly mPort As New FTDIUSBPort

    Public Sub New(ByVal SerialNumber As String, ByVal BaudRate As Integer, ByVal DataBits As FTDI.Data_Bits, ByVal Parity As FTDI.Parity, ByVal StopBits As FTDI.Stop_Bits)
        mIsDevice = Function(d) d.SerialNumber = SerialNumber
    End Sub

    Public Sub New(ByVal LocId As UInteger, ByVal BaudRate As Integer, ByVal DataBits As FTDI.Data_Bits, ByVal Parity As FTDI.Parity, ByVal StopBits As FTDI.Stop_Bits, ByVal FlowControl As FTDI.Flow_Control)
        mIsDevice = Function(d) d.LocId = LocId
    End Sub

    ''' <summary>Throws IOException when the device is not attached or nothing listens on its port.</summary>
    Protected Overrides Function OpenStream() As IO.Stream
        If Not mPort.Open(FTDI.ReadDevices().Find(mIsDevice)) Then Throw New IO.IOException("The USB device is not attached or does not answer.")
        Return mPort.Stream
    End Function

    Protected Overrides Sub CloseStream(ByVal Stream As IO.Stream)
        mPort.Disconnect()
    End Sub
End Class
