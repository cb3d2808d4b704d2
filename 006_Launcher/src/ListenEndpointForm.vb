Imports WelviLix.SimpleDNS

Public NotInheritable Class ListenEndpointForm
    Private presenter As New EditDialogPresenter(Me, "lm")

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Height = 325

        'init combo boxes
        KindCombo.SelectedIndex = 0
        PortModeCombo.SelectedIndex = 0
        With AddressCombo.Items
            .Add(New ComboDataSrcIP With {.AllLoopbackAndLAN = True})
            .Add(New ComboDataSrcIP With {.IP = SdnsIPv4.Any})
            .Add(New ComboDataSrcIP With {.IP = SdnsIPv6.Any})
            .Add(New ComboDataSrcIP With {.IP = SdnsIPv4.Loopback})
            .Add(New ComboDataSrcIP With {.IP = SdnsIPv6.Loopback})
        End With
        For Each addr As ServerSettings.LocalAddress In AppState.AllowedSubnets
            AddressCombo.Items.Add(New ComboDataSrcIP With {.IP = addr.Address})
        Next

        AddressCombo.SelectedIndex = 0

        For Each srv As AppState.ServerEntry In AppState.TlsCertificates
            CertificateCombo.Items.Add(srv)
        Next

    End Sub

    Private Sub ListenEndpointForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' This runs once on load so visibility and the port box match the current selections,
        ' including any set before showing.
        UpdateControls(Nothing, Nothing)
    End Sub

    Friend Sub SetEndpoint(match As DnsEndpoint)
        KindCombo.SelectedIndex = CInt(match.Kind)
        ' The endpoint kind cannot be changed when editing an existing entry.
        KindCombo.Enabled = False

        If match.Kind <> DnsEndpoint.EndpointType.DoH Then
            If match.IsAnyAddress Then
                AddressCombo.SelectedIndex = 0
            Else
                Dim ok As Boolean = False
                ' Index 0 is the all-loopback-and-LAN entry and has no IP to compare, so the
                ' search starts at 1.
                For i = 1 To AddressCombo.Items.Count - 1
                    If DirectCast(AddressCombo.Items(i), ComboDataSrcIP).IP = match.Address Then
                        AddressCombo.SelectedIndex = i
                        ok = True
                        Exit For
                    End If
                Next
                If Not ok Then
                    With AddressCombo.Items
                        ' An address missing from the list is appended and flagged IsInList, so it
                        ' stays selectable and shows as "(in list)".
                        .Add(New ComboDataSrcIP With {.IP = match.Address, .IsInList = True})
                        AddressCombo.SelectedIndex = AddressCombo.Items.Count - 1
                    End With
                End If
            End If
        End If

        ' The default port depends on both the kind and the UseSsl flag, so a stored port counts as
        ' "default" only for that pair.
        If match.Port = DnsEndpoint.GetDefaultPort(match.Kind, match.UseSsl) Then PortModeCombo.SelectedIndex = 0 Else PortModeCombo.SelectedIndex = 1
        ' Setting PortModeCombo above raises UpdateControls, which overwrites this box with the default
        ' port. This line must come after it so that a custom port survives.
        PortBox.Text = match.Port.ToString
        If match.Kind = DnsEndpoint.EndpointType.DoT OrElse match.Kind = DnsEndpoint.EndpointType.DoH Then _
            HostNameBox.Value = match.HostName

        ' If no server entry matches, nothing is selected, and ValidateEndpoint rejects that for
        ' index 1.
        For i = 0 To CertificateCombo.Items.Count - 1
            If DirectCast(CertificateCombo.Items(i), AppState.ServerEntry).Name = match.CertificateName Then
                CertificateCombo.SelectedIndex = i
                Exit For
            End If
        Next

        ' Behind proxy goes first: while it is unchecked, UpdateControls sets the SSL box again.
        If match.Kind = DnsEndpoint.EndpointType.DoH Then
            BehindProxyCheck.Checked = match.BehindProxy
            SslCheck.Checked = match.UseSsl
        End If
    End Sub

    Friend Function GetEndpoint() As DnsEndpoint
        Dim ret = New DnsEndpoint
        ret.Kind = CType(KindCombo.SelectedIndex, DnsEndpoint.EndpointType)
        Dim sip = DirectCast(AddressCombo.SelectedItem, ComboDataSrcIP)
        ' Https endpoints ignore the address combo, so they always store the "all" flag with
        ' SdnsIPv4.Any.
        ret.IsAnyAddress = (ret.Kind = DnsEndpoint.EndpointType.DoH) OrElse (AddressCombo.SelectedIndex = 0)
        ret.Address = If(ret.IsAnyAddress, SdnsIPv4.Any, DirectCast(AddressCombo.SelectedItem, ComboDataSrcIP).IP)
        ' This relies on ValidateEndpoint having passed. In default mode UpdateControls has already
        ' written the default port into the text box.
        ret.Port = UShort.Parse(PortBox.Text.Trim)
        ret.HostName = HostNameBox.Value
        ret.UseSsl = SslCheck.Checked
        If ret.Kind = DnsEndpoint.EndpointType.DoT Then ret.CertificateName = DirectCast(CertificateCombo.SelectedItem, AppState.ServerEntry).Name
        ret.BehindProxy = BehindProxyCheck.Checked
        Return ret
    End Function

    Friend Function ValidateEndpoint() As Boolean
        If PortModeCombo.SelectedIndex = 1 Then
            Dim port As Integer
            ' This keeps the port in the range GetEndpoint can parse as UShort, with 0 excluded.
            If Not Integer.TryParse(PortBox.Text.Trim, port) OrElse port < 1 OrElse port > 65535 Then
                AppState.ShowWarning("The dest. port must be a positive number from 1 to 65535")
                Return False
            End If
        End If
        If KindCombo.SelectedIndex > DnsEndpoint.EndpointType.DNS Then
            If HostNameBox.IsBlank Then
                AppState.ShowWarning("To match on all records use ""domain contains empty""")
                Return False
            ElseIf (Not HostNameBox.IsValid) OrElse HostNameBox.Value = DomName.Root Then
                AppState.ShowWarning("Invalid domain syntax.")
                Return False
            End If
        End If
        If KindCombo.SelectedIndex = DnsEndpoint.EndpointType.DoT AndAlso CertificateCombo.SelectedIndex < 0 Then
            AppState.ShowWarning("No source IP address selected")
            Return False
        End If
        Return True
    End Function

    Private Sub UpdateControls(sender As Object, e As EventArgs) Handles _
        KindCombo.SelectedIndexChanged, AddressCombo.SelectedIndexChanged, PortBox.TextChanged, BehindProxyCheck.CheckedChanged, PortModeCombo.SelectedIndexChanged, SslCheck.CheckedChanged, HostNameBox.TextChanged

        AddressLabel.Visible = (KindCombo.SelectedIndex <> DnsEndpoint.EndpointType.DoH)
        AddressCombo.Visible = AddressLabel.Visible
        Dim defaultPort As Integer
        If KindCombo.SelectedIndex >= 0 Then
            defaultPort = DnsEndpoint.GetDefaultPort(CType(KindCombo.SelectedIndex, DnsEndpoint.EndpointType), SslCheck.Checked)
        Else
            defaultPort = 53
        End If
        PortBox.Enabled = PortModeCombo.SelectedIndex = 1
        ' In default mode the text is rewritten on every change, so it follows changes to the kind
        ' and the SSL box.
        If (PortModeCombo.SelectedIndex = 0) Then
            PortBox.Text = defaultPort.ToString()
        End If
        HostNameLabel.Visible = KindCombo.SelectedIndex > DnsEndpoint.EndpointType.DNS
        HostNameBox.Visible = HostNameLabel.Visible
        BehindProxyLabel.Visible = KindCombo.SelectedIndex = DnsEndpoint.EndpointType.DoH
        BehindProxyCheck.Visible = BehindProxyLabel.Visible
        SslLabel.Visible = KindCombo.SelectedIndex = DnsEndpoint.EndpointType.DoH

        SslCheck.Visible = SslLabel.Visible
        ' SSL can be cleared only while Behind proxy is checked, so at least one of the two is always
        ' checked.
        SslCheck.Enabled = BehindProxyCheck.Checked
        If Not BehindProxyCheck.Checked Then SslCheck.Checked = True

        PreviewLabel.Visible = KindCombo.SelectedIndex = DnsEndpoint.EndpointType.DoH
        PreviewBox.Visible = PreviewLabel.Visible
        CertificateLabel.Visible = KindCombo.SelectedIndex = DnsEndpoint.EndpointType.DoT
        CertificateCombo.Visible = CertificateLabel.Visible

        If (KindCombo.SelectedIndex = DnsEndpoint.EndpointType.DoH) Then
            Dim port As Integer
            ' Non-numeric text falls back to the default port, so the preview then shows no "to
            ' port" part.
            If Not Integer.TryParse(PortBox.Text, port) Then port = defaultPort
            Dim txt = If(SslCheck.Checked, "either:  from:  TCP", "any other records/requests, but only if:  " & " over:  UDP")
            txt += If(HostNameBox.Text.Trim.Length = 0, " send to any distination", HostNameBox.Text.Trim.ToLower)
            txt += If(port <> defaultPort, "  to port: " & port, String.Empty)
            txt += "  use port: any UDP port.."
            PreviewBox.Text = txt
        End If
        BindCertificateButton.Visible = KindCombo.SelectedIndex = DnsEndpoint.EndpointType.DoH

        BindCertificateButton.Enabled = KindCombo.SelectedIndex = DnsEndpoint.EndpointType.DoH AndAlso SslCheck.Checked AndAlso HostNameBox.IsValid
    End Sub

    Friend AddNewEndpoint As Func(Of DnsEndpoint, Boolean)
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        If ValidateEndpoint() Then
            ' AddNewEndpoint must be assigned before OK is clicked. If it returns False the dialog
            ' stays open.
            If AddNewEndpoint(GetEndpoint()) Then DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub btnViewHex_Click(sender As Object, e As EventArgs) Handles BindCertificateButton.Click
        Using f As New DomainActionForm
            f.SetDomain(HostNameBox.Value)
            Dim port = 443
            Integer.TryParse(PortBox.Text.Trim, port)
            f.SetPort(port)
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
