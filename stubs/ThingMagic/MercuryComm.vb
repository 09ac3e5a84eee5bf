' Stand-in for the RFID reader's driver library: a simulated reader. Its RF field is a text file
' named by the environment variable RFID_FIELD_FILE, one tag a line (fields split by blanks or
' commas; lines that are not tags, such as "#" comments, are kept as they are):
'   TID  EPC  [Killed  [Reserved]]
' TID: the TID bank in hex (24 digits; a serialized TID starts E2). EPC: the EPC bank from the PC
' word on, in hex (PC 3000 = 6 EPC words, 3000 + 24 digits; 4000 = 8 words). Killed: 1 when killed
' (0 or absent: alive). Reserved: the kill and access passwords, 16 hex digits (absent: zero).
' The file is read on every inventory and access; a write or kill rewrites the tag's line.
Imports System.IO
Imports System.Threading
Imports RenleTro.FTDI

Public Class MercuryComm

    Public Enum StatusCode As UInteger
        SUCCESS = 0
        ERROR_MSG_NO_TAGS_FOUND = 1
        ERROR_MSG_NO_TAGS_FOUND_INVENTORY_CMD = 2
        ERROR_NOT_CONNECTED = 3
        ERROR_INVALID_VALUE = 4
        ERROR_MEMORY_OVERRUN = 5
        ERROR_KILL_PASSWORD = 6
    End Enum

    Private Shared ReadOnly FieldLock As New Object
    Private mConnected As Boolean
    Private mStatus As StatusCode
    Private ReadOnly mInfo As New ReaderInformation
    Private ReadOnly mBuffer As New List(Of C1G2.RFIDTag)
    Private mDataBank As C1G2.MemoryBank = C1G2.MemoryBank.TID

    Public Sub New()
        mInfo.Settings("Region") = RegionCodes.NA
        mInfo.Settings("ReadTxPower") = 3000
        mInfo.Settings("WriteTxPower") = 3000
    End Sub

    Public ReadOnly Property MinTxPower_dBm As Double = 5
    Public ReadOnly Property MaxTxPower_dBm As Double = 30

    Public ReadOnly Property IsConnected As Boolean
        Get
            Return mConnected
        End Get
    End Property

    Public ReadOnly Property LastStatusCode As StatusCode
        Get
            Return mStatus
        End Get
    End Property

    ''' <summary>The settings as they were set (see ReaderInformation).</summary>
    Public ReadOnly Property ReaderInfo As ReaderInformation
        Get
            Return mInfo
        End Get
    End Property

    Private Shared ReadOnly Property FieldFile As String
        Get
            Return Environment.GetEnvironmentVariable("RFID_FIELD_FILE")
        End Get
    End Property

#Region " Connection and settings "

    ''' <summary>Any port and rate connect while the field file exists.</summary>
    Public Sub Connect(ByVal PortName As String, Optional ByVal BaudRate As Integer = 9600)
        mConnected = File.Exists(FieldFile)
        mStatus = If(mConnected, StatusCode.SUCCESS, StatusCode.ERROR_NOT_CONNECTED)
        If mConnected Then
            mInfo.Settings("Port") = PortName
            mInfo.Settings("BaudRate") = BaudRate
        End If
    End Sub

    Public Sub Connect(ByVal Connection As FTDIUSBConnection)
        Connect("USB")
    End Sub

    Public Sub Disconnect()
        mConnected = False
        mBuffer.Clear()
    End Sub

    Public Function SetBaudRate(ByVal BaudRate As Integer) As Boolean
        Return Keep("BaudRate", BaudRate)
    End Function

    Public Function GetValidRegion(ByRef Region As RegionCodes) As Boolean
        If Not mConnected Then Return Result(StatusCode.ERROR_NOT_CONNECTED)
        Region = CType(mInfo.Settings("Region"), RegionCodes)
        Return Result(StatusCode.SUCCESS)
    End Function

    Public Function SetCurrentRegion(ByVal Region As RegionCodes) As Boolean
        Return Keep("Region", Region, [Enum].IsDefined(GetType(RegionCodes), Region))
    End Function

    Public Function SetCurrentTagProtocol(ByVal Protocol As ProtocolValue) As Boolean
        Return Keep("Protocol", Protocol, Protocol = ProtocolValue.EPCGen2)
    End Function

    Public Function SetReaderConfiguration(ByVal Code As ReaderConfigCode, ByVal Value As Integer) As Boolean
        Return Keep(Code.ToString(), Value)
    End Function

    ''' <summary>Power in hundredths of a dBm, within MinTxPower_dBm to MaxTxPower_dBm.</summary>
    Public Function SetReadTxPower(ByVal Power_cdBm As Integer) As Boolean
        Return Keep("ReadTxPower", Power_cdBm, Power_cdBm >= MinTxPower_dBm * 100 AndAlso Power_cdBm <= MaxTxPower_dBm * 100)
    End Function

    Public Function SetWriteTxPower(ByVal Power_cdBm As Integer) As Boolean
        Return Keep("WriteTxPower", Power_cdBm, Power_cdBm >= MinTxPower_dBm * 100 AndAlso Power_cdBm <= MaxTxPower_dBm * 100)
    End Function

    Public Function SetSingleTagAntennaPort(ByVal TxPort As Antennas, ByVal RxPort As Antennas) As Boolean
        Return Keep("Antenna", TxPort.ToString() & "/" & RxPort.ToString(), [Enum].IsDefined(GetType(Antennas), TxPort) AndAlso [Enum].IsDefined(GetType(Antennas), RxPort))
    End Function

    ''' <summary>Keeps a Gen2 option (the value, or the option argument where the value is Nothing).</summary>
    Public Function SetProtocolConfiguration(ByVal Protocol As ProtocolValue, ByVal Opcode As ProtocolOpcode, ByVal Options As Object, ByVal Value As Object) As Boolean
        Return Keep(Opcode.ToString(), If(Value, Options), Protocol = ProtocolValue.EPCGen2)
    End Function

    ''' <summary>The link check: fails once the field file is gone. The simulated module is at room temperature.</summary>
    Public Function GetCurrentTemperature(ByRef DegreesC As Byte) As Boolean
        If Not mConnected OrElse Not File.Exists(FieldFile) Then Return Result(StatusCode.ERROR_NOT_CONNECTED)
        DegreesC = 25
        Return Result(StatusCode.SUCCESS)
    End Function

    Public Function GetBootLoaderVersion() As Boolean
        Return Keep("BootLoader", GetType(MercuryComm).Assembly.GetName().Version.ToString())
    End Function

    Private Function Keep(ByVal Name As String, ByVal Value As Object, Optional ByVal Valid As Boolean = True) As Boolean
        If Not mConnected Then Return Result(StatusCode.ERROR_NOT_CONNECTED)
        If Not Valid Then Return Result(StatusCode.ERROR_INVALID_VALUE)
        mInfo.Settings(Name) = Value
        Return Result(StatusCode.SUCCESS)
    End Function

    ''' <summary>Sets LastStatusCode; True for SUCCESS.</summary>
    Private Function Result(ByVal Status As StatusCode) As Boolean
        mStatus = Status
        Return Status = StatusCode.SUCCESS
    End Function

