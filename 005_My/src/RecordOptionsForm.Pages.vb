' Drives a multi-page option form in which a string key, CurrentWiz, decides which layout panel is
' shown. OnFormLoad fills the three checked lists and preloads the SOA-page fields from the
' Messages defaults. ApplyRecordSelection reads the chosen radio button, sets the headings and
' advances CurrentWiz, and UpdatePanelVisibility then shows the matching panel and moves focus.
' ValidateBeforeClose checks the inputs of the current page and cancels the close event at the
' first problem, building the MX entry list as it goes. The three methods share CurrentWiz and
' compare it with keys from StringTable, so a page key must match across every Select Case and
' visibility line.
Imports System.ComponentModel
Imports WelviLix.SimpleDNS

Partial Public NotInheritable Class RecordOptionsForm
    Inherits FormBase

    ''' <summary>
    ''' Declared WithEvents so that handlers elsewhere in the partial class can attach to this
    ''' control through Handles clauses.
    ''' </summary>
    Friend WithEvents LimitUpDown As NumericUpDown

    Private Sub OnFormLoad(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The fixed entry is added before the groups, so it stays at index 0, ahead of the sorted
        ' group names.
        FirstCheckedListBox.Items.Add(StringTable.GetString(-1683166119))
        Dim items As NamedItem() = Messages.ZoneGroups.ToArray()
        ' ToArray gives a separate array, so sorting it by NamedItem's own ordering leaves the
        ' order of Messages.ZoneGroups unchanged.
        Array.Sort(items)
        FirstCheckedListBox.Items.AddRange(items)
        ' The SOA-page fields start from the stored defaults, so a field the user leaves alone
        ' keeps its default value.
        FifthDomainTextBox.Value = Messages.DefaultPrimaryServer
        SixthDomainTextBox.Value = Messages.DefaultSoa.ResponsiblePerson
        SecondTtlControl.Value = Messages.DefaultSoa.Refresh
        ThirdTtlControl.Value = Messages.DefaultSoa.Retry
        FourthTtlControl.Value = Messages.DefaultSoa.Expire
        FifthTtlControl.Value = Messages.DefaultSoa.MinimumTtl
        FirstTtlControl.Value = Messages.DefaultSoa.RecordTtl
        Dim mrt As DNSRecType
        For Each mrt In Messages.RecordTypes
            ' Each entry is the short name, a separator, the long name and a closing string, the
            ' same format the third list uses; unlike that list, nothing here starts checked.
            SecondCheckedListBox.Items.Add(ModuleDNSRecTypes.Name(mrt) & StringTable.GetString(-1683166103) & ModuleDNSRecTypes.LongName(mrt) & StringTable.GetString(-1683176148))
        Next
        For Each recType As DNSRecType In _defaultRecTypes
            ThirdCheckedListBox.Items.Add(ModuleDNSRecTypes.Name(recType) & StringTable.GetString(-1683166103) & ModuleDNSRecTypes.LongName(recType) & StringTable.GetString(-1683176148))
            ' Count - 1 is the index of the item just added, so every default type starts checked.
            ThirdCheckedListBox.SetItemChecked(ThirdCheckedListBox.Items.Count - 1, True)
        Next
    End Sub

    Private Sub RefreshView()
        ' Redraws the current page without changing CurrentWiz.
        UpdatePanelVisibility()
    End Sub

    ''' <summary>
    ''' Every branch follows one pattern: show an error, focus the offending control where there is
    ''' one, set e.Cancel so the form stays open, and stop at the first failure. Pages whose Case is
    ''' empty pass without checks.
    ''' </summary>
    Private Sub ValidateBeforeClose(ByVal e As CancelEventArgs)
        Select Case CurrentWiz
            Case StringTable.GetString(-1683166087)
            Case StringTable.GetString(-1683164276)
                ' A group is required only when TwelfthRadioButton is selected; with
                ' EleventhRadioButton an empty list passes.
                If TwelfthRadioButton.Checked AndAlso FirstCheckedListBox.CheckedItems.Count = 0 Then
                    Messages.ShowError(StringTable.GetString(-1683164248))
                    e.Cancel = True
                    Exit Sub
                End If
            Case StringTable.GetString(-1683176637)
                If Not GetPrimaryIp.IsValid() Then
                    Messages.ShowError(StringTable.GetString(-1683164218))
                    GetPrimaryIp.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                If Not GetSecondaryIp.IsValid() Then
                    Messages.ShowError(StringTable.GetString(-1683164184))
                    GetSecondaryIp.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                ' The family comparison comes first, so the equality test after it only ever sees
                ' two addresses of the same family.
                If GetPrimaryIp.Value.AddressFamily <> GetSecondaryIp.Value.AddressFamily Then
                    Messages.ShowError(StringTable.GetString(-1683164414))
                    GetPrimaryIp.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                If GetPrimaryIp.Value = GetSecondaryIp.Value Then
                    Messages.ShowError(StringTable.GetString(-1683164309))
                    GetPrimaryIp.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
            Case StringTable.GetString(-1683176830)
            Case StringTable.GetString(-1683176820)
                ' Each checkbox guards one field: First the fifth domain box, Second the sixth,
                ' and Third, Fourth and Fifth the second, third and fourth TTL controls. Zero is
                ' rejected only for those three TTLs.
                If FirstCheckBox.Checked AndAlso Not FifthDomainTextBox.IsValid() Then
                    Messages.ShowError(StringTable.GetString(-1683164600))
                    FifthDomainTextBox.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                If SecondCheckBox.Checked AndAlso Not SixthDomainTextBox.IsValid() Then
                    Messages.ShowError(StringTable.GetString(-1683164574))
                    SixthDomainTextBox.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                If ThirdCheckBox.Checked AndAlso SecondTtlControl.Value = 0 Then
                    Messages.ShowError(StringTable.GetString(-1683164783))
                    SecondTtlControl.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                If FourthCheckBox.Checked AndAlso ThirdTtlControl.Value = 0 Then
                    Messages.ShowError(StringTable.GetString(-1683164752))
                    ThirdTtlControl.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                If FifthCheckBox.Checked AndAlso FourthTtlControl.Value = 0 Then
                    Messages.ShowError(StringTable.GetString(-1683164715))
                    FourthTtlControl.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                ' SixthCheckBox has no field check of its own but still counts here; with only
                ' SixthCheckBox checked, every earlier test is skipped and this one passes.
                If Not FirstCheckBox.Checked AndAlso Not SecondCheckBox.Checked AndAlso Not ThirdCheckBox.Checked AndAlso Not FourthCheckBox.Checked AndAlso Not FifthCheckBox.Checked AndAlso Not SixthCheckBox.Checked Then
                    Messages.ShowError(StringTable.GetString(-1683164677))
                    e.Cancel = True
                    Exit Sub
                End If
            Case StringTable.GetString(-1683176586)
                ' A fresh list is made on each pass, so every validation attempt starts from an
                ' empty list.
                _domainNames = New List(Of DomName)
                ' Only the first box is checked with False as the third argument, while the other
                ' four pass True.
                If Not CheckDomainName(StringTable.GetString(-1683164907), FirstDomainTextBox, False) Then
                    e.Cancel = True
                    Exit Sub
                End If
                If Not CheckDomainName(StringTable.GetString(-1683164870), SecondDomainTextBox, True) Then
                    e.Cancel = True
                    Exit Sub
                End If
                If Not CheckDomainName(StringTable.GetString(-1683164833), ThirdDomainTextBox, True) Then
                    e.Cancel = True
                    Exit Sub
                End If
                If Not CheckDomainName(StringTable.GetString(-1683164832), FourthDomainTextBox, True) Then
                    e.Cancel = True
                    Exit Sub
                End If
                If Not CheckDomainName(StringTable.GetString(-1683165051), GetNameTextBox, True) Then
                    e.Cancel = True
                    Exit Sub
                End If
            Case StringTable.GetString(-1683176597)
                ' Types must be picked from SecondCheckedListBox only when FourteenthRadioButton
                ' is selected; otherwise an empty list passes.
                If FourteenthRadioButton.Checked And SecondCheckedListBox.CheckedItems.Count = 0 Then
                    Messages.ShowError(StringTable.GetString(-1683164627))
                    e.Cancel = True
                    Exit Sub
                End If
            Case StringTable.GetString(-1683164288)
                If Not SeventhDomainTextBox.IsValid() Then
                    Messages.ShowError(StringTable.GetString(-1683164502))
                    SeventhDomainTextBox.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                If Not EighthDomainTextBox.IsValid() Then
                    Messages.ShowError(StringTable.GetString(-1683164465))
                    EighthDomainTextBox.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                ' Equality is tested only after both values are known to be valid.
                If SeventhDomainTextBox.Value = EighthDomainTextBox.Value Then
                    Messages.ShowError(StringTable.GetString(-1683164440))
                    SeventhDomainTextBox.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                If ThirdCheckedListBox.CheckedItems.Count = 0 Then
                    Messages.ShowError(StringTable.GetString(-1683164627))
                    ThirdCheckedListBox.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
            Case StringTable.GetString(-1683176607)
                ' The two arrays are paired by index: box i takes its preference from spinners(i),
                ' so SetTtlSpinner supplies the fifth preference. Both arrays must keep the same
                ' order.
                Dim domainBoxes As TextBoxDomain() = {NinthDomainTextBox, TenthDomainTextBox, EleventhDomainTextBox, TwelfthDomainTextBox, ThirteenthDomainTextBox}
                Dim item As DnsRecordItem
                Dim spinners As NumericUpDown() = {FirstNumericUpDown, SecondNumericUpDown, ThirdNumericUpDown, FourthNumericUpDown, SetTtlSpinner}
                _recordEntries = New List(Of DnsRecordItem)
                For i As Integer = 0 To 4
                    ' Blank boxes are skipped without error. Messages append i + 1, so the user
                    ' sees box numbers 1 to 5.
                    If Not domainBoxes(i).IsBlank() Then
                        If Not domainBoxes(i).IsValid() Then
                            Messages.ShowError(StringTable.GetString(-1683165018) & CStr(i + 1))
                            domainBoxes(i).Focus()
                            e.Cancel = True
                            Exit Sub
                        End If
                        ' Duplicates are found against entries already accepted. For example, the
                        ' same host in boxes 1 and 3 is accepted at i = 0 and rejected at i = 2
                        ' with the number 3.
                        For Each item In _recordEntries
                            If item.HostName = domainBoxes(i).Value Then
                                Messages.ShowError(StringTable.GetString(-1683164985) & CStr(i + 1))
                                domainBoxes(i).Focus()
                                e.Cancel = True
                                Exit Sub
                            End If
                        Next
                        item = New DnsRecordItem(DNSRecType.MX)
                        item.HostName = domainBoxes(i).Value
                        ' Convert.ToUInt16 rounds the spinner's Decimal value into a 16-bit
                        ' preference.
                        item.Preference = Convert.ToUInt16(spinners(i).Value)
                        _recordEntries.Add(item)
                    End If
                Next
                ' With no entries the user is asked to confirm. Button2 makes Cancel the default;
                ' Cancel keeps the page open, while OK accepts an empty list.
                If _recordEntries.Count = 0 AndAlso MessageBox.Show(StringTable.GetString(-1683164958), My.Application.Info.Title, MessageBoxButtons.OKCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Cancel Then
                    e.Cancel = True
                    Exit Sub
                End If
            Case StringTable.GetString(-1683164265)
                If Not GetRangeStartIp.IsValid() Then
                    Messages.ShowError(StringTable.GetString(-1683165073))
                    GetRangeStartIp.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                If Not GetRangeEndIp.IsValid() Then
                    Messages.ShowError(StringTable.GetString(-1683163252))
                    GetRangeEndIp.Focus()
                    e.Cancel = True
                    Exit Sub
                End If
                ' Only equal addresses are rejected; the order of start and end is not compared.
                ' As the last check, it needs no Exit Sub.
                If GetRangeStartIp.Value = GetRangeEndIp.Value Then
                    Messages.ShowError(StringTable.GetString(-1683163247))
                    e.Cancel = True
                End If
        End Select
    End Sub

    Private Sub ApplyRecordSelection()
        ' An empty key means no page has been shown yet, so the first call only opens the first
        ' page.
        If CurrentWiz = String.Empty Then
            CurrentWiz = StringTable.GetString(-1683166087)
            UpdatePanelVisibility()
            Exit Sub
        End If
        Dim newWiz As String
        ' The selected button's text becomes both the form heading and its panel's label. The
        ' ElseIf order decides which button wins if more than one is checked.
        If TopRadioButton.Checked Then
            HeadingLabel.Text = TopRadioButton.Text
            EighthLabel.Text = TopRadioButton.Text
            newWiz = StringTable.GetString(-1683176637)
        ElseIf ThirdRadioButton.Checked Then
            HeadingLabel.Text = ThirdRadioButton.Text
            SixthLabel.Text = ThirdRadioButton.Text
            newWiz = StringTable.GetString(-1683176830)
        ElseIf FourthRadioButton.Checked Then
            HeadingLabel.Text = FourthRadioButton.Text
            FourthLabel.Text = FourthRadioButton.Text
            newWiz = StringTable.GetString(-1683176820)
        ElseIf SecondRadioButton.Checked Then
            HeadingLabel.Text = SecondRadioButton.Text
            SeventhLabel.Text = SecondRadioButton.Text
            newWiz = StringTable.GetString(-1683176586)
        ElseIf FifthRadioButton.Checked Then
            HeadingLabel.Text = FifthRadioButton.Text
            SecondLabel.Text = FifthRadioButton.Text
            newWiz = StringTable.GetString(-1683176597)
        ElseIf NinthRadioButton.Checked Then
            HeadingLabel.Text = NinthRadioButton.Text
            NinthLabel.Text = NinthRadioButton.Text
            newWiz = StringTable.GetString(-1683164288)
        ElseIf TenthRadioButton.Checked Then
            HeadingLabel.Text = TenthRadioButton.Text
            ThirdLabel.Text = TenthRadioButton.Text
            newWiz = StringTable.GetString(-1683176607)
        ElseIf GetLastRadio.Checked Then
            HeadingLabel.Text = GetLastRadio.Text
            GetSelectionLabel.Text = GetLastRadio.Text
            newWiz = StringTable.GetString(-1683164265)
        End If
        ' Leaving the record-kind page goes to the address-item page first, but only when there
        ' are address items; otherwise the chosen panel opens at once and SetLastPage is raised.
        If CurrentWiz = StringTable.GetString(-1683166087) And Messages.ZoneGroups.Count > 0 Then
            CurrentWiz = StringTable.GetString(-1683164276)
        Else
            ' From the first page with groups present, one call moves to the group page. The next
            ' call finds CurrentWiz no longer equal to the first key, so this branch runs and
            ' opens newWiz.
            CurrentWiz = newWiz
            SetLastPage(True)
        End If
        UpdatePanelVisibility()
    End Sub

    Private Sub UpdatePanelVisibility()
        ' Each panel's visibility is its own comparison with CurrentWiz, so the panel shown
        ' depends only on the key, and a key that matches none hides them all.
        TopLayoutPanel.Visible = CurrentWiz = StringTable.GetString(-1683166087)
        TenthLayoutPanel.Visible = CurrentWiz = StringTable.GetString(-1683164276)
        SecondLayoutPanel.Visible = CurrentWiz = StringTable.GetString(-1683176637)
        ThirdLayoutPanel.Visible = CurrentWiz = StringTable.GetString(-1683176830)
        FourthLayoutPanel.Visible = CurrentWiz = StringTable.GetString(-1683176820)
        FifthLayoutPanel.Visible = CurrentWiz = StringTable.GetString(-1683176586)
        SixthLayoutPanel.Visible = CurrentWiz = StringTable.GetString(-1683176597)
        NinthLayoutPanel.Visible = CurrentWiz = StringTable.GetString(-1683164288)
        EighthLayoutPanel.Visible = CurrentWiz = StringTable.GetString(-1683176607)
        SeventhLayoutPanel.Visible = CurrentWiz = StringTable.GetString(-1683164265)
        Select Case CurrentWiz
            Case StringTable.GetString(-1683166087)
                ' These are separate Ifs rather than ElseIf, so if more than one were checked, the
                ' last one focused keeps focus.
                If TopRadioButton.Checked Then TopRadioButton.Focus()
                If ThirdRadioButton.Checked Then ThirdRadioButton.Focus()
                If FourthRadioButton.Checked Then FourthRadioButton.Focus()
                If SecondRadioButton.Checked Then SecondRadioButton.Focus()
                If FifthRadioButton.Checked Then FifthRadioButton.Focus()
                If TenthRadioButton.Checked Then TenthRadioButton.Focus()
                If NinthRadioButton.Checked Then NinthRadioButton.Focus()
                If GetLastRadio.Checked Then GetLastRadio.Focus()
            Case StringTable.GetString(-1683164276)
                ' The group page's two choices get one pair of captions when ThirdRadioButton or
                ' GetLastRadio chose the page kind, and another pair otherwise. This relies on
                ' those radios keeping their state after their page is hidden.
                If ThirdRadioButton.Checked Or GetLastRadio.Checked Then
                    EleventhRadioButton.Text = StringTable.GetString(-1683163173)
                    TwelfthRadioButton.Text = StringTable.GetString(-1683163167)
                Else
                    EleventhRadioButton.Text = StringTable.GetString(-1683163362)
                    TwelfthRadioButton.Text = StringTable.GetString(-1683163355)
                End If
                ' Focus goes to whichever choice is selected, falling back to TwelfthRadioButton.
                If EleventhRadioButton.Checked Then
                    EleventhRadioButton.Focus()
                Else
                    TwelfthRadioButton.Focus()
                End If
            Case StringTable.GetString(-1683176637)
                ' Each later page focuses its first input control, so the user can type at once
                ' after the panel switches.
                GetPrimaryIp.Focus()
            Case StringTable.GetString(-1683176830)
                If SixthRadioButton.Checked Then SixthRadioButton.Focus()
                If SeventhRadioButton.Checked Then SeventhRadioButton.Focus()
                If EighthRadioButton.Checked Then EighthRadioButton.Focus()
            Case StringTable.GetString(-1683176820)
                FirstCheckBox.Focus()
            Case StringTable.GetString(-1683176586)
                FirstDomainTextBox.Focus()
            Case StringTable.GetString(-1683176597)
                FirstTtlControl.Focus()
            Case StringTable.GetString(-1683164288)
                SeventhDomainTextBox.Focus()
            Case StringTable.GetString(-1683176607)
                NinthDomainTextBox.Focus()
            Case StringTable.GetString(-1683164265)
                GetRangeStartIp.Focus()
        End Select
    End Sub
End Class
