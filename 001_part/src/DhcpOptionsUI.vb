''' <summary>
''' The DHCP plug-in's page in the GUI's instance dialog: the server's address and subnet, the DNS
''' suffix, the dynamic address range, the DNS update and logging switches, and the buttons that
''' open the default options and the reservations. Settings it does not show (the port, the
''' reservations and groups) are kept from the loaded config.
''' </summary>
Friend Class DhcpOptionsUI
    Inherits OptionsUI

    ''' <summary>
    ''' The config that LoadData read or created. SaveData writes the shown fields into this same
    ''' object and serializes it, so the port, reservations and option groups carry through
    ''' unchanged. The options and reservation dialogs also edit it directly.
    ''' </summary>
    Private Cfg As dhcpConfig
    ''' <summary>
    ''' Kept in the same order as cmbServerIP's items, so the combo's SelectedIndex indexes this
    ''' list. It stays empty when GetServerIPs is Nothing.
    ''' </summary>
    Private ServerIPs As New List(Of IPandSubnet)

    ''' <summary>
    ''' The default DropDown style lets an address that is not in the list be typed in. Typing one
    ''' leaves the mask as it is.
    ''' </summary>
    Friend WithEvents cmbServerIP As New ComboBox With {.Bounds = New Rectangle(160, 10, 120, 21)}
    ''' <summary>
    ''' As a drop-down list it always holds one of the 33 items once loaded, so SelectedIndex stays
    ''' in 0 to 32.
    ''' </summary>
    Friend cmbMask As New ComboBox With {.Bounds = New Rectangle(160, 37, 160, 21), .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend txtSuffix As New TextBox With {.Bounds = New Rectangle(160, 64, 200, 20)}
    Friend WithEvents chkDynamic As New CheckBox With {.Text = "Assign IP addresses dynamically from:", .Bounds = New Rectangle(10, 94, 250, 20)}
    Friend txtFrom As New TextBox With {.Bounds = New Rectangle(30, 118, 110, 20), .MaxLength = 15, .Enabled = False}
    Friend txtTo As New TextBox With {.Bounds = New Rectangle(170, 118, 110, 20), .MaxLength = 15, .Enabled = False}
    Friend chkUpdateFwd As New CheckBox With {.Text = "Update DNS host records (forward zone) with client names", .Bounds = New Rectangle(10, 150, 380, 20)}
    Friend chkUpdateRev As New CheckBox With {.Text = "Update DNS reverse records (PTR) with client names", .Bounds = New Rectangle(10, 172, 380, 20)}
    Friend chkLogParams As New CheckBox With {.Text = "Log the parameters requested by clients", .Bounds = New Rectangle(10, 194, 380, 20)}
    Friend WithEvents btnOptions As New Button With {.Text = "Default DHCP options...", .Bounds = New Rectangle(10, 226, 150, 23)}
    Friend WithEvents btnReservations As New Button With {.Text = "Reservations...", .Bounds = New Rectangle(170, 226, 110, 23)}

    Public Sub New()
        Controls.AddRange({New Label With {.Text = "DHCP server IP address:", .AutoSize = True, .Location = New Point(10, 13)}, cmbServerIP,
                           New Label With {.Text = "Subnet mask:", .AutoSize = True, .Location = New Point(10, 40)}, cmbMask,
                           New Label With {.Text = "DNS domain name (suffix):", .AutoSize = True, .Location = New Point(10, 67)}, txtSuffix,
                           chkDynamic, txtFrom, New Label With {.Text = "to", .AutoSize = True, .Location = New Point(146, 121)}, txtTo,
                           chkUpdateFwd, chkUpdateRev, chkLogParams, btnOptions, btnReservations})
        ' The item index is the mask size.
        For m As Byte = 0 To 32
            ' Items are added in order from 0, so item m carries the label "(/m)". LoadData and
            ' SaveData convert between SelectedIndex and SubNetMaskSize with no lookup.
            cmbMask.Items.Add(IPFromMaskSize(m).ToString & " (/" & m & ")")
        Next
        Size = New Size(400, 260)
    End Sub

    ''' <summary>Nothing or empty starts a new instance: /24 with a dynamic range.</summary>
    Public Overrides Sub LoadData(config As String)
        ' Apart from the mask size and DynAssign, a new config keeps its defaults. ServerIP,
        ' ScopeFrom and ScopeTo are Nothing and are shown as empty boxes below.
        Cfg = If(String.IsNullOrEmpty(config), New dhcpConfig With {.SubNetMaskSize = 24, .DynAssign = True}, dhcpConfig.Load(config))
        ' The server's own IPv4 addresses are offered; picking one takes its subnet size.
        If GetServerIPs IsNot Nothing Then ServerIPs = GetServerIPs().FindAll(Function(x) x.IPAddr.IsIPv4)
        ' Clearing first keeps items from doubling when LoadData runs again, and keeps item
        ' indexes aligned with ServerIPs.
        cmbServerIP.Items.Clear()
        ServerIPs.ForEach(Sub(x) cmbServerIP.Items.Add(x.IPAddr.ToString))
        ' Setting Text to one of the listed addresses selects that item. This raises
        ' cmbServerIP_SelectedIndexChanged, which sets the mask to that interface's size.
        cmbServerIP.Text = If(Cfg.ServerIP?.ToString, "")
        ' This runs after the server address is set, so the saved mask size overrides the one that
        ' selecting the address just put in.
        cmbMask.SelectedIndex = Cfg.SubNetMaskSize
        ' A root suffix is shown as an empty box. ValidateData refuses both empty and root, so a
        ' new instance cannot be saved until a suffix is typed in.
        txtSuffix.Text = If(Cfg.DNSSuffix.IsRoot, "", Cfg.DNSSuffix.ToString)
        ' CheckedChanged fires only when the value changes. The range boxes start disabled, so a
        ' True value here enables them.
        chkDynamic.Checked = Cfg.DynAssign
        txtFrom.Text = If(Cfg.ScopeFrom?.ToString, "")
        txtTo.Text = If(Cfg.ScopeTo?.ToString, "")
        chkUpdateFwd.Checked = Cfg.UpdateFwd
        chkUpdateRev.Checked = Cfg.UpdateRev
        chkLogParams.Checked = Cfg.LogParams
    End Sub

    ''' <summary>
    ''' The checks run in screen order and stop at the first failure. ip first holds the server
    ''' address and is then reused for the range start. IPinSubNet parses the server text again on
    ''' its own.
    ''' </summary>
    Public Overrides Function ValidateData() As Boolean
        Dim ip As SdnsIPv4 = Nothing, ipTo As SdnsIPv4 = Nothing, d As DomName = Nothing
        If cmbServerIP.Text.Trim.Length = 0 Then Return Refuse("DHCP server IP address is required", cmbServerIP)
        If Not SdnsIPv4.TryParse(cmbServerIP.Text, ip) Then Return Refuse("DHCP server IP address is invalid", cmbServerIP)
        If txtSuffix.Text.Trim.Length = 0 Then Return Refuse("DNS domain name is required", txtSuffix)
        ' A name that parses to the root is refused just like an empty one.
        If Not DomName.TryParse(txtSuffix.Text.Trim, d) OrElse d.IsRoot Then Return Refuse("DNS domain name is invalid", txtSuffix)
        If chkDynamic.Checked Then
            ' Both ends of the range are checked against the server address and the mask currently
            ' on the page, not against the saved ones.
            If Not SdnsIPv4.TryParse(txtFrom.Text, ip) OrElse Not IPinSubNet(ip) Then Return Refuse("Start of IP address range is not a valid client address in DHCP subnet", txtFrom)
            If Not SdnsIPv4.TryParse(txtTo.Text, ipTo) OrElse Not IPinSubNet(ipTo) Then Return Refuse("End of IP address range is not a valid client address in DHCP subnet", txtTo)
            ' Only a start after the end is refused, so a start equal to the end gives a range of
            ' a single address.
            If ip.CompareTo(ipTo) > 0 Then Return Refuse("Start of IP address range is after its end", txtFrom)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns False so that every check in ValidateData can end with Return Refuse(...).
    ''' </summary>
    Private Function Refuse(msg As String, ctl As Control) As Boolean
        MessageBox.Show(msg, "DHCP Plug-In", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ctl.Focus()
        Return False
    End Function

    ''' <summary>Called after ValidateData passed.</summary>
    Public Overrides Function SaveData() As String
        ' Parse is used without Try because ValidateData has already accepted this text.
        Cfg.ServerIP = SdnsIPv4.Parse(cmbServerIP.Text)
        Cfg.SubNetMaskSize = CByte(cmbMask.SelectedIndex)
        Cfg.DNSSuffix = DomName.Parse(txtSuffix.Text.Trim, True)
        Cfg.DynAssign = chkDynamic.Checked
        ' With dynamic assignment off, the range stays as it was loaded and is still saved.
        If Cfg.DynAssign Then
            Cfg.ScopeFrom = SdnsIPv4.Parse(txtFrom.Text)
            Cfg.ScopeTo = SdnsIPv4.Parse(txtTo.Text)
        End If
        Cfg.UpdateFwd = chkUpdateFwd.Checked
        Cfg.UpdateRev = chkUpdateRev.Checked
        Cfg.LogParams = chkLogParams.Checked
        Return Cfg.Save()
    End Function

    ''' <summary>A client address of the subnet as typed in: inside it, and not its network or broadcast address.</summary>
    Friend Function IPinSubNet(ip As SdnsIPv4) As Boolean
        ' Reads the page's current server address and mask each time it runs. The option and
        ' reservation dialogs receive it as a delegate, so they check against unsaved edits too.
        Dim srv As SdnsIPv4 = Nothing
        If Not SdnsIPv4.TryParse(cmbServerIP.Text, srv) Then Return False
        Dim m = CByte(cmbMask.SelectedIndex)
        Return ip.MaskFirst(m) = srv.MaskFirst(m) AndAlso ip <> srv.MaskFirst(m) AndAlso ip <> srv.MaskLast(m)
    End Function

    Private Sub cmbServerIP_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbServerIP.SelectedIndexChanged
        ' Only picking a listed address changes the mask. A SelectedIndex of -1, which happens
        ' while text is typed, leaves the mask alone.
        If cmbServerIP.SelectedIndex >= 0 Then cmbMask.SelectedIndex = ServerIPs(cmbServerIP.SelectedIndex).SubnetMaskSize
    End Sub

    Private Sub chkDynamic_CheckedChanged(sender As Object, e As EventArgs) Handles chkDynamic.CheckedChanged
        txtFrom.Enabled = chkDynamic.Checked
        txtTo.Enabled = chkDynamic.Checked
    End Sub

    Private Sub btnOptions_Click(sender As Object, e As EventArgs) Handles btnOptions.Click
        ' HideGroupName is called because the defaults are not a group. The dialog's result
        ' replaces DefOptions only on OK.
        Using f As New frmDhcpOptions With {.IPinSubNet = AddressOf IPinSubNet}
            f.HideGroupName()
            f.LoadData(Cfg.DefOptions)
            If f.ShowDialog(Me) = DialogResult.OK Then Cfg.DefOptions = f.SaveData()
        End Using
    End Sub

    Private Sub btnReservations_Click(sender As Object, e As EventArgs) Handles btnReservations.Click
        Using f As New frmReservations With {.IPinSubNet = AddressOf IPinSubNet}
            ' frmReservations works on the reservations and groups passed in, and SaveData writes
            ' them back into Cfg only after OK.
            f.LoadData(Cfg.Reservations, Cfg.OptionGroups)
            If f.ShowDialog(Me) = DialogResult.OK Then f.SaveData(Cfg.Reservations, Cfg.OptionGroups)
        End Using
    End Sub
End Class
