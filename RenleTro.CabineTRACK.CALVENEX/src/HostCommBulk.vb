Imports System.ServiceModel

Public Class HostCommBulk
    Private EndPoint As String = ""
    Private RemoteEndPoint As EndpointAddress
    Private DC As CabineTRACKDataClient

    Public Sub New(ByVal EndPointName As String, ByVal RemoteAddress As String, ByVal RemotePort As Integer)
        EndPoint = EndPointName
        RemoteEndPoint = New EndpointAddress( _
            New Uri("net.tcp://" & RemoteAddress & ":" & RemotePort.ToString & "/DataSvr"), {})
        DC = New CabineTRACKDataClient(EndPoint, RemoteEndPoint)
    End Sub

    Public Function SendTagObservation(ByVal TagObs As TagObservation) As Boolean
        Dim returnVal As Boolean = False

        Try
            ' Create new data connector 
            If DC Is Nothing Then
                DC = New CabineTRACKDataClient(EndPoint, RemoteEndPoint)
            End If

            ' Only a client in the Created or Opened state is used; in any other state this
            ' returns False without calling the host.
            If DC.State = ServiceModel.CommunicationState.Opened Or DC.State = ServiceModel.CommunicationState.Created Then
                returnVal = Not DC.LogTagObservation(TagObs).IsError
            End If
        Catch ex As Exception
            If DC IsNot Nothing Then DC.Abort()
            returnVal = False
        End Try
        Return returnVal
    End Function

    ''' <summary>
    ''' Abort rather than Close, so shutdown does not wait on the host.
    ''' </summary>
    Public Sub Shutdown()
        If Not DC Is Nothing Then
            DC.Abort()
        End If
        DC = Nothing
    End Sub

End Class
