' Stand-in for the FTDI USB serial driver library: one open device, its bytes over TCP on
' 127.0.0.1 (see FTDI.vb and README).
Imports System.Net.Sockets

Public Class FTDIUSBPort

    Private mClient As TcpClient
    Private mStream As NetworkStream

    Public Shared Function GetNumberAttachedDevices(ByRef NumDevices As UInteger, ByRef Status As FTDI.StatusCode) As Boolean
        NumDevices = CUInt(FTDI.ReadDevices().Count)
        Status = FTDI.StatusCode.FT_OK
        Return True
    End Function

    Public Shared Function GetDeviceList(ByRef Devices As List(Of FTDI.DeviceInfo), ByRef Status As FTDI.StatusCode) As Boolean
        Devices = FTDI.ReadDevices()
        Status = FTDI.StatusCode.FT_OK
        Return True
    End Function

    ''' <summary>Opens the device at this USB location: connects to its TCP port.</summary>
    Public Function Connect(ByVal LocId As UInteger) As Boolean
        Return Open(FTDI.ReadDevices().Find(Function(d) d.LocId = LocId))
    End Function

    Friend Function Open(ByVal Device As FTDI.DeviceInfo) As Boolean
        Disconnect()
        If Device Is Nothing OrElse Device.Port = 0 Then Return False
        Try
            mClient = New TcpClient("127.0.0.1", Device.Port) With {.NoDelay = True}
            mStream = mClient.GetStream()
            Return True
        Catch ex As SocketException
            Disconnect()
            Return False
        End Try
    End Function

    Friend ReadOnly Property Stream As IO.Stream
        Get
            Return mStream
        End Get
    End Property

    ''' <summary>These devices have no virtual COM port: ComPort is Nothing and the result False.</summary>
    Public Function GetCOMPort(ByRef ComPort As String) As Boolean
        ComPort = Nothing
        Return False
    End Function

    ''' <summary>Writes the text, one byte a character.</summary>
    Public Function Write(ByVal Data As String) As Boolean
        If mStream Is Nothing Then Return False
        Try
            Dim Bytes() As Byte = Text.Encoding.GetEncoding(28591).GetBytes(Data)
            mStream.Write(Bytes, 0, Bytes.Length)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public ReadOnly Property BytesToRead As Integer
        Get
            Return If(mClient Is Nothing, 0, mClient.Available)
        End Get
    End Property

    ''' <summary>Waits for at least one byte; returns the count read, 0 when the device is gone.</summary>
    Public Function Read(ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Integer
        If mStream Is Nothing Then Return 0
        Try
            Return mStream.Read(Buffer, Offset, Count)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Sub Disconnect()
        If mClient IsNot Nothing Then mClient.Close()
        mClient = Nothing
        mStream = Nothing
    End Sub
End Class
