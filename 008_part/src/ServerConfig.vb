' Holds the DNS server's whole configuration as fields and moves it between defaults, a legacy XML
' document and JSON. ResetDefaults gives every field a starting value. LoadFromXml calls it first
' and then overlays whatever the XML holds, choosing old or new formats from the document's
' Version attribute. SerializeState maps each field both ways through JsonMapX, with
' opts.DeSerialize telling which way; Save stores that JSON in the Database under "options".
' Secrets pass through the XOR helpers or HashPassword. The NAT helpers and GetLocalAddresses read
' this state for callers at run time.
Imports System.Xml
Imports System.Net
Imports WelviLix.SimpleDNS

Partial Friend NotInheritable Class ServerConfig
    Inherits JsonSerializableBase

#Region "General"
    Public ServerName As DomName
    Public TrayBarEnabled As Boolean
#End Region

#Region "DNS - In"
    ''' <summary>
    ''' Every load path builds this list from scratch. The default in ResetDefaults, and the
    ''' fallback in SerializeState, is a single any-address endpoint on port 53.
    ''' </summary>
    Friend ListenEndpoints As SortedItemList(Of DnsEndpoint)
    Friend MaxTcpConnections As Integer
#End Region

#Region "DNS - Out"
    Public OutboundViaIPv4 As Boolean
    Public OutboundViaIPv6 As Boolean
    Public OutboundIPv4 As SdnsIPv4
    Public OutboundIPv6 As SdnsIPv6
    ''' <summary>
    ''' UdpPort keeps a value even while RandomUdpPort is True. The legacy XML formats turn a stored
    ''' port of 0 into random selection with UdpPort 35053.
    ''' </summary>
    Public RandomUdpPort As Boolean
    Public UdpPort As Integer
    Public EdnsEnabled As Boolean
    ''' <summary>The port other DNS servers are asked on (root servers, forwarders, name servers).</summary>
    Friend OutboundPort As Integer
#End Region

#Region "DNS - Recursion"
    Friend RecursionAcl As AccessList
    Friend RecursionMaxParallel As Integer
    Public RecursionMatchRespIP As Boolean
    Public RecursionDns0x20 As Boolean
#End Region

#Region "Forwarding"
    ''' <summary>
    ''' Keyed by each zone's DomainName, both when loading XML and through the key selector given in
    ''' SerializeState. During XML loading a second zone with the same name makes Dictionary.Add
    ''' throw out of LoadFromXml.
    ''' </summary>
    Friend ForwardZones As Dictionary(Of DomName, ForwardZone)
    ''' <summary>
    ''' This flag and HasShadowForward are summaries of ForwardZones: True when at least one zone
    ''' has Extended or Shadow set. SerializeState does not write them to JSON; it recomputes them
    ''' after reading.
    ''' </summary>
    Friend HasExtendedForward As Boolean
    Friend HasShadowForward As Boolean
#End Region

#Region "DNS - Response filtering"
    Friend ResponseFilterEnabled As Boolean
    Friend RemoveFilter As NameList
    Friend TrustedFilter As NameList
#End Region

#Region "DNS - Cache"
    Friend CacheEnabled As Boolean
    Friend CacheMaxTtl As Integer
    Friend CacheMaxNegativeTtl As Integer
    Friend CacheMinTtl As Integer
    Friend CacheMaxRecords As Integer
    Friend CacheReload As Boolean
#End Region

#Region "DNS - Zone transfers"
    Friend ZoneTransferAcl As AccessList
    Friend OneRecordPerMessage As Boolean
    ''' <summary>
    ''' Keyed by MasterKeyInfo.KeyName, in both the XML and JSON paths.
    ''' </summary>
    Friend ZoneTransferKeys As Dictionary(Of DomName, MasterKeyInfo)
#End Region

#Region "DNS - Master/slave"
    Friend SlaveAddresses As SortedItemList(Of SdnsIP)
    Friend UnsignedZoneTransfer As Boolean
    ''' <summary>
    ''' Keyed by the master's Address. The XML path skips a duplicate address, because that entry's
    ''' Add fails inside its own Try.
    ''' </summary>
    Friend MasterServers As Dictionary(Of SdnsIP, MasterServer)
    Friend SlaveVerifyInterval As Integer
#End Region

#Region "DNS - Secondary domains"
    Friend SecondaryUseIxfr As Boolean
    Friend MinSoaRefresh As Integer
    Friend MinSoaRetry As Integer
    Friend MinSoaExpire As Integer
    Friend SecondaryMaxParallel As Integer
    Friend ExpiredRetry As Integer
    Friend RefreshPerSec As Integer
    Friend OnlyPrimaryNotify As Boolean
#End Region

#Region "DNS - NAT IP Alias"
    Friend NatAliasEnabled As Boolean
    ''' <summary>
    ''' Maps an external address (key) to an internal address (value). ToInternalIP looks up by key,
    ''' and ToExternalIP scans the values.
    ''' </summary>
    Friend NatAliases As SortedList(Of SdnsIP, SdnsIP)
    Friend NatLanIPs As NameList
    Friend NatSelfOnLan As Boolean
#End Region

#Region "DNS - Version info"
    Friend ZoneVersionsRetain As Integer
#End Region

#Region "Invalid responses"
    Friend SuspendedAction As SuspendedAction2
    Friend SuspendedSynthA As SdnsIPv4
    Friend SuspendedSynthAaaa As SdnsIPv6
    Friend SuspendedSynthMx As DomName
    ''' <summary>
    ''' Starts with the same text as the shared default below. ResetDefaults points it at the shared
    ''' instance, and the JSON mapping uses that shared value as its default.
    ''' </summary>
    Friend SuspendedSynthTxt As PascalString = PascalString.Parse("Suspended Zone. These are synthesized (false) DNS records provided to alert you that the requested domain is currently suspended on this DNS server")
    Friend Shared ReadOnly SuspendedSynthTxtDefault As PascalString = PascalString.Parse("Suspended Zone. These are synthesized (false) DNS records provided to alert you that the requested domain is currently suspended on this DNS server")
#End Region

#Region "Lame requests"
    Friend LameAction As LameAction2
    Friend LameSynthA As SdnsIPv4
    Friend LameSynthAaaa As SdnsIPv6
    Friend LameSynthMx As DomName
    Friend LameSynthTxt As PascalString
    ''' <summary>
    ''' Unlike SuspendedSynthTxtDefault, this field and NxDomainTxtDefault are per-instance, so each
    ''' ServerConfig parses its own copy. ResetDefaults and the JSON mapping both read them.
    ''' </summary>
    Friend LameSynthTxtDefault As PascalString = PascalString.Parse("These are synthesized (false) DNS records provided to alert you that the requested domain is not hosted here, and that this DNS server will not perform recursion for your IP address")
#End Region

