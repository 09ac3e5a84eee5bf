Imports System.Threading
Imports RenleTro.Logger

Namespace Threading

    ''' <summary>Runs ThreadMain of a subclass on its own background thread until ShutdownEvent is set.</summary>
    Public MustInherit Class ThreadManager
        Private mThread As Thread
        Private ReadOnly mShutdownEvent As New ManualResetEvent(False)

        ''' <summary>Names the thread and the log lines.</summary>
        Public Overridable ReadOnly Property Name As String
            Get
                Return Me.GetType().Name
            End Get
        End Property

        ''' <summary>Set when the thread is asked to end; ThreadMain waits on it.</summary>
        Protected ReadOnly Property ShutdownEvent As ManualResetEvent
            Get
                Return mShutdownEvent
            End Get
        End Property

        Public ReadOnly Property IsRunning As Boolean
            Get
                Dim t = mThread
                Return t IsNot Nothing AndAlso t.IsAlive
            End Get
        End Property

        ''' <summary>Starts the thread; does nothing while it is still running.</summary>
        Public Sub Start()
            If IsRunning Then Return
            mShutdownEvent.Reset()
            mThread = New Thread(AddressOf Run) With {.Name = Name, .IsBackground = True}
            mThread.Start()
        End Sub

        ''' <summary>Asks the thread to end and returns at once.</summary>
        Public Sub Shutdown()
            mShutdownEvent.Set()
        End Sub

        ''' <summary>Asks the thread to end and waits up to Milliseconds (-1: no limit); True when it ended.</summary>
        Public Function ShutdownWithWait(ByVal Milliseconds As Integer) As Boolean
            Shutdown()
            Dim t = mThread
            Return t Is Nothing OrElse t.Join(Milliseconds)
        End Function

        Protected MustOverride Sub ThreadMain()

        Private Sub Run()
            Try
                ThreadMain()
            Catch ex As Exception
                AppLogger.LogMsgUncond(LogLevel.Fatal, "{0}: unhandled exception ended the thread: {1}", Name, ex)
            End Try
        End Sub
    End Class

End Namespace
