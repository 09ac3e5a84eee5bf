Imports System.Threading

Namespace Utility

    ''' <summary>A thread-safe queue of at most Capacity items. WaitDequeue is set while items wait.</summary>
    Public Class BlockingQueue(Of T)
        Private ReadOnly mQueue As New Queue(Of T)
        Private ReadOnly mCapacity As Integer
        Private ReadOnly mItemsWaiting As New ManualResetEvent(False)
        Private ReadOnly mRoomLeft As New ManualResetEvent(True)

        Public Sub New()
            Me.New(Integer.MaxValue)
        End Sub

        Public Sub New(ByVal Capacity As Integer)
            mCapacity = Capacity
        End Sub

        Public ReadOnly Property WaitDequeue As WaitHandle
            Get
                Return mItemsWaiting
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                SyncLock mQueue
                    Return mQueue.Count
                End SyncLock
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                Return Count = 0
            End Get
        End Property

        Public ReadOnly Property IsFull As Boolean
            Get
                Return Count >= mCapacity
            End Get
        End Property

        ''' <summary>Adds Item, waiting as long as the queue is full.</summary>
        Public Sub Enqueue(ByVal Item As T)
            Enqueue(Item, Timeout.Infinite)
        End Sub

        ''' <summary>Adds Item, waiting up to Milliseconds for room; False when there was none.</summary>
        Public Function Enqueue(ByVal Item As T, ByVal Milliseconds As Integer) As Boolean
            Dim sw = Stopwatch.StartNew()
            Do
                SyncLock mQueue
                    If mQueue.Count < mCapacity Then
                        mQueue.Enqueue(Item)
                        UpdateEvents()
                        Return True
                    End If
                End SyncLock
                Dim left As Integer = If(Milliseconds = Timeout.Infinite, Timeout.Infinite, Math.Max(0, Milliseconds - CInt(sw.ElapsedMilliseconds)))
                If Not mRoomLeft.WaitOne(left) Then Return False
            Loop
        End Function

        ''' <summary>Removes and returns the oldest item, waiting while the queue is empty.</summary>
        Public Function Dequeue() As T
            Do
                SyncLock mQueue
                    If mQueue.Count > 0 Then
                        Dim item As T = mQueue.Dequeue()
                        UpdateEvents()
                        Return item
                    End If
                End SyncLock
                mItemsWaiting.WaitOne()
            Loop
        End Function

        ''' <summary>The oldest item, left in the queue; throws when the queue is empty.</summary>
        Public Function Peek() As T
            SyncLock mQueue
                Return mQueue.Peek()
            End SyncLock
        End Function

        Private Sub UpdateEvents()
            If mQueue.Count > 0 Then mItemsWaiting.Set() Else mItemsWaiting.Reset()
            If mQueue.Count < mCapacity Then mRoomLeft.Set() Else mRoomLeft.Reset()
        End Sub
    End Class

End Namespace
