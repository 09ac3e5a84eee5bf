' Stand-in for the plant's host (see README).
Module Program
    Sub Main()
    End Sub
End Module
