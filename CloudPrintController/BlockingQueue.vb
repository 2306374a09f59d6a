' Thread-safe FIFO queue where Dequeue blocks until Enqueue pulses an item in or Stop wakes every
' waiter; after Stop, Enqueue returns False and Dequeue returns Nothing.
Option Compare Text

Imports System.Threading

Public Class BlockingQueue(Of T)

    Private _queue As New Queue(Of T)
    Private _lock As New Object

    Private _stopped As Boolean

    Public Function Enqueue(ByVal item As T) As Boolean

        If _stopped Then Return False

        SyncLock _queue

            ' Checked again under the lock, since Stop may have run after the unlocked check.
            If _stopped Then Return False
            _queue.Enqueue(item)

            Monitor.Pulse(_queue)
        End SyncLock

        Return True
    End Function

    Public Function Dequeue() As T

        If _stopped Then Return Nothing

        SyncLock _queue

            If _stopped Then Return Nothing

            While _queue.Count = 0
                ' Wait releases the lock until pulsed; the loop then checks Count again.
                Monitor.Wait(_queue)

                If _stopped Then Return Nothing
            End While

            Return _queue.Dequeue()
        End SyncLock

    End Function

    Public Sub [Stop]()
        If _stopped Then Return

        SyncLock _queue

            If _stopped Then Return
            _stopped = True

            Monitor.PulseAll(_queue)
        End SyncLock
    End Sub

End Class
