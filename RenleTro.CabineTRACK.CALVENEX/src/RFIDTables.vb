''' <summary>
''' Holds plain field-only rows: badge numbers with employee name and location, read-location rights
''' per badge, and per-antenna read location settings such as transaction style, default pallet ID
''' and an Active flag.
''' </summary>
Public Class RFIDKronosBadgeNo
    Public Badge_Number As String
    Public Employee_Name As String
    Public Location As String

End Class

Public Class RFIDBadgeNoRights
    Public Badge_Number As String
    Public ReadLocation As String
End Class

Public Class RFIDReadLocation
    Public RFIDAntennaID As Integer
    Public ReadLocation As String
    Public TransactionStyle As String
    Public PPHLocation As String
    Public DefaultPalletID As String
    Public AuditType As String
    Public ItemLevel As String
    Public TransactionMode As String
    Public InventoryStatus As String
    Public Active As Boolean
    Public Description As String
    Public PlantArea As String
    Public PalletIDSuffix As String
End Class
