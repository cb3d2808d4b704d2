Imports System.Net.Sockets
Imports WelviLix.SimpleDNS

' Zone transfers of a zone: the records a secondary receives, the transfer out (AXFR, IXFR) and
' the NOTIFY a primary sends after a change.
Partial Friend NotInheritable Class ManagedZone

    ''' <summary>A transfer from the master: its records (first and last the SOA) become the zone.</summary>
    Public Overrides Sub ApplyRecords(ByVal rslt As List(Of DnsRecord))
        If rslt.Count < 2 OrElse rslt(0).RecType <> DNSRecType.SOA Then Return
        SyncLock ChangeLock
            SetRecords(rslt.Take(rslt.Count - 1), "Zone transfer from " & ZoneSettings.PrimaryIP.ToString())
        End SyncLock
        State = ZoneState.Idle
        Tick()
        OnRecordsChanged(False)
    End Sub

    Public Overrides Sub HandleReply(ByVal rslt As DnsMessage)
        ApplyRecords(rslt.Records)
    End Sub

    ''' <summary>A failed transfer: the next try after the SOA retry time.</summary>
    Public Overrides Sub OnTransferComplete(ByVal addr As SdnsIP, ByVal reason As String, ByVal isfinal As Boolean)
        State = ZoneState.Idle
        NextCheck = DateTime.UtcNow.AddSeconds(If(Soa Is Nothing, ServerHost.Settings.ExpiredRetry, Math.Max(Soa.Retry, ServerHost.Settings.MinSoaRetry)))
        If isfinal Then ServerHost.LogEvent(EventLogEntryType.Warning, 503, "Failed to zone transfer " & Name.ToString(ServerHost.Settings.LogIdnNative) &
                                            " from " & addr.ToString() & " (" & reason & ")", "")
    End Sub

    ''' <summary>
    ''' The reply to a transfer request or to a signed SOA query, signed when the request was. IXFR
    ''' gets the SOA alone when the client holds the current version, the changes since the
    ''' version it holds when that is one of the versions kept (RFC 1995), else the whole zone.
    ''' </summary>
    Friend Function GetTransferMessages(ByVal req As DnsRequest, ByVal tsig As TsigContext) As Byte()()
        Dim key As MasterKeyInfo = Nothing
        Dim refused = CheckTransferKey(req, tsig, ZoneSettings.AllowZTKeys, key)
        If refused IsNot Nothing Then Return refused
        Dim data = ZoneData
        If req.QueryType = DNSRecType.SOA Then
            Using b As New DnsMessageBuilder(req, If(key Is Nothing, 0, key.TsigSize))
                b.TryAddRecord(1, data.Soa, -1)
                Dim flags = DnsMessageBuilder.DnsFlags.Response Or DnsMessageBuilder.DnsFlags.Authoritative
                If key Is Nothing Then Return New Byte()() {b.BuildReply(req, flags, DnsConstants.DnsOpCode.Query, DnsConstants.DnsResponseCode.NoError)}
                Return New Byte()() {b.BuildSignedReply(req, flags, DnsConstants.DnsOpCode.Query, DnsConstants.DnsResponseCode.NoError, tsig, key)}
            End Using
        End If
        Dim held = If(req.QueryType = DNSRecType.IXFR, req.ClientSoa, Nothing)
        Using w As New ZoneTransferWriter(req.RawQueryName, req.QueryId, tsig, key, req.QueryType)
            w.WriteRecord(data.Soa)
            If held IsNot Nothing AndAlso held.Serial >= data.GetSerial() Then Return w.GetPackets()
            Dim older = If(held Is Nothing, Nothing, FindVersion(held.Serial))
            If older IsNot Nothing AndAlso older.Soa IsNot Nothing Then
                w.WriteRecord(older.Soa)
                For Each r In older
                    If r.RecType <> DNSRecType.SOA AndAlso Not Holds(data, r) Then w.WriteRecord(r)
                Next
                w.WriteRecord(data.Soa)
                For Each r In data
                    If r.RecType <> DNSRecType.SOA AndAlso Not Holds(older, r) Then w.WriteRecord(r)
                Next
            Else
                For Each r In data
                    If r IsNot data.Soa Then w.WriteRecord(r)
                Next
            End If
            w.WriteRecord(data.Soa)
            Return w.GetPackets()
        End Using
    End Function

    ''' <summary>
    ''' Nothing when the request is unsigned or signed with a key of keys (the zone's) or of the
    ''' server's ZoneTransferKeys (key is set to it), else the signed error reply.
    ''' </summary>
    Friend Shared Function CheckTransferKey(ByVal req As DnsRequest, ByVal tsig As TsigContext, ByVal keys As Dictionary(Of DomName, MasterKeyInfo), ByRef key As MasterKeyInfo) As Byte()()
        If tsig Is Nothing Then Return Nothing
        If keys Is Nothing OrElse Not keys.TryGetValue(tsig.KeyName, key) Then ServerHost.Settings.ZoneTransferKeys.TryGetValue(tsig.KeyName, key)
        Dim code = tsig.Verify(key)
        If code = DnsConstants.DnsResponseCode.NoError Then Return Nothing
        Using b As New DnsMessageBuilder(req, 0)
            Return New Byte()() {b.BuildSignedReply(req, DnsMessageBuilder.DnsFlags.None, DnsConstants.DnsOpCode.Query, code, tsig, Nothing)}
        End Using
    End Function

    ''' <summary>The saved version of the zone with serial, Nothing when none is kept.</summary>
    Private Function FindVersion(ByVal serial As SerialNumber) As ZoneRecords
        Dim found As ZoneRecords = Nothing
        Database.Read("SELECT recorddata FROM zonerecords WHERE zoneid=@p1 AND serial=@p2 ORDER BY rowid DESC LIMIT 1", {DBIndex, CLng(serial.Value)},
                      Sub(rd) found = New ZoneRecords(ZoneDataCodec.DbDecode(CType(rd("recorddata"), Byte()))))
        Return found
    End Function

    ''' <summary>The version holds the record with the same TTL.</summary>
    Private Shared Function Holds(ByVal version As ZoneRecords, ByVal r As DnsRecord) As Boolean
        Dim node = version.GetNode(r.Name), lst As List(Of DnsRecord) = Nothing
        Return node IsNot Nothing AndAlso node.TryGetValue(r.RecType, lst) AndAlso lst.Any(Function(x) x.TTL = r.TTL AndAlso x.DataEquals(r))
    End Function

    ''' <summary>
    ''' Tells the secondaries of a primary zone that it changed: the name servers of the zone (other
    ''' than this server) and the AlsoNotify addresses, by a NOTIFY over UDP.
    ''' </summary>
    Friend Sub SendNotify()
        If Not ServerHost.Settings.SendNotify OrElse ZoneData Is Nothing OrElse ZoneData.Soa Is Nothing Then Exit Sub
        Dim targets As New HashSet(Of SdnsIP)(ZoneSettings.AlsoNotify)
        Dim ns As RecordSet = Nothing
        If ZoneSettings.NotifyNS AndAlso ZoneData.TryGetSet(Name, DNSRecType.NS, ns) Then
            For Each r In ns
                Dim host = DirectCast(r, DomainRecord).Target
                If host = ServerHost.Settings.ServerName OrElse host = ZoneData.Soa.PrimaryServer Then Continue For
                For Each z In ZoneManager.Zones.Values
                    If z.ZoneData Is Nothing OrElse Not host.EndsWith(z.Name) Then Continue For
                    Dim a As RecordSet = Nothing
                    If z.ZoneData.TryGetSet(host, DNSRecType.A, a) Then targets.UnionWith(a.Select(Function(x) CType(DirectCast(x, ARecord).Address, SdnsIP)))
                Next
            Next
        End If
        SendNotifyTo(Name, ZoneData.Soa, targets)
    End Sub

    ''' <summary>
    ''' A NOTIFY for name over UDP to each target (at the port of the option DNS_Out_ServerPort),
    ''' sent again until the target acknowledges it, five times at most (after 2, 4, 8 and 16 s).
    ''' </summary>
    Friend Shared Sub SendNotifyTo(ByVal name As DomName, ByVal soa As SoaRecord, ByVal targets As IEnumerable(Of SdnsIP))
        Dim msg As Byte()
        Using b As New DnsMessageBuilder(CUShort(New Random().Next(65536)), name, DNSRecType.SOA, DnsMessageBuilder.DnsFlags.Authoritative, DnsConstants.DnsOpCode.Notify)
            b.TryAddRecord(1, soa, -1)
            msg = b.ToArray()
        End Using
        For Each ip In targets
            NotifyAsync(msg, ip, name.ToString(ServerHost.Settings.LogIdnNative))
        Next
    End Sub

    Private Shared Async Sub NotifyAsync(ByVal msg As Byte(), ByVal ip As SdnsIP, ByVal zoneText As String)
        Using u As New UdpClient(ip.AddressFamily)
            Dim target As New IPEndPoint(ip.ToIPAddress(), ServerHost.Settings.OutboundPort)
            Dim receive As Task(Of UdpReceiveResult) = Nothing
            For attempt = 1 To 5
                Try
                    Await u.SendAsync(msg, msg.Length, target)
                    DiagnosticLog.Write(0, "Sent Notify to " & ip.ToString() & " for " & zoneText, False)
                    If receive Is Nothing Then receive = u.ReceiveAsync()
                    If Await Task.WhenAny(receive, Task.Delay(1000 << attempt)) Is receive Then
                        Dim ack = (Await receive).Buffer
                        receive = Nothing
                        If ack.Length >= 12 AndAlso ack(0) = msg(0) AndAlso ack(1) = msg(1) AndAlso (ack(2) And 128) <> 0 Then
                            DiagnosticLog.Write(0, "Notify acknowledged by " & ip.ToString() & " for " & zoneText, False)
                            Return
                        End If
                    End If
                Catch ex As Exception
                    receive = Nothing
                    DiagnosticLog.Write(0, "Notify to " & ip.ToString() & " failed: " & ex.Message, False)
                End Try
            Next
            DiagnosticLog.Write(0, "No Notify acknowledgement from " & ip.ToString() & " for " & zoneText, False)
        End Using
    End Sub

End Class
