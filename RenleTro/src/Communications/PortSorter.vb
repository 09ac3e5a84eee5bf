Imports System.Text.RegularExpressions

Namespace Communications

    ''' <summary>
    ''' Orders port names the way a person reads them: by the name's text, then by its trailing
    ''' number as a number (COM2 before COM10).
    ''' </summary>
    Public Class PortSorter
        Implements IComparer(Of String)

        Private Shared ReadOnly Split As New Regex("^(.*?)(\d*)$")

        Public Function Compare(ByVal x As String, ByVal y As String) As Integer Implements IComparer(Of String).Compare
            Dim a As Match = Split.Match(If(x, "")), b As Match = Split.Match(If(y, ""))
            Dim c As Integer = String.Compare(a.Groups(1).Value, b.Groups(1).Value, StringComparison.OrdinalIgnoreCase)
            If c <> 0 Then Return c
            Dim na As String = a.Groups(2).Value.TrimStart("0"c), nb As String = b.Groups(2).Value.TrimStart("0"c)
            If na.Length <> nb.Length Then Return na.Length.CompareTo(nb.Length)
            Return String.CompareOrdinal(na, nb)
        End Function

    End Class

End Namespace
