Imports System.IO

Namespace Utility

    Public NotInheritable Class Misc
        ''' <summary>Name with every character that a file name may not hold replaced by Replacement.</summary>
        Public Shared Function RemoveIllegalCharsInFileName(ByVal Name As String, ByVal Replacement As String) As String
            Dim sb As New System.Text.StringBuilder()
            For Each c As Char In Name
                If Array.IndexOf(Path.GetInvalidFileNameChars(), c) >= 0 OrElse c = "\"c OrElse c = ":"c Then sb.Append(Replacement) Else sb.Append(c)
            Next
            Return sb.ToString()
        End Function
    End Class

End Namespace
