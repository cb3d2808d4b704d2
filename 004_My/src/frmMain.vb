Imports System.Net
Imports WelviLix.SimpleDNS
Imports System.Xml
Imports System.IO

Partial Friend Class frmMain

    ''' <summary>
    ''' Transaction ID of the last socket query. DoLookup3 increments it before building each
    ''' packet, and ParseResponse compares it with the first two bytes of a UDP reply. A reply with
    ''' a different ID is ignored and the code keeps waiting.
    ''' </summary>
    Private ReqID As Integer = 0
    ''' <summary>
    ''' Copy of DefType taken when a lookup starts. Every later step reads this copy, so picking
    ''' another menu entry while a lookup runs does not change how that lookup is sent or parsed.
    ''' </summary>
    Private ReqType As WelviLix.SimpleDNS.DNSRecType
    ''' <summary>
    ''' Lookup type selected in the menus. The value 65535, cast to DNSRecType, is used throughout
    ''' this form to mean WHOIS.
    ''' </summary>
    Private DefType As WelviLix.SimpleDNS.DNSRecType = WelviLix.SimpleDNS.DNSRecType.A
    ''' <summary>
    ''' True while the WHOIS server is chosen automatically. ParseWHOIS clears it when it follows a
    ''' referral, so at most one referral is followed per lookup.
    ''' </summary>
    Private LUWhoIsAuto As Boolean
    ''' <summary>
    ''' Lookup progress shared by the UI thread and the background work: 0 idle, 1 resolving the
    ''' server name, 2 TCP connect pending, 3 request sent and waiting for data. bgw_DoWork,
    ''' bgw_RunWorkerCompleted, ConnCallBack and btnStop_Click all branch on it.
    ''' </summary>
    Private State As Byte
    ''' <summary>
    ''' Set by DoLookUp. It is true for protocol index 1 or 2, for zone transfers and for WHOIS, and
    ''' decides between the stream path and the UDP path in every later step.
    ''' </summary>
    Private TCPLookup As Boolean
    ''' <summary>
    ''' Holds one complete DNS message for ParseResponse. UDP fills it directly. TCP fills it
    ''' through GetRespFromTCPBuf, which replaces it with a larger array when a framed message does
    ''' not fit.
    ''' </summary>
    Private RespBuf(8191) As Byte
    ''' <summary>
    ''' Raw bytes gathered from the TCP stream, which may hold several length-prefixed DNS messages
    ''' or a whole WHOIS reply. DoLookup3 also uses it as the send buffer. The receive loops enlarge
    ''' it with ReDim Preserve.
    ''' </summary>
    Private TCPBuf(16384) As Byte
    ''' <summary>
    ''' Number of valid bytes at the start of TCPBuf. DoLookUp resets it to 0, and GetRespFromTCPBuf
    ''' lowers it as messages are taken out.
    ''' </summary>
    Private TCPBufLen As Integer
    Private RespLen As Integer
    Private RespEP As EndPoint
    ''' <summary>
    ''' Zone transfer progress, counted by SOA records: 0 none seen, 1 the opening SOA seen, 2 the
    ''' closing SOA seen. A zone transfer is complete only at 2.
    ''' </summary>
    Private ZTState As Integer
    Private LUDomain As String
    ''' <summary>
    ''' Server for the current lookup: DNS server name or IP, WHOIS host, or DoH URL. DoDoHLookup
    ''' cuts it down to the URL path, and ParseWHOIS replaces it with a referral host.
    ''' </summary>
    Private LUServer As String
    Private ServerIP As System.Net.IPAddress
    ''' <summary>
    ''' Socket error caught by bgw_DoWork, kept so the completion handler on the UI thread can
    ''' report it. Nothing means the failure was not a socket error, or the peer closed the stream.
    ''' </summary>
    Private bgwSoEx As Net.Sockets.SocketException
    Private mnuLookupOther As ToolStripMenuItem
    Private btnLookupOther As ToolStripMenuItem
    Private WS As System.Net.Sockets.Socket
    Private TcpStream As System.IO.Stream
    ''' <summary>
    ''' Widest width the lookup button has had. SetLookUpType pads shorter captions out to this
    ''' width so the toolbar does not shift when the caption changes.
    ''' </summary>
    Private btnLookupMaxWidth As Integer
    ''' <summary>
    ''' Background operation currently pending. btnStop_Click sets Cancelled on it, which stops
    ''' WorkBag callbacks and makes DoDoHLookup return quietly.
    ''' </summary>
    Private CurWorkBag As WorkBag


    Public Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        SaveLayout()
    End Sub

    ''' <summary>
    ''' Writes the view flags and all four history lists to lookup.layout.json under UserDataDir.
    ''' LoadLayout reads these exact keys back, so a key renamed here must also be renamed there.
    ''' </summary>
    Private Sub SaveLayout()
        Dim layout As New Json.Object
        layout.Add("IDNNative", mnuIDN.Checked)
        layout.Add("Show_Options", mnuOptions.Checked)
        layout.Add("Show_ToolBar", mnuViewToolbar.Checked)
        layout.Add("Show_StatusBar", mnuViewStatusbar.Checked)
        SaveHistory(ddDomain, "LookupHistory", layout)
        SaveHistory(ddDNSServer, "DnsServerHistory", layout)
        SaveHistory(ddDoHUrl, "DoHUrlHistory", layout)
        SaveHistory(ddWhoIsServer, "WhoIsServerHistory", layout)
        ' The False argument overwrites the file instead of appending to it, so each save replaces
        ' the whole layout.
        My.Computer.FileSystem.WriteAllText(UserDataDir & "\lookup.layout.json", layout.EncodeJson(True, 0), False)
    End Sub

    ''' <summary>
    ''' Copies the combo items in list order into a JSON array under the given key. After
    ''' UpdateHistory has run, the most recent entry comes first.
    ''' </summary>
    Private Sub SaveHistory(dd As ComboBox, name As String, obj As Json.Object)
        Dim jarr As New Json.Array
        For Each v As String In dd.Items
            jarr.Add(New Json.String(v))
        Next
        obj.Add(name, jarr)
    End Sub

    ''' <summary>
    ''' Restores view flags and histories from the JSON layout. Only a missing file is caught: it
    ''' seeds the DoH URL list and falls back to the older XML layout. Any other read or parse error
    ''' propagates to the caller.
    ''' </summary>
    Private Sub LoadLayout()
        Dim layout_s As String
        Dim layout As Json.Object
        Try
            layout_s = My.Computer.FileSystem.ReadAllText(UserDataDir & "\lookup.layout.json", System.Text.Encoding.UTF8)
        Catch ex As FileNotFoundException
            ddDoHUrl.Items.Add("https://dns.google.com/dns-query")
            ddDoHUrl.Items.Add("https://chrome.cloudflare-dns.com/dns-query")
            ddDoHUrl.Items.Add("https://doh.opendns.com/dns-query")
            LoadLayout_XML()
            Exit Sub
        End Try
        ' The top-level JSON value is cast to an object. A file whose root is not an object makes
        ' this cast throw.
        layout = CType(Json.Parse(layout_s, 0), Json.Object)
        mnuIDN.Checked = layout.GetBool("IDNNative")
        mnuOptions.Checked = layout.GetBool("Show_Options")
        mnuViewToolbar.Checked = layout.GetBool("Show_ToolBar")
        ' Visibility is assigned directly so the bar matches the loaded flag even when setting
        ' Checked raises no change event.
        Toolbar.Visible = mnuViewToolbar.Checked
        mnuViewStatusbar.Checked = layout.GetBool("Show_StatusBar")
        StatusBar.Visible = mnuViewStatusbar.Checked

        LoadHistory(ddDomain, layout.GetArray("LookupHistory"))
        LoadHistory(ddDNSServer, layout.GetArray("DnsServerHistory"))
        LoadHistory(ddDoHUrl, layout.GetArray("DoHUrlHistory"))
        LoadHistory(ddWhoIsServer, layout.GetArray("WhoIsServerHistory"))
    End Sub

    ''' <summary>
    ''' Appends each array element to the combo. Each element is typed as Json.String, so an element
    ''' of another kind fails in the loop.
    ''' </summary>
    Private Sub LoadHistory(dd As ComboBox, arr As Json.Array)
        For Each s As Json.String In arr
            dd.Items.Add(s.Value)
        Next
    End Sub

    ''' <summary>
    ''' One-time migration from the XML layout. It fails quietly when the file or its config element
    ''' is missing. Otherwise it applies the settings, writes them as JSON and deletes the XML, so
    ''' the next start takes the JSON path.
    ''' </summary>
    Private Sub LoadLayout_XML()
        Dim doc As New XmlDocument
        Dim cfg As XmlElement
        Try
            doc.Load(UserDataDir & "\lookup.layout.xml")
            cfg = CType(doc.GetElementsByTagName("config")(0), XmlElement)
        Catch
            Exit Sub
        End Try

        'load IDNNative
        mnuIDN.Checked = XmlAttributeHelper.GetBoolAttribute(cfg, "IDNNative", True)
        Dim elem As XmlElement = cfg.Item("MainWindow")
        If elem IsNot Nothing Then
            LoadFormStateFromXML(Me, elem)

            ' An old ShowServer attribute forces the options panel open. Without it, the Options
            ' attribute decides.
            If XmlAttributeHelper.GetBoolAttribute(elem, "ShowServer", False) Then
                mnuOptions.Checked = True
            Else
                mnuOptions.Checked = XmlAttributeHelper.GetBoolAttribute(elem, "Options", False)
            End If

            mnuViewToolbar.Checked = XmlAttributeHelper.GetBoolAttribute(elem, "ToolBar", True)
            Toolbar.Visible = mnuViewToolbar.Checked
            mnuViewStatusbar.Checked = XmlAttributeHelper.GetBoolAttribute(elem, "StatusBar", True)
            StatusBar.Visible = mnuViewStatusbar.Checked
        End If
        ' The XML format holds no DoH history, so only three lists are carried over; the DoH list
        ' keeps the defaults added in LoadLayout.
        LoadHistory_XML(ddDomain, cfg.Item("LookupHistory"))
        LoadHistory_XML(ddDNSServer, cfg.Item("DnsServerHistory"))
        LoadHistory_XML(ddWhoIsServer, cfg.Item("WhoIsServerHistory"))

        ' The JSON is written before the XML is deleted. If the write throws, the delete is
        ' skipped and the old settings survive.
        SaveLayout()
        My.Computer.FileSystem.DeleteFile(UserDataDir & "\lookup.layout.xml")
    End Sub

    ''' <summary>
    ''' Adds the text of each "domain" child element. The same child name is used for the server
    ''' lists as well as the domain list.
    ''' </summary>
    Private Sub LoadHistory_XML(ByVal dd As ComboBox, ByVal elem As XmlElement)
        If elem IsNot Nothing Then
            For Each cElem As XmlElement In XmlAttributeHelper.GetChildElementsByName(elem, "domain")
                dd.Items.Add(cElem.InnerText)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Autocomplete is switched off while the list is open and restored when it closes. The other
    ''' three combos follow the same pattern further down.
    ''' </summary>
    Private Sub ddDomain_DropDown(sender As Object, e As EventArgs) Handles ddDomain.DropDown
        ddDomain.AutoCompleteMode = AutoCompleteMode.None
    End Sub

    Private Sub ddDomain_DropDownClosed(sender As Object, e As EventArgs) Handles ddDomain.DropDownClosed
        ddDomain.AutoCompleteMode = AutoCompleteMode.SuggestAppend
    End Sub

    ''' <summary>
    ''' Enter in any of the four combos starts a lookup, but only when the lookup button is enabled,
    ''' that is, when no lookup is running. SuppressKeyPress keeps the key from reaching the
    ''' control.
    ''' </summary>
    Public Sub ddKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ddDomain.KeyDown, ddWhoIsServer.KeyDown, ddDNSServer.KeyDown, ddDoHUrl.KeyDown
        If e.KeyCode = Keys.Enter Then
            If btnLookup.Enabled Then
                e.SuppressKeyPress = True
                DoLookUp()
            End If
        End If
    End Sub

    Public Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyData = Keys.F1 Then
            btnHelp_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Startup order matters. Defaults are set before LoadLayout so saved values win. The DNS
    ''' server is chosen after the history has loaded. The "Other record type" submenus are created
    ''' before AddOtherTypeMenuItem fills them.
    ''' </summary>
    Public Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        SetVisualStyles()

        ' Sets a process-wide callback for certificate checks on HTTPS connections. DoLookup3
        ' passes the same method to its SslStream, so both TLS paths report into the same panel.
        Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf ValCertCallback

        ddRespEnc.SelectedIndex = 0

        ' Setting index 0 raises SelectedIndexChanged, which sets the default port and shows or
        ' hides the DoH controls.
        ddProtocol.SelectedIndex = 0
        ddHttpMethod.SelectedIndex = 0

        Dim width As Integer
        ' Pads narrow buttons to at least 55 pixels, splitting the extra space between the two
        ' sides. Example: width 40 with padding 2+2 gives width = 55-40+4 = 19, so left padding 9
        ' and right padding 10; the content of 36 plus 19 makes 55.
        For Each tbi As ToolStripItem In Toolbar.Items
            If tbi.Width < 55 Then
                If TypeOf tbi Is ToolStripButton OrElse TypeOf tbi Is ToolStripDropDownButton Then
                    width = 55 - tbi.Width + tbi.Padding.Left + tbi.Padding.Right
                    tbi.Padding = New Padding(width \ 2, tbi.Padding.Top, width - width \ 2, tbi.Padding.Bottom)
                End If
            End If
        Next
        ' Taken after the padding pass, so the initial "Look Up" caption sets the starting width
        ' that SetLookUpType keeps.
        btnLookupMaxWidth = btnLookup.Width

        LoadLayout()

        'extract DNS server from the command line
        Dim i As Integer
        Dim t As String
        ' The first argument starting with "@" names the DNS server. When none is found the loop
        ' ends with i equal to Count, including when Count is 0, and that triggers the fallback
        ' below.
        For i = 0 To My.Application.CommandLineArgs.Count - 1
            t = My.Application.CommandLineArgs(i)
            If t.StartsWith("@") Then
                ddDNSServer.Text = t.Substring(1)
                Exit For
            End If
        Next
        If i >= My.Application.CommandLineArgs.Count Then
            ' The first IPv4 DNS address from the network interfaces is used first. The registry
            ' value then overrides it when the key can be read. Any failure there, including a
            ' missing key that leaves reg as Nothing, is swallowed, and the interface address
            ' stays.
            ddDNSServer.Text = GetSystemDNSIP()
            Try
                Dim reg As Microsoft.Win32.RegistryKey
                ' When InstanceID is set, the key path gets an extra subkey named after it.
                reg = My.Computer.Registry.LocalMachine.OpenSubKey("SOFTWARE\WelviLix\Simple DNS Plus" & If(String.IsNullOrEmpty(InstanceID), "", "\" & InstanceID))
                ddDNSServer.Text = CStr(reg.GetValue("DnsIP1"))
                reg.Close()
            Catch ex As Exception
            End Try
        End If

        ' Common record types go straight onto both the menu and the button drop-down.
        For Each rt As WelviLix.SimpleDNS.DNSRecType In {
                WelviLix.SimpleDNS.DNSRecType.A,
                WelviLix.SimpleDNS.DNSRecType.AAAA,
                WelviLix.SimpleDNS.DNSRecType.MX,
                WelviLix.SimpleDNS.DNSRecType.NS,
                WelviLix.SimpleDNS.DNSRecType.PTR,
                WelviLix.SimpleDNS.DNSRecType.SOA,
                WelviLix.SimpleDNS.DNSRecType.TXT}
            AddMenuItem(WelviLix.SimpleDNS.ModuleDNSRecTypes.Name(rt) & "-record (" & WelviLix.SimpleDNS.ModuleDNSRecTypes.LongName(rt) & ")", rt)
        Next
        ' The cast relies on Add(text) creating a ToolStripMenuItem for a drop-down menu. The
        ' later AddOtherTypeMenuItem calls need both fields.
        mnuLookupOther = CType(mnuLookup.DropDown.Items.Add("Other record type"), ToolStripMenuItem)
        btnLookupOther = CType(btnLookup.DropDown.Items.Add("Other record type"), ToolStripMenuItem)

        For Each rt As WelviLix.SimpleDNS.DNSRecType In {
                WelviLix.SimpleDNS.DNSRecType.AFSDB,
                WelviLix.SimpleDNS.DNSRecType.CAA,
                WelviLix.SimpleDNS.DNSRecType.CERT,
                WelviLix.SimpleDNS.DNSRecType.CNAME,
                WelviLix.SimpleDNS.DNSRecType.DHCID,
                WelviLix.SimpleDNS.DNSRecType.DLV,
                WelviLix.SimpleDNS.DNSRecType.DNAME,
                WelviLix.SimpleDNS.DNSRecType.DNSKEY,
                WelviLix.SimpleDNS.DNSRecType.DS,
                WelviLix.SimpleDNS.DNSRecType.HINFO,
                WelviLix.SimpleDNS.DNSRecType.HTTPS,
                WelviLix.SimpleDNS.DNSRecType.LOC,
                WelviLix.SimpleDNS.DNSRecType.NAPTR,
                WelviLix.SimpleDNS.DNSRecType.NSEC,
                WelviLix.SimpleDNS.DNSRecType.NSEC3,
                WelviLix.SimpleDNS.DNSRecType.NSEC3PARAM,
                WelviLix.SimpleDNS.DNSRecType.RP,
                WelviLix.SimpleDNS.DNSRecType.RRSIG,
                WelviLix.SimpleDNS.DNSRecType.SRV,
                WelviLix.SimpleDNS.DNSRecType.TLSA
            }
            AddOtherTypeMenuItem(WelviLix.SimpleDNS.ModuleDNSRecTypes.Name(rt) & "-record (" & WelviLix.SimpleDNS.ModuleDNSRecTypes.LongName(rt) & ")", rt)
        Next
        ' A text of "-" is added as a separator between the record types and the special lookups.
        ' Its Tag is 0.
        AddMenuItem("-", CType(0, WelviLix.SimpleDNS.DNSRecType))
        AddMenuItem("Any DNS Record", WelviLix.SimpleDNS.DNSRecType.ANY)
        AddMenuItem("Zone Transfer (AXFR)", WelviLix.SimpleDNS.DNSRecType.AXFR)
        AddMenuItem("BIND Version", WelviLix.SimpleDNS.DNSRecType.BINDVERSION)
        ' WHOIS is not a DNS record type, so it gets the marker 65535. DoLookUp, SetLookUpType and
        ' the receive code test for this exact value.
        AddMenuItem("WHOIS", CType(65535, WelviLix.SimpleDNS.DNSRecType))

        ddDomain.Focus()
    End Sub

    ''' <summary>
    ''' Adds one entry to both the main menu and the button drop-down. Each copy carries the record
    ''' type in its Tag and shares LookUpType_click.
    ''' </summary>
    Friend Sub AddMenuItem(ByVal txt As String, ByVal rt As WelviLix.SimpleDNS.DNSRecType)
        Dim mnuItem As ToolStripItem
        mnuItem = mnuLookup.DropDown.Items.Add(txt)
        mnuItem.Tag = rt
        AddHandler mnuItem.Click, AddressOf LookUpType_click

        mnuItem = btnLookup.DropDown.Items.Add(txt)
        mnuItem.Tag = rt
        AddHandler mnuItem.Click, AddressOf LookUpType_click
    End Sub

    ''' <summary>
    ''' Same as AddMenuItem, but adds into the two "Other record type" submenus. Those must already
    ''' exist, so this is only valid after frmMain_Load has created them.
    ''' </summary>
    Friend Sub AddOtherTypeMenuItem(ByVal txt As String, ByVal rt As WelviLix.SimpleDNS.DNSRecType)
        Dim mnuItem As ToolStripItem
        mnuItem = mnuLookupOther.DropDownItems.Add(txt)
        mnuItem.Tag = rt
        AddHandler mnuItem.Click, AddressOf LookUpType_click

        mnuItem = btnLookupOther.DropDownItems.Add(txt)
        mnuItem.Tag = rt
        AddHandler mnuItem.Click, AddressOf LookUpType_click
    End Sub

    ''' <summary>
    ''' The clicked item's Tag holds its DNSRecType. Picking a type also starts the lookup at once.
    ''' </summary>
    Public Sub LookUpType_click(ByVal sender As System.Object, ByVal e As EventArgs)
        SetLookUpType(CType(CType(sender, ToolStripMenuItem).Tag, WelviLix.SimpleDNS.DNSRecType))
        DoLookUp()
    End Sub

    ''' <summary>
    ''' Besides storing DefType, this changes the button caption, so its width changes too. The
    ''' padding is then adjusted to keep the width stable.
    ''' </summary>
    Friend Sub SetLookUpType(ByVal LUType As WelviLix.SimpleDNS.DNSRecType)
        'updates the menus etc. to reflect the chosen lookup type
        DefType = LUType
        Select Case DefType
            Case WelviLix.SimpleDNS.DNSRecType.A
                btnLookup.Text = "Look Up"
            Case WelviLix.SimpleDNS.DNSRecType.ANY
                btnLookup.Text = "ANY"
            Case CType(65535, WelviLix.SimpleDNS.DNSRecType)
                btnLookup.Text = "WHOIS"
            Case WelviLix.SimpleDNS.DNSRecType.BINDVERSION
                btnLookup.Text = "BIND v."
            Case Else
                btnLookup.Text = WelviLix.SimpleDNS.ModuleDNSRecTypes.Name(DefType)
        End Select
        ' Clearing the side padding first makes Width below reflect the caption alone.
        btnLookup.Padding = New Padding(0, btnLookup.Padding.Top, 0, btnLookup.Padding.Bottom)

        ' A wider caption raises the stored maximum. A narrower one is padded up to it, with any
        ' odd pixel going to the right. Example: maximum 80 and caption width 51 give 29 spare
        ' pixels, so left 14 and right 15.
        If btnLookup.Width > btnLookupMaxWidth Then
            btnLookupMaxWidth = btnLookup.Width
        Else
            Dim width1 As Integer
            Dim width2 As Integer
            width1 = (btnLookupMaxWidth - btnLookup.Width) \ 2
            width2 = btnLookupMaxWidth - btnLookup.Width - width1
            btnLookup.Padding = New Padding(width1, btnLookup.Padding.Top, width2, btnLookup.Padding.Bottom)
        End If
    End Sub

    Public Sub mnuViewToolbar_CheckStateChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuViewToolbar.CheckStateChanged
        Toolbar.Visible = mnuViewToolbar.Checked
    End Sub

    Public Sub mnuViewStatusbar_CheckStateChanged(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuViewStatusbar.CheckStateChanged
        StatusBar.Visible = mnuViewStatusbar.Checked
    End Sub

    Public Sub mnuHelpSupport_Click(sender As Object, e As EventArgs) Handles mnuHelpSupport.Click
        OpenBrowser("https://vendor.example/support")
    End Sub

    Public Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Public Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click, mnuHelpContents.Click
        ShowHelpTopic("wd_lookup")
    End Sub

    Public Sub ShowHelpTopic(ByVal topicID As String)
        Help.ShowHelp(Nothing, My.Application.Info.DirectoryPath & "\sdnsplus.chm", HelpNavigator.Topic, topicID & ".htm")
    End Sub

    ''' <summary>
    ''' Checks and rewrites the input, picks WHOIS or DNS, checks the server or DoH URL, copies the
    ''' type into ReqType and records history, then hands off to the socket or DoH path. Every early
    ''' exit comes before PrepCmdBars(True), so a rejected request leaves the UI enabled.
    ''' </summary>
    Private Sub DoLookUp()
        Dim dn As WelviLix.SimpleDNS.DomName
        Dim ip As System.Net.IPAddress
        Dim ea() As Byte
        Dim ix As Integer

        ' The cleaned name is written back, so the user sees exactly what is being looked up.
        LUDomain = CleanName(ddDomain.Text)
        ddDomain.Text = LUDomain

        'is this a reverse lookup (user entered an IP address)?
        If (DefType = WelviLix.SimpleDNS.DNSRecType.A Or DefType = WelviLix.SimpleDNS.DNSRecType.PTR) Then
            If System.Net.IPAddress.TryParse(LUDomain, ip) Then
                ea = ip.GetAddressBytes
                If ip.AddressFamily = Net.Sockets.AddressFamily.InterNetwork Then
                    'IPv4
                    SetLookUpType(WelviLix.SimpleDNS.DNSRecType.PTR)
                    DefType = WelviLix.SimpleDNS.DNSRecType.PTR
                    LUDomain = ""
                    For ix = 3 To 0 Step -1
                        LUDomain &= (ea(ix)) & "."
                    Next ix
                    LUDomain &= "in-addr.arpa"
                    ddDomain.Text = LUDomain
                Else
                    'IPv6
                    SetLookUpType(WelviLix.SimpleDNS.DNSRecType.PTR)
                    DefType = WelviLix.SimpleDNS.DNSRecType.PTR
                    LUDomain = ""
                    ' The 16 bytes are walked from last to first, writing the low nibble before
                    ' the high nibble. Example: a last byte of &H1F gives "f.1." at the very start
                    ' of the name. Indexing the hex-digit string returns the matching character.
                    For ix = 15 To 0 Step -1
                        LUDomain &= "0123456789abcdef"(ea(ix) And &HF) & "." & "0123456789abcdef"(ea(ix) >> 4) & "."
                    Next ix
                    LUDomain &= "ip6.arpa"
                    ddDomain.Text = LUDomain
                End If
            End If
        End If

        ' A BIND version query ignores the typed name and always asks for version.bind.
        If DefType = WelviLix.SimpleDNS.DNSRecType.BINDVERSION Then
            LUDomain = "version.bind"
            ddDomain.Text = LUDomain
        End If

        If LUDomain.Length = 0 Then
            Exit Sub
        End If

        ' The third argument True is also passed to DomName.Parse in DoLookup3, DoDoHLookup and
        ' the WHOIS send, so the name is accepted there under the same rule as here.
        If Not WelviLix.SimpleDNS.DomName.TryParse(LUDomain, dn, True) Then
            MessageBox.Show("Invalid domain name!", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        If DefType = CType(65535, WelviLix.SimpleDNS.DNSRecType) Then
            'do a WHOIS
            TabControl1.SelectedTab = tabWHOIS
            LUServer = ddWhoIsServer.Text.Trim
            LUWhoIsAuto = radWhoisAuto.Checked
            ' Automatic mode replaces the typed WHOIS server with one chosen from the domain. The
            ' empty-server check below still applies to the result.
            If LUWhoIsAuto Then SetWHOISServer()
            If LUServer.Length = 0 Then
                mnuOptions.Checked = True
                MessageBox.Show("Please specify WHOIS server", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                ddWhoIsServer.Focus()
                Exit Sub
            End If

            If Strings.Left(LUDomain, 4) = "www." Then
                LUDomain = LUDomain.Substring(4)
                ddDomain.Text = LUDomain
            End If
        Else
            'do a DNS lookup
            TabControl1.SelectedTab = tabDNS

            ' A DNS server is required unless the protocol is DoH (index 3) with the full-URL
            ' option checked. DoH without that option still uses the DNS server box as the address
            ' to connect to.
            If ddProtocol.SelectedIndex <> 3 OrElse Not chkDoHUrl.Checked Then
                LUServer = ddDNSServer.Text.Trim
                If LUServer.Length = 0 Then
                    mnuOptions.Checked = True
                    MessageBox.Show("Please specify DNS server", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ddDNSServer.Focus()
                    Exit Sub
                End If
            End If

            If ddProtocol.SelectedIndex = 3 Then
                ' Zone transfers need a stream connection, so they are refused over DoH.
                If DefType = WelviLix.SimpleDNS.DNSRecType.AXFR Then
                    MessageBox.Show("Cannot do zone transfer over HTTP", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ddDomain.Focus()
                    Exit Sub
                End If
                LUServer = ddDoHUrl.Text.Trim
                ' A URL ending in the "{?dns}" template has it removed, because the GET path
                ' appends its own query.
                If (LUServer.EndsWith("{?dns}")) Then
                    LUServer = LUServer.Substring(0, LUServer.Length - 6)
                    ddDoHUrl.Text = LUServer
                End If
                If LUServer.Length = 0 Then
                    mnuOptions.Checked = True
                    MessageBox.Show("Please specify DoH query URL", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ddDoHUrl.Focus()
                    Exit Sub
                End If
                If Not LUServer.ToLower.StartsWith("http://") AndAlso Not LUServer.ToLower.StartsWith("https://") Then
                    mnuOptions.Checked = True
                    MessageBox.Show("DoH query URL must start with http:// or https://", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ddDoHUrl.Focus()
                    Exit Sub
                End If
                If LUServer.Contains(" ") OrElse LUServer.Length < 9 OrElse Not LUServer.Substring(9).Contains("/") Then
                    mnuOptions.Checked = True
                    MessageBox.Show("Invalid DoH query URL", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ddDoHUrl.Focus()
                    Exit Sub
                End If
                ' A "?" is refused because the GET request builds its query string by appending
                ' "?dns=" to the URL.
                If LUServer.Contains("?") Then
                    mnuOptions.Checked = True
                    MessageBox.Show("DoH query URL may not contain a question mark (?)", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ddDoHUrl.Focus()
                    Exit Sub
                End If
            End If


        End If
        If LUDomain.Length = 0 Then
            Exit Sub
        End If

        ReqType = DefType

        ' Protocol index 1 is plain TCP and index 2 adds TLS in DoLookup3. Zone transfers and
        ' WHOIS use TCP whatever protocol is selected.
        TCPLookup = (ddProtocol.SelectedIndex = 1) Or (ddProtocol.SelectedIndex = 2) Or (ReqType = WelviLix.SimpleDNS.DNSRecType.AXFR) Or (ReqType = CType(65535, WelviLix.SimpleDNS.DNSRecType))

        ' Clears zone-transfer progress and leftover stream bytes from the previous lookup before
        ' any new data arrives.
        ZTState = 0
        TCPBufLen = 0

        PrepCmdBars(True)

        ' The fixed version.bind name is not added to the domain history.
        If ReqType <> WelviLix.SimpleDNS.DNSRecType.BINDVERSION Then
            UpdateHistory(ddDomain)
        End If
        If DefType = CType(65535, WelviLix.SimpleDNS.DNSRecType) Then
            ' The WHOIS server is remembered only when it was typed in manual mode, not when it
            ' was chosen automatically.
            If radWhoisManual.Checked Then
                UpdateHistory(ddWhoIsServer)
            End If
        Else
            If ddProtocol.SelectedIndex < 3 Then
                UpdateHistory(ddDNSServer)
            Else
                UpdateHistory(ddDoHUrl)
            End If
        End If
        txtResult.Text = ""
        pnlTLS.Visible = False

        ' Indexes 0 to 2 use sockets; index 3 uses HTTP.
        If ddProtocol.SelectedIndex < 3 Then
            DoLookUp0()
        Else
            DoDoHLookup()
        End If
    End Sub

    ''' <summary>
    ''' Also called by ParseWHOIS to follow a referral. An IP literal goes straight to DoLookup2.
    ''' Otherwise Parse throws and the Catch starts a background resolve with State 1, and
    ''' bgw_RunWorkerCompleted continues with DoLookup2 once ServerIP is set.
    ''' </summary>
    Private Sub DoLookUp0()
        Try
            ServerIP = System.Net.IPAddress.Parse(LUServer)
            DoLookup2()
        Catch
            'name of server is not an IP address, must resolve first

            StatusLabel.Text = "Resolving IP address of name server " & LUServer
            State = 1

            CurWorkBag = New WorkBag
            CurWorkBag.BeginWork(Me, AddressOf bgw_DoWork, AddressOf bgw_RunWorkerCompleted)
        End Try
    End Sub


    ''' <summary>
    ''' For TCP it starts an asynchronous connect with State 2, and ConnCallBack continues from
    ''' there. For UDP nothing needs to connect, so the request is sent at once.
    ''' </summary>
    Public Sub DoLookup2()
        If TCPLookup Then
            StatusLabel.Text = "Establishing TCP connection with " & ServerNameAndIP()

            WS = New System.Net.Sockets.Socket(ServerIP.AddressFamily, Net.Sockets.SocketType.Stream, Net.Sockets.ProtocolType.Tcp)
            State = 2
            Try
                ' WHOIS connects to the WHOIS port box and everything else to the DNS port box.
                WS.BeginConnect(ServerIP, If(ReqType = CType(65535, WelviLix.SimpleDNS.DNSRecType), Convert.ToInt32(numWhoisPort.Value), Convert.ToInt32(numDnsPort.Value)), AddressOf ConnCallBack, Me)
            Catch ex As Exception
                ' A synchronous failure from BeginConnect is reported the same way as an
                ' asynchronous one.
                ConnCallBackBAD()
            End Try

        Else
            StatusLabel.Text = "Sending DNS request to " & ServerNameAndIP()

            WS = New System.Net.Sockets.Socket(ServerIP.AddressFamily, Net.Sockets.SocketType.Dgram, Net.Sockets.ProtocolType.Udp)
            DoLookup3()
        End If
    End Sub

    ''' <summary>
    ''' Runs on a thread-pool thread, so UI work goes through Invoke. If connecting failed because
    ''' Stop already set State to 0 and closed the socket, the error is dropped.
    ''' </summary>
    Private Sub ConnCallBack(ByVal ar As IAsyncResult)
        Try
            WS.EndConnect(ar)
        Catch ex As Exception
            'if state changed while connecting, user selected stop: do nothing
            If State = 0 Then Exit Sub

            ' The lambda has to return a value for Invoke, which is why ConnCallBackBAD and
            ' DoLookup3 are Functions returning Boolean.
            Invoke(Function() ConnCallBackBAD())
            Exit Sub
        End Try
        Invoke(Function() DoLookup3())
    End Sub

    ''' <summary>
    ''' Returns the form to idle after a failed connect: closes the socket, reports the error and
    ''' re-enables the controls.
    ''' </summary>
    Private Function ConnCallBackBAD() As Boolean
        State = 0
        WS.Close()
        MsgBox("Could not establish TCP connection with server!", MsgBoxStyle.Exclamation, My.Application.Info.Title)
        PrepCmdBars(False)
        ddDomain.Focus()
    End Function

    ''' <summary>
    ''' Sends the request on the socket prepared by DoLookup2, then starts the background receive
    ''' with State 3. WHOIS sends the bare name plus CRLF. DNS optionally wraps the stream in TLS,
    ''' builds the packet, and sends it with a 2-byte length prefix over TCP or as one datagram over
    ''' UDP.
    ''' </summary>
    Public Function DoLookup3() As Boolean
        If ReqType = CType(65535, WelviLix.SimpleDNS.DNSRecType) Then
            StatusLabel.Text = "Sending WHOIS request to " & ServerNameAndIP()

            Dim outBuf As Byte()
            outBuf = System.Text.Encoding.ASCII.GetBytes(WelviLix.SimpleDNS.DomName.Parse(LUDomain, True).ToString(False) & vbCrLf)
            Try
                WS.Send(outBuf)
            Catch
                GoTo Err1
            End Try

        Else
            If TCPLookup Then
                TcpStream = New System.Net.Sockets.NetworkStream(WS)
                If ddProtocol.SelectedIndex = 2 Then
                    ' The certificate is checked through ValCertCallback. The DNS server box text
                    ' is the name sent for authentication, so the certificate is matched against
                    ' what the user typed.
                    Dim SSL As New System.Net.Security.SslStream(TcpStream, False, AddressOf ValCertCallback)
                    Try
                        SSL.AuthenticateAsClient(ddDNSServer.Text)
                    Catch ex As Exception
                        State = 0
                        WS.Close()
                        MsgBox("Error establishing TLS connection with server: " & vbCrLf & ex.Message, vbExclamation, My.Application.Info.Title)
                        PrepCmdBars(False)
                        ddDomain.Focus()
                        Return False
                    End Try
                    TcpStream = SSL
                End If
            End If

            ReqID += 1
            ' The ID wraps from 65535 back to 1, so it always fits the 16-bit header field.
            ' Example: 65535 + 1 = 65536, which becomes 1.
            If ReqID > 65535 Then ReqID = 1

            ' A BIND version query is sent as TXT with 3 rather than 1 as the fourth argument. RD
            ' follows the recursion box. CD is set only when both DO and CD are checked, which
            ' matches chkDO_CheckedChanged clearing CD.
            DNSPacketBuilder.Prep(ReqID, WelviLix.SimpleDNS.DomName.Parse(LUDomain, True), If(ReqType = WelviLix.SimpleDNS.DNSRecType.BINDVERSION, WelviLix.SimpleDNS.DNSRecType.TXT, ReqType), If(ReqType = WelviLix.SimpleDNS.DNSRecType.BINDVERSION, 3, 1),
                If(chkRecur.Checked, DNSPacketBuilder.HdrFlag.RD, DNSPacketBuilder.HdrFlag.None) Or If(chkDO.Checked And chkCD.Checked, DNSPacketBuilder.HdrFlag.CD, DNSPacketBuilder.HdrFlag.None),
                 DNSUtil.DNSOpCode.Query, DNSUtil.DNSRCode.NoError)

            ' EDNS0 adds the payload size from the form and the DO flag.
            If chkEDNS0.Checked Then
                DNSPacketBuilder.AppendEDNS0(Convert.ToInt32(numPayload.Value), chkDO.Checked)
            End If

            StatusLabel.Text = "Sending DNS request to " & ServerNameAndIP()

            Dim b() As Byte = DNSPacketBuilder.GetBytes()
            If TCPLookup Then
                ' DNS over TCP puts a big-endian 2-byte length before the message. Example: a
                ' 300-byte message gives 1 and 44, that is &H01 &H2C. TCPBuf is reused for
                ' sending; TCPBufLen is still 0, so incoming data overwrites it.
                TCPBuf(0) = b.Length >> 8
                TCPBuf(1) = b.Length And &HFF
                Array.Copy(b, 0, TCPBuf, 2, b.Length)
                Try
                    TcpStream.Write(TCPBuf, 0, b.Length + 2)
                Catch
                    GoTo Err1
                End Try
            Else
                Try
                    ' UDP goes to the DNS port box; the reply is read with ReceiveFrom in
                    ' bgw_DoWork.
                    WS.SendTo(b, 0, b.Length, Net.Sockets.SocketFlags.None, New IPEndPoint(ServerIP, Convert.ToInt32(numDnsPort.Value)))
                Catch
                    GoTo Err1
                End Try
            End If
        End If

        StatusLabel.Text = "Waiting for response from " & ServerNameAndIP()
        ' State 3 is set before the background receive starts, because bgw_DoWork picks its branch
        ' from State.
        State = 3
        CurWorkBag = New WorkBag
        CurWorkBag.BeginWork(Me, AddressOf bgw_DoWork, AddressOf bgw_RunWorkerCompleted)

        Exit Function

' Shared exit for every send failure. Err still holds the exception caught just before the GoTo,
' and it supplies the number and text shown.
Err1:
        State = 0
        WS.Close()
        MsgBox("Error sending request: " & vbCrLf & Err.Number & ": " & Err.Description, vbExclamation, My.Application.Info.Title)
        PrepCmdBars(False)
        ddDomain.Focus()
    End Function


    ''' <summary>
    ''' Busy mode disables lookup, domain entry and options, and enables Stop. Idle mode reverses
    ''' that, enables Copy only when there is result text, and resets the status text.
    ''' </summary>
    Public Sub PrepCmdBars(ByVal BusyState As Boolean)
        If BusyState Then
            mnuLookup.Enabled = False
            btnLookup.Enabled = False
            mnuStop.Enabled = True
            btnStop.Enabled = True
            btnCopy.Enabled = False
            ddDomain.Enabled = False
            btnOptions.Enabled = False
            mnuOptions.Enabled = False
            pnlOptions.Enabled = False
        Else
            mnuLookup.Enabled = True
            btnLookup.Enabled = True
            mnuStop.Enabled = False
            btnStop.Enabled = False
            btnCopy.Enabled = (txtResult.Text.Length > 0)
            StatusLabel.Text = "Ready"
            ddDomain.Enabled = True
            btnOptions.Enabled = True
            mnuOptions.Enabled = True
            pnlOptions.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs on a thread pool thread through WorkBag and does only the blocking work for State 1 or
    ''' 3. Bag.Result is True on success. Exceptions are not thrown on; they are stored for
    ''' bgw_RunWorkerCompleted to report on the UI thread.
    ''' </summary>
    Public Sub bgw_DoWork(ByVal bag As WorkBag)
        Try
            Select Case State
                Case 1
                    'resolving server name to IP
                    ServerIP = Dns.GetHostAddresses(LUServer)(0)
                    If bag.Cancelled Then Exit Sub

                Case 3
                    'request sent, waiting for response
                    Dim lr As Integer
                    ' WHOIS has no framing, so the reply is read until the server closes the
                    ' connection and Receive returns 0. Before each read the buffer grows if less
                    ' than ReceiveBufferSize is free. Example: length 16385, 10000 used and 8192
                    ' needed gives 6385 free, so it grows to 24577.
                    If ReqType = CType(65535, WelviLix.SimpleDNS.DNSRecType) Then
                        Do
                            If TCPBuf.Length - TCPBufLen < WS.ReceiveBufferSize Then
                                ReDim Preserve TCPBuf(TCPBuf.Length + WS.ReceiveBufferSize - 1)
                            End If
                            lr = WS.Receive(TCPBuf, TCPBufLen, TCPBuf.Length - TCPBufLen, Net.Sockets.SocketFlags.None)
                            If bag.Cancelled Then Exit Sub
                            If lr = 0 Then Exit Do
                            TCPBufLen += lr
                        Loop
                    ElseIf TCPLookup Then
                        ' DNS over TCP or TLS reads until GetRespFromTCPBuf can take out one whole
                        ' length-prefixed message. Before each read the buffer is enlarged by 1024
                        ' bytes, so the read always has room.
                        Do
                            If TCPBuf.Length >= TCPBufLen Then
                                ReDim Preserve TCPBuf(TCPBuf.Length + 1023)
                            End If
                            lr = TcpStream.Read(TCPBuf, TCPBufLen, TCPBuf.Length - TCPBufLen)
                            If bag.Cancelled Then Exit Sub
                            ' A zero read means the peer closed the stream before a whole message
                            ' arrived. It is reported as a generic receive failure.
                            If lr = 0 Then
                                bgwSoEx = Nothing
                                bag.Result = False
                                Exit Sub
                            End If
                            TCPBufLen += lr
                        Loop While Not GetRespFromTCPBuf()
                    Else
                        ' The endpoint passed to ReceiveFrom must match the socket's address
                        ' family. After the call it holds the sender, which ParseResponse prints.
                        If ServerIP.AddressFamily = Net.Sockets.AddressFamily.InterNetworkV6 Then
                            RespEP = New IPEndPoint(Net.IPAddress.IPv6Any, 0)
                        Else
                            RespEP = New IPEndPoint(Net.IPAddress.Any, 0)
                        End If
                        ' Blocks until one datagram arrives. When Stop closes the socket the call
                        ' throws, and the cancelled bag keeps the completion step from running.
                        RespLen = WS.ReceiveFrom(RespBuf, RespEP)
                    End If
            End Select
            bag.Result = True
        Catch ex As Net.Sockets.SocketException
            bgwSoEx = ex
            bag.Result = False
        Catch ex As Exception
            bgwSoEx = Nothing
            bag.Result = False
        End Try
    End Sub

    ''' <summary>
    ''' Takes the first length-prefixed message out of TCPBuf into RespBuf and shifts any later
    ''' bytes to the front. Example: 310 bytes with a prefix of 300 copies bytes 2 to 301, moves the
    ''' last 8 bytes to offset 0, and leaves TCPBufLen at 8. It returns False while the prefix or
    ''' the message is incomplete.
    ''' </summary>
    Public Function GetRespFromTCPBuf() As Boolean
        If TCPBufLen < 2 Then
            Return False
        End If
        RespLen = (CInt(TCPBuf(0)) << 8 Or TCPBuf(1))
        If RespLen + 2 > TCPBufLen Then
            Return False
        End If
        If RespLen > RespBuf.Length Then
            ' RespBuf is replaced, not preserved, when a message is larger than it; its old
            ' content is not needed because the copy below overwrites it.
            ReDim RespBuf(RespLen - 1)
        End If
        Array.Copy(TCPBuf, 2, RespBuf, 0, RespLen)
        ' Bytes after the message are kept, because a zone transfer can deliver several messages
        ' in one read.
        If TCPBufLen > RespLen + 2 Then
            Array.Copy(TCPBuf, RespLen + 2, TCPBuf, 0, TCPBufLen - RespLen - 2)
        End If
        TCPBufLen -= (RespLen + 2)
        Return True
    End Function


    ''' <summary>
    ''' Runs on the UI thread after bgw_DoWork. Resolving goes on to DoLookup2. A received reply
    ''' goes to ParseWHOIS or ParseResponse. Failures close the socket, report the error and
    ''' re-enable the controls.
    ''' </summary>
    Public Sub bgw_RunWorkerCompleted(ByVal bag As WorkBag)
        If bag.Cancelled Then Exit Sub

        Select Case State
            Case 1
                'resolving server name to IP
                If bag.Result Then
                    DoLookup2()
                Else
                    State = 0
                    MsgBox("Could not resolve server IP address!", vbExclamation, My.Application.Info.Title)
                    PrepCmdBars(False)
                    ddDomain.Focus()
                End If

            Case 3
                'response received
                If bag.Result Then
                    If ReqType = CType(65535, WelviLix.SimpleDNS.DNSRecType) Then
                        ParseWHOIS()
                    Else
                        If TCPLookup Then StatusLabel.Text = "Receiving response from " & ServerNameAndIP()
                        ParseResponse(RespBuf, RespLen)
                    End If
                Else
                    State = 0
                    WS.Close()
                    If bgwSoEx Is Nothing Then
                        MsgBox("Could not receive response!", vbExclamation, My.Application.Info.Title)
                    ElseIf bgwSoEx.SocketErrorCode = Net.Sockets.SocketError.ConnectionReset And (Not TCPLookup) Then
                        MsgBox("DNS server UDP port " & Convert.ToInt32(numDnsPort.Value) & " unreachable!", vbExclamation, My.Application.Info.Title)
                    Else
                        MsgBox("Error receiving response:" & vbCrLf & bgwSoEx.SocketErrorCode & ": " & bgwSoEx.Message, vbExclamation, My.Application.Info.Title)
                    End If
                    PrepCmdBars(False)
                    ddDomain.Focus()
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Moves the current text to the top of the list, removes every other exact match, and keeps at
    ''' most 50 entries. Example: items a, b, c with text b become b, a, c. The match is
    ''' case-sensitive.
    ''' </summary>
    Public Sub UpdateHistory(ByRef ddCtrl As ComboBox)
        Dim text1 As String
        Dim ix As Integer

        text1 = ddCtrl.Text
        ix = 0
        Do While ix < ddCtrl.Items.Count
            If text1 = CType(ddCtrl.Items(ix), String) Then
                ddCtrl.Items.RemoveAt(ix)
            Else
                ix = ix + 1
            End If
        Loop
        ddCtrl.Items.Insert(0, text1)
        ddCtrl.SelectedIndex = 0
        Do While ddCtrl.Items.Count > 50
            ddCtrl.Items.RemoveAt(50)
        Loop
    End Sub

    Public Sub ddDomain_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        ddDomain.Text = CleanName(ddDomain.Text)
    End Sub

    ''' <summary>
    ''' Prints one DNS message: header flags, optional EDNS0 data, and each record. For zone
    ''' transfers it is re-entered for each framed TCP message until the closing SOA, through the
    ''' NextResp and NotCompleteResp labels. DoDoHLookup calls it with the HTTP body.
    ''' </summary>
    Public Sub ParseResponse(buf As Byte(), bufLen As Integer)
NextResp:
        ' Fewer than 12 bytes cannot hold a DNS header, so the code waits for more data.
        If bufLen < 12 Then GoTo NotCompleteResp

        Dim reader As New DNSPacketReader(buf, bufLen, 12)
        Dim rec As DNSRecord
        Dim i As Integer, j As Integer, v As Integer
        Dim dn As WelviLix.SimpleDNS.DomName

        ' The header summary is printed for normal lookups, and only for the first message of a
        ' zone transfer.
        If Not ReqType = WelviLix.SimpleDNS.DNSRecType.AXFR Or ZTState = 0 Then
            If Not reader.IsResponse Then GoTo NotCompleteResp

            If Not TCPLookup AndAlso ddProtocol.SelectedIndex < 3 Then
                v = 0
                ' For UDP, the ID in the first two bytes must match ReqID, or the datagram is
                ' ignored and another is awaited. ExtractUInt16 reads from RespBuf, which is the
                ' buffer passed in on this path.
                If Not ExtractUInt16(v) = ReqID Then GoTo NotCompleteResp
            End If

            If Not TCPLookup AndAlso ddProtocol.SelectedIndex < 3 Then
                AddLine("Response received from " & CType(RespEP, IPEndPoint).Address.ToString & ":")
                AddLine("")
            End If

            AddLine("Authoritative response (AA): " & If(reader.AA, "Yes", "No"))
            AddLine("Recursion available (RA): " & If(reader.RA, "Yes", "No"))
            AddLine("Truncated (TC): " & If(reader.TC, "Yes", "No"))
            If chkEDNS0.Checked And chkDO.Checked Then AddLine("Authentic Data (AD): " & If(reader.AD, "Yes", "No"))

            If reader.RCode <> DNSUtil.DNSRCode.NoError Then
                AddLine("")
                AddLine("Header:")
                AddLine("RCODE " & reader.RCode & " - " & DNSUtil.RCodeDesc(CType(reader.RCode, Byte)))
            End If

            ' SecCt(1) is the answer count. NoError with zero answers is reported as no records
            ' found.
            If reader.RCode = DNSUtil.DNSRCode.NoError AndAlso reader.SecCt(1) = 0 Then
                AddLine("")
                AddLine("Answer section:")
                AddLine("No " & WelviLix.SimpleDNS.ModuleDNSRecTypes.Name(ReqType) & "-Records found for " & LUDomain)
            End If
        End If

        ' Sections are numbered 0 question, 1 answer, 2 authority, 3 additional. Choose is
        ' 1-based, so i picks the matching section name directly.
        For i = 0 To 3
            If i > 0 AndAlso reader.SecCt(i) > 0 AndAlso (Not ReqType = WelviLix.SimpleDNS.DNSRecType.AXFR Or ZTState = 0) Then
                AddLine("")
                AddLine(Choose(i, "Answer", "Authority", "Additional") & " section:")
            End If
            For j = 1 To reader.SecCt(i)
                ' Running out of data before the header's count is reached marks the reply as
                ' incomplete.
                If reader.Remaining <= 0 Then GoTo IncompleteResp
                If i = 0 Then
                    'question section
                    If Not reader.TrySkipDomain() Then GoTo IncompleteResp
                    reader.Skip(4)
                Else
                    ' The last additional record is checked for an EDNS0 OPT record: a root name
                    ' followed by type OPT. If it is one, the class field gives the UDP payload
                    ' size, and DO is the high bit of the flags byte two positions further on. If
                    ' not, the position is rewound so the record parses normally.
                    If i = 3 AndAlso j = reader.SecCt(3) Then
                        'check for OPT (ENDNS0)
                        Dim spos As Integer
                        spos = reader.CurPos
                        If reader.TryReadDomain(dn, False) AndAlso dn.IsRoot AndAlso reader.Remaining >= 10 AndAlso reader.ReadUInt16 = CType(WelviLix.SimpleDNS.DNSRecType.OPT, UInt16) Then
                            AddLine("EDNS0 options:")
                            AddLine("    UDP payload size: " & reader.ReadUInt16)
                            AddLine("    DNSSEC OK (DO flag): " & If((reader.PeekByte(2) And 128) = 128, "Yes", "No"))
                            Continue For
                        End If
                        reader.CurPos = spos
                    End If
                    If Not reader.TryParseRec(rec, True) Then GoTo IncompleteResp

                    ' SOA records mark the start and end of a zone transfer. State 1 is tested
                    ' before state 0 so that one SOA moves the state only one step; the other
                    ' order would take the first SOA straight to 2.
                    If ReqType = WelviLix.SimpleDNS.DNSRecType.AXFR And rec.Type = WelviLix.SimpleDNS.DNSRecType.SOA Then
                        'end of Zone
                        If ZTState = 1 Then
                            ZTState = 2
                        End If
                        If ZTState = 0 Then
                            ZTState = 1
                        End If
                    End If

                    txtResult.Text &= LookupParser.SayRec(rec, mnuIDN.Checked)
                End If
            Next j
        Next i

        ' A zone transfer is finished only after the closing SOA. An error RCODE ends it at once.
        If ReqType = WelviLix.SimpleDNS.DNSRecType.AXFR And ZTState < 2 And reader.RCode = DNSUtil.DNSRCode.NoError Then GoTo NotCompleteResp
GotCompleteResp:
        ' DoH has no socket, so only the socket protocols close WS here.
        If ddProtocol.SelectedIndex < 3 Then WS.Close()
        State = 0
        PrepCmdBars(False)
        ddDomain.Focus()
        Exit Sub

' For a zone transfer, a further message already sitting in TCPBuf is parsed at once. Otherwise a
' new background receive starts, with State still 3.
NotCompleteResp:
        If ReqType = WelviLix.SimpleDNS.DNSRecType.AXFR Then
            If GetRespFromTCPBuf() Then
                buf = RespBuf
                bufLen = RespLen
                GoTo NextResp
            End If
        End If

        'response not complete, receive more:
        CurWorkBag = New WorkBag
        CurWorkBag.BeginWork(Me, AddressOf bgw_DoWork, AddressOf bgw_RunWorkerCompleted)
        Exit Sub

' Incomplete data is flagged in the output and then ends the lookup like a complete response.
IncompleteResp:
        AddLine("*** Incomplete response ***")
        GoTo GotCompleteResp
    End Sub

    ''' <summary>
    ''' Percent-encodes the UTF-8 bytes of s, leaving only ASCII letters, digits and "." as they
    ''' are. Adding 256 before Hex makes sure there are two digits: byte &amp;H0A gives Hex(266) =
    ''' "10A", which becomes "%0A". Example: "a b" gives "a%20b".
    ''' </summary>
    Friend Function URLEncode(s As String) As String
        Dim rvs As String = ""
        Dim b As Byte()

        b = System.Text.Encoding.UTF8.GetBytes(s)

        For i As Integer = 0 To b.Length - 1
            If b(i) >= AscW("0") AndAlso b(i) <= AscW("9") OrElse b(i) >= AscW("A") AndAlso b(i) <= AscW("Z") OrElse b(i) >= AscW("a") AndAlso b(i) <= AscW("z") OrElse b(i) = AscW(".") Then
                rvs &= ChrW(b(i))
            Else
                rvs &= "%" & Hex(b(i) + 256).Substring(1, 2)
            End If
        Next

        Return rvs
    End Function

    ''' <summary>
    ''' Reads a big-endian 16-bit value from RespBuf and advances FromPos by 2. If fewer than two
    ''' bytes remain within RespLen, it returns 0 and leaves FromPos unchanged.
    ''' </summary>
    Public Function ExtractUInt16(ByRef FromPos As Integer) As UInt16
        If FromPos + 2 > RespLen Then Return 0
        ExtractUInt16 = (CType(RespBuf(FromPos), UInt16) << 8) Or RespBuf(FromPos + 1)
        FromPos += 2
    End Function

    Public Sub AddLine(ByVal lStr As String)
        txtResult.Text &= lStr & vbCrLf
    End Sub

    ''' <summary>
    ''' Setting State to 0 makes pending callbacks ignore their errors. Closing the socket unblocks
    ''' a background Receive. Cancelled stops the WorkBag callback chain and makes DoDoHLookup
    ''' return quietly.
    ''' </summary>
    Public Sub btnStop_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuStop.Click, btnStop.Click
        Select Case State
            Case 1
                'resolving
                State = 0
            Case 2, 3
                'connecting or waiting for response
                State = 0
                WS.Close()
        End Select
        CurWorkBag.Cancelled = True
        PrepCmdBars(False)
        ddDomain.Focus()
    End Sub

    ''' <summary>
    ''' Enables each copy and lookup item only when there is a selection or result text for it to
    ''' act on.
    ''' </summary>
    Public Sub PrepCopyMenus(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnCopy.DropDownOpening, mnuEdit.DropDownOpening
        Dim selExists As Boolean = txtResult.SelectionLength > 0
        mnuCopySel.Enabled = selExists
        btnCopySel.Enabled = selExists
        puCopySel.Enabled = selExists
        puLookupSel.Enabled = selExists

        Dim resultExists As Boolean = txtResult.Text.Length > 0
        mnuCopyFull.Enabled = resultExists
        btnCopyFull.Enabled = resultExists
        puCopyFull.Enabled = resultExists
    End Sub

    ''' <summary>
    ''' The popup menu does not open when there is no result text.
    ''' </summary>
    Public Sub puMenu_Opening(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles puMenu.Opening
        If txtResult.Text.Length = 0 Then
            e.Cancel = True
        Else
            PrepCopyMenus(sender, Nothing)
        End If
    End Sub

    Public Sub DoCopyFull(ByVal sender As System.Object, ByVal e As EventArgs) Handles puCopyFull.Click, btnCopyFull.Click, mnuCopyFull.Click
        Try
            My.Computer.Clipboard.SetText(txtResult.Text)
        Catch ex As Exception
            MessageBox.Show("Could not copy result to Windows clipboard." & vbCrLf & vbCrLf & "Error: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub DoCopySel(ByVal sender As System.Object, ByVal e As EventArgs) Handles puCopySel.Click, btnCopySel.Click, mnuCopySel.Click
        Try
            My.Computer.Clipboard.SetText(txtResult.SelectedText)
        Catch ex As Exception
            MessageBox.Show("Could not copy selection to Windows clipboard." & vbCrLf & vbCrLf & "Error: " & ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Sub btnCopy_ButtonClick(sender As Object, e As EventArgs) Handles btnCopy.ButtonClick
        If txtResult.SelectionLength > 0 Then
            DoCopySel(Nothing, Nothing)
        Else
            DoCopyFull(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Starts a new lookup for the selected text after cleaning it. A selection that cleans to
    ''' nothing is ignored.
    ''' </summary>
    Public Sub puLookupSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles puLookupSel.Click
        Dim s As String
        s = CleanName(txtResult.SelectedText)
        If s.Length > 0 Then
            ddDomain.Text = s
            DoLookUp()
        End If
    End Sub


    ''' <summary>
    ''' Picks the WHOIS server automatically. An IP address goes to a fixed server. Otherwise the
    ''' part after the last dot is looked up in whois.dat in the program folder, and whois.nic. plus
    ''' that part is the fallback. A name without a dot leaves LUServer as it was.
    ''' </summary>
    Public Sub SetWHOISServer()
        Dim ix As Integer
        Dim sDomType As String
        Dim t As String

        Try
            ' Parse succeeds only for an IP literal; a domain name throws and falls through to the
            ' top-level-domain search.
            System.Net.IPAddress.Parse(LUDomain)
            LUServer = "whois.arin.net"
            Exit Sub
        Catch
        End Try

        ix = LUDomain.LastIndexOf("."c)
        If ix < 0 Then Exit Sub

        sDomType = LUDomain.Substring(ix + 1)

        Try
            Dim listFile As IO.StreamReader
            listFile = My.Computer.FileSystem.OpenTextFileReader(Application.StartupPath & "\whois.dat")

            Do Until listFile.EndOfStream
                t = listFile.ReadLine
                ' Anything after "#" is a comment. A line is used only if it has a non-empty key
                ' before the first ":", matching the top-level domain exactly, including case; the
                ' server is the text after that colon.
                ix = t.IndexOf("#"c)
                If ix >= 0 Then
                    t = t.Substring(0, ix)
                End If
                ix = t.IndexOf(":"c)
                If ix > 0 AndAlso t.Substring(0, ix) = sDomType Then
                    'found it!
                    LUServer = t.Substring(ix + 1)
                    listFile.Close()
                    Exit Sub
                End If
            Loop
            listFile.Close()
        Catch ex As Exception
        End Try

        LUServer = "whois.nic." & sDomType
    End Sub

    ''' <summary>
    ''' Decodes the raw WHOIS bytes with the chosen encoding and changes every line break to CRLF.
    ''' For two known registry servers in automatic mode, it follows one referral by starting a new
    ''' connection. Otherwise it shows the text and returns to idle.
    ''' </summary>
    Public Sub ParseWHOIS()
        WS.Close()
        Dim delChs() As Char = {Chr(10), Chr(13)}
        Dim sTemp1 As String = ""
        Select Case ddRespEnc.SelectedIndex
            Case 0
                'UTF8
                sTemp1 = System.Text.Encoding.UTF8.GetString(TCPBuf, 0, TCPBufLen)
            Case 1
                'Western-Windows (Western European (Windows)) code page 1252
                sTemp1 = System.Text.Encoding.GetEncoding(1252).GetString(TCPBuf, 0, TCPBufLen)
            Case Else
                ' Only two encodings are offered. Any other index throws here, on the UI thread.
                Throw New Exception("Unexpected response encoding")
        End Select

        Dim sWHOIS As String = ""
        Dim ix As Integer
        ' Each CR, LF or CRLF becomes one CRLF. Mid is 1-based, so Mid(s, ix + 1, 2) reads the two
        ' characters at the 0-based break index. Example: "a" & LF & "b" & CR & LF & "c" becomes
        ' "a", "b", "c" joined by CRLF.
        While sTemp1.Length > 0
            ix = sTemp1.IndexOfAny(delChs)
            If ix < 0 Then
                'last line
                sWHOIS &= sTemp1
                Exit While
            End If
            sWHOIS &= sTemp1.Substring(0, ix) & vbCrLf
            If Strings.Mid(sTemp1, ix + 1, 2) = vbCrLf Then
                sTemp1 = Strings.Mid(sTemp1, ix + 3)
            Else
                sTemp1 = Strings.Mid(sTemp1, ix + 2)
            End If
        End While

        If LUWhoIsAuto Then
            If LUServer = "whois.crsnic.net" Or LUServer = "whois.verisign-grs.com" Then
                ' The value after the 14-character "Whois Server: " label, up to the end of its
                ' line, becomes the new server. Clearing LUWhoIsAuto keeps the second reply from
                ' being followed again.
                ix = InStr(sWHOIS, "Whois Server: ")
                If ix Then
                    sTemp1 = Mid(sWHOIS, ix + 14)
                    ix = InStr(sTemp1, vbCrLf)
                    If ix Then
                        LUServer = Strings.Left(sTemp1, ix - 1)
                        LUWhoIsAuto = False

                        DoLookUp0()
                        Exit Sub
                    End If
                End If
            ElseIf LUServer = "whois.arin.net" Then
                ix = InStr(sWHOIS, "ReferralServer:")
                If ix Then
                    sTemp1 = Mid(sWHOIS, ix + 15)
                    ix = InStr(sTemp1, vbCrLf)
                    If ix Then
                        sTemp1 = Strings.Left(sTemp1, ix - 1).ToLower.Trim
                        If Strings.Left(sTemp1, 8) = "whois://" Then
                            sTemp1 = Mid(sTemp1, 9)
                            If Strings.Right(sTemp1, 3) = ":43" Then sTemp1 = Strings.Left(sTemp1, sTemp1.Length - 3)
                            LUServer = sTemp1
                            LUWhoIsAuto = False

                            DoLookUp0()
                            Exit Sub
                        End If
                    End If
                End If
            End If
        End If
        txtResult.Text = "WHOIS respose received from '" & LUServer & "':" & vbCrLf & vbCrLf & sWHOIS
        PrepCmdBars(False)
        ddDomain.Focus()
    End Sub

    ''' <summary>
    ''' Returns the first IPv4 DNS server address found on any network interface, or an empty string
    ''' if there is none. IPv6 addresses are compared with a fixed prefix, but only an IPv4 address
    ''' is returned.
    ''' </summary>
    Public Function GetSystemDNSIP() As String
        'first check for any fec0:0:0:ffff::1 DNS servers
        Dim direct() As Byte = System.Net.IPAddress.Parse("fec0:000:0000:ffff::1").GetAddressBytes
        Dim current() As Byte
        For Each nic As System.Net.NetworkInformation.NetworkInterface In System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces
            Dim ipip As System.Net.NetworkInformation.IPAddressCollection
            ipip = nic.GetIPProperties.DnsAddresses
            If ipip.Count > 0 Then
                For Each ip As System.Net.IPAddress In ipip
                    If ip.AddressFamily = System.Net.Sockets.AddressFamily.InterNetworkV6 Then
                        current = ip.GetAddressBytes()
                        For i As Integer = 0 To 14
                            If Not direct(i) = current(i) Then
                                Exit For
                            End If
                        Next i
                    Else
                        Return ip.ToString
                    End If
                Next ip
            End If
        Next nic

        Return ""
    End Function

    ''' <summary>
    ''' Status text shows "name (ip)", or just the IP when the server was typed as an IP literal.
    ''' </summary>
    Public Function ServerNameAndIP() As String
        Dim IPstr As String

        IPstr = ServerIP.ToString
        If LUServer = IPstr Then
            ServerNameAndIP = LUServer
        Else
            ServerNameAndIP = LUServer & " (" & IPstr & ")"
        End If
    End Function

    ''' <summary>
    ''' Chooses system or professional toolstrip rendering depending on visual styles and the OS
    ''' major version. It is run again when system colors change.
    ''' </summary>
    Public Sub SetVisualStyles()
        If ToolStripManager.VisualStylesEnabled Then
            'Disable VisualStyles on pre Windows Vista
            If System.Environment.OSVersion.Version.Major >= 6 Then
                ToolStripManager.RenderMode = ToolStripManagerRenderMode.System
                MenuStrip1.BackgroundImage = My.Resources.vista_menubar_back2
                Toolbar.BackgroundImage = My.Resources.vista_menubar_back
            End If
            BackColor = SystemColors.GradientInactiveCaption
        Else
            ToolStripManager.RenderMode = ToolStripManagerRenderMode.Professional
            MenuStrip1.BackgroundImage = Nothing
            Toolbar.BackgroundImage = Nothing
            BackColor = SystemColors.Control
        End If
    End Sub

    Public Sub frmMain_SystemColorsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.SystemColorsChanged
        SetVisualStyles()
    End Sub

    Public Sub mnuLookup_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles btnLookup.ButtonClick, mnuLookup.Click
        DoLookUp()
    End Sub

    ''' <summary>
    ''' This handler and mnuOptions_CheckedChanged keep each other in step. Setting the same Checked
    ''' value again raises no event, so they do not loop.
    ''' </summary>
    Private Sub btnOptions_CheckedChanged(sender As Object, e As EventArgs) Handles btnOptions.CheckedChanged
        pnlOptions.Visible = btnOptions.Checked
        mnuOptions.Checked = btnOptions.Checked
    End Sub


    Private Sub mnuOptions_CheckedChanged(sender As Object, e As EventArgs) Handles mnuOptions.CheckedChanged
        pnlOptions.Visible = mnuOptions.Checked
        btnOptions.Checked = mnuOptions.Checked
    End Sub

    Private Sub chkEDNS0_CheckedChanged(sender As Object, e As EventArgs) Handles chkEDNS0.CheckedChanged
        pnlEDNS0.Enabled = chkEDNS0.Checked
    End Sub

    ''' <summary>
    ''' CD can only be chosen with DO, which matches the flag rule used when the query is built.
    ''' </summary>
    Private Sub chkDO_CheckedChanged(sender As Object, e As EventArgs) Handles chkDO.CheckedChanged
        chkCD.Enabled = chkDO.Checked
        If Not chkDO.Checked Then
            chkCD.Checked = False
        End If
    End Sub

    Private Sub radWhoisAuto_CheckedChanged(sender As Object, e As EventArgs) Handles radWhoisManual.CheckedChanged, radWhoisAuto.CheckedChanged
        ddWhoIsServer.Enabled = radWhoisManual.Checked
    End Sub

    ''' <summary>
    ''' A maximized or minimized window stores its RestoreBounds, so the normal size is saved. The
    ''' bounds are written as "left,top,width,height", the form LoadFormStateFromXML reads.
    ''' </summary>
    Friend Sub SaveFormStateToXML(form As Form, elem As XmlElement)

        If form.WindowState = FormWindowState.Normal Then
            elem.SetAttribute("bounds", form.Left & "," & form.Top & "," & form.Width & "," & form.Height)
        Else
            elem.SetAttribute("bounds", form.RestoreBounds.Left & "," & form.RestoreBounds.Top & "," & form.RestoreBounds.Width & "," & form.RestoreBounds.Height)
        End If
        XmlAttributeHelper.SetBoolAttribute(elem, "maximized", (form.WindowState = FormWindowState.Maximized))
    End Sub

    ''' <summary>
    ''' Used only by the XML migration. A "bounds" attribute without four integers throws here.
    ''' </summary>
    Friend Sub LoadFormStateFromXML(form As Form, elem As XmlElement)
        If elem.HasAttribute("bounds") Then
            Dim bnd() As String = elem.GetAttribute("bounds").Split(New Char() {","c})
            form.Bounds = New Drawing.Rectangle(Integer.Parse(bnd(0)), Integer.Parse(bnd(1)), Integer.Parse(bnd(2)), Integer.Parse(bnd(3)))
            MoveInsideScreenWorkingArea(form)
        End If
        If XmlAttributeHelper.GetBoolAttribute(elem, "maximized", False) Then
            form.WindowState = FormWindowState.Maximized
        End If
    End Sub

    ''' <summary>
    ''' Shrinks the window to fit the working area, then moves it inside. Example: working area
    ''' 0,0,1920,1040 and form 100,900,800,400: the bottom is 1300, more than 1040, so Y becomes
    ''' 640.
    ''' </summary>
    Private Sub MoveInsideScreenWorkingArea(ByVal form As Form)
        Dim s As Screen = Screen.FromControl(form)
        Dim r As Rectangle = form.Bounds

        If r.Width > s.WorkingArea.Width Then
            r.Width = s.WorkingArea.Width
        End If

        If r.Height > s.WorkingArea.Height Then
            r.Height = s.WorkingArea.Height
        End If

        If r.Y < s.WorkingArea.Top Then
            r.Y = s.WorkingArea.Top
        End If

        If r.X < s.WorkingArea.Left Then
            r.X = s.WorkingArea.Left
        End If

        If Not r.Bottom <= s.WorkingArea.Bottom Then
            r.Y = s.WorkingArea.Bottom - r.Height
        End If

        If Not r.Right <= s.WorkingArea.Right Then
            r.X = s.WorkingArea.Right - r.Width
        End If

        form.Bounds = r
    End Sub

    Private Sub ddDNSServer_DropDown(sender As Object, e As EventArgs) Handles ddDNSServer.DropDown
        ddDNSServer.AutoCompleteMode = AutoCompleteMode.None
    End Sub

    Private Sub ddDNSServer_DropDownClosed(sender As Object, e As EventArgs) Handles ddDNSServer.DropDownClosed
        ddDNSServer.AutoCompleteMode = AutoCompleteMode.SuggestAppend
    End Sub

    Private Sub ddDoHUrl_DropDown(sender As Object, e As EventArgs) Handles ddDoHUrl.DropDown
        ddDoHUrl.AutoCompleteMode = AutoCompleteMode.None
    End Sub

    Private Sub ddDoHUrl_DropDownClosed(sender As Object, e As EventArgs) Handles ddDoHUrl.DropDownClosed
        ddDoHUrl.AutoCompleteMode = AutoCompleteMode.SuggestAppend
    End Sub

    Private Sub ddWhoIsServer_DropDown(sender As Object, e As EventArgs) Handles ddWhoIsServer.DropDown
        ddWhoIsServer.AutoCompleteMode = AutoCompleteMode.None
    End Sub

    Private Sub ddWhoIsServer_DropDownClosed(sender As Object, e As EventArgs) Handles ddWhoIsServer.DropDownClosed
        ddWhoIsServer.AutoCompleteMode = AutoCompleteMode.SuggestAppend
    End Sub

    ''' <summary>
    ''' Protocol indexes: 0 and 1 use port 53, 2 uses 853, 3 (DoH) uses 443. The DoH controls and
    ''' the larger minimum sizes apply only at index 3.
    ''' </summary>
    Private Sub ddProtocol_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddProtocol.SelectedIndexChanged

        lblDoHUrl.Visible = ddProtocol.SelectedIndex = 3
        ddDoHUrl.Visible = ddProtocol.SelectedIndex = 3
        lblHttpMethod.Visible = ddProtocol.SelectedIndex = 3
        ddHttpMethod.Visible = ddProtocol.SelectedIndex = 3
        chkDoHUrl.Visible = ddProtocol.SelectedIndex = 3

        If ddProtocol.SelectedIndex < 2 Then
            numDnsPort.Value = 53
        End If
        If ddProtocol.SelectedIndex = 2 Then
            numDnsPort.Value = 853
        End If
        If ddProtocol.SelectedIndex = 3 Then
            numDnsPort.Value = 443
        End If

        TabControl1.MinimumSize = If(ddProtocol.SelectedIndex = 3, New Drawing.Size(0, 495), New Drawing.Size(0, 365))
        pnlOptions.AutoScrollMinSize = If(ddProtocol.SelectedIndex = 3, New Drawing.Size(211, 495), New Drawing.Size(211, 365))

        ' Re-applies the server and port visibility, which depends on both the protocol and the
        ' full-URL option.
        chkDoHUrl_CheckedChanged(Nothing, Nothing)

    End Sub

    Private Sub chkDoHUrl_CheckedChanged(sender As Object, e As EventArgs) Handles chkDoHUrl.CheckedChanged
        ' The DNS server and port are hidden only for DoH with a full URL, the same rule DoLookUp
        ' uses to decide whether a server is required.
        Dim isVisible As Boolean = ddProtocol.SelectedIndex <> 3 OrElse Not chkDoHUrl.Checked
        lblDnsServer.Visible = isVisible
        ddDNSServer.Visible = isVisible
        lblPort.Visible = isVisible
        numDnsPort.Visible = isVisible
    End Sub

    ''' <summary>
    ''' Shows the certificate check result in the TLS panel and lets the connection go on.
    ''' </summary>
    Private Function ValCertCallback(sender As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, errs As System.Net.Security.SslPolicyErrors) As Boolean
        ' Posted, not waited for: under Mono the handshake calls this on a worker thread while the window's thread waits in AuthenticateAsClient.
        BeginInvoke(New MethodInvoker(Sub()
                   pnlTLS.Visible = True
                   If errs = System.Net.Security.SslPolicyErrors.None Then
                       lblCert.Text = "SSL/TLS certificate OK"
                       pnlTLS.BackColor = Drawing.Color.FromArgb(255, 224, 255, 224)
                   Else
                       pnlTLS.BackColor = Drawing.Color.FromArgb(255, 255, 208, 208)
                       If (errs And System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch) = System.Net.Security.SslPolicyErrors.RemoteCertificateNameMismatch Then
                           lblCert.Text = "SSL/TLS certificate name mismatch"
                       ElseIf (errs And System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable) = System.Net.Security.SslPolicyErrors.RemoteCertificateNotAvailable Then
                           lblCert.Text = "SSL/TLS certificate not available"
                       ElseIf (errs And System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors) = System.Net.Security.SslPolicyErrors.RemoteCertificateChainErrors Then
                           lblCert.Text = "SSL/TLS certificate validation failed"
                       End If
                   End If
               End Sub))
        ' Returning True accepts the certificate in every case, so the result is only shown in the
        ' panel and never stops the lookup.
        Return True
    End Function

    ''' <summary>
    ''' Runs one work delegate on a thread-pool thread through delegate BeginInvoke. It then
    ''' marshals the callback to the form's thread with Invoke. Cancelled is checked before each
    ''' step, so a stopped bag never reaches its callback.
    ''' </summary>
    Public Class WorkBag
        Friend Cancelled As Boolean
        Friend Result As Object
        Friend Delegate Sub BagWorkDG(bag As WorkBag)
        Private Delegate Sub BagWorkDG2()
        Private ParentForm As Form
        Private WorkDG As BagWorkDG
        Private CallbackDG As BagWorkDG

        Friend Sub BeginWork(frm As Form, work As BagWorkDG, callback As BagWorkDG)
            If Cancelled Then Exit Sub
            ParentForm = frm
            WorkDG = work
            CallbackDG = callback
            ' The bag itself is passed to the work method, which reports through Result and checks
            ' Cancelled.
            work.BeginInvoke(Me, AddressOf CallBack1, Nothing)
        End Sub

        Private Sub CallBack1(ia As IAsyncResult)
            If Cancelled Then Exit Sub
            WorkDG.EndInvoke(ia)
            If Cancelled Then Exit Sub
            ' Invoke blocks this worker thread until the callback has finished on the form's
            ' thread.
            ParentForm.Invoke(New BagWorkDG2(AddressOf CallBack2))
        End Sub

        Private Sub CallBack2()
            If Cancelled Then Exit Sub
            CallbackDG.Invoke(Me)
        End Sub
    End Class

    ''' <summary>
    ''' DoH lookup. It builds the DNS message with ID 0 and splits the URL into host and path. The
    ''' target is either the typed URL or the DNS server address and port with the path. The message
    ''' goes as a base64url GET query or a POST body. The status, content type, length and response
    ''' flag are checked before ParseResponse. The bag is used only for its Cancelled flag.
    ''' </summary>
    Private Async Sub DoDoHLookup()
        Dim msg As Net.Http.HttpRequestMessage

        DNSPacketBuilder.Prep(0, DomName.Parse(LUDomain, True), If(ReqType = DNSRecType.BINDVERSION, DNSRecType.TXT, ReqType), If(ReqType = DNSRecType.BINDVERSION, 3, 1),
            If(chkRecur.Checked, DNSPacketBuilder.HdrFlag.RD, DNSPacketBuilder.HdrFlag.None) Or If(chkDO.Checked And chkCD.Checked, DNSPacketBuilder.HdrFlag.CD, DNSPacketBuilder.HdrFlag.None),
             DNSUtil.DNSOpCode.Query, DNSUtil.DNSRCode.NoError)

        If chkEDNS0.Checked Then
            DNSPacketBuilder.AppendEDNS0(Convert.ToInt32(numPayload.Value), chkDO.Checked)
        End If

        Dim msgBin As Byte() = DNSPacketBuilder.GetBytes()

        Dim bag As New WorkBag
        ' Registered so Stop can cancel this lookup, even though no WorkBag work runs on this
        ' path.
        CurWorkBag = bag

        Dim url As String = LUServer
        Dim tls As Boolean
        ' DoLookUp has already checked the scheme. After these lines LUServer no longer holds the
        ' scheme, and below it is cut to the path only.
        If LUServer.StartsWith("https://") Then
            tls = True
            LUServer = LUServer.Substring(8)
        Else
            tls = False
            LUServer = LUServer.Substring(7)
        End If
        Dim ix As Integer
        Dim host As String
        ix = LUServer.IndexOf("/")
        host = LUServer.Substring(0, ix).ToLower
        LUServer = LUServer.Substring(ix)
        ix = host.LastIndexOf(":")
        If ix > 0 Then
            host = host.Substring(0, ix)
        End If

        If Not chkDoHUrl.Checked Then
            StatusLabel.Text = "Sending DNS request to " & ddDNSServer.Text
            ' Direct mode connects to the DNS server box and port, keeping the scheme and path of
            ' the DoH URL. A server containing ":" is put in brackets, as an IPv6 literal must be
            ' in a URL.
            url = (If(tls, "https://", "http://")) & If(ddDNSServer.Text.IndexOf(":") >= 0, "[" & ddDNSServer.Text & "]", ddDNSServer.Text) & ":" & numDnsPort.Value & LUServer
        Else
            StatusLabel.Text = "Sending DNS request to " & host
        End If

        If ddHttpMethod.SelectedIndex = 0 Then 'GET
            ' GET sends the message as unpadded base64url: "+" becomes "-", "/" becomes "_", and
            ' trailing "=" is removed.
            url &= "?dns=" & Convert.ToBase64String(msgBin).Replace("+", "-").Replace("/", "_").TrimEnd({"="c})
        End If

        msg = New Net.Http.HttpRequestMessage
        Try
            msg.RequestUri = New Uri(url)
        Catch ex As Exception
            MsgBox("Error sending HTTP request: Invalid URL" & vbCrLf & "(" & url & ")" & vbCrLf & vbCrLf & ex.Message, vbExclamation, My.Application.Info.Title)
            PrepCmdBars(False)
            ddDomain.Focus()
            Exit Sub
        End Try

        If ddHttpMethod.SelectedIndex = 0 Then
            'GET
            msg.Method = Net.Http.HttpMethod.Get
            url &= "?dns=" & Convert.ToBase64String(msgBin).Replace("+", "-").Replace("/", "_").TrimEnd({"="c})
        Else
            'POST
            msg.Method = Net.Http.HttpMethod.Post
            ' POST sends the raw message as the body, with the DNS message media type.
            msg.Content = New Net.Http.ByteArrayContent(msgBin)
            msg.Content.Headers.ContentType = New Net.Http.Headers.MediaTypeHeaderValue("application/dns-message")
        End If

        msg.Headers.Accept.Add(New Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/dns-message"))


        Dim http As New Net.Http.HttpClient()
        If Not chkDoHUrl.Checked Then
            ' In direct mode the Host header carries the host name from the URL, while the
            ' connection goes to the typed server address.
            http.DefaultRequestHeaders.Host = host
        End If

        Dim resp As Net.Http.HttpResponseMessage
        Try
            resp = Await http.SendAsync(msg)
        Catch ex As Exception
            ' An error after Stop is dropped, because the UI has already been reset.
            If bag.Cancelled Then
                Exit Sub
            End If
            Dim msgTxt = ex.Message
            ' Messages of inner exceptions are appended one by one, since the outer message is
            ' often too general to explain the failure.
            While ex.InnerException IsNot Nothing
                ex = ex.InnerException
                msgTxt &= vbCrLf & ex.Message
            End While
            MsgBox("Error sending HTTP request:" & vbCrLf & vbCrLf & msgTxt, vbExclamation, My.Application.Info.Title)
            PrepCmdBars(False)
            ddDomain.Focus()
            Exit Sub
        End Try
        ' Stop pressed while the request was running is honoured here, after the Await.
        If bag.Cancelled Then Exit Sub

        If resp.StatusCode <> Net.HttpStatusCode.OK Then
            MsgBox("Unexpected HTTP response status code received: " & vbCrLf & vbCrLf & CInt(resp.StatusCode) & " " & resp.ReasonPhrase & vbCrLf & vbCrLf & "(Expected status code 200 OK)", vbExclamation, My.Application.Info.Title)
            PrepCmdBars(False)
            ddDomain.Focus()
            Exit Sub
        End If


        If resp.Content.Headers.ContentType.MediaType <> "application/dns-message" Then
            MsgBox("Unexpected HTTP response content-type header received: " & vbCrLf & vbCrLf & resp.Content.Headers.ContentType.MediaType & vbCrLf & vbCrLf & "(Expected 'application/dns-message')", vbExclamation, My.Application.Info.Title)
            PrepCmdBars(False)
            ddDomain.Focus()
            Exit Sub
        End If

        StatusLabel.Text = "Receiving response data..."

        Dim resp_bin As Byte()
        Try
            resp_bin = Await resp.Content.ReadAsByteArrayAsync
        Catch ex As Exception
            If bag.Cancelled Then
                Exit Sub
            End If
            MsgBox("Error receiving HTTP response content:" & vbCrLf & vbCrLf & ex.Message, vbExclamation, My.Application.Info.Title)
            PrepCmdBars(False)
            ddDomain.Focus()
            Exit Sub
        End Try
        If bag.Cancelled Then Exit Sub

        ' A body shorter than the 12-byte DNS header cannot be parsed.
        If resp_bin.Length < 12 Then
            MsgBox("Unexpected HTTP response content length (" & resp_bin.Length & " bytes)" & vbCrLf & vbCrLf & "(Expected at least 12 bytes)", vbExclamation, My.Application.Info.Title)
            PrepCmdBars(False)
            ddDomain.Focus()
            Exit Sub
        End If

        ' The high bit of byte 2 is the DNS QR flag. Without it the body is a query, not a
        ' response.
        If (resp_bin(2) And 128) <> 128 Then
            MsgBox("Invalid DNS response message received - Response flags not set", vbExclamation, My.Application.Info.Title)
            PrepCmdBars(False)
            ddDomain.Focus()
            Exit Sub
        End If

        ' ParseResponse ends the lookup. At protocol index 3 it does not touch the socket.
        ParseResponse(resp_bin, resp_bin.Length)
    End Sub

End Class
