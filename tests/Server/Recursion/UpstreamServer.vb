Imports System.Net
Imports System.Net.Sockets
Imports WelviLix.SimpleDNS

''' <summary>
''' Another instance of the server for the recursion tests: started in an application domain of its
''' own (its own ServerHost, settings, zones and cache), DNS on a loopback address, authoritative for
''' the zones given, with its own instance name (GUI port) and data folder.
''' </summary>
Public NotInheritable Class UpstreamServer
    Inherits MarshalByRefObject

    Private DataDir As String
    Private Instance As String

    ''' <summary>Starts one in a new application domain; zones are pairs of name and zone file text.</summary>
    Friend Shared Function Launch(ByVal address As String, ByVal port As Integer, ByVal ParamArray zones As String()) As UpstreamServer
        Dim d = AppDomain.CreateDomain("upstream " & address, Nothing, AppDomain.CurrentDomain.SetupInformation)
        Dim s = DirectCast(d.CreateInstanceAndUnwrap(GetType(UpstreamServer).Assembly.FullName, GetType(UpstreamServer).FullName), UpstreamServer)
        s.Start(address, port, zones)
        Return s
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Sub Start(ByVal address As String, ByVal port As Integer, ByVal zones As String())
        Instance = "tests-" & Guid.NewGuid().ToString("N").Substring(0, 8)
        DataDir = IO.Path.Combine(IO.Path.GetTempPath(), "sdns-" & Instance)
        ServerHost.InstanceName = Instance
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Connection.WriteGuiPort(DirectCast(l.LocalEndpoint, IPEndPoint).Port)
        l.Stop()
        IO.Directory.CreateDirectory(DataDir)
        Database.Open(IO.Path.Combine(DataDir, Database.FileName))
        Database.SetJson("options", DirectCast(Json.Parse("{""DNS_In_EndPoints"":[{""type"":""DNS"",""port"":" & port & ",""ip"":""" & address & """}],""DNS_Misc_SendNotify"":false}", 0), Json.Object))
        Database.Close()
        ServerHost.DataDirectory = DataDir
        Task.Run(AddressOf ServerHost.Start).Wait()
        For i = 0 To zones.Length - 1 Step 2
            If Not ZoneApi.UpsertZoneAsync(DomName.Parse(zones(i), False), zones(i + 1), Nothing, -1).Result Then Throw New InvalidOperationException("Zone " & zones(i) & " not loaded")
        Next
    End Sub

    Public Sub [Stop]()
        ServerHost.StopServer("Tests done", True)
        ' The instance's registry key (its GuiPort), under the vendor's product key.
        Using vendor = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\WelviLix")
            For Each product In vendor.GetSubKeyNames()
                Using k = vendor.OpenSubKey(product, True)
                    k.DeleteSubKeyTree(Instance, False)
                End Using
            Next
        End Using
        Try
            IO.Directory.Delete(DataDir, True)
        Catch ex As IO.IOException
        End Try
    End Sub

End Class

''' <summary>
''' The upstream servers of the recursion tests, on one port: a root server on 127.0.0.2 (the zone
''' "." delegating org and net) and the name server of example.org and example.net on 127.0.0.3.
''' </summary>
Public NotInheritable Class UpstreamFixture
    Implements IDisposable

    Friend Const RootZone As String =
        "$TTL 86400" & vbLf &
        ". IN SOA a.root.test. hostmaster.root.test. 1 3600 600 1209600 300" & vbLf &
        ". IN NS a.root.test." & vbLf &
        "a.root.test. IN A 127.0.0.2" & vbLf &
        "org. IN NS ns1.org.test." & vbLf &
        "net. IN NS ns1.org.test." & vbLf &
        "ns1.org.test. IN A 127.0.0.3" & vbLf

    Friend Const OrgZone As String =
        "$TTL 900" & vbLf &
        "@ IN SOA ns1.org.test. hostmaster.example.org. 1 3600 600 1209600 300" & vbLf &
        "@ IN NS ns1.org.test." & vbLf &
        "www IN A 192.0.2.90" & vbLf &
        "ftp IN CNAME www" & vbLf &
        "alias IN CNAME a.root.test." & vbLf

    Friend Const NetZone As String =
        "$TTL 600" & vbLf &
        "@ IN SOA ns1.org.test. hostmaster.example.net. 1 3600 600 1209600 300" & vbLf &
        "@ IN NS ns1.org.test." & vbLf &
        "www IN A 192.0.2.180" & vbLf

    Friend ReadOnly Port As Integer
    Private ReadOnly Root As UpstreamServer
    Private ReadOnly Org As UpstreamServer

    Public Sub New()
        Dim l As New TcpListener(IPAddress.Parse("127.0.0.2"), 0)
        l.Start()
        Port = DirectCast(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Root = UpstreamServer.Launch("127.0.0.2", Port, ".", RootZone)
        Org = UpstreamServer.Launch("127.0.0.3", Port, "example.org", OrgZone, "example.net", NetZone)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Root.Stop()
        Org.Stop()
    End Sub

End Class