#Region "NXDOMAIN"
    Friend NxDomainEnabled As Boolean
    Friend NxDomainIPv4 As SdnsIPv4
    Friend NxDomainIPv6 As SdnsIPv6
    Friend NxDomainTxt As PascalString
    Friend NxDomainTxtDefault As PascalString = PascalString.Parse("This domain name does not exist. These are synthesized records replacing an NXDOMAIN response.")
    Friend NxDomainOnlyWww As Boolean
    Friend NxDomainExceptAa As Boolean
    Friend NxDomainExceptDnsbl As Boolean
    ''' <summary>
    ''' Used as a set. Every key is a domain, and every value added in this class is Nothing.
    ''' </summary>
    Friend NxDomainExceptDomains As Dictionary(Of DomName, Object)
    Friend NxDomainExceptIPs As NameList
#End Region

#Region "DNS - other"
    Friend TSigUpdateKeys As Dictionary(Of DomName, TSigUpdateKey)
    Friend RoundRobin As Boolean
    Friend SendNotify As Boolean
    Public AutoUpdateRoot As Boolean
    Public StandardEmptyZones As Boolean
    Public EdnsPayload As UShort
    Friend BindVersionEnabled As Boolean
    Friend BindVersionText As PascalString
    Friend LccEnabled As Boolean
    Friend LccMax As Integer
    Friend UdpRootProc As Integer
    Friend UdpRootLog As Boolean
    Friend UdpAnyProc As Integer
    Friend UdpAnyLog As Boolean
#End Region

#Region "HTTP API"
    Friend HttpApiEnabled As Boolean
    ''' <summary>
    ''' Kept as plain text in memory. JSON stores it through SillyXOREncode; in both JSON and XML a
    ''' stored value starting with "#" is read as plain text after that sign.
    ''' </summary>
    Friend HttpApiPassword As String
    Friend HttpApiPrefix As String
    Friend HttpApiAuth As Integer
    Friend HttpApiUserId As String
    Friend HttpApiWinUser As Boolean
    ''' <summary>
    ''' The initializer says True, but ResetDefaults sets False. LoadFromXml treats a missing
    ''' CorsEnable attribute on an HTTPAPI element as True.
    ''' </summary>
    Friend CorsEnabled As Boolean = True
    Friend CorsOrigins As New List(Of String)
    Friend HttpApiEnableV1 As Boolean = False
#End Region

#Region "Log - Details"
    Friend LogRecords As Boolean
    Friend LogEdns0 As Boolean
    Friend LogOutgoing As Boolean
    Friend LogBlocked As Boolean
    Friend LogOnlyErrors As Boolean
    Public LogIdnNative As Boolean
#End Region

#Region "Log - Live view"
    Friend ActiveLogLines As Integer
    Friend ActiveLogBuffer As Boolean
#End Region

#Region "Log - File related"
    Friend LogFilesBegin As LogRotation
    Friend LogFilesRecycle As LogRotation
    Friend LogFilesRaw As Boolean
    Friend LogFilesPath As String
    Friend LogFilesHttpFullReq As Boolean
#End Region

#Region "Log - Syslog server"
    Friend SyslogEnabled As Boolean
    Friend SyslogIP As SdnsIP
    Friend SyslogPort As Integer
#End Region

#Region "Log - Windows events"
    Friend WinEventsEnabled As Boolean
    Friend WinEventsExclude As New List(Of Integer)
#End Region

#Region "Remote management"
    Friend RemoteManEnabled As Boolean
    Friend RemoteManIP As SdnsIP
    Friend RemoteManPort As Integer
    ''' <summary>
    ''' A stored value starting with "#" is hashed by HashPassword; any other value is
    ''' Base64-decoded into these bytes. It stays Nothing when nothing is stored.
    ''' </summary>
    Friend RemoteManPassword As Byte()
#End Region

    ''' <summary>
    ''' These name tables let MapEnum write the enums to JSON as names. The XML path reads the same
    ''' enums as integers instead.
    ''' </summary>
    Friend Shared SuspendedActionNames As JsonMapX.EnumMap(Of SuspendedAction2)
    Friend Shared LameActionNames As JsonMapX.EnumMap(Of LameAction2)
    Friend Shared LogRotationNames As JsonMapX.EnumMap(Of LogRotation)

    ''' <summary>
    ''' Fills the three shared enum-name maps once, before any instance serializes. Each enum member
    ''' has exactly one name here, so reading and writing use the same spelling.
    ''' </summary>
    Shared Sub New()
        Dim suspNames As New JsonMapX.EnumMap(Of SuspendedAction2)
        suspNames.Add(SuspendedAction2.Refuse, "Refuse")
        suspNames.Add(SuspendedAction2.Synth, "Synth")
        suspNames.Add(SuspendedAction2.NotHere, "NotHere")
        SuspendedActionNames = suspNames
        Dim lameNames As New JsonMapX.EnumMap(Of LameAction2)
        lameNames.Add(LameAction2.ReferRoot, "ReferRoot")
        lameNames.Add(LameAction2.Stealth, "Stealth")
        lameNames.Add(LameAction2.Refuse, "Refuse")
        lameNames.Add(LameAction2.Synth, "Synth")
        LameActionNames = lameNames
        Dim rotationNames As New JsonMapX.EnumMap(Of LogRotation)
        rotationNames.Add(LogRotation.None, "None")
        rotationNames.Add(LogRotation.Hourly, "Hourly")
        rotationNames.Add(LogRotation.Daily, "Daily")
        rotationNames.Add(LogRotation.Monthly, "Monthly")
        rotationNames.Add(LogRotation.Yearly, "Yearly")
        LogRotationNames = rotationNames
    End Sub

    ''' <summary>
    ''' True when remote management is not tied to a specific address. LoadFromXml stores "*", the
    ''' IPv4 any address and the IPv6 any address all as Nothing.
    ''' </summary>
    Public Function HasNoRemoteIP() As Boolean
        Return RemoteManIP Is Nothing
    End Function

    ''' <summary>
    ''' One routine serves both directions: each Map call reads a field from opts.obj when
    ''' opts.DeSerialize is True and writes it otherwise. The order matters in a few places, where
    ''' later lines read fields that earlier calls have just loaded, such as EdnsPayload and
    ''' HttpApiEnabled.
    ''' </summary>
    Public Overrides Sub SerializeState(ByVal opts As JsonMapX.Mapper)
        opts.Map("General_Name", ServerName)
        opts.Map("General_TrayBar", TrayBarEnabled)
        ' JSON that still carries the older flat keys (DNS_In_Port, DNS_In_ListenAll, DNS_In_IPs)
        ' is turned into endpoints here. Every address shares the one port, and ListenAll defaults
        ' to True.
        If opts.DeSerialize AndAlso opts.obj.HasMember("DNS_In_Port") Then
            ListenEndpoints = New SortedItemList(Of DnsEndpoint)
            Dim port = CUShort(opts.obj.GetInt("DNS_In_Port", 53))
            If opts.obj.GetBool("DNS_In_ListenAll", True) Then
                ListenEndpoints.Add(New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.IP, .IsAnyAddress = True, .Port = port})
            Else
                For Each ipValue As Json.String In opts.obj.GetArray("DNS_In_IPs")
                    ListenEndpoints.Add(New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.IP, .Address = SdnsIP.Parse(ipValue.Value), .Port = port})
                Next
            End If
        Else
            ' The current format stores each endpoint as an object produced by DnsEndpoint.ToJson.
            ' The last lambda builds the same single any-address, port-53 list that ResetDefaults
            ' uses.
            opts.MapObjectArray(Of SortedItemList(Of DnsEndpoint))("DNS_In_EndPoints", ListenEndpoints,
                Function(lst) lst.Select(Function(ep) ep.ToJson()),
                AddressOf JsonToEndpoints,
                Function(lst) False,
                Function() New SortedItemList(Of DnsEndpoint) From {New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.IP, .IsAnyAddress = True, .Port = 53}})
        End If
        opts.Map("DNS_In_MaxTCP", MaxTcpConnections)
        opts.Map("DNS_Out_ViaIPv4", OutboundViaIPv4)
        opts.Map("DNS_Out_ViaIPv6", OutboundViaIPv6)
        opts.Map("DNS_Out_FromIPv4", OutboundIPv4)
        opts.Map("DNS_Out_FromIPv6", OutboundIPv6)
        opts.Map("DNS_Out_PortUDPRandom", RandomUdpPort)
        opts.Map("DNS_Out_PortUDP", UdpPort)
        ' The last lambda supplies True, the same EDNS setting that ResetDefaults uses.
        opts.Map("DNS_Out_EDNS", EdnsEnabled, Function(v) False, Function() True)
        ' A missing DNS_Out_ServerPort reads as 53.
        opts.MapDef("DNS_Out_ServerPort", OutboundPort, 53)
        opts.Map(Of AccessList)("DNS_Recursion_Allow", RecursionAcl)
        opts.Map("DNS_Recursion_MaxParallel", RecursionMaxParallel)
        opts.Map("DNS_Recursion_MatchRespIP", RecursionMatchRespIP)
        opts.Map("DNS_Recursion_DNS0x20", RecursionDns0x20)
        opts.Map("DNS_RespFilter_Enable", ResponseFilterEnabled)
        opts.Map("DNS_RespFilter_Remove", RemoveFilter)
        opts.Map("DNS_RespFilter_Trust", TrustedFilter)
        opts.Map("DNS_Cache_Enable", CacheEnabled)
        opts.Map("DNS_Cache_MaxTTL", CacheMaxTtl)
        opts.Map("DNS_Cache_MaxNegativeTTL", CacheMaxNegativeTtl)
        opts.Map("DNS_Cache_MaxRecords", CacheMaxRecords)
        opts.Map("DNS_Cache_Reload", CacheReload)
        opts.Map("DNS_Cache_MinTTL", CacheMinTtl)
        ' The lambda gives the dictionary key for each value: here KeyName. The Map calls for the
        ' TSIG keys, masters and forward zones do the same with their own key fields.
        opts.Map(Of DomName, MasterKeyInfo)("DNS_ZoneTransfer_Keys", ZoneTransferKeys, Function(k) k.KeyName)
        opts.Map(Of AccessList)("DNS_ZoneTransfer_IPs", ZoneTransferAcl)
        opts.Map("DNS_ZoneTransfer_OneRec", OneRecordPerMessage)
        opts.MapStringArray(Of SortedItemList(Of SdnsIP))("DNS_MasterSlave_Slaves", SlaveAddresses, Function(lst) lst, AddressOf ParseMasterAddresses)
        opts.Map("DNS_MasterSlave_Unsigned", UnsignedZoneTransfer)
        opts.Map(Of SdnsIP, MasterServer)("DNS_MasterSlave_Masters", MasterServers, Function(m) m.Address)
        opts.Map("DNS_MasterSlave_VerifyIV", SlaveVerifyInterval)
        opts.Map("DNS_Secondary_RefreshPerSec", RefreshPerSec)
        opts.Map("DNS_Secondary_MaxParallel", SecondaryMaxParallel)
        opts.Map("DNS_Secondary_ExpiredRetry", ExpiredRetry)
        opts.Map("DNS_Secondary_UseIXFR", SecondaryUseIxfr)
        opts.Map("DNS_Secondary_OnlyPrimIPNotify", OnlyPrimaryNotify)
        opts.Map("DNS_Secondary_MinSOARefresh", MinSoaRefresh)
        opts.Map("DNS_Secondary_MinSOARetry", MinSoaRetry)
        opts.Map("DNS_Secondary_MinSOAExpire", MinSoaExpire)
        ' The enum is written under its name from SuspendedActionNames, not as a number.
        opts.MapEnum(Of SuspendedAction2)("DNS_SuspZone_Action", SuspendedAction, SuspendedActionNames)
        ' MapDefNull is used for the synthesized addresses, which ResetDefaults leaves as Nothing.
        opts.MapDefNull("DNS_SuspZone_SynthA", SuspendedSynthA)
        opts.MapDefNull("DNS_SuspZone_SynthAAAA", SuspendedSynthAaaa)
        opts.Map("DNS_SuspZone_SynthMX", SuspendedSynthMx)
        opts.MapDef("DNS_SuspZone_SynthTXT", SuspendedSynthTxt, SuspendedSynthTxtDefault)
        opts.Map(Of DomName, TSigUpdateKey)("DNS_TSIGUpdate_Keys", TSigUpdateKeys, Function(k) k.KeyName)
        opts.Map("DNS_ZoneVersions", ZoneVersionsRetain)
        opts.Map(Of DomName, ForwardZone)("DNS_Forward", ForwardZones, Function(f) f.DomainName)
        ' Recomputes the forward flags from the zones just read. The loop only ever sets True, so
        ' a flag already True before deserializing stays True.
        If opts.DeSerialize Then
            For Each fwd In ForwardZones.Values
                If fwd.Extended Then HasExtendedForward = True
                If fwd.Shadow Then HasShadowForward = True
            Next
        End If
        opts.MapEnum(Of LameAction2)("DNS_Lame_Action", LameAction, LameActionNames)
        opts.MapDefNull("DNS_Lame_SynthA", LameSynthA)
        opts.MapDefNull("DNS_Lame_SynthAAAA", LameSynthAaaa)
        opts.Map("DNS_Lame_SynthMX", LameSynthMx)
        opts.MapDef("DNS_Lame_SynthTXT", LameSynthTxt, LameSynthTxtDefault)
        opts.Map("DNS_NXDomain_Enable", NxDomainEnabled)
        opts.MapDefNull("DNS_NXDomain_IPv4", NxDomainIPv4)
        opts.MapDefNull("DNS_NXDomain_IPv6", NxDomainIPv6)
        opts.MapDef("DNS_NXDomain_TXT", NxDomainTxt, NxDomainTxtDefault)
        opts.Map("DNS_NXDomain_OnlyWWW", NxDomainOnlyWww)
        opts.Map("DNS_NXDomain_ExceptAA", NxDomainExceptAa)
        opts.Map("DNS_NXDomain_ExceptDNSBL", NxDomainExceptDnsbl)
        ' Stored as a plain array of names built from the dictionary keys. On reading, each name
        ' is parsed into a new set; a repeated name makes Dictionary.Add throw.
        opts.MapStringArray(Of Dictionary(Of DomName, Object))("DNS_NXDomain_ExceptDomains", NxDomainExceptDomains,
            Function(dict) dict.Keys,
            Function(names)
                Dim result As New Dictionary(Of DomName, Object)
                For Each name As String In names
                    result.Add(DomName.Parse(name, True), Nothing)
                Next
                Return result
            End Function)
        opts.Map("DNS_NXDomain_ExceptIPs", NxDomainExceptIPs)
        opts.Map("DNS_NATIPAlias_Enable", NatAliasEnabled)
        ' Each alias becomes an object with "Ext" and "Int" address strings. On reading, a
        ' repeated Ext address makes SortedList.Add throw.
        opts.MapObjectArray(Of SortedList(Of SdnsIP, SdnsIP))("DNS_NATIPAlias_Aliases", NatAliases,
            Function(aliases) aliases.Select(Function(kv)
                                                 Dim o As New Json.Object
                                                 o.Add("Ext", kv.Key.ToString())
                                                 o.Add("Int", kv.Value.ToString())
                                                 Return o
                                             End Function),
            Function(items)
                Dim result As New SortedList(Of SdnsIP, SdnsIP)
                For Each o In items
                    result.Add(SdnsIP.Parse(o.GetString("Ext")), SdnsIP.Parse(o.GetString("Int")))
                Next
                Return result
            End Function)
        opts.Map("DNS_NATIPAlias_LANIPs", NatLanIPs)
        opts.Map("DNS_NATIPAlias_SelfOnLAN", NatSelfOnLan)
        opts.Map("DNS_Misc_RoundRobin", RoundRobin)
        opts.Map("DNS_Misc_SendNotify", SendNotify)
        opts.Map("DNS_Misc_AutoUpdateRoot", AutoUpdateRoot)
        opts.Map("DNS_Misc_StandardEmptyZones", StandardEmptyZones)
        ' Goes through Json.Integer because the field is a UShort. CUShort throws
        ' OverflowException for any stored number outside 0 to 65535.
        opts.Map(Of UShort)("DNS_Misc_EDNSPayLoad", EdnsPayload,
            Function(v) New Json.Integer(CLng(v)),
            Function(v) CUShort(DirectCast(v, Json.Integer).Value))
        If opts.DeSerialize AndAlso EdnsPayload <= 0 Then
            EdnsEnabled = False
            EdnsPayload = 1280
        End If
        opts.Map("DNS_Misc_BINDVer", BindVersionEnabled)
        opts.Map("DNS_Misc_BINDVerTXT", BindVersionText)
        opts.Map("DNS_Misc_LCC", LccEnabled)
        opts.Map("DNS_Misc_LCCMax", LccMax)
        opts.Map("DNS_Misc_UdpRootProc", UdpRootProc)
        opts.Map("DNS_Misc_UdpRootLog", UdpRootLog)
        opts.Map("DNS_Misc_UdpAnyProc", UdpAnyProc)
        opts.Map("DNS_Misc_UdpAnyLog", UdpAnyLog)
        opts.Map("HTTPAPI_Enable", HttpApiEnabled)
        opts.Map("HTTPAPI_Prefix", HttpApiPrefix)
        ' Makes the prefix end in "/": for example, a stored prefix that ends in ":8053" gets "/"
        ' appended after the port.
        If opts.DeSerialize AndAlso Not HttpApiPrefix.EndsWith("/") Then
            HttpApiPrefix &= "/"
        End If
        opts.Map("HTTPAPI_Auth", HttpApiAuth)
        opts.Map("HTTPAPI_WinUser", HttpApiWinUser)
        opts.Map("HTTPAPI_UserID", HttpApiUserId)
        ' Written as a Base64 string from SillyXOREncode. On reading, a leading "#" marks plain
        ' text; anything else is Base64 decoded, un-XORed and read as UTF-8.
        opts.MapString(Of String)("HTTPAPI_Password", HttpApiPassword,
            Function(s) SillyXOREncode(Text.Encoding.UTF8.GetBytes(s)),
            Function(s) If(s.StartsWith("#"), s.Substring(1), Text.Encoding.UTF8.GetString(SillyXORDecode(s))))
        opts.Map("HTTPAPI_CorsEnable", CorsEnabled)
        opts.MapStringArray(Of List(Of String))("HTTPAPI_CorsOrigins", CorsOrigins, Function(lst) lst, Function(lst) New List(Of String)(lst))
        opts.Map("HTTPAPI_EnableV1", HttpApiEnableV1, Function(v) False, Function() HttpApiEnabled)
        opts.Map("Log_Details_Records", LogRecords)
        opts.Map("Log_Details_EDNS0", LogEdns0)
        opts.Map("Log_Details_Outgoing", LogOutgoing)
        opts.Map("Log_Details_Blocked", LogBlocked)
        opts.Map("Log_Details_OnlyErrors", LogOnlyErrors)
        opts.Map("Log_Details_IDNNative", LogIdnNative)
        opts.MapEnum(Of LogRotation)("Log_Files_Begin", LogFilesBegin, LogRotationNames)
        opts.MapEnum(Of LogRotation)("Log_Files_Recycle", LogFilesRecycle, LogRotationNames)
        opts.Map("Log_Files_Raw", LogFilesRaw)
        opts.Map("Log_Files_HttpFullReq", LogFilesHttpFullReq)
        opts.Map("Log_Files_Path", LogFilesPath)
        opts.Map("Log_Syslog_Enable", SyslogEnabled)
        opts.MapDefNull("Log_Syslog_IP", SyslogIP)
        opts.Map("Log_Syslog_Port", SyslogPort)
        opts.Map("Log_ActiveLog_Lines", ActiveLogLines)
        opts.Map("Log_ActiveLog_Buffer", ActiveLogBuffer)
        opts.Map("Log_WinEvents_Enable", WinEventsEnabled)
        ' The exclude list is copied into a new List on reading, so the field never shares the
        ' list held by the mapper.
        opts.MapIntArray(Of List(Of Integer))("Log_WinEvents_Exclude", WinEventsExclude, Function(lst) lst, Function(lst) New List(Of Integer)(lst))
        opts.Map("Remote_Enable", RemoteManEnabled)
        opts.MapDefNull("Remote_IP", RemoteManIP)
        opts.Map("Remote_Port", RemoteManPort)
        ' Bytes are written as Base64. A stored value starting with "#" is plain text that gets
        ' hashed on reading, so a password can be typed in by hand.
        opts.MapStringDefNull(Of Byte())("Remote_Password", RemoteManPassword,
            Function(b) Convert.ToBase64String(b),
            Function(s) If(s.StartsWith("#"), HashPassword(s.Substring(1)), Convert.FromBase64String(s)))
    End Sub

    ''' <summary>
    ''' Sets every field to its starting value and replaces every collection with a new one.
    ''' LoadFromXml relies on this before overlaying the XML.
    ''' </summary>
    Friend Sub ResetDefaults()
        ServerName = DomName.Parse("unknown", False)
        ' ServerName starts as "unknown", and the computer name is then tried in its place.
        DomName.TryParse(My.Computer.Name, ServerName, True)
        TrayBarEnabled = True

        '- In -
        ListenEndpoints = New SortedItemList(Of DnsEndpoint)
        ListenEndpoints.Add(New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.IP, .IsAnyAddress = True, .Port = 53})
        MaxTcpConnections = 25

        '- Out -
        OutboundViaIPv4 = True
        OutboundViaIPv6 = False
        ' Outbound queries are not bound to a local address: the IPv4 and IPv6 any addresses are
        ' used.
        OutboundIPv4 = SdnsIPv4.FromIPAddress(System.Net.IPAddress.Any)
        OutboundIPv6 = SdnsIPv6.FromIPAddress(System.Net.IPAddress.IPv6Any)
        RandomUdpPort = True
        UdpPort = 35053
        OutboundPort = 53
        RecursionMatchRespIP = True
        RecursionDns0x20 = True
        EdnsEnabled = True

        '- Recursion -
        RecursionAcl = New AccessList
        ' The recursion list starts in state None; what that state allows is decided by
        ' AccessList.
        RecursionAcl.State = AccessList.StateEnum.None
        RecursionMaxParallel = 500

        '- Forwarding -
        ForwardZones = New Dictionary(Of DomName, ForwardZone)
        HasExtendedForward = False
        HasShadowForward = False

        '- Response filtering -
        ResponseFilterEnabled = True
        RemoveFilter = NameList.FromString("")
        TrustedFilter = NameList.FromString("")

        '- Caching -
        CacheEnabled = True
        CacheMinTtl = 0
        ' 604800 seconds is seven days (7 × 24 × 3600), and 30 × 60 on the next line is 1800
        ' seconds.
        CacheMaxTtl = 604800
        CacheMaxNegativeTtl = 30 * 60
        CacheMaxRecords = 1000000
        CacheReload = False

        '- Zone Transfers -
        ZoneTransferKeys = New Dictionary(Of DomName, MasterKeyInfo)
        ZoneTransferAcl = New AccessList
        OneRecordPerMessage = False

        '- Master/slave -
        SlaveAddresses = New SortedItemList(Of SdnsIP)
        UnsignedZoneTransfer = True
        MasterServers = New Dictionary(Of SdnsIP, MasterServer)
        ' Also 604800. LoadFromXml raises any stored value below 3600 up to 3600.
        SlaveVerifyInterval = 604800

        '- Sec zones -
        SecondaryUseIxfr = True
        MinSoaRefresh = 0
        MinSoaRetry = 0
        MinSoaExpire = 0
        SecondaryMaxParallel = 5
        ' 3 × 60 × 60 = 10800.
        ExpiredRetry = 3 * 60 * 60
        RefreshPerSec = 25
        OnlyPrimaryNotify = False

        '- Version -
        ZoneVersionsRetain = 25

        '- NAT IP Alias -
        NatAliasEnabled = False
        NatAliases = New SortedList(Of SdnsIP, SdnsIP)
        NatLanIPs = New NameList
        NatSelfOnLan = True

        '- Invalid reply -
        SuspendedAction = SuspendedAction2.Refuse
        ' Nothing here is what the JSON MapDefNull calls and the XML TryParse paths start from.
        SuspendedSynthA = Nothing
        SuspendedSynthAaaa = Nothing
        SuspendedSynthMx = DomName.Root
        SuspendedSynthTxt = SuspendedSynthTxtDefault

        '- Lame requests -
        LameAction = LameAction2.Refuse
        LameSynthA = Nothing
        LameSynthAaaa = Nothing
        LameSynthMx = DomName.Root
        LameSynthTxt = LameSynthTxtDefault

        '- NXDOMAIN -
        NxDomainEnabled = False
        NxDomainIPv4 = Nothing
        NxDomainIPv6 = Nothing
        NxDomainTxt = NxDomainTxtDefault
        NxDomainOnlyWww = False
        NxDomainExceptAa = False
        NxDomainExceptDnsbl = True
        NxDomainExceptDomains = New Dictionary(Of DomName, Object)
        NxDomainExceptIPs = New NameList()

        TSigUpdateKeys = New Dictionary(Of DomName, TSigUpdateKey)

        '- Misc -
        RoundRobin = False
        SendNotify = True
        AutoUpdateRoot = True
        StandardEmptyZones = True
        ' 1280 is also the payload SerializeState restores when a stored value of 0 switches EDNS
        ' off.
        EdnsPayload = 1280
        BindVersionEnabled = False
        BindVersionText = Nothing
        LccEnabled = False
        LccMax = 1200

        '- HTTP API -
        HttpApiEnabled = True
        HttpApiPassword = ""
        HttpApiPrefix = "http://127.0.0.1:8053/"
        HttpApiAuth = 0
        HttpApiUserId = "admin"
        HttpApiWinUser = False
        CorsEnabled = False
        CorsOrigins = New List(Of String)
        HttpApiEnableV1 = False

        '- Log - Details -
        LogRecords = True
        LogEdns0 = False
        LogOutgoing = True
        LogBlocked = True
        LogOnlyErrors = False
        LogIdnNative = False

        '- Log - Active log
        ActiveLogLines = 100
        ActiveLogBuffer = False

        '- Log - Files -
        LogFilesBegin = LogRotation.None
        LogFilesRecycle = LogRotation.None
        ' Log files default to a LogFiles folder under ServerHost.DataDirectory.
        LogFilesPath = ServerHost.DataDirectory & "\LogFiles"
        LogFilesRaw = False
        LogFilesHttpFullReq = False

        '- Log - Syslog Server -
        SyslogEnabled = False
        SyslogIP = Nothing
        SyslogPort = 514

        '- Log - Windows events
        WinEventsEnabled = True
        WinEventsExclude = New List(Of Integer)

        '- Remote management
        RemoteManEnabled = False
        RemoteManPort = 9053
        ' Nothing here makes HasNoRemoteIP return True until a specific address is loaded.
        RemoteManIP = Nothing
        RemoteManPassword = Nothing
    End Sub

    ''' <summary>
    ''' Appends a fixed suffix to the text, encodes it as UTF-8 and returns the SHA-1 digest from
    ''' ServerHost.Sha1Hasher, which is 20 bytes. The XML and JSON "#"-prefixed remote passwords go
    ''' through here.
    ''' </summary>
    Friend Shared Function HashPassword(ByVal secret As String) As Byte()
        Return ServerHost.Sha1Hasher.ComputeHash(Text.Encoding.UTF8.GetBytes(secret & "Tordenskjold"))
    End Function

    ''' <summary>
    ''' The function name doubles as the result variable, and TryGetValue fills it. When the address
    ''' has no alias, the input address is returned unchanged.
    ''' </summary>
    Public Function ToInternalIP(ByVal external As SdnsIP) As SdnsIP
        If Not NatAliases.TryGetValue(external, ToInternalIP) Then
            ToInternalIP = external
        End If
    End Function

    ''' <summary>
    ''' Linear scan over the aliases in sorted key order, returning the first external address whose
    ''' internal value matches. Unlike ToInternalIP, it returns Nothing rather than the input when
    ''' there is no match.
    ''' </summary>
    Public Function ToExternalIP(ByVal internal As SdnsIP) As SdnsIP
        For Each kv In NatAliases
            If kv.Value = internal Then Return kv.Key
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Walks the input from its last byte to its first, XORing each byte with the previous output
    ''' byte and starting from 187. For input {1, 2}: 2 Xor 187 = 185, then 1 Xor 185 = 184, so the
    ''' output is {185, 184}, then Base64.
    ''' </summary>
    Private Function SillyXOREncode(ByVal b As Byte()) As String
        Dim b2 = New Byte(b.Length - 1) {}
        Dim x = CByte(187)
        For i = 0 To b.Length - 1
            x = b(b.Length - i - 1) Xor x
            b2(i) = x
        Next
        Return Convert.ToBase64String(b2)
    End Function

    ''' <summary>
    ''' Undoes SillyXOREncode. Each output byte is the input byte XORed with the previous input byte
    ''' (187 for the first), filled from the end. Tracing {185, 184}: 185 Xor 187 = 2 goes last, and
    ''' 184 Xor 185 = 1 goes first.
    ''' </summary>
    Private Function SillyXORDecode(ByVal s As String) As Byte()
        Dim b = Convert.FromBase64String(s)
        Dim b2 = New Byte(b.Length - 1) {}
        Dim x = CByte(187)
        For i = 0 To b.Length - 1
            b2(b.Length - i - 1) = b(i) Xor x
            x = b(i)
        Next
        Return b2
    End Function

    Private Shared Function GetPrefix(ByVal mask As Byte()) As Byte
        For x = 0 To 3
            Dim b = mask(x)
            If b = &HFF Then Continue For
            For i = 7 To 1 Step -1
                b >>= 1
                If (b And 1) = 1 Then
                    Return CByte(x * 8 + i)
                End If
            Next
            Return CByte(x * 8)
        Next
        Return 32
    End Function

    ''' <summary>
    ''' Writes the JSON form produced through SerializeState under the "options" key.
    ''' </summary>
    Friend Sub Save()
        Database.SetJson("options", JsonMapX.Serialize(Of ServerConfig)(Me))
    End Sub

    ''' <summary>
    ''' Lists the machine's unicast addresses, leaving out loopback, unspecified and link-local
    ''' ones. When onlyUp is True, it also leaves out addresses on interfaces that are not up. IPv4
    ''' entries carry a prefix length worked out from their mask.
    ''' </summary>
    Friend Shared Function GetLocalAddresses(ByVal onlyUp As Boolean) As List(Of LocalAddress)
        Dim lst As New List(Of LocalAddress)
        Dim ifs As NetworkInformation.NetworkInterface()
        ' If the interfaces cannot be listed, an empty array is used, so the method returns an
        ' empty list instead of throwing.
        Try
            ifs = NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
        Catch
            ifs = New NetworkInformation.NetworkInterface() {}
        End Try
        For Each i In ifs
            For Each ip As NetworkInformation.UnicastIPAddressInformation In i.GetIPProperties.UnicastAddresses
                If IPAddress.IsLoopback(ip.Address) Then Continue For
                ' The interface's state is checked once per address, so every address on an
                ' interface that is down is skipped.
                If onlyUp AndAlso i.OperationalStatus <> NetworkInformation.OperationalStatus.Up Then Continue For
                Dim b = ip.Address.GetAddressBytes
                Dim a As New LocalAddress
                a.Address = SdnsIP.FromBytes(b)
                If a.Address.IsIPv4() Then
                    If (b(0) = 0 AndAlso b(1) = 0 AndAlso b(2) = 0 AndAlso b(3) = 0) OrElse (b(0) = 169 And b(1) = 254) Then
                        Continue For
                    End If
                    ' A missing mask gives prefix length 0.
                    a.PrefixLength = If(ip.IPv4Mask Is Nothing, CByte(0), GetPrefix(ip.IPv4Mask.GetAddressBytes()))
                Else
                    ' Skips IPv6 link-local addresses and those whose first four bytes are 20 01
                    ' 00 00. IPv6 entries always get prefix length 0.
                    If ip.Address.IsIPv6LinkLocal OrElse (b(0) = &H20 And b(1) = 1 And b(2) = 0 And b(3) = 0) Then
                        Continue For
                    End If
                    a.PrefixLength = 0
                End If
                lst.Add(a)
            Next
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Parses the stored "options" text as XML and loads it without plug-ins. The Boolean result of
    ''' LoadFromXml is not checked here.
    ''' </summary>
    Friend Shared Function Load() As ServerConfig
        Load = New ServerConfig
        Dim x = New XmlDocument
        x.LoadXml(Database.GetText("options"))
        Load.LoadFromXml(x, False)
    End Function

    ''' <summary>
    ''' Returns False, with no field changed, when there is no "config" element. Otherwise it resets
    ''' to defaults and reads each section that is present, passing the current field as the
    ''' fallback for each attribute, so a missing attribute keeps its default.
    ''' </summary>
    Friend Function LoadFromXml(ByVal x As XmlDocument, ByVal loadPlugIns As Boolean) As Boolean
        Dim root As XmlElement
        Try
            root = x("config")
        Catch
            Return False
        End Try
        If root Is Nothing Then Return False
        ' The reset must come after the root check and before any section is read, so that absent
        ' sections and attributes are left at their defaults.
        ResetDefaults()
        Dim ver = New Version(XmlAttributeHelper.GetStringAttribute(root, "Version", "1.0.0.0"))

        Dim x1 = root("General")
        If Not x1 Is Nothing Then
            If x1.HasAttribute("ServerName") Then DomName.TryParse(x1.GetAttribute("ServerName"), ServerName, False)
            TrayBarEnabled = XmlAttributeHelper.GetBoolAttribute(x1, "TrayBar", TrayBarEnabled)
        End If

        Dim xDns = root("DNS")
        If Not xDns Is Nothing Then
            x1 = xDns("Inbound")
            If Not x1 Is Nothing Then
                Dim port = CUShort(XmlAttributeHelper.GetIntAttribute(x1, "Port", 53))
                ' Whatever the Inbound element holds replaces the default endpoint. Every endpoint
                ' gets the same Port, which defaults to 53.
                ListenEndpoints.Clear()
                If XmlAttributeHelper.GetBoolAttribute(x1, "ListenAll", True) Then
                    ListenEndpoints.Add(New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.IP, .IsAnyAddress = True, .Port = port})
                Else
                    For Each ip In ParseIPList(x1)
                        ListenEndpoints.Add(New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.IP, .Address = ip, .Port = port})
                    Next
                End If
                MaxTcpConnections = XmlAttributeHelper.GetIntAttribute(x1, "MaxTCP", MaxTcpConnections)
                ' RoundRobin is also read from Misc later. When both elements are present, the
                ' value from Misc is the one kept.
                RoundRobin = XmlAttributeHelper.GetBoolAttribute(x1, "RoundRobin", RoundRobin)
            End If
            x1 = xDns("Outbound")
            If Not x1 Is Nothing Then
                OutboundViaIPv4 = XmlAttributeHelper.GetBoolAttribute(x1, "ViaIPv4", OutboundViaIPv4)
                OutboundViaIPv6 = XmlAttributeHelper.GetBoolAttribute(x1, "ViaIPv6", OutboundViaIPv6)
                SdnsIPv4.TryParse(XmlAttributeHelper.GetStringAttribute(x1, "FromIPv4", ""), OutboundIPv4)
                SdnsIPv6.TryParse(XmlAttributeHelper.GetStringAttribute(x1, "FromIPv6", ""), OutboundIPv6)
                ' Four stored layouts for the outbound UDP port are recognised, tried in this
                ' order. The first one found decides how RandomUdpPort and UdpPort are set.
                If x1.HasAttribute("PortUDPRandom") Then
                    RandomUdpPort = XmlAttributeHelper.GetBoolAttribute(x1, "PortUDPRandom", RandomUdpPort)
                    UdpPort = XmlAttributeHelper.GetIntAttribute(x1, "PortUDP", UdpPort)
                ElseIf x1.HasAttribute("UDPPortPreAlloc") Then
                    ' This layout stores the opposite flag: a pre-allocation value of True means
                    ' RandomUdpPort is False.
                    RandomUdpPort = Not XmlAttributeHelper.GetBoolAttribute(x1, "UDPPortPreAlloc", Not RandomUdpPort)
                    UdpPort = XmlAttributeHelper.GetIntAttribute(x1, "UDPPortFirst", UdpPort)
                ElseIf x1.HasAttribute("PortCount") Then
                    ' In this single-line If, both statements before Else belong to Then. PortUDP
                    ' 0 gives a random port with UdpPort 35053, while 5300 gives a fixed port
                    ' 5300.
                    UdpPort = XmlAttributeHelper.GetIntAttribute(x1, "PortUDP", UdpPort) : If UdpPort = 0 Then RandomUdpPort = True : UdpPort = 35053 Else RandomUdpPort = False
                Else
                    UdpPort = XmlAttributeHelper.GetIntAttribute(x1, "PortUDP", UdpPort) : If UdpPort = 0 Then RandomUdpPort = True : UdpPort = 35053 Else RandomUdpPort = False
                End If
                RecursionMatchRespIP = XmlAttributeHelper.GetBoolAttribute(x1, "MatchResponseIP", RecursionMatchRespIP)
            End If
            x1 = xDns("Recursion")
            If Not x1 Is Nothing Then
                ' The recursion list is replaced as a whole by the list parsed from this element.
                RecursionAcl = AccessList.FromXML(x1)
                RecursionMaxParallel = XmlAttributeHelper.GetIntAttribute(x1, "MaxParallel", RecursionMaxParallel)
                ' MatchResponseIP may appear under Outbound, Recursion and Misc. Each later
                ' element overrides the earlier ones.
                RecursionMatchRespIP = XmlAttributeHelper.GetBoolAttribute(x1, "MatchResponseIP", RecursionMatchRespIP)
                RecursionDns0x20 = XmlAttributeHelper.GetBoolAttribute(x1, "Dns0x20", RecursionDns0x20)
            End If
            x1 = xDns("Forwarding")
            If Not x1 Is Nothing Then
                HasExtendedForward = False
                HasShadowForward = False
                For Each xF In XmlAttributeHelper.GetChildElementsByName(x1, "Forward")
                    Dim fwd = New ForwardZone
                    fwd.DomainName = DomName.Parse(xF.GetAttribute("domain"), True)
                    fwd.Extended = XmlAttributeHelper.GetBoolAttribute(xF, "extended", False)
                    fwd.Shadow = XmlAttributeHelper.GetBoolAttribute(xF, "shadow", False)
                    ' Before version 5.4, shadowAA was stored as an integer: values below 3 mean
                    ' True, and a missing value (3) means False. From 5.4 on it is a Boolean.
                    If ver.Major < 5 Or (ver.Major = 5 AndAlso ver.Minor < 4) Then
                        fwd.ShadowAA = XmlAttributeHelper.GetIntAttribute(xF, "shadowAA", 3) < 3
                    Else
                        fwd.ShadowAA = XmlAttributeHelper.GetBoolAttribute(xF, "shadowAA", False)
                    End If
                    fwd.Addresses = New SortedItemList(Of SdnsIP)
                    For Each xI In XmlAttributeHelper.GetChildElementsByName(xF, "ip")
                        fwd.Addresses.Add(SdnsIP.Parse(xI.InnerText))
                    Next
                    ' A second forward zone with the same domain makes this Add throw. Nothing
                    ' catches it, so LoadFromXml fails part way through.
                    ForwardZones.Add(fwd.DomainName, fwd)
                    If fwd.Extended Then HasExtendedForward = True
                    If fwd.Shadow Then HasShadowForward = True
                Next
            End If
            x1 = xDns("ResponseFiltering")
            If Not x1 Is Nothing Then
                ResponseFilterEnabled = XmlAttributeHelper.GetBoolAttribute(x1, "Enabled", ResponseFilterEnabled)
                ' Only the Items of each parsed list are kept, as NameLists.
                RemoveFilter = AccessList.FromXML(x1("Remove")).Items
                TrustedFilter = AccessList.FromXML(x1("Trusted")).Items
            End If
            x1 = xDns("Caching")
            If Not x1 Is Nothing Then
                CacheEnabled = XmlAttributeHelper.GetBoolAttribute(x1, "Enabled", CacheEnabled)
                CacheMaxTtl = XmlAttributeHelper.GetIntAttribute(x1, "MaxTTL", CacheMaxTtl)
                CacheMaxNegativeTtl = XmlAttributeHelper.GetIntAttribute(x1, "MaxNegativeTTL", CacheMaxNegativeTtl)
                CacheMinTtl = XmlAttributeHelper.GetIntAttribute(x1, "MinTTL", CacheMinTtl)
                CacheMaxRecords = XmlAttributeHelper.GetIntAttribute(x1, "MaxRecords", CacheMaxRecords)
                CacheReload = XmlAttributeHelper.GetBoolAttribute(x1, "Reload", CacheReload)
            End If
            x1 = xDns("ZoneTransfers")
            If Not x1 Is Nothing Then
                ' Before 5.2.25, the ZoneTransfers element itself was the address list. Later
                ' versions put the keys under AllowKeys and the addresses under AllowIPs.
                If ver < New Version(5, 2, 25) Then
                    ZoneTransferAcl = AccessList.FromXML(x1)
                Else
                    ZoneTransferKeys = New Dictionary(Of DomName, MasterKeyInfo)
                    ' One Try covers the whole key loop. A bad key stops reading the keys after
                    ' it, but keeps those already added.
                    Try
                        For Each xK In XmlAttributeHelper.GetChildElementsByName(x1("AllowKeys"), "Key")
                            Dim tk As New MasterKeyInfo
                            tk.KeyName = DomName.Parse(xK.GetAttribute("Name"), True)
                            tk.Algorithm = MasterKeyInfo.ParseAlgorithm(xK.GetAttribute("Algorithm"))
                            Dim str = xK.GetAttribute("Secret")
                            ' Before 5.2.26, secrets are plain Base64. From then on, "#" marks
                            ' plain Base64 after that sign, and anything else is SillyXORDecode
                            ' output.
                            If ver < New Version(5, 2, 26) Then
                                tk.SetSecretBase64(str)
                            ElseIf str.StartsWith("#") Then
                                tk.SetSecretBase64(str.Substring(1))
                            Else
                                tk.Secret = SillyXORDecode(str)
                            End If
                            ZoneTransferKeys.Add(tk.KeyName, tk)
                        Next
                    Catch
                    End Try
                    ' If AllowIPs cannot be parsed, ZoneTransferAcl keeps its default.
                    Try
                        ZoneTransferAcl = AccessList.FromXML(x1("AllowIPs"))
                    Catch
                    End Try
                End If
                OneRecordPerMessage = XmlAttributeHelper.GetBoolAttribute(x1, "OneRecPerMsg", OneRecordPerMessage)
            End If
            x1 = xDns("MasterSlave")
            If Not x1 Is Nothing Then
                SlaveAddresses = ParseIPList(x1("Slaves"))
                UnsignedZoneTransfer = XmlAttributeHelper.GetBoolAttribute(x1("Slaves"), "UnsignedZT", UnsignedZoneTransfer)
                MasterServers = New Dictionary(Of SdnsIP, MasterServer)
                ' Before 5.2.25, masters were a bare address list with no TSIG keys, and the
                ' verify interval was an attribute of MasterSlave itself.
                If ver < New Version(5, 2, 25) Then
                    For Each ip In ParseIPList(x1("Masters"))
                        MasterServers.Add(ip, New MasterServer With {.Address = ip})
                    Next
                    ' The verify interval has a floor of 3600: a stored 600 becomes 3600.
                    SlaveVerifyInterval = Math.Max(3600, XmlAttributeHelper.GetIntAttribute(x1, "SlaveVerifyIV", SlaveVerifyInterval))
                Else
                    For Each xS In XmlAttributeHelper.GetChildElementsByName(x1("Masters"), "Server")
                        ' Each server has its own Try, so a bad entry or a duplicate address skips
                        ' only that server.
                        Try
                            Dim master = New MasterServer With {.Address = SdnsIP.Parse(xS.GetAttribute("IP"))}
                            If xS.HasAttribute("KeyName") Then
                                master.TSigKey = New MasterKeyInfo With {.KeyName = DomName.Parse(xS.GetAttribute("KeyName"), True), .Algorithm = MasterKeyInfo.ParseAlgorithm(xS.GetAttribute("KeyAlgorithm"))}
                                Dim str = xS.GetAttribute("KeySecret")
                                If ver < New Version(5, 2, 26) Then
                                    master.TSigKey.SetSecretBase64(str)
                                ElseIf str.StartsWith("#") Then
                                    master.TSigKey.SetSecretBase64(str.Substring(1))
                                Else
                                    master.TSigKey.Secret = SillyXORDecode(str)
                                End If
                            End If
                            MasterServers.Add(master.Address, master)
                        Catch
                        End Try
                    Next
                    ' Here the verify interval is read from the Masters element, with the same
                    ' floor of 3600.
                    SlaveVerifyInterval = Math.Max(3600, XmlAttributeHelper.GetIntAttribute(x1("Masters"), "VerifyIV", SlaveVerifyInterval))
                End If
            End If
            x1 = xDns("SecondaryZones")
            If Not x1 Is Nothing Then
                OnlyPrimaryNotify = XmlAttributeHelper.GetBoolAttribute(x1, "OnlyPrimIPNotify", OnlyPrimaryNotify)
                SecondaryUseIxfr = XmlAttributeHelper.GetBoolAttribute(x1, "UseIXFR", SecondaryUseIxfr)
                MinSoaRefresh = XmlAttributeHelper.GetIntAttribute(x1, "MinSOARefresh", MinSoaRefresh)
                MinSoaRetry = XmlAttributeHelper.GetIntAttribute(x1, "MinSOARetry", MinSoaRetry)
                MinSoaExpire = XmlAttributeHelper.GetIntAttribute(x1, "MinSOAExpire", MinSoaExpire)
                SecondaryMaxParallel = XmlAttributeHelper.GetIntAttribute(x1, "MaxParallel", SecondaryMaxParallel)
                ExpiredRetry = XmlAttributeHelper.GetIntAttribute(x1, "ExpiredRetry", ExpiredRetry)
                RefreshPerSec = XmlAttributeHelper.GetIntAttribute(x1, "RefreshPerSec", RefreshPerSec)
            End If
            x1 = xDns("ZoneVersions")
            If Not x1 Is Nothing Then
                ' A missing Retain gives the literal 25, not the current field.
                ZoneVersionsRetain = XmlAttributeHelper.GetIntAttribute(x1, "Retain", 25)
            End If
            x1 = xDns("NATIPAlias")
            If Not x1 Is Nothing Then
                NatAliasEnabled = XmlAttributeHelper.GetBoolAttribute(x1, "Enabled", NatAliasEnabled)
                Dim x2 = x1("Aliases")
                If Not x2 Is Nothing Then
                    ' The alias table is replaced only when an Aliases element exists. A repeated
                    ' External address makes SortedList.Add throw, and nothing catches it.
                    NatAliases = New SortedList(Of SdnsIP, SdnsIP)
                    For Each xA In XmlAttributeHelper.GetChildElementsByName(x2, "Alias")
                        NatAliases.Add(SdnsIP.Parse(xA.GetAttribute("External")), SdnsIP.Parse(xA.GetAttribute("Internal")))
                    Next
                End If
                NatLanIPs = AccessList.FromXML(x1("LANIPs")).Items
                NatSelfOnLan = XmlAttributeHelper.GetBoolAttribute(x1, "SelfOnLAN", NatSelfOnLan)
            End If
            x1 = xDns("SuspendedZones")
            If Not x1 Is Nothing Then
                ' XML stores the action as its integer value, cast straight to the enum without a
                ' range check.
                SuspendedAction = CType(XmlAttributeHelper.GetIntAttribute(x1, "Action", SuspendedAction), SuspendedAction2)
                If x1.HasAttribute("SynthA") Then
                    SdnsIPv4.TryParse(x1.GetAttribute("SynthA"), SuspendedSynthA)
                End If
                If x1.HasAttribute("SynthAAAA") Then
                    SdnsIPv6.TryParse(x1.GetAttribute("SynthAAAA"), SuspendedSynthAaaa)
                End If
                If x1.HasAttribute("SynthMX") Then
                    DomName.TryParse(x1.GetAttribute("SynthMX"), SuspendedSynthMx, False)
                End If
                If x1.HasAttribute("SynthTXT") Then
                    SuspendedSynthTxt = PascalString.Parse(x1.GetAttribute("SynthTXT"))
                End If
            End If
            x1 = xDns("LameRequests")
            If Not x1 Is Nothing Then
                LameAction = CType(XmlAttributeHelper.GetIntAttribute(x1, "Action", LameAction), LameAction2)
                If x1.HasAttribute("SynthA") Then
                    SdnsIPv4.TryParse(x1.GetAttribute("SynthA"), LameSynthA)
                End If
                If x1.HasAttribute("SynthAAAA") Then
                    SdnsIPv6.TryParse(x1.GetAttribute("SynthAAAA"), LameSynthAaaa)
                End If
                If x1.HasAttribute("SynthMX") Then
                    DomName.TryParse(x1.GetAttribute("SynthMX"), LameSynthMx, False)
                End If
                If x1.HasAttribute("SynthTXT") Then
                    LameSynthTxt = PascalString.Parse(x1.GetAttribute("SynthTXT"))
                End If
            End If
            x1 = xDns("NXDomain")
            If Not x1 Is Nothing Then
                NxDomainEnabled = XmlAttributeHelper.GetBoolAttribute(x1, "Enabled", NxDomainEnabled)
                If x1.HasAttribute("IPv4") Then
                    SdnsIPv4.TryParse(x1.GetAttribute("IPv4"), NxDomainIPv4)
                End If
                If x1.HasAttribute("IPv6") Then
                    SdnsIPv6.TryParse(x1.GetAttribute("IPv6"), NxDomainIPv6)
                End If
                If x1.HasAttribute("TXT") Then
                    NxDomainTxt = PascalString.Parse(x1.GetAttribute("TXT"))
                End If
                NxDomainOnlyWww = XmlAttributeHelper.GetBoolAttribute(x1, "OnlyWWW", NxDomainOnlyWww)
                ' The same setting was named OnlyNonAA before 5.2.107, and ExceptAA from then on.
                NxDomainExceptAa = XmlAttributeHelper.GetBoolAttribute(x1, If(ver < New Version(5, 2, 107), "OnlyNonAA", "ExceptAA"), NxDomainExceptAa)
                NxDomainExceptDnsbl = XmlAttributeHelper.GetBoolAttribute(x1, "ExceptDNSBL", NxDomainExceptDnsbl)
                Dim x2 = x1("ExceptIPs")
                If Not x2 Is Nothing Then
                    NxDomainExceptIPs = AccessList.FromXML(x2).Items
                End If
                x2 = x1("ExceptDomains")
                If Not x2 Is Nothing Then
                    NxDomainExceptDomains = New Dictionary(Of DomName, Object)
                    ' Only child elements named "domain", in any letter case, whose text parses as
                    ' a name are kept. A repeated name makes Add throw.
                    For Each xDom In x2.ChildNodes
                        Dim xDEl = TryCast(xDom, XmlElement)
                        If Not xDEl Is Nothing Then
                            Dim d As DomName
                            If xDEl.Name.ToLower = "domain" AndAlso DomName.TryParse(xDEl.InnerText, d, True) Then
                                NxDomainExceptDomains.Add(d, Nothing)
                            End If
                        End If
                    Next
                End If
            End If
            ' The TSIG update keys moved from a TSIGKeys element to TSIGUpdates at 5.2.26.
            If ver < New Version(5, 2, 26) Then
                x1 = xDns("TSIGKeys")
            Else
                x1 = xDns("TSIGUpdates")
            End If
            If Not x1 Is Nothing Then
                For Each xK In XmlAttributeHelper.GetChildElementsByName(x1, "Key")
                    Dim key As New TSigUpdateKey
                    key.KeyName = DomName.Parse(xK.GetAttribute("Name"), False)
                    Dim val As String
                    ' Keys in the older layout have no algorithm attribute and are all HMAC-MD5.
                    ' Their secret is read from Value instead of Secret.
                    If ver < New Version(5, 2, 26) Then
                        key.Algorithm = MasterKeyInfo.TsigStatus.HmacMD5
                        val = xK.GetAttribute("Value")
                    Else
                        key.Algorithm = MasterKeyInfo.ParseAlgorithm(XmlAttributeHelper.GetStringAttribute(xK, "Algorithm", ""))
                        ' A key whose algorithm does not parse to a non-zero value is left out.
                        If key.Algorithm = 0 Then Continue For
                        val = xK.GetAttribute("Secret")
                    End If
                    ' Unlike zone-transfer keys, secrets here use the "#"-or-XOR rule in every
                    ' version.
                    If val.StartsWith("#") Then
                        key.SetSecretBase64(val.Substring(1))
                    Else
                        key.Secret = SillyXORDecode(val)
                    End If
                    key.AllowUpdate = CType(XmlAttributeHelper.GetIntAttribute(xK, "AllowUpdate", TSigUpdateKey.UpdateScope.All), TSigUpdateKey.UpdateScope)
                    ' Domain children are read only when the key's scope is not All; for All they
                    ' are ignored.
                    If key.AllowUpdate <> TSigUpdateKey.UpdateScope.All Then
                        For Each dom In XmlAttributeHelper.GetChildElementsByName(xK, "Domain")
                            key.Domains.Add(DomName.Parse(dom.InnerText, True))
                        Next
                    End If
                    ' A repeated key name makes this Add throw, and nothing catches it.
                    TSigUpdateKeys.Add(key.KeyName, key)
                Next
            End If
            x1 = xDns("Misc")
            If Not x1 Is Nothing Then
                RoundRobin = XmlAttributeHelper.GetBoolAttribute(x1, "RoundRobin", RoundRobin)
                SendNotify = XmlAttributeHelper.GetBoolAttribute(x1, "SendNotify", SendNotify)
                AutoUpdateRoot = XmlAttributeHelper.GetBoolAttribute(x1, "AutoUpdateRoot", AutoUpdateRoot)
                StandardEmptyZones = XmlAttributeHelper.GetBoolAttribute(x1, "StandardEmptyZones", StandardEmptyZones)
                EdnsPayload = CUShort(XmlAttributeHelper.GetIntAttribute(x1, "EDNSPayLoad", EdnsPayload))
                BindVersionEnabled = XmlAttributeHelper.GetBoolAttribute(x1, "BINDVer", BindVersionEnabled)
                BindVersionText = PascalString.Parse(XmlAttributeHelper.GetStringAttribute(x1, "BINDVerTXT", ""))
                LccEnabled = XmlAttributeHelper.GetBoolAttribute(x1, "LCC", LccEnabled)
                LccMax = XmlAttributeHelper.GetIntAttribute(x1, "LCCMax", LccMax)
                ' The older single IgnoreRootRequests flag maps to UdpRootProc 1 (True) or 0, and
                ' the other three settings are cleared.
                If x1.HasAttribute("IgnoreRootRequests") Then
                    UdpRootProc = If(XmlAttributeHelper.GetBoolAttribute(x1, "IgnoreRootRequests", False), 1, 0)
                    UdpRootLog = False
                    UdpAnyProc = 0
                    UdpAnyLog = False
                Else
                    UdpRootProc = XmlAttributeHelper.GetIntAttribute(x1, "UdpRootProc", 0)
                    UdpRootLog = XmlAttributeHelper.GetBoolAttribute(x1, "UdpRootLog", False)
                    UdpAnyProc = XmlAttributeHelper.GetIntAttribute(x1, "UdpAnyProc", 0)
                    UdpAnyLog = XmlAttributeHelper.GetBoolAttribute(x1, "UdpAnyLog", False)
                End If
                RecursionMatchRespIP = XmlAttributeHelper.GetBoolAttribute(x1, "MatchResponseIP", RecursionMatchRespIP)
            End If
        End If
        ' When plug-ins are requested, ServerHost.Plugins is replaced by a new collection even if
        ' the XML has no PlugIns element. The version is passed on so that the plug-in loader can
        ' handle old layouts.
        If loadPlugIns Then
            ServerHost.Plugins = New PlugInCollection
            x1 = root("PlugIns")
            If Not x1 Is Nothing Then ServerHost.Plugins.LoadFromXml(x1, ver)
        End If

        x1 = root("HTTPAPI")
        If Not x1 Is Nothing Then
            HttpApiEnabled = XmlAttributeHelper.GetBoolAttribute(x1, "Enabled", HttpApiEnabled)
            Dim s = x1.GetAttribute("Password")
            ' A password starting with "#" is plain text after that sign. Anything else is
            ' XOR-encoded Base64 read as UTF-8.
            If Left(s, 1) = "#" Then
                HttpApiPassword = s.Substring(1)
            Else
                HttpApiPassword = Text.Encoding.UTF8.GetString(SillyXORDecode(s))
            End If
            ' The API is switched off unless its ACL admits all addresses.
            If Not AccessList.FromXML(x1("ACL")).AllIn Then HttpApiEnabled = False
            If ver < New Version(5, 3, 0) Then
                Dim aa As Boolean
                Dim ip As SdnsIP
                ' Before 5.3, the API stored an IP and a port. "*" or an any-address becomes a "*"
                ' host, and port 80 adds no port part, so any-address with port 8053 gives host
                ' "*" and ":8053".
                If x1.GetAttribute("IP") = "*" Then
                    aa = True
                Else
                    If SdnsIP.TryParse(x1.GetAttribute("IP"), ip) Then aa = (ip = SdnsIPv4.Any) Or (ip = SdnsIPv6.Any)
                End If
                Dim prt = XmlAttributeHelper.GetIntAttribute(x1, "Port", +0)
                ' The listener takes a prefix ending in "/". An address that does not parse keeps the
                ' default's loopback host.
                HttpApiPrefix = "http://" & If(aa, "*", If(ip Is Nothing, "127.0.0.1", ip.ToString())) & If(prt <> 80, ":" & prt, "") & "/"
                ' Old configurations had no auth setting: a non-empty password turns on mode 1,
                ' and no password gives 0.
                HttpApiAuth = If(HttpApiPassword.Length <> 0, 1, 0)
                HttpApiWinUser = False
                HttpApiUserId = "admin"
            Else
                HttpApiPrefix = XmlAttributeHelper.GetStringAttribute(x1, "Prefix", HttpApiPrefix)
                HttpApiAuth = XmlAttributeHelper.GetIntAttribute(x1, "Auth", HttpApiAuth)
                HttpApiWinUser = XmlAttributeHelper.GetBoolAttribute(x1, "WinUser", HttpApiWinUser)
                HttpApiUserId = XmlAttributeHelper.GetStringAttribute(x1, "UserID", HttpApiUserId)
            End If
            ' Unlike ResetDefaults, a missing CorsEnable here means True. The origins list comes
            ' from a comma-separated attribute.
            CorsEnabled = XmlAttributeHelper.GetBoolAttribute(x1, "CorsEnable", True)
            CorsOrigins = New List(Of String)(XmlAttributeHelper.GetStringAttribute(x1, "CorsOrigins", "https://console.example").Split(","c))
            HttpApiEnableV1 = XmlAttributeHelper.GetBoolAttribute(x1, "EnableV1", HttpApiEnabled)
        End If

        x1 = root("Log")
        If Not x1 Is Nothing Then
            Dim x2 = x1("Details")
            If Not x2 Is Nothing Then
                LogRecords = XmlAttributeHelper.GetBoolAttribute(x2, "Records", LogRecords)
                LogEdns0 = XmlAttributeHelper.GetBoolAttribute(x2, "EDNS0", LogEdns0)
                LogOutgoing = XmlAttributeHelper.GetBoolAttribute(x2, "Outgoing", LogOutgoing)
                LogBlocked = XmlAttributeHelper.GetBoolAttribute(x2, "Blocked", LogBlocked)
                LogOnlyErrors = XmlAttributeHelper.GetBoolAttribute(x2, "OnlyErrors", LogOnlyErrors)
                LogIdnNative = XmlAttributeHelper.GetBoolAttribute(x2, "IDNNative", LogIdnNative)
            End If
            x2 = x1("Files")
            If Not x2 Is Nothing Then
                ' Rotation values are stored as integers here, not as the names JSON uses.
                LogFilesBegin = CType(XmlAttributeHelper.GetIntAttribute(x2, "Begin", CInt(LogFilesBegin)), LogRotation)
                LogFilesRecycle = CType(XmlAttributeHelper.GetIntAttribute(x2, "Recycle", CInt(LogFilesRecycle)), LogRotation)
                LogFilesRaw = XmlAttributeHelper.GetBoolAttribute(x2, "Raw", LogFilesRaw)
                LogFilesHttpFullReq = XmlAttributeHelper.GetBoolAttribute(x2, "HttpFullReq", LogFilesHttpFullReq)
                If x2.HasAttribute("Path") Then LogFilesPath = x2.GetAttribute("Path")
            End If
            x2 = x1("SyslogServer")
            If Not x2 Is Nothing Then
                SyslogEnabled = XmlAttributeHelper.GetBoolAttribute(x2, "Enabled", SyslogEnabled)
                ' Syslog is switched off when no address was stored, whatever Enabled says.
                If x2.HasAttribute("IP") Then SyslogIP = SdnsIP.Parse(x2.GetAttribute("IP"))
                SyslogPort = XmlAttributeHelper.GetIntAttribute(x2, "Port", SyslogPort)
                If SyslogIP Is Nothing Then SyslogEnabled = False
            End If
            x2 = x1("ActiveLog")
            If Not x2 Is Nothing Then
                ActiveLogLines = XmlAttributeHelper.GetIntAttribute(x2, "Lines", ActiveLogLines)
                ActiveLogBuffer = XmlAttributeHelper.GetBoolAttribute(x2, "Buffer", ActiveLogBuffer)
            End If
            x2 = x1("WinEvents")
            If Not x2 Is Nothing Then
                WinEventsEnabled = XmlAttributeHelper.GetBoolAttribute(x2, "Write", WinEventsEnabled)
                WinEventsExclude = New List(Of Integer)
                ' The exclude list is comma separated and parsed with Integer.Parse, so a
                ' non-numeric entry throws out of LoadFromXml.
                Dim ls = XmlAttributeHelper.GetStringAttribute(x2, "Exclude", "")
                If ls.Length > 0 Then
                    Dim sa = ls.Split(","c)
                    For i = 0 To sa.Length - 1
                        WinEventsExclude.Add(Integer.Parse(sa(i)))
                    Next
                End If
            End If
        End If

        x1 = root("RemoteMan")
        If Not x1 Is Nothing Then
            RemoteManEnabled = XmlAttributeHelper.GetBoolAttribute(x1, "Enabled", RemoteManEnabled)
            ' "*" is the default. Together with the any-address check below, any address that is
            ' not specific becomes Nothing.
            Dim sa As String = XmlAttributeHelper.GetStringAttribute(x1, "IP", "*")
            RemoteManIP = If(sa = "*", Nothing, SdnsIP.Parse(sa))
            If Not RemoteManIP Is Nothing Then
                If RemoteManIP = SdnsIPv4.Any OrElse RemoteManIP = SdnsIPv6.Any Then RemoteManIP = Nothing
            End If
            RemoteManPort = XmlAttributeHelper.GetIntAttribute(x1, "Port", RemoteManPort)
            sa = x1.GetAttribute("Password")
            ' A missing or empty password keeps the default Nothing. Otherwise "#" means plain
            ' text to hash, and anything else is stored Base64 bytes.
            If Not String.IsNullOrEmpty(sa) Then
                If sa(0) = "#" Then
                    RemoteManPassword = HashPassword(sa.Substring(1))
                Else
                    RemoteManPassword = Convert.FromBase64String(sa)
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Collects the text of every "ip" child as an address. A Nothing node gives an empty list
    ''' instead of throwing.
    ''' </summary>
    Public Function ParseIPList(ByVal node As XmlElement) As SortedItemList(Of SdnsIP)
        Dim ipr As New SortedItemList(Of SdnsIP)
        If node Is Nothing Then Return ipr
        For Each xIP In XmlAttributeHelper.GetChildElementsByName(node, "ip")
            ipr.Add(SdnsIP.Parse(xIP.InnerText))
        Next
        Return ipr
    End Function

    Partial Public NotInheritable Class ForwardZone
        Inherits JsonSerializableBase

        ''' <summary>
        ''' One forwarding rule: the domain it covers, the servers it forwards to, and its Extended,
        ''' Shadow and ShadowAA flags. The owning dictionary is keyed by DomainName.
        ''' </summary>
        Friend DomainName As DomName
        Friend Addresses As SortedItemList(Of SdnsIP)
        Friend Extended As Boolean
        Friend Shadow As Boolean
        Friend ShadowAA As Boolean

        ''' <summary>
        ''' The three flags default to False when absent. The addresses are written as a string
        ''' array and parsed back through ParseMasterAddresses.
        ''' </summary>
        Public Overrides Sub SerializeState(ByVal opts As JsonMapX.Mapper)
            opts.Map("Domain", DomainName)
            opts.MapDef("Extended", Extended, False)
            opts.MapDef("Shadow", Shadow, False)
            opts.MapDef("ShadowAA", ShadowAA, False)
            opts.MapStringArray(Of SortedItemList(Of SdnsIP))("IP", Addresses, Function(lst) lst, AddressOf ParseMasterAddresses)
        End Sub
    End Class

    ''' <summary>
    ''' One address found by GetLocalAddresses. PrefixLength is 0 for IPv6 addresses and for IPv4
    ''' addresses without a mask.
    ''' </summary>
    Friend NotInheritable Class LocalAddress
        Friend Address As SdnsIP
        Friend PrefixLength As Byte
    End Class

    ''' <summary>
    ''' A master server to take zone transfers from, with an optional TSIG key. It is ordered by
    ''' address alone.
    ''' </summary>
    Friend NotInheritable Class MasterServer
        Inherits JsonSerializableBase
        Implements IComparable(Of MasterServer)

        Friend Address As SdnsIP
        Friend TSigKey As MasterKeyInfo

        ''' <summary>
        ''' Shows the address, followed by the key name in parentheses when a key is set.
        ''' </summary>
        Public Overrides Function ToString() As String
            If TSigKey IsNot Nothing Then
                Return Address.ToString() & " (" & TSigKey.KeyName.ToString(False) & ")"
            Else
                Return Address.ToString()
            End If
        End Function

        ''' <summary>
        ''' Compares only the addresses, so two masters with the same address but different keys
        ''' count as equal.
        ''' </summary>
        Public Function CompareTo(ByVal other As MasterServer) As Integer Implements IComparable(Of MasterServer).CompareTo
            Return Address.CompareTo(other.Address)
        End Function

        ''' <summary>
        ''' TSigKey uses MapDefNull because a master can have no key.
        ''' </summary>
        Public Overrides Sub SerializeState(ByVal opts As JsonMapX.Mapper)
            opts.Map("IP", Address)
            opts.MapDefNull(Of MasterKeyInfo)("TSigKey", TSigKey)
        End Sub
    End Class
End Class
