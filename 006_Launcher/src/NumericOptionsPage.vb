' Settings page that copies four recursion settings (access list, parallel limit, response-IP
' matching and the 0x20 flag) from a ServerSettings object into its controls in LoadSettings, then
' writes the same four values back in SaveSettings.
Imports WelviLix.SimpleDNS

Public NotInheritable Class NumericOptionsPage

    Sub New()
        InitializeComponent()
        Caption = "_CHK_ENABLED"
        Identifier = "DNS.ZLLT_"
    End Sub

    Friend Overrides Sub LoadSettings(ByVal this As ServerSettings)
        ' The access list goes in through SetValue and comes back through GetValue in
        ' SaveSettings, so the two sides must stay in step.
        ListGroupBox.SetValue(this.RecursionAcl)
        NumberTextBox.Value = this.RecursionMaxParallel
        OptionCheckBox.Checked = this.RecursionMatchRespIP
        AutoCheckBox.Checked = this.RecursionDns0x20
    End Sub

    Friend Overrides Sub ValidateInput(ByRef msg As String, ByRef control As System.Windows.Forms.Control)
    End Sub

    Friend Overrides Sub SaveSettings(ByVal that As ServerSettings)
        that.RecursionAcl = ListGroupBox.GetValue
        that.RecursionMaxParallel = NumberTextBox.Value
        that.RecursionMatchRespIP = OptionCheckBox.Checked
        that.RecursionDns0x20 = AutoCheckBox.Checked
    End Sub

End Class
