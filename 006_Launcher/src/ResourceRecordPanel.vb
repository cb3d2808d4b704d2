Partial Public NotInheritable Class ResourceRecordPanel

    Public Sub New()
        InitializeComponent()
        Caption = StringTable.kn(-1842916832)
        Identifier = StringTable.kn(-1842916854)
    End Sub

    Friend Overrides Sub CopyDBtoForm(ByVal rr As ServerSettings)
        Select Case rr.TransportMode
            Case ServerSettings.TransportKind.None
                DefaultRadio.Checked = True
            Case ServerSettings.TransportKind.IPv4
                SecondRadio.Checked = True
            Case ServerSettings.TransportKind.IPv6
                CustomRadio.Checked = True
        End Select
        Ipv4Box.Value = rr.RootIPv4
        Ipv6Box.Value = rr.RootIPv6
        ' RootName is shown only when it is not the root. SaveSettings writes the root back when
        ' the box is blank or invalid, so the root means no zone was entered.
        If Not rr.RootName.IsRoot Then DomainBox.Value = rr.RootName
        CommentBox.Text = rr.TrustAnchor.ToString
    End Sub

    Friend Overrides Sub ValidateInput(ByRef message As String, ByRef ctl As System.Windows.Forms.Control)
        If CustomRadio.Checked Then
            ' Blank fields pass and only non-blank invalid entries stop the check. The fields are
            ' checked only in custom mode, since they are disabled otherwise.
            If Not Ipv4Box.IsBlank And Not Ipv4Box.IsValid Then
                message = StringTable.kn(-1842925678)
                ctl = Ipv4Box
                Exit Sub
            End If
            If Not Ipv6Box.IsBlank And Not Ipv6Box.IsValid Then
                message = StringTable.kn(-1842925583)
                ctl = Ipv6Box
                Exit Sub
            End If
            If Not DomainBox.IsBlank And Not DomainBox.IsValid Then
                message = StringTable.kn(-1842925621)
                ctl = DomainBox
                Exit Sub
            End If
        End If
    End Sub

    Friend Overrides Sub SaveSettings(ByVal rr As ServerSettings)
        If DefaultRadio.Checked Then
            rr.TransportMode = ServerSettings.TransportKind.None
        ElseIf SecondRadio.Checked Then
            rr.TransportMode = ServerSettings.TransportKind.IPv4
        Else
            rr.TransportMode = ServerSettings.TransportKind.IPv6
        End If
        ' Blank or invalid addresses are stored as Nothing rather than rejected. This also happens
        ' when custom mode is off and the fields were not checked.
        If Ipv4Box.IsValid Then rr.RootIPv4 = DirectCast(Ipv4Box.Value, WelviLix.SimpleDNS.SdnsIPv4) Else rr.RootIPv4 = Nothing
        If Ipv6Box.IsValid Then rr.RootIPv6 = DirectCast(Ipv6Box.Value, WelviLix.SimpleDNS.SdnsIPv6) Else rr.RootIPv6 = Nothing
        If DomainBox.IsValid Then rr.RootName = DomainBox.Value Else rr.RootName = WelviLix.SimpleDNS.DomName.Root
        rr.TrustAnchor = DomainParser.cca(CommentBox.Text.Trim)
    End Sub

    Private Sub rbAnyChecked(ByVal sender As Object, ByVal e As System.EventArgs) Handles DefaultRadio.CheckedChanged, SecondRadio.CheckedChanged, CustomRadio.CheckedChanged
        ' The detail fields can be edited only while the custom option is selected.
        DetailsPanel.Enabled = CustomRadio.Checked
    End Sub

End Class
