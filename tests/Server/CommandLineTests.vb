Imports System.Net.Sockets
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The command-line tool (002, Module1.Main) against the server's GUI port.</summary>
<Collection("Server")>
Public Class CommandLineTests

    ''' <summary>
    ''' The shared server of the Server collection; its ports and data folder are used by every test
    ''' here.
    ''' </summary>
    Private ReadOnly Server As ServerFixture

    Public Sub New(ByVal fixture As ServerFixture)
        Server = fixture
    End Sub

    ''' <summary>
    ''' Runs the tool's Main inside this process and returns its exit code together with everything
    ''' it wrote to the console.
    ''' </summary>
    Private Shared Function Run(ByVal ParamArray args As String()) As (Code As Integer, Output As String)
        Dim sw As New IO.StringWriter
        Dim saved = Console.Out
        ' Console output goes into sw for the duration of the call and is restored in Finally,
        ' even if Main throws.
        Console.SetOut(sw)
        Try
            ' 002's Module1.Main; the cache viewer has a Module1 too, so it is reached through its assembly.
            Dim main = Reflection.Assembly.Load("sdnsplus").GetType("Module1").GetMethod("Main", Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
            ' The argument array is passed as the single parameter of Main, hence the one-element
            ' object array; Main's return value is the exit code.
            Return (CInt(main.Invoke(Nothing, {args})), sw.ToString())
        Finally
            Console.SetOut(saved)
        End Try
    End Function

    <Fact>
    Public Sub GuiPortGreetsWithVersionAndLicenceState()
        ' The GUI port greets a new connection with ten bytes: a fixed five-byte start, and in the
        ' last byte the licence state, None for this server. ReadTimeout makes a silent port fail
        ' after five seconds instead of hanging.
        Using t As New TcpClient("127.0.0.1", Server.GuiPort), s = t.GetStream()
            Dim hello(9) As Byte
            s.ReadTimeout = 5000
            Assert.Equal(10, s.Read(hello, 0, 10))
            Assert.Equal(New Byte() {56, 252, 137, 86, 198}, hello.Take(5).ToArray())
            Assert.Equal(CByte(LicenseState.None), hello(9))
        End Using
    End Sub

    <Fact>
    Public Sub ZoneIsAddedUpdatedAndRemoved()
        ' The file is written into the ZoneFiles folder, and -z names it only by its bare name
        ' after f:, while -r takes the zone name and the full path.
        Dim file = IO.Path.Combine(Server.DataDir, "ZoneFiles", "test.org.txt")
        IO.File.WriteAllText(file, "@ 3600 IN SOA ns1.test.org. hostmaster.test.org. 1 3600 600 1209600 300" & vbLf & "www 600 IN A 192.0.2.1" & vbLf)
        Assert.Equal(0, Run("-z", "z:test.org", "f:test.org.txt").Code)
        ' Each effect on the server is awaited with WaitFor rather than checked at once.
        WaitFor(Function() ZoneManager.Zones.ContainsKey(DomName.Parse("test.org", False)))
        Assert.Equal("192.0.2.1", AnswerOf(Server.DnsPort, "www.test.org"))
        IO.File.WriteAllText(file, "@ 3600 IN SOA ns1.test.org. hostmaster.test.org. 1 3600 600 1209600 300" & vbLf & "www 600 IN A 192.0.2.2" & vbLf)
        Assert.Equal(0, Run("-r", "test.org", file).Code)
        WaitFor(Function() AnswerOf(Server.DnsPort, "www.test.org") = "192.0.2.2")
        ' The version saved first had serial 1, so the update moved the serial on.
        Assert.True(ZoneManager.Zones(DomName.Parse("test.org", False)).Soa.Serial > New SerialNumber(1UI))
        Assert.Equal(0, Run("-u", "test.org").Code)
        WaitFor(Function() Not ZoneManager.Zones.ContainsKey(DomName.Parse("test.org", False)))
        ' Once the zone is removed, the name is outside every zone, and the server answers RCODE
        ' 5, Refused.
        Assert.Equal("RCODE 5", AnswerOf(Server.DnsPort, "www.test.org"))
    End Sub

    <Fact>
    Public Sub BackupWritesTheDatabaseOrReportsTheError()
        Dim file = IO.Path.Combine(Server.DataDir, "backup.db")
        Assert.Equal(0, Run("-b", file).Code)
        ' A SQLite database file starts with the text SQLite format 3, which is checked over its
        ' first 15 bytes.
        Assert.Equal("SQLite format 3", Text.Encoding.ASCII.GetString(IO.File.ReadAllBytes(file), 0, 15))
        ' A target inside a folder that does not exist makes the service report an error, which
        ' the tool prints and answers with exit code 1.
        Dim failed = Run("-b", IO.Path.Combine(Server.DataDir, "missing", "backup.db"))
        Assert.Equal(1, failed.Code)
        Assert.Contains("Error message received from service", failed.Output)
    End Sub

    <Fact>
    Public Sub CacheIsClearedAndRemoteManagementEnabled()
        Dim cached As New DnsMessage2
        ' One A record cached in the answer section (1) gives a count of exactly one before -c
        ' runs.
        cached.AddRecordToSection(1, New ARecord(DomName.Parse("cached.test", False), ARecord.ExpiryTtl(600), SdnsIPv4.Parse("192.0.2.9")), False, False, Nothing)
        CacheManager.CacheReply(cached, DomName.Parse("cached.test", False), DNSRecType.A)
        Assert.Equal(1, CacheManager.RecordsCachedCount())
        Assert.Equal(0, Run("-c").Code)
        WaitFor(Function() CacheManager.RecordsCachedCount() = 0)
        ' Remote management is given the loopback address and a free port before -m enables it.
        ServerHost.Settings.RemoteManIP = SdnsIP.Parse("127.0.0.1")
        ServerHost.Settings.RemoteManPort = ServerFixture.FreePort()
        Assert.Equal(0, Run("-m", "s3cret").Code)
        WaitFor(Function() ServerHost.Settings.RemoteManEnabled)
        ' The setting keeps the hash of the password, not the password itself.
        Assert.Equal(ServerConfig.HashPassword("s3cret"), ServerHost.Settings.RemoteManPassword)
        ' A remote session on the remote management port, scrambled with the password.
        Dim err As String = Nothing
        WaitFor(Function() HostServices.Connect(Net.IPAddress.Loopback, ServerHost.Settings.RemoteManPort, err, "s3cret"))
        ' The remote dialog: a wrong password is told apart and keeps no session, the dialog stays for another try.
        Using dlg As New frmRemoteConnect With {.Visible = True}
            dlg.txtHost.Text = "127.0.0.1"
            dlg.txtPort.Text = CStr(ServerHost.Settings.RemoteManPort)
            dlg.txtPassword.Text = "wrong"
            ' Answering collects the message boxes raised during the click. Exactly one must
            ' appear, saying the password was not accepted, and DialogResult stays None.
            Assert.Contains("The password was not accepted", GuiSupport.Answering(Sub() dlg.btnOK.PerformClick()).Single())
            Assert.Equal(Windows.Forms.DialogResult.None, dlg.DialogResult)
            ' No connection still using the cipher means the rejected attempt left no session.
            WaitFor(Function() Not Metrics.Connections.Any(Function(c) c.UseCipher))
            dlg.txtPassword.Text = "s3cret"
            dlg.btnOK.PerformClick()
            Assert.Equal(Windows.Forms.DialogResult.OK, dlg.DialogResult)
        End Using
        HostServices.IsRemote = False
        Assert.Contains("Remote_Enable", HostServices.Request(HostMessageType.RequestKind.GetOptions, ""))
        HostServices.Close()
    End Sub

    <Theory>
    <InlineData("-b", "<to-file> parameter is required")>
    <InlineData("-m", "Password parameter is required")>
    <InlineData("-u", "Missing argument <zone-name>")>
    <InlineData("-z", "Missing argument z:<zone-name>")>
    <InlineData("-z z:a.test", "Missing argument f:<file-name>")>
    <InlineData("-r a.test", "Invalid number of arguments")>
    Public Sub MissingParameterIsRefused(ByVal args As String, ByVal message As String)
        ' The argument text is split on spaces, so "-z z:a.test" reaches Main as two arguments.
        Dim r = Run(args.Split(" "c))
        Assert.Equal(1, r.Code)
        Assert.Contains(message, r.Output)
    End Sub

    <Fact>
    Public Sub HelpWithoutArguments()
        ' With no arguments the tool prints its usage and returns 1; -? asks for help and returns
        ' 0.
        Dim r = Run()
        Assert.Equal(1, r.Code)
        Assert.Contains("SDNSPLUS -z z:<zone-name>", r.Output)
        Assert.Equal(0, Run("-?").Code)
    End Sub

    <Fact>
    Public Sub StartGuiRunsTheTrayProgramBesideTheTool()
        ' A snapshot of the connections taken before the start lets the wait pick out the new one
        ' the GUI program makes.
        Dim before = Metrics.Connections.ToArray()
        Assert.Equal(0, Run("-s").Code)
        ' The GUI program loads and connects (it stays at the unlicensed server's licence dialog until it is ended).
        WaitFor(Function()
                    ' The list is locked while it is read, because other threads change it.
                    SyncLock Metrics.Connections
                        Return Metrics.Connections.Except(before).Any()
                    End SyncLock
                End Function)
        ' The GUI program is found through /proc/<id>/cmdline, which exists only on Linux, and
        ' killed so it does not outlive the test.
        For Each p In Process.GetProcesses().Where(Function(x) IO.File.Exists("/proc/" & x.Id & "/cmdline") AndAlso IO.File.ReadAllText("/proc/" & x.Id & "/cmdline").Contains("sdnsgui.exe"))
            p.Kill()
        Next
    End Sub

    <Fact>
    Public Sub StartServiceStartsNoSecondServer()
        ' While the fixture's server runs, -ss refuses to start another one and returns 1.
        Dim r = Run("-ss")
        Assert.Equal(1, r.Code)
        Assert.Contains("is already running", r.Output)
    End Sub

    <Fact>
    Public Sub StopEndsTheServerAndItsZonesComeBackOnRestart()
        Assert.Equal(0, Run("-x").Code)
        ' After -x the server exits; -c then cannot connect and says so, yet still exits with 0.
        Assert.True(ServerHost.WaitForExit(10000))
        Dim r = Run("-c")
        Assert.Equal(0, r.Code)
        Assert.Contains("Failed to connect to service module", r.Output)
        ' After Restart, example.com answers again, so the zone outlived the stop.
        Server.Restart()
        Assert.Equal("192.0.2.80", AnswerOf(Server.DnsPort, "www.example.com"))
    End Sub

End Class
