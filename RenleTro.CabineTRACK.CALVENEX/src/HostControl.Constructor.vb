Imports System.IO
Imports System.Threading
Imports RenleTro.Utility

Partial Public Class HostControl

    ''' <summary>Where the local store and the host table cache live.</summary>
    Private mDataDirectory As String

    ''' <summary>
    ''' The host service's address and the host database's connection string. The thread points
    ''' the link at the host and builds the lookup on its first pass, as after a Restart.
    ''' </summary>
    Public Sub New(ByVal HostUri As Uri, ByVal HostDBConnectionString As String)
        mHostUnavailableRetryMilliseconds = UNAVAILABLE_HOST_RETRY_INTERVAL_MILLISECONDS
        mLocalTagStore = New BlockingQueue(Of TagObservation)(1000)
        mHostComm = New HostComm(HostUri)
        mConnectionStatusChange = New ManualResetEvent(False)
        mStationStatusChanged = New ManualResetEvent(False)
        mStationStatus = New ClientStatus()
        mDataDirectory = Path.Combine(GetCommonAppDataPath(), "BinaryLoggers")
        mTagObservationStore = New TagObservationStore(mDataDirectory)
        Restart(HostUri, HostDBConnectionString)
    End Sub

End Class
