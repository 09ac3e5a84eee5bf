Imports System.Threading

Namespace Communications

    ''' <summary>
    ''' A two-way byte stream to a device (serial port, USB bridge, socket). A subclass opens the
    ''' device's stream; this class reads it on a thread of its own, hands on every chunk of bytes
    ''' and cuts the received text into lines at LineDelimiter.
    ''' </summary>
    Public MustInherit Class ByteStreamIO
        Implements IDisposable

        Public Event LineRx(ByVal sender As ByteStreamIO, ByVal Line As String)
        Public Event DataRx(ByVal sender As ByteStreamIO, ByVal Data() As Byte, ByVal Count As Integer)
        Public Event ConnectionStatusChanged(ByVal sender As ByteStreamIO, ByVal IsConnected As Boolean)

        ''' <summary>The text that ends a received line (not part of the line raised).</summary>
        Public Property LineDelimiter As String = vbCr

        Private mStream As IO.Stream
        Private mReader As Thread
        Private ReadOnly mLine As New Text.StringBuilder
        ' Latin-1 maps every byte to one character and back.
        Private Shared ReadOnly Latin1 As Text.Encoding = Text.Encoding.GetEncoding(28591)

        ''' <summary>Opens the device and returns its stream. Reads may time out (TimeoutException).</summary>
        Protected MustOverride Function OpenStream() As IO.Stream

        ''' <summary>Closes the device; by default closes the stream that OpenStream gave.</summary>
        Protected Overridable Sub CloseStream(ByVal Stream As IO.Stream)
            Stream.Close()
        End Sub

        Public ReadOnly Property IsConnected As Boolean
            Get
                Return mStream IsNot Nothing
            End Get
        End Property

        ''' <summary>Opens the device and starts reading. A device that cannot be opened leaves it disconnected (IsConnected tells).</summary>
        Public Sub Connect()
            If IsConnected Then Return
            mLine.Clear()
            Try
                mStream = OpenStream()
            Catch ex As Exception
                Return
            End Try
            mReader = New Thread(AddressOf ReadLoop) With {.IsBackground = True, .Name = "ByteStreamIO reader"}
            mReader.Start(mStream)
            OnConnectionStatusChanged(True)
        End Sub

        Public Sub Disconnect()
            Dim s As IO.Stream = Interlocked.Exchange(mStream, Nothing)
            If s Is Nothing Then Return
            Try
                CloseStream(s)
            Catch ex As Exception
                ' The device may already be gone; it is closed either way.
            End Try
            If mReader IsNot Nothing AndAlso mReader IsNot Thread.CurrentThread Then mReader.Join(2000)
            OnConnectionStatusChanged(False)
        End Sub

        ''' <summary>Writes the text as bytes (one byte a character). Throws when not connected.</summary>
        Public Sub Send(ByVal Text As String)
            Dim s As IO.Stream = mStream
            If s Is Nothing Then Throw New InvalidOperationException("The byte stream is not connected.")
            Dim data As Byte() = Latin1.GetBytes(Text)
            s.Write(data, 0, data.Length)
            s.Flush()
        End Sub

        Private Sub ReadLoop(ByVal state As Object)
            Dim s As IO.Stream = DirectCast(state, IO.Stream)
            Dim buf(1023) As Byte
            Do While s Is mStream
                Dim n As Integer
                Try
                    n = s.Read(buf, 0, buf.Length)
                Catch ex As TimeoutException
                    Continue Do
                Catch ex As Exception
                    n = 0
                End Try
                If s IsNot mStream Then Exit Do
                If n <= 0 Then
                    ' The stream ended or failed: the device went away.
                    Disconnect()
                    Exit Do
                End If
                Received(buf, n)
            Loop
        End Sub

        ''' <summary>Hands the bytes on (OnDataRx) and raises a line for each delimiter they complete.</summary>
        Protected Sub Received(ByVal Data() As Byte, ByVal Count As Integer)
            OnDataRx(Data, Count)
            mLine.Append(Latin1.GetString(Data, 0, Count))
            If String.IsNullOrEmpty(LineDelimiter) Then Return
            Dim text As String = mLine.ToString()
            Dim i As Integer = text.IndexOf(LineDelimiter, StringComparison.Ordinal)
            Dim start As Integer = 0
            Do While i >= 0
                OnLineRx(text.Substring(start, i - start))
                start = i + LineDelimiter.Length
                i = text.IndexOf(LineDelimiter, start, StringComparison.Ordinal)
            Loop
            mLine.Remove(0, start)
        End Sub

        Protected Overridable Sub OnConnectionStatusChanged(ByVal IsConnected As Boolean)
            RaiseEvent ConnectionStatusChanged(Me, IsConnected)
        End Sub

        Protected Overridable Sub OnDataRx(ByVal Data() As Byte, ByVal Count As Integer)
            RaiseEvent DataRx(Me, Data, Count)
        End Sub

        Protected Overridable Sub OnLineRx(ByVal Line As String)
            RaiseEvent LineRx(Me, Line)
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            Disconnect()
        End Sub

    End Class

End Namespace
