Imports WelviLix.SimpleDNS.Plugin

Partial Public NotInheritable Class QuestionPromptPanel
    ''' <summary>
    ''' Both ids come from the loaded record and are written back unchanged by CreateSettings.
    ''' </summary>
    Private mQuestExtn_ID As Integer
    Private mQuestion_ID As Guid

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Overrides Sub CopyDBtoForm(ByVal rr As DnsRecords.ConfigBase, ByVal hi As PluginListForm, ByVal hasFull As Boolean)
        With DirectCast(rr, DnsRecords.PairRecord)
            mQuestion_ID = .rw
            mQuestExtn_ID = .rx
            GetUseDefaultCheck().Checked = .sc
            Dim entry As SessionRecord = hi.FindEntry(.rw)
            ' The plugin assembly and type named by the entry are loaded at run time. If the type
            ' is missing, questions is Nothing and the next line throws.
            Dim questions As IQuestions = CType( _
                System.Reflection.Assembly.LoadFrom(AppState.PluginsPath & StringTable.kn(-1842933850) & entry.Appearance.ada) _
                .CreateInstance(entry.Appearance.adb), IQuestions)
            ' The stored index must be within the plugin's question list.
            PromptLabel.Text = questions.QuestionList()(mQuestExtn_ID).ValuePrompt
            ValueBox.Text = .ry
        End With
    End Sub

    Friend Overrides Function IsValid2() As Boolean
        ' Whitespace alone counts as empty, matching the trimmed value saved below.
        If ValueBox.Text.Trim.Length > 0 Then
            Return True
        Else
            AppState.ShowWarning(StringTable.kn(-1842907877))
            Return False
        End If
    End Function

    Friend Overrides Function CreateSettings() As DnsRecords.ConfigBase
        Dim ExtnObj As DnsRecords.PairRecord = DirectCast(DnsRecords.qe(ItemKind.PluginQuestion), DnsRecords.PairRecord)
        ExtnObj.rw = mQuestion_ID
        ExtnObj.rx = mQuestExtn_ID
        ExtnObj.ry = ValueBox.Text.Trim
        ExtnObj.sc = GetUseDefaultCheck().Checked
        Return ExtnObj
    End Function

End Class
