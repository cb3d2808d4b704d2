' Builds DNS query-matching rules from JSON or XML, writes them back to JSON, and evaluates them
' against a Query. CreateRule maps a RecordKind to a concrete rule class. RuleBase.FromJson and
' FromXml call it, set Negated, and then let the subclass read its own fields; ToJson writes Type,
' an optional Not, and then the subclass fields. Evaluation always goes through EvaluateAsync: it
' calls Matches for SyncRule subclasses or awaits MatchesAsync for AsyncRule subclasses, then
' applies negation. CompositeRule nests rules with AND/OR logic, WeekSchedule supplies the clock
' window for ScheduleRule, and the plugin rules hand the decision to a plugin found by its Guid.
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Plugin

Friend NotInheritable Class DnsRules

    ''' <summary>
    ''' Each case groups the kinds one class handles, and that class later switches on Kind to pick
    ''' the variant. Any kind not listed falls to IpVersionRule, whose Matches returns True for
    ''' kinds it does not know.
    ''' </summary>
    Friend Shared Function CreateRule(ct As RecordKind) As RuleBase
        Dim res As RuleBase
        Select Case ct
            Case RecordKind.all
                res = New CompositeRule
            Case RecordKind.destIP, RecordKind.destIP_answer, RecordKind.destIP_additional
                res = New IPSetRule(ct)
            Case RecordKind.sourceIP, RecordKind.sourceIP_answer, RecordKind.sourceIP_additional
                res = New IPAddressRule(ct)
            Case RecordKind.plugIn, RecordKind.plugIn_domain, RecordKind.plugIn_answer, RecordKind.plugIn_additional
                res = New PluginListRule(ct)
            Case RecordKind.domain
                res = New DomainRule
            Case RecordKind.DomainList
                res = New DomainSetRule()
            Case RecordKind.recType
                res = New RecordTypeRule
            Case RecordKind.TimePeriod
                res = New ScheduleRule()
            Case RecordKind.plugInQuestion
                res = New PluginQuestionRule()
            Case Else
                res = New IpVersionRule(ct)
        End Select
        ' Kind is set again after construction, so the rule carries the exact requested variant
        ' (for example destIP_answer rather than destIP). This is the value Matches and
        ' MatchesAsync switch on.
        res.Kind = ct
        Return res
    End Function

    ''' <summary>
    ''' A rule that matches when the query name is one of a set of names, or lies under one of a set
    ''' of wildcards. A wildcard such as "*.b.c" is stored as its parent "b.c", in a separate
    ''' dictionary from exact names.
    ''' </summary>
    Friend NotInheritable Class DomainSetRule
        Inherits SyncRule

        ''' <summary>
        ''' Both dictionaries are used as sets: only the keys matter and every value is Nothing.
        ''' Dictionary.Add throws on a duplicate key, so a name repeated in the input makes loading
        ''' fail.
        ''' </summary>
        Friend ExactDomains As New Dictionary(Of DomName, Object)
        Friend WildcardParents As New Dictionary(Of DomName, Object)
        ''' <summary>
        ''' These hold the largest and smallest parent level among the wildcards. They start at 0
        ''' and 999 so the first wildcard added sets both. Matches uses them to bound which
        ''' ancestors of the query name it looks up.
        ''' </summary>
        Dim wcMaxLev, wcMinLev As Integer
        Friend Sub New()
            MyBase.New(RecordKind.DomainList)
            wcMaxLev = 0
            wcMinLev = 999
        End Sub

        ''' <summary>
        ''' Exact names are written as they are and wildcard parents get "*." prepended, so that
        ''' parsing them again yields wildcard names and AddDomain files them back in the same
        ''' dictionary. Union also drops duplicate strings.
        ''' </summary>
        Protected Overrides Sub WriteJson(json As Json.Object)
            json.Add("Domains",
                ExactDomains.Keys.Select(Function(d) New Json.String(d.ToString())) _
                    .Union(WildcardParents.Keys.Select(Function(d) New Json.String("*." & d.ToString()))).
                ToJsonArray)
        End Sub
        Protected Overrides Sub ReadJson(json As Json.Object)
            ' Unlike ReadXml, this does not clear the dictionaries or reset the levels. It relies
            ' on FromJson having just built a fresh instance through CreateRule.
            NotifyIterator.ForEach(json.GetArrayStrings("Domains").Select(Function(s) DomName.Parse(s, True)), AddressOf AddDomain)
        End Sub


        Friend Sub AddDomain(dn As DomName)
            If dn.IsWildcard Then
                WildcardParents.Add(dn.Parent, Nothing)
                ' The parent's level is one less than the wildcard's segment count; for "*.b.c"
                ' with 3 segments, lev is 2.
                Dim lev As Integer = dn.SegmentCount - 1
                If wcMaxLev < lev Then wcMaxLev = lev
                If wcMinLev > lev Then wcMinLev = lev
            Else
                ExactDomains.Add(dn, Nothing)
            End If
        End Sub

        ''' <summary>
        ''' Clearing and resetting here lets a reused instance be reloaded. The element text holds
        ''' the names separated by escaped pipes.
        ''' </summary>
        Protected Overrides Sub ReadXml(elm As Xml.XmlElement)
            ExactDomains.Clear()
            WildcardParents.Clear()
            Dim names1 As String() = PipeEscaping.SplitEscapedFields(elm.InnerText)
            wcMaxLev = 0
            wcMinLev = 999
            For i = 0 To names1.Length - 1
                AddDomain(DomName.Parse(names1(i), True))
            Next
        End Sub


        ''' <summary>
        ''' The exact set is checked first, with a single lookup. Wildcards are checked only if any
        ''' exist. The query name is first cut to at most wcMaxLev levels, and never more than its
        ''' own segment count minus one; then each level down to max(1, wcMinLev) is looked up.
        ''' Example: wildcards "*.b.c" (level 2) and "*.a.b.c" (level 3) give max 3 and min 2. A
        ''' 5-segment query is cut with Level(3) and walked UpToLevel(2).
        ''' </summary>
        Friend Overrides Function Matches(i As Query) As Boolean
            Dim qn As DomName
            If ExactDomains.ContainsKey(i.QName) Then Return True
            If WildcardParents.Count = 0 Then Return False
            qn = i.QName
            qn = qn.Level(Math.Min(wcMaxLev, i.QName.SegmentCount - 1))
            For Each n In qn.UpToLevel(Math.Max(1, wcMinLev))
                If WildcardParents.ContainsKey(n) Then Return True
            Next
            Return False
        End Function

    End Class

    ''' <summary>
    ''' The base for rules whose match must be awaited (plugin calls and nested rules).
    ''' EvaluateAsync casts every rule that is not a SyncRule to this type, so each concrete rule
    ''' must derive from one of the two.
    ''' </summary>
    Friend MustInherit Class AsyncRule
        Inherits RuleBase

        Public Sub New(ctp As RecordKind)
            MyBase.New(ctp)
        End Sub
        Friend MustOverride Function MatchesAsync(i As Query) As Task(Of Boolean)

    End Class

    ''' <summary>
    ''' Compares a single address with either the query's source address or its answer value.
    ''' CreateRule creates this class only for the three sourceIP kinds.
    ''' </summary>
    Friend NotInheritable Class IPAddressRule
        Inherits SyncRule
        Friend Address As SdnsIP
        Friend Sub New(ctp As RecordKind)
            MyBase.New(ctp)
        End Sub

        Protected Overrides Sub WriteJson(json As Json.Object)
            json.Add("IPAddr", Address.ToString())
        End Sub
        Protected Overrides Sub ReadJson(json As Json.Object)
            Address = SdnsIP.Parse(json.GetString("IPAddr"))
        End Sub
        Protected Overrides Sub ReadXml(elm As Xml.XmlElement)
            Address = SdnsIP.Parse(XmlAttributeHelper.GetStringAttribute(elm, "IPAddr", ""))
        End Sub

        Friend Overrides Function Matches(i As Query) As Boolean
            Select Case Kind
                Case RecordKind.sourceIP
                    ' Uses the address type's equality operator.
                    Return i.FromIP = Address
                Case RecordKind.sourceIP_answer
                    ' The answer variant applies only to PTR queries that carry an AnswerValue,
                    ' and the additional variant only to A queries that carry one. Other queries
                    ' fail without any comparison.
                    Return i.QType = DNSRecType.PTR AndAlso i.AnswerValue IsNot Nothing AndAlso i.AnswerValue = Address
                Case RecordKind.sourceIP_additional
                    Return i.QType = DNSRecType.A AndAlso i.AnswerValue IsNot Nothing AndAlso i.AnswerValue = Address
                Case Else
                    Return True
            End Select
        End Function
    End Class

    ''' <summary>
    ''' Nests rules. With MatchAll it is an AND of the children, otherwise an OR. Children may be
    ''' any rule type, including other composites, which gives a rule tree.
    ''' </summary>
    Friend NotInheritable Class CompositeRule
        Inherits AsyncRule

        ''' <summary>
        ''' MatchAll defaults to True, and the XML reader uses the same default when the attribute
        ''' is absent.
        ''' </summary>
        Friend MatchAll As Boolean = True, SubRules As New List(Of RuleBase)

        Friend Sub New()
            MyBase.New(RecordKind.all)
        End Sub
        Protected Overrides Sub WriteJson(json As Json.Object)
            json.Add("MatchAll", MatchAll)
            json.Add("SubRules", SubRules.ToJsonArray(Function(s) s.ToJson))
        End Sub
        Protected Overrides Sub ReadJson(json As Json.Object)
            MatchAll = json.GetBool("MatchAll")
            ' The list is replaced by a new list built by calling FromJson on each element,
            ' recursively. Every element must be a JSON object, or Cast throws.
            SubRules = json.GetArray("SubRules").Cast(Of Json.Object).Select(AddressOf FromJson).ToList
        End Sub
        Protected Overrides Sub ReadXml(elm As Xml.XmlElement)
            MatchAll = XmlAttributeHelper.GetBoolAttribute(elm, "MatchAll", True)
            SubRules.Clear()
            Dim sub1 As RuleBase
            For Each ces In XmlAttributeHelper.GetChildElementsByName(elm, "Rule")
                sub1 = FromXml(ces)
                If sub1 IsNot Nothing Then SubRules.Add(sub1)
            Next
        End Sub

        ''' <summary>
        ''' Children are evaluated in list order and evaluation stops at the first child that
        ''' decides the result, so later children (possibly plugin calls) are not run. With no
        ''' children, AND returns True and OR returns False.
        ''' </summary>
        Friend Overrides Async Function MatchesAsync(i As Query) As Task(Of Boolean)

            If MatchAll Then
                For Each co In SubRules
                    If Not Await co.EvaluateAsync(i) Then Return False
                Next
                Return True
            Else
                For Each co In SubRules
                    If Await co.EvaluateAsync(i) Then Return True
                Next
                Return False
            End If

        End Function

        ''' <summary>
        ''' Simplifies the tree bottom-up: each child composite is flattened first. A child
        ''' composite with no sub-rules is removed. One with exactly one sub-rule is replaced by
        ''' that sub-rule. A composite of one rule has the same result whether it is AND or OR, so
        ''' only its negation needs carrying over.
        ''' </summary>
        Friend Sub Flatten()

            Dim ch As CompositeRule

            'if a child has only one sub, copy up
            For c = SubRules.Count - 1 To 0 Step -1
                If SubRules(c).Kind = RecordKind.all Then
                    ch = DirectCast(SubRules(c), CompositeRule)
                    ch.Flatten()
                    If ch.SubRules.Count <= 1 Then
                        If ch.SubRules.Count = 0 Then
                            'remove childless
                            SubRules.RemoveAt(c)
                        Else
                            If ch.Negated Then
                                ' Negating a one-item composite equals negating its item. A
                                ' negated child holding rule R becomes Not R when R is promoted,
                                ' and an R that was already negated becomes plain R.
                                ch.SubRules(0).Negated = Not ch.SubRules(0).Negated
                            End If
                            SubRules.Add(ch.SubRules(0))
                            SubRules.RemoveAt(c)
                            ch = Nothing
                        End If
                    End If
                End If
            Next

            ' When only one composite child remains, this rule takes over that child's mode and
            ' children. This rule's result already equals its one child's result, so XOR-ing the
            ' child's negation into this rule's Negated keeps the result the same.
            If SubRules.Count = 1 AndAlso SubRules(0).Kind = RecordKind.all Then
                ch = CType(SubRules(0), CompositeRule)
                If ch.Negated Then
                    Negated = Not Negated
                End If
                MatchAll = ch.MatchAll
                SubRules.Clear()
                SubRules.AddRange(ch.SubRules)
                ch = Nothing
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A weekly activity window: a time-of-day range, a weekday mask and an inclusive date range.
    ''' Each part can be switched off with IsAllDay or AllDates. Days is indexed 0 = Monday through
    ''' 6 = Sunday, matching Dow0 and DayNames.
    ''' </summary>
    Friend NotInheritable Class WeekSchedule

        Public IsAllDay As Boolean = True
        ''' <summary>
        ''' Times are seconds after midnight: 32400 is 09:00 and 61200 is 17:00. These defaults only
        ''' matter once IsAllDay is cleared.
        ''' </summary>
        Public StartSeconds As Integer = 32400
        Public EndSeconds As Integer = 61200
        Public Days(6) As Boolean
        Public AllDates As Boolean = True
        ''' <summary>
        ''' Initialisers run in order for each instance, so EndDate is 30 days after the StartDate
        ''' of that same construction.
        ''' </summary>
        Public StartDate As Date = Now.Date
        Public EndDate As Date = StartDate.AddDays(30)

        Public Sub New()
            For i = 0 To 6
                Days(i) = True
            Next
        End Sub

        Public Function AllDays() As Boolean
            For i = 0 To 6
                If Not Days(i) Then Return False
            Next
            Return True
        End Function
        ''' <summary>
        ''' The time, day and date parts are joined with ", ", and each part appears only when it
        ''' restricts something; with no restrictions the result is "Always". Times are rendered by
        ''' adding the seconds to a fixed date and formatting with the current culture's short time
        ''' format.
        ''' </summary>
        Public Overrides Function ToString() As String
            Dim res As String = ""
            Dim dt As Date

            If Not IsAllDay Then
                dt = #1/1/2000#
                dt = dt.AddSeconds(StartSeconds)
                Dim s1 As String = dt.ToString("t")
                Dim s2 As String = "-"
                dt = #1/1/2000#
                dt = dt.AddSeconds(EndSeconds)
                res = s1 & s2 & dt.ToString("t")
            End If

            If Not AllDays() Then
                If res.Length > 0 Then res &= ", "
                res &= dowString()
            End If

            If Not AllDates Then
                If res.Length > 0 Then res &= ", "
                res = res & StartDate.ToString("d") & "-" & EndDate.ToString("d")
            End If

            If res.Length = 0 Then Return "Always"

            Return res
        End Function
        Private Shared DayNames() As String = New String() {"Mon", "Tue", "Wed", "Thu", "Fri", "Sat", "Sun"}

        ''' <summary>
        ''' Walks the week with a small state machine. State 0 means no day seen yet, 1 means inside
        ''' the first run of days (i2 is its start), 2 means that run ended at i3, and 3 means a
        ''' second run was found. One run gives "Mon-Fri" or a single name; several runs give a
        ''' comma list. Example: Mon, Tue and Thu move through states 1, 2 and 3 and give
        ''' "Mon,Tue,Thu".
        ''' </summary>
        Private Function dowString() As String
            Dim res1 As String
            Dim i1 As Integer, i2 As Integer
            Dim st1 As Integer = 0
            Dim i3 As Integer
            i1 = 0
            Do
                Select Case st1
                    Case 0 'before start
                        If Days(i1) Then
                            i2 = i1 : st1 = 1
                        End If
                    Case 1 'in range
                        If Not Days(i1) Then
                            i3 = i1 - 1 : st1 = 2
                        End If
                    Case 2 'after range
                        If Days(i1) Then
                            st1 = 3
                        End If
                End Select
                i1 += 1
            Loop While i1 <= 6

            Select Case st1
                Case 0
                    res1 = ""
                Case 1 'sun terminated
                    ' A run that starts on Monday and reaches Sunday covers every day, so no day
                    ' text is needed.
                    If i2 = 0 Then
                        res1 = ""
                    ElseIf i2 = 6 Then
                        res1 = DayNames(6)
                    Else
                        res1 = DayNames(i2) & "-" & DayNames(6)
                    End If
                Case 2
                    If i2 = i3 Then res1 = DayNames(i2) Else res1 = DayNames(i2) & "-" & DayNames(i3)
                Case 3
                    Dim s As String = ""
                    For i = 0 To 6
                        If Days(i) Then s &= "," & DayNames(i)
                    Next
                    res1 = s.Substring(1)
                Case Else
                    res1 = "dummy"
            End Select

            Return res1

        End Function

        ''' <summary>
        ''' Checked against the local clock at the moment of the call. The time window is inclusive
        ''' at both ends and is not treated as crossing midnight: if StartSeconds exceeds
        ''' EndSeconds, no time passes. The date range runs from the start of StartDate to the end
        ''' of EndDate.
        ''' </summary>
        Public Function IsActiveNow() As Boolean
            Dim tm As Date = Now, t As Integer

            If Not IsAllDay Then
                ' TotalSeconds is a Double, and assigning it to the Integer rounds it to whole
                ' seconds.
                t = tm.TimeOfDay.TotalSeconds
                If t < StartSeconds OrElse t > EndSeconds Then Return False
            End If

            If Not Days(Dow0(tm)) Then Return False

            If Not AllDates Then
                If tm < StartDate OrElse tm >= EndDate.AddDays(1) Then Return False
            End If

            Return True

        End Function
        ''' <summary>
        ''' .NET numbers the days from Sunday = 0; this shifts them so Monday = 0 and Sunday = 6,
        ''' which is how Days is indexed.
        ''' </summary>
        Private Function Dow0(d As Date) As Integer
            Dim i As Integer = d.DayOfWeek
            If i = 0 Then Return 6 Else Return i - 1
        End Function

        ''' <summary>
        ''' Compares only the fields in effect: times are ignored when both schedules are all-day,
        ''' and dates when both cover all dates. This makes schedules equal when they differ only in
        ''' inactive defaults.
        ''' </summary>
        Public Shared Operator =(r1 As WeekSchedule, r2 As WeekSchedule) As Boolean
            If r1.IsAllDay <> r2.IsAllDay Then Return False
            If Not r1.IsAllDay Then
                If r1.StartSeconds <> r2.StartSeconds OrElse r1.EndSeconds <> r2.EndSeconds Then Return False
            End If
            For i = 0 To 6
                If r1.Days(i) <> r2.Days(i) Then Return False
            Next
            If r1.AllDates <> r2.AllDates Then Return False
            If Not r1.AllDates Then
                If r1.StartDate <> r2.StartDate OrElse r1.EndDate <> r2.EndDate Then Return False
            End If
            Return True
        End Operator
        Public Shared Operator <>(r1 As WeekSchedule, r2 As WeekSchedule) As Boolean
            Return Not (r1 = r2)
        End Operator

        ''' <summary>
        ''' Produces "A" or "I;HH:mm:ss;HH:mm:ss", then ";" and seven 1/0 flags from Monday to
        ''' Sunday, then ";A" or ";I;yyyy-MM-dd;yyyy-MM-dd". Example:
        ''' "I;09:00:00;17:00:00;1111100;A". Invariant culture keeps the text independent of the
        ''' machine locale.
        ''' </summary>
        Friend Function Serialize() As String
            Dim res As String, t As Date

            res = If(IsAllDay, "A", "I")

            If Not IsAllDay Then
                t = #1/1/2000#
                res &= ";" & t.AddSeconds(StartSeconds).ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
                res &= ";" & t.AddSeconds(EndSeconds).ToString("HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
            End If
            res &= ";"
            For i = 0 To 6
                res &= If(Days(i), "1", "0")
            Next
            res &= ";" & If(AllDates, "A", "I")
            If Not AllDates Then
                res &= ";" & StartDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture) & ";" & EndDate.ToString("yyyy-MM-dd", Globalization.CultureInfo.InvariantCulture)
            End If
            Return res
        End Function
        ''' <summary>
        ''' Reads the fields Serialize writes, by position, and i1 advances by the number of fields
        ''' each part uses. Parts that the text leaves out keep the constructor defaults. Text that
        ''' is too short or has bad numbers throws. An empty string splits to one empty field, which
        ''' reads as not all-day, so reading the start time throws.
        ''' </summary>
        Friend Shared Function ParseSchedule(s As String) As WeekSchedule
            Dim res As New WeekSchedule
            Dim p() As String = s.Split(";"c)
            Dim i1 As Integer = 0

            res.IsAllDay = p(i1) = "A"
            i1 += 1
            If Not res.IsAllDay Then
                res.StartSeconds = timeSpanFromString(p(i1))
                res.EndSeconds = timeSpanFromString(p(i1 + 1))
                i1 += 2
            End If
            For i = 0 To 6
                ' Character i of the weekday field is the flag for day i; a field shorter than
                ' seven characters throws.
                res.Days(i) = p(i1)(i) = "1"c
            Next
            i1 += 1
            res.AllDates = p(i1) = "A"
            i1 += 1
            If Not res.AllDates Then
                res.StartDate = dateFromString(p(i1))
                res.EndDate = dateFromString(p(i1 + 1))
                i1 += 2
            End If

            Return res

        End Function
        Private Shared Function timeSpanFromString(s As String) As Integer
            ' Reads fixed positions of "HH:mm:ss": "09:30:00" gives 9*3600 + 30*60 + 0 = 34200.
            Return Integer.Parse(s.Substring(0, 2)) * 3600 +
                   Integer.Parse(s.Substring(3, 2)) * 60 +
                   Integer.Parse(s.Substring(6, 2))
        End Function
        Private Shared Function dateFromString(s As String) As Date
            ' Reads fixed positions of "yyyy-MM-dd"; an impossible date makes the Date constructor
            ' throw.
            Return New Date(Integer.Parse(s.Substring(0, 4)),
                            Integer.Parse(s.Substring(5, 2)),
                            Integer.Parse(s.Substring(8, 2)))
        End Function
    End Class

    ''' <summary>
    ''' Tests properties of the query itself, so it has no data of its own and its read and write
    ''' hooks do nothing. CreateRule also creates this class for every kind it does not map
    ''' elsewhere.
    ''' </summary>
    Friend NotInheritable Class IpVersionRule
        Inherits SyncRule

        Friend Sub New(ctp As RecordKind)
            MyBase.New(ctp)
        End Sub

        Protected Overrides Sub WriteJson(json As Json.Object)
        End Sub
        Protected Overrides Sub ReadJson(json As Json.Object)
        End Sub
        Protected Overrides Sub ReadXml(elm As Xml.XmlElement)
        End Sub

        Friend Overrides Function Matches(i As Query) As Boolean
            Select Case Kind
                Case RecordKind.sourceIPv4
                    Return i.FromIP.IsIPv4
                Case RecordKind.sourceIPv6
                    Return i.FromIP.IsIPv6
                Case RecordKind.answerIPv4
                    ' The answer variants apply only to PTR queries that carry an AnswerValue.
                    If i.QType <> DNSRecType.PTR OrElse i.AnswerValue Is Nothing Then Return False
                    Return i.AnswerValue.IsIPv4
                Case RecordKind.answerIPv6
                    If i.QType <> DNSRecType.PTR OrElse i.AnswerValue Is Nothing Then Return False
                    Return i.AnswerValue.IsIPv6
                Case RecordKind.IsTCP_answer
                    Return i.RA
                Case RecordKind.IsTCP
                    Return i.IsTCP()
                Case RecordKind.IsEDNS
                    Return i.IsEDNS
                Case RecordKind.additionalHasIP
                    Return i.QType = DNSRecType.A AndAlso i.AnswerValue IsNot Nothing
                Case Else
                    Return True
            End Select
        End Function

    End Class

    ''' <summary>
    ''' The base for rules that decide at once, without awaiting; EvaluateAsync calls Matches on
    ''' these directly.
    ''' </summary>
    Friend MustInherit Class SyncRule
        Inherits RuleBase

        Public Sub New(ctp As RecordKind)
            MyBase.New(ctp)
        End Sub
        Friend MustOverride Function Matches(i As Query) As Boolean

    End Class

    ''' <summary>
    ''' Holds the Kind and Negated state shared by every rule, and the JSON and XML entry points.
    ''' Subclasses supply only their own fields through the protected hooks.
    ''' </summary>
    Friend MustInherit Class RuleBase

        Friend Kind As RecordKind
        Friend Negated As Boolean

        Protected MustOverride Sub WriteJson(json As Json.Object)
        Protected MustOverride Sub ReadJson(json As Json.Object)
        Protected MustOverride Sub ReadXml(elm As Xml.XmlElement)


        Protected Sub New(ctp As RecordKind)
            Kind = ctp
        End Sub

        Friend Function ToJson() As Json.Object
            Dim res As New Json.Object
            res.Add("Type", RuleTypeTable.RuleTypeNames.GetString(Kind))
            ' "Not" is written only when it is true, and FromJson reads a missing "Not" as False,
            ' so the two forms load the same.
            If Negated Then res.Add("Not", Negated)
            WriteJson(res)
            Return res
        End Function
        Friend Shared Function FromJson(json As Json.Object) As RuleBase
            ' Type may be a rule type name or an integer kind; any other JSON value type makes the
            ' DirectCast throw.
            Dim ctM As Json.BaseValue = json.Members("Type")
            Dim ct As RecordKind
            If TypeOf ctM Is Json.String Then
                ct = RuleTypeTable.RuleTypeNames.Parse(DirectCast(ctM, Json.String).Value)
            Else
                ct = DirectCast(ctM, Json.Integer).Value
            End If
            Dim res = CreateRule(ct)
            res.Negated = json.GetBool("Not", False)
            res.ReadJson(json)
            Return res
        End Function
        Friend Shared Function FromXml(elm As Xml.XmlElement) As RuleBase
            ' In XML, Type is always read as an integer attribute, unlike JSON, which also accepts
            ' a name.
            Dim res = CreateRule(XmlAttributeHelper.GetIntAttribute(elm, "Type", 0))
            res.Negated = XmlAttributeHelper.GetBoolAttribute(elm, "Not", False)
            res.ReadXml(elm)
            Return res
        End Function

        ''' <summary>
        ''' Negation is applied here, after the subclass has matched, so Matches and MatchesAsync
        ''' never look at Negated. Exceptions from a match pass through unchanged.
        ''' </summary>
        Friend Async Function EvaluateAsync(i As Query) As Task(Of Boolean)
            Dim res As Boolean
            If TypeOf Me Is SyncRule Then
                res = DirectCast(Me, SyncRule).Matches(i)
            Else
                res = Await DirectCast(Me, AsyncRule).MatchesAsync(i)
            End If
            If Negated Then Return Not res Else Return res
        End Function

    End Class

    ''' <summary>
    ''' Asks a plugin whether it lists an address or a domain. Which value is sent depends on Kind:
    ''' the source address, the answer value, or the query name.
    ''' </summary>
    Friend NotInheritable Class PluginListRule
        Inherits AsyncRule
        Friend PluginId As Guid
        Friend Sub New(ctp As RecordKind)
            MyBase.New(ctp)
        End Sub

        Protected Overrides Sub WriteJson(json As Json.Object)
            json.Add("PlugInID", PluginId.ToString)
        End Sub
        Protected Overrides Sub ReadJson(json As Json.Object)
            PluginId = New Guid(json.GetString("PlugInID"))
        End Sub
        Protected Overrides Sub ReadXml(elm As Xml.XmlElement)
            PluginId = New Guid(elm.GetAttribute("PlugInID"))
        End Sub

        Friend Overrides Async Function MatchesAsync(i As Query) As Task(Of Boolean)
            Dim py As PlugInHost
            Select Case Kind
                Case RecordKind.plugIn_answer
                    ' These checks come before the plugin lookup, so a query that does not apply
                    ' never calls the plugin.
                    If i.QType <> DNSRecType.PTR OrElse i.AnswerValue Is Nothing Then Return False
                Case RecordKind.plugIn_additional
                    If i.QType <> DNSRecType.A OrElse i.AnswerValue Is Nothing Then Return False
            End Select

            py = PluginManager.Plugins.FindPluginById(PluginId)
            ' A plugin that cannot be found makes the rule not match rather than raise an error.
            If py Is Nothing Then Return False

            Try
                Select Case Kind
                    Case RecordKind.plugIn
                        ' The cast is inside the Try, so a plugin that lacks the interface is
                        ' reported through ReportError like any other failure, and the exception
                        ' is thrown again.
                        Return Await DirectCast(py.GetPlugIn(), IListsIPAddress).ListsIPAddress(i.FromIP)
                    Case RecordKind.plugIn_answer
                        Return Await DirectCast(py.GetPlugIn(), IListsIPAddress).ListsIPAddress(i.AnswerValue)
                    Case RecordKind.plugIn_additional
                        Return Await DirectCast(py.GetPlugIn(), IListsIPAddress).ListsIPAddress(i.AnswerValue)
                    Case RecordKind.plugIn_domain
                        Return Await DirectCast(py.GetPlugIn(), IListsDomainName).ListsDomainName(i.QName)
                    Case Else
                        Return False
                End Select
            Catch ex As Exception
                ' The reported operation name follows the interface that was called.
                py.ReportError(If(Kind = RecordKind.plugIn_domain, "ListsDomainName", "ListsIPAddress"), ex)
                Throw ex
            End Try


        End Function
    End Class

    ''' <summary>
    ''' Hands the whole query to a plugin question, identified by QuestionId, together with the
    ''' stored configuration text.
    ''' </summary>
    Friend NotInheritable Class PluginQuestionRule
        Inherits AsyncRule
        Friend PluginId As Guid
        Friend QuestionId As Integer
        Friend QuestionConfig As String
        Friend Sub New()
            MyBase.New(RecordKind.plugInQuestion)
        End Sub

        Protected Overrides Sub WriteJson(json As Json.Object)
            json.Add("PlugInID", PluginId.ToString)
            json.Add("QuestionID", QuestionId)
            json.Add("QuestionConfig", QuestionConfig)
        End Sub
        Protected Overrides Sub ReadJson(json As Json.Object)
            PluginId = New Guid(json.GetString("PlugInID"))
            QuestionId = json.GetInt("QuestionID")
            QuestionConfig = json.GetString("QuestionConfig")
        End Sub
        Protected Overrides Sub ReadXml(elm As Xml.XmlElement)
            PluginId = New Guid(elm.GetAttribute("PlugInID"))
            QuestionId = XmlAttributeHelper.GetIntAttribute(elm, "QuestionID", 0)
            QuestionConfig = elm.InnerText
        End Sub

        Friend Overrides Async Function MatchesAsync(i As Query) As Task(Of Boolean)
            Dim py As PlugInHost
            Dim inst As IQuestions

            py = PluginManager.Plugins.FindPluginById(PluginId)
            If py Is Nothing Then Return False
            ' The cast is outside the Try, so only exceptions from QuestionAsk itself are reported
            ' to the plugin host before being thrown again.
            inst = DirectCast(py.GetPlugIn(), IQuestions)
            Try
                Return Await inst.QuestionAsk(QuestionId, QuestionConfig, i)
            Catch ex As Exception
                py.ReportError("QuestionAsk", ex)
                Throw ex
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Matches one exact name, or every name strictly below a wildcard's parent.
    ''' </summary>
    Friend NotInheritable Class DomainRule
        Inherits SyncRule
        Friend Domain As DomName = DomName.Root
        ''' <summary>
        ''' These cached wildcard values are set only by SetDomain. Assigning Domain directly leaves
        ''' Matches using the old values.
        ''' </summary>
        Private domFWlc As Boolean, fwc As DomName, fwcLevs As Integer
        Friend Sub New()
            MyBase.New(RecordKind.domain)
        End Sub

        Protected Overrides Sub WriteJson(json As Json.Object)
            json.Add("Domain", Domain.ToString)
        End Sub
        Protected Overrides Sub ReadJson(json As Json.Object)
            SetDomain(DomName.Parse(json.GetString("Domain"), True))
        End Sub
        Protected Overrides Sub ReadXml(elm As Xml.XmlElement)
            SetDomain(DomName.Parse(XmlAttributeHelper.GetStringAttribute(elm, "Domain", ""), True))
        End Sub

        ''' <summary>Sets Domain and, for a wildcard, the parent and level that Matches compares with.</summary>
        Friend Sub SetDomain(d As DomName)
            Domain = d
            domFWlc = Domain.IsWildcard
            If domFWlc Then
                fwc = Domain.Parent
                fwcLevs = fwc.SegmentCount
            End If
        End Sub

        Friend Overrides Function Matches(i As Query) As Boolean
            ' For "*.b.c", fwc is "b.c" and fwcLevs is 2: "a.b.c" has 3 segments and matches,
            ' while "b.c" itself does not. Without a wildcard the names must be equal.
            If domFWlc Then Return (i.QName.SegmentCount > fwcLevs AndAlso i.QName.EndsWith(fwc)) Else Return i.QName = Domain
        End Function

    End Class

    Friend NotInheritable Class RecordTypeRule
        Inherits SyncRule
        Friend RecordType As DNSRecType
        Friend Sub New()
            MyBase.New(RecordKind.recType)
        End Sub

        Protected Overrides Sub WriteJson(json As Json.Object)
            json.Add("RRType", ModuleDNSRecTypes.Name(RecordType))
        End Sub
        Protected Overrides Sub ReadJson(json As Json.Object)
            ' In JSON an unknown record type stops loading with an exception.
            If Not ModuleDNSRecTypes.TryParseDNSRecType(json.GetString("RRType"), RecordType) Then Throw New Exception("Unknown record type")
        End Sub
        Protected Overrides Sub ReadXml(elm As Xml.XmlElement)
            ' In XML the parse result is ignored, so an unknown type does not stop loading.
            ModuleDNSRecTypes.TryParseDNSRecType(XmlAttributeHelper.GetStringAttribute(elm, "RRType", ""), RecordType)
        End Sub

        Friend Overrides Function Matches(i As Query) As Boolean
            Return i.QType = RecordType
        End Function
    End Class

    ''' <summary>
    ''' Tests an address against a set of addresses or ranges. The kind chooses the source address
    ''' or the answer value of PTR or A queries.
    ''' </summary>
    Friend NotInheritable Class IPSetRule
        Inherits SyncRule
        Friend IPSet As NameList
        Friend Sub New(ctp As RecordKind)
            MyBase.New(ctp)
        End Sub

        Protected Overrides Sub WriteJson(json As Json.Object)
            json.Add("IPs", IPSet.Serialize())
        End Sub
        Protected Overrides Sub ReadJson(json As Json.Object)
            IPSet = NameList.DeSerialize(json.GetArray("IPs"))
        End Sub
        Protected Overrides Sub ReadXml(elm As Xml.XmlElement)
            ' XML stores the set as an access list element, and only its Items are kept.
            IPSet = AccessList.FromXML(elm).Items
        End Sub


        Friend Overrides Function Matches(i As Query) As Boolean
            Select Case Kind
                Case RecordKind.destIP
                    Return IPSet.Contains(i.FromIP)
                Case RecordKind.destIP_answer
                    If i.QType <> DNSRecType.PTR OrElse i.AnswerValue Is Nothing Then Return False
                    Return IPSet.Contains(i.AnswerValue)
                Case RecordKind.destIP_additional
                    If i.QType <> DNSRecType.A OrElse i.AnswerValue Is Nothing Then Return False
                    Return IPSet.Contains(i.AnswerValue)
                Case Else
                    ' Only the three destIP kinds are created for this class; any other Kind does
                    ' not match.
                    Return False
            End Select
        End Function
    End Class
    ''' <summary>
    ''' Ignores the query and decides only from the schedule and the local clock when evaluated.
    ''' </summary>
    Friend NotInheritable Class ScheduleRule
        Inherits SyncRule
        Friend Schedule As New WeekSchedule
        Friend Sub New()
            MyBase.New(RecordKind.TimePeriod)
        End Sub

        Protected Overrides Sub WriteJson(json As Json.Object)
            json.Add("Period", Schedule.Serialize)
        End Sub
        Protected Overrides Sub ReadJson(json As Json.Object)
            ' ParseSchedule throws on a missing or malformed period, so a bad value stops the rule
            ' from loading.
            Schedule = WeekSchedule.ParseSchedule(json.GetString("Period"))
        End Sub
        Protected Overrides Sub ReadXml(elm As Xml.XmlElement)
            Schedule = WeekSchedule.ParseSchedule(XmlAttributeHelper.GetStringAttribute(elm, "Period", ""))
        End Sub

        Friend Overrides Function Matches(i As Query) As Boolean
            Return Schedule.IsActiveNow
        End Function
    End Class

End Class
