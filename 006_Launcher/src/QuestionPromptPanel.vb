' Edits a plugin-question rule. LoadSettings copies the rule's PluginId and QuestionId into the
' two fields, then loads the plugin's assembly to show that question's value prompt.
' CreateSettings later builds a fresh rule from those fields plus the entered value, so
' LoadSettings must run first. IsValid rejects an empty value.
Imports WelviLix.SimpleDNS.Plugin

Partial Public NotInheritable Class QuestionPromptPanel
    Private mQuestExtn_ID As Integer
    Private mQuestion_ID As Guid

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Overrides Sub LoadSettings(ByVal rr As DnsRules.RuleBase, ByVal hi As PluginListForm, ByVal hasFull As Boolean)
        With DirectCast(rr, DnsRules.PluginQuestionRule)
            mQuestion_ID = .PluginId
            mQuestExtn_ID = .QuestionId
            GetNegateCheck().Checked = .Negated
            Dim entry As PluginSettings = hi.FindEntry(.PluginId)
            ' The plugin type is instantiated from its assembly file on every load only to read
            ' the prompt text. The CType fails if the created object does not implement
            ' IQuestions.
            Dim questions As IQuestions = CType( _
                System.Reflection.Assembly.LoadFrom(AppState.PluginsPath & StringTable.kn(-1842933850) & entry.Info.FileName) _
                .CreateInstance(entry.Info.TypeName), IQuestions)
            PromptLabel.Text = questions.QuestionList()(mQuestExtn_ID).ValuePrompt
            ValueBox.Text = .QuestionConfig
        End With
    End Sub

    Friend Overrides Function IsValid() As Boolean
        ' Whitespace-only input counts as empty, which matches the trimmed text that
        ' CreateSettings stores.
        If ValueBox.Text.Trim.Length > 0 Then
            Return True
        Else
            AppState.ShowWarning(StringTable.kn(-1842907877))
            Return False
        End If
    End Function

    Friend Overrides Function CreateSettings() As DnsRules.RuleBase
        ' A new rule is built rather than editing the loaded one. If LoadSettings never ran, the
        ' IDs would be 0 and Guid.Empty.
        Dim ExtnObj As DnsRules.PluginQuestionRule = DirectCast(DnsRules.CreateRule(RecordKind.plugInQuestion), DnsRules.PluginQuestionRule)
        ExtnObj.PluginId = mQuestion_ID
        ExtnObj.QuestionId = mQuestExtn_ID
        ExtnObj.QuestionConfig = ValueBox.Text.Trim
        ExtnObj.Negated = GetNegateCheck().Checked
        Return ExtnObj
    End Function

End Class
