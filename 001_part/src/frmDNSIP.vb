''' <summary>
''' Asks for one DNS server address. OK closes only with an IPv4 address in txtIP; the caller
''' checks for duplicates in its FormClosing handler.
''' </summary>
Public Class frmDNSIP
    Inherits Form

    ''' <summary>
    ''' The caller sets this before showing the form; OnLoad reads it to choose the title.
    ''' </summary>
    Friend NewItem As Boolean
    Friend txtIP As New TextBox With {.Bounds = New Rectangle(140, 12, 110, 20), .MaxLength = 15}
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Bounds = New Rectangle(94, 44, 75, 23)}
    ''' <summary>
    ''' Cancel closes the dialog through its DialogResult. OK has no DialogResult, so btnOK_Click
    ''' decides whether the dialog closes.
    ''' </summary>
    Friend btnCancel As New Button With {.Text = "Cancel", .Bounds = New Rectangle(175, 44, 75, 23), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Controls.AddRange({New Label With {.Text = "DNS server IP address:", .AutoSize = True, .Location = New Point(12, 15)}, txtIP, btnOK, btnCancel})
        ClientSize = New Size(262, 79)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ' With AcceptButton set, pressing Enter also goes through btnOK_Click's check.
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        Text = If(NewItem, "Add DNS Server", "Edit DNS Server")
        MyBase.OnLoad(e)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim ip As SdnsIPv4 = Nothing
        ' Only the trimmed text is parsed, and txtIP keeps whatever was typed. The caller reads
        ' the address from txtIP.
        If Not SdnsIPv4.TryParse(txtIP.Text.Trim, ip) Then
            MessageBox.Show("IP address is invalid", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtIP.Focus()
            Exit Sub
        End If
        ' Setting DialogResult closes the modal form. The caller's FormClosing handler can still
        ' cancel that close.
        DialogResult = DialogResult.OK
    End Sub
End Class
