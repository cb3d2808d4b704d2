Imports System.Windows.Forms
Imports System.Net
Imports WelviLix.SimpleDNS

''' <summary>The GUI's side of the tests: its connection to the fixture's server, message boxes answered, waiting.</summary>
Friend NotInheritable Class GuiSupport

    Private Shared listening As Boolean

    ''' <summary>
    ''' Where the GUI posts the server's messages for its window thread: WaitFor runs them on the test's thread. (Under
    ''' Mono a test can run on a second thread, whose window messages the toolkit does not deliver.)
    ''' </summary>
    Private NotInheritable Class PostedWork
        Inherits Threading.SynchronizationContext
        Friend ReadOnly Queue As New Concurrent.ConcurrentQueue(Of Action)
        Public Overrides Sub Post(ByVal d As Threading.SendOrPostCallback, ByVal state As Object)
            Queue.Enqueue(Sub() d(state))
        End Sub
    End Class

    Private Shared ReadOnly Posts As New PostedWork

    ''' <summary>
    ''' Connects the GUI's client to the server of the fixture, with the GUI's routing of server messages; what the GUI posted
    ''' for an earlier session is dropped.
    ''' </summary>
    Friend Shared Sub Connect(ByVal server As ServerFixture)
        Dim err As String = Nothing
        HostServices.Close()
        While Posts.Queue.TryDequeue(Nothing)
        End While
        Xunit.Assert.True(HostServices.Connect(IPAddress.Loopback, server.GuiPort, err), err)
        Listen()
        Launcher.AppStartup.ServerOptions = JsonMapX.DeSerialize(Of ServerConfig)(HostServices.Request(HostMessageType.RequestKind.GetOptions, ""))
        Launcher.AppStartup.PluginCatalogInstance = JsonMapX.DeSerialize(Of PlugInCollection)(HostServices.Request(HostMessageType.RequestKind.GetPluginCatalog, ""))
        Launcher.AppStartup.LoadAllowedSubnets()
    End Sub

    ''' <summary>Routes the server's messages to the log view and the tray as the GUI's start does.</summary>
    Friend Shared Sub Listen()
        If listening Then Return
        listening = True
        Dim previous = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(Posts)
        Launcher.AppStartup.ListenToServer()
        Threading.SynchronizationContext.SetSynchronizationContext(previous)
    End Sub

    ''' <summary>
    ''' Runs the GUI's start on the connection (AppStartup.StartApplication, not in tray mode), its posts queued as Listen's;
    ''' the routes of server messages it adds are taken back, as Listen's are there already.
    ''' </summary>
    Friend Shared Sub Start()
        Dim routes = {"MessageReceivedEvent", "DisconnectedEvent"}.Select(Function(n) GetType(HostServices).GetField(n, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)).ToArray
        Dim before = routes.Select(Function(r) r.GetValue(Nothing)).ToArray
        Dim previous = Threading.SynchronizationContext.Current
        Threading.SynchronizationContext.SetSynchronizationContext(Posts)
        Try
            GetType(Launcher.AppStartup).GetMethod("StartApplication", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {False})
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(previous)
            For i = 0 To routes.Length - 1
                routes(i).SetValue(Nothing, before(i))
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Waits until the GUI has posted work for its thread and drops it unrun: the end of the program (ShutdownApp's
    ''' Application.Exit, which would close the test runner's windows and end its next modal loop), or the start's session end.
    ''' </summary>
    Friend Shared Sub DropPosted()
        Dim until = Date.UtcNow.AddSeconds(10)
        While Posts.Queue.IsEmpty AndAlso Date.UtcNow < until
            Threading.Thread.Sleep(20)
        End While
        Dim work As Action = Nothing
        While Posts.Queue.TryDequeue(work)
        End While
    End Sub

    ''' <summary>The program's end after the tray's Exit undone for the tests that follow: its last step, held, is dropped.</summary>
    Friend Shared Sub UndoExit()
        frmError.frmErrorShowing = False
        DropPosted()
        Launcher.AppStartup.ShuttingDown = False
        GetType(Launcher.AppStartup).GetField("trayClosing", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, False)
    End Sub

    ''' <summary>Runs the GUI's message loop until the condition holds or 10 seconds pass.</summary>
    Friend Shared Function WaitFor(ByVal condition As Func(Of Boolean)) As Boolean
        Dim until = Date.UtcNow.AddSeconds(10)
        While Not condition()
            If Date.UtcNow > until Then Return False
            Application.DoEvents()
            Dim work As Action = Nothing
            While Posts.Queue.TryDequeue(work)
                work()
            End While
            Threading.Thread.Sleep(20)
        End While
        Return True
    End Function

    ''' <summary>Runs an action that may show message boxes: each is closed as it opens, and its text returned.</summary>
    Friend Shared Function Answering(ByVal action As Action) As List(Of String)
        Dim texts As New List(Of String)
        Using t As New Timer With {.Interval = 50}
            AddHandler t.Tick, Sub()
                                   For Each f In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType.Name = "MessageBoxForm").ToList
                                       MessageInto(texts)(f)
                                   Next
                               End Sub
            t.Start()
            action()
        End Using
        Return texts
    End Function

End Class
