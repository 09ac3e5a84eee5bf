Imports RenleTro.RFID.EPCglobal.TDS

''' <summary>
''' The older 96-bit item tag, header 0x20: the CALVENEXItemTag layout with 2 item words, so item
''' numbers of at most 6 characters. The station recodes and rewrites these tags but makes no new ones.
''' </summary>
Public Class CALVENEX96
    Inherits CALVENEXItemTag

    Public Const HeaderValue As Byte = &H20

    Public Sub New(ByVal Tag As CALVENEX96)
        MyBase.New(Tag.mWords)
    End Sub

    Friend Sub New(ByVal Words As UShort())
        MyBase.New(Words)
    End Sub

    Protected Overrides ReadOnly Property Scheme As String
        Get
            Return "calvenex-96"
        End Get
    End Property
End Class

Public NotInheritable Class CALVENEX96Factory
    Public Shared Sub Register()
        EPCEncodingFactory.Register(CALVENEX96.HeaderValue, 96, Function(w) New CALVENEX96(w))
    End Sub
End Class
