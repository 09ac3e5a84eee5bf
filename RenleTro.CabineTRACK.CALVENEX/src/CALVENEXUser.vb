''' <summary>
''' Plain field holder with no contract attributes, so it is not part of the serialized
''' messages.
''' </summary>
Public Class CALVENEXUser
    Public BadgeNumber As String
    Public EmployeeName As String
    Public ReadLocation As String
    Public Location As String
End Class
