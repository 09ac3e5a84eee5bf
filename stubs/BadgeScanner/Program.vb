' Stand-in for the USB badge scanner behind its FTDI USB serial bridge (see README). It listens on
' 127.0.0.1:PORT (the first argument; 5701 if none), the port that FTDI_DEVICES names for the
' scanner's device, where the FTDI stand-in carries the device's bytes. It answers the scanner's
' commands (each ending in CR) with a CR-ended line, and sends each line typed on its input to
' every connection as a badge scan, ending in CR.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Module Program
    ' The scanner's command set and its product identification (the program's BARCODE_* constants).
    Const CMD_ENABLE As String = ChrW(27) & "E" & vbCr
    Const CMD_PRODUCT_ID As String = ChrW(27) & "I" & vbCr
    Const CMD_DEFAULTS As String = ChrW(27) & "D" & vbCr
    Const PRODUCT_ID As String = "USB BADGE RECEIVER"

    Private ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)
    Private ReadOnly Connections As New List(Of NetworkStream)

    Function Main(ByVal Args() As String) As Integer
        Dim Listener As New TcpListener(IPAddress.Loopback, If(Args.Length > 0, CInt(Args(0)), 5701))
        Listener.Start()
        Console.WriteLine("Badge scanner on {0}: type a badge number and Enter (end of input quits).", Listener.LocalEndpoint)
        Dim Acceptor As New Thread(Sub() Accept(Listener)) With {.IsBackground = True}
        Acceptor.Start()
        Dim Line As String = Console.ReadLine()
        While Line IsNot Nothing
            SyncLock Connections
                Console.WriteLine("Scan ""{0}"" sent to {1} connection(s).", Line, Connections.Count)
                For Each Stream As NetworkStream In Connections.ToArray()
                    Send(Stream, Line)
                Next
            End SyncLock
            Line = Console.ReadLine()
        End While
        Listener.Stop()
        Return 0
    End Function

    Private Sub Accept(ByVal Listener As TcpListener)
        Try
            Do
                Dim Client As TcpClient = Listener.AcceptTcpClient()
                Dim Serving As New Thread(Sub() Serve(Client)) With {.IsBackground = True}
                Serving.Start()
            Loop
        Catch ex As SocketException
            ' the listener was stopped
        End Try
    End Sub

    ''' <summary>Reads the commands of one connection and answers them until it closes.</summary>
    Private Sub Serve(ByVal Client As TcpClient)
        Dim Stream As NetworkStream = Client.GetStream()
        Dim Buffer(255) As Byte, Received As String = ""
        SyncLock Connections
            Connections.Add(Stream)
        End SyncLock
        Try
            Dim Count As Integer = Stream.Read(Buffer, 0, Buffer.Length)
            While Count > 0
                Received &= Latin1.GetString(Buffer, 0, Count)
                Dim i As Integer = Received.IndexOf(vbCr)
                While i >= 0
                    Answer(Stream, Received.Substring(0, i + 1))
                    Received = Received.Substring(i + 1)
                    i = Received.IndexOf(vbCr)
                End While
                Count = Stream.Read(Buffer, 0, Buffer.Length)
            End While
        Catch ex As IOException
            ' the connection was dropped
        End Try
        SyncLock Connections
            Connections.Remove(Stream)
        End SyncLock
        Client.Close()
    End Sub

    Private Sub Answer(ByVal Stream As NetworkStream, ByVal Command As String)
        Dim Reply As String
        Select Case Command
            Case CMD_ENABLE : Reply = "ENABLED"
            Case CMD_PRODUCT_ID : Reply = PRODUCT_ID
            Case CMD_DEFAULTS : Reply = "DEFAULTS SET"
            Case Else
                Console.WriteLine("Unknown command {0}", String.Join(" ", Latin1.GetBytes(Command).Select(Function(b) b.ToString("X2"))))
                Return
        End Select
        Console.WriteLine("Command answered: {0}", Reply)
        Send(Stream, Reply)
    End Sub

    Private Sub Send(ByVal Stream As NetworkStream, ByVal Line As String)
        Dim Bytes() As Byte = Latin1.GetBytes(Line & vbCr)
        Try
            SyncLock Stream
                Stream.Write(Bytes, 0, Bytes.Length)
            End SyncLock
        Catch ex As IOException
            ' the connection was dropped; Serve removes it
        End Try
    End Sub
End Module
