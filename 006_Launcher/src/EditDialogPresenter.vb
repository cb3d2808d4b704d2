''' <summary>Gives a dialog its help topic: F1 or the title bar's help button opens it.</summary>
Friend NotInheritable Class EditDialogPresenter
    Private ReadOnly topic As String

    ''' <summary>
    ''' Hooks KeyUp on the dialog. For a Form it also turns on KeyPreview, so F1 reaches the form
    ''' even while a child control has focus, and it handles the title bar's help button.
    ''' </summary>
    Friend Sub New(ByVal dialog As Control, ByVal topic As String)
        Me.topic = topic
        AddHandler dialog.KeyUp, AddressOf OnKeyUp
        If TypeOf dialog Is Form Then
            CType(dialog, Form).KeyPreview = True
            AddHandler CType(dialog, Form).HelpButtonClicked, AddressOf OnHelpButton
        End If
    End Sub

    Private Sub OnKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        If e.KeyCode = Keys.F1 AndAlso e.Modifiers = Keys.None Then
            e.Handled = True
            ShowHelpTopic(topic)
        End If
    End Sub

    Private Sub OnHelpButton(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Cancelling stops Windows Forms from entering its own help mode once the topic is opened.
        e.Cancel = True
        ShowHelpTopic(topic)
    End Sub
End Class
