Imports WelviLix.SimpleDNS

' Zone transfer requests (AXFR, IXFR) to this server.
Partial Friend NotInheritable Class DnsRequest

    ''' <summary>The SOA of an IXFR request: the version the client holds.</summary>
    Friend ClientSoa As SoaRecord

    ''' <summary>
    ''' A transfer of a zone here, over TCP, to an address or key the zone or the server options
    ''' allow (the secondary servers of DNS_MasterSlave_Slaves unsigned only when
    ''' DNS_MasterSlave_Unsigned is on), or of this server's zone list (master._zonelist).
    ''' </summary>
    Private Function HandleTransferAsync(ByVal tsig As TsigContext) As Task(Of Byte()())
        Description = If(QueryType = DNSRecType.AXFR, "zone transfer", "incremental zone transfer") & " for " & QueryNameText()
        If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "Request from " & ClientIp.ToString() & " for " & Description & TransportLabel(), False)
        If QueryType = DNSRecType.AXFR Then DnsStatistics.ZoneTransferRequests += 1 Else DnsStatistics.IncrementalTransferRequests += 1
        If QueryType = DNSRecType.IXFR AndAlso Reader.SecCt(2) > 0 AndAlso Reader.TrySkipRecs(Reader.SecCt(1)) Then
            Dim rec As DnsRecord = Nothing
            If Reader.ReadRecord(rec, False) Then ClientSoa = TryCast(rec, SoaRecord)
        End If
        Dim isSlave = ServerHost.Settings.UnsignedZoneTransfer AndAlso ServerHost.Settings.SlaveAddresses.Contains(ClientIp)
        If QueryName = DomName.master_zonelist Then
            If Transport = Transport2.UDP OrElse Not (tsig IsNot Nothing OrElse isSlave) Then
                Return Task.FromResult(BuildErrorResponse(DnsConstants.DnsResponseCode.Refused, ErrorReason.None))
            End If
            Return Task.FromResult(ZoneList.GetTransferMessages(Me, tsig))
        End If
        Dim zone As ManagedZone = Nothing
        If Not ZoneManager.Zones.TryGetValue(QueryName, zone) OrElse zone.ZoneSettings.Suspended Then
            Return Task.FromResult(BuildErrorResponse(DnsConstants.DnsResponseCode.NotAuth, ErrorReason.None))
        End If
        Dim allowed = tsig IsNot Nothing OrElse zone.ZoneSettings.AllowZT.Contains(ClientIp) OrElse ServerHost.Settings.ZoneTransferAcl.Contains(ClientIp) OrElse isSlave
        If Transport = Transport2.UDP OrElse Not allowed Then
            Return Task.FromResult(BuildErrorResponse(DnsConstants.DnsResponseCode.Refused, ErrorReason.None))
        End If
        If zone.ZoneData Is Nothing OrElse zone.IsExpired() Then
            Return Task.FromResult(BuildErrorResponse(DnsConstants.DnsResponseCode.ServerFailure, ErrorReason.None))
        End If
        Return Task.FromResult(zone.GetTransferMessages(Me, tsig))
    End Function

End Class
