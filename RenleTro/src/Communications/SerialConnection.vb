Imports System.IO.Ports

Namespace Communications

    ''' <summary>
    ''' A ByteStreamIO on a serial port. The port is read on the base class's thread, because
    ''' SerialPort.DataReceived never fires under Mono.
    ''' </summary>
    Public Class SerialConnection
        Inherits ByteStreamIO

        Private ReadOnly mPort As SerialPort

        Public Sub New(ByVal PortName As String, ByVal BaudRate As Integer, ByVal Parity As Parity, ByVal DataBits As Integer,
                       ByVal StopBits As StopBits, Optional ByVal Handshake As Handshake = Handshake.None)
            ' The read timeout lets the reading thread see a disconnect.
            mPort = New SerialPort(PortName, BaudRate, Parity, DataBits, StopBits) With {.Handshake = Handshake, .ReadTimeout = 250}
        End Sub

        Protected Overrides Function OpenStream() As IO.Stream
            mPort.Open()
            Return mPort.BaseStream
        End Function

        Protected Overrides Sub CloseStream(ByVal Stream As IO.Stream)
            mPort.Close()
        End Sub

        Public Overrides Sub Dispose()
            MyBase.Dispose()
            mPort.Dispose()
        End Sub

    End Class

End Namespace
