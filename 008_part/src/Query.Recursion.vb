Imports System.Threading
Imports WelviLix.SimpleDNS

' Recursion and forwarding for clients allowed to recurse.
Partial Friend NotInheritable Class Query

    ''' <summary>
    ''' The answer from other servers. Until resolving and forwarding are built, only what the cache
    ''' holds is given; otherwise the reply is a server failure.
    ''' </summary>
    Friend Function RecurseAsync(ByVal cancel As CancellationToken) As Task(Of DnsMessage2)
        Dim cached = CacheManager.Lookup(_qName, _qType)
        If cached Is Nothing Then
            If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "-> No recursion: " & _qName.ToString(ServerHost.Settings.LogIdnNative) & " is not in the cache", False)
            cached = New DnsMessage2 With {.ResponseCode = DnsConstants.DnsResponseCode.ServerFailure}
        End If
        Return Task.FromResult(cached)
    End Function

End Class
