' Edits three option flags, a list of excluded DomName values and an IPACL choice in a modal
' dialog. A caller fills the controls with LoadState before showing the dialog and reads them back
' with SaveState after it closes. The OK and Cancel handlers only set DialogResult and close, so
' the caller decides whether to keep the result. Add, edit and double-click all go through
' ListEdit, which prompts until the text parses as a non-root name that is not already listed.
Imports WelviLix.SimpleDNS

Public NotInheritable Class ExclusionsDialog

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' A value snapshot of the dialog; Excluded is used only as a set of keys, and its values are
    ''' never read.
    ''' </summary>
    Friend Structure DialogState
        Public FirstOption As Boolean
        Public SecondOption As Boolean
        Public ThirdOption As Boolean
        Public Excluded As Dictionary(Of DomName, Object)
        Public SelectedKind As IPACL
    End Structure

    Friend Sub LoadState(ByVal d As DialogState)
        FirstOptionBox.Checked = d.FirstOption
        SecondOptionBox.Checked = d.SecondOption
        ThirdOptionBox.Checked = d.ThirdOption
        ' Items are appended without clearing, so a second call would list names twice, and a
        ' Nothing Excluded would throw here.
        For Each dn In d.Excluded.Keys
            ExcludeList.Items.Add(dn)
        Next
        KindSelector.SetValue(d.SelectedKind)
    End Sub

    Friend Function SaveState() As DialogState
        Dim d As DialogState
        d.FirstOption = FirstOptionBox.Checked
        d.SecondOption = SecondOptionBox.Checked
        d.ThirdOption = ThirdOptionBox.Checked
        ' Dictionary.Add throws on a duplicate key; ListEdit's duplicate check keeps the list
        ' unique, so this does not happen for names entered through the dialog.
        d.Excluded = New Dictionary(Of DomName, Object)
        For Each li In ExcludeList.Items
            Dim dn As DomName = li
            d.Excluded.Add(dn, Nothing)
        Next
        d.SelectedKind = KindSelector.GetValue()
        Return d
    End Function

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CommandPanel_AddRequested() Handles CommandPanel.AddRequested
        ListEdit(True)
    End Sub

    Private Sub CommandPanel_EditRequested() Handles CommandPanel.EditRequested
        ListEdit(False)
    End Sub

    Private Sub ListEdit(ByVal isAdd As Boolean)
        Dim dn As DomName
        Dim s As String = String.Empty
        If Not isAdd Then
            ' Editing with no row selected does nothing; otherwise the selected name becomes the
            ' prompt's starting text.
            If ExcludeList.SelectedIndex < 0 Then Return
            s = CType(ExcludeList.SelectedItem, DomName).ToString
        End If
' Retry point: after a parse failure or a duplicate, the prompt reopens with the rejected text
' still filled in; an empty or cancelled answer leaves the list unchanged.
TryAgain:
        s = InputBox(StringTable.GetString(-1842895833), StringTable.GetString(-1842909097), s).Trim
        If s = String.Empty Then Exit Sub
        If Not DomName.TryParse(s, dn, True) OrElse dn.IsRoot Then
            MessageBox.Show(StringTable.GetString(-1842907177), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            GoTo TryAgain
        End If
        For i = 0 To ExcludeList.Items.Count - 1
            ' When editing, the selected row is skipped, so saving a name unchanged is not
            ' reported as a duplicate.
            If isAdd OrElse i <> ExcludeList.SelectedIndex Then
                If CType(ExcludeList.Items(i), DomName) = dn Then
                    MessageBox.Show(StringTable.GetString(-1842907331), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    GoTo TryAgain
                End If
            End If
        Next
        ' An edit removes the old row and adds the new name through Items.Add, then selects the
        ' row Add reports.
        If Not isAdd Then ExcludeList.Items.RemoveAt(ExcludeList.SelectedIndex)
        ExcludeList.SelectedIndex = ExcludeList.Items.Add(dn)
    End Sub

    Private Sub CommandPanel_DeleteRequested() Handles CommandPanel.DeleteRequested
        If ExcludeList.SelectedIndex >= 0 Then
            ExcludeList.Items.RemoveAt(ExcludeList.SelectedIndex)
        End If
    End Sub

    Private Sub ExcludeList_DoubleClick(sender As System.Object, e As System.EventArgs) Handles ExcludeList.DoubleClick
        ListEdit(False)
    End Sub

    Private Sub ExcludeList_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ExcludeList.SelectedIndexChanged
        ' Gives CommandPanel.BtnEnabled whether a row is selected.
        Me.CommandPanel.BtnEnabled = ExcludeList.SelectedIndex >= 0
    End Sub

End Class
