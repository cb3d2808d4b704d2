' Options panel that moves the NXDOMAIN redirect settings between a ServerSettings object and its
' controls. LoadSettings fills the checkbox, the IPv4 and IPv6 inputs and the text box, and keeps
' the exclusion options in exclusionState. The Advanced dialog edits that held copy, and
' SaveSettings writes everything back. ValidateInput checks the addresses only while the feature
' is enabled.
Partial Public NotInheritable Class DnsForwarderPanel
    Inherits OptionsPanelBase

    ''' <summary>
    ''' Holds the exclusion options between LoadSettings and SaveSettings, because they have no
    ''' controls on this panel.
    ''' </summary>
    Private exclusionState As ExclusionsDialog.DialogState

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add code below....
        Caption = StringTable.kn(-1842920177)
        Identifier = StringTable.kn(-1842920078)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal src As ServerSettings)
        EnableCheckBox.Checked = src.NxDomainEnabled
        Ipv4Input.Value = src.NxDomainIPv4
        Ipv6Input.Value = src.NxDomainIPv6
        DomainTextBox.Text = src.NxDomainTxt.ToString()
        exclusionState.FirstOption = src.NxDomainOnlyWww
        exclusionState.SecondOption = src.NxDomainExceptAa
        exclusionState.ThirdOption = src.NxDomainExceptDnsbl
        exclusionState.Excluded = src.NxDomainExceptDomains
        exclusionState.SelectedKind = src.NxDomainExceptIPs.ToIPACL()
    End Sub

    Friend Overrides Sub ValidateInput(ByRef errMsg As String, ByRef focusCtl As Control)
        If EnableCheckBox.Checked Then
            ' Reports at most one error. An invalid IPv4 address is reported first, then an
            ' invalid IPv6 address, then both fields being blank. One blank field is accepted if
            ' the other holds a valid address.
            If Not Ipv4Input.IsBlank And Not Ipv4Input.IsValid Then
                errMsg = StringTable.kn(-1842918446)
                focusCtl = Ipv4Input : Exit Sub
            ElseIf Not Ipv6Input.IsBlank And Not Ipv6Input.IsValid Then
                errMsg = StringTable.kn(-1842918607)
                focusCtl = Ipv6Input : Exit Sub
            ElseIf Ipv4Input.IsBlank And Ipv6Input.IsBlank Then
                errMsg = StringTable.kn(-1842918647)
                focusCtl = Ipv4Input
            End If
        End If
    End Sub

    Friend Overrides Sub SaveSettings(ByVal dest As ServerSettings)
        ' When both addresses are blank, the feature is saved as disabled rather than enabled.
        ' Changing Checked here also raises CheckedChanged, which disables DetailsPanel.
        If Ipv4Input.IsBlank And Ipv6Input.IsBlank Then EnableCheckBox.Checked = False
        dest.NxDomainEnabled = EnableCheckBox.Checked
        dest.NxDomainIPv4 = Ipv4Input.Value
        dest.NxDomainIPv6 = Ipv6Input.Value
        dest.NxDomainTxt = DNSCharStr.Parse(DomainTextBox.Text.Trim())
        dest.NxDomainOnlyWww = exclusionState.FirstOption
        dest.NxDomainExceptAa = exclusionState.SecondOption
        dest.NxDomainExceptDnsbl = exclusionState.ThirdOption
        dest.NxDomainExceptDomains = exclusionState.Excluded
        dest.NxDomainExceptIPs = exclusionState.SelectedKind.Items
    End Sub

    Private Sub EnableCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles EnableCheckBox.CheckedChanged
        ' The detail controls can be edited only while the feature is checked.
        DetailsPanel.Enabled = EnableCheckBox.Checked
    End Sub

    Private Sub AdvancedButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles AdvancedButton.Click
        Using dlg As New ExclusionsDialog()
            dlg.LoadState(exclusionState)
            ' If the dialog is cancelled, exclusionState keeps its previous values.
            If dlg.ShowDialog() = DialogResult.OK Then
                exclusionState = dlg.SaveState()
            End If
        End Using
    End Sub
End Class
