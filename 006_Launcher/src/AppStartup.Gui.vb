Imports System.Threading
Imports WelviLix.SimpleDNS

''' <summary>The members of AppStartup that the forms call (as AppState / AppInfo) and that AppStartup held under no name.</summary>
Partial Module AppStartup

    ''' <summary>A TLS certificate the server can use: Thumbprint is its thumbprint, Name its name.</summary>
    Friend NotInheritable Class ServerEntry
        Friend Thumbprint As String
        Friend Name As String
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Class

    Private ui As SynchronizationContext
    Private trayClosing As Boolean
    Private WithEvents reconnectTimer As New Windows.Forms.Timer With {.Interval = 5000}

    ''' <summary>The server's TLS certificates (ToServ.GetTLSCerts: a JSON array of {Name, Thumbprint}).</summary>
    Friend ReadOnly Property TlsCertificates As List(Of ServerEntry)
        Get
            Dim rv As New List(Of ServerEntry)
            Dim bin = HostServices.SendAndReceive(GUIConnection.ToServ.GetTLSCerts, Nothing)
            If bin Is Nothing Then Return rv
            Dim i = 0
            For Each o As Json.Object In CType(Json.Parse(Text.Encoding.UTF8.GetString(bin), i), Json.Array)
                rv.Add(New ServerEntry With {.Thumbprint = o.GetString("Thumbprint"), .Name = o.GetString("Name")})
            Next
            Return rv
        End Get
    End Property

    Friend Sub SendCommand(ByVal cmd As Commands.CommandId)
        If cmd = Commands.CommandId.TrayClosed Then trayClosing = True
        If Not HostServices.Send(CType(cmd, GUIConnection.ToServ), Nothing) AndAlso trayClosing Then ShutdownApp() ' no session to end: the Exit ends the program here
    End Sub

    ''' <summary>Sends a settings text (JSON) to the server, which stores and applies it.</summary>
    Friend Sub SendCommand(ByVal category As Commands.LogCategory, ByVal json As String, ByVal unused As String)
        HostServices.Upload(CType(category, GUIConnection.FileType), json)
    End Sub

    ''' <summary>Sends a command with a JSON payload and returns the server's reply.</summary>
    Friend Function ExecCommand(ByVal cmd As Commands.CommandId, ByVal json As String) As Byte()
        Return HostServices.SendAndReceive(CType(cmd, GUIConnection.ToServ), Text.Encoding.UTF8.GetBytes(json))
    End Function

    ''' <summary>Routes what the server sends on its own to the log view and the tray icon, on the GUI's thread.</summary>
    Friend Sub ListenToServer()
        If SynchronizationContext.Current Is Nothing Then SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext)
        ui = SynchronizationContext.Current
        AddHandler HostServices.MessageReceived, AddressOf OnServerMessage
        AddHandler HostServices.Disconnected, AddressOf OnServerGone
    End Sub

    ''' <summary>
    ''' The session ended: after the tray icon's Exit the program ends, window included; otherwise the server stopped, which
    ''' the tray icon shows until the server answers again (tried every 5 seconds), when the icon follows it again.
    ''' </summary>
    Private Sub OnServerGone()
        ui.Post(Sub(s)
                    If trayClosing Then
                        ShutdownApp()
                    ElseIf TrayControllerInstance IsNot Nothing AndAlso Not HostServices.IsRemote Then
                        TrayControllerInstance.SetIconState(1)
                        reconnectTimer.Start()
                    End If
                End Sub, Nothing)
    End Sub

    Private Sub reconnectTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles reconnectTimer.Tick
        Dim err As String = Nothing
        If TrayControllerInstance Is Nothing OrElse HostServices.Connect(Net.IPAddress.Loopback, HostMessageType.GetDefaultPort(), err) Then
            reconnectTimer.Stop()
            If TrayControllerInstance IsNot Nothing Then SendCommand(Commands.CommandId.TrayStarted)
            If LogView IsNot Nothing Then SendCommand(Commands.CommandId.ConnLog)
        End If
    End Sub

    Private Sub OnServerMessage(ByVal code As GUIConnection.ToClient, ByVal data As Byte())
        ui.Post(Sub(s)
                    Select Case code
                        Case GUIConnection.ToClient.LogLine
                            If LogView IsNot Nothing Then LogView.AppendMessage(data)
                        Case GUIConnection.ToClient.LogLineMulti
                            If LogView IsNot Nothing Then LogView.AppendPackedMessages(data)
                        Case GUIConnection.ToClient.TrayState
                            If TrayControllerInstance IsNot Nothing AndAlso data.Length > 0 Then TrayControllerInstance.SetIconState(data(0))
                    End Select
                End Sub, Nothing)
    End Sub

End Module
