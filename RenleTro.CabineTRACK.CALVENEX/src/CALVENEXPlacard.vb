Imports RenleTro.RFID.EPCglobal.TDS

''' <summary>
''' A colour placard, header 0x22, 96 bits: header (8 bits), 8 bits 0, colour code in words 1-4
''' (12 characters, see EPCEncoding text), word 5 0. The station only reads these.
''' </summary>
Public Class CALVENEXPlacard
    Inherits EPCEncoding

    Public Const HeaderValue As Byte = &H22

    Friend Sub New(ByVal Words As UShort())
        MyBase.New(Words)
    End Sub

    Public ReadOnly Property ColorCode As String
        Get
            Return GetText(1, 4)
        End Get
    End Property

    Protected Overrides ReadOnly Property Scheme As String
        Get
            Return "calvenex-placard"
        End Get
    End Property

    Protected Overrides Function FieldValues() As Object()
        Return New Object() {ColorCode}
    End Function
End Class

Public NotInheritable Class CALVENEXPlacardFactory
    Public Shared Sub Register()
        EPCEncodingFactory.Register(CALVENEXPlacard.HeaderValue, 96, Function(w) New CALVENEXPlacard(w))
    End Sub
End Class
