Imports WelviLix.SimpleDNS

Public NotInheritable Class ListenEndpointForm
    Private presenter As New EditDialogPresenter(Me, "lm")

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Height = 325

        'init combo boxes
        cmbLabelType.SelectedIndex = 0
        cmbDestPort.SelectedIndex = 0
        With cmbQClass.Items
            .Add(New ComboDataSrcIP With {.AllLoopbackAndLAN = True})
            .Add(New ComboDataSrcIP With {.IP = SdnsIPv4.Any})
            .Add(New ComboDataSrcIP With {.IP = SdnsIPv6.Any})
            .Add(New ComboDataSrcIP With {.IP = SdnsIPv4.Loopback})
            .Add(New ComboDataSrcIP With {.IP = SdnsIPv6.Loopback})
        End With
        For Each addr As ServerSettings.LocalAddress In AppState.AllowedSubnets
            cmbQClass.Items.Add(New ComboDataSrcIP With {.IP = addr.Address})
        Next

        cmbQClass.SelectedIndex = 0

        For Each srv As AppState.ServerEntry In AppState.HostCo
            cmbSrcIP.Items.Add(srv)
        Next

    End Sub

    Private Sub LabelMatchUI_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' This runs once on load so visibility and the port box match the current selections,
        ' including any set before showing.
        Updateact(Nothing, Nothing)
    End Sub

    Friend Sub SetMatch(match As DnsEndpoint)
        cmbLabelType.SelectedIndex = CInt(match.Kind)
        ' The endpoint kind cannot be changed when editing an existing entry.
        cmbLabelType.Enabled = False

        If match.Kind <> DnsEndpoint.EndpointType.DoH Then
            If match.IsAnyAddress Then
                cmbQClass.SelectedIndex = 0
            Else
                Dim ok As Boolean = False
                ' Index 0 is the all-loopback-and-LAN entry and has no IP to compare, so the
                ' search starts at 1.
                For i = 1 To cmbQClass.Items.Count - 1
                    If DirectCast(cmbQClass.Items(i), ComboDataSrcIP).IP = match.Address Then
                        cmbQClass.SelectedIndex = i
                        ok = True
                        Exit For
                    End If
                Next
                If Not ok Then
                    With cmbQClass.Items
                        ' An address missing from the list is appended and flagged IsInList, so it
                        ' stays selectable and shows as "(in list)".
                        .Add(New ComboDataSrcIP With {.IP = match.Address, .IsInList = True})
                        cmbQClass.SelectedIndex = cmbQClass.Items.Count - 1
                    End With
                End If
            End If
        End If

        ' The default port depends on both the kind and the UseSsl flag, so a stored port counts as
        ' "default" only for that pair.
        If match.Port = DnsEndpoint.GetDefaultPort(match.Kind, match.UseSsl) Then cmbDestPort.SelectedIndex = 0 Else cmbDestPort.SelectedIndex = 1
        ' Setting cmbDestPort above raises Updateact, which overwrites this box with the default
        ' port. This line must come after it so that a custom port survives.
        txtDestPort.Text = match.Port.ToString
        If match.Kind = DnsEndpoint.EndpointType.DoT OrElse match.Kind = DnsEndpoint.EndpointType.DoH Then _
            txtRecMatch.Value = match.HostName

        ' If no server entry matches, nothing is selected, and ValidateMatch rejects that for
        ' index 1.
        For i = 0 To cmbSrcIP.Items.Count - 1
            If DirectCast(cmbSrcIP.Items(i), AppState.ServerEntry).cvi = match.CertificateName Then
                cmbSrcIP.SelectedIndex = i
                Exit For
            End If
        Next

        If match.Kind = DnsEndpoint.EndpointType.DoH Then
            cbAllowTCP.Checked = match.UseSsl
            cbAllowUDP.Checked = match.BehindProxy
        End If
    End Sub

    Friend Function GetMatch() As DnsEndpoint
        Dim ret = New DnsEndpoint
        ret.Kind = CType(cmbLabelType.SelectedIndex, DnsEndpoint.EndpointType)
        Dim sip = DirectCast(cmbQClass.SelectedItem, ComboDataSrcIP)
        ' Https endpoints ignore the address combo, so they always store the "all" flag with
        ' SdnsIPv4.Any.
        ret.IsAnyAddress = (ret.Kind = DnsEndpoint.EndpointType.DoH) OrElse (cmbQClass.SelectedIndex = 0)
        ret.Address = If(ret.IsAnyAddress, SdnsIPv4.Any, DirectCast(cmbQClass.SelectedItem, ComboDataSrcIP).IP)
        ' This relies on ValidateMatch having passed. In default mode Updateact has already
        ' written the default port into the text box.
        ret.Port = UShort.Parse(txtDestPort.Text.Trim)
        ret.HostName = txtRecMatch.Value
        ret.UseSsl = cbAllowTCP.Checked
        If ret.Kind = DnsEndpoint.EndpointType.DoT Then ret.CertificateName = DirectCast(cmbSrcIP.SelectedItem, AppState.ServerEntry).cvi
        ret.BehindProxy = cbAllowUDP.Checked
        Return ret
    End Function

    Friend Function ValidateMatch() As Boolean
        If cmbDestPort.SelectedIndex = 1 Then
            Dim port As Integer
            ' This keeps the port in the range GetMatch can parse as UShort, with 0 excluded.
            If Not Integer.TryParse(txtDestPort.Text.Trim, port) OrElse port < 1 OrElse port > 65535 Then
                AppState.ShowWarning("The dest. port must be a positive number from 1 to 65535")
                Return False
            End If
        End If
        If cmbLabelType.SelectedIndex > 0 Then
            If txtRecMatch.IsBlank Then
                AppState.ShowWarning("To match on all records use ""domain contains empty""")
                Return False
            ElseIf (Not txtRecMatch.IsValid) OrElse txtRecMatch.Value = DomName.Root Then
                AppState.ShowWarning("Invalid domain syntax.")
                Return False
            End If
        End If
        If cmbLabelType.SelectedIndex = 1 AndAlso cmbSrcIP.SelectedIndex < 0 Then
            AppState.ShowWarning("No source IP address selected")
            Return False
        End If
        Return True
    End Function

    Private Sub Updateact(sender As Object, e As EventArgs) Handles _
        cmbLabelType.SelectedIndexChanged, cmbQClass.SelectedIndexChanged, txtDestPort.TextChanged, cbAllowUDP.CheckedChanged, cmbDestPort.SelectedIndexChanged, cbAllowTCP.CheckedChanged, txtRecMatch.TextChanged

        lblMatchQ.Visible = (cmbLabelType.SelectedIndex <> 2)
        cmbQClass.Visible = lblMatchQ.Visible
        Dim defaultPort As Integer
        If cmbLabelType.SelectedIndex >= 0 Then
            defaultPort = DnsEndpoint.GetDefaultPort(CType(cmbLabelType.SelectedIndex, DnsEndpoint.EndpointType), cbAllowTCP.Checked)
        Else
            defaultPort = 53
        End If
        txtDestPort.Enabled = cmbDestPort.SelectedIndex = 1
        ' In default mode the text is rewritten on every change, so it follows changes to the kind
        ' and the TCP box.
        If (cmbDestPort.SelectedIndex = 0) Then
            txtDestPort.Text = defaultPort.ToString()
        End If
        Label1.Visible = cmbLabelType.SelectedIndex > 0
        txtRecMatch.Visible = Label1.Visible
        lblSrcPort.Visible = cmbLabelType.SelectedIndex = 2
        cbAllowUDP.Visible = lblSrcPort.Visible
        lblDestIP.Visible = cmbLabelType.SelectedIndex = 2

        cbAllowTCP.Visible = lblDestIP.Visible
        ' TCP can be cleared only while UDP is checked, so at least one of the two is always
        ' checked.
        cbAllowTCP.Enabled = cbAllowUDP.Checked
        If Not cbAllowUDP.Checked Then cbAllowTCP.Checked = True

        Label2.Visible = cmbLabelType.SelectedIndex = 2
        txtSrcPort.Visible = Label2.Visible
        Label3.Visible = cmbLabelType.SelectedIndex = 1
        cmbSrcIP.Visible = Label3.Visible

        If (cmbLabelType.SelectedIndex = 2) Then
            Dim port As Integer
            ' Non-numeric text falls back to the default port, so the preview then shows no "to
            ' port" part.
            If Not Integer.TryParse(txtDestPort.Text, port) Then port = defaultPort
            Dim txt = If(cbAllowTCP.Checked, "either:  from:  TCP", "any other records/requests, but only if:  " & " over:  UDP")
            txt += If(txtRecMatch.Text.Trim.Length = 0, " send to any distination", txtRecMatch.Text.Trim.ToLower)
            txt += If(port <> defaultPort, "  to port: " & port, String.Empty)
            txt += "  use port: any UDP port.."
            txtSrcPort.Text = txt
        End If
        btnViewHex.Visible = cmbLabelType.SelectedIndex = 2

        btnViewHex.Enabled = cmbLabelType.SelectedIndex = 2 AndAlso cbAllowTCP.Checked AndAlso txtRecMatch.IsValid
    End Sub

    Friend AddNewMatch As Func(Of DnsEndpoint, Boolean)
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If ValidateMatch() Then
            ' AddNewMatch must be assigned before OK is clicked. If it returns False the dialog
            ' stays open.
            If AddNewMatch(GetMatch()) Then DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub btnViewHex_Click(sender As Object, e As EventArgs) Handles btnViewHex.Click
        Using f As New DomainActionForm
            f.SetDomain(txtRecMatch.Value)
            Dim port = 443
            Integer.TryParse(txtDestPort.Text.Trim, port)
            f.SetCount(port)
            f.ShowDialog()
        End Using
    End Sub

    Public NotInheritable Class ComboDataSrcIP
        Friend IP As SdnsIP
        Friend AllLoopbackAndLAN As Boolean
        Friend IsInList As Boolean
        Public Overrides Function ToString() As String
            If IsInList Then
                Return IP.ToString() & " (in list)"
            Else
                Dim match As New DnsEndpoint With {.IsAnyAddress = AllLoopbackAndLAN, .Address = IP}
                Return match.GetAddressDescription()
            End If
        End Function
    End Class
End Class
