Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN

''' <summary>
''' An item tag (CALVENEX96 or CALVENEX128): what the station reads, recodes and writes.
''' </summary>
Public Interface IAWCTag
    Property ItemNumber As String
    Property ProcCode As ProcessCodes
    ReadOnly Property ProcCodeCheck As ProcessCodes
    Property MfrCode As Byte
    Property PlantCode As Byte
    Property StationId As Byte
    Property ShiftDate As Date
    Property Shift As Byte
    Property SerialNumber As UShort
    ReadOnly Property UniqueId As ULong
    ReadOnly Property UniqueData As String
    ReadOnly Property ItemData As String
    Function GetTagUriString() As String
End Interface

''' <summary>
''' The layout both item tags share (bit 0 = first bit of the EPC; W = item words: the EPC words
''' less 4, so 2 for 96 bits and 4 for 128):
''' <code>
'''   0-7   header               8 bits
'''   8-10  filter (FilterValues) 3 bits
'''  11-15  process code         5 bits (0-31)
'''  16 ..  item number          W words, 3 characters a word (see EPCEncoding text)
''' last 48 bits, the identity a recode never changes:
'''         manufacturer code    4 bits (0-15)
'''         plant code           6 bits (1-63, 0 = none assigned)
'''         station id           6 bits (1-63, 0 = none assigned)
'''         shift date          14 bits, days since 2020-01-01 (to 2064-11-08)
'''         shift                2 bits (0-3)
'''         serial number       16 bits (0-65535)
''' </code>
''' A recode writes only the first 16 + 16W bits (header to item number).
''' </summary>
Public MustInherit Class CALVENEXItemTag
    Inherits EPCEncoding
    Implements IAWCTag

    Private Shared ReadOnly Epoch As New Date(2020, 1, 1)

    Protected Sub New(ByVal Header As Byte, ByVal Bits As Integer, ByVal FilterValue As FilterValues, ByVal ProcCode As ProcessCodes, ByVal ItemNumber As String,
                      ByVal MfrCode As Byte, ByVal PlantCode As Byte, ByVal StationId As Byte, ByVal ShiftDate As Date, ByVal Shift As Byte, ByVal SerialNumber As UShort)
        MyBase.New(Header, Bits)
        SetBits(8, 3, FilterValue, "Filter value")
        Me.ProcCode = ProcCode
        Me.ItemNumber = ItemNumber
        Me.MfrCode = MfrCode
        Me.PlantCode = PlantCode
        Me.StationId = StationId
        Me.ShiftDate = ShiftDate
        Me.Shift = Shift
        Me.SerialNumber = SerialNumber
    End Sub

    Protected Sub New(ByVal Words As UShort())
        MyBase.New(Words)
    End Sub

    Private ReadOnly Property ItemWords As Integer
        Get
            Return mWords.Length - 4
        End Get
    End Property

    Private ReadOnly Property IdStart As Integer
        Get
            Return mWords.Length * 16 - 48
        End Get
    End Property

    Public Shared Function IsValidPlantCode(ByVal PlantCode As Byte) As Boolean
        Return PlantCode >= 1 AndAlso PlantCode <= 63
    End Function

    Public Shared Function IsValidStationId(ByVal StationId As Byte) As Boolean
        Return StationId >= 1 AndAlso StationId <= 63
    End Function

    ''' <summary>Setting text that does not fit throws EPCFieldInvalidException (see SetText).</summary>
    Public Property ItemNumber As String Implements IAWCTag.ItemNumber
        Get
            Return GetText(1, ItemWords)
        End Get
        Set(ByVal value As String)
            SetText(1, ItemWords, value, "Item number")
        End Set
    End Property

    Public Property ProcCode As ProcessCodes Implements IAWCTag.ProcCode
        Get
            Return CType(GetBits(11, 5), ProcessCodes)
        End Get
        Set(ByVal value As ProcessCodes)
            SetBits(11, 5, value, "Process code")
        End Set
    End Property

    ''' <summary>The process code when ProcessCodes names it, NoMark for any other value.</summary>
    Public ReadOnly Property ProcCodeCheck As ProcessCodes Implements IAWCTag.ProcCodeCheck
        Get
            Return If([Enum].IsDefined(GetType(ProcessCodes), ProcCode), ProcCode, ProcessCodes.NoMark)
        End Get
    End Property

    Public Property MfrCode As Byte Implements IAWCTag.MfrCode
        Get
            Return CByte(GetBits(IdStart, 4))
        End Get
        Set(ByVal value As Byte)
            SetBits(IdStart, 4, value, "Manufacturer code")
        End Set
    End Property

    ''' <summary>A value IsValidPlantCode refuses throws EPCFieldInvalidException.</summary>
    Public Property PlantCode As Byte Implements IAWCTag.PlantCode
        Get
            Return CByte(GetBits(IdStart + 4, 6))
        End Get
        Set(ByVal value As Byte)
            If Not IsValidPlantCode(value) Then Throw New EPCFieldInvalidException(String.Format("Plant code {0} is not 1-63.", value))
            SetBits(IdStart + 4, 6, value, "Plant code")
        End Set
    End Property

    ''' <summary>A value IsValidStationId refuses throws EPCFieldInvalidException.</summary>
    Public Property StationId As Byte Implements IAWCTag.StationId
        Get
            Return CByte(GetBits(IdStart + 10, 6))
        End Get
        Set(ByVal value As Byte)
            If Not IsValidStationId(value) Then Throw New EPCFieldInvalidException(String.Format("Station id {0} is not 1-63.", value))
            SetBits(IdStart + 10, 6, value, "Station id")
        End Set
    End Property

    ''' <summary>Only the date part is kept; a date outside 2020-01-01 to 2064-11-08 throws.</summary>
    Public Property ShiftDate As Date Implements IAWCTag.ShiftDate
        Get
            Return Epoch.AddDays(GetBits(IdStart + 16, 14))
        End Get
        Set(ByVal value As Date)
            Dim Days As Integer = CInt((value.Date - Epoch).TotalDays)
            If Days < 0 Then Throw New EPCFieldInvalidException(String.Format("Shift date {0:d} is before {1:d}.", value, Epoch))
            SetBits(IdStart + 16, 14, CULng(Days), "Shift date (days since 2020-01-01)")
        End Set
    End Property

    Public Property Shift As Byte Implements IAWCTag.Shift
        Get
            Return CByte(GetBits(IdStart + 30, 2))
        End Get
        Set(ByVal value As Byte)
            SetBits(IdStart + 30, 2, value, "Shift")
        End Set
    End Property

    Public Property SerialNumber As UShort Implements IAWCTag.SerialNumber
        Get
            Return CUShort(GetBits(IdStart + 32, 16))
        End Get
        Set(ByVal value As UShort)
            SetBits(IdStart + 32, 16, value, "Serial number")
        End Set
    End Property

    Private ReadOnly Property TagUniqueId As ULong Implements IAWCTag.UniqueId
        Get
            Return UniqueId
        End Get
    End Property

    ''' <summary>The identity fields: manufacturer, plant, station, shift date, shift, serial.</summary>
    Public ReadOnly Property UniqueData As String Implements IAWCTag.UniqueData
        Get
            Return String.Format("M{0} P{1} S{2} {3:yyyy-MM-dd} #{4} {5:00000}", MfrCode, PlantCode, StationId, ShiftDate, Shift, SerialNumber)
        End Get
    End Property

    ''' <summary>The item number and the process code.</summary>
    Public ReadOnly Property ItemData As String Implements IAWCTag.ItemData
        Get
            Return ItemNumber & " " & ProcCode.ToString()
        End Get
    End Property

    Private Function TagUri() As String Implements IAWCTag.GetTagUriString
        Return GetTagUriString()
    End Function

    Protected Overrides Function FieldValues() As Object()
        Return New Object() {GetBits(8, 3), ProcCode, ItemNumber, MfrCode, PlantCode, StationId, ShiftDate.ToString("yyyyMMdd"), Shift, SerialNumber}
    End Function
End Class
