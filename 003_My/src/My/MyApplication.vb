' Sets up per-run state at startup: reads an optional instance ID from instance.txt beside the
' executable and derives the shared and per-user data folder paths, adding the ID as a subfolder
' when present. A second launch only brings the running instance forward, and unhandled exceptions
' are shown modally in frmError.
Namespace My
    Partial Class MyApplication
        Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
            ' Setting Cancel does not leave this handler, so the folder setup below still runs
            ' when no arguments are given.
            If e.CommandLine.Count = 0 Then e.Cancel = True

            InstanceID = ""
            Try
                InstanceID = My.Computer.FileSystem.ReadAllText(My.Application.Info.DirectoryPath & "\instance.txt").Trim
            Catch : End Try
            AppDataDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\WelviLix\Simple DNS Plus"
            If InstanceID.Length > 0 Then AppDataDir &= "\" & InstanceID
            UserDataDir = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\WelviLix\Simple DNS Plus"
            If InstanceID.Length > 0 Then UserDataDir &= "\" & InstanceID
            ' Only the user folder is created here; AppDataDir is only built as a path.
            If Not My.Computer.FileSystem.DirectoryExists(UserDataDir) Then My.Computer.FileSystem.CreateDirectory(UserDataDir)
        End Sub

        Private Sub MyApplication_StartupNextInstance(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
            e.BringToForeground = True
        End Sub

        Private Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
            Dim frm As New frmError
            frm.ex = e.Exception
            frm.ShowDialog()
        End Sub
    End Class
End Namespace
