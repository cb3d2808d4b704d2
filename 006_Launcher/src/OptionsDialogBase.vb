''' <summary>
''' Base dialog for rule options. Subclasses override LoadSettings, IsValid and CreateSettings. The
''' OK handler closes with an OK result only after IsValid passes, so a caller can call
''' CreateSettings once it sees OK. The getters expose the group box, buttons and negate box to code
''' outside the dialog.
''' </summary>
Public Class OptionsDialogBase
    ''' <summary>
    ''' Rule kind that a subclass sets in LoadSettings and reads back in CreateSettings.
    ''' </summary>
    Friend Mode As RecordKind

    Friend Overridable Sub LoadSettings(ByVal rule As DnsRules.RuleBase, ByVal owner As PluginListForm, ByVal isNew As Boolean)
    End Sub
    Friend Overridable Function CreateSettings() As DnsRules.RuleBase
        ' There is no base result, so a subclass that does not override this throws when it is
        ' called.
        Throw New Exception("Should be overridden!")
    End Function
    Friend Overridable Function IsValid() As Boolean
        ' By default any input is accepted.
        Return True
    End Function
    Friend Function GetOptionsGroup() As GroupBox
        Return OptionsGroup
    End Function
    Friend Function GetOkButton() As Button
        Return OkButton
    End Function
    Friend Function GetCancelButton() As Button
        Return CancelButton
    End Function
    ''' <summary>The box that negates the rule ("Not").</summary>
    Friend Function GetNegateCheck() As CheckBox
        Return NegateCheck
    End Function
    ''' <summary>
    ''' When IsValid fails, the dialog stays open with no result set, so the entry can be
    ''' corrected.
    ''' </summary>
    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If Not IsValid() Then Return
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
End Class
