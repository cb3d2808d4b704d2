Imports System.Net.Sockets
Imports System.Threading
Imports WelviLix.SimpleDNS

''' <summary>
''' The server process (sdnsmain.exe): its instance and data folder, settings, listeners and the
''' state every part reads. It runs in the foreground until StopServer (the GUI port's command or
''' Ctrl+C).
''' </summary>
Friend NotInheritable Class ServerHost

    Friend Shared InstanceName As String = ""
    Friend Shared DataDirectory As String
    Friend Shared Settings As ServerConfig
    ''' <summary>The plug-in instances as configured (PluginManager holds the loaded ones).</summary>
    Friend Shared Plugins As New PlugInCollection
    Friend Shared IsServing As Boolean
    Friend Shared StopSource As New CancellationTokenSource
    ''' <summary>Runs the work of the GUI connections and plug-in callbacks one job at a time.</summary>
    Friend Shared ReadOnly UiContext As New OneAtATimeSyncContext
    Friend Shared ReadOnly Sha1Hasher As New Security.Cryptography.SHA1Managed
    Friend Shared ReadOnly LocalhostIP As SdnsIP = SdnsIPv4.Loopback
    ''' <summary>The blocked client addresses.</summary>
    Friend Shared ReadOnly Database As New IpBlockList
    Friend Shared ReadOnly Status As New ServerStatus
    ''' <summary>The addresses and ports DNS is served on (UDP and TCP).</summary>
    Friend Shared ListenEndpoints As New List(Of ListenEndpoint)

    Private Shared ReadOnly Sockets As New List(Of IDisposable)
    Private Shared ReadOnly DohListeners As New List(Of DohListener)
    Private Shared GuiListener As TcpListener
    Private Shared Maintenance As Timer
    Private Shared ReadOnly Finished As New ManualResetEvent(False)
    Private Shared TcpCount As Integer

    Friend NotInheritable Class ListenEndpoint
        Friend Address As SdnsIP
        Friend Port As Integer
    End Class

    ''' <summary>
    ''' sdnsmain.exe [-data folder]: the data folder defaults to the one the other programs of the
    ''' instance use (see GetDataDirectory).
    ''' </summary>
    Public Shared Function Main(ByVal args As String()) As Integer
        DataDirectory = GetDataDirectory()
        Dim i = Array.FindIndex(args, Function(a) a.ToLowerInvariant() = "-data")
        If i >= 0 AndAlso i + 1 < args.Length Then DataDirectory = IO.Path.GetFullPath(args(i + 1))
        DiagnosticLog.ConsoleOutput = True
        AddHandler Console.CancelKeyPress, Sub(s, e)
                                                e.Cancel = True
                                                StopServer("Stopped", True)
                                            End Sub
        Start()
        Finished.WaitOne()
        Return 0
    End Function

    ''' <summary>
    ''' The instance named in instance.txt beside the program, and its data folder:
    ''' CommonApplicationData\WelviLix\ and the product folder, then the instance, as the other parts compute it.
    ''' </summary>
    Friend Shared Function GetDataDirectory() As String
        InstanceName = GUIConnection.InstanceID
        Dim dir = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "WelviLix", "Simple DNS Plus")
        Return If(InstanceName.Length > 0, IO.Path.Combine(dir, InstanceName), dir)
    End Function

    ''' <summary>Opens the data, loads settings, licence, zones and plug-ins, and starts serving.</summary>
    Friend Shared Sub Start()
        Finished.Reset()
        IO.Directory.CreateDirectory(IO.Path.Combine(DataDirectory, "ZoneFiles"))
        Global.Database.Open(IO.Path.Combine(DataDirectory, Global.Database.FileName))
        Settings = LoadSettings()
        Plugins = PlugInCollection.Load(Global.Database.GetText("plugins"))
        LicenseManager.LoadLicense()
        ZoneManager.LoadZones()
        ZoneManager.Initialize()
        PluginManager.LoadPlugins()
        DnsStatistics.OpenCounters()
        StartServing()
        StartGuiPort()
        Connection.ApplyRemoteManagement()
        ZoneApi.StartListener()
        Maintenance = New Timer(Sub(state) UiContext.Post(AddressOf RunMaintenance, Nothing), Nothing, 1000, 1000)
    End Sub

    ''' <summary>The zones' refresh schedule, each second on the UI context.</summary>
    Private Shared Sub RunMaintenance(ByVal state As Object)
        Try
            ZoneManager.RunMaintenance()
        Catch ex As Exception
            LogEvent(EventLogEntryType.Error, 108, "Error in zone maintenance: " & ex.Message, BuildExceptionReport(ex))
        End Try
    End Sub

    ''' <summary>
    ''' The options row of the database: JSON (keys left out keep their defaults) or, from older
    ''' versions, XML. Without one the defaults are saved.
    ''' </summary>
    Private Shared Function LoadSettings() As ServerConfig
        Dim text = Global.Database.GetText("options")
        If text IsNot Nothing AndAlso text.TrimStart().StartsWith("<") Then Return ServerConfig.Load()
        Dim cfg As New ServerConfig
        cfg.ResetDefaults()
        If text Is Nothing Then
            Settings = cfg
            cfg.Save()
            Return cfg
        End If
        Dim merged = cfg.ToJson()
        For Each kv In DirectCast(Json.Parse(text, 0), Json.Object).Members
            merged.Members(kv.Key) = kv.Value
        Next
        Return JsonMapX.DeSerialize(Of ServerConfig)(merged)
    End Function

    ''' <summary>Opens the DNS listeners of the settings and starts the plug-ins.</summary>
    Friend Shared Sub StartServing()
        StopSource = New CancellationTokenSource
        ListenEndpoints = New List(Of ListenEndpoint)
        IsServing = True
        For Each ep In Settings.ListenEndpoints
            Select Case ep.Kind
                Case DnsEndpoint.EndpointType.DNS
                    Dim addresses = If(ep.IsAnyAddress, New SdnsIP() {SdnsIPv4.Any, SdnsIPv6.Any}, New SdnsIP() {ep.Address})
                    For Each a In addresses
                        Try
                            StartDnsListeners(a, ep.Port)
                            ListenEndpoints.Add(New ListenEndpoint With {.Address = a, .Port = ep.Port})
                            LogEvent(EventLogEntryType.Information, 1, "Listening for DNS requests on " & a.ToString() & " port " & ep.Port, "")
                        Catch ex As SocketException
                            LogEvent(EventLogEntryType.Error, 101, "Could not listen on " & a.ToString() & " port " & ep.Port & ": " & ex.Message, "")
                        End Try
                    Next
                Case DnsEndpoint.EndpointType.DoH
                    Dim doh As New DohListener With {.Options = ep}
                    Dim err As String = Nothing
                    If doh.TryStart(err) Then DohListeners.Add(doh) Else LogEvent(EventLogEntryType.Error, 102, "Could not start DoH listener " & ep.ToString() & ": " & err, "")
                Case DnsEndpoint.EndpointType.DoT
                    DotListener.Start(ep)
            End Select
        Next
        DnsStatistics.ClockSource = Timestamp.Now()
        Metrics.StopReason = ""
        PluginManager.StartPlugins()
        UiContext.Post(Sub(s) QueryQueue.FillWorkers(), Nothing)
    End Sub

    Private Shared Sub StartDnsListeners(ByVal address As SdnsIP, ByVal port As Integer)
        Dim ep As New IPEndPoint(address.ToIPAddress(), port)
        Dim udpSocket As New Socket(ep.AddressFamily, SocketType.Dgram, ProtocolType.Udp)
        If address.IsIPv6() Then udpSocket.SetSocketOption(SocketOptionLevel.IPv6, SocketOptionName.IPv6Only, True)
        udpSocket.Bind(ep)
        Dim udp As New UdpClient With {.Client = udpSocket}
        Dim tcp As New TcpListener(ep)
        If address.IsIPv6() Then tcp.Server.SetSocketOption(SocketOptionLevel.IPv6, SocketOptionName.IPv6Only, True)
        Try
            tcp.Start()
        Catch
            udp.Close()
            Throw
        End Try
        SyncLock Sockets
            Sockets.Add(udp)
            Sockets.Add(New TcpListenerCloser(tcp))
        End SyncLock
        UdpLoop(udp)
        TcpLoop(tcp)
    End Sub

    Private Shared Async Sub UdpLoop(ByVal udp As UdpClient)
        Do While IsServing
            Dim r As UdpReceiveResult
            Try
                r = Await udp.ReceiveAsync()
            Catch ex As ObjectDisposedException
                Exit Sub
            Catch ex As SocketException
                If Not IsServing Then Exit Sub
                Try
                    DiagnosticLog.Write(0, IcmpErrorHelper.DescribeIcmpError(ex, New IPEndPoint(IPAddress.Any, 0)), False)
                Catch
                    Exit Sub
                End Try
                Continue Do
            End Try
            HandleUdp(udp, r)
        Loop
    End Sub

    ''' <summary>One UDP request; each reply goes back to where it came from.</summary>
    Private Shared Async Sub HandleUdp(ByVal udp As UdpClient, ByVal r As UdpReceiveResult)
        If r.Buffer.Length < 12 OrElse (r.Buffer(2) And 128) <> 0 Then Exit Sub
        Metrics.RecordActivity(1)
        DnsStatistics.UdpRequests += 1
        Try
            Dim replies = Await DnsRequest.HandleRequestAsync(DnsRequest.Transport2.UDP, SdnsIP.FromIPAddress(r.RemoteEndPoint.Address), New RecordReader(r.Buffer), StopSource.Token)
            For Each reply In replies
                DnsStatistics.RecordPacket(New ArraySegment(Of Byte)(reply))
                Await udp.SendAsync(reply, reply.Length, r.RemoteEndPoint)
            Next
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            LogEvent(EventLogEntryType.Error, 104, "Error handling request from " & r.RemoteEndPoint.ToString() & ": " & ex.Message, BuildExceptionReport(ex))
        End Try
    End Sub

    Private Shared Async Sub TcpLoop(ByVal tcp As TcpListener)
        Do While IsServing
            Dim s As Socket
            Try
                s = Await tcp.AcceptSocketAsync()
            Catch ex As Exception
                Exit Sub
            End Try
            If Interlocked.Increment(TcpCount) > Settings.MaxTcpConnections Then
                Interlocked.Decrement(TcpCount)
                s.Close()
                Continue Do
            End If
            Dim c As New TcpDnsConnection With {._socket = s, ._remoteAddress = SdnsIP.FromIPAddress(DirectCast(s.RemoteEndPoint, IPEndPoint).Address)}
            ServeTcp(c)
        Loop
    End Sub

    Private Shared Async Sub ServeTcp(ByVal c As TcpDnsConnection)
        Try
            Await c.ReceiveMessagesAsync()
        Catch ex As Exception
            LogEvent(EventLogEntryType.Error, 105, "Error on TCP connection from " & c._remoteAddress.ToString() & ": " & ex.Message, BuildExceptionReport(ex))
        Finally
            c.Close()
            Interlocked.Decrement(TcpCount)
        End Try
    End Sub

    ''' <summary>The GUI/command port on the loopback address (registry value GuiPort).</summary>
    Private Shared Sub StartGuiPort()
        Dim port = Connection.ReadGuiPort()
        GuiListener = New TcpListener(IPAddress.Loopback, port)
        Try
            GuiListener.Start()
        Catch ex As SocketException
            LogEvent(EventLogEntryType.Error, 106, "Could not open the GUI port " & port & ": " & ex.Message, "")
            Return
        End Try
        LogEvent(EventLogEntryType.Information, 2, "GUI port " & port, "")
        Connection.AcceptLoop(GuiListener)
    End Sub

    ''' <summary>
    ''' Stops serving DNS: the listeners close, the plug-ins stop, reason is shown to the GUIs. With
    ''' exitProcess the GUI port and the database close too and the process ends.
    ''' </summary>
    Friend Shared Sub StopServer(ByVal reason As String, ByVal exitProcess As Boolean)
        If IsServing Then
            IsServing = False
            DnsStatistics.UptimeBaseSeconds += CInt(Timestamp.Now().Subtract(DnsStatistics.ClockSource).TotalSeconds)
            StopSource.Cancel()
            SyncLock Sockets
                For Each s In Sockets
                    s.Dispose()
                Next
                Sockets.Clear()
            End SyncLock
            For Each d In DohListeners
                d.Stop()
            Next
            DohListeners.Clear()
            DotListener.StopAll()
            PluginManager.StopPlugins()
            Metrics.StopReason = reason
            LogEvent(EventLogEntryType.Information, 3, "Server stopped (" & reason & ")", "")
        End If
        If exitProcess Then
            If Maintenance IsNot Nothing Then Maintenance.Dispose()
            If GuiListener IsNot Nothing Then GuiListener.Stop()
            Connection.ApplyRemoteManagement(False)
            ZoneApi.StopListener()
            SyncLock Metrics.Connections
                For Each c In Metrics.Connections.ToList()
                    c.Disconnect()
                Next
            End SyncLock
            Global.Database.Close()
            Finished.Set()
        End If
    End Sub

    ''' <summary>Waits until StopServer ended the process's work (for those who start it in-process).</summary>
    Friend Shared Function WaitForExit(ByVal timeoutMs As Integer) As Boolean
        Return Finished.WaitOne(timeoutMs)
    End Function

    ''' <summary>An event for the log and, where enabled, the system event log.</summary>
    Friend Shared Sub LogEvent(ByVal kind As EventLogEntryType, ByVal id As Integer, ByVal text As String, ByVal details As String)
        DiagnosticLog.Write(0, "[" & kind.ToString() & " " & id & "] " & text, kind = EventLogEntryType.Error AndAlso Not String.IsNullOrEmpty(details))
        If kind = EventLogEntryType.Error AndAlso Not String.IsNullOrEmpty(details) Then DiagnosticLog.Write(1, details, False)
        If Settings Is Nothing OrElse Not Settings.WinEventsEnabled OrElse Settings.WinEventsExclude.Contains(id) Then Exit Sub
        Try
            EventLog.WriteEntry("sdnsplus", text & If(String.IsNullOrEmpty(details), "", vbCrLf & vbCrLf & details), kind, id)
        Catch ex As Exception
        End Try
    End Sub

    Friend Shared Function BuildExceptionReport(ByVal ex As Exception) As String
        Return ex.ToString()
    End Function

    ''' <summary>Lets a TcpListener stand in the list of things StopServer closes.</summary>
    Private NotInheritable Class TcpListenerCloser
        Implements IDisposable
        Private ReadOnly Listener As TcpListener
        Friend Sub New(ByVal l As TcpListener)
            Listener = l
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Listener.Stop()
        End Sub
    End Class

End Class

''' <summary>Client addresses whose requests are ignored.</summary>
Friend NotInheritable Class IpBlockList
    Friend ReadOnly Blocked As New NameList

    Friend Function IsBlocked(ByVal ip As SdnsIP, ByRef reason As String) As Boolean
        SyncLock Blocked
            If Not Blocked.Contains(ip) Then Return False
        End SyncLock
        reason = "IP address is blocked"
        Return True
    End Function
End Class

''' <summary>Server-wide facts for new zones.</summary>
Friend NotInheritable Class ServerStatus

    ''' <summary>The records of a new primary zone: an SOA and an NS record naming this server.</summary>
    Friend Function DefaultZoneRecords(ByVal zoneName As DomName) As List(Of DnsRecord)
        Dim server = ServerHost.Settings.ServerName
        Return New List(Of DnsRecord) From {
            New SoaRecord(zoneName, 3600, server, DomName.Parse("hostmaster", False) & zoneName, New SerialNumber(0UI).NextDateSerial(), 3600, 600, 1209600, 3600),
            New DomainRecord(zoneName, DNSRecType.NS, 3600, server)}
    End Function

End Class
