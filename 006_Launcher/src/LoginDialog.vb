Imports WelviLix.SimpleDNS

''' <summary>
''' Shown at start when the server reports no valid licence (the greeting's licence state): the licence key goes to the
''' server (ToServ.Activate), which answers "1" when it accepts it or "0" and the reason. Only an accepted key closes the
''' dialog with OK; Cancel ends the program.
''' </summary>
Public NotInheritable Class LoginDialog

    Private Sub LoginDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Text = My.Application.Info.Title
        Select Case HostServices.Mode
            Case ConnectionMode.LoginRequired
                StateLabel.Text = "The licence of this server is not valid."
            Case Else
                StateLabel.Text = "This server is not licensed."
        End Select
    End Sub

    Private Sub OkButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OkButton.Click
        If KeyBox.Text.Trim.Length = 0 Then
            ShowWarning("Enter the licence key")
            Exit Sub
        End If
        Dim reply = HostServices.SendAndReceive(GUIConnection.ToServ.Activate, System.Text.Encoding.UTF8.GetBytes(KeyBox.Text.Trim))
        Dim s = If(reply Is Nothing, "0Could not connect to service", System.Text.Encoding.UTF8.GetString(reply))
        If s.StartsWith("1") Then
            DialogResult = DialogResult.OK
        Else
            ShowError("The licence key was not accepted: " & s.Substring(1))
        End If
    End Sub

End Class
