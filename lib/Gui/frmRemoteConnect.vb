Imports System.Net

''' <summary>
''' Remote management: the server's host, its remote port and the remote password. OK connects the GUI's HostServices
''' (a scrambled session) and closes the dialog only when the server answered.
''' </summary>
Public Class frmRemoteConnect

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        Dim port As Integer
        If txtHost.Text.Trim.Length = 0 Then
            MessageBox.Show("Enter the server's host name or IP address", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        If Not Integer.TryParse(txtPort.Text.Trim, port) OrElse port < 1 OrElse port > 65535 Then
            MessageBox.Show("Enter a port number from 1 to 65535", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        Dim ip As IPAddress = Nothing
        Dim err As String = Nothing
        Cursor = Cursors.WaitCursor
        Try
            If Not IPAddress.TryParse(txtHost.Text.Trim, ip) Then ip = Dns.GetHostAddresses(txtHost.Text.Trim)(0)
            HostServices.IsRemote = True
            If HostServices.Connect(ip, port, err, txtPassword.Text) Then
                DialogResult = DialogResult.OK
                Exit Sub
            End If
        Catch ex As Exception
            err = ex.Message
        Finally
            Cursor = Cursors.Default
        End Try
        MessageBox.Show("Could not connect to " & txtHost.Text.Trim & ":" & port & vbCrLf & vbCrLf & err, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

End Class
