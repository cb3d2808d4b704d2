Imports System.Net.Sockets
Imports System.Threading
Imports WelviLix.SimpleDNS

' Recursion and forwarding for clients allowed to recurse.
Partial Friend NotInheritable Class Query

    ''' <summary>How long one server is waited for.</summary>
    Private Const ServerTimeoutMs As Integer = 2000
    ''' <summary>Referrals followed for one name before giving up.</summary>
    Private Const MaxReferrals As Integer = 16
    ''' <summary>Root servers asked for the current root name servers (AutoUpdateRoot) at most.</summary>
    Private Const PrimingTries As Integer = 3
    Private Shared RootPrimed As Boolean
    Private Shared ReadOnly IdSource As New Random()

    ''' <summary>
    ''' The answer from other servers: from the cache, else from the forwarders of the closest
    ''' forwarded domain (ForwardZones), else by asking the name servers from the root (or the
    ''' closest zone the cache knows) down; a CNAME is followed. A server failure when none answers.
    ''' </summary>
    Friend Async Function RecurseAsync(ByVal cancel As CancellationToken) As Task(Of DnsMessage2)
        Dim answer = CacheManager.Lookup(_qName, _qType)
        If answer Is Nothing Then
            Dim fwd = FindForwarder(_qName)
            answer = If(fwd IsNot Nothing, Await ForwardAsync(fwd, cancel), Await IterateAsync(cancel))
        End If
        If answer Is Nothing Then
            If DiagnosticLog.Enabled Then DiagnosticLog.Write(0, "-> No answer from other servers for " & _qName.ToString(ServerHost.Settings.LogIdnNative), False)
            Return New DnsMessage2 With {.ResponseCode = DnsConstants.DnsResponseCode.ServerFailure}
        End If
        Return Await FollowCnameAsync(answer, cancel)
    End Function

    ''' <summary>The forwarding entry of the name or its closest parent that has one (the root for all names).</summary>
    Private Shared Function FindForwarder(ByVal name As DomName) As ServerConfig.ForwardZone
        Do
            Dim fwd As ServerConfig.ForwardZone = Nothing
            If ServerHost.Settings.ForwardZones.TryGetValue(name, fwd) AndAlso fwd.Addresses IsNot Nothing AndAlso fwd.Addresses.Count > 0 Then Return fwd
            If name.IsRoot() Then Return Nothing
            name = name.Parent()
        Loop
    End Function

    ''' <summary>The question, recursion desired, to each forwarder in turn until one answers.</summary>
    Private Async Function ForwardAsync(ByVal fwd As ServerConfig.ForwardZone, ByVal cancel As CancellationToken) As Task(Of DnsMessage2)
        For Each ip In fwd.Addresses
            Dim msg = Await AskAsync(ip, _qName, _qType, True, cancel)
            If msg Is Nothing Then Continue For
            Select Case msg.ResolveAnswer(_fromIP, _qName, _qType, DomName.Root)
                Case ReplyKind.Answer, ReplyKind.NegativeAnswer, ReplyKind.NoData
                    Return ToReply(msg)
            End Select
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Asks the servers of the closest known zone, following their referrals down to the servers
    ''' that answer (an answer or a negative answer); Nothing when none does.
    ''' </summary>
    Private Async Function IterateAsync(ByVal cancel As CancellationToken) As Task(Of DnsMessage2)
        If Not RootPrimed AndAlso ServerHost.Settings.AutoUpdateRoot Then
            RootPrimed = True
            Await PrimeRootAsync(cancel)
        End If
        Dim found = CacheManager.FindServers(_qName)
        Dim zone = found.Zone
        Dim servers = found.Servers
        For hop = 1 To MaxReferrals
            Dim referral As DnsMessage2 = Nothing
            For Each ip In Await GetServerAddressesAsync(servers, cancel)
                Dim msg = Await AskAsync(ip, _qName, _qType, False, cancel)
                If msg Is Nothing Then Continue For
                Select Case msg.ResolveAnswer(_fromIP, _qName, _qType, zone)
                    Case ReplyKind.Answer, ReplyKind.NegativeAnswer
                        Return ToReply(msg)
                    Case ReplyKind.Referral
                        referral = msg
                        Exit For
                End Select
            Next
            If referral Is Nothing Then Return Nothing
            zone = referral._sections(2).GetFirstRecordSet().Key().Name
            If Not _qName.EndsWith(zone) Then Return Nothing
            servers = referral.GetAddressesForNames(zone)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The addresses of name servers; when none came with an address, those found by resolving
    ''' the servers' names (not a name this resolution already asks for).
    ''' </summary>
    Private Async Function GetServerAddressesAsync(ByVal servers As List(Of AddressEntry), ByVal cancel As CancellationToken) As Task(Of List(Of SdnsIP))
        Dim result = servers.Where(Function(s) s.Address IsNot Nothing).Select(Function(s) s.Address).Distinct().ToList()
        If result.Count > 0 Then Return result
        For Each target In servers.Select(Function(s) s.Target).Distinct().ToList()
            If WasVisited(target) Then Continue For
            Dim q As New Query(ResolutionKind.Internal, _fromIP, target, DNSRecType.A, _rd, _ra, False, False, Me)
            Dim answer = If(ZoneManager.FindAnswer(q), Await q.RecurseAsync(cancel))
            For Each rs In answer._sections(1)
                result.AddRange(rs.OfType(Of ARecord)().Select(Function(r) CType(r.Address, SdnsIP)))
            Next
            If result.Count > 0 Then Exit For
        Next
        Return result
    End Function

    ''' <summary>
    ''' An answer that ends in a CNAME (or DNAME) whose target has no records of the type here is
    ''' completed with the target's answer (zones here or recursion).
    ''' </summary>
    Private Async Function FollowCnameAsync(ByVal answer As DnsMessage2, ByVal cancel As CancellationToken) As Task(Of DnsMessage2)
        If _qType = DNSRecType.CNAME OrElse _qType = DNSRecType.ANY OrElse answer.ResponseCode <> DnsConstants.DnsResponseCode.NoError Then Return answer
        Dim target = answer.ResolveCname(_qName)
        If target = _qName OrElse answer._sections(1).ContainsSet(New RecordKey(target, _qType)) OrElse WasVisited(target) Then Return answer
        Dim q As New Query(ResolutionKind.Internal, _fromIP, target, _qType, _rd, _ra, DnssecOk, CheckingDisabled, Me)
        Dim rest = If(ZoneManager.FindAnswer(q), Await q.RecurseAsync(cancel))
        If rest.ResponseCode = DnsConstants.DnsResponseCode.ServerFailure Then Return rest
        answer.CopyFrom(rest)
        Return answer
    End Function

    ''' <summary>The client's reply from a server's: its records, not its header (AA, ID).</summary>
    Private Shared Function ToReply(ByVal msg As DnsMessage2) As DnsMessage2
        Dim r = msg.Clone()
        r.ResponseCode = msg.ResponseCode
        Return r
    End Function

    ''' <summary>
    ''' Asks the root hints' servers for the root name servers; the first reply with root NS
    ''' records and their addresses (DnsMessage2.GetZoneAndGlue) replaces the root hints.
    ''' </summary>
    Private Shared Async Function PrimeRootAsync(ByVal cancel As CancellationToken) As Task
        Dim addresses = CacheManager.GetRootServers().SelectMany(Function(r) CacheManager.GetAddresses(DirectCast(r, DomainRecord).Target)).Distinct().Take(PrimingTries).ToList()
        For Each ip In addresses
            Dim msg = Await AskAsync(ip, DomName.Root, DNSRecType.NS, False, cancel)
            If msg Is Nothing Then Continue For
            Dim found = msg.GetZoneAndGlue()
            If found.Item1 Is Nothing Then Continue For
            CacheManager.SetRootHints(found.Item1.Cast(Of DnsRecord)().Concat(found.Item2))
            ServerHost.LogEvent(EventLogEntryType.Information, 11, "Root hints updated from " & ip.ToString() & " (" & found.Item1.Count & " root servers)", "")
            Exit For
        Next
    End Function

    ''' <summary>
    ''' One question to one server (port OutboundPort) over UDP, again over TCP when the reply is
    ''' truncated. With RecursionDns0x20 the name goes in random letter case and the reply must
    ''' repeat it exactly; with RecursionMatchRespIP a reply must come from the address asked.
    ''' The reply is read up to its question (TryParseMessage); Nothing on a timeout, an error
    ''' code other than NXDOMAIN or a bad reply.
    ''' </summary>
    Private Shared Async Function AskAsync(ByVal ip As SdnsIP, ByVal name As DomName, ByVal recType As DNSRecType, ByVal rd As Boolean, ByVal cancel As CancellationToken) As Task(Of DnsMessage2)
        Dim s = ServerHost.Settings
        If (ip.IsIPv4() AndAlso Not s.OutboundViaIPv4) OrElse (ip.IsIPv6() AndAlso Not s.OutboundViaIPv6) Then Return Nothing
        Dim qName = If(s.RecursionDns0x20, name.ToRandom0x20(), name)
        Dim id As UShort
        SyncLock IdSource
            id = CUShort(IdSource.Next(65536))
        End SyncLock
        Dim q As Byte()
        Using b As New DnsMessageBuilder(id, qName, recType, If(rd, DnsMessageBuilder.DnsFlags.RecursionDesired, DnsMessageBuilder.DnsFlags.None))
            If s.EdnsEnabled Then b.AddOptRecord(False)
            q = b.ToArray()
        End Using
        Dim ep As New IPEndPoint(ip.ToIPAddress(), s.OutboundPort)
        If DiagnosticLog.Enabled AndAlso s.LogOutgoing Then DiagnosticLog.Write(0, "Asking " & ip.ToString() & " about " & ModuleDNSRecTypes.Name(recType) & "-record for " & name.ToString(s.LogIdnNative) & If(rd, " (recursion desired)", ""), False)
        Try
            Dim msg As DnsMessage2 = Nothing
            Using u As New UdpClient(New IPEndPoint(If(ip.IsIPv4(), s.OutboundIPv4, CType(s.OutboundIPv6, SdnsIP)).ToIPAddress(), 0))
                Await u.SendAsync(q, q.Length, ep)
                DnsStatistics.RequestsSent += 1
                Dim timeout = Task.Delay(ServerTimeoutMs, cancel)
                Do While msg Is Nothing
                    Dim receive = u.ReceiveAsync()
                    If Await Task.WhenAny(receive, timeout) IsNot receive Then
                        If DiagnosticLog.Enabled AndAlso s.LogOutgoing Then DiagnosticLog.Write(0, "-> No reply from " & ip.ToString(), False)
                        Return Nothing
                    End If
                    Dim r = Await receive
                    If s.RecursionMatchRespIP AndAlso Not r.RemoteEndPoint.Address.Equals(ep.Address) Then Continue Do
                    msg = ParseReply(r.Buffer, id, qName, recType)
                Loop
            End Using
            If msg.IsRecursive Then
                Using c As New Socket(ep.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
                    Dim connect = Task.Factory.FromAsync(c.BeginConnect(ep, Nothing, Nothing), AddressOf c.EndConnect)
                    If Await Task.WhenAny(connect, Task.Delay(ServerTimeoutMs, cancel)) IsNot connect Then Return Nothing
                    Await connect
                    Await NotifyIterator.SendMessageAsync(c, New ArraySegment(Of Byte)(q))
                    msg = ParseReply(Await NotifyIterator.ReceiveMessageAsync(c, ServerTimeoutMs), id, qName, recType)
                End Using
            End If
            If msg Is Nothing Then Return Nothing
            DnsStatistics.ResponsesReceived += 1
            If msg.ResponseCode <> DnsConstants.DnsResponseCode.NoError AndAlso msg.ResponseCode <> DnsConstants.DnsResponseCode.NameError Then
                If DiagnosticLog.Enabled AndAlso s.LogOutgoing Then DiagnosticLog.Write(0, "-> " & ip.ToString() & " replied " & DnsConstants.ResponseCodeName(msg.ResponseCode), False)
                Return Nothing
            End If
            Return msg
        Catch ex As Exception When TypeOf ex Is SocketException OrElse TypeOf ex Is TimeoutException OrElse TypeOf ex Is IO.IOException OrElse TypeOf ex Is OperationCanceledException
            If DiagnosticLog.Enabled AndAlso s.LogOutgoing Then DiagnosticLog.Write(0, "-> " & ip.ToString() & ": " & ex.Message, False)
            Return Nothing
        End Try
    End Function

    ''' <summary>A reply to the question asked (ID, QR, the type, the name: in the case sent with DNS 0x20), else Nothing.</summary>
    Private Shared Function ParseReply(ByVal data As Byte(), ByVal id As UShort, ByVal qName As DomName, ByVal recType As DNSRecType) As DnsMessage2
        Dim msg As DnsMessage2 = Nothing
        If data.Length < 12 OrElse (data(2) And 128) = 0 Then Return Nothing
        If Not DnsMessage2.TryParseMessage(New RecordReader(data), msg) Then Return Nothing
        If msg.MessageId <> id OrElse msg.IsQueryNameUnset() OrElse msg.QuestionType <> recType Then Return Nothing
        If If(ServerHost.Settings.RecursionDns0x20, msg.GetQueryName() <> qName, msg.GetLowerQueryName() <> qName.ToLower()) Then Return Nothing
        Return msg
    End Function

End Class
