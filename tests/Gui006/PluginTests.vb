Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The plug-in list and the plug-in dialog against the server program, which loads plug-ins from bin/plugins.</summary>
Public Class PluginTests
    Implements IDisposable

    ''' <summary>
    ''' Constructing this field starts the server program with a fresh data folder and connects the
    ''' GUI's client before the constructor body runs; Dispose stops the program.
    ''' </summary>
    Private ReadOnly server As New ServerProcess

    Public Sub New()
        ' The list finds plug-ins in the plugins folder next to the server program's binaries.
        Launcher.AppStartup.PluginsPath = IO.Path.Combine(server.BinDir, "plugins")
        Launcher.AppStartup.LoadAllowedSubnets()
        Launcher.AppStartup.MainWindow = New Launcher.MainForm
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Dispose()
    End Sub

    <Fact>
    Public Sub APlugInAddedInTheListIsLoadedByTheServer()
        Dim log As New Launcher.LogViewForm
        Launcher.AppStartup.LogView = log
        Using f As New Form, list As New Launcher.PluginListForm
            ' The log view is hosted in a shown form so that the server's log lines arrive in
            ' LogList.
            f.Controls.Add(log)
            f.Show()
            list.Show()
            Dim info = list.Plugins.Single(Function(p) p.Key.TypeName = "DHCPPlugIn")
            ' IsAdding is set and the list's OnEditorClosing is hooked to the dialog's closing, so
            ' OK then Close passes the new entry through the list's own handling.
            list.IsAdding = True
            Using dlg As New Launcher.PluginEditDialog With {._catalog = list}
                dlg.LoadNewPlugin(info)
                AddHandler dlg.FormClosing, AddressOf list.OnEditorClosing
                dlg.Show()
                dlg.tabpageMain.Controls.OfType(Of Plugin.OptionsUI).Single.LoadData("<Config Server=""127.0.0.1"" Mask=""8"" DNSSuffix=""lan.example"" From=""127.0.0.100"" To=""127.0.0.200"" Port=""0"" />")
                ' No message box may appear, whether from OK on the loaded config or from Close.
                Assert.Empty(GuiSupport.Answering(Sub()
                                                      dlg.btnOK.PerformClick()
                                                      dlg.Close()
                                                  End Sub))
            End Using
            Assert.Empty(GuiSupport.Answering(Sub() list.OkButton.PerformClick()))
            ' The server's log must name the new instance as the loaded name plus "1", and the
            ' catalog it reports must hold only that instance.
            Assert.True(GuiSupport.WaitFor(Function() log.LogList.Items.Cast(Of String).Any(Function(l) l.Contains("Loaded plug-in """ & info.LoadedName & "1"""))))
            Assert.Equal(info.LoadedName & "1", JsonMapX.DeSerialize(Of PlugInCollection)(HostServices.Request(HostMessageType.RequestKind.GetPluginCatalog, "")).Instances.Single.DisplayName)
            ' With the plug-in folder unreadable the saved entry is still listed, and OK keeps it.
            Launcher.AppStartup.PluginsPath = IO.Path.Combine(server.BinDir, "missing")
            ' With PluginsPath pointing to a folder that does not exist, a second list saved with
            ' OK must keep the entry the server already holds.
            Using again As New Launcher.PluginListForm
                again.Show()
                Assert.Empty(GuiSupport.Answering(Sub() again.OkButton.PerformClick()))
            End Using
            Assert.Equal(info.LoadedName & "1", JsonMapX.DeSerialize(Of PlugInCollection)(HostServices.Request(HostMessageType.RequestKind.GetPluginCatalog, "")).Instances.Single.DisplayName)
            log.ResetSession()
        End Using
    End Sub

    <Fact>
    Public Sub ThePlugInsPageAndTheRuleTreeAreSeenWhole()
        Using list As New Launcher.PluginListForm
            list.Show()
            Using dlg As New Launcher.PluginEditDialog With {._catalog = list}
                dlg.LoadNewPlugin(list.Plugins.Single(Function(p) p.Key.TypeName = "DHCPPlugIn"))
                dlg.Show()
                ' Both checks compare bounds in client coordinates: the options UI must fit inside
                ' its tab page, and the first rule-tree node inside the tree.
                Assert.True(dlg.tabpageMain.ClientRectangle.Contains(dlg.tabpageMain.Controls.OfType(Of Plugin.OptionsUI).Single.Bounds))
                dlg.TabControlOptions.SelectedTab = dlg.tabpageIPFilter
                Dim tree = dlg.domainfilterDefault.RecordTree
                Assert.True(tree.ClientRectangle.Contains(tree.Nodes(0).Bounds))
            End Using
        End Using
    End Sub

End Class
