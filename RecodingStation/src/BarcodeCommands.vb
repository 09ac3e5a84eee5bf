''' <summary>
''' The badge scanner's serial commands and the product identification that BarcodeComm and
''' BarcodeControl look for in its replies (the badge scanner stand-in answers the same).
''' </summary>
Friend Module BarcodeCommands
    Friend Const ASCII_CR As String = vbCr
    Friend Const BARCODE_ENABLE As String = ChrW(27) & "E" & vbCr
    Friend Const BARCODE_VERIFY_PRODUCT_ID As String = ChrW(27) & "I" & vbCr
    Friend Const BARCODE_SET_DEFAULT As String = ChrW(27) & "D" & vbCr
    Friend Const BARCODE_ID_PATTERN As String = "USB BADGE RECEIVER"
End Module
