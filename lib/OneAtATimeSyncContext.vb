' Serializes callbacks: a Post made while idle runs its callback on the posting thread, then keeps
' draining jobs queued meanwhile by other posters, with this context set as current throughout.
' The queue doubles as the lock guarding the busy flag. Send runs inline when already inside this
' context, otherwise posts and blocks until its callback finishes.
Imports System.Threading

''' <summary>
''' Runs posted callbacks one at a time, in order, on the thread of whoever posts while none runs.
''' </summary>
Friend Class OneAtATimeSyncContext
    Inherits SynchronizationContext

    ''' <summary>
    ''' True while some thread is draining; read and written only under SyncLock Q.
    ''' </summary>
    Private IsBusy As Boolean
    Dim Q As New Queue(Of Tuple(Of SendOrPostCallback, Object))

    Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
        Dim NextJob As New Tuple(Of SendOrPostCallback, Object)(d, state)
        SyncLock Q
            If IsBusy Then
                Q.Enqueue(NextJob)
                Exit Sub
            Else
                IsBusy = True
            End If
        End SyncLock

        Dim SavedContext As SynchronizationContext = SynchronizationContext.Current  'saving context in case it is used internally by callback
        SynchronizationContext.SetSynchronizationContext(Me)
        Do
            Try
                NextJob.Item1.Invoke(NextJob.Item2)
            Catch
                ' After a failure, any still-queued jobs wait until the next Post starts a new
                ' drain.
                SyncLock Q
                    SynchronizationContext.SetSynchronizationContext(SavedContext)
                    IsBusy = False
                End SyncLock
                Throw
            End Try
            ' The empty check and the flag reset share one lock, so no job can be enqueued after
            ' the drain stops.
            SyncLock Q
                If Q.Count = 0 Then
                    SynchronizationContext.SetSynchronizationContext(SavedContext)
                    IsBusy = False
                    Exit Do
                Else
                    NextJob = Q.Dequeue
                End If
            End SyncLock
        Loop
    End Sub

    Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
        ' Waiting here would block the drain that must run the posted job.
        If SynchronizationContext.Current Is Me Then
            d.Invoke(state)
            Exit Sub
        End If
        Using CrossThreadWaitHandle As New ManualResetEvent(False)
            Post(Sub(dummy)
                     d.Invoke(state)
                     CrossThreadWaitHandle.Set()
                 End Sub, Nothing)
            CrossThreadWaitHandle.WaitOne()
        End Using
    End Sub

    ''' <summary>Runs the action after the jobs already waiting (the server's UI context).</summary>
    Public Sub Enqueue(a As Action)
        Post(Sub(dummy) a.Invoke(), Nothing)
    End Sub

    Public Function WrapAsyncCB(cb As AsyncCallback) As AsyncCallback
        ' Routes the callback through Post whichever thread completes the operation.
        Return Sub(ar) Post(Sub(dummy) cb.Invoke(ar), Nothing)
    End Function

End Class
