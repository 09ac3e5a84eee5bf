Imports System.Collections.Concurrent
Imports System.Net
Imports System.Net.Sockets
Imports RenleTro.Communications
Imports Xunit

Public Class CommunicationsTests

    ''' <summary>A ByteStreamIO over a TCP connection, standing in for a serial line.</summary>
    Private Class TcpStreamIO
        Inherits ByteStreamIO
        ''' <summary>
        ''' Port must be set before Connect, since OpenStream dials the loopback address on it.
        ''' </summary>
        Public Port As Integer
        Protected Overrides Function OpenStream() As IO.Stream
            Return New TcpClient("127.0.0.1", Port).GetStream()
        End Function
    End Class

    Private Shared Function Open(ByRef device As Socket) As TcpStreamIO
        ' Port 0 lets the system choose a free port, read back from LocalEndpoint.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim io As New TcpStreamIO With {.Port = CType(l.LocalEndpoint, IPEndPoint).Port}
        io.Connect()
        ' The accepted socket, handed back through device, is the far end of the line; stopping
        ' the listener afterwards leaves that socket open.
        device = l.AcceptSocket()
        l.Stop()
        Return io
    End Function

    <Fact>
    Public Sub LinesSplitAcrossReadsArriveWhole()
        Dim device As Socket = Nothing, lines As New BlockingCollection(Of String)
        Using io = Open(device)
            AddHandler io.LineRx, Sub(s, l) lines.Add(l)
            ' The text "1234", CR, "56", CR arrives in three reads 150 ms apart, so line ends fall
            ' inside chunks: "34", CR, "5" completes "1234" and starts "56", and LineRx must fire
            ' once for each CR.
            For Each part In {"12", "34" & vbCr & "5", "6" & vbCr}
                device.Send(Text.Encoding.ASCII.GetBytes(part))
                Threading.Thread.Sleep(150)
            Next
            Dim line As String = Nothing
            Assert.True(lines.TryTake(line, 5000)) : Assert.Equal("1234", line)
            Assert.True(lines.TryTake(line, 5000)) : Assert.Equal("56", line)
            io.Send("E" & vbCr)
            Dim buf(9) As Byte
            ' Exactly two bytes arrive, so Send passes "E" and its CR through with nothing added.
            Assert.Equal(2, device.Receive(buf))
        End Using
        device.Close()
    End Sub

    <Fact>
    Public Sub DeviceGoneDisconnects()
        Dim device As Socket = Nothing, status As New BlockingCollection(Of Boolean)
        Using io = Open(device)
            AddHandler io.ConnectionStatusChanged, Sub(s, isUp) status.Add(isUp)
            ' Closing the far end must drop the connection: the handler sees False, IsConnected is
            ' False, and Send then throws InvalidOperationException.
            device.Close()
            Dim up As Boolean = True
            Assert.True(status.TryTake(up, 5000))
            Assert.False(up)
            Assert.False(io.IsConnected)
            Assert.Throws(Of InvalidOperationException)(Sub() io.Send("x"))
        End Using
    End Sub

    <Fact>
    Public Sub SerialPortThatCannotOpenStaysDisconnected()
        Using io As New SerialConnection("/dev/ttyNoSuchPort", 9600, System.IO.Ports.Parity.None, 8, System.IO.Ports.StopBits.One)
            ' The port name does not exist, yet Connect returns without throwing and only
            ' IsConnected shows the failure.
            io.Connect()
            Assert.False(io.IsConnected)
        End Using
    End Sub

    <Fact>
    Public Sub PortSorterOrdersNumbersAsNumbers()
        Dim ports = {"COM10", "COM2", "com1", "/dev/ttyS10", "/dev/ttyS2", "COM3"}
        Array.Sort(ports, New PortSorter())
        ' Digits compare as numbers, so ttyS2 precedes ttyS10 and COM2 precedes COM10, and "com1"
        ' sorts among the COM names with case ignored.
        Assert.Equal({"/dev/ttyS2", "/dev/ttyS10", "com1", "COM2", "COM3", "COM10"}, ports)
    End Sub

End Class
