Namespace RFID.EPCglobal.TDS.SGTIN

    ''' <summary>
    ''' The 3-bit filter values of the GS1 EPC Tag Data Standard for SGTIN. The value is the list
    ''' position in the options dialog, so no member starts with "_" and the order is the value order.
    ''' </summary>
    Public Enum FilterValues As Byte
        AllOthers = 0
        PointOfSale = 1
        FullCase = 2
        Reserved3 = 3
        InnerPack = 4
        Reserved5 = 5
        UnitLoad = 6
        Component = 7
    End Enum
End Namespace
