Imports System.Net.Sockets
Imports WelviLix.SimpleDNS

' Zone transfers of a zone: the records a secondary receives, the transfer out (AXFR) and the
' NOTIFY a primary sends after a change.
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
    ''' The reply to a transfer request (AXFR; IXFR gets the whole zone too) or to a signed SOA query,
    ''' signed when the request was.
    ''' </summary>
    Friend Function GetTransferMessages(ByVal req As DnsRequest, ByVal tsig As TsigContext) As Byte()()
        Dim key As MasterKeyInfo = Nothing
        If tsig IsNot Nothing Then
            If ZoneSettings.AllowZTKeys Is Nothing OrElse Not ZoneSettings.AllowZTKeys.TryGetValue(tsig.KeyName, key) Then
                ServerHost.Settings.ZoneTransferKeys.TryGetValue(tsig.KeyName, key)
            End If
            Dim code = tsig.Verify(key)
            If code <> DnsConstants.DnsResponseCode.NoError Then
                Using b As New DnsMessageBuilder(req, 0)
                    Return New Byte()() {b.BuildSignedReply(req, DnsMessageBuilder.DnsFlags.None, DnsConstants.DnsOpCode.Query, code, tsig, Nothing)}
                End Using
            End If
        End If
        Dim data = ZoneData
        If req.QueryType = DNSRecType.SOA Then
            Using b As New DnsMessageBuilder(req, If(key Is Nothing, 0, key.TsigSize))
                b.TryAddRecord(1, data.Soa, -1)
                Dim flags = DnsMessageBuilder.DnsFlags.Response Or DnsMessageBuilder.DnsFlags.Authoritative
                If key Is Nothing Then Return New Byte()() {b.BuildReply(req, flags, DnsConstants.DnsOpCode.Query, DnsConstants.DnsResponseCode.NoError)}
                Return New Byte()() {b.BuildSignedReply(req, flags, DnsConstants.DnsOpCode.Query, DnsConstants.DnsResponseCode.NoError, tsig, key)}
            End Using
        End If
        Using w As New ZoneTransferWriter(req.RawQueryName, req.QueryId, tsig, key)
            w.WriteRecord(data.Soa)
            For Each r In data
                If r IsNot data.Soa Then w.WriteRecord(r)
            Next
            w.WriteRecord(data.Soa)
            Return w.GetPackets()
        End Using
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
        If targets.Count = 0 Then Exit Sub
        Dim msg As Byte()
        Using b As New DnsMessageBuilder(CUShort(New Random().Next(65536)), Name, DNSRecType.SOA, DnsMessageBuilder.DnsFlags.Authoritative, DnsConstants.DnsOpCode.Notify)
            b.TryAddRecord(1, ZoneData.Soa, -1)
            msg = b.ToArray()
        End Using
        For Each ip In targets
            Try
                Using u As New UdpClient(ip.AddressFamily)
                    u.Send(msg, msg.Length, New IPEndPoint(ip.ToIPAddress(), 53))
                End Using
                DiagnosticLog.Write(0, "Sent Notify to " & ip.ToString() & " for " & Name.ToString(ServerHost.Settings.LogIdnNative), False)
            Catch ex As SocketException
                DiagnosticLog.Write(0, "Notify to " & ip.ToString() & " failed: " & ex.Message, False)
            End Try
        Next
    End Sub

End Class
