''' <summary>
''' Bounded, blocking first-in-first-out queue of objects, stored in a circular buffer and guarded
''' by Monitor on a private lock object. Enqueue waits while the queue is full and Dequeue waits
''' while it is empty. Each method wakes the waiting threads when its change makes the other side
''' able to proceed. CopyTo and GetEnumerator throw, so items can only be taken out through Dequeue.
''' </summary>
Public Class OurQueue
    Implements System.Collections.ICollection

    Private _SyncRoot As Object
    Private num As Integer
    ''' <summary>
    ''' head is the next slot to read and tail is the next slot to write, and both wrap modulo Size.
    ''' num (0 to Size) tells a full queue from an empty one when head equals tail.
    ''' </summary>
    Private Size As Integer
    Private head As Integer
    Private tail As Integer
    Private buffer() As Object

    Public Sub New(ByVal _size As Integer)
        If _size < 1 Then ' must have a buffer 
            Throw New ArgumentOutOfRangeException("size must be greater then zero.") 'size 
        End If
        _SyncRoot = New Object
        Size = _size
        ReDim buffer(_size) 'circular buffer 
        num = 0
        head = 0
        tail = 0
    End Sub

    Public Function Dequeue() As Object
        Dim ret As Object
        SyncLock _SyncRoot
            ' This is a loop rather than a single test because PulseAll wakes every waiter, and
            ' another consumer may take the item first.
            While num = 0 'don't read from the buffer 
                Try
                    ' Wait releases the lock and takes it back before returning. If waiting fails,
                    ' the method wakes all other waiters so they recheck the state, and then
                    ' rethrows.
                    If Not Threading.Monitor.Wait(_SyncRoot) Then Throw New Exception
                Catch
                    Threading.Monitor.PulseAll(_SyncRoot)
                    Throw
                End Try
            End While
            ' dequeue next item 
            ret = buffer(head)
            buffer(head) = Nothing 'just to make sure 
            ' For example, with Size 3 and head 2 the next read slot is 0.
            head = (head + 1) Mod Size
            num -= 1
            ' tell possible waiting thread on enqueue that there is room 
            If num = Size - 1 Then
                Threading.Monitor.PulseAll(_SyncRoot)
            End If
        End SyncLock
        Return ret
    End Function

    Public Function Enqueue(ByRef value As Object) As Object
        SyncLock _SyncRoot
            While num = Size 'buffer full so wait 
                Try
                    If Not Threading.Monitor.Wait(_SyncRoot) Then Throw New Exception("queue timeout")
                Catch
                    Threading.Monitor.PulseAll(_SyncRoot)
                    Throw
                End Try
            End While
            buffer(tail) = value
            tail = (tail + 1) Mod Size
            num += 1
            ' tell possible waiting dequeue thread that there is something there 
            If num = 1 Then
                Threading.Monitor.PulseAll(_SyncRoot)
            End If
        End SyncLock
    End Function

    Public ReadOnly Property Length() As Integer
        Get
            Return num
        End Get
    End Property

    Public Overloads Sub CopyTo(ByVal arr As System.Array, ByVal index As Integer) Implements System.Collections.ICollection.CopyTo
        Throw New Exception("This method is not supported in this implementation")
    End Sub

    Public ReadOnly Property Count() As Integer Implements System.Collections.ICollection.Count
        Get
            Return num
        End Get
    End Property

    Public ReadOnly Property SyncRoot() As Object Implements System.Collections.ICollection.SyncRoot
        Get
            Return _SyncRoot
        End Get
    End Property

    ''' <summary>
    ''' Returns True because Enqueue and Dequeue serialize on SyncRoot themselves.
    ''' </summary>
    Public ReadOnly Property IsSynchronized() As Boolean Implements System.Collections.ICollection.IsSynchronized
        Get
            Return True
        End Get
    End Property

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Throw New NotSupportedException
    End Function
End Class
