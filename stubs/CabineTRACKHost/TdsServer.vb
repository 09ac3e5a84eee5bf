' Part of the stand-in for the plant's host (see Program.vb): enough of TDS 7.4, SQL Server's
' protocol, for Mono's SqlClient (log-in, SQL batches, RPC of stored procedures and sp_executesql,
' result sets, row counts, errors), answered from HostDb.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Accepts TDS connections on a thread each, reads each request message whole, builds the reply
''' token stream in memory from HostDb's results and sends it back in packets. Unlike SQL Server, it
''' checks no log-in credentials and keeps no session state, so every connection gets the same
''' answers.
''' </summary>
Public Class TdsServer
    Private ReadOnly Listener As TcpListener
    Private Shared ReadOnly Collation() As Byte = {&H9, &H4, &HD0, &H0, &H34}

    Public Sub New(ByVal Address As IPAddress, ByVal Port As Integer)
        Listener = New TcpListener(Address, Port)
    End Sub

    Public Sub Start()
        Listener.Start()
        Dim t As New Threading.Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    Public Sub [Stop]()
        Listener.Stop()
    End Sub

    Private Sub AcceptLoop()
        Try
            Do
                Dim Client As TcpClient = Listener.AcceptTcpClient()
                Dim t As New Threading.Thread(Sub() Serve(Client)) With {.IsBackground = True}
                t.Start()
            Loop
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        End Try
    End Sub

    ''' <summary>One client connection: a request message in, a token stream out, until it closes.</summary>
    Private Sub Serve(ByVal Client As TcpClient)
        Using Client
            Try
                Dim s As NetworkStream = Client.GetStream()
                Do
                    Dim Type As Byte
                    Dim Msg() As Byte = ReadMessage(s, Type)
                    If Msg Is Nothing Then Exit Do
                    Dim o As New MemoryStream
                    Dim w As New BinaryWriter(o)
                    Select Case Type
                        Case &H12 : PreLogin(w)
                        Case &H10 : LoginAck(w)
                        Case &H1, &H3 : Request(Type, Msg, w)
                        Case &H6 : Done(w, &HFD, &H20, 0, 0)
                        Case &HE : Transaction(Msg, w)
                        Case Else : Done(w, &HFD, 0, 0, 0)
                    End Select
                    Send(s, o.ToArray())
                Loop
            Catch ex As IOException
            Catch ex As SocketException
            End Try
        End Using
    End Sub

    ''' <summary>Reads the packets of one message; Nothing when the client has gone.</summary>
    Private Shared Function ReadMessage(ByVal s As Stream, ByRef Type As Byte) As Byte()
        Dim Msg As New MemoryStream
        Dim Header(7) As Byte
        Do
            If Not ReadFull(s, Header, 8) Then Return Nothing
            Type = Header(0)
            Dim Body(Header(2) * 256 + Header(3) - 9) As Byte
            If Not ReadFull(s, Body, Body.Length) Then Return Nothing
            Msg.Write(Body, 0, Body.Length)
        Loop Until (Header(1) And 1) <> 0
        Return Msg.ToArray()
    End Function

    Private Shared Function ReadFull(ByVal s As Stream, ByVal Buf() As Byte, ByVal Count As Integer) As Boolean
        Dim Got As Integer = 0
        While Got < Count
            Dim n As Integer = s.Read(Buf, Got, Count - Got)
            If n <= 0 Then Return False
            Got += n
        End While
        Return True
    End Function

    ''' <summary>Sends a reply as tabular-result packets of at most 4096 bytes.</summary>
    Private Shared Sub Send(ByVal s As Stream, ByVal Data() As Byte)
        Dim Pos As Integer = 0, Id As Byte = 1
        Do
            Dim n As Integer = Math.Min(4088, Data.Length - Pos)
            Dim Last As Boolean = Pos + n >= Data.Length
            ' Header bytes 4 and 5, which SQL Server fills with the session id, are always 0 here.
            ' Packets never exceed 4096 bytes, whatever packet size the client asks for at log-in.
            Dim Header() As Byte = {&H4, CByte(If(Last, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And &HFF), 0, 0, Id, 0}
            s.Write(Header, 0, 8)
            s.Write(Data, Pos, n)
            Pos += n : Id = CByte((Id + 1) And &HFF)
        Loop Until Pos >= Data.Length
        s.Flush()
    End Sub

    ''' <summary>VERSION, ENCRYPTION = not supported (so no TLS), INSTOPT, MARS off.</summary>
    Private Shared Sub PreLogin(ByVal w As BinaryWriter)
        w.Write(New Byte() {0, 0, 21, 0, 6, 1, 0, 27, 0, 1, 2, 0, 28, 0, 1, 4, 0, 29, 0, 1, &HFF,
                            12, 0, 7, &HD0, 0, 0, 2, 0, 0})
    End Sub

    ''' <summary>LOGINACK for TDS 7.4, the collation (the client needs it for string parameters), DONE.</summary>
    Private Shared Sub LoginAck(ByVal w As BinaryWriter)
        Const Name As String = "CabineTRACKHost"
        w.Write(CByte(&HAD)) : w.Write(CUShort(10 + 2 * Name.Length))
        w.Write(New Byte() {1, &H74, 0, 0, 4}) : BVarChar(w, Name) : w.Write(New Byte() {12, 0, 7, &HD0})
        ' Only the collation ENVCHANGE follows the LOGINACK. SQL Server also reports the database,
        ' language and packet size, and this stub sends none of them.
        w.Write(CByte(&HE3)) : w.Write(CUShort(8)) : w.Write(New Byte() {7, 5}) : w.Write(Collation) : w.Write(CByte(0))
        Done(w, &HFD, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Transaction requests are acknowledged (ENVCHANGE begin, commit or rollback) while every
    ''' statement commits as it runs: the callers begin none, but SqlClient enlists in the ambient
    ''' transaction that Mono's WCF client leaves on its thread.
    ''' </summary>
    Private Shared Sub Transaction(ByVal Msg() As Byte, ByVal w As BinaryWriter)
        Dim Request As Integer = BitConverter.ToUInt16(Msg, BitConverter.ToInt32(Msg, 0))
        If Request = 5 OrElse Request = 7 OrElse Request = 8 Then
            w.Write(CByte(&HE3)) : w.Write(CUShort(11)) : w.Write(CByte(If(Request = 5, 8, Request + 2)))
            If Request <> 5 Then w.Write(CByte(0))
            ' The transaction descriptor is always 1. A rollback undoes nothing here, unlike on
            ' SQL Server.
            w.Write(CByte(8)) : w.Write(1L)
            If Request = 5 Then w.Write(CByte(0))
            Done(w, &HFD, 0, 0, 0)
        Else
            ErrorReply(w, "Distributed transactions are not supported.")
        End If
    End Sub

    ''' <summary>
    ''' A SQL batch (text; "procname args" calls a stored procedure) or an RPC (a stored procedure
    ''' by name, or sp_executesql with the statement, its declarations and the parameters).
    ''' </summary>
    Private Shared Sub Request(ByVal Type As Byte, ByVal Msg() As Byte, ByVal w As BinaryWriter)
        Try
            Dim r As New BinaryReader(New MemoryStream(Msg), Encoding.Unicode)
            r.ReadBytes(r.ReadInt32() - 4)
            If Type = &H1 Then
                Dim Text As String = Encoding.Unicode.GetString(r.ReadBytes(Msg.Length - CInt(r.BaseStream.Position))).Trim()
                Dim m As Match = Regex.Match(Text, "^(?:EXEC(?:UTE)?\s+)?\[?(\w+)\]?(?:\s+(.*))?$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If m.Success AndAlso HostDb.IsProcedure(m.Groups(1).Value) Then
                    Dim Args As New List(Of KeyValuePair(Of String, Object))
                    For Each a As String In If(m.Groups(2).Success, m.Groups(2).Value.Split(","c), New String() {})
                        ' Batch arguments are split at every comma and passed as text with their
                        ' quotes removed, whereas SQL Server gives each literal its own type.
                        Args.Add(New KeyValuePair(Of String, Object)(Nothing, Regex.Replace(a.Trim(), "^N?'(.*)'$", "$1").Replace("''", "'")))
                    Next
                    Results(w, HostDb.CallProcedure(m.Groups(1).Value, Args), False)
                Else
                    Results(w, HostDb.Execute(Text, Nothing), False)
                End If
                Return
            End If
            Dim NameLen As Integer = r.ReadUInt16()
            Dim Proc As String = If(NameLen = &HFFFF, "#" & r.ReadUInt16(), New String(r.ReadChars(NameLen)).Split("."c).Last().Trim("["c, "]"c))
            ' The RPC option flags are read and ignored.
            r.ReadUInt16()
            Dim Params As New List(Of KeyValuePair(Of String, Object))
            While r.BaseStream.Position < Msg.Length
                Dim PName As New String(r.ReadChars(r.ReadByte()))
                ' The status byte of each parameter is skipped, so output parameters get no
                ' RETURNVALUE token back as they would from SQL Server.
                r.ReadByte()
                Params.Add(New KeyValuePair(Of String, Object)(PName, ReadValue(r)))
            End While
            If Proc = "#10" OrElse Proc.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                Dim Named As New Dictionary(Of String, Object)
                For Each p In Params.Skip(2)
                    Named(p.Key) = p.Value
                Next
                Results(w, HostDb.Execute(CStr(Params(0).Value), Named), True)
            Else
                Results(w, HostDb.CallProcedure(Proc, Params), True)
            End If
        Catch ex As Exception
            ErrorReply(w, ex.Message)
        End Try
    End Sub

    ''' <summary>ERROR token (class 16), then DONE with the error bit: a SqlException for the caller.</summary>
    Private Shared Sub ErrorReply(ByVal w As BinaryWriter, ByVal Text As String)
        w.Write(CByte(&HAA)) : w.Write(CUShort(4 + 1 + 1 + 2 + 2 * Text.Length + 1 + 2 * 15 + 1 + 4))
        w.Write(50000) : w.Write(CByte(1)) : w.Write(CByte(16))
        w.Write(CUShort(Text.Length)) : w.Write(Encoding.Unicode.GetBytes(Text))
        BVarChar(w, "CabineTRACKHost") : BVarChar(w, "") : w.Write(0)
        Done(w, &HFD, 2, 0, 0)
    End Sub

    ''' <summary>Reads one RPC parameter value (TYPE_INFO then data) of the types the client sends.</summary>
    Private Shared Function ReadValue(ByVal r As BinaryReader) As Object
        Dim T As Byte = r.ReadByte()
        Select Case T
            Case &H26, &H68, &H6D, &H6F
                r.ReadByte()
                Dim b() As Byte = r.ReadBytes(r.ReadByte())
                If b.Length = 0 Then Return DBNull.Value
                Select Case T
                    Case &H68 : Return b(0) <> 0
                    Case &H6D : Return If(b.Length = 4, CDbl(BitConverter.ToSingle(b, 0)), BitConverter.ToDouble(b, 0))
                    Case &H6F
                        If b.Length = 4 Then Return New Date(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                        Return New Date(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0))
                End Select
                Select Case b.Length
                    Case 1 : Return CLng(b(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(b, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(b, 0))
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case &H6A, &H6C
                r.ReadByte() : r.ReadByte()
                Dim Scale As Byte = r.ReadByte()
                Dim n As Integer = r.ReadByte()
                If n = 0 Then Return DBNull.Value
                Dim Negative As Boolean = r.ReadByte() = 0
                Dim b(15) As Byte
                r.ReadBytes(n - 1).CopyTo(b, 0)
                Return New Decimal(BitConverter.ToInt32(b, 0), BitConverter.ToInt32(b, 4), BitConverter.ToInt32(b, 8), Negative, Scale)
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                Dim Max As Integer = r.ReadUInt16()
                If T <> &HA5 AndAlso T <> &HAD Then r.ReadBytes(5)
                Dim Data() As Byte
                If Max = &HFFFF Then
                    If r.ReadUInt64() = UInt64.MaxValue Then Return DBNull.Value
                    Dim Chunks As New MemoryStream
                    Do
                        Dim n As Integer = r.ReadInt32()
                        If n = 0 Then Exit Do
                        Chunks.Write(r.ReadBytes(n), 0, n)
                    Loop
                    Data = Chunks.ToArray()
                Else
                    Dim n As Integer = r.ReadUInt16()
                    If n = &HFFFF Then Return DBNull.Value
                    Data = r.ReadBytes(n)
                End If
                Select Case T
                    Case &HE7, &HEF : Return Encoding.Unicode.GetString(Data)
                    Case &HA7, &HAF : Return Encoding.GetEncoding(28591).GetString(Data)
                    Case Else : Return Data
                End Select
        End Select
        Throw New NotSupportedException("Parameter type 0x" & T.ToString("X2") & " is not supported.")
    End Function

    ''' <summary>
    ''' Result sets (COLMETADATA, ROWs) and row counts, each closed by DONE (DONEINPROC inside a
    ''' procedure call, which ends with RETURNSTATUS and DONEPROC).
    ''' </summary>
    Private Shared Sub Results(ByVal w As BinaryWriter, ByVal Res As List(Of DbResult), ByVal InProc As Boolean)
        For i As Integer = 0 To Res.Count - 1
            Dim Status As Integer = If(i < Res.Count - 1 OrElse InProc, 1, 0)
            Dim R As DbResult = Res(i)
            If R.Names.Count = 0 Then
                Done(w, If(InProc, &HFF, &HFD), Status Or If(R.Count >= 0, &H10, 0), &HC3, Math.Max(R.Count, 0))
                Continue For
            End If
            Dim Kinds(R.Names.Count - 1) As Char, Scales(R.Names.Count - 1) As Byte
            w.Write(CByte(&H81)) : w.Write(CUShort(R.Names.Count))
            For c As Integer = 0 To R.Names.Count - 1
                Kinds(c) = Kind(R.Types(c))
                If Kinds(c) = "M"c Then Scales(c) = CByte(R.Rows.Select(Function(x) If(IsDBNull(x(c)), 0, CInt((Decimal.GetBits(CDec(x(c)))(3) >> 16) And &HFF))).DefaultIfEmpty(0).Max())
                w.Write(0) : w.Write(CUShort(1))
                Select Case Kinds(c)
                    Case "I"c : w.Write(New Byte() {&H26, 4})
                    Case "L"c : w.Write(New Byte() {&H26, 8})
                    Case "B"c : w.Write(New Byte() {&H68, 1})
                    Case "F"c : w.Write(New Byte() {&H6D, 8})
                    Case "D"c : w.Write(New Byte() {&H6F, 8})
                    Case "M"c : w.Write(New Byte() {&H6A, 17, 38, Scales(c)})
                    Case "X"c : w.Write(CByte(&HA5)) : w.Write(CUShort(8000))
                    ' Every text column is described as nvarchar(8000), whatever its declared
                    ' length.
                    Case Else : w.Write(CByte(&HE7)) : w.Write(CUShort(8000)) : w.Write(Collation)
                End Select
                BVarChar(w, R.Names(c))
            Next
            For Each Row As Object() In R.Rows
                w.Write(CByte(&HD1))
                For c As Integer = 0 To Row.Length - 1
                    WriteCell(w, Kinds(c), Scales(c), Row(c))
                Next
            Next
            Done(w, If(InProc, &HFF, &HFD), Status Or &H10, &HC1, R.Rows.Count)
        Next
        If InProc Then
            ' The return status is always 0, not a value the procedure returned.
            w.Write(CByte(&H79)) : w.Write(0)
            Done(w, &HFE, 0, 0, 0)
        End If
    End Sub

    ''' <summary>The wire type for a SQLite column type: Int, Long, Bit, Float, Datetime, Money (decimal), X (binary), text.</summary>
    Private Shared Function Kind(ByVal T As String) As Char
        If T.Contains("BIGINT") Then Return "L"c
        If T.Contains("INT") Then Return If(T = "INTEGER", "L"c, "I"c)
        If T.Contains("BIT") OrElse T.Contains("BOOL") Then Return "B"c
        If T.Contains("DATE") OrElse T.Contains("TIME") Then Return "D"c
        If T.Contains("NUMERIC") OrElse T.Contains("DECIMAL") OrElse T.Contains("MONEY") Then Return "M"c
        If T.Contains("REAL") OrElse T.Contains("FLOA") OrElse T.Contains("DOUB") Then Return "F"c
        If T.Contains("BLOB") OrElse T.Contains("BINARY") Then Return "X"c
        Return "S"c
    End Function

    Private Shared Sub WriteCell(ByVal w As BinaryWriter, ByVal K As Char, ByVal Scale As Byte, ByVal v As Object)
        Dim IsNull As Boolean = IsDBNull(v) OrElse v Is Nothing
        Select Case K
            Case "I"c, "L"c, "B"c, "F"c, "D"c, "M"c
                If IsNull Then w.Write(CByte(0)) : Return
        End Select
        Select Case K
            Case "I"c : w.Write(CByte(4)) : w.Write(CInt(v))
            Case "L"c : w.Write(CByte(8)) : w.Write(CLng(v))
            Case "B"c : w.Write(CByte(1)) : w.Write(CByte(If(CBool(v), 1, 0)))
            Case "F"c : w.Write(CByte(8)) : w.Write(CDbl(v))
            Case "D"c
                Dim d As Date = If(TypeOf v Is String, Date.Parse(CStr(v), CultureInfo.InvariantCulture), CDate(v))
                w.Write(CByte(8)) : w.Write(CInt((d.Date - New Date(1900, 1, 1)).TotalDays))
                w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 3 / 10)))
            Case "M"c
                Dim d As Decimal = Convert.ToDecimal(v, CultureInfo.InvariantCulture)
                Dim Bits() As Integer = Decimal.GetBits(Decimal.Truncate(Math.Abs(Decimal.Round(d, Scale)) * CDec(Math.Pow(10, Scale))))
                w.Write(CByte(17)) : w.Write(CByte(If(d < 0, 0, 1)))
                w.Write(Bits(0)) : w.Write(Bits(1)) : w.Write(Bits(2)) : w.Write(0)
            Case "X"c
                If IsNull Then w.Write(CUShort(&HFFFF)) : Return
                Dim b() As Byte = CType(v, Byte())
                w.Write(CUShort(b.Length)) : w.Write(b)
            Case Else
                If IsNull Then w.Write(CUShort(&HFFFF)) : Return
                Dim b() As Byte = Encoding.Unicode.GetBytes(Convert.ToString(v, CultureInfo.InvariantCulture))
                w.Write(CUShort(b.Length)) : w.Write(b)
        End Select
    End Sub

    Private Shared Sub Done(ByVal w As BinaryWriter, ByVal Token As Integer, ByVal Status As Integer, ByVal CurCmd As Integer, ByVal Count As Long)
        w.Write(CByte(Token)) : w.Write(CUShort(Status)) : w.Write(CUShort(CurCmd)) : w.Write(Count)
    End Sub

    Private Shared Sub BVarChar(ByVal w As BinaryWriter, ByVal s As String)
        w.Write(CByte(s.Length)) : w.Write(Encoding.Unicode.GetBytes(s))
    End Sub
End Class
