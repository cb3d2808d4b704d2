Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The plug-in settings (the settings row "plugins"): JSON read and written, older XML and JSON read.</summary>
<Collection("Server")>
Public Class PluginConfigTests

    ''' <summary>
    ''' Taking the fixture ties the class to the shared server of the Server collection. It is not
    ''' stored because no test here uses its members.
    ''' </summary>
    Public Sub New(ByVal fixture As ServerFixture)
    End Sub

    Private Shared Function Rules(ByVal p As PluginSettings) As String
        ' Writes the rule tree back to JSON so that rules can be compared as whole strings, key
        ' order included.
        Return p.AskDNSWhen.ToJson().EncodeJson(False, 0)
    End Function

    Private Shared Function Decide(ByVal p As PluginSettings, ParamArray names As String()) As String
        Return String.Concat(names.Select(Function(n)
                                              Dim parts = n.Split(" "c)
                                              Dim q As New Query(Query.ResolutionKind.Normal, SdnsIP.Parse(If(parts.Length > 2, parts(2), "127.0.0.1")), DomName.Parse(parts(0), False),
                                                                 If(parts.Length > 1, CType([Enum].Parse(GetType(DNSRecType), parts(1)), DNSRecType), DNSRecType.A), parts.Length > 3, False, False, False, Nothing)
                                              Return If(p.AskDNSWhen.EvaluateAsync(q).Result, "1", "0")
                                          End Function))
    End Function

    <Fact>
    Public Sub JsonSettingsAreReadAndWrittenBackAsTheHostSavesThem()
        ' The rule list holds many rule types, including a negated IP list and a nested MatchAll
        ' list, so the round trip below covers each of them.
        Dim rule = "{""Type"":""RuleList"",""MatchAll"":false,""SubRules"":[" &
            "{""Type"":""QNameIs"",""Domain"":""*.example.com""},{""Type"":""QNameInList"",""Domains"":[""www.test"",""*.test""]}," &
            "{""Type"":""FromIpInList"",""Not"":true,""IPs"":[""192.0.2.0/24"",""198.51.100.7""]},{""Type"":""QTypeIs"",""RRType"":""MX""}," &
            "{""Type"":""FromIpIs"",""IPAddr"":""192.0.2.1""},{""Type"":""DateTimeIs"",""Period"":""I;09:00:00;17:00:00;1111100;A""}," &
            "{""Type"":""RA""},{""Type"":""FromIpInPlugIn"",""PlugInID"":""6f1c2a9e-1111-4c1e-9a55-000000000001""}," &
            "{""Type"":""PlugIn"",""PlugInID"":""6f1c2a9e-1111-4c1e-9a55-000000000001"",""QuestionID"":2,""QuestionConfig"":""x""}," &
            "{""Type"":""RuleList"",""MatchAll"":true,""SubRules"":[{""Type"":""FromIpV6""},{""Type"":""IsDNSBL""}]}]}"
        ' There are two instances: the first has AskDNS "When" and a rule, the second has "Never"
        ' and no rule. "LocalZones":1 puts one instance before the zones.
        Dim text = "{""Instances"":[{""ID"":""6f1c2a9e-1111-4c1e-9a55-000000000002"",""DisplayName"":""Host"",""Interface"":""GetHost"",""DLL"":""h.dll"",""TypeName"":""H"",""Config"":""c"",""AskDNS"":""When"",""AskDNSWhen"":" & rule & "}," &
                   "{""ID"":""6f1c2a9e-1111-4c1e-9a55-000000000001"",""DisplayName"":""DHCP"",""Interface"":""NoDNS"",""DLL"":""DHCPPlugIn.dll"",""TypeName"":""DHCPPlugIn"",""Config"":""<Config />"",""AskDNS"":""Never""}],""LocalZones"":1}"
        Dim c = PlugInCollection.Load(text)
        Assert.Equal(1, c.LocalZoneCount)
        Assert.Equal({"GetHost", "NoDNS"}, c.Instances.Select(Function(i) LookupKinds.KindNames.GetString(i.Info.Kind)))
        ' AskDNS "When" is read as UseDefault, which leaves the choice to the rule, and "Never" is
        ' read as False.
        Assert.Equal(New TriState() {TriState.UseDefault, TriState.False}, c.Instances.Select(Function(i) i.AskDNS).ToArray())
        ' Reading and writing give back the rule text unchanged, key for key.
        Assert.Equal(rule, Rules(c.Instances(0)))
        Assert.Null(c.Instances(1).AskDNSWhen)
        ' What a plug-in saves through its host is written to the settings row with the rest, and reads back the same.
        Dim saved = ServerHost.Plugins
        ' SaveConfig writes through ServerHost.Plugins, so the collection under test is made the
        ' current one for the save.
        ServerHost.Plugins = c
        Try
            ' The host is bound straight to the second instance, the same object held in c. The
            ' new Config therefore lands in c too, and the full comparison below relies on that.
            Dim host As New PlugInHost With {._pluginConfig = c.Instances(1)}
            host.SaveConfig("<Config Port=""6767"" />")
            ' Reading the settings row back shows three things: the saved Config, the untouched
            ' rule of the other instance, and, through full serialization, no other difference
            ' from c.
            Dim back = PlugInCollection.Load(Database.GetText("plugins"))
            Assert.Equal("<Config Port=""6767"" />", back.Instances(1).Config)
            Assert.Equal(rule, Rules(back.Instances(0)))
            Assert.Equal(JsonMapX.Serialize(c).EncodeJson(False, 0), JsonMapX.Serialize(back).EncodeJson(False, 0))
        Finally
            ' ServerHost.Plugins is shared by every test in the collection, so the previous
            ' collection is restored even when an assertion fails.
            ServerHost.Plugins = saved
            saved.RegisterConfig()
        End Try
        ' Older JSON holds First: true puts every instance before the zones.
        Assert.Equal(2, PlugInCollection.Load(text.Replace("""LocalZones"":1", """First"":true")).LocalZoneCount)
        ' First:false puts no instance before the zones, so the count is 0. With two instances,
        ' First:true gives 2.
        Assert.Equal(0, PlugInCollection.Load(text.Replace("""LocalZones"":1", """First"":false")).LocalZoneCount)
        ' A missing settings text gives an empty collection rather than an error.
        Assert.Empty(PlugInCollection.Load(Nothing).Instances)
    End Sub

    <Fact>
    Public Sub XmlSettingsOfVersion52AreRead()
        ' Version 5.2 XML names kinds by PIType, escapes the Config text and numbers each rule
        ' type. First="false" places no instance before the zones.
        Dim c = PlugInCollection.Load(
            "<config Version=""5.2.0.0"" First=""false""><Instance DisplayName=""Host"" ID=""6f1c2a9e-1111-4c1e-9a55-000000000002"" DLL=""h.dll"" TypeName=""H"" PIType=""GetRecord""" &
            " AskDNS=""When"" IPListAllowRecursion=""true""><Config>&lt;a b=""1"" /&gt;</Config><AskDNSWhen Type=""1"" MatchAll=""false"">" &
            "<Rule Type=""20"" Domain=""*.example.com"" /><Rule Type=""21"">www.test|*.b.test</Rule><Rule Type=""13"" Not=""true""><ip>192.0.2.1</ip><range from=""192.0.2.10"" to=""192.0.2.20"" /><subnet ip=""198.51.100.0"" masksize=""24"" /></Rule>" &
            "<Rule Type=""30"" RRType=""MX"" /><Rule Type=""10"" IPAddr=""192.0.2.1"" /><Rule Type=""70"" Period=""A;1111100;A"" /><Rule Type=""61"" />" &
            "<Rule Type=""14"" PlugInID=""6f1c2a9e-1111-4c1e-9a55-000000000001"" /><Rule Type=""80"" PlugInID=""6f1c2a9e-1111-4c1e-9a55-000000000001"" QuestionID=""2"">x</Rule>" &
            "</AskDNSWhen></Instance><Instance DisplayName=""DHCP"" ID=""6f1c2a9e-1111-4c1e-9a55-000000000001"" DLL=""DHCPPlugIn.dll"" TypeName=""DHCPPlugIn"" PIType=""Base"" /></config>")
        Assert.Equal(0, c.LocalZoneCount)
        Dim p = c.Instances(0)
        Assert.Equal(New DomainName() {DomainName.GetRecord, DomainName.Base}, c.Instances.Select(Function(i) i.Info.Kind).ToArray())
        ' The escaped Config comes out as plain XML text, AskDNS "When" again becomes UseDefault,
        ' and IPListAllowRecursion is kept.
        Assert.Equal(("h.dll", "H", "<a b=""1"" />", TriState.UseDefault, True), (p.Info.FileName, p.Info.TypeName, p.Config, p.AskDNS, p.IPListAllowRecursion))
        Assert.Equal("{""Type"":""RuleList"",""MatchAll"":false,""SubRules"":[{""Type"":""QNameIs"",""Domain"":""*.example.com""}," &
                     "{""Type"":""QNameInList"",""Domains"":[""www.test"",""*.b.test""]},{""Type"":""FromIpInList"",""Not"":true,""IPs"":[""192.0.2.1"",""192.0.2.10-192.0.2.20"",""198.51.100.0/24""]}," &
                     "{""Type"":""QTypeIs"",""RRType"":""MX""},{""Type"":""FromIpIs"",""IPAddr"":""192.0.2.1""},{""Type"":""DateTimeIs"",""Period"":""A;1111100;A""},{""Type"":""RD""}," &
                     "{""Type"":""FromIpInPlugIn"",""PlugInID"":""6f1c2a9e-1111-4c1e-9a55-000000000001""},{""Type"":""PlugIn"",""PlugInID"":""6f1c2a9e-1111-4c1e-9a55-000000000001"",""QuestionID"":2,""QuestionConfig"":""x""}]}",
                     Rules(p))
        ' An instance with no AskDNSWhen element has no rule at all, not an empty list.
        Assert.Null(c.Instances(1).AskDNSWhen)
    End Sub

    <Fact>
    Public Sub OlderXmlWithAnAclOfNoAddressesNeverAsksThePlugin()
        ' An ACL marked none lets no client address through, and the instance comes out with
        ' AskDNS False.
        Dim c = PlugInCollection.Load("<config Version=""5.1.0.0""><PlugIn DisplayName=""Host"" ID=""6f1c2a9e-1111-4c1e-9a55-000000000012"" DLL=""h.dll"" TypeName=""H"" RRTypes=""A""><ACL none=""true"" /></PlugIn></config>")
        Assert.Equal(TriState.False, c.Instances(0).AskDNS)
    End Sub

    <Fact>
    Public Sub OlderXmlSettingsBecomeRules()
        ' There are five 5.1 instances, each exercising one conversion: Domain, RRTypes and ACL
        ' into a rule; a root domain; the white-list plug-in; an ACL with recursion but no
        ' addresses; and the scheduler plug-in.
        Dim c = PlugInCollection.Load(
            "<config Version=""5.1.0.0""><PlugIn DisplayName=""Host"" ID=""6f1c2a9e-1111-4c1e-9a55-000000000002"" DLL=""h.dll"" TypeName=""H"" Domain=""example.com"" RRTypes=""A,MX"">" &
            "<Config><a b=""1"" /></Config><ACL Recur=""true""><ip>192.0.2.1</ip></ACL></PlugIn>" &
            "<PlugIn DisplayName=""Any"" ID=""6f1c2a9e-1111-4c1e-9a55-000000000003"" DLL=""a.dll"" TypeName=""A"" Domain=""."" />" &
            "<PlugIn DisplayName=""White list"" ID=""6f1c2a9e-1111-4c1e-9a55-000000000004"" DLL=""DWListPlugIn.dll"" TypeName=""DWListPlugIn.WhiteList"" PIType=""Skip"">" &
            "<Config>x|cfg|www.example.com|*.test</Config></PlugIn>" &
            "<PlugIn DisplayName=""Recursive"" ID=""6f1c2a9e-1111-4c1e-9a55-000000000005"" DLL=""a.dll"" TypeName=""A""><ACL Recur=""true"" none=""true"" /></PlugIn>" &
            "<PlugIn DisplayName=""Scheduler"" ID=""6f1c2a9e-1111-4c1e-9a55-000000000006"" DLL=""SchedulerPlugIn.dll"" TypeName=""SchedulerPlugIn.Scheduler"">" &
            "<Config>x|cfg|A|A;1111111;A</Config></PlugIn></config>")
        ' Without First every instance comes before the zones.
        Assert.Equal(5, c.LocalZoneCount)
        Dim host = c.Instances(0)
        ' A Config child element is kept as its XML text.
        Assert.Equal("<a b=""1"" />", host.Config)
        ' UseDefault means the rule built from Domain, RRTypes and ACL decides.
        Assert.Equal(TriState.UseDefault, host.AskDNS)
        ' The domain (or below it, or a PTR query for a host plug-in), one of the types, and the client's address or recursion.
        Assert.Equal("1000000", Decide(host, "www.example.com A 192.0.2.1", "www.example.com A 192.0.2.2", "www.example.com TXT 192.0.2.1", "www.other.org A 192.0.2.1",
                                       "1.2.0.192.in-addr.arpa PTR 192.0.2.1", "example.com AAAA 192.0.2.1", "example.com NS 192.0.2.1"))
        Assert.Equal("11", Decide(host, "example.com MX 192.0.2.1", "mail.example.com A 198.51.100.1 rd"))
        ' Domain "." covers every name, so that instance is always asked.
        Assert.Equal(TriState.True, c.Instances(1).AskDNS)
        ' The retired white-list plug-in becomes the skip plug-in asked for the names of its list.
        Dim skip = c.Instances(2)
        ' Of the white list's pipe-separated Config, only the second field, "cfg", stays as
        ' Config, and the later fields become the names the plug-in is asked for.
        Assert.Equal(("SkipPlugIn.dll", "SkipPlugIn", "cfg", TriState.UseDefault), (skip.Info.FileName, skip.Info.TypeName, skip.Config, skip.AskDNS))
        Assert.Equal("1010", Decide(skip, "www.example.com", "mail.example.com", "a.test", "test"))
        ' A group left with one rule gives it up to the rule list.
        Assert.Equal("{""Type"":""RuleList"",""MatchAll"":true,""SubRules"":[{""Type"":""RD""}]}", Rules(c.Instances(3)))
        ' The retired scheduler becomes the skip plug-in asked outside its schedules ("A": the schedules are negated).
        Dim scheduled = c.Instances(4)
        ' Its Config too is reduced to the second pipe field, "cfg".
        Assert.Equal(("SkipPlugIn.dll", "cfg", TriState.UseDefault), (scheduled.Info.FileName, scheduled.Config, scheduled.AskDNS))
        ' The expected 0 at whatever moment the test runs means the period in the Config covers
        ' that moment, so its negation never matches.
        Assert.Equal("0", Decide(scheduled, "www.example.com"))
    End Sub

End Class
