Imports WelviLix.SimpleDNS

Partial Friend NotInheritable Class ServerConfig

    ''' <summary>What a request for a name outside the zones gets when recursion is not allowed.</summary>
    Friend Enum LameAction2
        ReferRoot = 0
        Stealth = 1
        Drop = Stealth
        Refuse = 2
        Synth = 3
    End Enum

    ''' <summary>What a request for a suspended zone gets.</summary>
    Friend Enum SuspendedAction2
        Refuse = 0
        Synth = 1
        NotHere = 2
    End Enum

    Friend Enum LogRotation
        None = 0
        Hourly = 1
        Daily = 2
        Monthly = 3
        Yearly = 4
    End Enum

    Friend Shared Function JsonToEndpoints(ByVal items As IEnumerable(Of Json.Object)) As SortedItemList(Of DnsEndpoint)
        Dim r As New SortedItemList(Of DnsEndpoint)
        For Each o In items
            r.Add(DnsEndpoint.FromJson(o))
        Next
        Return r
    End Function

    Friend Shared Function ParseMasterAddresses(ByVal items As IEnumerable(Of String)) As SortedItemList(Of SdnsIP)
        Dim r As New SortedItemList(Of SdnsIP)
        For Each s In items
            r.Add(SdnsIP.Parse(s))
        Next
        Return r
    End Function

End Class

Partial NotInheritable Class DnsEndpoint

    ''' <summary>Plain DNS (UDP and TCP), DNS over TLS or DNS over HTTPS.</summary>
    Public Enum EndpointType
        DNS = 0
        IP = DNS
        DoT = 1
        DoH = 2
    End Enum

End Class

Partial Friend NotInheritable Class PlugInHost

    ''' <summary>Ready is the state a started plug-in serves requests in.</summary>
    Friend Enum PlugInState
        Stopped
        Starting
        Started
        Ready = Started
    End Enum

End Class
