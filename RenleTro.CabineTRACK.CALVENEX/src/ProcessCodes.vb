''' <summary>
''' The process code of an item tag (5 bits on the tag, so 0-31; the item master gives it as a byte).
''' NoMark is a part not yet finished; Single, Double and Glaze are the finishes; FinalRepair a
''' repaired finish; SCRAP a scrapped part.
''' </summary>
Public Enum ProcessCodes As Byte
    NoMark = 0
    [Single] = 1
    [Double] = 2
    Glaze = 3
    FinalRepair = 4
    SCRAP = 31
End Enum
