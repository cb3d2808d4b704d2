' Sets up per-instance data folders at startup from an optional instance.txt beside the
' executable, brings the running window forward when the app is launched again, and shows
' unhandled exceptions in an error dialog.
Namespace My
Partial Friend Class MyApplication

    Private Sub MyApplication_Startup(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) Handles Me.Startup
        ' Cleared first so that a missing or unreadable instance.txt leaves an empty ID and the
        ' default folders.
        InstanceID = ""
        Try
            InstanceID = My.Computer.FileSystem.ReadAllText(My.Application.Info.DirectoryPath & "\instance.txt").Trim
        Catch
        End Try
        AppDataDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\WelviLix\Simple DNS Plus"
        ' A non-empty ID adds a subfolder, so ID "A" gives ...\Simple DNS Plus\A and each instance
        ' keeps its data apart.
        If InstanceID.Length > 0 Then AppDataDir = AppDataDir & "\" & InstanceID
        UserDataDir = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\WelviLix\Simple DNS Plus"
        If InstanceID.Length > 0 Then UserDataDir = UserDataDir & "\" & InstanceID
        ' Only the user folder is created here; AppDataDir is just computed.
        If Not My.Computer.FileSystem.DirectoryExists(UserDataDir) Then My.Computer.FileSystem.CreateDirectory(UserDataDir)
    End Sub
    
    Private Sub MyApplication_StartupNextInstance(ByVal sender As Object, ByVal e As Microsoft.VisualBasic.ApplicationServices.StartupNextInstanceEventArgs) Handles Me.StartupNextInstance
        e.BringToForeground = True
    End Sub

    Private Sub MyApplication_UnhandledException(sender As Object, e As Microsoft.VisualBasic.ApplicationServices.UnhandledExceptionEventArgs) Handles Me.UnhandledException
        Dim frm = New frmError
        ' The dialog gets the exception before it is shown modally.
        frm.ex = e.Exception
        frm.ShowDialog()
    End Sub
End Class
End Namespace
