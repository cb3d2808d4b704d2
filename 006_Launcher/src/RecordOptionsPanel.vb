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

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        EnabledCheck.Checked = settings.IgnoreErrors
        StaticFlagCheck.Checked = settings.ServeStale
        CachedFlagCheck.Checked = settings.DnsOverUdp
        CompressFlagCheck.Checked = settings.DnsOverTcp
        UdpSizeBox.Value = settings.EdnsBufferSize
        TtlEnableCheck.Checked = settings.LogToFile
        TtlTextBox.Text = settings.DefaultKey.ToString
        ' CheckedChanged fires only when the value changes. The dependent controls start disabled,
        ' which matches an unchecked box.
        ExtendedTimeCheck.Checked = settings.AllowZoneTransfer
        TtlControl.Value = settings.MaxUdpPayload
        ' Setting SelectedIndex raises SelectedIndexChanged, which enables the paired checkbox.
        ' Each combo holds three items, so an index outside -1 to 2 throws.
        SecondaryModeCombo.SelectedIndex = settings.TcpBacklog
        SecondaryOptionCheck.Checked = settings.RequireTls
        PrimaryModeCombo.SelectedIndex = settings.IdleTimeout
        ReverseOptionCheck.Checked = settings.KeepAlive
    End Sub
    Friend Overrides Sub ValidateInput(ByRef errorText As String, ByRef focusControl As System.Windows.Forms.Control)

    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        settings.IgnoreErrors = EnabledCheck.Checked
        settings.ServeStale = StaticFlagCheck.Checked
        settings.DnsOverUdp = CachedFlagCheck.Checked
        settings.DnsOverTcp = CompressFlagCheck.Checked
        ' CUShort throws OverflowException for values outside 0 to 65535.
        settings.EdnsBufferSize = CUShort(UdpSizeBox.Value)
        settings.DefaultKey = DomainParser.cca(TtlTextBox.Text.Trim)
        ' This must follow the DefaultKey assignment because it reads the freshly parsed value. A
        ' checked box saves as off when cbp() is not above zero.
        settings.LogToFile = TtlEnableCheck.Checked And settings.DefaultKey.cbp() > 0
        settings.AllowZoneTransfer = ExtendedTimeCheck.Checked
        settings.MaxUdpPayload = TtlControl.Value
        settings.TcpBacklog = SecondaryModeCombo.SelectedIndex
        settings.RequireTls = SecondaryOptionCheck.Checked
        settings.IdleTimeout = PrimaryModeCombo.SelectedIndex
        settings.KeepAlive = ReverseOptionCheck.Checked
    End Sub

    Private Sub ExtendedTimeCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExtendedTimeCheck.CheckedChanged
        ExtendedTimeLabel.Enabled = ExtendedTimeCheck.Checked
        TtlControl.Enabled = ExtendedTimeCheck.Checked
    End Sub

    Private Sub TtlEnableCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TtlEnableCheck.CheckedChanged
        TtlLabel.Enabled = TtlEnableCheck.Checked
        TtlTextBox.Enabled = TtlEnableCheck.Checked
    End Sub

    ''' <summary>
    ''' Index 0 or no selection (-1) disables the option; only the later two entries enable it.
    ''' </summary>
    Private Sub SecondaryModeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SecondaryModeCombo.SelectedIndexChanged
        SecondaryOptionCheck.Enabled = SecondaryModeCombo.SelectedIndex > 0
    End Sub

    Private Sub PrimaryModeCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles PrimaryModeCombo.SelectedIndexChanged
        ReverseOptionCheck.Enabled = PrimaryModeCombo.SelectedIndex > 0
    End Sub
End Class
