' Stores one plug-in's saved settings and converts them to and from JSON and older XML files; a
' sorted list collection follows. PluginSettings.SerializeState maps its fields in both directions
' through a single mapper. LoadFromXml uses the file version to decide how Config is read and
' whether the older AskDNS attributes are rebuilt into a rule tree by ConvertLegacyAskDNS. For
' three specific DLL and type-name pairs, it then moves settings out of Config into the flags or
' into AskDNSWhen. SortedItemList keeps its items in ascending order through binary insertion, so
' lookups can use binary search.
Imports WelviLix.SimpleDNS


Friend NotInheritable Class PluginSettings
  Inherits JsonSerializableBase
  Friend Info As DnsNameKey
  Friend Id As Guid = Guid.NewGuid
  Friend DisplayName As String = ""
  Friend Config As String
  Friend IPListAllowRecursion As Boolean
  Friend DNSBLWhiteList As Boolean
  Friend AskDNS As TriState
  Friend AskDNSWhen As DnsRules.CompositeRule
  ''' <summary>
  ''' Maps each TriState to its stored text: True is "Always", False is "Never" and UseDefault is
  ''' "When". It is shared by all instances and built once in the shared constructor.
  ''' </summary>
  Private Shared AskDNSNames As JsonMapX.EnumMap(Of TriState)

  Shared Sub New()
    Dim names As New JsonMapX.EnumMap(Of TriState)
    names.Add(TriState.True, "Always")
    names.Add(TriState.False, "Never")
    names.Add(TriState.UseDefault, "When")
    AskDNSNames = names
  End Sub

  Public Overrides Sub SerializeState(ByVal options As JsonMapX.Mapper)
    ' The Id is stored as its string form and read back through the Guid constructor.
    options.MapString(Of Guid)("ID", Id, Function(value) value.ToString, Function(text) New Guid(text))
    options.Map("DisplayName", DisplayName)
    ' When options.DeSerialize holds and the stored Interface is "Base", Info.Domain is set directly and
    ' the name table is not used.
    If options.DeSerialize AndAlso options.obj.GetString("Interface") = "Base" Then
      Info.Kind = DomainName.Base
    Else
      options.MapEnum(Of DomainName)("Interface", Info.Kind, LookupKinds.KindNames)
    End If
    options.Map("DLL", Info.FileName)
    options.Map("TypeName", Info.TypeName)
    options.MapDef("IPListAllowRecursion", IPListAllowRecursion, False)
    options.MapDef("IPListDNSBLWhiteList", DNSBLWhiteList, False)
    options.Map("Config", Config)
    ' AskDNS and AskDNSWhen are mapped only for non-Base kinds, so a Base plug-in keeps whatever
    ' values these fields already hold.
    If Info.Kind <> DomainName.Base Then
      options.MapEnum(Of TriState)("AskDNS", AskDNS, AskDNSNames)
      ' The lambdas convert to JSON, and convert back through RuleBase.FromJson cast to
      ' CompositeRule. The fourth treats Nothing or a rule with no sub-rules as empty, and the
      ' fifth supplies Nothing as the default.
      options.MapObject(Of DnsRules.CompositeRule)("AskDNSWhen", AskDNSWhen, Function(rule) rule.ToJson(), Function(json) DirectCast(DnsRules.RuleBase.FromJson(json), DnsRules.CompositeRule), Function(rule) rule Is Nothing OrElse rule.SubRules.Count = 0, Function() Nothing)
    End If
  End Sub

  Friend Sub LoadFromXml(ByVal element As Xml.XmlElement, ByVal fileVersion As Version)
    Dim pluginType As String

    DisplayName = GetStringAttribute(element, "DisplayName", "")

    pluginType = GetStringAttribute(element, "PIType", "")
    ' An empty or missing PIType is read as GetHost. Any unrecognised value leaves Info.Kind
    ' unchanged.
    Select Case pluginType
      Case "GetHost", ""
        Info.Kind = DomainName.GetHost
      Case "GetRecord"
        Info.Kind = DomainName.GetRecord
      Case "GetAnswer"
        Info.Kind = DomainName.GetAnswer
      Case "Skip"
        Info.Kind = DomainName.Skip
      Case "Ignore"
        Info.Kind = DomainName.Ignore
      Case "CloneAnswer"
        Info.Kind = DomainName.CloneAnswer
      Case "Base"
        Info.Kind = DomainName.Base
    End Select

    Id = New Guid(GetStringAttribute(element, "ID", ""))

    Info.FileName = GetStringAttribute(element, "DLL", "")
    Info.TypeName = GetStringAttribute(element, "TypeName", "")
    IPListAllowRecursion = GetBoolAttribute(element, "IPListAllowRecursion", False)
    DNSBLWhiteList = GetBoolAttribute(element, "IPListDNSBLWhiteList", False)
    ' Config has three sources, in order of precedence: a Config child element, a separate file
    ' when ConfigFile is true, and otherwise an empty string.
    If HasChildElement(element, "Config") Then
      ' Files older than 5.1.111 keep Config as markup under the element, and InnerXml preserves
      ' it. Later files store it as text, which InnerText unescapes.
      If fileVersion < New Version(5, 1, 111) Then
        Config = element("Config").InnerXml
      Else
        Config = element("Config").InnerText
      End If
    ElseIf GetBoolAttribute(element, "ConfigFile", False) Then
      ' The file name comes from Id, so the ID attribute must already be read at this point, as it
      ' is above.
      Me.LoadConfigFile()
    Else
      Config = ""
    End If

    If Info.Kind <> DomainName.Base Then
      ' Files older than 5.2 describe the conditions with separate attributes, which are converted
      ' into a rule tree. In newer files, an unrecognised AskDNS text leaves AskDNS as it was.
      If fileVersion < New Version(5, 2) Then
        Me.ConvertLegacyAskDNS(element)
      Else
        Select Case GetStringAttribute(element, "AskDNS", "")
          Case "Always" : AskDNS = TriState.True
          Case "Never" : AskDNS = TriState.False
          Case "When" : AskDNS = TriState.UseDefault
        End Select
        If HasChildElement(element, "AskDNSWhen") Then
          AskDNSWhen = DirectCast(DnsRules.RuleBase.FromXml(element("AskDNSWhen")), DnsRules.CompositeRule)
        End If
      End If
    End If

    ' These rewrites apply only to files older than 5.2, and they run after the AskDNS conversion
    ' above so they can combine with its result.
    If Not fileVersion >= New Version(5, 2) Then
      Dim fields() As String
      Dim configElement As Xml.XmlElement

      ' Config is parsed as XML here. The Recursion and DNSBLWhitelist attributes of its first
      ' "config" element override both flags read earlier.
      If Info.FileName = "DynDnsPlugIn.dll" AndAlso Info.TypeName = "DynDNSPlugIn" Then
        Dim doc As New Xml.XmlDocument
        doc.LoadXml(Config)
        configElement = DirectCast(doc.GetElementsByTagName("config").Item(0), Xml.XmlElement)
        IPListAllowRecursion = GetBoolAttribute(configElement, "Recursion", False)
        DNSBLWhiteList = GetBoolAttribute(configElement, "DNSBLWhitelist", False)
      End If
      ' Config is split on pipes. Field 1 becomes the new Config, field 2 equal to "A" negates the
      ' group, and each field from 3 onward becomes a ScheduleRule in an OR group. For example,
      ' "x|cfg|A|s1|s2" gives Config "cfg" and a negated group of two schedules.
      If Info.FileName = "SchedulerPlugIn.dll" AndAlso Info.TypeName = "SchedulerPlugIn.Scheduler" Then
        Info.FileName = "SkipPlugIn.dll" : Info.TypeName = "SkipPlugIn"
        Dim arr() As String = Config.Split("|"c)
        Config = arr(1)
        Dim schedules As New DnsRules.CompositeRule With {.MatchAll = False}
        schedules.Negated = arr(2) = "A"
        Dim scheduleRule As DnsRules.ScheduleRule
        For i As Integer = 3 To arr.Length - 1
          scheduleRule = New DnsRules.ScheduleRule
          scheduleRule.Schedule = DnsRules.WeekSchedule.ParseSchedule(arr(i))
          schedules.SubRules.Add(scheduleRule)
        Next
        ' When the converted conditions already gave When, the schedules and the earlier
        ' conditions must both match. Otherwise an earlier Always or Never is replaced by When
        ' with the schedules alone.
        If AskDNS = TriState.UseDefault Then 'special case
          Dim previous As DnsRules.CompositeRule = AskDNSWhen
          AskDNSWhen = New DnsRules.CompositeRule With {.MatchAll = True}
          AskDNSWhen.SubRules.Add(schedules)
          AskDNSWhen.SubRules.Add(previous)
        Else
          AskDNS = TriState.UseDefault
          AskDNSWhen = schedules
        End If
        AskDNSWhen.Flatten()
      End If
      If Info.FileName = "DWListPlugIn.dll" AndAlso Info.TypeName = "DWListPlugIn.WhiteList" Then
        Info.FileName = "SkipPlugIn.dll" : Info.TypeName = "SkipPlugIn"
        ' Fields are split with escaped pipes taken into account. Field 1 becomes Config, and each
        ' field from 2 onward is parsed as a domain for the DomainSetRule.
        fields = PipeEscaping.SplitEscapedFields(Config)
        Config = fields(1)
        Dim domains As New DnsRules.DomainSetRule
        For i As Integer = 2 To fields.Length - 1
          domains.AddDomain(DomName.Parse(fields(i), True))
        Next
        ' The domain set is always required. The earlier conditions are added alongside it only
        ' when AskDNS was already When, and the result is always When.
        Dim previous As DnsRules.CompositeRule = AskDNSWhen
        AskDNSWhen = New DnsRules.CompositeRule With {.MatchAll = True}
        AskDNSWhen.SubRules.Add(domains)
        If AskDNS = TriState.UseDefault Then
          AskDNSWhen.SubRules.Add(previous)
        End If
        AskDNS = TriState.UseDefault
        AskDNSWhen.Flatten()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Builds AskDNSWhen as a MatchAll group, adding one condition group for each legacy attribute
  ''' found. AskDNS is then derived from the outcome.
  ''' </summary>
  Private Sub ConvertLegacyAskDNS(ByVal element As Xml.XmlElement)
    Dim rule As DnsRules.RuleBase
    Dim ruleGroup As DnsRules.CompositeRule
    Dim i As Integer
    Dim neverAsk As Boolean = False

    AskDNSWhen = New DnsRules.CompositeRule
    AskDNSWhen.MatchAll = True

    ' A missing Domain defaults to the root, which adds no condition. Otherwise the group matches
    ' the domain itself or any name below it (the "*" prefix). For GetHost plug-ins it also
    ' matches any PTR query.
    Dim domain As DomName = DomName.Parse(GetStringAttribute(element, "Domain", "."), True)
    If domain <> DomName.Root Then
      ruleGroup = New DnsRules.CompositeRule
      ruleGroup.MatchAll = False
      rule = DnsRules.CreateRule(RecordKind.DomainOnly)
      DirectCast(rule, DnsRules.DomainRule).SetDomain(domain)
      ruleGroup.SubRules.Add(rule)
      rule = DnsRules.CreateRule(RecordKind.DomainOnly)
      DirectCast(rule, DnsRules.DomainRule).SetDomain(DomName.Parse("*", True) & domain)
      ruleGroup.SubRules.Add(rule)
      If Info.Kind = DomainName.GetHost Then
        'add a PTR condition
        rule = DnsRules.CreateRule(RecordKind.RRType)
        DirectCast(rule, DnsRules.RecordTypeRule).RecordType = DNSRecType.PTR
        ruleGroup.SubRules.Add(rule)
      End If
      AskDNSWhen.SubRules.Add(ruleGroup)
    End If

    If HasChildElement(element, "ReverseIPs") Then
      Dim reverseIPs As AccessList
      reverseIPs = AccessList.FromXML(element("ReverseIPs"))
      ' When None holds, PTR queries are excluded outright. Otherwise, unless AllIn holds, a
      ' query matches if it is not PTR or it falls in the Items ranges.
      If reverseIPs.None Then
        rule = DnsRules.CreateRule(RecordKind.RRType)
        DirectCast(rule, DnsRules.RecordTypeRule).RecordType = DNSRecType.PTR
        rule.Negated = True
        AskDNSWhen.SubRules.Add(rule)
      ElseIf Not reverseIPs.AllIn Then
        ruleGroup = New DnsRules.CompositeRule
        ruleGroup.MatchAll = False
        rule = DnsRules.CreateRule(RecordKind.RRType)
        DirectCast(rule, DnsRules.RecordTypeRule).RecordType = DNSRecType.PTR
        rule.Negated = True
        ruleGroup.SubRules.Add(rule)
        rule = DnsRules.CreateRule(RecordKind.ReverseRanges)
        DirectCast(rule, DnsRules.IPSetRule).IPSet = reverseIPs.Items
        ruleGroup.SubRules.Add(rule)
        AskDNSWhen.SubRules.Add(ruleGroup)
      End If
    End If

    ' RRTypes is a comma-separated list, and names that fail to parse are skipped. The OR group is
    ' added even when no name parses.
    If element.HasAttribute("RRTypes") Then
      Dim typeNames() As String = GetStringAttribute(element, "RRTypes", "").Split(","c)
      Dim recType As DNSRecType
      ruleGroup = New DnsRules.CompositeRule
      ruleGroup.MatchAll = False
      For i = 0 To typeNames.Length - 1
        If Not ModuleDNSRecTypes.TryParseDNSRecType(typeNames(i), recType) Then Continue For
        rule = DnsRules.CreateRule(RecordKind.RRType)
        DirectCast(rule, DnsRules.RecordTypeRule).RecordType = recType
        ruleGroup.SubRules.Add(rule)
      Next
      AskDNSWhen.SubRules.Add(ruleGroup)
    End If
    ' For a restricted ACL, the OR group matches a client in the ACL ranges when State is
    ' non-zero, or a recursive query when Recur is set.
    If HasChildElement(element, "ACL") Then
      Dim acl As AccessList
      acl = AccessList.FromXML(element("ACL"))
      If Not acl.AllIn Then
        ruleGroup = New DnsRules.CompositeRule
        ruleGroup.MatchAll = False
        If acl.State <> 0 Then
          rule = DnsRules.CreateRule(RecordKind.IPRanges)
          DirectCast(rule, DnsRules.IPSetRule).IPSet = acl.Items
          ruleGroup.SubRules.Add(rule)
        End If
        If GetBoolAttribute(element("ACL"), "Recur", False) Then
          ruleGroup.SubRules.Add(DnsRules.CreateRule(RecordKind.RecursiveQuery))
        End If
        ' An empty group is not added. Instead, neverAsk makes AskDNS Never below.
        If ruleGroup.SubRules.Count > 0 Then
          AskDNSWhen.SubRules.Add(ruleGroup)
        Else
          neverAsk = True
        End If
      End If
    End If

    ' The sub-rule count used below is taken after Flatten has run.
    AskDNSWhen.Flatten()

    ' No conditions means Always, and any condition means When. A plug-in with only Domain "."
    ' loads as Always. A restricted ACL with no ranges and no Recur flag gives Never.
    AskDNS = If(neverAsk, TriState.False, If(AskDNSWhen.SubRules.Count = 0, TriState.True, TriState.UseDefault))
  End Sub

  ''' <summary>
  ''' Reads the file plugin_&lt;Id&gt;.config from the data directory. Any exception, such as a
  ''' missing file, leaves Config empty.
  ''' </summary>
  Friend Sub LoadConfigFile()
    Try
      Config = My.Computer.FileSystem.ReadAllText(ServerHost.DataDirectory & "\plugin_" & Id.ToString & ".config")
    Catch ex As Exception
      Config = ""
    End Try
  End Sub

