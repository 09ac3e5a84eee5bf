Imports System.Threading
Imports RenleTro.Logger

Partial Public Class CoreClientControl

    ''' <summary>
    ''' The core's address and port, and the core database's connection string (Nothing or empty:
    ''' no lookups). The thread logs on once started.
    ''' </summary>
    Public Sub New(ByVal IPAddress As String, _
                   ByVal Port As Integer, _
                   ByVal DBConnectString As String)
        Me.m_RestartEvent = New ManualResetEvent(False)
        Me.m_UpdateStationInfoEvent = New ManualResetEvent(False)
        Me.m_StationStatus = New ClientStatus()
        ' Not logged on yet; the reply is also the lock of every logon test.
        Me.m_StationLogOnReply = New StationLogOnReply(ErrorCode.NotAuthorized, "No logon to core")
        CommonConstructorCode(DBConnectString)
        Restart(IPAddress, Port, DBConnectString)
    End Sub

    ''' <summary>
    ''' Writes to the log which part this thread works for. True would keep ThreadMain from
    ''' running its loop; this station always runs it.
    ''' </summary>
    Private Function ThreadScaffold(ByVal Role As AppLogRole) As Boolean
        AppLogger.LogMsg(LogLevel.Info, "{0}: thread started for {1}", Me.Name, Role)
        Return False
    End Function

End Class
