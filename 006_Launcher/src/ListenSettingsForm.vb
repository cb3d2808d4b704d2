' Settings panel that copies outbound-address, UDP-port and EDNS options from a ServerSettings
' object into its controls and back. LoadSettings fills both address lists from
' AppState.AllowedSubnets and selects the stored addresses. SaveSettings writes the choices back,
' turning the "(Default)" entry into the any-address. Change handlers keep each list and the port
' box enabled only while the option that controls it is on.
Option Strict On

Imports WelviLix.SimpleDNS

Public NotInheritable Class ListenSettingsForm
    Inherits OptionsPanelBase

    Public Sub New()
        InitializeComponent()
        Caption = "Diag Tools"
        Identifier = "diag_tools"
    End Sub

    Friend Overrides Sub LoadSettings(ByVal Data As ServerSettings)
        Ipv4Enable.Checked = Data.OutboundViaIPv4
        Ipv4Combo.Enabled = Data.OutboundViaIPv4
        Ipv6Enable.Checked = Data.OutboundViaIPv6
        Ipv6Combo.Enabled = Data.OutboundViaIPv6
        ' The handler ignores its arguments, so passing Nothing just re-syncs both lists' enabled
        ' state from the check boxes.
        Ipv4Enable_CheckedChanged(Nothing, Nothing)

        ' Index 0 is the "(Default)" placeholder and stays selected unless a stored address
        ' matches below; SaveSettings treats index 0 as the any-address.
        Ipv4Combo.Items.Add("(Default)")
        Ipv4Combo.SelectedIndex = 0
        Ipv6Combo.Items.Add("(Default)")
        Ipv6Combo.SelectedIndex = 0
        For Each ip As ServerSettings.LocalAddress In AppState.AllowedSubnets
            ' Any address that is not IPv4 goes to the IPv6 list; the item just added is selected
            ' when it equals the stored outbound address.
            If ip.Address.IsIPv4() Then
                Ipv4Combo.Items.Add(ip.Address)
                If ip.Address = Data.OutboundIPv4 Then
                    Ipv4Combo.SelectedIndex = Ipv4Combo.Items.Count - 1
                End If
            Else
                Ipv6Combo.Items.Add(ip.Address)
                If ip.Address = Data.OutboundIPv6 Then
                    Ipv6Combo.SelectedIndex = Ipv6Combo.Items.Count - 1
                End If
            End If
        Next

        If Data.RandomUdpPort Then
            DefaultRadio.Checked = True
        Else
            CustomRadio.Checked = True
        End If
        PortBox.Value = Data.UdpPort

        ExtraCheck.Checked = Data.EdnsEnabled
    End Sub

    Friend Overrides Sub ValidateInput(
       ByRef errMsg As String,
       ByRef errCtrl As Control)
        ' errMsg and errCtrl are set only on failure, so they keep their passed values when either
        ' protocol is on.
        If Not Ipv4Enable.Checked And Not Ipv6Enable.Checked Then
            errMsg = "You must select at least one IP protocol"
            errCtrl = Ipv4Enable
        End If
    End Sub

    Friend Overrides Sub SaveSettings(ByVal Data As ServerSettings)
        Data.OutboundViaIPv4 = Ipv4Enable.Checked
        Data.OutboundViaIPv6 = Ipv6Enable.Checked
        If Ipv4Combo.SelectedIndex = 0 Then
            Data.OutboundIPv4 = SdnsIPv4.FromIPAddress(System.Net.IPAddress.Any)
        Else
            Data.OutboundIPv4 = CType(Ipv4Combo.SelectedItem, SdnsIPv4)
        End If
        If Ipv6Combo.SelectedIndex = 0 Then
            Data.OutboundIPv6 = SdnsIPv6.FromIPAddress(System.Net.IPAddress.IPv6Any)
        Else
            Data.OutboundIPv6 = CType(Ipv6Combo.SelectedItem, SdnsIPv6)
        End If
        Data.RandomUdpPort = DefaultRadio.Checked
        ' The port is saved even when the random-port option is chosen.
        Data.UdpPort = PortBox.Value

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
