Imports System.IO
Imports System.Threading
Imports RenleTro.Logger
Imports RenleTro.Utility
Imports Xunit

Public Class CoreTests

    <Fact>
    Public Sub LoggerWritesAtOrAboveItsLevelAndUncondAlways()
        Dim log As New FileLogger(LogLevel.Warning)
        ' The log file may hold earlier output, so its length is noted first and only what comes
        ' after it is read.
        Dim start As Long = If(File.Exists(log.FileName), New FileInfo(log.FileName).Length, 0)
        ' Clearing before Add makes this logger the only target, and the Clear in Finally leaves
        ' AppLogger empty for other tests.
        AppLogger.Clear()
        AppLogger.Add(log)
        Try
            ' Info is below the Warning level and must not appear; ERR must appear with "ERROR";
            ' LogMsgUncond writes even a Debug message.
            AppLogger.LogMsg(LogLevel.Info, "core-test below {0}", 1)
            AppLogger.LogMsg(LogLevel.ERR, "core-test above {0}", 2)
            AppLogger.LogMsgUncond(LogLevel.Debug, "core-test uncond {0}", New Object() {3})
        Finally
            AppLogger.Clear()
        End Try
        Dim text As String
        ' FileShare.ReadWrite lets the file be read while the logger may still hold it open.
        Using fs As New FileStream(log.FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            fs.Seek(start, SeekOrigin.Begin)
            text = New StreamReader(fs).ReadToEnd()
        End Using
        Assert.DoesNotContain("core-test below", text)
        Assert.Contains("ERROR", text)
        Assert.Contains("core-test above 2", text)
        Assert.Contains("core-test uncond 3", text)
    End Sub

    Private Class Worker
        Inherits RenleTro.Threading.ThreadManager
        Public Runs As Integer
        ''' <summary>
        ''' Each start adds one to Runs, then the thread blocks on ShutdownEvent until
        ''' ShutdownWithWait ends it.
        ''' </summary>
        Protected Overrides Sub ThreadMain()
            Interlocked.Increment(Runs)
            ShutdownEvent.WaitOne()
        End Sub
    End Class

    <Fact>
    Public Sub ThreadManagerRunsUntilShutdownAndStartsAgain()
        Dim w As New Worker()
        ' The second pass shows the same instance can start again after shutdown; Runs reaching 2
        ' proves a new ThreadMain ran.
        For i = 1 To 2
            w.Start()
            Assert.True(SpinWait.SpinUntil(Function() w.Runs = i, 2000))
            Assert.True(w.IsRunning)
            Assert.True(w.ShutdownWithWait(2000))
            Assert.False(w.IsRunning)
        Next
    End Sub

    <Fact>
    Public Sub BlockingQueueSignalsWaitingItemsAndBoundsCapacity()
        ' Capacity 2; WaitDequeue is signalled only while items are waiting.
        Dim q As New BlockingQueue(Of Integer)(2)
        Assert.False(q.WaitDequeue.WaitOne(0))
        q.Enqueue(1)
        Assert.True(q.Enqueue(2, 0))
        Assert.True(q.WaitDequeue.WaitOne(0))
        Assert.True(q.IsFull)
        ' With both slots taken, Enqueue gives up after its 50 ms timeout and returns False.
        Assert.False(q.Enqueue(3, 50))
        ' A full queue takes the item once a reader makes room.
        Dim t = Task.Run(Function() q.Enqueue(3, 5000))
        Assert.Equal(1, q.Dequeue())
        Assert.True(t.Result)
        Assert.Equal(2, q.Dequeue())
        Assert.Equal(3, q.Peek())
        Assert.Equal(3, q.Dequeue())
        Assert.True(q.IsEmpty)
        Assert.False(q.WaitDequeue.WaitOne(0))
        ' An empty queue's Dequeue waits for the next item.
        Dim d = Task.Run(Function() q.Dequeue())
        ' After 50 ms the Dequeue task must still be waiting on the empty queue; Enqueue(4) then
        ' releases it.
        Thread.Sleep(50)
        Assert.False(d.IsCompleted)
        q.Enqueue(4)
        Assert.Equal(4, d.Result)
    End Sub

End Class
