Imports System.Net
Imports System.Net.Sockets
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The GUI port client against frames recorded from the protocol (greeting, GetFile request, Response reply).</summary>
<Collection("GUI port")>
Public Class HostServicesTests

    Private Shared ReadOnly Greeting As Byte() = {56, 252, 137, 86, 198, 1, 0, 0, 0, 0}

    ''' <summary>Plays the recorded bytes to the first client and returns what the client sent, by frame.</summary>
    Private Shared Function Peer(ByVal listener As TcpListener, ByVal hello As Byte(), ByVal reply As Byte()) As Task(Of Byte())
        Return Task.Run(Function()
                            Using c = listener.AcceptTcpClient(), st = c.GetStream()
                                st.Write(hello, 0, hello.Length)
                                If reply Is Nothing Then Return Nothing
                                Dim req(5) As Byte
                                Dim n = 0
                                While n < 6
                                    n += st.Read(req, n, 6 - n)
                                End While
                                st.Write(reply, 0, reply.Length)
                                Return req
                            End Using
                        End Function)
    End Function

    <Fact>
    Public Sub ConnectsReadsTheLicenceStateAndFetchesTheOptions()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim json = Text.Encoding.UTF8.GetBytes("{""General_TrayBar"":true}")
        Dim reply = New Byte() {GUIConnection.ToClient.Response, 0, 0, 0, CByte(json.Length)}.Concat(json).ToArray
        Dim sent = Peer(l, Greeting, reply)
        Dim err As String = Nothing
        Try
            Assert.True(HostServices.Connect(IPAddress.Loopback, CType(l.LocalEndpoint, IPEndPoint).Port, err))
            Assert.Equal(ConnectionMode.None, HostServices.Mode)
            Assert.Equal("{""General_TrayBar"":true}", HostServices.Request(HostMessageType.RequestKind.GetOptions, ""))
            Assert.Equal(New Byte() {35, 0, 0, 0, 1, CByte(HostMessageType.RequestKind.GetOptions)}, sent.Result)
        Finally
            HostServices.Close()
            l.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub RefusesAPeerWithoutTheGreeting()
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim played = Peer(l, {72, 84, 84, 80, 47, 49, 46, 49, 32, 50}, Nothing)
        Dim err As String = Nothing
        Assert.False(HostServices.Connect(IPAddress.Loopback, CType(l.LocalEndpoint, IPEndPoint).Port, err))
        Assert.Equal("Invalid data received when trying to connect to the service module", err)
        played.Wait()
        l.Stop()
    End Sub

    <Fact>
    Public Sub ASecondCopyWakesTheFirst()
        Dim woken = False
        Using first As New SingleInstanceGuard("sdnsgui_test", Sub() woken = True)
            Assert.True(first.IsFirstInstance)
            Using second As New SingleInstanceGuard("sdnsgui_test", Nothing)
                Assert.False(second.IsFirstInstance)
            End Using
            Dim t = Now.AddSeconds(5)
            While Not woken AndAlso Now < t
                Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(20)
            End While
        End Using
        Assert.True(woken)
    End Sub

End Class
