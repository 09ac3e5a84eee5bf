' Client-side WCF proxy for the station data service. Each interface method hands its arguments to
' the channel that ClientBase builds from the chosen endpoint and returns the service's reply as
' is, with no retry, caching or error mapping. Calls with a _v2 suffix return CoreMessage-based
' replies that carry an ErrorCode, while their older counterparts return StationReply with only a
' Boolean error flag. Callers pick an endpoint through one of the constructors, make calls, and
' end the client with the shadowed Abort.
Imports System
       Imports System.Collections.Generic
       Imports System.ServiceModel
       Imports System.Runtime.Serialization


Public Class CabineTRACKDataClient
Inherits System.ServiceModel.ClientBase(Of RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData)
Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData

''' <summary>
''' Uses the endpoint configured for the service contract in the application configuration.
''' </summary>
Public Sub New() 
  MyBase.New()
End Sub

''' <summary>
''' Selects the endpoint by its name in the configuration.
''' </summary>
Public Sub New(ByVal endpointConfigurationName As String)
  MyBase.New(endpointConfigurationName)
End Sub

''' <summary>
''' Keeps the named configured binding but replaces its address; the string is taken as the endpoint
''' URI.
''' </summary>
Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
  MyBase.New(endpointConfigurationName, remoteAddress)
End Sub

Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
  MyBase.New(endpointConfigurationName, remoteAddress)
End Sub

''' <summary>
''' Builds the client entirely in code, with no configuration lookup.
''' </summary>
Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
  MyBase.New(binding, remoteAddress)
End Sub

''' <summary>
''' Ends the client at once. Mono's ClientBase.Abort connects again after a failed connect and
''' throws from there; the factory's Abort ends the client and its channel without connecting.
''' </summary>
Public Shadows Sub Abort()
  ' Because this is Shadows rather than Overrides, code holding the client as ClientBase or
  ' ICommunicationObject still reaches the base Abort; only calls made through a
  ' CabineTRACKDataClient reference take this path.
  MyBase.ChannelFactory.Abort()
End Sub

Public Function GetVersion() As String Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.GetVersion
  ' Every call below forwards through MyBase.Channel, so faults and communication exceptions from
  ' the service reach the caller unchanged.
  Return MyBase.Channel.GetVersion
End Function

''' <summary>
''' Sends the whole status object, so the reader software and firmware versions travel too; the
''' legacy SetStationStatus below passes only four separate values.
''' </summary>
Public Function SetStationStatus_v2(ByVal Status As RenleTro.CabineTRACK.CALVENEX.ClientStatus) As RenleTro.CabineTRACK.CALVENEX.StationReply_v2 Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.SetStationStatus_v2
  Return MyBase.Channel.SetStationStatus_v2(Status)
End Function

Public Function SetStationStatus(ByVal UpTime As System.TimeSpan, ByVal IsEnabled As Boolean, ByVal IsRunning As Boolean, ByVal ReaderOnLine As Boolean) As RenleTro.CabineTRACK.CALVENEX.StationReply Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.SetStationStatus
  Return MyBase.Channel.SetStationStatus(UpTime, IsEnabled, IsRunning, ReaderOnLine)
End Function

Public Function LogTagObservation_v2(ByVal TagObs As RenleTro.CabineTRACK.CALVENEX.TagObservation) As RenleTro.CabineTRACK.CALVENEX.StationReply_v2 Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.LogTagObservation_v2
  Return MyBase.Channel.LogTagObservation_v2(TagObs)
End Function

Public Function LogTagObservation(ByVal TagObs As RenleTro.CabineTRACK.CALVENEX.TagObservation) As RenleTro.CabineTRACK.CALVENEX.StationReply Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.LogTagObservation
  Return MyBase.Channel.LogTagObservation(TagObs)
End Function

''' <summary>
''' The reply adds StationId and PlantCode, which the legacy StationReply from StationLogOn has no
''' fields for.
''' </summary>
Public Function StationLogOn_v2() As RenleTro.CabineTRACK.CALVENEX.StationLogOnReply Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.StationLogOn_v2
  Return MyBase.Channel.StationLogOn_v2
End Function

Public Function StationLogOn() As RenleTro.CabineTRACK.CALVENEX.StationReply Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.StationLogOn
  Return MyBase.Channel.StationLogOn
End Function

Public Function StationLogOff() As RenleTro.CabineTRACK.CALVENEX.StationReply Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.StationLogOff
  Return MyBase.Channel.StationLogOff
End Function

Public Function GetAllItemBaseNumbers() As System.Collections.Generic.List(Of String) Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.GetAllItemBaseNumbers
  Return MyBase.Channel.GetAllItemBaseNumbers
End Function

Public Function GetItemBaseRecord(ByVal ItemBase As String) As RenleTro.CabineTRACK.CALVENEX.RFIDItemBaseRecord Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.GetItemBaseRecord
  Return MyBase.Channel.GetItemBaseRecord(ItemBase)
End Function

Public Function GetItemBaseTable() As RenleTro.CabineTRACK.CALVENEX.ItemBaseTable Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.GetItemBaseTable
  Return MyBase.Channel.GetItemBaseTable
End Function

Public Function GetTagRepairCount(ByVal TagUniqueId As System.UInt64) As Integer Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.GetTagRepairCount
  Return MyBase.Channel.GetTagRepairCount(TagUniqueId)
End Function

Public Function GetGlazePalletByPalletID(ByVal PalletID As String) As RenleTro.CabineTRACK.CALVENEX.GlazePalletListResponse Implements RenleTro.CabineTRACK.CALVENEX.ICabineTRACKData.GetGlazePalletByPalletID
  Return MyBase.Channel.GetGlazePalletByPalletID(PalletID)
End Function
End Class
