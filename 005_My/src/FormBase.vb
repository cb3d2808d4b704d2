''' <summary>
''' The wizard frame: a heading (HeadingLabel) above BodyPanel, which holds one page per step, and the
''' OK and Cancel buttons below. CurrentWiz names the page shown. SetLastPage(True) marks the
''' last page: OK then finishes the wizard.
''' </summary>
Public Class FormBase
    Inherits Form

    Friend CurrentWiz As String = String.Empty
    Friend IsLastPage As Boolean
    Friend HeadingLabel As New Label With {.Location = New Point(12, 20), .AutoSize = True, .Font = New Font(SystemFonts.DefaultFont.FontFamily, 10, FontStyle.Bold)}
    Friend BodyPanel As New Panel
    Friend WithEvents OkButton As New Button With {.Text = "Next >", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}
    Friend CancelDialogButton As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange(New Control() {HeadingLabel, BodyPanel, OkButton, CancelDialogButton})
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        CancelDialogButton.Location = New Point(ClientSize.Width - 87, ClientSize.Height - 37)
        OkButton.Location = New Point(CancelDialogButton.Left - 81, CancelDialogButton.Top)
        MyBase.OnLoad(e)
    End Sub

    Protected Sub SetLastPage(ByVal lastPage As Boolean)
        IsLastPage = lastPage
        OkButton.Text = If(lastPage, "Finish", "Next >")
    End Sub

    ''' <summary>Checks one name box of a page; a failing box is named to the user and focused.</summary>
    Protected Function CheckDomainName(ByVal label As String, ByVal box As TextBoxDomain, ByVal allowBlank As Boolean) As Boolean
        Return box.Validate(label, allowBlank, False)
    End Function
End Class
