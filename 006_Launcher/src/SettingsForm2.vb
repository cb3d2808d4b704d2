''' <summary>
''' Edits a ResolverSettings in a dialog: LoadSettings copies each field into the controls, and
''' OkButton_Click builds a new ResolverSettings from them. The two CheckedChanged handlers keep
''' dependent controls enabled only while the checkbox or option that governs them is checked. On
''' OK, the settings are validated, serialized to JSON and sent through AppInfo.SendCommand, and
''' only then does the dialog close with OK. Controls keep their designer defaults unless
''' LoadSettings runs before the form is shown.
''' </summary>
Public NotInheritable Class SettingsForm2

    Dim presenter As New EditDialogPresenter(Me, "HelpTopic")

    Public Sub New()
        InitializeComponent()
    End Sub

    Friend Sub LoadSettings(ByVal settings As ResolverSettings)
        ' Changing Checked raises CheckedChanged, so TtlPanel's enabled state follows the loaded
        ' value.
        OverrideTtlCheck.Checked = settings.Enabled
        MinTtlBox.Value = settings.QueryLimit
        MaxTtlBox.Value = settings.RetryCount
        ' Any mode other than AllDynamicAndSecondary or OnlyMatching shows as MinimumTtlOption and is saved back as Standard.
        Select Case settings.Mode
            Case CacheMode.AllDynamicAndSecondary
                RecordTtlOption.Checked = True
            Case CacheMode.OnlyMatching
                CustomTtlOption.Checked = True
            Case Else
                MinimumTtlOption.Checked = True
        End Select
        DefaultTtl.Value = settings.TimeToLive
        TtlRecordsList.LoadEntries(settings.IncludeList.Items)
        ResponseList.LoadEntries(settings.ExcludeList.Items)
    End Sub

    Private Sub OverrideTtlCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OverrideTtlCheck.CheckedChanged
        Me.TtlPanel.Enabled = Me.OverrideTtlCheck.Checked
    End Sub

    Private Sub TtlOption_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CustomTtlOption.CheckedChanged, MinimumTtlOption.CheckedChanged
        ' Only two options are wired, but leaving CustomTtlOption for RecordTtlOption unchecks it,
        ' which still raises its event.
        DefaultTtl.Enabled = Me.CustomTtlOption.Checked
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OkButton.Click
        ' A zero TTL is rejected only with override and custom both on. For example, override on,
        ' custom selected, TTL 0 shows the error on tab 0 and leaves DialogResult unset, so the
        ' dialog stays open.
        If OverrideTtlCheck.Checked AndAlso CustomTtlOption.Checked AndAlso DefaultTtl.Value = 0 Then
            SettingsTabs.SelectedIndex = 0
            AppState.ShowError("You must enter a non-zero TTL")
            DefaultTtl.Focus()
        Else
            Dim settings As New ResolverSettings
            settings.Enabled = OverrideTtlCheck.Checked
            settings.QueryLimit = MinTtlBox.Value
            settings.RetryCount = MaxTtlBox.Value
            If RecordTtlOption.Checked Then
                settings.Mode = CacheMode.AllDynamicAndSecondary
            ElseIf CustomTtlOption.Checked Then
                settings.Mode = CacheMode.OnlyMatching
            Else
                settings.Mode = CacheMode.Standard
            End If
            settings.TimeToLive = DefaultTtl.Value
            settings.IncludeList.Items = TtlRecordsList.GetEntries
            settings.ExcludeList.Items = ResponseList.GetEntries

            AppInfo.SendCommand(Commands.LogCategory.IPBlocks, JsonMapX.Serialize(Of ResolverSettings)(settings).EncodeJson(True, 0), String.Empty)
            ' DialogResult is set only after the command has been sent.
            DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

End Class
