' Stand-in for the USB badge scanner (see README).
Module Program
    Sub Main()
    End Sub
End Module