#End Region

#Region " Inventory "

    Public Function ClearTagBuffer() As Boolean
        mBuffer.Clear()
        Return Result(If(mConnected, StatusCode.SUCCESS, StatusCode.ERROR_NOT_CONNECTED))
    End Function

    ''' <summary>Inventories the field for Timeout_ms and buffers the EPC of every live tag.</summary>
    Public Function ReadTagMultiple(ByVal Timeout_ms As UShort, ByRef TagCount As Byte) As Boolean
        Return Inventory(Timeout_ms, Nothing, 0, 0, TagCount)
    End Function

    ''' <summary>As ReadTagMultiple, reading Words words of Bank from word Address with each tag;
    ''' a tag whose bank is shorter is not reported.</summary>
    Public Function ReadTagMultipleWithData(ByVal Selection As AntennaSelection, ByVal Bank As C1G2.MemoryBank, ByVal Address As UInteger, ByVal Words As Byte, ByVal Timeout_ms As UShort, ByRef TagCount As Byte) As Boolean
        mDataBank = Bank
        Return Inventory(Timeout_ms, Bank, CInt(Address), Words, TagCount)
    End Function

    Private Function Inventory(ByVal Timeout_ms As UShort, ByVal Bank As C1G2.MemoryBank?, ByVal Address As Integer, ByVal Words As Integer, ByRef TagCount As Byte) As Boolean
        TagCount = 0
        Dim Tags As List(Of FieldTag) = If(mConnected, ReadField(Nothing), Nothing)
        If Tags Is Nothing Then Return Result(StatusCode.ERROR_NOT_CONNECTED)
        Thread.Sleep(Timeout_ms)
        ' A stronger field gives a stronger reply: -55 dBm at 30 dBm.
        Dim RSSI As SByte = CSByte(CInt(mInfo.Settings("ReadTxPower")) \ 100 - 85)
        For Each Tag As FieldTag In Tags.Where(Function(t) Not t.Killed)
            Dim Data() As UShort = Nothing
            If Bank.HasValue Then
                Dim Memory() As UShort = Tag.Bank(Bank.Value)
                If Address + Words > Memory.Length Then Continue For
                Data = Memory.Skip(Address).Take(Words).ToArray()
            End If
            mBuffer.Add(New C1G2.RFIDTag(Tag.EPCWords, Data, RSSI))
        Next
        TagCount = CByte(Math.Min(mBuffer.Count, 255))
        Return Result(If(mBuffer.Count > 0, StatusCode.SUCCESS, StatusCode.ERROR_MSG_NO_TAGS_FOUND))
    End Function

    ''' <summary>Hands out and empties the buffer; the tag data only when Flags asks for it.</summary>
    Public Function GetTagsInBuffer(ByVal Flags As MetaDataFlags, ByRef Tags As List(Of C1G2.RFIDTag)) As Boolean
        Tags = mBuffer.Select(Function(t) If((Flags And MetaDataFlags.TagData) <> 0, t, t.WithoutData())).ToList()
        mBuffer.Clear()
        Return Result(If(mConnected, StatusCode.SUCCESS, StatusCode.ERROR_NOT_CONNECTED))
    End Function

    Public Function GetNumberTagsInBuffer(ByRef Count As Integer) As Boolean
        Count = mBuffer.Count
        Return Result(If(mConnected, StatusCode.SUCCESS, StatusCode.ERROR_NOT_CONNECTED))
    End Function

