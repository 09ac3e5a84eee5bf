' Declares the WCF service contract that station clients call to look up item base and glaze
' pallet data, report station status, log tag observations, log on and off and read tag repair
' counts, together with the ErrorCode enumeration.
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports RenleTro.RFID.EPCGlobal
<ServiceContract()> _
Public Interface ICabineTRACKData

    <OperationContract()> _
    Function GetItemBaseRecord(ByVal ItemBase As String) As RFIDItemBaseRecord

    <OperationContract()> _
    Function GetItemBaseTable() As ItemBaseTable

    <OperationContract()> _
    Function GetGlazePalletByPalletID(ByVal PalletID As String) As GlazePalletListResponse

    <OperationContract()> _
    Function GetAllItemBaseNumbers() As List(Of String)

    <OperationContract()> _
    Function GetVersion() As String

    ''' <summary>
    ''' The _v2 operations stand beside their originals and answer with StationReply_v2 or
    ''' StationLogOnReply, so both reply forms stay callable through the same contract.
    ''' </summary>
    <OperationContract()> _
    Function SetStationStatus_v2(ByVal Status As ClientStatus) As StationReply_v2

    <OperationContract()> _
    Function SetStationStatus(ByVal UpTime As TimeSpan, ByVal IsEnabled As Boolean, ByVal IsRunning As Boolean, ByVal ReaderOnLine As Boolean) As StationReply

    <OperationContract()> _
    Function LogTagObservation_v2(ByVal TagObs As TagObservation) As StationReply_v2

    <OperationContract()> _
    Function LogTagObservation(ByVal TagObs As TagObservation) As StationReply

    <OperationContract()> _
    Function StationLogOn_v2() As StationLogOnReply

    <OperationContract()> _
    Function StationLogOn() As StationReply

    <OperationContract()> _
    Function StationLogOff() As StationReply

    <OperationContract()> _
    Function GetTagRepairCount(TagUniqueId As ULong) As Integer


End Interface


<Serializable()> _
<XmlType(TypeName:="ErrorCode")> _
Public Enum ErrorCode As Integer

    Success

    NotAuthorized

    DuplicateTagProduced

    DatabaseError

    NotFound

    ServerFault

    NoResponse

    ''' <summary>
    ''' The first transmission error: IsTxError counts it and every code after it.
    ''' </summary>
    ServerTimeoutError

    Unknown = 255
End Enum
