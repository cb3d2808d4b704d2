''' <summary>
''' A manager which holds the list of request handlers with operations
''' on them.
''' </summary>
Public NotInheritable Class EntryListControl
    Inherits UserControl

    Private dialogText As String
    ''' <summary>
    ''' WithEvents wires SaveRequest to acceptChange again each time a new dialog is assigned.
    ''' </summary>
    Private WithEvents editDialog As DnsRecordDialog

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub setSorter(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        EntryList.ListViewItemSorter = New ColumnSorter(EntryList)
    End Sub

    Public Function GetDialogText() As String
        Return Me.dialogText
    End Function
    Public Sub SetDialogText(ByVal value As String)
        Me.dialogText = value
    End Sub

    Friend Function GetEntries() As List(Of Entry)

        Dim result As New List(Of Entry)
        For Each n As ListViewItem In EntryList.Items
            ' Every item is added by AddEntryItem, which stores its Entry in Tag.
            result.Add(DirectCast(n.Tag, Entry))
        Next

        Return result
    End Function

    Friend Sub LoadEntries(ByVal ra As IEnumerable(Of Entry))

        EntryList.Items.Clear()
        For Each ai As Entry In ra
            AddEntryItem(ai)
        Next
    End Sub

#Region "Wizard"

    Private Sub addNew() Handles ActionBar.AddRequested

        editDialog = New DnsRecordDialog(Nothing) ' use a new rule.
        Me.editDialog.Text = Me.dialogText
        Me.editDialog.AddressGroup.Text = Me.dialogText
        Me.editDialog.ShowDialog()

        ' the dialog adds the rule to the listview.
    End Sub

    Private Sub editSelected() Handles ActionBar.EditRequested, EntryList.DoubleClick
        ' Editing needs exactly one selection, matching when selectionChanged enables the edit
        ' button.
        If EntryList.SelectedItems.Count <> 1 Then Return

        Me.editDialog = New DnsRecordDialog(DirectCast(EntryList.SelectedItems(0).Tag, Entry))
        Me.editDialog.Text = Me.dialogText
        Me.editDialog.AddressGroup.Text = Me.dialogText
        Me.editDialog.ShowDialog()

        ' dialog makes changes.
    End Sub

    Private Sub removeSelected() Handles ActionBar.DeleteRequested
        If EntryList.SelectedItems.Count <> 0 Then
            Dim indices(EntryList.SelectedIndices.Count - 1) As Integer
            EntryList.SelectedIndices.CopyTo(indices, 0)
            Array.Sort(indices)
            ' Indices are removed from highest to lowest so each removal leaves the lower ones in
            ' place; with 1 and 3 selected, removing 1 first would shift the old item 4 into index
            ' 3.
            For i As Integer = indices.Length - 1 To 0 Step -1
                EntryList.Items.RemoveAt(indices(i))
            Next
        End If
    End Sub

    ''' <summary>
    ''' add a rule to the list.
    ''' </summary>
    ''' <param name="showIndicator">true for a new rule, false for an edit of the selected rule.</param>
    ''' <param name="nuAddress">rule to be added (new).</param>
    ''' <param name="duplicateAddress"> is set to true if the new rule is a duplicate of an existing rule.</param>
    ''' <remarks>adds the new rule to the list if it's not already in the list.
    ''' if the new rule is in the list and the rule is an edit of an existing rule (showIndicator = false)
    ''' then the new rule replaces the edited rule.</remarks>
    Private Sub acceptChange(ByVal showIndicator As Boolean, ByVal nuAddress As Entry, ByRef duplicateAddress As Boolean) Handles editDialog.Save

        ' check if nuAddress is duplicated
        For i As Integer = 0 To EntryList.Items.Count - 1
            ' When editing, the selected item is the entry being replaced, so it is skipped and
            ' saving it unchanged does not count as its own duplicate.
            If Not showIndicator AndAlso EntryList.Items(i).Selected Then Continue For

            Dim t As Entry = DirectCast(EntryList.Items(i).Tag, Entry)
            ' Entries clash only when both mask size and first address match; Object.Equals also counts two
            ' Nothing addresses as equal.
            If (t.Network.MaskSize = nuAddress.Network.MaskSize) And Object.Equals(t.Network.FirstIP, nuAddress.Network.FirstIP) Then
                AppState.ShowWarning(StringTable.GetString(-1842932978))
                ' The duplicate is reported back through the ByRef flag and the list is left
                ' unchanged.
                duplicateAddress = True
                Return
            End If

            t = Nothing
        Next

        ' remove changed item from list if needed, then try to add the item
        ' to the list and set it as the selected item.
        If Not showIndicator Then EntryList.Items.RemoveAt(EntryList.SelectedIndices(0))
        ' The edited item was removed above while its selection still located it, so clearing must
        ' come after.
        EntryList.SelectedIndices.Clear()
        AddEntryItem(nuAddress).Selected = True
    End Sub

#End Region
    ''' <summary>
    ''' adds a rule to the list of rules.
    ''' </summary>
    ''' <param name="ai">rule to be added.</param>
    ''' <returns>ListViewItem added to the list.</returns>
    ''' <remarks>the list item is returned in case it's needed, the return value
    ''' may be ignored.</remarks>
    Friend Function AddEntryItem(ByVal ai As Entry) As ListViewItem
        Dim item As New ListViewItem(ai.Network.ToString())
        item.SubItems.Add(If(ai.IsPermanent, StringTable.GetString(-1842914309), ai.Expire.ToString(StringTable.GetString(-1842909802))))
        item.SubItems.Add(ai.Description)
        item.Tag = ai
        EntryList.Items.Add(item)
        Return item
    End Function

    Private Sub selectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles EntryList.SelectedIndexChanged
        Select Case EntryList.SelectedIndices.Count
            Case 0
                ActionBar.btnEdit.Enabled = False
                ActionBar.btnRemove.Enabled = False
            Case 1
                ActionBar.btnEdit.Enabled = True
                ActionBar.btnRemove.Enabled = True
            Case Else
                ActionBar.btnEdit.Enabled = False
                ActionBar.btnRemove.Enabled = True
        End Select
    End Sub
End Class
