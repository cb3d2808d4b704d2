Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports WelviLix.SimpleDNS

' The management GUI uses the server's options, plug-in and rule classes (ServerConfig, PlugInCollection, DnsRules ...).
<Assembly: Runtime.CompilerServices.InternalsVisibleTo("sdnsgui")>

' The commands of the management GUI (sdnsgui.exe): its tray icon and log view, the options and plug-in settings it
' edits, the facts it asks for (program file, local addresses, plug-in types, certificates) and its licence dialog.
Partial Friend NotInheritable Class Connection

    ''' <summary>The tray icon's state: 0 serving, 1 stopped.</summary>
    Friend Sub SendTrayState()
        SendByteMessage(MsgType.TrayState, If(ServerHost.IsServing, CByte(0), CByte(1)))
    End Sub

    ''' <summary>Tells every tray icon the server's state (after it starts or stops serving).</summary>
    Friend Shared Sub SendTrayStates()
        SyncLock Metrics.Connections
            For Each c In Metrics.Connections.Where(Function(x) x.Flag1).ToList()
                c.SendTrayState()
            Next
        End SyncLock
    End Sub

    <GuiCommand(InMsgType.ConnTray)>
    Private Sub OnConnTray(ByVal data As Byte())
        Flag1 = True
        SendTrayState()
    End Sub

    <GuiCommand(InMsgType.DiscTray)>
    Private Sub OnDiscTray(ByVal data As Byte())
        Flag1 = False
    End Sub

    ''' <summary>A log view opens: it gets the buffered lines (when the options keep them), then every new line.</summary>
    <GuiCommand(InMsgType.ConnLog)>
    Private Sub OnConnLog(ByVal data As Byte())
        Dim bytes As Byte()
        SyncLock DiagnosticLog.LogBuffer
            bytes = DiagnosticLog.PackLines(DiagnosticLog.LogBuffer)
        End SyncLock
        If bytes.Length > 0 Then SendMessage(MsgType.LogLineMulti, bytes)
        Flag2 = True
    End Sub

    <GuiCommand(InMsgType.DiscLog)>
    Private Sub OnDiscLog(ByVal data As Byte())
        Flag2 = False
    End Sub

    ''' <summary>The GUI leaves: the connection ends.</summary>
    <GuiCommand(InMsgType.Disconnect)>
    Private Sub OnDisconnect(ByVal data As Byte())
        Disconnect()
    End Sub

    ''' <summary>Sends a settings text: data(0) is the file type (options or plug-in settings), as JSON.</summary>
    <GuiCommand(InMsgType.GetFile)>
    Private Sub OnGetFile(ByVal data As Byte())
        Select Case CType(data(0), GUIConnection.FileType)
            Case GUIConnection.FileType.MainOptions
                SendMessage(MsgType.Response, ServerHost.Settings.ToJson().EncodeJson(False, 0))
            Case GUIConnection.FileType.PlugInsSettings
                SendMessage(MsgType.Response, ServerHost.Plugins.ToJson().EncodeJson(False, 0))
            Case Else
                SendMessage(MsgType.Response, "")
        End Select
    End Sub

    ''' <summary>
    ''' Takes a settings text (data(0) the file type, then JSON), stores it and applies it: new options restart serving
    ''' with them; new plug-in settings reload the plug-ins.
    ''' </summary>
    <GuiCommand(InMsgType.UploadFile)>
    Private Sub OnUploadFile(ByVal data As Byte())
        Dim text = Encoding.UTF8.GetString(data, 1, data.Length - 1)
        Select Case CType(data(0), GUIConnection.FileType)
            Case GUIConnection.FileType.MainOptions
                Dim cfg = JsonMapX.DeSerialize(Of ServerConfig)(text)
                Dim serving = ServerHost.IsServing
                If serving Then ServerHost.StopServer("Options changed", False)
                ServerHost.Settings = cfg
                cfg.Save()
                ApplyRemoteManagement()
                ServerHost.LogEvent(EventLogEntryType.Information, 11, "Options changed by " & If(UseCipher, "remote ", "") & "GUI", "")
                If serving Then ServerHost.StartServing()
                SendTrayStates()
            Case GUIConnection.FileType.PlugInsSettings
                ServerHost.Plugins = JsonMapX.DeSerialize(Of PlugInCollection)(text)
                ServerHost.Plugins.RegisterConfig()
                PluginManager.RestartPlugins()
                ServerHost.LogEvent(EventLogEntryType.Information, 12, "Plug-in settings changed by GUI", "")
        End Select
    End Sub

    ''' <summary>A licence key (UTF-8) from the GUI's licence dialog: "1" when the server then holds a valid licence, else "0" and why.</summary>
    <GuiCommand(InMsgType.Activate)>
    Private Sub OnActivate(ByVal data As Byte())
        Dim key = Encoding.UTF8.GetString(data).Trim
        If Not LicenseManager.IsWellFormedKey(key) Then
            SendMessage(MsgType.Response, "0The licence key is not valid")
        ElseIf Not LicenseManager.IsKeyActivated(key) Then
            SendMessage(MsgType.Response, "0The licence key could not be activated")
        Else
            LicenseManager.LoadLicense()
            SendMessage(MsgType.Response, If(LicenseManager._licenseState = LicenseState.None OrElse LicenseManager._licenseState = LicenseState.Invalid, "0No valid licence", "1"))
        End If
    End Sub

    ''' <summary>The server program's path (UTF-8).</summary>
    <GuiCommand(InMsgType.GetExeName)>
    Private Sub OnGetExeName(ByVal data As Byte())
        SendMessage(MsgType.Response, Reflection.Assembly.GetEntryAssembly().Location)
    End Sub

    ''' <summary>The SHA-1 hash of the server program, for remote GUIs that cannot read the file.</summary>
    <GuiCommand(InMsgType.GetExeHash)>
    Private Sub OnGetExeHash(ByVal data As Byte())
        SendMessage(MsgType.Response, ServerHost.Sha1Hasher.ComputeHash(IO.File.ReadAllBytes(Reflection.Assembly.GetEntryAssembly().Location)))
    End Sub

    ''' <summary>The computer's addresses: per address its length + 1, the address bytes and the prefix length.</summary>
    <GuiCommand(InMsgType.GetLocalIpInfo)>
    Private Sub OnGetLocalIpInfo(ByVal data As Byte())
        Dim b As New BABuilder
        For Each a In ServerConfig.GetLocalAddresses(False)
            Dim ip = a.Address.GetBytes
            b.Append(CByte(ip.Length + 1))
            b.Append(ip)
            b.Append(a.PrefixLength)
        Next
        SendMessage(MsgType.Response, b.ToBytes)
    End Sub

    ''' <summary>The plug-in types in the plugins folder: a JSON array of {tp: type name, fn: file name}.</summary>
    <GuiCommand(InMsgType.GetPlugInTypes)>
    Private Sub OnGetPlugInTypes(ByVal data As Byte())
        Dim arr As New Json.Array
        Dim folder = IO.Path.Combine(IO.Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location), "plugins")
        If IO.Directory.Exists(folder) Then
            For Each f In IO.Directory.GetFiles(folder, "*.dll")
                Try
                    For Each t In Reflection.Assembly.LoadFrom(f).GetExportedTypes()
                        If LookupKinds.ClassifyKind(t) = 0 AndAlso t.GetInterface("IPlugInBase") Is Nothing Then Continue For
                        Dim o As New Json.Object
                        o.Add("tp", t.FullName)
                        o.Add("fn", IO.Path.GetFileName(f))
                        arr.Add(o)
                    Next
                Catch ex As Exception
                End Try
            Next
        End If
        SendMessage(MsgType.Response, arr.EncodeJson(False, 0))
    End Sub

    ''' <summary>The certificates of the server's store: a JSON array of {Name, Thumbprint}.</summary>
    <GuiCommand(InMsgType.GetTLSCerts)>
    Private Sub OnGetTLSCerts(ByVal data As Byte())
        Dim arr As New Json.Array
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        Try
            store.Open(OpenFlags.ReadOnly)
            For Each c In store.Certificates
                Dim o As New Json.Object
                o.Add("Name", c.GetNameInfo(X509NameType.SimpleName, False))
                o.Add("Thumbprint", c.Thumbprint)
                arr.Add(o)
            Next
        Finally
            store.Close()
        End Try
        SendMessage(MsgType.Response, arr.EncodeJson(False, 0))
    End Sub

    ''' <summary>
    ''' A certificate for host:port ({Domain, HostingCompany: thumbprint}); answers {OK, Msg}. The certificate must be in
    ''' the server's store and valid for the host name.
    ''' </summary>
    <GuiCommand(InMsgType.BindSSLCert)>
    Private Sub OnBindSSLCert(ByVal data As Byte())
        Dim i = 0
        Dim req = CType(Json.Parse(Encoding.UTF8.GetString(data), i), Json.Object)
        Dim host = req.GetString("Domain").Split(":"c)(0)
        Dim reply As New Json.Object
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        Try
            store.Open(OpenFlags.ReadOnly)
            Dim found = store.Certificates.Find(X509FindType.FindByThumbprint, req.GetString("HostingCompany"), False)
            If found.Count = 0 Then
                reply.Add("OK", False)
                reply.Add("Msg", "The certificate is not in the server's certificate store")
            ElseIf Not String.Equals(found(0).GetNameInfo(X509NameType.DnsName, False), host, StringComparison.OrdinalIgnoreCase) Then
                reply.Add("OK", False)
                reply.Add("Msg", "The certificate is for " & found(0).GetNameInfo(X509NameType.DnsName, False) & ", not " & host)
            Else
                reply.Add("OK", True)
                reply.Add("Msg", found(0).Subject & " for " & req.GetString("Domain"))
            End If
        Finally
            store.Close()
        End Try
        SendMessage(MsgType.Response, reply.EncodeJson(False, 0))
    End Sub

End Class
