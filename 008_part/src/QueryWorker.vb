Imports System.Net.Sockets
Imports WelviLix.SimpleDNS

''' <summary>
''' Fetches zones (and zone lists) from their master servers over TCP, one item after another:
''' for a zone, a serial check (SOA query) and, when the serial is newer or a full transfer is
''' asked for, a zone transfer (AXFR).
''' </summary>
Friend NotInheritable Class QueryWorker

    Friend Enum WorkerState
        Idle
        Waiting
        Connecting
        Transferring
    End Enum

    Friend ReadOnly Queue As New Queue(Of QueryItem)
    Friend State As WorkerState = WorkerState.Idle
    Friend MasterAddress As SdnsIP
    ''' <summary>The worker counts as stalled when no data came before this.</summary>
    Friend NoTaskBefore As Timestamp
    Private Conn As Socket

    ''' <summary>Starts working through the queue unless already at it.</summary>
    Friend Sub QueueDoWork()
        If State <> WorkerState.Idle Then Exit Sub
        State = WorkerState.Waiting
        DoWork()
    End Sub

    Private Async Sub DoWork()
        Do While Queue.Count > 0
            Dim item = Queue.Dequeue()
            MasterAddress = item.GetMasterAddress()
            Try
                Await RefreshAsync(item)
            Catch ex As Exception
                CloseConnection(True, ex.Message)
                item.OnTransferComplete(MasterAddress, ex.Message, True)
            End Try
            If item.State = QueryItem.ZoneState.Transferring Then item.State = QueryItem.ZoneState.Idle
            CloseConnection(False, "")
        Loop
        State = WorkerState.Idle
        QueryQueue.FillWorkers()
    End Sub

    Private Async Function RefreshAsync(ByVal item As QueryItem) As Task
        State = WorkerState.Connecting
        NoTaskBefore = Timestamp.Now().AddSeconds(30)
        Conn = New Socket(MasterAddress.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
        Await Task.Factory.FromAsync(Conn.BeginConnect(MasterAddress.ToIPAddress(), 53, Nothing, Nothing), AddressOf Conn.EndConnect)
        State = WorkerState.Transferring
        Dim key = item.GetMasterKey()
        If item.IsManagedZone() AndAlso Not item.ForceTransfer AndAlso item.Soa IsNot Nothing Then
            Dim reply = Await AskAsync(item.ZoneName, DNSRecType.SOA, key)
            Dim soa = reply.FindSoaRecord(item.ZoneName)
            If soa IsNot Nothing AndAlso soa.Serial <= item.Soa.Serial Then
                item.State = QueryItem.ZoneState.Idle
                item.Tick()
                Return
            End If
        End If
        item.ForceTransfer = False
        Dim records As New List(Of DnsRecord)
        Dim first = Await AskAsync(item.ZoneName, DNSRecType.AXFR, key)
        Do
            If first.ResponseCode <> DnsConstants.DnsResponseCode.NoError Then Throw New Exception("Master replied " & DnsConstants.ResponseCodeName(first.ResponseCode))
            Dim part = first.GetZoneTransferRecords(Not item.IsManagedZone())
            If part Is Nothing Then Throw New Exception("Bad zone transfer data")
            records.AddRange(part)
            If records.Count >= 2 AndAlso records(records.Count - 1).RecType = DNSRecType.SOA Then Exit Do
            first = Await ReadReplyAsync()
        Loop
        If item.IsManagedZone() Then
            item.ApplyRecords(records)
        Else
            Dim list As New DnsMessage
            list.Records.AddRange(records.Take(records.Count - 1))
            item.HandleReply(list)
        End If
    End Function

    ''' <summary>Sends a question (signed with key when there is one) and reads the first reply.</summary>
    Private Async Function AskAsync(ByVal name As DomName, ByVal recType As DNSRecType, ByVal key As MasterKeyInfo) As Task(Of DnsMessage2)
        Dim q As Byte()
        Using b As New DnsMessageBuilder(CUShort(New Random().Next(65536)), name, recType)
            q = If(key Is Nothing, b.ToArray(), New TsigResponseWriter With {.Key = key}.SignRequest(b.ToArray()))
        End Using
        DnsStatistics.RecordPacket(New ArraySegment(Of Byte)(q))
        Await NotifyIterator.SendMessageAsync(Conn, New ArraySegment(Of Byte)(q))
        Return Await ReadReplyAsync()
    End Function

    Private Async Function ReadReplyAsync() As Task(Of DnsMessage2)
        Dim data = Await NotifyIterator.ReceiveMessageAsync(Conn, 30000)
        NoTaskBefore = Timestamp.Now().AddSeconds(30)
        DnsStatistics.ResponsesReceived += 1
        Dim msg As DnsMessage2 = Nothing
        If Not DnsMessage2.TryParseMessage(New RecordReader(data), msg) Then Throw New Exception("Bad reply from master")
        Return msg
    End Function

    Friend Sub CloseConnection(ByVal isError As Boolean, ByVal reason As String)
        If isError AndAlso DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "Zone transfer from " & If(MasterAddress Is Nothing, "?", MasterAddress.ToString()) & " ended: " & reason, False)
        If Conn IsNot Nothing Then
            Try
                Conn.Close()
            Catch
            End Try
            Conn = Nothing
        End If
    End Sub

End Class
