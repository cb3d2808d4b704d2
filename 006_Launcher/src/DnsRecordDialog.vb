''' <summary>
''' Lets the user create or edit an address entry: the constructor builds the IPv4 mask list and
''' copies any existing entry into the controls, and the radio-button handlers then decide which
''' address, mask and expiry inputs are shown or enabled. On OK the inputs are validated and turned
''' into a new Entry, which goes out through the Save event together with whether the dialog was
''' opened without an entry. A handler can veto the save through the cancel flag. Only when nobody
''' cancels does the dialog set its result to OK and close.
''' </summary>
Public NotInheritable Class DnsRecordDialog
#Region " Constructors/Destructors "

    ''' <summary>
    ''' Edits the specified entry. Without an entry a new one is created.
    ''' </summary>
    ''' <param name="existing"></param>
    ''' <remarks></remarks>
    Friend Sub New(Optional ByVal existing As Entry = Nothing)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.

        newEntry = (existing Is Nothing)
        ' Add a date to use with the Until expiry
        ExpiryPicker.Value = Now.AddDays(1)
        Dim ip As UInt32 = &HFFFFFFFFUI
        For bits As Integer = 31 To 1 Step -1
            ip <<= 1 : SubnetMaskCombo.Items.Add(New WelviLix.SimpleDNS.SdnsIPv4(ip).ToString & " or " & bits & " bits")
        Next

        ' the mask fields share the location of the second address
        SubnetMaskCombo.SelectedIndex = 7
        ' The combo and the up-down are stacked on the second address box, and
        ' AddressRadio_CheckedChanged shows at most one of the three at a time.
        SubnetMaskCombo.Location = SecondAddressBox.Location
        MaskLengthUpDown.Location = SecondAddressBox.Location

        ' Checking radios here raises the CheckedChanged handlers, so labels, visibility and IP
        ' version follow the loaded entry without further calls.
        If Not existing Is Nothing Then
            ' Entry section 
            If existing.Network.IsSingleIP() Then
                SingleRadio.Checked = True
            ElseIf existing.Network.IsRange() Then
                RangeRadio.Checked = True
            Else
                SubnetRadio.Checked = True
                ' Set the mask length
                If existing.Network.FirstIP.AddressFamily = System.Net.Sockets.AddressFamily.InterNetworkV6 Then
                    MaskLengthUpDown.Value = CType(existing.Network.MaskSize, Decimal)
                Else
                    ' Ipv4 masks are listed in reverse order
                    SubnetMaskCombo.SelectedIndex = 31 - existing.Network.MaskSize
                End If
            End If
            ' Set Ipv4 or Ipv6
            If existing.Network.FirstIP.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                IPv4Radio.Checked = True
            Else
                IPv6Radio.Checked = True
            End If
            ' set the value
            FirstAddressBox.Value = existing.Network.FirstIP
            ' The last address is stored for every kind of network, but the box is only visible
            ' when the range option is checked.
            SecondAddressBox.Value = existing.Network.LastIP

            ' Expiry section
            If existing.IsPermanent Then
                NeverExpiresRadio.Checked = True
            Else
                ExpiresAtRadio.Checked = True
                ' A stored entry keeps only an absolute expiry, so a temporary entry always
                ' reopens as "expires at" and never as a duration.
                ExpiryPicker.Value = existing.Expire
            End If

            ' Description section
            CommentBox.Text = existing.Description

        End If
    End Sub
#End Region


#Region " Form components "
    ' events
    Friend Delegate Sub SaveRequestHandler(ByVal isNew As Boolean, ByVal item As Entry, ByRef cancel As Boolean)
    ''' <summary>
    ''' Subscribers get the built entry and may set cancel to True to keep the dialog open, for
    ''' example after a failed save.
    ''' </summary>
    Friend Event Save As SaveRequestHandler
    ''' <summary>
    ''' True when the constructor got no existing entry; it is passed on unchanged with every Save.
    ''' </summary>
    Private newEntry As Boolean

    Private Sub ExpiryRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NeverExpiresRadio.CheckedChanged, ExpiresAtRadio.CheckedChanged, ExpiresAfterRadio.CheckedChanged
        ' Enables for the expiry until / duration
        ExpiryPicker.Enabled = ExpiresAtRadio.Checked
        ' Only the input that belongs to the checked expiry option stays editable.
        TtlBox.Enabled = ExpiresAfterRadio.Checked
    End Sub

    ''' <summary>
    ''' Enter triggers OK and Escape triggers Cancel.
    ''' </summary>
    Private Sub DnsRecordDialog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.AcceptButton = OkButton
        Me.CancelButton = CancelDialogButton
    End Sub


    ''' <summary>
    ''' One handler serves all five address radios and rebuilds the whole layout each time, so the
    ''' order in which the radios change does not matter.
    ''' </summary>
    Private Sub AddressRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RangeRadio.CheckedChanged, SubnetRadio.CheckedChanged, IPv4Radio.CheckedChanged, IPv6Radio.CheckedChanged, SingleRadio.CheckedChanged

        ' Set if ipv4 or IPv6
        If IPv4Radio.Checked Then
            FirstAddressBox.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.UseV4Only
            SecondAddressBox.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.UseV4Only
        Else
            FirstAddressBox.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.UseV6
            SecondAddressBox.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.UseV6
        End If

        If SingleRadio.Checked Then
            ' single address
            AddressLabel.Text = "IP address:"
        ElseIf RangeRadio.Checked Then
            ' range with start and end address
            AddressLabel.Text = "Start address:"
            HintLabel.Text = "End address:"
        Else
            AddressLabel.Text = "IP address:"
            If IPv4Radio.Checked Then
                ' ipv4 masks are picked from a list like 255.255.255.0
                HintLabel.Text = "Ipv4 mask:"
            Else
                ' ipv6 masks are given as a number of bits
                HintLabel.Text = "Ipv6 mask:"
            End If
        End If

        ' A single address needs no second field, so the hint label is hidden only in that mode.
        HintLabel.Visible = Not SingleRadio.Checked
        ' specified Ipv4 mask
        SubnetMaskCombo.Visible = SubnetRadio.Checked And IPv4Radio.Checked
        ' specified ipv6 bits
        MaskLengthUpDown.Visible = SubnetRadio.Checked And IPv6Radio.Checked
        ' the end address of a range
        SecondAddressBox.Visible = RangeRadio.Checked

    End Sub


    ''' <summary>
    ''' Each failed check shows a warning, focuses the offending control and returns without setting
    ''' DialogResult, so the dialog stays open.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click

        ' input validation
        If FirstAddressBox.IsBlank OrElse Not FirstAddressBox.IsValid Then
            AppState.ShowWarning("Invalid IP address")
            FirstAddressBox.Focus() : Return
        End If
        If RangeRadio.Checked Then
            If SecondAddressBox.IsBlank OrElse Not SecondAddressBox.IsValid Then
                AppState.ShowWarning("End address must be specified")
                SecondAddressBox.Focus() : Return
            ElseIf FirstAddressBox.Value.CompareTo(SecondAddressBox.Value) > 0 Then
                AppState.ShowWarning("Start address must be less or equal to end address")
                FirstAddressBox.Focus() : Return
            End If
        End If
        ' The date is compared with the time of the click, so a value that has passed since the
        ' dialog opened is rejected.
        If ExpiresAtRadio.Checked AndAlso ExpiryPicker.Value < Now() Then
            AppState.ShowWarning("A temporary entry must have a date in the future")
            ExpiryPicker.Focus() : Return
        End If
        If ExpiresAfterRadio.Checked AndAlso TtlBox.Value = 0 Then
            AppState.ShowWarning("A temporary entry for a certain duration must have a duration longer then zero")
            TtlBox.Focus() : Return
        End If


        ' A new Entry is always built, even when editing, and the Save handler decides whether it
        ' replaces the old one.
        Dim item As New Entry
        ' Entry section
        If SingleRadio.Checked Then
            item.Network = New WelviLix.SimpleDNS.IPRange(FirstAddressBox.Value)
        ElseIf RangeRadio.Checked Then
            item.Network = New WelviLix.SimpleDNS.IPRange(FirstAddressBox.Value, SecondAddressBox.Value)
        ElseIf IPv4Radio.Checked Then
            ' This reverses the list order from the constructor, e.g. index 7 gives 31 - 7 = 24
            ' bits.
            item.Network = New WelviLix.SimpleDNS.IPRange(FirstAddressBox.Value, CByte(31 - SubnetMaskCombo.SelectedIndex))
        Else
            item.Network = New WelviLix.SimpleDNS.IPRange(FirstAddressBox.Value, Convert.ToByte(MaskLengthUpDown.Value))
        End If

        ' Expiry section
        If NeverExpiresRadio.Checked Then
            item.IsPermanent = True
        ElseIf ExpiresAtRadio.Checked Then
            item.IsPermanent = False
            item.Expire = ExpiryPicker.Value
        Else
            item.IsPermanent = False
            ' The duration is measured from the moment of the click, e.g. 3600 gives an expiry one
            ' hour later.
            item.Expire = Now.AddSeconds(TtlBox.Value)
        End If

        ' Description section
        item.Description = CommentBox.Text.Trim

        Dim cancel As Boolean = False
        RaiseEvent Save(newEntry, item, cancel)
        If cancel Then Return
        ' Setting DialogResult closes a form shown with ShowDialog and reports OK to the caller.
        DialogResult = Windows.Forms.DialogResult.OK

    End Sub

#End Region

End Class
