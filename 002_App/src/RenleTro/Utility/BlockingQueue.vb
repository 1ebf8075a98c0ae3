Namespace RenleTro.Utility
    ''' <summary>
    ''' A first-in first-out queue shared between threads: Enqueue waits while it is full, Dequeue
    ''' while it is empty. ItemAvailable is signalled exactly while the queue holds an item.
    ''' </summary>
    Friend Class BlockingQueue(Of T)
        ''' <summary>
        ''' Items is also the lock object for Monitor.Wait and PulseAll, so every read or change of
        ''' the queue goes under SyncLock Items.
        ''' </summary>
        Private ReadOnly Items As New Queue(Of T)
        ''' <summary>
        ''' Enqueue waits while Count &gt;= MaximumCount, so a capacity of 0 or less makes every
        ''' Enqueue wait with no end.
        ''' </summary>
        Private ReadOnly MaximumCount As Integer
        ''' <summary>
        ''' This is a ManualResetEvent rather than an auto-reset one, so it stays set while items
        ''' remain and any number of waiters, including those waiting on several handles at once,
        ''' see it.
        ''' </summary>
        Private ReadOnly Available As New System.Threading.ManualResetEvent(False)

        Public Sub New(ByVal capacity As Integer)
            MaximumCount = capacity
        End Sub

        Public ReadOnly Property ItemAvailable As System.Threading.WaitHandle
            Get
                Return Available
            End Get
        End Property

        Public ReadOnly Property IsEmpty As Boolean
            Get
                SyncLock Items
                    Return Items.Count = 0
                End SyncLock
            End Get
        End Property

        Public Sub Enqueue(ByVal item As T)
            SyncLock Items
                ' A loop rather than an If: PulseAll wakes every waiter, producers too. With
                ' capacity 1 and two producers waiting, one Dequeue wakes both; the first
                ' enqueues, and the second finds Count = 1 and waits again.
                While Items.Count >= MaximumCount
                    System.Threading.Monitor.Wait(Items)
                End While
                Items.Enqueue(item)
                ' Set while still holding the lock, so the event never disagrees with Count.
                Available.Set()
                System.Threading.Monitor.PulseAll(Items)
            End SyncLock
        End Sub

        Public Function Dequeue() As T
            SyncLock Items
                While Items.Count = 0
                    System.Threading.Monitor.Wait(Items)
                End While
                Dequeue = Items.Dequeue()
                ' Reset only when the last item is taken, so the event stays set while any item is
                ' left.
                If Items.Count = 0 Then Available.Reset()
                ' Wakes producers held at the capacity in Enqueue.
                System.Threading.Monitor.PulseAll(Items)
            End SyncLock
        End Function
    End Class
End Namespace
