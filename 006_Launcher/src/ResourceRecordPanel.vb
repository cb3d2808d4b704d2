' Edits the suspended-action settings of a ServerSettings. Three radio buttons choose Refuse,
' NotHere or Synth, and only Synth enables the detail boxes for an IPv4 address, IPv6 address,
' domain and text value. LoadSettings fills the controls, ValidateInput reports the first bad
' detail box, and SaveSettings writes the controls back.
Partial Public NotInheritable Class ResourceRecordPanel

    Public Sub New()
        InitializeComponent()
        Caption = StringTable.kn(-1842916832)
        Identifier = StringTable.kn(-1842916854)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal rr As ServerSettings)
        ' A value outside these three cases leaves the radios as they were.
        Select Case rr.SuspendedAction
            Case ServerSettings.SuspendedAction2.Refuse
                DefaultRadio.Checked = True
            Case ServerSettings.SuspendedAction2.NotHere
                SecondRadio.Checked = True
            Case ServerSettings.SuspendedAction2.Synth
                CustomRadio.Checked = True
        End Select
        Ipv4Box.Value = rr.SuspendedSynthA
        Ipv6Box.Value = rr.SuspendedSynthAaaa
        ' SaveSettings stores the root domain when the box holds no valid domain, so root is
        ' treated as unset and is not shown.
        If Not rr.SuspendedSynthMx.IsRoot Then DomainBox.Value = rr.SuspendedSynthMx
        CommentBox.Text = rr.SuspendedSynthTxt.ToString
    End Sub

    Friend Overrides Sub ValidateInput(ByRef message As String, ByRef ctl As System.Windows.Forms.Control)
        ' Detail boxes are checked only for Synth, and blanks are allowed. The first invalid box
        ' sets both the message and the control, then stops.
        If CustomRadio.Checked Then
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
        ' Anything other than the first two radios maps to Synth, even when no radio is checked.
        If DefaultRadio.Checked Then
            rr.SuspendedAction = ServerSettings.SuspendedAction2.Refuse
        ElseIf SecondRadio.Checked Then
            rr.SuspendedAction = ServerSettings.SuspendedAction2.NotHere
        Else
            rr.SuspendedAction = ServerSettings.SuspendedAction2.Synth
        End If
        ' Detail values are saved whatever action is chosen. A box that is not valid clears its
        ' value to Nothing, or to Root for the domain.
        If Ipv4Box.IsValid Then rr.SuspendedSynthA = DirectCast(Ipv4Box.Value, WelviLix.SimpleDNS.SdnsIPv4) Else rr.SuspendedSynthA = Nothing
        If Ipv6Box.IsValid Then rr.SuspendedSynthAaaa = DirectCast(Ipv6Box.Value, WelviLix.SimpleDNS.SdnsIPv6) Else rr.SuspendedSynthAaaa = Nothing
        If DomainBox.IsValid Then rr.SuspendedSynthMx = DomainBox.Value Else rr.SuspendedSynthMx = WelviLix.SimpleDNS.DomName.Root
        rr.SuspendedSynthTxt = DNSCharStr.Parse(CommentBox.Text.Trim)
    End Sub

    Private Sub rbAnyChecked(ByVal sender As Object, ByVal e As System.EventArgs) Handles DefaultRadio.CheckedChanged, SecondRadio.CheckedChanged, CustomRadio.CheckedChanged
        ' All three radios share this handler, so the panel follows the Synth choice whichever
        ' radio changed.
        DetailsPanel.Enabled = CustomRadio.Checked
    End Sub

End Class
