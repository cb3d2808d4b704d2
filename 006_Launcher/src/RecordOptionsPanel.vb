''' <summary>
''' A settings page that moves a group of server options between a ServerSettings object and this
''' panel's check boxes, numeric boxes, text box and combo boxes. LoadSettings copies each setting
''' into its control, and SaveSettings writes the controls back into the same settings. The change
''' handlers turn dependent controls on or off to match their governing check box or combo.
''' </summary>
Public NotInheritable Class RecordOptionsPanel
    Inherits OptionsPanelBase

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Caption = StringTable.kn(-1842920491)
        Identifier = StringTable.kn(-1842920654)
    End Sub

    ''' <summary>
    ''' Setting Checked or SelectedIndex raises the change handlers below whenever the loaded value
    ''' differs from the control's current one, so the dependent controls follow the loaded values.
    ''' </summary>
    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        EnabledCheck.Checked = settings.RoundRobin
        StaticFlagCheck.Checked = settings.SendNotify
        CachedFlagCheck.Checked = settings.AutoUpdateRoot
        CompressFlagCheck.Checked = settings.StandardEmptyZones
        UdpSizeBox.Value = settings.EdnsPayload
        TtlEnableCheck.Checked = settings.BindVersionEnabled
        TtlTextBox.Text = settings.BindVersionText.ToString
        ExtendedTimeCheck.Checked = settings.LccEnabled
        TtlControl.Value = settings.LccMax
        SecondaryModeCombo.SelectedIndex = settings.UdpRootProc
        SecondaryOptionCheck.Checked = settings.UdpRootLog
        PrimaryModeCombo.SelectedIndex = settings.UdpAnyProc
        ReverseOptionCheck.Checked = settings.UdpAnyLog
    End Sub
    Friend Overrides Sub ValidateInput(ByRef errorText As String, ByRef focusControl As System.Windows.Forms.Control)

    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        settings.RoundRobin = EnabledCheck.Checked
        settings.SendNotify = StaticFlagCheck.Checked
        settings.AutoUpdateRoot = CachedFlagCheck.Checked
        settings.StandardEmptyZones = CompressFlagCheck.Checked
        ' CUShort rounds the decimal and throws if the value falls outside 0 to 65535.
        settings.EdnsPayload = CUShort(UdpSizeBox.Value)
        settings.BindVersionText = DNSCharStr.Parse(TtlTextBox.Text.Trim)
        ' This must run after BindVersionText is assigned. Text that trims to nothing, such as "
        ' ", gives Length 0, so the option is saved as off even when its box is ticked.
        settings.BindVersionEnabled = TtlEnableCheck.Checked And settings.BindVersionText.Length > 0
        settings.LccEnabled = ExtendedTimeCheck.Checked
        settings.LccMax = TtlControl.Value
        settings.UdpRootProc = SecondaryModeCombo.SelectedIndex
        settings.UdpRootLog = SecondaryOptionCheck.Checked
        settings.UdpAnyProc = PrimaryModeCombo.SelectedIndex
        settings.UdpAnyLog = ReverseOptionCheck.Checked
    End Sub

    Private Sub ExtendedTimeCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExtendedTimeCheck.CheckedChanged
        ExtendedTimeLabel.Enabled = ExtendedTimeCheck.Checked
        TtlControl.Enabled = ExtendedTimeCheck.Checked
    End Sub

    Private Sub TtlEnableCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TtlEnableCheck.CheckedChanged
        TtlLabel.Enabled = TtlEnableCheck.Checked
        TtlTextBox.Enabled = TtlEnableCheck.Checked
    End Sub

    Private Sub SecondaryModeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondaryModeCombo.SelectedIndexChanged
        ' Only a mode after the first entry enables the log option, so index 0 and no selection
        ' (-1) both disable it.
        SecondaryOptionCheck.Enabled = SecondaryModeCombo.SelectedIndex > 0
    End Sub

    Private Sub PrimaryModeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrimaryModeCombo.SelectedIndexChanged
        ReverseOptionCheck.Enabled = PrimaryModeCombo.SelectedIndex > 0
    End Sub
End Class
