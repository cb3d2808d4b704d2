' Holds the launcher's server settings and moves them to and from JSON, keeping defaults in one
' place. Serialize is a single method for both directions: each cfg call reads or writes one
' member depending on the reader's mode, and steps guarded by IsReading fix up or derive values
' only after a load. ResetDefaults sets the baseline values. MapAddress and ReverseMapAddress look
' up IpRemapTable, which Serialize fills. The banner and key-hash fields pass through the private
' byte helpers or ComputeKeyHash on their way in and out.
Imports System.Text
Imports WelviLix.SimpleDNS

Partial Friend NotInheritable Class ServerSettings
    Inherits ConfigSerializable

    ''' <summary>
    ''' Serialize fills these fields on load and writes them on save, and ResetDefaults gives them
    ''' baseline values; the HasCached flags are the exception, since they are derived rather than
    ''' stored.
    ''' </summary>
    Public ServerDomain As DomName
    Public Enabled As Boolean
    ''' <summary>
    ''' Starts as one any-address endpoint on port 53, both in ResetDefaults and when the stored
    ''' list is absent.
    ''' </summary>
    Friend ListenEndpoints As AddressList(Of ListenEndpoint)
    Friend QueueLimit As Integer
    Public UseIPv4 As Boolean
    Public AllowRecursion As Boolean
    Public IPv4Address As SdnsIPv4
    Public IPv6Address As SdnsIPv6
    Public UdpEnabled As Boolean
    Public ApiPort As Integer
    Public EdnsEnabled As Boolean
    Friend CacheSettings As RecordKind
    Friend MaxCacheEntries As Integer
    Public CacheEnabled As Boolean
    Public PrefetchEnabled As Boolean
    ''' <summary>
    ''' Keyed by each entry's own Domain; on load it also drives HasCachedAnswers and
    ''' HasCachedFailures.
    ''' </summary>
    Friend ZoneEntries As Dictionary(Of DomName, ZoneCacheEntry)
    ''' <summary>
    ''' Never read from or written to JSON; set True on load when at least one ZoneCacheEntry has
    ''' CacheAnswers on, and cleared only by ResetDefaults.
    ''' </summary>
    Friend HasCachedAnswers As Boolean
    ''' <summary>
    ''' Derived the same way as HasCachedAnswers, from each entry's CacheFailures.
    ''' </summary>
    Friend HasCachedFailures As Boolean
    Friend LogQueries As Boolean
    Friend MinTtl As DurationSetting
    Friend MaxTtl As DurationSetting
    Friend ClampTtl As Boolean
    Friend MaxTtlSeconds As Integer
    Friend MinTtlSeconds As Integer
    Friend RetryCount As Integer
    Friend MaxCacheBytes As Integer
    Friend UseStaleAnswers As Boolean
    Friend ForwardSettings As RecordKind
    Friend ForwardingEnabled As Boolean
    Friend ForwardZones As Dictionary(Of DomName, ForwardZone)
    Friend ForwardServers As AddressList(Of SdnsIP)
    Friend PreferForwarders As Boolean
    Friend AddressMap As Dictionary(Of SdnsIP, AddressMapping)
    Friend NegativeTtl As Integer
    Friend ResolveAnswers As Boolean
    Friend ConnectTimeout As Integer
    Friend ReadTimeout As Integer
    Friend WriteTimeout As Integer
    Friend MaxAttempts As Integer
    Friend RefreshInterval As Integer
    Friend QueryTimeout As Integer
    Friend TraceEnabled As Boolean
    Friend CheckDnssec As Boolean
    ''' <summary>
    ''' Maps an original address (key) to its replacement (value); MapAddress looks up keys
    ''' directly, while ReverseMapAddress scans the values.
    ''' </summary>
    Friend IpRemapTable As SortedList(Of SdnsIP, SdnsIP)
    Friend ExpiryTime As DurationSetting
    Friend UseRootHints As Boolean
    Friend MaxConcurrentQueries As Integer
    Friend TransportMode As TransportKind
    Friend RootIPv4 As SdnsIPv4
    Friend RootIPv6 As SdnsIPv6
    Friend RootName As DomName
    ''' <summary>
    ''' Each instance parses the same string as DefaultTrustAnchor but gets its own parse result;
    ''' ResetDefaults later swaps in the shared object itself.
    ''' </summary>
    Friend TrustAnchor As DomainParser = DomainParser.Parse(StringTable.GetString(-1842914801))
    ''' <summary>
    ''' Serialize uses it as the fallback for TrustAnchor, and ResetDefaults assigns it.
    ''' </summary>
    Friend Shared ReadOnly DefaultTrustAnchor As DomainParser = DomainParser.Parse(StringTable.GetString(-1842914801))
    Friend ServerMode As ServerKind
    Friend AltIPv4 As SdnsIPv4
    Friend AltIPv6 As SdnsIPv6
    Friend AltName As DomName
    Friend AltTrustAnchor As DomainParser
    ''' <summary>
    ''' Unlike DefaultTrustAnchor, this default and DefaultBackupTrustAnchor are per-instance
    ''' fields, so each object parses its own copy.
    ''' </summary>
    Friend DefaultAltTrustAnchor As DomainParser = DomainParser.Parse(StringTable.GetString(-1842915026))
    Friend UseAltRoot As Boolean
    Friend BackupIPv4 As SdnsIPv4
    Friend BackupIPv6 As SdnsIPv6
    Friend BackupTrustAnchor As DomainParser
    Friend DefaultBackupTrustAnchor As DomainParser = DomainParser.Parse(StringTable.GetString(-1842915086))
    Friend UseBackupRoot As Boolean
    Friend SkipValidation As Boolean
    Friend AllowUnsigned As Boolean
    Friend BlockedNames As Dictionary(Of DomName, Object)
    Friend BlockTimeout As DurationSetting
    Friend ZoneOptions As Dictionary(Of DomName, ZoneOption)
    Friend IgnoreErrors As Boolean
    Friend ServeStale As Boolean
    Public DnsOverUdp As Boolean
    Public DnsOverTcp As Boolean
    Public EdnsBufferSize As UShort
    Friend LogToFile As Boolean
    Friend DefaultKey As DomainParser
    Friend AllowZoneTransfer As Boolean
    Friend MaxUdpPayload As Integer
    Friend TcpBacklog As Integer
    Friend RequireTls As Boolean
    Friend IdleTimeout As Integer
    Friend KeepAlive As Boolean
    Friend AcceptQueries As Boolean
    Friend ServerBanner As String
    Friend ConfigFileName As String
    Friend ZoneVersion As Integer
    Friend LogFileName As String
    Friend Verbose As Boolean
    ''' <summary>
    ''' Field initializers apply only at construction; ResetDefaults later sets AutoReload to False,
    ''' overriding this True.
    ''' </summary>
    Friend AutoReload As Boolean = True
    Friend ExcludedZones As New List(Of String)
    Friend ExcludeLocal As Boolean = False
    Friend SaveOnExit As Boolean
    Friend DebugMode As Boolean
    Friend ShowStats As Boolean
    Friend ShowTimestamps As Boolean
    Friend PrintQueries As Boolean
    Public ReportErrors As Boolean
    Friend MaxLogEntries As Integer
    Friend TruncateLog As Boolean
    Friend LogLevel As LogKind
    Friend ConsoleLogLevel As LogKind
    Friend UseProxy As Boolean
    Friend DataDirectory As String
    Friend ProxyEnabled As Boolean
    Friend AutoUpdate As Boolean
    Friend BindAddress As SdnsIP
    Friend SyslogPort As Integer
    Friend SyslogEnabled As Boolean
    Friend PortList As New List(Of Integer)
    Friend UseTcpFallback As Boolean
    Friend ExternalIP As SdnsIP
    Friend ManagementPort As Integer
    ''' <summary>
    ''' Stored as Base64 text; on load, a string starting with the marker string is hashed through
    ''' ComputeKeyHash instead of being decoded.
    ''' </summary>
    Friend KeyHash As Byte()

    ''' <summary>
    ''' Gives EnumValue the JSON text for each TransportKind; Standard and Custom use the same text
    ''' entries as in ServerModeNames.
    ''' </summary>
    Friend Shared TransportModeNames As New EntityJson.KeyedStringTable(Of TransportKind) From {
        {TransportKind.Standard, StringTable.GetString(-1842914827)},
        {TransportKind.Custom, StringTable.GetString(-1842914842)},
        {TransportKind.Alternate, StringTable.GetString(-1842914854)}
    }
    ''' <summary>
    ''' ServerKind.Alternate uses a different text entry from TransportKind.Alternate, so the two
    ''' tables cannot be used interchangeably.
    ''' </summary>
    Friend Shared ServerModeNames As New EntityJson.KeyedStringTable(Of ServerKind) From {
        {ServerKind.Disabled, StringTable.GetString(-1842914868)},
        {ServerKind.Alternate, StringTable.GetString(-1842915012)},
        {ServerKind.Standard, StringTable.GetString(-1842914827)},
        {ServerKind.Custom, StringTable.GetString(-1842914842)}
    }
    ''' <summary>
    ''' Shared by LogLevel and ConsoleLogLevel, so both store levels as the same text values.
    ''' </summary>
    Friend Shared LogLevelNames As New EntityJson.KeyedStringTable(Of LogKind) From {
        {LogKind.None, StringTable.GetString(-1842934957)},
        {LogKind.Errors, StringTable.GetString(-1842924953)},
        {LogKind.Warnings, StringTable.GetString(-1842924845)},
        {LogKind.Information, StringTable.GetString(-1842924809)},
        {LogKind.Debug, StringTable.GetString(-1842924902)}
    }

    Public Function IsExternalIpUnset() As Boolean
        Return ExternalIP Is Nothing
    End Function

    ''' <summary>
    ''' Call order fixes the member order in saved output and matters for values that depend on
    ''' earlier ones: the ExcludeLocal default reads AcceptQueries, and the EDNS fix-up overrides
    ''' EdnsEnabled.
    ''' </summary>
    Public Overrides Sub Serialize(ByVal cfg As EntityJson.ConfigReader)
        cfg.Value(StringTable.GetString(-1842915313), ServerDomain)
        cfg.Value(StringTable.GetString(-1842915206), Enabled)
        ' On load, the presence of this port member selects a flat form: one shared port plus
        ' either an any-address flag or an array of addresses. Otherwise, and on every save, the
        ' endpoint list is handled as an object list.
        If cfg.IsReading AndAlso cfg.Data.HasMember(StringTable.GetString(-1842915228)) Then
            ListenEndpoints = New AddressList(Of ListenEndpoint)
            ' Defaults to 53 when missing; a number outside 0 to 65535 makes CUShort throw an
            ' OverflowException.
            Dim port As UShort = CUShort(cfg.Data.GetInt(StringTable.GetString(-1842915228), 53))
            ' With the flag True or absent, the result is one any-address endpoint; with it False,
            ' each array address becomes an endpoint on the same port, so an empty array gives an
            ' empty list.
            If cfg.Data.GetBool(StringTable.GetString(-1842915246), True) Then
                ListenEndpoints.Add(New ListenEndpoint With {.Kind = ListenEndpoint.EndpointKind.Standard, .AnyAddress = True, .Port = port})
            Else
                For Each item As Json.String In cfg.Data.GetArray(StringTable.GetString(-1842913347))
                    ListenEndpoints.Add(New ListenEndpoint With {.Kind = ListenEndpoint.EndpointKind.Standard, .Address = SdnsIP.Parse(item.Value), .Port = port})
                Next
            End If
        Else
            ' The last lambda builds the single any-address port-53 endpoint list, which matches
            ' the list ResetDefaults creates.
            cfg.ObjectList(Of AddressList(Of ListenEndpoint))(StringTable.GetString(-1842913366), ListenEndpoints,
                Function(list) list.Select(Function(ep) ep.ToJson()),
                Function(items)
                    Dim list As New AddressList(Of ListenEndpoint)
                    For Each item As Json.Object In items
                        list.Add(ListenEndpoint.FromJson(item))
                    Next
                    Return list
                End Function,
                Function(list) False,
                Function() New AddressList(Of ListenEndpoint) From {New ListenEndpoint With {.Kind = ListenEndpoint.EndpointKind.Standard, .AnyAddress = True, .Port = 53}})
        End If
        cfg.Value(StringTable.GetString(-1842913387), QueueLimit)
        cfg.Value(StringTable.GetString(-1842913407), UseIPv4)
        cfg.Value(StringTable.GetString(-1842913301), AllowRecursion)
        cfg.Value(StringTable.GetString(-1842913323), IPv4Address)
        cfg.Value(StringTable.GetString(-1842913476), IPv6Address)
        cfg.Value(StringTable.GetString(-1842913497), UdpEnabled)
        cfg.Value(StringTable.GetString(-1842913525), ApiPort)
        ' Unlike most members, this one passes extra lambdas to the reader, and the second returns
        ' True as the EdnsEnabled fallback.
        cfg.Value(StringTable.GetString(-1842913419), EdnsEnabled, Function(v) False, Function() True)
        cfg.Value(Of RecordKind)(StringTable.GetString(-1842913440), CacheSettings)
        cfg.Value(StringTable.GetString(-1842913466), MaxCacheEntries)
        cfg.Value(StringTable.GetString(-1842913626), CacheEnabled)
        cfg.Value(StringTable.GetString(-1842913658), PrefetchEnabled)
        cfg.Value(StringTable.GetString(-1842913558), LogQueries)
        cfg.Value(StringTable.GetString(-1842913586), MinTtl)
        cfg.Value(StringTable.GetString(-1842913742), MaxTtl)
        cfg.Value(StringTable.GetString(-1842913767), ClampTtl)
        cfg.Value(StringTable.GetString(-1842913792), MaxTtlSeconds)
        cfg.Value(StringTable.GetString(-1842913685), MinTtlSeconds)
        cfg.Value(StringTable.GetString(-1842913718), MaxCacheBytes)
        cfg.Value(StringTable.GetString(-1842913871), UseStaleAnswers)
        cfg.Value(StringTable.GetString(-1842913896), RetryCount)
        ' The lambda gives the DomName key under which each ForwardZone is stored, so two zones
        ' with the same Domain collide.
        cfg.Value(Of DomName, ForwardZone)(StringTable.GetString(-1842913917), ForwardZones, Function(zone) zone.Domain)
        cfg.Value(Of RecordKind)(StringTable.GetString(-1842913817), ForwardSettings)
        cfg.Value(StringTable.GetString(-1842913846), ForwardingEnabled)
        ' Saved as the list's strings; on load each string goes through SdnsIP.Parse, so one
        ' unparsable entry fails the whole list.
        cfg.StringList(Of AddressList(Of SdnsIP))(StringTable.GetString(-1842914004), ForwardServers,
            Function(list) list,
            Function(items)
                Dim list As New AddressList(Of SdnsIP)
                For Each item As String In items
                    list.Add(SdnsIP.Parse(item))
                Next
                Return list
            End Function)
        cfg.Value(StringTable.GetString(-1842914031), PreferForwarders)
        ' Entries are keyed by their own Address, matching the key AddressMapping.CompareTo sorts
        ' by.
        cfg.Value(Of SdnsIP, AddressMapping)(StringTable.GetString(-1842913936), AddressMap, Function(mapping) mapping.Address)
        cfg.Value(StringTable.GetString(-1842913966), NegativeTtl)
        cfg.Value(StringTable.GetString(-1842914123), QueryTimeout)
        cfg.Value(StringTable.GetString(-1842914157), MaxAttempts)
        cfg.Value(StringTable.GetString(-1842914061), RefreshInterval)
        cfg.Value(StringTable.GetString(-1842914096), ResolveAnswers)
        cfg.Value(StringTable.GetString(-1842914252), TraceEnabled)
        cfg.Value(StringTable.GetString(-1842914287), ConnectTimeout)
        cfg.Value(StringTable.GetString(-1842914193), ReadTimeout)
        cfg.Value(StringTable.GetString(-1842914225), WriteTimeout)
        cfg.EnumValue(Of TransportKind)(StringTable.GetString(-1842912340), TransportMode, TransportModeNames)
        cfg.NullableValue(StringTable.GetString(-1842912366), RootIPv4)
        cfg.NullableValue(StringTable.GetString(-1842912264), RootIPv6)
        cfg.Value(StringTable.GetString(-1842912291), RootName)
        ' Falls back to the shared DefaultTrustAnchor when the member is missing.
        cfg.ValueOrDefault(StringTable.GetString(-1842912320), TrustAnchor, DefaultTrustAnchor)
        cfg.Value(Of DomName, ZoneOption)(StringTable.GetString(-1842912476), ZoneOptions, Function(opt) opt.Domain)
        cfg.Value(StringTable.GetString(-1842912502), MaxConcurrentQueries)
        cfg.Value(Of DomName, ZoneCacheEntry)(StringTable.GetString(-1842912395), ZoneEntries, Function(entry) entry.Domain)
        ' Runs only after ZoneEntries has been loaded above; ZoneEntries must not be Nothing here.
        ' Flags are only ever raised, so loading into an object whose flags are already True keeps
        ' them True.
        If cfg.IsReading Then
            For Each entry As ZoneCacheEntry In ZoneEntries.Values
                If entry.CacheAnswers Then
                    HasCachedAnswers = True
                End If
                If entry.CacheFailures Then
                    HasCachedFailures = True
                End If
            Next
        End If
        cfg.EnumValue(Of ServerKind)(StringTable.GetString(-1842912413), ServerMode, ServerModeNames)
        cfg.NullableValue(StringTable.GetString(-1842912435), AltIPv4)
        cfg.NullableValue(StringTable.GetString(-1842912585), AltIPv6)
        cfg.Value(StringTable.GetString(-1842912612), AltName)
        cfg.ValueOrDefault(StringTable.GetString(-1842912633), AltTrustAnchor, DefaultAltTrustAnchor)
        cfg.Value(StringTable.GetString(-1842912529), UseAltRoot)
        cfg.NullableValue(StringTable.GetString(-1842912555), BackupIPv4)
        cfg.NullableValue(StringTable.GetString(-1842912707), BackupIPv6)
        cfg.ValueOrDefault(StringTable.GetString(-1842912731), BackupTrustAnchor, DefaultBackupTrustAnchor)
        cfg.Value(StringTable.GetString(-1842912756), UseBackupRoot)
        cfg.Value(StringTable.GetString(-1842912653), SkipValidation)
        cfg.Value(StringTable.GetString(-1842912681), AllowUnsigned)
        ' The dictionary serves as a set, and only its keys are saved. On load, a name that
        ' appears twice makes Dictionary.Add throw an ArgumentException.
        cfg.StringList(Of Dictionary(Of DomName, Object))(StringTable.GetString(-1842912842), BlockedNames,
            Function(names) names.Keys,
            Function(items)
                Dim names As New Dictionary(Of DomName, Object)
                For Each item As String In items
                    names.Add(DomName.Parse(item, True), Nothing)
                Next
                Return names
            End Function)
        cfg.Value(StringTable.GetString(-1842912873), BlockTimeout)
        cfg.Value(StringTable.GetString(-1842912776), CheckDnssec)
        ' Each pair is saved as a two-member JSON object holding both addresses as text; loading
        ' rebuilds it with SortedList.Add, which throws an ArgumentException on a repeated
        ' original address.
        cfg.ObjectList(Of SortedList(Of SdnsIP, SdnsIP))(StringTable.GetString(-1842912804), IpRemapTable,
            Function(table) table.Select(Function(pair)
                                             Dim obj As New Json.Object
                                             obj.Add(StringTable.GetString(-1842914773), pair.Key.ToString())
                                             obj.Add(StringTable.GetString(-1842914783), pair.Value.ToString())
                                             Return obj
                                         End Function),
            Function(items)
                Dim table As New SortedList(Of SdnsIP, SdnsIP)
                For Each item As Json.Object In items
                    table.Add(SdnsIP.Parse(item.GetString(StringTable.GetString(-1842914773))), SdnsIP.Parse(item.GetString(StringTable.GetString(-1842914783))))
                Next
                Return table
            End Function)
        cfg.Value(StringTable.GetString(-1842912831), ExpiryTime)
        cfg.Value(StringTable.GetString(-1842912987), UseRootHints)
        cfg.Value(StringTable.GetString(-1842913020), IgnoreErrors)
        cfg.Value(StringTable.GetString(-1842912918), ServeStale)
        cfg.Value(StringTable.GetString(-1842912944), DnsOverUdp)
        cfg.Value(StringTable.GetString(-1842913102), DnsOverTcp)
        ' Written as a Json.Integer; on load, a non-integer value makes DirectCast throw an
        ' InvalidCastException, and a value outside the UShort range makes CUShort throw an
        ' OverflowException.
        cfg.Value(Of UShort)(StringTable.GetString(-1842913136), EdnsBufferSize,
            Function(size) New Json.Integer(CLng(size)),
            Function(v) CUShort(DirectCast(v, Json.Integer).Value))
        ' For a UShort, <= 0 only matches 0. A stored 0 turns EDNS off and resets the size to
        ' 1280, overriding the EdnsEnabled value read earlier.
        If cfg.IsReading AndAlso EdnsBufferSize <= 0 Then
            EdnsEnabled = False
            EdnsBufferSize = 1280
        End If
        cfg.Value(StringTable.GetString(-1842913033), LogToFile)
        cfg.Value(StringTable.GetString(-1842913058), DefaultKey)
        cfg.Value(StringTable.GetString(-1842913084), AllowZoneTransfer)
        cfg.Value(StringTable.GetString(-1842913229), MaxUdpPayload)
        cfg.Value(StringTable.GetString(-1842913251), TcpBacklog)
        cfg.Value(StringTable.GetString(-1842913280), RequireTls)
        cfg.Value(StringTable.GetString(-1842913178), IdleTimeout)
        cfg.Value(StringTable.GetString(-1842913204), KeepAlive)
        cfg.Value(StringTable.GetString(-1842911307), AcceptQueries)
        cfg.Value(StringTable.GetString(-1842911330), ConfigFileName)
        ' Requires ConfigFileName to be non-null after loading. For example, a stored name without
        ' the suffix gets the suffix appended, while a name that already ends with it is left
        ' alone.
        If cfg.IsReading AndAlso Not ConfigFileName.EndsWith(StringTable.GetString(-1842934188)) Then
            ConfigFileName &= StringTable.GetString(-1842934188)
        End If
        cfg.Value(StringTable.GetString(-1842911349), ZoneVersion)
        cfg.Value(StringTable.GetString(-1842911242), Verbose)
        cfg.Value(StringTable.GetString(-1842911264), LogFileName)
        ' On save, the banner is UTF-8 encoded and then passed through EncodeBytes. On load, a
        ' string that starts with the marker string is taken as plain text minus its first
        ' character; anything else goes through DecodeBytes and UTF-8.
        cfg.EncodedString(Of String)(StringTable.GetString(-1842911283), ServerBanner,
            Function(s) EncodeBytes(Encoding.UTF8.GetBytes(s)),
            Function(s) If(s.StartsWith(StringTable.GetString(-1842914793)), s.Substring(1), Encoding.UTF8.GetString(DecodeBytes(s))))
        cfg.Value(StringTable.GetString(-1842911436), AutoReload)
        cfg.StringList(Of List(Of String))(StringTable.GetString(-1842911459), ExcludedZones,
            Function(list) list,
            Function(items) New List(Of String)(items))
        ' The fallback lambda returns AcceptQueries, which has already been handled higher up in
        ' this method, so moving this call earlier would change the loaded default.
        cfg.Value(StringTable.GetString(-1842911485), ExcludeLocal, Function(v) False, Function() AcceptQueries)
        cfg.Value(StringTable.GetString(-1842911382), SaveOnExit)
        cfg.Value(StringTable.GetString(-1842911408), DebugMode)
        cfg.Value(StringTable.GetString(-1842911560), ShowStats)
        cfg.Value(StringTable.GetString(-1842911585), ShowTimestamps)
        cfg.Value(StringTable.GetString(-1842911611), PrintQueries)
        cfg.Value(StringTable.GetString(-1842911514), ReportErrors)
        cfg.EnumValue(Of LogKind)(StringTable.GetString(-1842911542), LogLevel, LogLevelNames)
        cfg.EnumValue(Of LogKind)(StringTable.GetString(-1842911692), ConsoleLogLevel, LogLevelNames)
        cfg.Value(StringTable.GetString(-1842911716), UseProxy)
        cfg.Value(StringTable.GetString(-1842911736), ProxyEnabled)
        cfg.Value(StringTable.GetString(-1842911636), DataDirectory)
        cfg.Value(StringTable.GetString(-1842911655), AutoUpdate)
        cfg.NullableValue(StringTable.GetString(-1842911679), BindAddress)
        cfg.Value(StringTable.GetString(-1842911827), SyslogPort)
        cfg.Value(StringTable.GetString(-1842911849), MaxLogEntries)
        cfg.Value(StringTable.GetString(-1842911747), TruncateLog)
        cfg.Value(StringTable.GetString(-1842911776), SyslogEnabled)
        cfg.IntList(Of List(Of Integer))(StringTable.GetString(-1842911801), PortList,
            Function(list) list,
            Function(items) New List(Of Integer)(items))
        cfg.Value(StringTable.GetString(-1842911957), UseTcpFallback)
        cfg.NullableValue(StringTable.GetString(-1842911977), ExternalIP)
        cfg.Value(StringTable.GetString(-1842911993), ManagementPort)
        ' On save, the hash is written as Base64. On load, a marker-prefixed string is treated as
        ' source text: everything after its first character is hashed through ComputeKeyHash,
        ' while other strings are Base64-decoded.
        cfg.EncodedValue(Of Byte())(StringTable.GetString(-1842911883), KeyHash,
            Function(hash) Convert.ToBase64String(hash),
            Function(s) If(s.StartsWith(StringTable.GetString(-1842914793)), ComputeKeyHash(s.Substring(1)), Convert.FromBase64String(s)))
    End Sub

    ''' <summary>
    ''' Replaces every collection with a fresh, empty one, so data loaded before this call is
    ''' dropped rather than merged.
    ''' </summary>
    Friend Sub ResetDefaults()
        ' ServerDomain first receives a fixed parsed name, and is then passed to TryParse as the
        ' output for the machine name.
        ServerDomain = DomName.Parse(StringTable.GetString(-1842911905), False)
        DomName.TryParse(AppEnvironment.Computer.Name, ServerDomain, True)
        Enabled = True
        ListenEndpoints = New AddressList(Of ListenEndpoint)
        ListenEndpoints.Add(New ListenEndpoint With {.Kind = ListenEndpoint.EndpointKind.Standard, .AnyAddress = True, .Port = 53})
        QueueLimit = 25
        UseIPv4 = True
        AllowRecursion = False
        IPv4Address = SdnsIPv4.FromIPAddress(Net.IPAddress.Any)
        IPv6Address = SdnsIPv6.FromIPAddress(Net.IPAddress.IPv6Any)
        UdpEnabled = True
        ApiPort = 35053
        CacheEnabled = True
        PrefetchEnabled = True
        EdnsEnabled = True
        CacheSettings = New RecordKind()
        CacheSettings.Mode = RecordKind.CacheMode.Full
        MaxCacheEntries = 500
        ZoneEntries = New Dictionary(Of DomName, ZoneCacheEntry)
        HasCachedAnswers = False
        HasCachedFailures = False
        LogQueries = True
        MinTtl = DurationSetting.Parse(StringTable.GetString(-1842911919))
        MaxTtl = DurationSetting.Parse(StringTable.GetString(-1842912013))
        ClampTtl = True
        RetryCount = 0
        MaxTtlSeconds = 604800
        MinTtlSeconds = 1800
        MaxCacheBytes = 1000000
        UseStaleAnswers = False
        ForwardZones = New Dictionary(Of DomName, ForwardZone)
        ForwardSettings = New RecordKind()
        ForwardingEnabled = False
        ForwardServers = New AddressList(Of SdnsIP)
        PreferForwarders = True
        AddressMap = New Dictionary(Of SdnsIP, AddressMapping)
        NegativeTtl = 604800
        ResolveAnswers = True
        ConnectTimeout = 0
        ReadTimeout = 0
        WriteTimeout = 0
        MaxAttempts = 5
        RefreshInterval = 10800
        QueryTimeout = 25
        TraceEnabled = False
        MaxConcurrentQueries = 25
        CheckDnssec = False
        IpRemapTable = New SortedList(Of SdnsIP, SdnsIP)
        ' ExpiryTime and BlockTimeout start from DurationSetting's parameterless constructor, not
        ' from parsed text like MinTtl and MaxTtl.
        ExpiryTime = New DurationSetting()
        UseRootHints = True
        TransportMode = TransportKind.Standard
        RootIPv4 = Nothing
        RootIPv6 = Nothing
        RootName = DomName.Root
        TrustAnchor = DefaultTrustAnchor
        ServerMode = ServerKind.Standard
        AltIPv4 = Nothing
        AltIPv6 = Nothing
        AltName = DomName.Root
        AltTrustAnchor = DefaultAltTrustAnchor
        UseAltRoot = False
        BackupIPv4 = Nothing
        BackupIPv6 = Nothing
        BackupTrustAnchor = DefaultBackupTrustAnchor
        UseBackupRoot = False
        SkipValidation = False
        AllowUnsigned = True
        BlockedNames = New Dictionary(Of DomName, Object)
        BlockTimeout = New DurationSetting()
        ZoneOptions = New Dictionary(Of DomName, ZoneOption)
        IgnoreErrors = False
        ServeStale = True
        DnsOverUdp = True
        DnsOverTcp = True
        EdnsBufferSize = 1280
        LogToFile = False
        DefaultKey = Nothing
        AllowZoneTransfer = False
        MaxUdpPayload = 1200
        AcceptQueries = True
        ServerBanner = String.Empty
        ConfigFileName = StringTable.GetString(-1842912222)
        ZoneVersion = 0
        LogFileName = StringTable.GetString(-1842912249)
        Verbose = False
        AutoReload = False
        ExcludedZones = New List(Of String)
        ExcludeLocal = False
        SaveOnExit = True
        DebugMode = False
        ShowStats = True
        ShowTimestamps = True
        PrintQueries = False
        ReportErrors = False
        MaxLogEntries = 100
        TruncateLog = False
        LogLevel = LogKind.None
        ConsoleLogLevel = LogKind.None
        ' Appends a fixed sub-path string directly onto AppState.DataPath, with no separator added
        ' here.
        DataDirectory = AppState.DataPath & StringTable.GetString(-1842912133)
        UseProxy = False
        ProxyEnabled = False
        AutoUpdate = False
        BindAddress = Nothing
        SyslogPort = 514
        SyslogEnabled = True
        PortList = New List(Of Integer)
        UseTcpFallback = False
        ManagementPort = 9053
        ExternalIP = Nothing
        KeyHash = Nothing
    End Sub

    ''' <summary>
    ''' Appends a fixed suffix string to the text, encodes the result as UTF-8, and hashes it with
    ''' the shared AppState.Hasher. The same input always gives the same bytes only as long as that
    ''' hasher is deterministic.
    ''' </summary>
    Friend Shared Function ComputeKeyHash(ByVal text As String) As Byte()
        Return AppState.Hasher.ComputeHash(Encoding.UTF8.GetBytes(text & StringTable.GetString(-1842933100)))
    End Function

    ''' <summary>
    ''' Returns the replacement address when the address is a key in IpRemapTable, and otherwise
    ''' returns the address unchanged.
    ''' </summary>
    Public Function MapAddress(ByVal address As SdnsIP) As SdnsIP
        Dim result As SdnsIP = Nothing
        If Not IpRemapTable.TryGetValue(address, result) Then
            result = address
        End If
        Return result
    End Function

    ''' <summary>
    ''' Linear scan by value; since SortedList enumerates in key order, when several originals map
    ''' to the same address the smallest key wins. Returns Nothing when there is no match.
    ''' </summary>
    Public Function ReverseMapAddress(ByVal address As SdnsIP) As SdnsIP
        For Each pair As KeyValuePair(Of SdnsIP, SdnsIP) In IpRemapTable
            If pair.Value = address Then
                Return pair.Key
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Works through the input from last byte to first, XORing each byte with the previous output
    ''' byte, starting from 187. For example, [1,2] gives 2 Xor 187 = 185, then 1 Xor 185 = 184, so
    ''' the output is [185,184] before Base64.
    ''' </summary>
    Private Function EncodeBytes(ByVal data As Byte()) As String
        Dim result(data.Length - 1) As Byte
        Dim key As Byte = 187
        For i As Integer = 0 To data.Length - 1
            key = data(data.Length - i - 1) Xor key
            result(i) = key
        Next
        Return Convert.ToBase64String(result)
    End Function

    ''' <summary>
    ''' Inverts EncodeBytes: each raw byte XOR the previous raw byte (187 at first) is written from
    ''' the end backwards. For example, [185,184] gives 185 Xor 187 = 2 into the last slot and 184
    ''' Xor 185 = 1 into the first, restoring [1,2].
    ''' </summary>
    Private Function DecodeBytes(ByVal text As String) As Byte()
        Dim i As Integer
        Dim raw As Byte() = Convert.FromBase64String(text)
        Dim result(raw.Length - 1) As Byte
        Dim key As Byte = 187
        For i = 0 To raw.Length - 1
            result(raw.Length - i - 1) = raw(i) Xor key
            ' The next key must be the encoded byte, not the decoded one, because EncodeBytes
            ' chains on its output.
            key = raw(i)
        Next
        Return result
    End Function

    ''' <summary>
    ''' A plain pair of an address and a prefix length, with no behaviour of its own.
    ''' </summary>
    Friend NotInheritable Class AddressEntry
        Friend Address As SdnsIP
        Friend PrefixLength As Byte
    End Class

    Friend NotInheritable Class AddressMapping
        Inherits ConfigSerializable
        Implements IComparable(Of AddressMapping)

        Friend Address As SdnsIP
        Friend Zone As ForwardZone

        ''' <summary>
        ''' With a zone, the zone's domain is wrapped between two fixed text pieces after the
        ''' address; without one, only the address is shown.
        ''' </summary>
        Public Overrides Function ToString() As String
            If Zone IsNot Nothing Then
                Return Address.ToString() & StringTable.GetString(-1842935670) & Zone.Domain.ToString(False) & StringTable.GetString(-1842935124)
            Else
                Return Address.ToString()
            End If
        End Function

        ''' <summary>
        ''' Orders mappings by address alone, so two mappings with the same address but different
        ''' zones compare as equal.
        ''' </summary>
        Public Function CompareTo(ByVal other As AddressMapping) As Integer Implements IComparable(Of AddressMapping).CompareTo
            Return Address.CompareTo(other.Address)
        End Function

        ''' <summary>
        ''' The address member uses the same text key as ZoneCacheEntry's server list; Zone is
        ''' optional and may be absent.
        ''' </summary>
        Public Overrides Sub Serialize(ByVal cfg As EntityJson.ConfigReader)
            cfg.Value(StringTable.GetString(-1842914624), Address)
            cfg.NullableValue(Of ForwardZone)(StringTable.GetString(-1842914759), Zone)
        End Sub
    End Class

    ''' <summary>
    ''' Per-domain entry stored in ServerSettings.ZoneEntries under its own Domain; its two cache
    ''' flags feed the parent's HasCached flags on load.
    ''' </summary>
    Public NotInheritable Class ZoneCacheEntry
        Inherits ConfigSerializable

        Friend Domain As DomName
        Friend Servers As AddressList(Of SdnsIP)
        Friend CacheAnswers As Boolean
        Friend CacheFailures As Boolean
        Friend IsLocked As Boolean

        Public Overrides Sub Serialize(ByVal cfg As EntityJson.ConfigReader)
            cfg.Value(StringTable.GetString(-1842935860), Domain)
            ' Each flag falls back to False when missing, so an entry saved without them does not
            ' raise the parent's flags.
            cfg.ValueOrDefault(StringTable.GetString(-1842914579), CacheAnswers, False)
            cfg.ValueOrDefault(StringTable.GetString(-1842914596), CacheFailures, False)
            cfg.ValueOrDefault(StringTable.GetString(-1842914607), IsLocked, False)
            ' Every server string is parsed with SdnsIP.Parse, so one bad address fails the whole
            ' entry's load.
            cfg.StringList(Of AddressList(Of SdnsIP))(StringTable.GetString(-1842914624), Servers,
                Function(list) list,
                Function(items)
                    Dim list As New AddressList(Of SdnsIP)
                    For Each item As String In items
                        list.Add(SdnsIP.Parse(item))
                    Next
                    Return list
                End Function)
        End Sub
    End Class
End Class