End Class

''' <summary>
''' Keeps its items in ascending order by T.CompareTo. Add is the only way to insert, because
''' positional Insert and the indexer setter throw NotImplementedException.
''' </summary>
Friend NotInheritable Class SortedItemList(Of T As IComparable(Of T))
  Implements IList(Of T)
  Implements IComparable(Of SortedItemList(Of T))
  Private items As List(Of T)

  Friend Sub New()
    items = New List(Of T)
  End Sub
  ''' <summary>
  ''' The source is copied first and then sorted, so input in any order is accepted.
  ''' </summary>
  Friend Sub New(ByVal source As IEnumerable(Of T))
    items = New List(Of T)(source)
    items.Sort()
  End Sub

  ''' <summary>
  ''' Compares element by element with CompareTo. Lists of different lengths are never equal.
  ''' </summary>
  Friend Function SequenceEquals(ByVal other As SortedItemList(Of T)) As Boolean
    If items.Count <> other.items.Count Then Return False
    For i As Integer = 0 To Me.items.Count - 1
      If Me.items(i).CompareTo(other.items(i)) <> 0 Then Return False
    Next
    Return True
  End Function

  ''' <summary>
  ''' Binary search finds the first position whose item is greater than the new item, so an equal
  ''' item goes after existing duplicates. For example, adding 3 to [1,3,3,5]: p=1 gives left=2,
  ''' then p=2 gives left=3, and 3 is inserted before 5.
  ''' </summary>
  Public Sub Add(ByVal item As T) Implements ICollection(Of T).Add
    Dim left As Integer = 0
    If Me.items.Count > 0 Then
      Dim right As Integer = Me.items.Count - 1
      Do While left < right
        Dim p As Integer = left + ((right - left) >> 1)
        If item.CompareTo(Me.items(p)) < 0 Then
          right = p
        Else
          left = p + 1
        End If
      Loop
      ' The loop ends with left equal to right, and that item may still be no greater than the new
      ' one (for example, the last element). This step moves past it, so larger items are
      ' appended.
      If item.CompareTo(Me.items(left)) >= 0 Then left += 1
    End If
    Me.items.Insert(left, item)
  End Sub

  Public Sub Clear() Implements ICollection(Of T).Clear
    Me.items.Clear()
  End Sub

  Public Sub CopyTo(ByVal array() As T, ByVal arrayIndex As Integer) Implements ICollection(Of T).CopyTo
    Me.items.CopyTo(array, arrayIndex)
  End Sub

  Public ReadOnly Property Count() As Integer Implements ICollection(Of T).Count
    Get
      Return Me.items.Count
    End Get
  End Property

  Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of T).IsReadOnly
    Get
      Return False
    End Get
  End Property

  ''' <summary>
  ''' Removes only the first of several equal items.
  ''' </summary>
  Public Function Remove(ByVal item As T) As Boolean Implements ICollection(Of T).Remove
    Dim idx As Integer = Me.IndexOf(item)
    If idx < 0 Then Return False
    Me.RemoveAt(idx)
    Return True
  End Function

  Public Sub RemoveAt(ByVal index As Integer) Implements IList(Of T).RemoveAt
    Me.items.RemoveAt(index)
  End Sub

  Public Function Contains(ByVal item As T) As Boolean Implements ICollection(Of T).Contains
    Return Me.IndexOf(item) >= 0
  End Function

  ''' <summary>
  ''' Binary search finds the lowest index whose element is not less than the item, so the first of
  ''' several duplicates is returned. For example, finding 3 in [1,3,3,5] gives right=1, then
  ''' left=1, and returns 1. A missing item returns -1.
  ''' </summary>
  Public Function IndexOf(ByVal item As T) As Integer Implements IList(Of T).IndexOf
    If Me.items.Count = 0 Then Return -1
    Dim left As Integer = 0
    Dim right As Integer = Me.items.Count - 1
    Do While left < right
      Dim p As Integer = left + ((right - left) >> 1)
      If item.CompareTo(Me.items(p)) <= 0 Then
        right = p
      Else
        left = p + 1
      End If
    Loop
    If item.CompareTo(Me.items(left)) = 0 Then
      Return left
    End If
    Return -1
  End Function

  Public Sub Insert(ByVal index As Integer, ByVal item As T) Implements IList(Of T).Insert
    Throw New NotImplementedException
  End Sub

  Default Public Property Item(ByVal index As Integer) As T Implements IList(Of T).Item
    Get
      Return Me.items(index)
    End Get
    Set(ByVal value As T)
      Throw New NotImplementedException
    End Set
  End Property

  Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
    Return Me.items.GetEnumerator
  End Function

  Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return Me.items.GetEnumerator
  End Function

  ''' <summary>
  ''' Compares lexicographically, and a list that is a prefix of the other sorts first. For example,
  ''' [1,2] compared with [1,2,0] returns -1.
  ''' </summary>
  Public Function CompareTo(ByVal other As SortedItemList(Of T)) As Integer Implements IComparable(Of SortedItemList(Of T)).CompareTo
    Dim cmp As Integer
    For i As Integer = 0 To Math.Min(Me.Count, other.Count) - 1
      cmp = Me(i).CompareTo(other(i))
      If cmp <> 0 Then Return cmp
    Next
    Return Me.Count.CompareTo(other.Count)
  End Function
End Class
