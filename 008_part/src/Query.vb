Imports System.Threading
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Plugin

''' <summary>
''' One question to answer: from the plug-ins, the zones hosted here and, where recursion is
''' allowed, from other servers. Plug-ins see it as their request context.
''' </summary>
Partial Friend NotInheritable Class Query
    Implements IRequestContext

    Friend Enum ResolutionKind
        ''' <summary>A client's question.</summary>
        Normal
        ''' <summary>A question the server asks itself (CNAME targets, clone sources).</summary>
        Internal
    End Enum

    Private ReadOnly _fromIP As SdnsIP
    Private ReadOnly _qName As DomName
    Private ReadOnly _qType As DNSRecType
    Private ReadOnly _rd As Boolean
    Private ReadOnly _ra As Boolean
    Friend ReadOnly DnssecOk As Boolean
    Friend ReadOnly CheckingDisabled As Boolean
    ''' <summary>The query this one was asked for, Nothing for a client's question.</summary>
    Friend ReadOnly qParentReq As Query
    Private ReadOnly Visited As HashSet(Of DomName)
    Friend LastActivity As Timestamp = Timestamp.Now()
    ''' <summary>Set once a zone here answered (the AA flag of the reply).</summary>
    Private _aa As Boolean

    Friend Sub New(ByVal kind As ResolutionKind, ByVal fromIP As SdnsIP, ByVal qName As DomName, ByVal qType As DNSRecType,
                   ByVal rd As Boolean, ByVal ra As Boolean, ByVal dnssecOk As Boolean, ByVal checkingDisabled As Boolean, ByVal parent As Query)
        _fromIP = fromIP
        _qName = qName
        _qType = qType
        _rd = rd
        _ra = ra
        Me.DnssecOk = dnssecOk
        Me.CheckingDisabled = checkingDisabled
        qParentReq = parent
        Visited = If(parent Is Nothing, New HashSet(Of DomName) From {qName}, parent.Visited)
    End Sub

    Public ReadOnly Property FromIP As SdnsIP Implements IRequestContext.FromIP
        Get
            Return _fromIP
        End Get
    End Property

    ''' <summary>The client asked for recursion (RD).</summary>
    Public ReadOnly Property RD As Boolean Implements IRequestContext.RD
        Get
            Return _rd
        End Get
    End Property

    Public ReadOnly Property QName As DomName Implements IRequestContext.QName
        Get
            Return _qName
        End Get
    End Property

    Public ReadOnly Property QType As DNSRecType Implements IRequestContext.QType
        Get
            Return _qType
        End Get
    End Property

    ''' <summary>The address a reverse name (in-addr.arpa, ip6.arpa) stands for, else Nothing.</summary>
    Public ReadOnly Property QNameIP As SdnsIP Implements IRequestContext.QNameIP
        Get
            Dim r = _qName.TryParseAsReversedIP()
            Return If(r IsNot Nothing AndAlso r.RemainderOfNameIsArpa, r.ReversedIP, Nothing)
        End Get
    End Property

    ''' <summary>Recursion is allowed for the client (RA).</summary>
    Public ReadOnly Property RA As Boolean Implements IRequestContext.RA
        Get
            Return _ra
        End Get
    End Property

    Public ReadOnly Property AA As Boolean Implements IRequestContext.AA
        Get
            Return _aa
        End Get
    End Property

    ''' <summary>The address of a blocklist (DNSBL) query: 2.0.0.127.list.example asks about 127.0.0.2.</summary>
    Friend ReadOnly Property qDNSBLIP As SdnsIP
        Get
            Dim r = _qName.TryParseAsReversedIP()
            Return If(r IsNot Nothing AndAlso r.IsValid(), r.ReversedIP, Nothing)
        End Get
    End Property

    ''' <summary>The address a rule tests: of the reverse name for PTR, of the blocklist query for A.</summary>
    Friend ReadOnly Property AnswerValue As SdnsIP
        Get
            Select Case _qType
                Case DNSRecType.PTR : Return QNameIP
                Case DNSRecType.A : Return qDNSBLIP
                Case Else : Return Nothing
            End Select
        End Get
    End Property

    Friend Function IsTCP() As Boolean
        Return _rd
    End Function

    Friend ReadOnly Property IsEDNS As Boolean
        Get
            Return _aa
        End Get
    End Property

    Friend Sub Touch(ByVal ts As Timestamp)
        LastActivity = ts
    End Sub

    ''' <summary>True when this query or one it was asked for already met name (loops).</summary>
    Friend Function WasVisited(ByVal name As DomName) As Boolean
        SyncLock Visited
            Return Not Visited.Add(name)
        End SyncLock
    End Function

    ''' <summary>
    ''' The answer: the first plug-ins, the zones here, the other plug-ins, then recursion where the
    ''' client may use it, else what the lame-request option says. Nothing means no reply.
    ''' </summary>
    Friend Async Function ResolveAsync(ByVal cancel As CancellationToken) As Task(Of DnsMessage2)
        Dim answer = Await PluginManager.ProcessRequestAsync(Me, True, cancel)
        If answer Is Nothing Then
            answer = ZoneManager.FindAnswer(Me)
            If answer IsNot Nothing Then _aa = answer.IsAuthoritative
        End If
        If answer Is Nothing Then answer = Await PluginManager.ProcessRequestAsync(Me, False, cancel)
        If answer Is PluginManager.IgnoredResult Then Return Nothing
        If answer IsNot Nothing Then
            If answer.HasPendingChange Then CompleteAlias(answer)
            Return answer
        End If
        If _ra Then Return Await RecurseAsync(cancel)
        Return GetLameAnswer()
    End Function

    ''' <summary>
    ''' An ALIAS in the answer stands for the addresses of its target: those the zones here hold
    ''' replace it, under the queried name.
    ''' </summary>
    Private Sub CompleteAlias(ByVal answer As DnsMessage2)
        Dim marker = answer.FindMarkerRecord()
        answer.RemoveMarkerRecord()
        If marker Is Nothing OrElse WasVisited(marker.Target) Then Return
        Dim target = ZoneManager.FindAnswer(New Query(ResolutionKind.Internal, _fromIP, marker.Target, _qType, _rd, _ra, False, False, Me))
        If target Is Nothing Then Return
        For Each rs In target._sections(1)
            For Each r In rs
                If r.RecType = _qType Then answer.AddRecordToSection(1, r.CloneWith(_qName, Math.Min(r.TTL, marker.TTL), ""), False, False, Nothing)
            Next
        Next
    End Sub

    ''' <summary>
    ''' The answer for a name outside the zones when the client may not recurse: refused, dropped
    ''' (Stealth), false records (Synth) or the root name servers the cache holds (ReferRoot).
    ''' </summary>
    Private Function GetLameAnswer() As DnsMessage2
        Dim s = ServerHost.Settings
        Select Case s.LameAction
            Case ServerConfig.LameAction2.Stealth
                DnsStatistics.StealthDroppedRequests += 1
                Return Nothing
            Case ServerConfig.LameAction2.Synth
                Return SynthAnswer(_qName, _qType, s.LameSynthA, s.LameSynthAaaa, s.LameSynthMx, s.LameSynthTxt)
            Case ServerConfig.LameAction2.ReferRoot
                Dim msg As New DnsMessage2
                For Each r In CacheManager.GetRootServers()
                    msg.AddRecordToSection(2, r, True, True, Nothing)
                Next
                Return msg
            Case Else
                Return New DnsMessage2 With {.ResponseCode = DnsConstants.DnsResponseCode.Refused}
        End Select
    End Function

    ''' <summary>The synthesized answer (TTL 60) for a name the server does not serve: the address, mail server or text configured.</summary>
    Friend Shared Function SynthAnswer(ByVal name As DomName, ByVal qType As DNSRecType, ByVal a As SdnsIPv4, ByVal aaaa As SdnsIPv6, ByVal mx As DomName, ByVal txt As PascalString) As DnsMessage2
        Dim msg As New DnsMessage2 With {.IsAuthoritative = True}
        Select Case qType
            Case DNSRecType.A : If a IsNot Nothing Then msg.AddRecordToSection(1, New ARecord(name, 60, a), False, False, Nothing)
            Case DNSRecType.AAAA : If aaaa IsNot Nothing Then msg.AddRecordToSection(1, New AaaaRecord(name, 60, aaaa), False, False, Nothing)
            Case DNSRecType.MX : If Not mx.IsRoot() Then msg.AddRecordToSection(1, New NameRecord(name, DNSRecType.MX, 60, 10, mx), False, False, Nothing)
            Case DNSRecType.TXT : msg.AddRecordToSection(1, New ResponseRecord(name, DNSRecType.TXT, 60, txt), False, False, Nothing)
        End Select
        Return msg
    End Function

    ''' <summary>
    ''' An answer from the cache or the zones here for a question the server asks itself; Nothing
    ''' when none has it.
    ''' </summary>
    Friend Shared Async Function GetBestFromCache(ByVal kind As ResolutionKind, ByVal fromIP As SdnsIP, ByVal qName As DomName, ByVal qType As DNSRecType,
                                                  ByVal rd As Boolean, ByVal ra As Boolean, ByVal dnssecOk As Boolean, ByVal checkingDisabled As Boolean,
                                                  ByVal parent As Query, ByVal cancel As CancellationToken) As Task(Of DnsMessage2)
        Dim q As New Query(kind, fromIP, qName, qType, rd, ra, dnssecOk, checkingDisabled, parent)
        Dim cached = CacheManager.Lookup(qName, qType)
        If cached IsNot Nothing Then Return cached
        Dim answer = ZoneManager.FindAnswer(q)
        If answer IsNot Nothing Then Return answer
        Return Await q.RecurseAsync(cancel)
    End Function

End Class
