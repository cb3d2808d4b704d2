Imports WelviLix.SimpleDNS

''' <summary>
''' A box showing an IP address list (IPACL text: "*" all, "!" none, else addresses, ranges and subnets) with a button
''' that edits it one entry per line; an entry that does not parse is refused.
''' </summary>
Public NotInheritable Class RecordSelector
    Inherits UserControl

    ''' <summary>
    ''' GroupStyle turns Bordered into a standard group box frame and zone into a flat one.
    ''' </summary>
    Public Enum GroupBoxStyle
        Bordered
        zone
    End Enum

    ''' <summary>
    ''' The constructor places the label, the read-only text box and the button inside this box at
    ''' fixed pixel positions, and the box fills the control.
    ''' </summary>
    Private ReadOnly Box As New GroupBox With {.Dock = DockStyle.Fill}
    Private ReadOnly ListLabel As New Label With {.Location = New Point(8, 18), .AutoSize = True}
    Private ReadOnly ListText As New TextBox With {.Location = New Point(8, 36), .Width = 250, .ReadOnly = True}
    Private WithEvents EditButton As New Button With {.Location = New Point(264, 34), .Size = New Size(75, 23), .Text = "Edit..."}
    Private ReadOnly Tip As New ToolTip

    ''' <summary>
    ''' SetValue is the only code that replaces this list, both when the caller sets it and after an
    ''' edit is accepted, so GetValue returns whatever was set last.
    ''' </summary>
    Private acl As New IPACL
    Public Filter As GroupBoxStyle
    Public OkText As String = "OK"
    ''' <summary>
    ''' Shown as the hint at the top of the edit dialog, just as OkText labels its OK button.
    ''' </summary>
    Public ResolveText As String = "One address, range (a-b) or subnet (a/n) per line; * for all, ! for none"
    Public HelpText As String = ""

    Public Sub New()
        Box.Controls.AddRange({ListLabel, ListText, EditButton})
        Controls.Add(Box)
    End Sub

    Public Property GroupStyle As GroupBoxStyle
        Get
            ' Any FlatStyle other than Standard reads back as zone, not only the Flat style that
            ' the setter writes.
            Return If(Box.FlatStyle = FlatStyle.Standard, GroupBoxStyle.Bordered, GroupBoxStyle.zone)
        End Get
        Set(ByVal value As GroupBoxStyle)
            Box.FlatStyle = If(value = GroupBoxStyle.Bordered, FlatStyle.Standard, FlatStyle.Flat)
        End Set
    End Property

    Public Sub SetLabelName(ByVal text As String)
        ListLabel.Text = text
    End Sub

    Public Sub SetButtonName(ByVal text As String)
        EditButton.Text = text
    End Sub

    Public Sub SetToolTipName(ByVal text As String)
        Tip.SetToolTip(ListText, text)
    End Sub

    ''' <summary>
    ''' The read-only box shows the list's ToString text, and the edit dialog starts from that text,
    ''' so the two must stay in step.
    ''' </summary>
    Friend Sub SetValue(ByVal acl As IPACL)
        Me.acl = acl
        ListText.Text = acl.ToString
    End Sub

    ''' <summary>The list as set, or as edited.</summary>
    Friend Function GetValue() As IPACL
        Return acl
    End Function

    Private Sub EditButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EditButton.Click
        ' A new dialog is built on each click and disposed when the Using block ends.
        Using dlg As New Form With {.Text = ListLabel.Text, .ClientSize = New Size(320, 260), .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent, .MinimizeBox = False, .MaximizeBox = False}
            Dim hint As New Label With {.Text = ResolveText, .Location = New Point(8, 8), .Size = New Size(304, 30)}
            Dim lines As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Vertical, .Location = New Point(8, 40), .Size = New Size(304, 180), .Text = ListText.Text.Replace(" ", vbCrLf)}
            Dim ok As New Button With {.Text = OkText, .Location = New Point(156, 228), .Size = New Size(75, 23)}
            Dim cancel As New Button With {.Text = "Cancel", .Location = New Point(237, 228), .Size = New Size(75, 23), .DialogResult = DialogResult.Cancel}
            dlg.Controls.AddRange({hint, lines, ok, cancel})
            dlg.CancelButton = cancel
            ' Trims each line and lets empty lines, "*" and "!" pass. Any other line must parse as
            ' an IPRange. On the first line that fails, an error is shown and the handler returns
            ' without setting DialogResult, so the dialog stays open for correction.
            AddHandler ok.Click, Sub()
                                     For Each s In lines.Lines
                                         Dim r As IPRange = Nothing
                                         s = s.Trim
                                         If s.Length > 0 AndAlso s <> "*" AndAlso s <> "!" AndAlso Not IPRange.TryParse(s, r) Then
                                             MessageBox.Show("Invalid IP address, range or subnet: " & s, dlg.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                             Exit Sub
                                         End If
                                     Next
                                     dlg.DialogResult = DialogResult.OK
                                 End Sub
            ' The lines are joined with spaces back into list text for IPACL.FromString. Cancel or
            ' closing the window leaves the stored list and the shown text unchanged.
            If dlg.ShowDialog(Me) = DialogResult.OK Then SetValue(IPACL.FromString(String.Join(" ", lines.Lines)))
        End Using
    End Sub
End Class
