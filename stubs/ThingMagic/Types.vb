' Stand-in for the RFID reader's driver library (simulated reader, see MercuryComm.vb and README):
' the reader's settings and select filter.

Public Enum Antennas As Byte
    Port1 = 1
    Port2 = 2
End Enum

''' <summary>Which antennas an inventory uses; 0 is the port set by SetSingleTagAntennaPort.</summary>
Public Enum AntennaSelection As Byte
    SinglePort = 0
End Enum

Public Enum RegionCodes As Byte
    NA = 1
    EU = 2
End Enum

Public Enum ProtocolValue As Byte
    EPCGen2 = 5
End Enum

Public Enum ProtocolOpcode As Byte
    Session = 0
    CurrentTarget = 1
    TagSelect = 2
    StartingQAlgorithm = 3
End Enum

Public Enum ReaderConfigCode As Byte
    ReaderStatistics = 1
    TagReadData = 2
End Enum

''' <summary>What GetTagsInBuffer returns beside the EPC.</summary>
<Flags>
Public Enum MetaDataFlags As UShort
    None = 0
    SerializedTid = 1
    TagData = 2
End Enum

''' <summary>TagData: the filter applies to the memory bank that the last inventory read data from.</summary>
Public Enum SelectContents As Byte
    TagData = 0
End Enum

''' <summary>The reader's settings as they were set, by name (region, protocol, power in cdBm, antenna, Gen2 options).</summary>
Public Class ReaderInformation
    Public ReadOnly Settings As New SortedDictionary(Of String, Object)

    Public Overrides Function ToString() As String
        Return String.Join(", ", Settings.Select(Function(s) s.Key & "=" & Convert.ToString(s.Value)))
    End Function
End Class

''' <summary>
''' A Gen2 select: a tag takes part when the bits from BitAddress, BitLength long, of the bank named
''' by Contents equal Data (or differ, with Invert).
''' </summary>
Public Class SelectFilter
    Private ReadOnly mInvert As Boolean
    Private ReadOnly mBitAddress, mBitLength As UInteger
    Private ReadOnly mData() As Byte

    Public Sub New(ByVal Contents As SelectContents, ByVal Invert As Boolean, ByVal Truncate As Boolean, ByVal BitAddress As UInteger, ByVal BitLength As UInteger, ByVal Data() As Byte)
        mInvert = Invert
        mBitAddress = BitAddress
        mBitLength = BitLength
        mData = Data
    End Sub

    Friend Function Matches(ByVal Bank() As UShort) As Boolean
        Dim Equal As Boolean = mBitAddress + mBitLength <= Bank.Length * 16 AndAlso mData.Length * 8 >= mBitLength
        For i As Integer = 0 To CInt(mBitLength) - 1
            If Not Equal Then Exit For
            Dim b As Integer = CInt(mBitAddress) + i
            Equal = ((Bank(b \ 16) >> (15 - b Mod 16)) And 1) = ((mData(i \ 8) >> (7 - i Mod 8)) And 1)
        Next
        Return Equal Xor mInvert
    End Function
End Class

Public Module Functions
    ''' <summary>
    ''' A serialized TID: at least 96 bits, the Gen2 class identifier E2h in its first byte, and a
    ''' serial (the words after the first two) that is not all zero.
    ''' </summary>
    Public Function VerifySerializedTID(ByVal TID() As UShort) As Boolean
        Return TID IsNot Nothing AndAlso TID.Length >= 6 AndAlso TID(0) >> 8 = &HE2 AndAlso TID.Skip(2).Any(Function(w) w <> 0)
    End Function
End Module
