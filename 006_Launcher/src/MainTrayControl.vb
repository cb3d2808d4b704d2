' Runs the notification-area icon for the manager. The constructor bolds the Show item, sets the
' tooltip from the server name, shows the initial icon and then sends TrayStarted through
' AppInfo.SendCommand. SetIconState picks from three icon pairs and records the choice in
' iconState. The menu items start the stop or run helper programs from the program folder, confirm
' before sending TrayClosed, and open or bring forward the shared AppState.MainWindow.
Imports WelviLix.SimpleDNS.ModuleCommon

Public NotInheritable Class MainTrayControl
    ''' <summary>
    ''' AndAlso binds tighter than OrElse, so this is true for version 5.0 or for major version 4
    ''' with a minor below 90. When true, SetIconState uses the other icon of each pair.
    ''' </summary>
    Private lowRes As Boolean = Environment.OSVersion.Version.Major = 5 AndAlso Environment.OSVersion.Version.Minor = 0 OrElse Environment.OSVersion.Version.Major = 4 AndAlso Environment.OSVersion.Version.Minor < 90
    ''' <summary>
    ''' Starts at 0 before any icon is assigned, so a first SetIconState(0) would return early and
    ''' set no icon. The constructor passes 2 instead.
    ''' </summary>
    Private iconState As Byte

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        ShowMenuItem.Font = New Font(ShowMenuItem.Font, FontStyle.Bold)

        Me.SetTrayText(AppState.ServerOptions.ServerName.ToString(ShowNativeIDNs))

        Me.SetIconState(2)

        AppInfo.SendCommand(Commands.CommandId.TrayStarted)
    End Sub

    Friend Sub HideTrayIcon()
        Me.TrayIcon.Visible = False
    End Sub

#Region " Icon "

    Friend Function GetIconState() As Byte
        Return Me.iconState
    End Function

    Friend Sub SetIconState(ByVal value As Byte)
        If iconState = value Then Exit Sub

        Select Case value
            Case 0
                If lowRes Then
                    Me.TrayIcon.Icon = IconResources.GetIcon4()
                Else
                    Me.TrayIcon.Icon = IconResources.GetIcon3()
                End If
                iconState = 0
            Case 1
                If lowRes Then
                    Me.TrayIcon.Icon = IconResources.GetIcon2()
                Else
                    Me.TrayIcon.Icon = IconResources.GetIcon1()
                End If
                iconState = 1
            ' Any value other than 0 or 1, such as 7, shows this pair and is stored as 2.
            Case Else
                If lowRes Then
                    Me.TrayIcon.Icon = IconResources.GetIcon6()
                Else
                    Me.TrayIcon.Icon = IconResources.GetIcon5()
                End If
                iconState = 2
        End Select
    End Sub

#End Region

#Region " Text "

    Public Function GetTrayText() As String
        Return Me.TrayIcon.Text
    End Function

    Public Sub SetTrayText(ByVal txt As String)
        ' NotifyIcon rejects tooltip text of 64 or more characters, so a longer name is cut to its
        ' first 63.
        Me.TrayIcon.Text = Microsoft.VisualBasic.Left(txt, 63)
    End Sub

#End Region

#Region " ToolStrip Event Handlers "

    Private Sub mnContStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HelpMenuItem.Click
        Try
            System.Diagnostics.Process.Start(IO.Path.Combine(My.Application.Info.DirectoryPath(), "SimpleSvcStop.exe"))
        Catch
            AppState.ShowError("Error starting SimpleSvcStop.exe")
        End Try
    End Sub

    Private Sub mnContStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OpenFolderItem.Click
        Try
            System.Diagnostics.Process.Start(IO.Path.Combine(My.Application.Info.DirectoryPath(), "SimpleSvcRun.exe"))
        Catch
            AppState.ShowError("Error starting SimpleSvcRun.exe")
        End Try

    End Sub

    Private Sub mnContExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnContExit.Click
        ' Button2 makes No the default. Only Yes sends TrayClosed, and the icon is not hidden
        ' here.
        If MessageBox.Show("You can always start this program again from:" + vbCrLf + _
                    "All Programs -> Simple DNS Server -> Start Simple DNS Manager", My.Application.Info.Title, _
                     MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            AppInfo.SendCommand(Commands.CommandId.TrayClosed)
        End If

    End Sub

#End Region

    Private Sub ShowManager() Handles ShowMenuItem.Click, TrayIcon.MouseDoubleClick
        If AppState.MainWindow Is Nothing Then
            AppState.MainWindow = New MainForm
            AppState.MainWindow.Show()
        Else
            If AppState.MainWindow.WindowState = FormWindowState.Minimized Then
                ' A minimized window returns to its saved RestoreWindowState instead of always
                ' Normal.
                AppState.MainWindow.WindowState = AppState.MainWindow.RestoreWindowState
            End If
            If Not AppState.MainWindow Is Nothing Then AppState.MainWindow.Activate()
        End If
    End Sub

End Class
