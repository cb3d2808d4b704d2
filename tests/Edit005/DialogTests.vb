Imports DnsRecords
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>Each record dialog's job: the entry goes into the record in its wire form.</summary>
<Collection("GUI port")>
Public Class DialogTests

    ''' <summary>
    ''' Owner name for every record created in this class; the TLSA test shows a dialog replacing it
    ''' with a name built from its own fields.
    ''' </summary>
    Private Shared ReadOnly Zone As DomName = DomName.Parse("example.com", False)

    <Fact>
    Public Sub HostDialogMakesAnAOrAaaaRecord()
        ' The record starts as type A, yet typing an IPv6 address turns it into AAAA, so the
        ' dialog takes the address family from the text rather than keeping the type it was opened
        ' with.
        Dim r = DnsRecords.DnsRecord.Create(Zone, DNSRecType.A)
        Dim dlg As New IpAddressPage
        ' EditWith gives the record a TTL of 3600 when it has none, opens the dialog as a new
        ' record, clicks OK after the fill and returns what EditRecord reported.
        Assert.True(EditWith(dlg, r, True, Sub() dlg.IPAddressInput.Text = "2001:db8::7"))
        Assert.Equal(DNSRecType.AAAA, r.RecType)
        Assert.Equal("2001:db8::7", CType(r, IpSettings).GetIP().ToString())
    End Sub

    <Fact>
    Public Sub MailExchangerDialogKeepsPreferenceAndHost()
        Dim r = DnsRecords.DnsRecord.Create(Zone, DNSRecType.MX)
        Dim dlg As New DnsRecordEditor
        Assert.True(EditWith(dlg, r, True, Sub() dlg.ExchangeTextBox.Text = "mail.example.com"))
        ' The fill never sets a preference, so the 10 checked here is the value the dialog
        ' supplies by itself.
        Assert.Equal(10US, CType(r, DnsRecordItem).Preference)
        Assert.Equal("mail.example.com", CType(r, DnsRecordItem).HostName.ToString(False))
    End Sub

    <Fact>
    Public Sub DomainDialogChangesTheTarget()
        Dim r = CType(DnsRecords.DnsRecord.Create(Zone, DNSRecType.NS), DnsRecordData)
        r.ContentText = DomName.Parse("ns1.example.com", False)
        Dim dlg As New DomainRecordForm
        ' Passing False edits an existing record: only the target changes, and the type stays NS.
        Assert.True(EditWith(dlg, r, False, Sub() dlg.DomainBox.Text = "ns2.example.net"))
        Assert.Equal(DNSRecType.NS, r.RecType)
        Assert.Equal("ns2.example.net", r.ContentText.ToString(False))
        ' A new record keeps the type it is added as.
        Dim ptr = CType(DnsRecords.DnsRecord.Create(Zone, DNSRecType.PTR), DnsRecordData)
        Dim newDlg As New DomainRecordForm
        Assert.True(EditWith(newDlg, ptr, True, Sub() newDlg.DomainBox.Text = "host.example.com"))
        Assert.Equal(DNSRecType.PTR, ptr.RecType)
    End Sub

    <Fact>
    Public Sub NaptrDialogWritesTheRecordData()
        Dim r = CType(DnsRecords.DnsRecord.Create(Zone, DNSRecType.NAPTR), NaptrRecord)
        Dim dlg As New ServiceRecordEditor
        Assert.True(EditWith(dlg, r, True, Sub()
                                                dlg.OrderBox.Text = "100"
                                                dlg.PreferenceBox.Text = "10"
                                                dlg.FlagsBox.Text = "U"
                                                dlg.ServicesBox.Text = "E2U+sip"
                                                dlg.RegexpBox.Text = "!^.*$!sip:info@example.com!"
                                            End Sub))
        ' Order and preference are read from the text boxes as 16-bit numbers.
        Assert.Equal(100US, r.Order())
        Assert.Equal(10US, r.Preference())
        Assert.Equal("E2U+sip", r.Services().ToString())
        Assert.Equal("!^.*$!sip:info@example.com!", r.Regexp().ToString())
        ' No replacement was entered; with a regexp given, the record is accepted and holds the
        ' root name as its replacement.
        Assert.True(r.Replacement().IsRoot())
    End Sub

    <Fact>
    Public Sub TlsaDialogNamesTheRecordAfterPortProtocolAndHost()
        Dim r = DnsRecords.DnsRecord.Create(Zone, DNSRecType.TLSA)
        Dim dlg As New DnsTlsaEditor.TlsaRecordDialog
        Assert.True(EditWith(dlg, r, True, Sub()
                                                dlg.txtPort.Text = "443"
                                                dlg.ddProtocol.Text = "TCP"
                                                dlg.txtServer.Text = "www.example.com"
                                                dlg.txtUsage.Text = "3"
                                                dlg.txtSelector.Text = "1"
                                                dlg.txtMatch.Text = "1"
                                                dlg.txtCert.Text = "abcd 01"
                                            End Sub))
        ' The owner name is built as _port._protocol.host, with the protocol text TCP lowered to
        ' tcp, and it replaces the zone name the record was created with.
        Assert.Equal("_443._tcp.www.example.com", r.Name.ToString(False))
        ' The data is usage, selector and matching type (3, 1, 1) followed by the certificate hex,
        ' where the space in "abcd 01" is skipped, giving AB CD 01.
        Assert.Equal(New Byte() {3, 1, 1, &HAB, &HCD, 1}, CType(r, TlsaRecord).Data)
    End Sub

    <Fact>
    Public Sub AddressEntryDialogGivesARange()
        Dim spec As IPRange = Nothing
        Using dlg As New IpEntryDialog
            ' The entry dialog is not a record editor, so its result is caught from the first
            ' argument of its Accept event rather than through EditWith.
            AddHandler dlg.Accept, Sub(s, c, e) spec = s
            ' Drive clicks the form's AcceptButton once the fill has chosen range mode and typed
            ' both ends.
            Drive(Sub() dlg.ShowDialog(), Sub(f)
                                               dlg.RangeRadio.Checked = True
                                               dlg.StartAddress.Text = "192.0.2.10"
                                               dlg.EndAddress.Text = "192.0.2.20"
                                           End Sub, Function(f) CType(dlg.AcceptButton, Windows.Forms.Button))
        End Using
        Assert.True(spec.IsRange())
        ' A range prints as its two ends joined by a hyphen.
        Assert.Equal("192.0.2.10-192.0.2.20", spec.ToString())
    End Sub

End Class
