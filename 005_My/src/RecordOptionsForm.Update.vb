Imports System.ComponentModel

''' <summary>
''' Drives the bulk update wizard: the first page opens on load, OK moves on with
''' ApplyRecordSelection until the job's page (SetLastPage), where it checks the page with
''' ValidateBeforeClose and closes. GetUpdate then gives the job for ToServ.BulkUpdate.
''' </summary>
Partial Public NotInheritable Class RecordOptionsForm

    Private Sub OnWizardStart(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ApplyRecordSelection()
    End Sub

    ''' <summary>
    ''' Every OK press checks the page on screen, not only the last one; a failed check keeps the
    ''' current page open.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        Dim ce As New CancelEventArgs
        ValidateBeforeClose(ce)
        If ce.Cancel Then Exit Sub
        ' IsLastPage is raised by SetLastPage once ApplyRecordSelection opens a job page, so that
        ' press closes the wizard with OK.
        If IsLastPage Then
            DialogResult = DialogResult.OK
        Else
            ApplyRecordSelection()
        End If
    End Sub

    ''' <summary>The job the wizard's pages describe, limited to the zone groups chosen (if any).</summary>
    Friend Function GetUpdate() As BulkUpdates.BulkUpdate
        ' Each Case assigns u, and Case Else catches any other page, so u is never left unset.
        Dim u As BulkUpdates.BulkUpdate
        Select Case CurrentWiz
            Case StringTable.GetString(-1683176637)
                u = New BulkUpdates.IpUpdate With {.OldIP = GetPrimaryIp.Value, .NewIP = GetSecondaryIp.Value}
            Case StringTable.GetString(-1683176830)
                ' Mode is 0 when SixthRadioButton is checked, 1 when SeventhRadioButton is, and 2
                ' otherwise.
                u = New BulkUpdates.PromoteUpdate With {.Mode = If(SixthRadioButton.Checked, 0, If(SeventhRadioButton.Checked, 1, 2))}
            Case StringTable.GetString(-1683176820)
                Dim soa As New SoaUpdates.SoaUpdate With {.HasMName = FirstCheckBox.Checked, .HasRName = SecondCheckBox.Checked, .HasRefresh = ThirdCheckBox.Checked, .HasRetry = FourthCheckBox.Checked, .HasExpire = FifthCheckBox.Checked, .HasMinimum = SixthCheckBox.Checked}
                ' The two names are copied only when ticked, while the four timers are always
                ' copied; the Has flags tell which values apply.
                If soa.HasMName Then soa.MName = FifthDomainTextBox.Value
                If soa.HasRName Then soa.RName = SixthDomainTextBox.Value
                soa.Refresh = SecondTtlControl.Value
                soa.Retry = ThirdTtlControl.Value
                soa.Expire = FourthTtlControl.Value
                soa.Minimum = FifthTtlControl.Value
                u = soa
            Case StringTable.GetString(-1683176586)
                Dim dns As New BulkUpdates.DnsUpdate
                ' Blank boxes are skipped, and the remaining names keep the order of the boxes.
                For Each tb In {FirstDomainTextBox, SecondDomainTextBox, ThirdDomainTextBox, FourthDomainTextBox, GetNameTextBox}
                    If Not tb.IsBlank() Then dns.NameServers.Add(tb.Value)
                Next
                u = dns
            Case StringTable.GetString(-1683176597)
                Dim ttl As New BulkUpdates.TtlUpdate With {.TTL = FirstTtlControl.Value}
                ' Checked indices map onto Messages.RecordTypes because OnFormLoad filled this
                ' list in that order; for example, ticks at 0 and 2 give RecordTypes(0) and
                ' RecordTypes(2). If FourteenthRadioButton is not checked, the list stays empty.
                If FourteenthRadioButton.Checked Then ttl.RecordTypes.AddRange(SecondCheckedListBox.CheckedIndices.Cast(Of Integer)().Select(Function(i) Messages.RecordTypes(i)))
                u = ttl
            Case StringTable.GetString(-1683164288)
                Dim hn As New BulkUpdates.HostnameUpdate With {.OldName = SeventhDomainTextBox.Value, .NewName = EighthDomainTextBox.Value}
                ' The same index mapping is used, here against _defaultRecTypes, the order in
                ' which ThirdCheckedListBox was filled.
                hn.RecordTypes.AddRange(ThirdCheckedListBox.CheckedIndices.Cast(Of Integer)().Select(Function(i) _defaultRecTypes(i)))
                u = hn
            Case StringTable.GetString(-1683176607)
                ' _recordEntries holds the rows accepted by ValidateBeforeClose on its last
                ' successful check.
                u = New BulkUpdates.MxUpdate With {.Records = _recordEntries}
            Case Else
                u = New BulkUpdates.PrimaryIpUpdate With {.OldIP = GetRangeStartIp.Value, .NewIP = GetRangeEndIp.Value}
        End Select
        ' The first entry of the group list is group 0; the others are the server's zone groups.
        If TwelfthRadioButton.Checked AndAlso Messages.ZoneGroups.Count > 0 Then
            ' Index 0 is the fixed entry added first in OnFormLoad; the others are cast to
            ' NamedItem for their ID, so ticks at 0 and 3 give 0 and the ID of item 3.
            u.ZoneGroups = FirstCheckedListBox.CheckedIndices.Cast(Of Integer)().Select(Function(i) If(i = 0, 0, CType(FirstCheckedListBox.Items(i), NamedItem).ID)).ToList()
        End If
        Return u
    End Function
End Class