#End Region

#Region " Tag access "

    ''' <summary>
    ''' Writes Data from word Address of Bank into the first live tag that Filter selects (without a
    ''' filter, the first live tag). The EPC bank's word 0 (its CRC) and the TID bank are read-only.
    ''' </summary>
    Public Function C1G2WriteMemoryBank(ByVal Address As UInteger, ByVal Bank As C1G2.MemoryBank, ByVal AccessPassword As UInteger, ByVal Filter As SelectFilter, ByVal Data() As UShort, ByVal Timeout_ms As UShort) As Boolean
        Return Access(Filter, Function(Tag) Tag.Write(Bank, CInt(Address), Data))
    End Function

    Public Function C1G2WriteMemoryBank(ByVal Address As UInteger, ByVal Bank As C1G2.MemoryBank, ByVal AccessPassword As UInteger, ByVal Data() As UShort) As Boolean
        Return C1G2WriteMemoryBank(Address, Bank, AccessPassword, Nothing, Data, 1000)
    End Function

    ''' <summary>Kills the selected tag when Password is its (non-zero) kill password.</summary>
    Public Function C1G2KillTag(ByVal Password As UInteger, ByVal Filter As SelectFilter) As Boolean
        Return Access(Filter, Function(Tag)
                                  If Password = 0 OrElse (CUInt(Tag.Reserved(0)) << 16 Or Tag.Reserved(1)) <> Password Then Return StatusCode.ERROR_KILL_PASSWORD
                                  Tag.Killed = True
                                  Return StatusCode.SUCCESS
                              End Function)
    End Function

    Private Function Access(ByVal Filter As SelectFilter, ByVal Operation As Func(Of FieldTag, StatusCode)) As Boolean
        If Not mConnected Then Return Result(StatusCode.ERROR_NOT_CONNECTED)
        SyncLock FieldLock
            Dim Lines() As String = Nothing
            Dim Tags As List(Of FieldTag) = ReadField(Lines)
            If Tags Is Nothing Then Return Result(StatusCode.ERROR_NOT_CONNECTED)
            Dim Tag As FieldTag = Tags.FirstOrDefault(Function(t) Not t.Killed AndAlso (Filter Is Nothing OrElse Filter.Matches(t.Bank(mDataBank))))
            If Tag Is Nothing Then Return Result(StatusCode.ERROR_MSG_NO_TAGS_FOUND)
            If Not Result(Operation(Tag)) Then Return False
            Lines(Tag.Line) = Tag.ToString()
            File.WriteAllLines(FieldFile, Lines)
        End SyncLock
        Return True
    End Function

#End Region

#Region " The field file "

    ''' <summary>The tags in the field file; Nothing when there is no file.</summary>
    Private Shared Function ReadField(ByRef Lines() As String) As List(Of FieldTag)
        SyncLock FieldLock
            For Attempt As Integer = 1 To 5
                Try
                    If Not File.Exists(FieldFile) Then Return Nothing
                    Lines = File.ReadAllLines(FieldFile)
                    Exit For
                Catch ex As IOException
                    Thread.Sleep(50) ' being written by someone else
                End Try
            Next
        End SyncLock
        If Lines Is Nothing Then Return Nothing
        Dim Tags As New List(Of FieldTag)
        For i As Integer = 0 To Lines.Length - 1
            Dim F() As String = Lines(i).Split(New Char() {" "c, ControlChars.Tab, ","c}, StringSplitOptions.RemoveEmptyEntries)
            If F.Length < 2 OrElse F(0).StartsWith("#") Then Continue For
            Try
                Dim Reserved() As UShort = If(F.Length > 3, FieldTag.Words(F(3)), New UShort() {})
                ReDim Preserve Reserved(Math.Max(Reserved.Length, 4) - 1)
                Tags.Add(New FieldTag With {.Line = i, .TID = FieldTag.Words(F(0)), .EPC = FieldTag.Words(F(1)),
                                            .Killed = F.Length > 2 AndAlso F(2) = "1", .Reserved = Reserved})
            Catch ex As FormatException
                ' not a tag
            End Try
        Next
        Return Tags
    End Function

    ''' <summary>A tag in the field: its memory banks and whether it is killed.</summary>
    Private Class FieldTag
        Public Line As Integer
        Public TID(), EPC(), Reserved() As UShort ' EPC: the EPC bank from word 1 (the PC word) on
        Public Killed As Boolean

        ''' <summary>The EPC: as many words after the PC word as its length field (top 5 bits) says.</summary>
        Public Function EPCWords() As UShort()
            Return EPC.Skip(1).Take(If(EPC.Length > 0, EPC(0) >> 11, 0)).ToArray()
        End Function

        Public Function Bank(ByVal Which As C1G2.MemoryBank) As UShort()
            Select Case Which
                Case C1G2.MemoryBank.Reserved : Return Reserved
                Case C1G2.MemoryBank.EPC : Return New UShort() {Crc16(EPC)}.Concat(EPC).ToArray()
                Case C1G2.MemoryBank.TID : Return TID
            End Select
            Return New UShort() {}
        End Function

        Public Function Write(ByVal Which As C1G2.MemoryBank, ByVal Address As Integer, ByVal Data() As UShort) As StatusCode
            Dim Memory() As UShort = If(Which = C1G2.MemoryBank.EPC, EPC, If(Which = C1G2.MemoryBank.Reserved, Reserved, Nothing))
            Dim Index As Integer = If(Which = C1G2.MemoryBank.EPC, Address - 1, Address)
            If Memory Is Nothing OrElse Index < 0 OrElse (Which = C1G2.MemoryBank.Reserved AndAlso Index + Data.Length > 4) Then Return StatusCode.ERROR_MEMORY_OVERRUN
            If Index + Data.Length > Memory.Length Then ReDim Preserve Memory(Index + Data.Length - 1)
            Array.Copy(Data, 0, Memory, Index, Data.Length)
            If Which = C1G2.MemoryBank.EPC Then EPC = Memory
            Return StatusCode.SUCCESS
        End Function

        ''' <summary>The Gen2 CRC-16 over the PC word and EPC (stored in the EPC bank's word 0).</summary>
        Private Shared Function Crc16(ByVal Words() As UShort) As UShort
            Dim Crc As Integer = &HFFFF
            For Each w As UShort In Words
                For b As Integer = 15 To 0 Step -1
                    Crc = ((Crc << 1) And &HFFFF) Xor If(((w >> b) Xor (Crc >> 15)) And 1, &H1021, 0)
                Next
            Next
            Return CUShort(Crc Xor &HFFFF)
        End Function

        Public Shared Function Words(ByVal Hex As String) As UShort()
            If Hex.Length Mod 4 <> 0 Then Throw New FormatException()
            Return Enumerable.Range(0, Hex.Length \ 4).Select(Function(i) Convert.ToUInt16(Hex.Substring(i * 4, 4), 16)).ToArray()
        End Function

        Public Overrides Function ToString() As String
            Return String.Join(" ", C1G2.RFIDTag.HexOf(TID), C1G2.RFIDTag.HexOf(EPC), If(Killed, "1", "0")) &
                   If(Reserved.Any(Function(w) w <> 0), " " & C1G2.RFIDTag.HexOf(Reserved), "")
        End Function
    End Class

#End Region

End Class
