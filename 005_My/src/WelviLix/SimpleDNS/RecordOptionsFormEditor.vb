' Two button handlers on the form check or uncheck every item of FirstCheckedListBox, walking its
' indexes in order.
Partial Public NotInheritable Class RecordOptionsForm
    Inherits FormBase


    Private Sub CheckAllButton_Click(sender As Object, e As EventArgs) Handles CheckAllButton.Click
        ' With an empty list the upper bound is -1, so the loop body never runs.
        For i As Integer = 0 To FirstCheckedListBox.Items.Count - 1
            FirstCheckedListBox.SetItemChecked(i, True)
        Next
    End Sub

    Private Sub UncheckAllButton_Click(sender As Object, e As EventArgs) Handles UncheckAllButton.Click
        For i As Integer = 0 To FirstCheckedListBox.Items.Count - 1
            FirstCheckedListBox.SetItemChecked(i, False)
        Next
    End Sub
End Class
