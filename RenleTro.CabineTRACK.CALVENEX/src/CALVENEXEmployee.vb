Imports RenleTro.RFID.EPCglobal.TDS

''' <summary>
''' An employee tag, header 0x23, 96 bits: header (8 bits), 8 bits 0, badge number in words 1-5
''' (15 characters, see EPCEncoding text).
''' </summary>
Public Class CALVENEXEmployee
    Inherits EPCEncoding

    Public Const HeaderValue As Byte = &H23

    ''' <summary>A badge number that does not fit throws EPCFieldInvalidException.</summary>
    Public Sub New(ByVal BadgeNumber As String)
        MyBase.New(HeaderValue, 96)
        SetText(1, 5, BadgeNumber, "Badge number")
    End Sub

    Friend Sub New(ByVal Words As UShort())
        MyBase.New(Words)
    End Sub

    Public ReadOnly Property BadgeId As String
        Get
            Return GetText(1, 5)
        End Get
    End Property

    Protected Overrides ReadOnly Property Scheme As String
        Get
            Return "calvenex-employee"
        End Get
    End Property

    Protected Overrides Function FieldValues() As Object()
        Return New Object() {BadgeId}
    End Function
End Class

Public NotInheritable Class CALVENEXEmployeeFactory
    Public Shared Sub Register()
        EPCEncodingFactory.Register(CALVENEXEmployee.HeaderValue, 96, Function(w) New CALVENEXEmployee(w))
    End Sub
End Class
