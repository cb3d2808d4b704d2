' Settings page for response filtering. LoadSettings turns the remove and trusted filter lists
' into IP ACLs for two group boxes, and SaveSettings stores only their Items back. A
' CheckedChanged handler on the enable checkbox switches the dependent controls on or off.
Imports WelviLix.SimpleDNS

Public NotInheritable Class ToggleSectionPage

    Sub New()
        InitializeComponent()
        Caption = "CHK_ENABLED"
        Identifier = "DNS.ZIMP_"
    End Sub

    Friend Overrides Sub LoadSettings(ByVal this As ServerSettings)
        EnableCheckBox.Checked = this.ResponseFilterEnabled
        UpperGroupBox.SetValue(this.RemoveFilter.ToIPACL())
        LowerGroupBox.SetValue(this.TrustedFilter.ToIPACL())
    End Sub

    Friend Overrides Sub SaveSettings(ByVal this As ServerSettings)
        this.ResponseFilterEnabled = EnableCheckBox.Checked
        ' Only the ACL's Items are kept, which mirrors the ToIPACL conversion done in
        ' LoadSettings.
        this.RemoveFilter = UpperGroupBox.GetValue.Items
        this.TrustedFilter = LowerGroupBox.GetValue.Items
    End Sub

    ''' <summary>
    ''' Changes the enabled values appropriately
    ''' </summary>
    Private Sub EnableAppropriateControls(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableCheckBox.CheckedChanged
        ' Also runs when LoadSettings changes Checked, so the controls follow the loaded state.
        UpperGroupBox.Enabled = EnableCheckBox.Checked
        LowerNoteLabel.Enabled = EnableCheckBox.Checked
        LowerGroupBox.Enabled = EnableCheckBox.Checked
    End Sub

End Class
