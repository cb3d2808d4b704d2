' Builds the name-server records for a zone name: an SOA entry, then NS entries with the default
' TTL, primary server first.
Partial Friend NotInheritable Class EventExporter
    Inherits JhJsonMappable

    Public Iterator Function GetNameServerEntries(ByVal name As String) As IEnumerable(Of Entry)
        Yield CreateSoaEntry(name)

        Yield New HostEntry(DnsTypes.RecordType.NS) With {
            .Name = name,
            .Ttl = AppSettings.Zone.DefaultTtl,
            .Host = AppSettings.Server.PrimaryNameServer}

        For Each server In AppSettings.Zone.NameServers
            ' Skips the primary, already yielded above, so it appears once; repeats inside
            ' NameServers itself are kept.
            If server <> AppSettings.Server.PrimaryNameServer Then
                Yield New HostEntry(DnsTypes.RecordType.NS) With {
                    .Name = name,
                    .Ttl = AppSettings.Zone.DefaultTtl,
                    .Host = server}
            End If
        Next
    End Function

End Class
