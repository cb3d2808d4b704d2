Imports System.Net.Sockets
Imports WelviLix.SimpleDNS

''' <summary>
''' Fetches zones (and zone lists) from their master servers over TCP (at the port of the option
''' DNS_Out_ServerPort), one item after another: for a zone, a serial check (SOA query) and,
''' when the serial is newer or a full transfer is asked for, a zone transfer: IXFR from the
''' version held when the option DNS_Secondary_UseIXFR is on, else AXFR. With the item's TSIG key
''' the requests are signed and the replies checked.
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
    ''' <summary>Signs the request sent last and checks its replies; Nothing without a key.</summary>
    Private Signer As TsigResponseWriter

    ''' <summary>Starts working through the queue unless already at it.</summary>
    Friend Sub QueueDoWork()
        If State <> WorkerState.Idle Then Exit Sub
        State = WorkerState.Waiting
        DoWork()
    End Sub

    Private Async Sub DoWork()
        Do While Queue.Count > 0
            Dim item = Queue.Dequeue()
            ' A zone removed while it waited is not fetched.
            Dim zone As ManagedZone = Nothing
            If item.IsManagedZone() AndAlso Not (ZoneManager.Zones.TryGetValue(item.ZoneName, zone) AndAlso zone Is item) Then Continue Do
            MasterAddress = item.GetMasterAddress()
            item.State = QueryItem.ZoneState.Transferring
            Try
                Await RefreshAsync(item)
            Catch ex As Exception
                CloseConnection(True, ex.Message)
                item.OnTransferComplete(MasterAddress, ex.Message, True)
            End Try
            If item.State = QueryItem.ZoneState.Transferring Then item.State = QueryItem.ZoneState.Idle
            CloseConnection(False, "")
            ' The zone manager's queue scan comes when the item's next check is due.
            Dim due = Timestamp.Now().Add(item.NextCheck - DateTime.UtcNow)
            If item.NextCheck > DateTime.UtcNow AndAlso due < ZoneManager.NextQueueScan Then ZoneManager.NextQueueScan = due
        Loop
        State = WorkerState.Idle
        QueryQueue.FillWorkers()
    End Sub

    Private Async Function RefreshAsync(ByVal item As QueryItem) As Task
        State = WorkerState.Connecting
        NoTaskBefore = Timestamp.Now().AddSeconds(30)
        Conn = New Socket(MasterAddress.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
        Await Task.Factory.FromAsync(Conn.BeginConnect(MasterAddress.ToIPAddress(), ServerHost.Settings.OutboundPort, Nothing, Nothing), AddressOf Conn.EndConnect)
        State = WorkerState.Transferring
        Dim key = item.GetMasterKey()
        If item.IsManagedZone() AndAlso Not item.ForceTransfer AndAlso item.Soa IsNot Nothing Then
            Dim reply = Await AskAsync(item.ZoneName, DNSRecType.SOA, key, Nothing)
            Dim soa = reply.FindSoaRecord(item.ZoneName)
            If soa IsNot Nothing AndAlso soa.Serial <= item.Soa.Serial Then
                item.State = QueryItem.ZoneState.Idle
                item.Tick()
                Return
            End If
        End If
        ' A zone list is asked whole while the peer check waits for it (its zones are PendingCheck).
        Dim held = item.Soa
        If item.ForceTransfer OrElse Not ServerHost.Settings.SecondaryUseIxfr OrElse (Not item.IsManagedZone() AndAlso
                ZoneManager.Zones.Values.Any(Function(z) z.State = QueryItem.ZoneState.PendingCheck AndAlso z.GetMasterAddress() = MasterAddress)) Then held = Nothing
        item.ForceTransfer = False
        Dim records As New List(Of DnsRecord)
        Dim first = Await AskAsync(item.ZoneName, If(held Is Nothing, DNSRecType.AXFR, DNSRecType.IXFR), key, held)
        Do
            If first.ResponseCode <> DnsConstants.DnsResponseCode.NoError Then Throw New Exception("Master replied " & DnsConstants.ResponseCodeName(first.ResponseCode))
            Dim part = first.GetZoneTransferRecords(Not item.IsManagedZone())
            If part Is Nothing OrElse records.Count + part.Count = 0 OrElse (records.Count = 0 AndAlso part(0).RecType <> DNSRecType.SOA) Then Throw New Exception("Bad zone transfer data")
            records.AddRange(part)
            If IsComplete(records, held) Then Exit Do
            first = Await ReadReplyAsync()
        Loop
        If records.Count = 1 Then
            ' The master has no newer version than the one held.
            If item.IsManagedZone() Then item.Tick() Else item.ApplyRecords(New List(Of DnsRecord) From {records(0), records(0)})
        ElseIf item.IsManagedZone() Then
            item.ApplyRecords(If(IsIncremental(records, held), ApplyChanges(DirectCast(item, ManagedZone), records), records))
        ElseIf records.Any(Function(r) r.RecType >= DNSRecType.master_zone_header) Then
            item.ApplyRecords(records)
        Else
            Dim list As New DnsMessage
            list.Records.AddRange(records.Take(records.Count - 1))
            item.HandleReply(list)
        End If
    End Function

    ''' <summary>
    ''' An IXFR reply in the incremental form (RFC 1995): the new SOA, then per version the old
    ''' SOA, the records removed, the next SOA and the records added; the new SOA ends it.
    ''' </summary>
    Private Shared Function IsIncremental(ByVal records As List(Of DnsRecord), ByVal held As SoaRecord) As Boolean
        Return held IsNot Nothing AndAlso records.Count > 1 AndAlso records(1).RecType = DNSRecType.SOA AndAlso
            DirectCast(records(1), SoaRecord).Serial <> DirectCast(records(0), SoaRecord).Serial
    End Function

    ''' <summary>
    ''' The transfer is whole: the SOA alone (nothing newer than held), the closing SOA of the full
    ''' form or the new SOA where the next removals would start in the incremental form.
    ''' </summary>
    Private Shared Function IsComplete(ByVal records As List(Of DnsRecord), ByVal held As SoaRecord) As Boolean
        Dim serial = DirectCast(records(0), SoaRecord).Serial
        If records.Count = 1 Then Return held IsNot Nothing AndAlso serial <= held.Serial
        Dim last = records(records.Count - 1)
        If last.RecType <> DNSRecType.SOA Then Return False
        If Not IsIncremental(records, held) Then Return True
        Return DirectCast(last, SoaRecord).Serial = serial AndAlso records.Skip(1).Count(Function(r) r.RecType = DNSRecType.SOA) Mod 2 = 1
    End Function

    ''' <summary>The zone's records after the changes of an incremental transfer, first and last the new SOA.</summary>
    Private Shared Function ApplyChanges(ByVal zone As ManagedZone, ByVal records As List(Of DnsRecord)) As List(Of DnsRecord)
        Dim result = zone.GetRecordSet().Where(Function(r) r.RecType <> DNSRecType.SOA).ToList()
        Dim adding = True
        For i = 1 To records.Count - 2
            Dim r = records(i)
            If r.RecType = DNSRecType.SOA Then
                adding = Not adding
            Else
                result.RemoveAll(Function(x) x.Name = r.Name AndAlso x.DataEquals(r))
                If adding Then result.Add(r)
            End If
        Next
        result.Insert(0, records(0))
        result.Add(records(0))
        Return result
    End Function

    ''' <summary>
    ''' Sends a question (with the SOA held in the authority section for IXFR, signed with key when
    ''' there is one) and reads the first reply.
    ''' </summary>
    Private Async Function AskAsync(ByVal name As DomName, ByVal recType As DNSRecType, ByVal key As MasterKeyInfo, ByVal held As SoaRecord) As Task(Of DnsMessage2)
        Dim q As Byte()
        Using b As New DnsMessageBuilder(CUShort(New Random().Next(65536)), name, recType)
            If held IsNot Nothing Then b.TryAddRecord(2, held, -1)
            Signer = If(key Is Nothing, Nothing, New TsigResponseWriter With {.Key = key})
            q = If(Signer Is Nothing, b.ToArray(), Signer.SignRequest(b.ToArray()))
        End Using
        DnsStatistics.RecordPacket(New ArraySegment(Of Byte)(q))
        Await NotifyIterator.SendMessageAsync(Conn, New ArraySegment(Of Byte)(q))
        Return Await ReadReplyAsync()
    End Function

    Private Async Function ReadReplyAsync() As Task(Of DnsMessage2)
        Dim data = Await NotifyIterator.ReceiveMessageAsync(Conn, 30000)
        NoTaskBefore = Timestamp.Now().AddSeconds(30)
        DnsStatistics.ResponsesReceived += 1
        If Signer IsNot Nothing Then
            Dim unsigned = Signer.VerifyReply(data)
            If unsigned Is Nothing Then Throw New Exception(If((data(3) And 15) <> 0, "Master replied " & DnsConstants.ResponseCodeName(data(3) And 15), "TSIG signature of the reply does not match"))
            data = unsigned
        End If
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
