Imports RenleTro.RFID.EPCglobal.TDS
Imports RenleTro.RFID.EPCglobal.TDS.SGTIN

''' <summary>
''' The 128-bit item tag the station writes, header 0x21: the CALVENEXItemTag layout with 4 item
''' words, so item numbers of at most 12 characters.
''' </summary>
Public Class CALVENEX128
    Inherits CALVENEXItemTag

    Public Const HeaderValue As Byte = &H21

    ''' <summary>A field that does not fit throws EPCFieldInvalidException.</summary>
    Public Sub New(ByVal FilterValue As FilterValues, ByVal ProcCode As ProcessCodes, ByVal ItemNumber As String, ByVal MfrCode As Byte, ByVal PlantCode As Byte,
                   ByVal StationId As Byte, ByVal ShiftDate As Date, ByVal Shift As Byte, ByVal SerialNumber As UShort)
        MyBase.New(HeaderValue, 128, FilterValue, ProcCode, ItemNumber, MfrCode, PlantCode, StationId, ShiftDate, Shift, SerialNumber)
    End Sub

    Public Sub New(ByVal Tag As CALVENEX128)
        MyBase.New(Tag.mWords)
    End Sub

    Friend Sub New(ByVal Words As UShort())
        MyBase.New(Words)
    End Sub

    Protected Overrides ReadOnly Property Scheme As String
        Get
            Return "calvenex-128"
        End Get
    End Property
End Class

Public NotInheritable Class CALVENEX128Factory
    Public Shared Sub Register()
        EPCEncodingFactory.Register(CALVENEX128.HeaderValue, 128, Function(w) New CALVENEX128(w))
    End Sub
End Class
