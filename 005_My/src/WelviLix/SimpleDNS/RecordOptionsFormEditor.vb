Namespace WelviLix.SimpleDNS
Partial Public NotInheritable Class RecordOptionsForm
    Inherits FormBase

    ''' <summary>
    ''' Controls are declared WithEvents so Handles clauses can bind to them. Assigning a new
    ''' instance to one of these fields moves its handlers to the new control.
    ''' </summary>
    Friend WithEvents TopLayoutPanel As TableLayoutPanel
    Friend WithEvents TopLabel As Label
    Friend WithEvents TopRadioButton As RadioButton
    Friend WithEvents SecondLayoutPanel As TableLayoutPanel
    Friend WithEvents ThirdLayoutPanel As TableLayoutPanel
    Friend WithEvents FourthLayoutPanel As TableLayoutPanel
    Friend WithEvents FifthLayoutPanel As TableLayoutPanel
    Friend WithEvents SixthLayoutPanel As TableLayoutPanel
    Friend WithEvents SecondRadioButton As RadioButton
    Friend WithEvents ThirdRadioButton As RadioButton
    Friend WithEvents FourthRadioButton As RadioButton
    Friend WithEvents FifthRadioButton As RadioButton
    Friend WithEvents SecondLabel As Label
    Friend WithEvents ThirdLabel As Label
    Friend WithEvents FirstTtlControl As ctlTTL
    Friend WithEvents FirstDomainTextBox As TextBoxDomain
    Friend WithEvents SecondDomainTextBox As TextBoxDomain
    Friend WithEvents ThirdDomainTextBox As TextBoxDomain
    Friend WithEvents FourthDomainTextBox As TextBoxDomain
    Friend WithEvents SixthRadioButton As RadioButton
    Friend WithEvents SeventhRadioButton As RadioButton
    Friend WithEvents EighthRadioButton As RadioButton
    Friend WithEvents FourthLabel As Label
    Friend WithEvents FifthDomainTextBox As TextBoxDomain
    Friend WithEvents FirstCheckBox As CheckBox
    Friend WithEvents SecondCheckBox As CheckBox
    Friend WithEvents SixthDomainTextBox As TextBoxDomain
    Friend WithEvents SecondTtlControl As ctlTTL
    Friend WithEvents ThirdTtlControl As ctlTTL
    Friend WithEvents FourthTtlControl As ctlTTL
    Friend WithEvents FifthTtlControl As ctlTTL
    Friend WithEvents ThirdCheckBox As CheckBox
    Friend WithEvents FourthCheckBox As CheckBox
    Friend WithEvents FifthCheckBox As CheckBox
    Friend WithEvents SixthCheckBox As CheckBox
    Friend WithEvents SeventhLayoutPanel As TableLayoutPanel
    Friend WithEvents EighthLayoutPanel As TableLayoutPanel
    Friend WithEvents NinthLayoutPanel As TableLayoutPanel
    Friend WithEvents TenthLayoutPanel As TableLayoutPanel
    Friend WithEvents FifthLabel As Label
    ''' <summary>
    ''' This is the only list the check-all and uncheck-all buttons act on. The second and third
    ''' checked lists are never changed by them.
    ''' </summary>
    Friend WithEvents FirstCheckedListBox As CheckedListBox
    Friend WithEvents EleventhLayoutPanel As TableLayoutPanel
    Friend WithEvents CheckAllButton As Button
    Friend WithEvents UncheckAllButton As Button
    Friend WithEvents SixthLabel As Label
    Friend WithEvents SeventhLabel As Label
    Friend WithEvents EighthLabel As Label
    Friend WithEvents SecondCheckedListBox As CheckedListBox
    Friend WithEvents FirstButton As Button
    Friend WithEvents SecondButton As Button
    Friend WithEvents TwelfthLayoutPanel As TableLayoutPanel
    Friend WithEvents ThirteenthLayoutPanel As TableLayoutPanel
    Friend WithEvents NinthLabel As Label
    Friend WithEvents SeventhDomainTextBox As TextBoxDomain
    Friend WithEvents EighthDomainTextBox As TextBoxDomain
    Friend WithEvents ThirdCheckedListBox As CheckedListBox
    Friend WithEvents ThirdButton As Button
    Friend WithEvents FourthButton As Button
    Friend WithEvents NinthRadioButton As RadioButton
    Friend WithEvents TenthRadioButton As RadioButton
    Friend WithEvents TenthLabel As Label
    Friend WithEvents EleventhRadioButton As RadioButton
    Friend WithEvents TwelfthRadioButton As RadioButton
    Friend WithEvents ThirteenthRadioButton As RadioButton
    Friend WithEvents FourteenthRadioButton As RadioButton
    Friend WithEvents NinthDomainTextBox As TextBoxDomain
    Friend WithEvents TenthDomainTextBox As TextBoxDomain
    Friend WithEvents EleventhDomainTextBox As TextBoxDomain
    Friend WithEvents TwelfthDomainTextBox As TextBoxDomain
    Friend WithEvents ThirteenthDomainTextBox As TextBoxDomain
    Friend WithEvents FirstNumericUpDown As NumericUpDown
    Friend WithEvents SecondNumericUpDown As NumericUpDown
    Friend WithEvents ThirdNumericUpDown As NumericUpDown
    Friend WithEvents FourthNumericUpDown As NumericUpDown
    Friend WithEvents FifthNumericUpDown As NumericUpDown

    ''' <summary>
    ''' Checks every item in the first list. Items that are already checked stay checked.
    ''' </summary>
    Private Sub CheckAllButton_Click(sender As Object, e As EventArgs) Handles CheckAllButton.Click
        ' With an empty list the range is 0 To -1, so the loop body never runs and nothing
        ' happens. SetItemChecked raises ItemCheck for each item whose state changes, so any
        ' ItemCheck handler runs once per such item.
        For i As Integer = 0 To FirstCheckedListBox.Items.Count - 1
            FirstCheckedListBox.SetItemChecked(i, True)
        Next
    End Sub

    ''' <summary>
    ''' This mirrors the check-all handler over the same list. Items that are already unchecked stay
    ''' unchecked.
    ''' </summary>
    Private Sub UncheckAllButton_Click(sender As Object, e As EventArgs) Handles UncheckAllButton.Click
        ' With an empty list the range is 0 To -1, so the loop body never runs.
        For i As Integer = 0 To FirstCheckedListBox.Items.Count - 1
            FirstCheckedListBox.SetItemChecked(i, False)
        Next
    End Sub
End Class
End Namespace
