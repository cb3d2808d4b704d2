''' <summary>
''' Keeps pending queries in a shared singly linked list, appended at last and taken from first, and
''' hands them to transfer workers grouped by master address. FillWorkers gives each idle worker a
''' batch and starts it, then adds new workers until SecondaryMaxParallel is reached, stopping once
''' the list empties. BatchByHost moves the head query and every later query with the same master
''' address into one worker's queue, unlinking those nodes and moving last back when the tail is
''' removed. For example, a list A1, A2, B, A3, C gives one worker A1, A2, A3 and leaves B, C.
''' </summary>
Friend NotInheritable Class QueryQueue

    Private Shared first, last As QueueNode

    Friend Shared Sub Enqueue(ByVal entry As QueryItem)
        Dim item As New QueueNode
        item.Query = entry
        If first Is Nothing Then first = item Else last.Next = item
        last = item
    End Sub

    Friend Shared Sub FillWorkers()
        Dim w As QueryWorker
        If first IsNot Nothing Then
            For Each w In ZoneManager.TransferSessions
                If w.State = QueryWorker.WorkerState.Idle Then
                    BatchByHost(w)
                    w.QueueDoWork()
                    If first Is Nothing Then Exit Sub
                End If
            Next
            While ZoneManager.TransferSessions.Count < ServerHost.Settings.SecondaryMaxParallel
                w = New QueryWorker
                ZoneManager.TransferSessions.Add(w)
                BatchByHost(w)
                w.QueueDoWork()
                If first Is Nothing Then Exit Sub
            End While
        End If
    End Sub

    Friend Shared Sub BatchByHost(ByVal c As QueryWorker)
        If first IsNot Nothing Then
            Dim h As WelviLix.SimpleDNS.SdnsIP = first.Query.GetMasterAddress()
            c.Queue.Enqueue(first.Query)
            Do
                first = first.Next
                If first Is Nothing Then Exit Sub
                If first.Query.GetMasterAddress() <> h Then Exit Do
                c.Queue.Enqueue(first.Query)
            Loop
            Dim pr As QueueNode = first
            Do While pr.Next IsNot Nothing
                If pr.Next.Query.GetMasterAddress() = h Then
                    c.Queue.Enqueue(pr.Next.Query)
                    pr.Next = pr.Next.Next
                    If pr.Next Is Nothing Then last = pr
                Else
                    pr = pr.Next
                End If
            Loop
        End If
    End Sub

    Private NotInheritable Class QueueNode
        Friend Query As QueryItem
        Friend [Next] As QueueNode
    End Class
End Class
