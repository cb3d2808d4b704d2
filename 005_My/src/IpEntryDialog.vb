Option Explicit On
Option Strict On
Imports WelviLix.SimpleDNS

Friend NotInheritable Class IpEntryDialog
  ''' <summary>
  ''' Listeners receive the built spec, the configChange flag and a cancel argument; setting Cancel
  ''' keeps the dialog open.
  ''' </summary>
  Friend Delegate Sub AcceptHandler(ByVal spec As AddressSpec, ByVal configChange As Boolean, ByVal e As System.ComponentModel.CancelEventArgs)

  Friend Event Accept As AcceptHandler

  ''' <summary>
  ''' Only btnOK_Click reads this; the copying constructor clears it once the controls hold the
  ''' passed values.
  ''' </summary>
  Private _initiallyConfigured As Boolean

  Public Sub New()
    InitForm()
    _initiallyConfigured = True
  End Sub

  Public Sub New(ByVal defval As AddressSpec)
    InitForm()

    ' The version radio is set before the values, so its CheckedChanged handler has already
    ' switched both address controls to that version.
    If defval.FirstIP.IsIPv4() Then
      Ipv4Radio.Checked = True
    Else
      Ipv6Radio.Checked = True
    End If

    StartAddress.Value = defval.FirstIP
    EndAddress.Value = defval.LastIP

    If defval.IsSingleIP() Then
      SingleRadio.Checked = True
    ElseIf defval.IsRange() Then
      RangeRadio.Checked = True
    Else
      PrefixRadio.Checked = True
      ' The spinner is set for both versions, but the IPv4 list selection is what btnOK_Click
      ' reads when IPv4 is checked.
      PrefixUpDown.Value = New Decimal(CInt(defval.MaskSize))
      ' The mask list only covers prefixes 31 down to 1.
      If defval.FirstIP.IsIPv4() Then MaskCombo.SelectedIndex = 31 - defval.MaskSize
    End If

    ' True only for the parameterless constructor; it is passed to listeners as configChange.
    _initiallyConfigured = False
  End Sub

  Private Sub InitForm()
    InitializeComponent()

    ' Starting from all ones, each pass shifts before adding, so the first entry has 31 leading
    ' one bits and the last has 1; index i therefore means prefix 31 - i.
    Dim tmp As UInt32 = &HFFFFFFFFUI
    For a As Integer = 31 To 1 Step -1
      tmp = tmp << 1
      MaskCombo.Items.Add(New SdnsIPv4(tmp).ToString() & " (" & a & ")")
    Next
    ' Index 7 is prefix 24 by the 31 - i mapping.
    MaskCombo.SelectedIndex = 7
    Me.AcceptButton = btnOK
    Me.CancelButton = btnCancel

    ' Both sit where EndAddress is; Radio_CheckedChanged shows at most one of the three.
    MaskCombo.Location = EndAddress.Location
    PrefixUpDown.Location = EndAddress.Location
  End Sub

  Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
    ' The start address is checked in every mode; the end address is checked only for ranges,
    ' since other modes ignore it.
    If Not StartAddress.IsValid() Then
      If Ipv4Radio.Checked Then
        Messages.ShowError("Invalid IP address")
      Else
        Messages.ShowError("Invalid IPv6 address")
      End If
      StartAddress.Focus()
      Exit Sub
    End If

    If RangeRadio.Checked Then
      If Not EndAddress.IsValid() Then
        Messages.ShowError("Invalid IP address")
        EndAddress.Focus()
        Exit Sub
      End If
      ' Equal start and end is accepted.
      If StartAddress.Value.CompareTo(EndAddress.Value) > 0 Then
        Messages.ShowError("'To' ip must be larger than or equal to 'from' ip")
        EndAddress.Focus()
        Exit Sub
      End If
    End If

    ' The mode radios decide the constructor; only in prefix mode does the version pick the mask
    ' source (list for IPv4, spinner for IPv6).
    Dim nd As AddressSpec
    If SingleRadio.Checked Then
      nd = New AddressSpec(StartAddress.Value)
    ElseIf RangeRadio.Checked Then
      nd = New AddressSpec(StartAddress.Value, EndAddress.Value)
    ElseIf Ipv4Radio.Checked Then
      ' Reverses the list order, e.g. selected index 7 gives 31 - 7 = 24.
      nd = New AddressSpec(StartAddress.Value, CByte(31 - MaskCombo.SelectedIndex))
    Else
      ' Convert.ToByte rounds the spinner's decimal value to a whole byte.
      nd = New AddressSpec(StartAddress.Value, Convert.ToByte(PrefixUpDown.Value))
    End If

    Dim ea As New ComponentModel.CancelEventArgs
    ' A listener that sets Cancel keeps the dialog open with the input unchanged.
    RaiseEvent Accept(nd, _initiallyConfigured, ea)
    If ea.Cancel Then Exit Sub
    ' Closing with OK happens only after validation passed and no listener cancelled.
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub IpEntryDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

  End Sub

  ''' <summary>
  ''' The whole layout is rebuilt from the current state of all five radios, so it does not matter
  ''' which one fired.
  ''' </summary>
  Private Sub Radio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SingleRadio.CheckedChanged, RangeRadio.CheckedChanged, PrefixRadio.CheckedChanged, Ipv4Radio.CheckedChanged, Ipv6Radio.CheckedChanged
    If Ipv4Radio.Checked Then
      StartAddress.IPVersion = IPVersionEnum.V4
      EndAddress.IPVersion = IPVersionEnum.V4
    Else
      StartAddress.IPVersion = IPVersionEnum.V6
      EndAddress.IPVersion = IPVersionEnum.V6
    End If
    If SingleRadio.Checked Then
      PrimaryLabel.Text = "IP Address"
    ElseIf RangeRadio.Checked Then
      PrimaryLabel.Text = "From IP Address"
      SecondaryLabel.Text = "To IP Address"
    Else
      PrimaryLabel.Text = "IP Address"
      If Ipv4Radio.Checked Then
        SecondaryLabel.Text = "Prefix Length"
      Else
        SecondaryLabel.Text = "No of IP Address bits"
      End If
    End If
    ' Single mode hides the second label and every second input, because all three visibility
    ' tests below fail.
    SecondaryLabel.Visible = Not SingleRadio.Checked
    MaskCombo.Visible = PrefixRadio.Checked And Ipv4Radio.Checked
    PrefixUpDown.Visible = PrefixRadio.Checked And Ipv6Radio.Checked
    EndAddress.Visible = RangeRadio.Checked
  End Sub
End Class
