''' <summary>
''' Edits one static route: destination network, mask and router. Adding stays True until
''' LoadData gives an existing route; the caller checks duplicates and the router's subnet when it
''' closes.
''' </summary>
Public Class frmRoute
    Inherits Form

    Friend Adding As Boolean = True
    Friend txtDest As New TextBox With {.Bounds = New Rectangle(130, 12, 110, 20), .MaxLength = 15}
    Friend cmbMask As New ComboBox With {.Bounds = New Rectangle(130, 39, 160, 21), .DropDownStyle = ComboBoxStyle.DropDownList}
    Friend txtRouter As New TextBox With {.Bounds = New Rectangle(130, 67, 110, 20), .MaxLength = 15}
    ''' <summary>
    ''' btnOK has no DialogResult of its own, so the dialog closes only when btnOK_Click sets one
    ''' after validation; WithEvents lets that handler attach.
    ''' </summary>
    Friend WithEvents btnOK As New Button With {.Text = "OK", .Bounds = New Rectangle(134, 100, 75, 23)}
    ''' <summary>
    ''' Cancel closes the dialog directly through its DialogResult, without any checks.
    ''' </summary>
    Friend btnCancel As New Button With {.Text = "Cancel", .Bounds = New Rectangle(215, 100, 75, 23), .DialogResult = DialogResult.Cancel}

    Public Sub New()
        Controls.AddRange({New Label With {.Text = "Destination:", .AutoSize = True, .Location = New Point(12, 15)}, txtDest,
                           New Label With {.Text = "Subnet mask:", .AutoSize = True, .Location = New Point(12, 42)}, cmbMask,
                           New Label With {.Text = "Router IP address:", .AutoSize = True, .Location = New Point(12, 70)}, txtRouter,
                           btnOK, btnCancel})
        ' The item index is the mask size, shown as in the routes list.
        For m As Byte = 0 To 32
            cmbMask.Items.Add(IPFromMaskSize(m).ToString & " (/" & m & ")")
        Next
        ' New routes start at /24, which is 255.255.255.0.
        cmbMask.SelectedIndex = 24
        Text = "Static Route"
        ClientSize = New Size(302, 135)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    Friend Sub LoadData(rt As dhcpRoute)
        Adding = False
        txtDest.Text = rt.DestFirstIP.ToString
        ' MaskSize must be 0 to 32, the index range of the items added in New.
        cmbMask.SelectedIndex = rt.MaskSize
        txtRouter.Text = rt.Router.ToString
    End Sub

    ''' <summary>
    ''' Uses Parse rather than TryParse, so it relies on btnOK_Click having accepted both addresses;
    ''' the selected index becomes MaskSize, so index 24 gives /24.
    ''' </summary>
    Friend Function SaveData() As dhcpRoute
        Return New dhcpRoute With {.DestFirstIP = SdnsIPv4.Parse(txtDest.Text.Trim), .MaskSize = CByte(cmbMask.SelectedIndex),
                                   .Router = SdnsIPv4.Parse(txtRouter.Text.Trim)}
    End Function

    ''' <summary>
    ''' Only checks that both addresses parse; ip is a throwaway, and each failure keeps the dialog
    ''' open with focus on the bad field.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Dim ip As SdnsIPv4 = Nothing
        If Not SdnsIPv4.TryParse(txtDest.Text.Trim, ip) Then
            MessageBox.Show("Destination IP address is invalid", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtDest.Focus()
            Exit Sub
        End If
        If Not SdnsIPv4.TryParse(txtRouter.Text.Trim, ip) Then
            MessageBox.Show("Router IP address is invalid", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            txtRouter.Focus()
            Exit Sub
        End If
        ' Setting DialogResult on a modal form closes it and returns OK to the caller.
        DialogResult = DialogResult.OK
    End Sub
End Class
