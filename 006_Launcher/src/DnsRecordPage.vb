' Edits how the server handles lame requests (four radio buttons) and the A, AAAA, MX and TXT
' values used for the Synth action. LoadSettings and SaveSettings translate between ServerSettings
' and these controls. ValidateInput checks the custom fields before saving, and the radio handler
' enables the custom panel only while the custom option is checked.
Option Explicit On 

Partial Public NotInheritable Class DnsRecordPage

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call
    MyBase.Caption = StringTable.GetString(-1842926865)
    MyBase.Identifier = StringTable.GetString(-1842926889)
  End Sub


  Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
    ' An action value outside these four cases leaves the radio buttons as the designer set them.
    Select Case settings.LameAction
      Case ServerSettings.LameAction2.ReferRoot
        RadioNone.Checked = True
      Case ServerSettings.LameAction2.Stealth
        RadioDefault.Checked = True
      Case ServerSettings.LameAction2.Refuse
        RadioSpecific.Checked = True
      Case ServerSettings.LameAction2.Synth
        RadioCustom.Checked = True
    End Select
    IPv4Box.Value = settings.LameSynthA
    IPv6Box.Value = settings.LameSynthAaaa
    ' A root MX name means no MX value is set, so the box stays blank. SaveSettings writes Root
    ' back whenever the box is invalid.
    If Not settings.LameSynthMx.IsRoot Then DomainBox.Value = settings.LameSynthMx
    TextBoxValue.Text = settings.LameSynthTxt.ToString
  End Sub

  ''' <summary>
  ''' Checks run only when Synth is selected, in the order IPv4, IPv6, domain, and only the first
  ''' failure is reported. Blank fields pass, and errmsg and errctl are left untouched when nothing
  ''' fails.
  ''' </summary>
  Friend Overrides Sub ValidateInput(ByRef errmsg As String, ByRef errctl As Control)
    If RadioCustom.Checked Then
      If Not (IPv4Box.IsBlank) And Not IPv4Box.IsValid Then
        errmsg = StringTable.GetString(-1842925678)
        errctl = IPv4Box
      ElseIf Not (IPv6Box.IsBlank) And Not IPv6Box.IsValid Then
        errmsg = StringTable.GetString(-1842925583)
        errctl = IPv6Box
      ElseIf Not (DomainBox.IsBlank) And Not DomainBox.IsValid() Then
        errmsg = StringTable.GetString(-1842925621)
        errctl = DomainBox
      End If
    End If
  End Sub

  Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
    If RadioNone.Checked Then
      settings.LameAction = ServerSettings.LameAction2.ReferRoot
    ElseIf RadioDefault.Checked Then
      settings.LameAction = ServerSettings.LameAction2.Stealth
    ElseIf RadioSpecific.Checked Then
      settings.LameAction = ServerSettings.LameAction2.Refuse
    Else
      settings.LameAction = ServerSettings.LameAction2.Synth
    End If
    ' These values are saved whatever action is chosen, so entries kept in the disabled panel
    ' persist. Any invalid box stores Nothing.
    If IPv4Box.IsValid Then settings.LameSynthA = IPv4Box.Value Else settings.LameSynthA = Nothing
    If IPv6Box.IsValid Then settings.LameSynthAaaa = IPv6Box.Value Else settings.LameSynthAaaa = Nothing
    If DomainBox.IsValid Then settings.LameSynthMx = DomainBox.Value Else settings.LameSynthMx = WelviLix.SimpleDNS.DomName.Root
    settings.LameSynthTxt = DNSCharStr.Parse(TextBoxValue.Text.Trim)
  End Sub

  Private Sub RadioOption_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioCustom.CheckedChanged, RadioDefault.CheckedChanged, RadioNone.CheckedChanged
    ' The panel is only disabled, not cleared, so its values survive switching away and back.
    PanelCustom.Enabled = RadioCustom.Checked
  End Sub

  Private Sub LinkHelp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkHelp.LinkClicked
    Dim tip As New TimedTipForm
    tip.ShowTip(StringTable.GetString(-1842925786), 15, 40, 20, LinkHelp)
  End Sub
End Class
