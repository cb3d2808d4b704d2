Option Strict On

Imports WelviLix.SimpleDNS

Public NotInheritable Class ListenSettingsForm
    Inherits OptionsPanelBase

    Public Sub New()
        InitializeComponent()
        Caption = "Diag Tools"
        Identifier = "diag_tools"
    End Sub

    Friend Overrides Sub SpecificDataToCtrl(ByVal Data As ServerSettings)
        Ipv4Enable.Checked = Data.UseIPv4
        Ipv4Combo.Enabled = Data.UseIPv4
        Ipv6Enable.Checked = Data.AllowRecursion
        Ipv6Combo.Enabled = Data.AllowRecursion
        ' The handler ignores its arguments, so passing Nothing just syncs both combos with the
        ' checkboxes.
        Ipv4Enable_CheckedChanged(Nothing, Nothing)

        ' Index 0 is always "(Default)"; SaveSettings turns index 0 into the wildcard address. If
        ' no entry matches the saved address, the selection stays on it.
        Ipv4Combo.Items.Add("(Default)")
        Ipv4Combo.SelectedIndex = 0
        Ipv6Combo.Items.Add("(Default)")
        Ipv6Combo.SelectedIndex = 0
        For Each ip As ServerSettings.AddressEntry In AppState.AllowedSubnets
            If ip.abr.IsIPv4() Then
                Ipv4Combo.Items.Add(ip.abr)
                If ip.abr = Data.IPv4Address Then
                    ' If several entries match, the last one wins.
                    Ipv4Combo.SelectedIndex = Ipv4Combo.Items.Count - 1
                End If
            Else
                Ipv6Combo.Items.Add(ip.abr)
                If ip.abr = Data.IPv6Address Then
                    Ipv6Combo.SelectedIndex = Ipv6Combo.Items.Count - 1
                End If
            End If
        Next

        If Data.UdpEnabled Then
            DefaultRadio.Checked = True
        Else
            CustomRadio.Checked = True
        End If
        PortBox.Value = Data.ApiPort

        ExtraCheck.Checked = Data.EdnsEnabled
    End Sub

    Friend Overrides Sub ValidateInput(
       ByRef errMsg As String,
       ByRef errCtrl As Control)
        ' errMsg and errCtrl are left untouched when at least one family is checked.
        If Not Ipv4Enable.Checked And Not Ipv6Enable.Checked Then
            errMsg = "You must select at least one IP protocol"
            errCtrl = Ipv4Enable
        End If
    End Sub

    Friend Overrides Sub SaveSettings(ByVal Data As ServerSettings)
        Data.UseIPv4 = Ipv4Enable.Checked
        Data.AllowRecursion = Ipv6Enable.Checked
        If Ipv4Combo.SelectedIndex = 0 Then
            Data.IPv4Address = SdnsIPv4.FromIPAddress(System.Net.IPAddress.Any)
        Else
            ' Items past index 0 are the address objects added in SpecificDataToCtrl.
            Data.IPv4Address = CType(Ipv4Combo.SelectedItem, SdnsIPv4)
        End If
        If Ipv6Combo.SelectedIndex = 0 Then
            Data.IPv6Address = SdnsIPv6.FromIPAddress(System.Net.IPAddress.IPv6Any)
        Else
            Data.IPv6Address = CType(Ipv6Combo.SelectedItem, SdnsIPv6)
        End If
        Data.UdpEnabled = DefaultRadio.Checked
        ' The port is saved even when the default option is chosen and the box is disabled.
        Data.ApiPort = PortBox.Value

        Data.EdnsEnabled = ExtraCheck.Checked
    End Sub

    Private Sub Ipv4Enable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Ipv4Enable.CheckedChanged, Ipv6Enable.CheckedChanged
        Ipv4Combo.Enabled = Ipv4Enable.Checked
        Ipv6Combo.Enabled = Ipv6Enable.Checked
    End Sub

    Private Sub CustomRadio_CheckedChanged() Handles CustomRadio.CheckedChanged, DefaultRadio.CheckedChanged
        PortBox.Enabled = CustomRadio.Checked
    End Sub

End Class
