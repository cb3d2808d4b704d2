Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>The options dialog on the server's options: saved settings are in force on the server; its checks refuse bad input.</summary>
<Collection("Server")>
Public Class OptionsTests
    Implements IDisposable
    Private ReadOnly server As ServerFixture
    ''' <summary>
    ''' This is set by the field initialiser before the constructor connects, so it holds the
    ''' server's settings as the test found them; Dispose sends it back and compares against it.
    ''' </summary>
    Private ReadOnly original As String = ServerHost.Settings.ToJson().EncodeJson(False, 0)

    Public Sub New(ByVal server As ServerFixture)
        Me.server = server
        GuiSupport.Connect(server)
        ' This is switched off on the GUI's copy before any dialog is built;
        ' OptionsSavedUnchangedStayAsTheyWere puts back the server's value so that its save
        ' changes nothing.
        Launcher.AppStartup.ServerOptions.TrayBarEnabled = False
        Launcher.AppStartup.MainWindow = New Launcher.MainForm
    End Sub

    ''' <summary>The server gets its options back, as the tests found them.</summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Sends the original JSON as the main-options command, then waits up to 10 seconds for the
        ' server to be serving with exactly those settings.
        Launcher.AppStartup.SendCommand(Launcher.Commands.LogCategory.MainOptions, original, "")
        Assert.True(GuiSupport.WaitFor(Function() ServerHost.IsServing AndAlso ServerHost.Settings.ToJson().EncodeJson(False, 0) = original))
        HostServices.Close()
    End Sub

    ''' <summary>
    ''' Each panel type appears once in Pages; Single throws on none or more than one.
    ''' </summary>
    Private Shared Function Page(Of T As Launcher.OptionsPanelBase)(ByVal dlg As Launcher.OptionsDialog) As T
        Return dlg.Pages.OfType(Of T).Single
    End Function

    <Fact>
    Public Sub ASavedSettingChangesTheServersAnswers()
        Using dlg As New Launcher.OptionsDialog
            dlg.Show()
            With Page(Of Launcher.RecordOptionsPanel)(dlg)
                .TtlEnableCheck.Checked = True
                .TtlTextBox.Text = "gui-set 6.0"
            End With
            dlg.OkButton.PerformClick()
            Assert.Equal(DialogResult.OK, dlg.DialogResult)
        End Using
        ' The setting is checked three ways: the server's live settings, a UDP TXT query for
        ' version.bind, and the options the server reports back.
        Assert.True(GuiSupport.WaitFor(Function() ServerHost.IsServing AndAlso ServerHost.Settings.BindVersionText.ToString = "gui-set 6.0"))
        Dim reply = server.AskUdp(ServerFixture.BuildQuery("version.bind", DNSRecType.TXT, cls:=3))
        Assert.Contains("gui-set 6.0", Text.Encoding.ASCII.GetString(reply))
        Assert.Equal("gui-set 6.0", JsonMapX.DeSerialize(Of ServerConfig)(HostServices.Request(HostMessageType.RequestKind.GetOptions, "")).BindVersionText.ToString)
    End Sub

    <Fact>
    Public Sub OptionsSavedUnchangedStayAsTheyWere()
        Launcher.AppStartup.ServerOptions.TrayBarEnabled = ServerHost.Settings.TrayBarEnabled
        Using dlg As New Launcher.OptionsDialog
            dlg.Show()
            dlg.OkButton.PerformClick()
        End Using
        Assert.True(GuiSupport.WaitFor(Function() ServerHost.IsServing))
        ' A blank remote password box saves the hash of the blank password (the page's own rule).
        Dim saved = ServerHost.Settings.ToJson()
        saved.Members.Remove("Remote_Password")
        ' The comparison is on encoded JSON text, with the password member removed, against the
        ' settings taken before the test.
        Assert.Equal(original, saved.EncodeJson(False, 0))
    End Sub

    <Fact>
    Public Sub AListenAddressThatIsAlsoASlaveIsRefused()
        ' The same loopback address on port 53 is put both in the listen list and in the slave
        ' list. The dialog must refuse this with one message and stay open, and the server's slave
        ' list must not gain the address.
        Launcher.AppStartup.ServerOptions.ListenEndpoints.Add(New DnsEndpoint With {.Kind = DnsEndpoint.EndpointType.DNS, .Address = SdnsIPv4.Loopback, .Port = 53})
        Launcher.AppStartup.ServerOptions.SlaveAddresses.Add(SdnsIPv4.Loopback)
        Using dlg As New Launcher.OptionsDialog
            dlg.Show()
            Dim texts = GuiSupport.Answering(Sub() dlg.OkButton.PerformClick())
            Assert.Equal(DialogResult.None, dlg.DialogResult)
            Assert.Single(texts)
        End Using
        Assert.DoesNotContain(SdnsIPv4.Loopback, ServerHost.Settings.SlaveAddresses)
    End Sub

    <Fact>
    Public Sub EveryNodeShowsItsOwnPageAndEveryPageHasANode()
        Using dlg As New Launcher.OptionsDialog
            dlg.Show()
            ' This is a breadth-first walk: each node's children are appended to nodes, and the
            ' index runs until it catches up, so every level is visited.
            Dim nodes = dlg.NavigationTree.Nodes.Cast(Of TreeNode).ToList, i = 0
            While i < nodes.Count
                nodes.AddRange(nodes(i).Nodes.Cast(Of TreeNode))
                i += 1
            End While
            Dim shown As New HashSet(Of Launcher.OptionsPanelBase)
            For Each node In nodes
                dlg.NavigationTree.SelectedNode = node
                ' Each selection must leave exactly one page visible. The set's size equalling
                ' Pages.Length shows the nodes together reach every page.
                shown.Add(Assert.Single(dlg.Pages, Function(p) p.Visible))
            Next
            Assert.Equal(dlg.Pages.Length, shown.Count)
        End Using
    End Sub

    <Fact>
    Public Sub PagesRefuseBadInput()
        Dim msg As String = ""
        Dim ctl As Control = Nothing
        Using p As New Launcher.TtlSettingsPage
            p.LoadSettings(Launcher.AppStartup.ServerOptions)
            p.EnableCheckBox.Checked = True
            p.NegativeTtlCheckBox.Checked = True
            ' A negative TTL above the maximum TTL (3600 against 60) is refused, and the negative
            ' TTL control is named as the one at fault.
            p.MaxTtlControl.Value = 60
            p.NegativeTtlControl.Value = 3600
            p.ValidateInput(msg, ctl)
            Assert.Same(p.NegativeTtlControl, ctl)
        End Using
        ' msg and ctl are reset so each page's result is read on its own.
        msg = "" : ctl = Nothing
        Using p As New Launcher.ListenSettingsForm
            p.LoadSettings(Launcher.AppStartup.ServerOptions)
            p.Ipv4Enable.Checked = False
            p.Ipv6Enable.Checked = False
            p.ValidateInput(msg, ctl)
            Assert.Equal("You must select at least one IP protocol", msg)
        End Using
        msg = "" : ctl = Nothing
        Using p As New Launcher.DnsUpstreamSettingsControl
            p.LoadSettings(Launcher.AppStartup.ServerOptions)
            p.EnableCheckBox.Checked = True
            p.ServerBox.Text = "ftp://dns.example/"
            p.ValidateInput(msg, ctl)
            Assert.Equal("The URL must start with ""http://"" or ""https://""", msg)
            msg = ""
            p.ServerBox.Text = "https://dns.example/"
            p.AuthModeBox.SelectedIndex = 3
            p.BootstrapIpsCheckBox.Checked = False
            p.UserNameBox.Text = "host1.example.com"
            ' With the URL fixed, a user name that is a host name passes, and one with a space
            ' gets the FQDN message.
            p.ValidateInput(msg, ctl)
            Assert.Equal("", msg)
            p.UserNameBox.Text = "host 1.example.com"
            p.ValidateInput(msg, ctl)
            Assert.Equal("Not a valid FQDN", msg)
        End Using
        msg = "" : ctl = Nothing
        Using p As New Launcher.ReportOptionPage
            p.LoadSettings(Launcher.AppStartup.ServerOptions)
            ' The report page is reached through its only check box and its only IP box; 300 is
            ' out of range for an IPv4 octet.
            p.Controls.OfType(Of CheckBox).Single.Checked = True
            p.Controls.OfType(Of ctlIP).Single.Text = "300.1.2.3"
            p.ValidateInput(msg, ctl)
            Assert.Equal("Invalid syslog server IP address", msg)
        End Using
    End Sub

End Class
