Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Plugin
Imports Xunit

Public Class DhcpOptionsTests

    ''' <summary>
    ''' An address counts as inside the subnet when its text begins with 192.168.1.; the dialogs'
    ''' subnet checks use this.
    ''' </summary>
    Private Shared ReadOnly InLan As OptionsUI.IPinSubNetDG = Function(ip) ip.ToString.StartsWith("192.168.1.")

    ''' <summary>The plug-in's page as the GUI's plug-in editor sets it up, in a shown form.</summary>
    Private Shared Function ShowPage(host As Form) As DhcpOptionsUI
        Dim page = CType(New DHCPPlugIn().GetOptionsUI(Guid.NewGuid, Nothing), DhcpOptionsUI)
        page.GetServerIPs = Function() New List(Of OptionsUI.IPandSubnet) From {
            New OptionsUI.IPandSubnet With {.IPAddr = SdnsIP.Parse("10.1.2.3"), .SubnetMaskSize = 16}}
        host.Controls.Add(page)
        ' The host is shown before any Answering call, so it is among that call's initial forms
        ' and is never answered or closed.
        host.Show()
        Return page
    End Function

    <Fact>
    Public Sub PageAndOptionsDialogEditAConfigThatIsSavedAndReadBack()
        Using host As New Form
            Dim page = ShowPage(host)
            ' Nothing loads an empty config. Each field below is then set as a user would type it.
            page.LoadData(Nothing)
            ' Picking the only server address also gives the /16 mask that the saved config
            ' reports.
            page.cmbServerIP.SelectedIndex = 0
            page.txtSuffix.Text = "office.example"
            page.txtFrom.Text = "10.1.5.1"
            page.txtTo.Text = "10.1.5.99"
            ' Two answers run in turn: one for the options dialog, then one for the DNS address
            ' dialog its Add button opens. The second runs inside the first dialog's modal loop,
            ' and once it closes the first answer goes on to ClickOK.
            Answering(Sub() page.btnOptions.PerformClick(),
                      Sub(f)
                          Dim o = CType(f, frmDhcpOptions)
                          o.txtLeaseTime.Value = 7200
                          o.txtGateway.Text = "10.1.0.1"
                          o.tabsOptions.SelectedTab = o.tabDNS
                          ClickStrip(o.btnsDNS, 0)
                          ClickOK(o)
                      End Sub,
                      Sub(f)
                          CType(f, frmDNSIP).txtIP.Text = "192.0.2.1"
                          ClickOK(f)
                      End Sub)
            ' The page must validate before SaveData. The saved text is then loaded to check each
            ' field.
            Assert.True(page.ValidateData())
            Dim cfg = dhcpConfig.Load(page.SaveData())
            Assert.Equal("10.1.2.3", cfg.ServerIP.ToString)
            Assert.Equal(16, cfg.SubNetMaskSize)
            Assert.Equal("10.1.5.99", cfg.ScopeTo.ToString)
            Assert.Equal(7200, cfg.DefOptions.LeaseTime)
            Assert.Equal("10.1.0.1", cfg.DefOptions.Gateway.ToString)
            Assert.Equal("192.0.2.1", Assert.Single(cfg.DefOptions.DnsServers).ToString)
            ' Loading the saved text back fills the page again; the suffix is checked here.
            page.LoadData(cfg.Save())
            Assert.Equal("office.example", page.txtSuffix.Text)
        End Using
    End Sub

    <Fact>
    Public Sub RoutesAndDnsServersAreAddedOrderedAndRemoved()
        Using f As New frmDhcpOptions With {.IPinSubNet = InLan}
            Dim os As New DhcpOptionsSet With {.ID = 3, .Name = "phones"}
            os.DnsServers.Add(SdnsIPv4.Parse("192.0.2.1"))
            os.DnsServers.Add(SdnsIPv4.Parse("192.0.2.2"))
            f.LoadData(os)
            f.Show()
            f.tabsOptions.SelectedTab = f.tabRoutes
            Answering(Sub() ClickStrip(f.btnsRoutes, 0),
                      Sub(d)
                          Dim r = CType(d, frmRoute)
                          r.txtDest.Text = "10.20.30.40"
                          r.cmbMask.SelectedIndex = 16
                          r.txtRouter.Text = "192.168.1.9"
                          ClickOK(r)
                      End Sub)
            Assert.Equal("255.255.0.0 (/16)", f.lstRoutes.Items(0).SubItems(1).Text)
            f.tabsOptions.SelectedTab = f.tabDNS
            f.lstDNS.SelectedIndex = 1
            f.btnDnsUp.PerformClick()
            ClickStrip(f.btnsDNS, 2)
            Dim saved = f.SaveData()
            Assert.Equal("phones", saved.Name)
            Assert.Equal("192.0.2.1", Assert.Single(saved.DnsServers).ToString)
            Dim rt = Assert.Single(saved.Routes)
            Assert.Equal("10.20.0.0", rt.DestFirstIP.ToString)
            Assert.Equal("192.168.1.9", rt.Router.ToString)
        End Using
    End Sub

    ''' <summary>Each setting the options dialog refuses on OK, with its message; the dialog stays open.</summary>
    <Fact>
    Public Sub OptionsDialogRefusesBadSettings()
        ' Each case spoils one field of an otherwise valid group: a blank name, 29 seconds (one
        ' below the minimum), an IPv6 gateway, a gateway outside 192.168.1., a TFTP server that is
        ' not an address, and a non-ASCII boot file name.
        Dim cases As New List(Of Tuple(Of Action(Of frmDhcpOptions), String)) From {
            Tuple.Create(Of Action(Of frmDhcpOptions), String)(Sub(f) f.txtGName.Text = " ", "Group name is required"),
            Tuple.Create(Of Action(Of frmDhcpOptions), String)(Sub(f) f.txtLeaseTime.Value = 29, "Invalid lease time (minimum 30 seconds)"),
            Tuple.Create(Of Action(Of frmDhcpOptions), String)(Sub(f) f.txtGateway.Text = "::1", "Gateway IP address is invalid"),
            Tuple.Create(Of Action(Of frmDhcpOptions), String)(Sub(f) f.txtGateway.Text = "10.0.0.1", "Gateway IP address is not a valid client address in this subnet"),
            Tuple.Create(Of Action(Of frmDhcpOptions), String)(Sub(f) f.txtTFTP.Text = "tftp", "TFTP server IP address is invalid"),
            Tuple.Create(Of Action(Of frmDhcpOptions), String)(Sub(f) f.txtBootFile.Text = "bööt.img", "Invalid characters in boot file name (ASCII only)")}
        For Each c In cases
            ' A new dialog is used for each case, so each refusal is the only message seen.
            Using f As New frmDhcpOptions With {.IPinSubNet = InLan}
                f.LoadData(New DhcpOptionsSet With {.ID = 1, .Name = "g"})
                f.Show()
                c.Item1.Invoke(f)
                Dim texts As New List(Of String)
                ' The only form opened is the refusal's message box, whose text is kept. The
                ' dialog was shown before Answering, so it is left alone.
                Answering(Sub() f.btnOK.PerformClick(), MessageInto(texts))
                Assert.Equal(c.Item2, Assert.Single(texts))
                ' The dialog is still visible, so OK was refused.
                Assert.True(f.Visible)
            End Using
        Next
    End Sub

    ''' <summary>The address and route dialogs refuse bad addresses; the options dialog refuses duplicates and routers outside the subnet.</summary>
    <Fact>
    Public Sub AddressAndRouteDialogsRefuseBadEntries()
        ' One list gathers the messages of every Answering call below, in order.
        Dim texts As New List(Of String)
        Using f As New frmDhcpOptions With {.IPinSubNet = InLan}
            Dim os As New DhcpOptionsSet
            os.DnsServers.Add(SdnsIPv4.Parse("192.0.2.1"))
            os.Routes.Add(New dhcpRoute With {.DestFirstIP = SdnsIPv4.Parse("10.0.0.0"), .MaskSize = 8, .Router = SdnsIPv4.Parse("192.168.1.9")})
            f.LoadData(os)
            f.Show()
            f.tabsOptions.SelectedTab = f.tabDNS
            For Each ip In {"192.0.2", "192.0.2.1"}
                Answering(Sub() ClickStrip(f.btnsDNS, 0),
                          Sub(d)
                              CType(d, frmDNSIP).txtIP.Text = ip
                              ClickOK(d)
                          End Sub, MessageInto(texts))
            Next
            f.tabsOptions.SelectedTab = f.tabRoutes
            For Each rt In {({"10.0.0", "192.168.1.9"}), ({"10.0.0.0", "192.168.1.9"}), ({"172.16.0.0", "192.168.2.9"})}
                Answering(Sub() ClickStrip(f.btnsRoutes, 0),
                          Sub(d)
                              Dim r = CType(d, frmRoute)
                              r.txtDest.Text = rt(0)
                              r.cmbMask.SelectedIndex = 8
                              r.txtRouter.Text = rt(1)
                              ClickOK(r)
                          End Sub, MessageInto(texts))
            Next
            ' None of the refused entries was added.
            Assert.Equal(1, f.lstDNS.Items.Count)
            Assert.Equal(1, f.lstRoutes.Items.Count)
        End Using
        Assert.Equal({"IP address is invalid", "IP address is already in the list", "Destination IP address is invalid",
                      "Route is already in the list", "Router IP address is not a valid address in DHCP subnet"}, texts)
    End Sub

    ''' <summary>What the plug-in's page refuses, with its message.</summary>
    <Theory>
    <InlineData("", "x.example", "10.1.5.1", "DHCP server IP address is required")>
    <InlineData("10.1.2", "x.example", "10.1.5.1", "DHCP server IP address is invalid")>
    <InlineData("10.1.2.3", " ", "10.1.5.1", "DNS domain name is required")>
    <InlineData("10.1.2.3", ".", "10.1.5.1", "DNS domain name is invalid")>
    <InlineData("10.1.2.3", "x.example", "10.2.0.1", "Start of IP address range is not a valid client address in DHCP subnet")>
    <InlineData("10.1.2.3", "x.example", "10.1.255.255", "Start of IP address range is not a valid client address in DHCP subnet")>
    <InlineData("10.1.2.3", "x.example", "10.1.6.1", "Start of IP address range is after its end")>
    Public Sub PageRefusesMissingOrBadSettings(server As String, suffix As String, from As String, expected As String)
        Using host As New Form
            Dim page = ShowPage(host)
            page.LoadData(Nothing)
            page.cmbMask.SelectedIndex = 16
            page.cmbServerIP.Text = server
            page.txtSuffix.Text = suffix
            page.txtFrom.Text = from
            page.txtTo.Text = "10.1.5.99"
            Dim texts As New List(Of String)
            ' ValidateData returns False and opens exactly one message box, whose text is
            ' compared.
            Answering(Sub() Assert.False(page.ValidateData()), MessageInto(texts))
            Assert.Equal(expected, Assert.Single(texts))
        End Using
    End Sub

End Class
