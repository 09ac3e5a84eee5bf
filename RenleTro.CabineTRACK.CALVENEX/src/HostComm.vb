Imports System.ServiceModel

''' <summary>
''' Implements the host communications. 
''' </summary>
Friend Class HostComm

    ''' <summary>
    ''' Each call opens its own client and closes it before returning, so no channel is held
    ''' between calls.
    ''' </summary>
    Private _uri As Uri
    Private _endpoint As EndpointAddress
    Private _connected As Boolean = False
    Friend Const BindingEndpointName As String = "NetTcpBinding_ICabineTRACKData"

    ''' <summary>
    ''' Creates a new instance of the HostComm class.
    ''' </summary>
    ''' <param name="serviceUri">Uri of the data connector service</param>
    Public Sub New(ByVal serviceUri As Uri)
        _uri = serviceUri
        _endpoint = New EndpointAddress(_uri, {})
        Me._connected = False
    End Sub

    ''' <summary>
    ''' Changes the Uri of this instance of HostComm
    ''' </summary>
    ''' <param name="serviceUri">Uri of the data connector service</param>
    Public Sub SetEndpointUri(ByVal serviceUri As Uri)
        _uri = serviceUri
        _endpoint = New EndpointAddress(_uri, {})
        ' Changing the address clears the reachability flag until a call to the new address
        ' succeeds.
        Me._connected = False
    End Sub

    ''' <summary>
    ''' True when the host can be reached.
    ''' </summary>
    Public ReadOnly Property IsConnected() As Boolean
        Get
            ' Shows only the outcome of the last call. A reply flagged as an error also sets
            ' it False, even though the host answered.
            Return _connected
        End Get
    End Property


    ''' <summary>
    ''' Polls the host service for a version number. This can also be used to confirm that the Host is reachable.
    ''' </summary>
    ''' <param name="version">A string containing the version of the data connector service.</param>
    ''' <returns>True if the Data Connector version was obtained. False upon error.</returns>
    Public Function GetServiceVersion(ByRef version As String) As Boolean

        Dim returnval As Boolean = False
        Dim dcclient As CabineTRACKDataClient = Nothing

        Try
            ' Create new data connector 

            dcclient = New CabineTRACKDataClient(BindingEndpointName, _endpoint)

            version = dcclient.GetVersion()
            returnval = True
            dcclient.Close()

        Catch ex As Exception
            ' Abort is used rather than Close because Close on a faulted channel throws again.
            ' Abort also tears down a channel that failed inside Close.
            If dcclient IsNot Nothing Then dcclient.Abort()
            version = "Unknown"
            returnval = False
        Finally
            dcclient = Nothing
        End Try

        Me._connected = returnval
        Return returnval
    End Function

    ''' <summary>
    ''' Sends the status of this station to the host service.
    ''' </summary>
    ''' <param name="status">The status of this station.</param>
    ''' <returns>True if the host accepted the status. False upon error.</returns>
    Public Function SetStationStatus(ByVal status As ClientStatus) As Boolean

        Dim returnval As Boolean = False
        Dim dcclient As CabineTRACKDataClient = Nothing

        Try
            ' Create new data connector 

            dcclient = New CabineTRACKDataClient(BindingEndpointName, _endpoint)

            returnval = Not dcclient.SetStationStatus_v2(status).IsError
            dcclient.Close()

        Catch ex As Exception
            If dcclient IsNot Nothing Then dcclient.Abort()
            returnval = False
        Finally
            dcclient = Nothing

        End Try

        Me._connected = returnval
        Return returnval
    End Function


    ''' <summary>
    ''' Returns True when the host accepted the reading or reported it as a duplicate.
    ''' DuplicateTagObs is only ever set to True here, so the caller must clear it before each
    ''' call.
    ''' </summary>
    Public Function LogTagObservation(ByVal t As TagObservation, ByRef DuplicateTagObs As Boolean) As Boolean

        Dim returnval As Boolean = False
        Dim dcclient As CabineTRACKDataClient = Nothing

        Dim reply As StationReply_v2 = Nothing

        Try


            ' Create new data connector 
            dcclient = New CabineTRACKDataClient(BindingEndpointName, _endpoint)

            reply = dcclient.LogTagObservation_v2(t)
            returnval = Not reply.IsError
            dcclient.Close()

        Catch ex As Exception
            If dcclient IsNot Nothing Then dcclient.Abort()
            returnval = False
        Finally
            dcclient = Nothing
        End Try

        ' This check comes after the Try, so a duplicate reply still counts as success even if
        ' Close failed afterwards.
        If Not reply Is Nothing Then
            If reply.ErrCode = ErrorCode.DuplicateTagProduced Then

                DuplicateTagObs = True
                returnval = True

            End If

        End If

        Me._connected = returnval
        Return returnval
    End Function



    ''' <summary>
    ''' Returns Nothing when the call failed before a reply arrived. A reply with IsError set is
    ''' returned as it is, and IsConnected becomes False.
    ''' </summary>
    Public Function StationLogOn() As StationLogOnReply

        Dim returnval As Boolean = False
        Dim sr As StationLogOnReply = Nothing
        Dim dcclient As CabineTRACKDataClient = Nothing

        Try


            ' Create new data connector 
            dcclient = New CabineTRACKDataClient(BindingEndpointName, _endpoint)

            sr = dcclient.StationLogOn_v2()

            returnval = Not sr.IsError

            dcclient.Close()


        Catch ex As Exception
            If dcclient IsNot Nothing Then dcclient.Abort()
            returnval = False
        Finally
            dcclient = Nothing
        End Try

        Me._connected = returnval
        Return sr
    End Function

    ''' <summary>
    ''' Same rules as StationLogOn: Nothing on failure, and error replies are returned as
    ''' received.
    ''' </summary>
    Public Function StationLogOff() As StationReply

        Dim returnval As Boolean = False
        Dim sr As StationReply = Nothing
        Dim dcclient As CabineTRACKDataClient = Nothing

        Try


            ' Create new data connector 
            dcclient = New CabineTRACKDataClient(BindingEndpointName, _endpoint)

            sr = dcclient.StationLogOff()

            returnval = Not sr.IsError

            dcclient.Close()

        Catch ex As Exception
            If dcclient IsNot Nothing Then dcclient.Abort()
            returnval = False
        Finally
            dcclient = Nothing
        End Try

        Me._connected = returnval
        Return sr
    End Function


End Class
