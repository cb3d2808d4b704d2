Imports System.Runtime.CompilerServices
Imports WelviLix.SimpleDNS

''' <summary>What the plug-in rule editor adds to the server's rules (DnsRules): their dialogs, texts and group modes.</summary>
Friend Module RuleEditing

    ''' <summary>Whether a rule of the kind is edited in a dialog (groups, IP addresses, schedules, plug-in questions).</summary>
    Friend Function HasPrompt(ByVal kind As RecordKind) As Boolean
        ' Any kind not named here returns False.
        Select Case kind
            Case RecordKind.all, RecordKind.sourceIP, RecordKind.sourceIP_answer, RecordKind.sourceIP_additional, RecordKind.TimePeriod, RecordKind.plugInQuestion
                Return True
        End Select
        Return False
    End Function

    <Extension()>
    Friend Function GetEditDialog(ByVal rule As DnsRules.RuleBase) As OptionsDialogBase
        ' The type tests run in order, and any rule that is not a group, an IP address rule or a
        ' schedule rule gets a QuestionPromptPanel.
        If TypeOf rule Is DnsRules.CompositeRule Then Return New DnsClassDialog
        If TypeOf rule Is DnsRules.IPAddressRule Then Return New IpAddressDialog
        If TypeOf rule Is DnsRules.ScheduleRule Then Return New ScheduleEditor
        Return New QuestionPromptPanel
    End Function

    ''' <summary>A group's mode: 1 all, 2 any, 3 not all, 4 none of its rules.</summary>
    <Extension()>
    Friend Function GetMode(ByVal group As DnsRules.CompositeRule) As Integer
        ' MatchAll gives 1 or else 2, and Negated adds 2. So MatchAll with Negated gives 3 (not
        ' all), and Negated alone gives 4 (none).
        Return If(group.MatchAll, 1, 2) + If(group.Negated, 2, 0)
    End Function

    <Extension()>
    Friend Sub SetMode(ByVal group As DnsRules.CompositeRule, ByVal mode As Integer)
        ' Reverses GetMode: modes 1 and 3 set MatchAll, and modes 3 and up set Negated. An
        ' out-of-range 0 acts like 2, and 5 acts like 4.
        group.MatchAll = mode = 1 OrElse mode = 3
        group.Negated = mode >= 3
    End Sub

    ''' <summary>The rule as the tree shows it: its kind and value, plug-ins by their instance names.</summary>
    <Extension()>
    Friend Function AsStringUsingNames(ByVal rule As DnsRules.RuleBase, ByVal app As PluginListForm) As String
        Dim kind = QuestionTypeNames.Names.GetString(rule.Kind)
        Dim s As String
        If TypeOf rule Is DnsRules.CompositeRule Then
            ' A group's negation is already in its phrase, so it returns here and never gets the
            ' "Not " prefix below.
            s = {"All of", "Any of", "Not all of", "None of"}(DirectCast(rule, DnsRules.CompositeRule).GetMode - 1)
            Return s
        ElseIf TypeOf rule Is DnsRules.IPAddressRule Then
            ' When Address is Nothing, the text is the kind name followed by a space only.
            s = kind & " " & DirectCast(rule, DnsRules.IPAddressRule).Address?.ToString
        ElseIf TypeOf rule Is DnsRules.RecordTypeRule Then
            s = kind & " " & ModuleDNSRecTypes.Name(DirectCast(rule, DnsRules.RecordTypeRule).RecordType)
        ElseIf TypeOf rule Is DnsRules.DomainRule Then
            s = kind & " " & DirectCast(rule, DnsRules.DomainRule).Domain.ToString(ModuleCommon.ShowNativeIDNs)
        ElseIf TypeOf rule Is DnsRules.ScheduleRule Then
            s = kind & " " & DirectCast(rule, DnsRules.ScheduleRule).Schedule.ToString
        ElseIf TypeOf rule Is DnsRules.PluginListRule Then
            s = kind & " " & InstanceName(app, DirectCast(rule, DnsRules.PluginListRule).PluginId)
        ElseIf TypeOf rule Is DnsRules.PluginQuestionRule Then
            With DirectCast(rule, DnsRules.PluginQuestionRule)
                ' Shows no kind name: the instance name, "#" and the question id, then " = " and
                ' the config only when the config is not empty.
                s = InstanceName(app, .PluginId) & " #" & .QuestionId & If(String.IsNullOrEmpty(.QuestionConfig), "", " = " & .QuestionConfig)
            End With
        Else
            s = kind
        End If
        Return If(rule.Negated, "Not ", "") & s
    End Function

    Private Function InstanceName(ByVal app As PluginListForm, ByVal id As Guid) As String
        ' Falls back to the Guid text when no form is given or the form does not find the entry.
        Dim entry = If(app Is Nothing, Nothing, app.FindEntry(id))
        Return If(entry Is Nothing, id.ToString, entry.DisplayName)
    End Function

End Module
