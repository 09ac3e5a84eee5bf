Imports RenleTro.RFID.EPCglobal.TDS

''' <summary>
''' A storage bay tag, header 0x24, 96 bits: header (8 bits), 8 bits 0, warehouse in word 1 and
''' aisle in word 2 (3 characters each, see EPCEncoding text), bay (8 bits) and shelf (8 bits) in
''' word 3, slot in word 4, section id in word 5.
''' </summary>
Public Class CALVENEXBayTag
    Inherits EPCEncoding

    Public Const HeaderValue As Byte = &H24

    ''' <summary>A warehouse or aisle that does not fit throws EPCFieldInvalidException.</summary>
    Public Sub New(ByVal Warehouse As String, ByVal Aisle As String, ByVal Bay As Byte, ByVal Shelf As Byte, ByVal Slot As UShort, ByVal SectionId As UShort)
        MyBase.New(HeaderValue, 96)
        SetText(1, 1, Warehouse, "Warehouse")
        SetText(2, 1, Aisle, "Aisle")
        mWords(3) = CUShort(Bay * 256 + Shelf)
        mWords(4) = Slot
        mWords(5) = SectionId
    End Sub

    Friend Sub New(ByVal Words As UShort())
        MyBase.New(Words)
    End Sub

    Public ReadOnly Property SectionId As UShort
        Get
            Return mWords(5)
        End Get
    End Property

    Protected Overrides ReadOnly Property Scheme As String
        Get
            Return "calvenex-bay"
        End Get
    End Property

    ''' <summary>Warehouse, aisle, bay, shelf, slot, section id.</summary>
    Protected Overrides Function FieldValues() As Object()
        Return New Object() {GetText(1, 1), GetText(2, 1), mWords(3) >> 8, mWords(3) And &HFF, mWords(4), SectionId}
    End Function
End Class

Public NotInheritable Class CALVENEXBayTagFactory
    Public Shared Sub Register()
        EPCEncodingFactory.Register(CALVENEXBayTag.HeaderValue, 96, Function(w) New CALVENEXBayTag(w))
    End Sub
End Class
