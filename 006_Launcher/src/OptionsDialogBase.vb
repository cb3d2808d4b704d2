Public Class OptionsDialogBase
    Friend Mode As ItemKind

    Friend Overridable Sub LoadSettings(ByVal wnd As DnsRecords.ConfigBase, ByVal dev As PluginListForm, ByVal show_cbNo As Boolean)
    End Sub
    ''' <summary>
    ''' Every dialog that is shown must override this, because the base version throws.
    ''' </summary>
    Friend Overridable Function CreateSettings() As DnsRecords.ConfigBase
        Throw New Exception("Should be overridden!")
    End Function
    Friend Overridable Function IsValid2() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' When IsValid2 fails, the dialog stays open with no result set, so the entry can be
    ''' corrected.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If Not IsValid2() Then Return
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
