Imports WelviLix.SimpleDNS.Plugin
Imports WelviLix.SimpleDNS.Plugin.OptionsUI

''' <summary>
''' Starts the management GUI, connects it to a local or remote server through HostServices, and
''' holds the shared state that the program's forms read. Main chooses local or remote mode from the
''' arguments and files present. In local mode it also checks that the service is running and that
''' only one GUI exists per instance name, then calls StartApplication. StartApplication fetches the
''' options and plugin catalog, checks the server executable's signature, handles login, shows the
''' main window or tray icon and runs the message loop. ShutdownApp closes the connection and
''' window, then a background thread waits for any error dialog before posting Application.Exit.
''' </summary>
Module AppStartup

    ''' <summary>
    ''' Pairs a plugin type name with its assembly file name, as read from the server by
    ''' LoadPluginEntries; ToString returns only FileName, so anything that displays an entry shows
    ''' its file name.
    ''' </summary>
    Friend Class PluginEntry
        Public TypeName As String
        Public FileName As String
        Public Overrides Function ToString() As String
            Return FileName
        End Function
    End Class


    ''' <summary>
    ''' Starts as defaults and is replaced wholesale by the options deserialized in
    ''' StartApplication, so references taken before that point keep the old object.
    ''' </summary>
    Friend ServerOptions As New ServerSettings
    ''' <summary>
    ''' Stays Nothing until LoadAllowedSubnets runs; GetAllowedSubnets reads it, so that call must
    ''' come first.
    ''' </summary>
    Friend AllowedSubnets As List(Of ServerSettings.LocalAddress)
    Friend PluginEntries As List(Of PluginEntry)

    Friend LogView As LogViewer.LogViewForm
    Friend RemoteSession As HostServices
    Friend MainWindow As LxGhZ5hwgWZFUyYdItD.MainForm

    ''' <summary>
    ''' Filled by LoadViewPlugins with only the catalog entries whose plugin object implements
    ''' IViewUI.
    ''' </summary>
    Friend ViewPlugins As List(Of PluginSettings)
    Friend TrayControllerInstance As MainTrayControl
    Friend StartTime As Date = Now

    Friend ShuttingDown As Boolean
    ''' <summary>
    ''' Plugin assemblies must resolve to a path inside this folder; ResolvePluginFile rejects any
    ''' other path.
    ''' </summary>
    Friend PluginsPath As String = My.Application.Info.DirectoryPath & "\plugins"

    ''' <summary>
    ''' Replaced by the server's catalog in StartApplication; LoadViewPlugins iterates its
    ''' Instances, so it must run after that.
    ''' </summary>
    Friend PluginCatalogInstance As New PlugInCollection
    Friend Enabled As Boolean = True

    Friend LoginForm As zJUnp8LCr1mfBytv8dO.LoginDialog

    ''' <summary>
    ''' One shared hasher, used in StartApplication to hash the server executable when running
    ''' locally.
    ''' </summary>
    Friend Sha1Hasher As New Security.Cryptography.SHA1Managed
    Friend IsActive As Boolean = True

    '''<summary>Instance identifier</summary>
    Friend InstanceName As String
    '''<summary>Path for server data files (for specific instance)</summary>
    Friend CommonDataPath As String
    Friend UserDataPath As String

    ''' <summary>
    ''' UseDefault means the registry has not been read yet; after the first read GetAutoUpdateCheck
    ''' answers from this cache.
    ''' </summary>
    Private autoUpdateCheckState As TriState = TriState.UseDefault

    ''' <summary>
    ''' Reads the flag under the CurrentUser software key, with an extra subkey named after
    ''' InstanceName when one is set. A missing key or value counts as enabled, a stored 0 disables
    ''' it and any other number enables it. Example: a stored 0 caches False, and later calls return
    ''' False without touching the registry.
    ''' </summary>
    Public Function GetAutoUpdateCheck() As Boolean
        If autoUpdateCheckState = TriState.UseDefault Then
            Dim k As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("SOFTWARE\Contoso\Simple DNS Plus" & If(String.IsNullOrEmpty(InstanceName), "", "\" & InstanceName))
            If k Is Nothing Then
                autoUpdateCheckState = TriState.True
                Return True
            Else
                Dim o As Object = k.GetValue("AutoUpdateCheck")
                k.Close()
                If o Is Nothing Then
                    autoUpdateCheckState = TriState.True
                    Return True
                Else
                    autoUpdateCheckState = If(CInt(o) = 0, TriState.False, TriState.True)
                End If
            End If
        End If
        Return autoUpdateCheckState = TriState.True
    End Function

    ''' <summary>
    ''' CreateSubKey opens or creates the key, so this also works on first use; the value is written
    ''' as a DWORD 1 or 0 to match what GetAutoUpdateCheck reads, and the cache is updated so the
    ''' next read skips the registry.
    ''' </summary>
    Public Sub SetAutoUpdateCheck(ByVal value As Boolean)
        Dim k As Microsoft.Win32.RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("SOFTWARE\Contoso\Simple DNS Plus" & If(String.IsNullOrEmpty(InstanceName), "", "\" & InstanceName))
        k.SetValue("AutoUpdateCheck", If(value, 1, 0), Microsoft.Win32.RegistryValueKind.DWord)
        k.Close()
        autoUpdateCheckState = If(value, TriState.True, TriState.False)
    End Sub

    Friend Sub ShutdownApp()
        ' A second call while shutdown is in progress returns at once, so the close steps run only
        ' once.
        If ShuttingDown Then Exit Sub
        ShuttingDown = True
        ' Errors in these close steps are swallowed so that the exit thread below still starts.
        Try
            If TrayControllerInstance IsNot Nothing Then
                TrayControllerInstance.HideTrayIcon()
            End If
            MU44XiFauZnolB3t5rC.HostServices.Close()
            ' Invoke runs Close on the window's own thread, because ShutdownApp is not bound to
            ' that thread.
            If MainWindow IsNot Nothing Then MainWindow.Invoke(New Action(AddressOf MainWindow.Close))
        Catch
        End Try
        ' The exit happens on a separate thread, so this method returns without blocking while an
        ' error dialog stays open.
        Dim exitThread As New Threading.Thread(AddressOf WaitAndExit)
        exitThread.Start()
    End Sub

    Private Sub WaitAndExit()
        ' Polls every half second while the error form is open, so a pending error message is not
        ' cut off by Application.Exit.
        While frmError.frmErrorShowing
            Threading.Thread.Sleep(500)
        End While
        ' The exit runs on the GUI's thread: Mono hangs closing an open dialog for a call from this one.
        Try
            ' If posting fails, End terminates the process at once.
            ui.Post(Sub(state) Application.Exit(), Nothing)
        Catch
            End
        End Try
    End Sub

    ''' <summary>
    ''' Set at the very end of StartApplication; until then ActivateMainWindow does nothing, so
    ''' activation requests during startup are ignored.
    ''' </summary>
    Private startupComplete As Boolean = False
    ''' <summary>
    ''' Handed to the single-instance guard in Main as its callback. Creates the main window if none
    ''' exists, as after a tray start; otherwise it restores a minimized window to its saved state
    ''' and brings it to the front.
    ''' </summary>
    Private Sub ActivateMainWindow()
        If startupComplete = True Then
            If MainWindow Is Nothing Then
                MainWindow = New LxGhZ5hwgWZFUyYdItD.MainForm
                MainWindow.Show()
            Else
                If MainWindow.WindowState = FormWindowState.Minimized Then
                    MainWindow.WindowState = MainWindow.RestoreWindowState
                End If
                If MainWindow IsNot Nothing Then
                    MainWindow.Activate()
                End If
            End If
        End If
    End Sub

    <STAThread()>
    Public Sub Main()
        ' ThrowException lets exceptions on the UI thread reach the AppDomain handler below, so
        ' they also end up in OnUnhandledException.
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.ThrowException)
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnUnhandledException

        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        ' Only the first argument is examined: -tray starts without a main window and -remote
        ' forces remote mode. Remote mode is also chosen when the server executable is not beside
        ' this program.
        Dim trayMode As Boolean = My.Application.CommandLineArgs.Count >= 1 AndAlso My.Application.CommandLineArgs(0) = "-tray"
        MU44XiFauZnolB3t5rC.HostServices.IsRemote = (My.Application.CommandLineArgs.Count > 0 AndAlso My.Application.CommandLineArgs(0) = "-remote") OrElse Not My.Computer.FileSystem.FileExists(My.Application.Info.DirectoryPath & "\sdnsmain.exe")
        Dim errorMessage As String
        If MU44XiFauZnolB3t5rC.HostServices.IsRemote Then
            ' In remote mode a tray start does nothing and Main returns; otherwise the connection
            ' dialog must return OK before startup continues.
            If Not trayMode Then
                UserDataPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Contoso\Simple DNS Plus"
                If Not My.Computer.FileSystem.DirectoryExists(UserDataPath) Then My.Computer.FileSystem.CreateDirectory(UserDataPath)
                If (New frmRemoteConnect).ShowDialog = Windows.Forms.DialogResult.OK Then
                    StartApplication(False)
                Else
                    Exit Sub
                End If
            End If
        Else
            InstanceName = ""
            Try
                ' A missing or unreadable instance file leaves the name empty, meaning the default
                ' instance; trimming keeps a trailing newline out of paths. Example: the name lab
                ' gives data folders ending in \lab and the guard name sdnsgui_lab.
                InstanceName = My.Computer.FileSystem.ReadAllText(My.Application.Info.DirectoryPath & "\instance.txt").Trim
            Catch
            End Try

            CommonDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Contoso\Simple DNS Plus"
            If InstanceName.Length > 0 Then
                CommonDataPath &= "\" & InstanceName
            End If

            UserDataPath = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) & "\Contoso\Simple DNS Plus"
            If InstanceName.Length > 0 Then
                UserDataPath &= "\" & InstanceName
            End If
            If Not My.Computer.FileSystem.DirectoryExists(UserDataPath) Then My.Computer.FileSystem.CreateDirectory(UserDataPath)
            ' End Using disposes the guard only after StartApplication returns from
            ' Application.Run, so the guard covers the whole session; instances with different
            ' names get separate guards.
            Using singleInstChk As New WAaCbNJVmiIwcRymVeG.SingleInstanceGuard("sdnsgui" & If(InstanceName.Length > 0, "_" & InstanceName, ""), AddressOf ActivateMainWindow)
                If Not singleInstChk.IsFirstInstance Then Exit Sub

                ' The service is checked before connecting because the connection goes to the
                ' local machine on the loopback address.
                If Not EnsureServiceRunning(trayMode) Then Exit Sub

                ' On failure errorMessage is shown and Main returns without any window.
                If Not MU44XiFauZnolB3t5rC.HostServices.Connect(Net.IPAddress.Loopback, hBStTT0t7gkx1O6DlYT.HostMessageType.GetDefaultPort(), errorMessage) Then
                    ShowError(errorMessage)
                    Exit Sub
                Else
                    StartApplication(trayMode)
                End If
            End Using
        End If
    End Sub

    Private Sub StartApplication(trayMode As Boolean)
        ' ListenToServer is called before the first request; the requests then follow in this
        ' order: options, plugin catalog, executable data.
        ListenToServer()
        ServerOptions = JsonMapX.DeSerialize(Of ServerSettings)(MU44XiFauZnolB3t5rC.HostServices.Request(hBStTT0t7gkx1O6DlYT.HostMessageType.RequestKind.GetOptions, ""))

        ' A tray start with the tray icon disabled in the server options closes the connection and
        ' ends without any UI.
        If trayMode AndAlso Not ServerOptions.TrayBarEnabled Then
            MU44XiFauZnolB3t5rC.HostServices.Close()
            Exit Sub
        End If

        PluginCatalogInstance = JsonMapX.DeSerialize(Of PlugInCollection)(MU44XiFauZnolB3t5rC.HostServices.Request(hBStTT0t7gkx1O6DlYT.HostMessageType.RequestKind.GetPluginCatalog, ""))

        ' The executable's hash is checked against a fixed RSA public key and the signature in
        ' BinaryData.StaticBytes. Remotely the server supplies the hash; locally the server sends
        ' the executable path as UTF-8 and the file is hashed here. A failed check sends a
        ' Disconnect command.
        Dim rsaVerify As New Security.Cryptography.RSACryptoServiceProvider
        rsaVerify.ImportCspBlob(Convert.FromBase64String("BgIAAACkAABSU0ExAAIAAAEAAQCn1qsYha9BWPQW/Fzkcje1Xdxfn3mUdzer4UfwGEDUj8uUZ1eEY8rfgVk6WuUYpGKLAw7BkSvKJI1cSF2eFF/P"))
        Dim fileHash As Byte()
        If MU44XiFauZnolB3t5rC.HostServices.IsRemote Then
            fileHash = MU44XiFauZnolB3t5rC.HostServices.GetBytes(hBStTT0t7gkx1O6DlYT.HostMessageType.DataKind.ServerExeHash)
        Else
            Dim exePathBytes = MU44XiFauZnolB3t5rC.HostServices.GetBytes(hBStTT0t7gkx1O6DlYT.HostMessageType.DataKind.ServerExePath)
            fileHash = Sha1Hasher.ComputeHash(My.Computer.FileSystem.ReadAllBytes(System.Text.Encoding.UTF8.GetString(exePathBytes)))
        End If
        If Not rsaVerify.VerifyData(fileHash, "SHA1", BinaryData.StaticBytes.Signature) Then
            MU44XiFauZnolB3t5rC.HostServices.SendCommand(hBStTT0t7gkx1O6DlYT.HostMessageType.DataKind.Disconnect)
        End If

        LoadViewPlugins()

        ' Login is shown only when HostServices.Mode is None, LoginRequired or
        ' PasswordChangeRequired; cancelling sends Disconnect and ends startup before any window
        ' or message loop exists.
        Select Case MU44XiFauZnolB3t5rC.HostServices.Mode
            Case OeNjD6JU36sQaWb1GKa.ConnectionMode.None, OeNjD6JU36sQaWb1GKa.ConnectionMode.LoginRequired, OeNjD6JU36sQaWb1GKa.ConnectionMode.PasswordChangeRequired
                LoginForm = New zJUnp8LCr1mfBytv8dO.LoginDialog
                LoginForm.StartPosition = FormStartPosition.CenterScreen
                LoginForm.ShowInTaskbar = True
                If LoginForm.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                    MU44XiFauZnolB3t5rC.HostServices.SendCommand(hBStTT0t7gkx1O6DlYT.HostMessageType.DataKind.Disconnect)
                    Exit Sub
                End If
            Case Else
        End Select

        ' Setting TopMost, pumping messages once and clearing it again brings the new window in
        ' front of other applications without keeping it on top.
        If MU44XiFauZnolB3t5rC.HostServices.IsRemote OrElse Not trayMode Then
            MainWindow = New LxGhZ5hwgWZFUyYdItD.MainForm
            MainWindow.Show()
            MainWindow.TopMost = True
            Application.DoEvents()
            MainWindow.TopMost = False
        End If


        ' The tray icon appears only for local sessions, and only when the server options enable
        ' it.
        If Not MU44XiFauZnolB3t5rC.HostServices.IsRemote Then
            If ServerOptions.TrayBarEnabled Then
                TrayControllerInstance = New MainTrayControl
            End If
        End If

        startupComplete = True

        ' Runs the message loop with no main form, so closing the window does not end the process;
        ' it ends through the Application.Exit posted by WaitAndExit.
        Application.Run()
    End Sub

    ''' <summary>
    ''' Returns True only when this instance's service reaches Running. Tray starts stay silent when
    ''' the service status cannot be read and never start a stopped service; they also wait up to
    ''' three minutes, instead of 15 seconds, for a pending start.
    ''' </summary>
    Public Function EnsureServiceRunning(trayMode As Boolean) As Boolean
        Dim serviceName = "sdnsplus" & If(InstanceName.Length > 0, "_" & InstanceName, "")
        Dim waitTime = If(trayMode, New TimeSpan(0, 3, 0), New TimeSpan(0, 0, 15))

        Dim svc As ServiceController
        Dim status As ServiceProcess.ServiceControllerStatus
        Try
            svc = New ServiceController(serviceName)
            status = svc.Status
        Catch ex As Exception
            If Not trayMode Then ShowError("Error connecting to the Simple DNS Plus service (" & serviceName & "):" & vbNewLine & vbNewLine & ex.Message)
            Return False
        End Try

        ' Statuses other than Running, StartPending and Stopped, such as paused or stopping,
        ' return False without a message.
        Select Case status
            Case ServiceProcess.ServiceControllerStatus.Running
                Return True
            Case ServiceProcess.ServiceControllerStatus.StartPending
                Try
                    svc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, waitTime)
                Catch ex As Exception
                    If Not trayMode Then ShowError("Timeout waiting for the Simple DNS Plus service (" & serviceName & ") to start.")
                    Return False
                End Try
            Case ServiceProcess.ServiceControllerStatus.Stopped
                If trayMode Then Return False
                ' The -startsvc argument skips the confirmation; with any other first argument, or
                ' none, the user is asked first and No returns False.
                If My.Application.CommandLineArgs.Count = 0 OrElse My.Application.CommandLineArgs(0) <> "-startsvc" Then
                    If MessageBox.Show("The Simple DNS Plus service is not running." & vbNewLine & vbNewLine & "Start it now?", My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                        Return False
                    End If
                End If
                'start svc via runas if vista and later
                If Environment.OSVersion.Version.Major >= 6 Then
                    ' Runs the helper executable with the -ss argument and the runas verb, which
                    ' asks for elevation; a refused prompt makes Process.Start throw, and the
                    ' error is reported. Any non-zero exit code counts as failure.
                    Dim sui = New ProcessStartInfo
                    sui.UseShellExecute = True
                    sui.FileName = IO.Path.Combine(My.Application.Info.DirectoryPath, "sdnsplus.exe")
                    sui.Arguments = "-ss"
                    sui.Verb = "runas"
                    sui.WindowStyle = ProcessWindowStyle.Minimized
                    Dim prc As Process
                    Try
                        prc = Process.Start(sui)
                    Catch ex As Exception
                        ShowError("Could not start the Simple DNS Plus service (" & serviceName & ")" & vbNewLine & vbNewLine & "Error running sdnsplus.exe: " & ex.Message)
                        Return False
                    End Try

                    prc.WaitForExit()

                    If prc.ExitCode <> 0 Then
                        ShowError("Could not start the Simple DNS Plus service (" & serviceName & ")" & vbNewLine & vbNewLine & "Unknown error")
                        Return False
                    End If
                Else
                    Try
                        ' Older systems start the service directly; the inner exception's message
                        ' is shown whenever one is present.
                        svc.Start()
                    Catch ex As Exception
                        If ex.InnerException IsNot Nothing Then
                            ShowError("Could not start the Simple DNS Plus service (" & serviceName & "):" & vbNewLine & vbNewLine & ex.InnerException.Message)
                        Else
                            ShowError("Could not start the Simple DNS Plus service (" & serviceName & "):" & vbNewLine & vbNewLine & ex.Message)
                        End If
                        Return False
                    End Try
                End If


                Try
                    ' Only a timeout is caught here; other exceptions from the wait go to the
                    ' unhandled-exception handler.
                    svc.WaitForStatus(ServiceProcess.ServiceControllerStatus.Running, waitTime)
                Catch tex As ServiceProcess.TimeoutException
                    ShowError("Timeout waiting for the Simple DNS Plus service (" & serviceName & ") to start.")
                    Return False
                End Try

            Case Else
                Return False
        End Select

        Return True
    End Function

    Private Sub OnUnhandledException(ByVal sender As Object, ByVal e As System.UnhandledExceptionEventArgs)
        Dim frm As New frmError
        ' Thrown objects that are not Exceptions are wrapped, so frmError always receives an
        ' Exception; its message names the object's type and text.
        frm.ex = If(TypeOf e.ExceptionObject Is Exception, CType(e.ExceptionObject, Exception), New Exception("Non-Exception exception object: " & e.ExceptionObject.GetType().ToString & " / " & e.ExceptionObject.ToString))
        frm.ShowDialog()
    End Sub

#Region " General Helpers "

    Friend Sub ShowError(ByVal message As String)
        MessageBox.Show(message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    Friend Sub ShowWarning(ByVal message As String)
        MessageBox.Show(message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Friend Sub ShowInfo(ByVal message As String)
        MessageBox.Show(message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Friend Sub ShowRemoteUnavailable(ByVal caption As String)
        MessageBox.Show("This function is not available during remote management", caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Friend Sub LoadViewPlugins()

        ' The list is rebuilt from scratch on each call, so repeated calls do not duplicate
        ' entries.
        ViewPlugins = New List(Of PluginSettings)

        For Each plugin As PluginSettings In PluginCatalogInstance.Instances
            Try
                Dim plugFile As String = ResolvePluginFile(plugin.Info.FileName)
                If plugFile Is Nothing Then Continue For
                Dim plugAsm As Reflection.Assembly = Reflection.Assembly.LoadFrom(plugFile)
                ' CreateInstance returns Nothing for an unknown type name, which fails the IViewUI
                ' test; load and cast errors are swallowed so that one bad plugin does not stop
                ' the rest.
                Dim plugInstance As IPlugInBase = CType(plugAsm.CreateInstance(plugin.Info.TypeName), IPlugInBase)
                If TypeOf plugInstance Is IViewUI Then
                    ViewPlugins.Add(plugin)
                End If
            Catch
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Both paths go through GetFullPath so that .. segments are resolved before the comparison.
    ''' The base gets exactly one trailing backslash, so a sibling folder such as plugins2 fails the
    ''' prefix test. Example: ..\x.dll resolves to the parent folder and yields Nothing.
    ''' </summary>
    Private Function ResolvePluginFile(ByVal fileName As String) As String
        Dim baseDir As String = IO.Path.GetFullPath(PluginsPath).TrimEnd("\"c, "/"c) & "\"
        Dim fullPath As String = IO.Path.GetFullPath(PluginsPath & "\" & fileName)
        If Not fullPath.StartsWith(baseDir, StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Return fullPath
    End Function

    Friend Sub OpenUrl(ByVal url As String)
        Try
            ' Process.Start hands the address to the shell, which opens it in the default browser;
            ' any failure is shown together with the address.
            Diagnostics.Process.Start(url)
        Catch ex As Exception
            ShowError("Failed to open the following Internet address in your default Internet browser:" & vbNewLine & url & vbNewLine & vbNewLine & "Error: " & ex.Message)
        End Try
    End Sub

    Public Sub ShowHelpTopic(ByVal topic As String)
        ' The page name is the topic with .htm appended, looked up in the help file beside the
        ' program.
        Help.ShowHelp(Nothing, My.Application.Info.DirectoryPath & "\sdnsplus.chm", HelpNavigator.Topic, topic & ".htm")
    End Sub

#End Region

    Friend Function GetAllowedSubnets() As List(Of IPandSubnet)
        Dim result As New List(Of IPandSubnet)
        Dim item As IPandSubnet
        For Each entry As ServerSettings.LocalAddress In AllowedSubnets
            item = New IPandSubnet
            ' Each stored address is converted to an IPAddress and then to SdnsIP; the prefix
            ' length becomes the mask size.
            item.IPAddr = WelviLix.SimpleDNS.SdnsIP.FromIPAddress(entry.Address.ToIPAddress())
            item.SubnetMaskSize = entry.PrefixLength
            result.Add(item)
        Next
        Return result
    End Function

    Public Sub LoadAllowedSubnets()
        ' Each record starts with a byte len, followed by len-1 address bytes and then one
        ' prefix-length byte at index+len. Example: an IPv4 record starts with 5, holds 4 address
        ' bytes with the prefix at index+5, and the next record begins at index+6. An empty buffer
        ' yields an empty list.
        Dim bin = MU44XiFauZnolB3t5rC.HostServices.GetBytes(hBStTT0t7gkx1O6DlYT.HostMessageType.DataKind.AllowedSubnets)

        AllowedSubnets = New List(Of ServerSettings.LocalAddress)
        Dim index = 0
        While index < bin.Length
            Dim len As Integer = bin(index)
            AllowedSubnets.Add(New ServerSettings.LocalAddress() With {.Address = WelviLix.SimpleDNS.SdnsIP.FromBytes(bin, index + 1, len - 1), .PrefixLength = bin(index + len)})
            index += len + 1
        End While
    End Sub

    Public Sub LoadPluginEntries()
        ' The server sends a UTF-8 JSON array of objects whose tp field is the type name and whose
        ' fn field is the file name; each object becomes one entry, in array order.
        Dim bin = MU44XiFauZnolB3t5rC.HostServices.GetBytes(hBStTT0t7gkx1O6DlYT.HostMessageType.DataKind.PluginTypes)
        Dim jsn = System.Text.Encoding.UTF8.GetString(bin)
        Dim i = 0
        Dim arr = CType(WelviLix.SimpleDNS.Json.Parse(jsn, i), WelviLix.SimpleDNS.Json.Array)
        PluginEntries = New List(Of PluginEntry)
        For Each obj As WelviLix.SimpleDNS.Json.Object In arr
            PluginEntries.Add(New PluginEntry() With {
                             .TypeName = obj.GetString("tp"),
                             .FileName = obj.GetString("fn")
                          })
        Next
    End Sub

#Region " Extensions "

    <System.Runtime.CompilerServices.Extension()>
    Public Function CopyRange(Of T)(ByVal source As T(), ByVal start As Integer, ByVal count As Integer) As T()
        ' VB array bounds are upper indexes, so count-1 gives exactly count elements, and a count
        ' of 0 gives an empty array. Array.Copy throws if start plus count runs past the end of
        ' the source.
        Dim result(count - 1) As T
        Array.Copy(source, start, result, 0, count)
        Return result
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Sub ForEachItem(Of TItem)(ByVal items As IEnumerable(Of TItem), ByVal action As Action(Of TItem))
        For Each item As TItem In items
            action(item)
        Next
    End Sub

    <Runtime.CompilerServices.Extension()>
    Public Function JoinToString(ByVal items As System.Collections.IEnumerable) As String
        Dim a As New Text.StringBuilder
        For Each item As Object In items
            If a.Length > 0 Then a.Append(",")
            a.Append(item.ToString)
        Next
        Return a.ToString
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Iterator Function [Select](Of T)(ByVal col As IEnumerable, ByVal f As Func(Of Object, T)) As IEnumerable(Of T)
        For Each o As Object In col
            Yield f(o)
        Next
    End Function

#End Region

End Module
