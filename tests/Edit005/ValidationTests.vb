Imports DnsRecords
Imports System.Windows.Forms
Imports WelviLix.SimpleDNS
Imports Xunit

''' <summary>What the dialogs and models refuse, as their code does.</summary>
<Collection("GUI port")>
Public Class ValidationTests

    Private Shared ReadOnly Zone As DomName = DomName.Parse("example.com", False)

    ''' <summary>
    ''' Opens the dialog on a fresh record of the given type as a new record, requires that it
    ''' refuses the entry, and returns the message box texts shown on the way.
    ''' </summary>
    Private Shared Function Refused(ByVal dlg As RecordEditorBase, ByVal type As DNSRecType, ByVal fill As Action) As List(Of String)
        Dim msgs As List(Of String) = Nothing
        Assert.False(EditWith(dlg, DnsRecords.DnsRecord.Create(Zone, type), True, fill, msgs))
        Return msgs
    End Function

    <Fact>
    Public Sub RecordDialogsRefuseBadEntries()
        Dim host As New IpAddressPage
        ' An empty address is refused with exactly one message.
        Assert.Single(Refused(host, DNSRecType.A, Sub() host.IPAddressInput.Text = ""))
        Dim host2 As New IpAddressPage
        ' An octet above 255 is refused the same way.
        Assert.Single(Refused(host2, DNSRecType.A, Sub() host2.IPAddressInput.Text = "192.0.2.300"))
        Dim mx As New DnsRecordEditor
        Assert.Single(Refused(mx, DNSRecType.MX, Sub() mx.ExchangeTextBox.Text = ""))
        Dim naptr As New ServiceRecordEditor
        ' With only the flags set, the single message is about the missing replacement.
        Assert.Equal("Replacement is required", Refused(naptr, DNSRecType.NAPTR, Sub() naptr.FlagsBox.Text = "U").Single())
        Dim tlsa As New DnsTlsaEditor.TlsaRecordDialog
        ' An empty port is reported before any other field.
        Assert.Equal("Port number is required", Refused(tlsa, DNSRecType.TLSA, Sub() tlsa.txtPort.Text = "").Single())
        Dim tlsa2 As New DnsTlsaEditor.TlsaRecordDialog
        ' Every other field is valid, so the only complaint is the certificate data: g is not a
        ' hex digit.
        Assert.Equal("Invalid hexadecimal data in Certificate Association Data", Refused(tlsa2, DNSRecType.TLSA, Sub()
                                                                                                                    tlsa2.txtPort.Text = "25"
                                                                                                                    tlsa2.ddProtocol.Text = "tcp"
                                                                                                                    tlsa2.txtUsage.Text = "3"
                                                                                                                    tlsa2.txtSelector.Text = "1"
                                                                                                                    tlsa2.txtMatch.Text = "1"
                                                                                                                    tlsa2.txtCert.Text = "0g"
                                                                                                                End Sub).Single())
        Dim tlsa3 As New DnsTlsaEditor.TlsaRecordDialog
        ' 70000 is above 65535, the largest port number.
        Assert.Equal("Invalid port number", Refused(tlsa3, DNSRecType.TLSA, Sub() tlsa3.txtPort.Text = "70000").Single())
        Dim named As New IpAddressPage
        Assert.Equal("Name is not a valid domain name", Refused(named, DNSRecType.A, Sub()
                                                                                          ' A 64-character label is one more than DNS allows
                                                                                          ' in a label, so the name is refused even though the
                                                                                          ' address is valid.
                                                                                          named.txtName.Text = New String("x"c, 64) & ".example.com"
                                                                                          named.IPAddressInput.Text = "192.0.2.1"
                                                                                      End Sub).Single())
        Dim ttl As New IpAddressPage
        Assert.Equal("TTL is not valid", Refused(ttl, DNSRecType.A, Sub()
                                                                         ttl.IPAddressInput.Text = "192.0.2.1"
                                                                         ' EditWith changes the record's TTL only when it is
                                                                         ' 0, so the zero here comes from the dialog's own
                                                                         ' TTL control.
                                                                         ttl._tbTTL.Value = 0
                                                                     End Sub).Single())
    End Sub

    <Fact>
    Public Sub AddressEntryRefusesABadAddressAndAReversedRange()
        ' Each case is mode, start and end: a blank mode means a single address and r a range; the
        ' first case has an octet above 255, the second ends below its start.
        For Each c In {({"", "192.0.2.300", ""}), ({"r", "192.0.2.20", "192.0.2.10"})}
            Dim msgs As List(Of String)
            Using dlg As New IpEntryDialog
                msgs = Drive(Sub() dlg.ShowDialog(), Sub(f)
                                                          dlg.RangeRadio.Checked = c(0) = "r"
                                                          dlg.StartAddress.Text = c(1)
                                                          dlg.EndAddress.Text = c(2)
                                                      End Sub, Function(f) CType(dlg.AcceptButton, Button))
                ' Drive sets Cancel on a dialog still open after OK, so a refused entry never ends
                ' as OK.
                Assert.NotEqual(DialogResult.OK, dlg.DialogResult)
            End Using
            ' Each case shows exactly one message, chosen by its mode.
            Assert.Equal(If(c(0) = "r", "'To' ip must be larger than or equal to 'from' ip", "Invalid IP address"), msgs.Single())
        Next
    End Sub

    <Fact>
    Public Sub BulkUpdateRefusesTheSameOldAndNewAddress()
        Using dlg As New RecordOptionsForm
            Dim msgs = Drive(Sub() dlg.ShowDialog(), Sub(f)
                                                          dlg.TopRadioButton.Checked = True
                                                          dlg.OkButton.PerformClick()
                                                          dlg.GetPrimaryIp.Text = "192.0.2.1"
                                                          dlg.GetSecondaryIp.Text = "192.0.2.1"
                                                      End Sub, Function(f) dlg.OkButton)
            ' The same address as old and new keeps the dialog from closing with OK.
            Assert.NotEqual(DialogResult.OK, dlg.DialogResult)
            ' The single message shown is the dialog's text for equal old and new addresses, taken
            ' from the string table.
            Assert.Equal(StringTable.GetString(-1683164309), msgs.Single())
        End Using
    End Sub

    <Fact>
    Public Sub SerialAdvancesToTodayOrByOne()
        ' Today's serial is the date's digits followed by 01; a serial of 1 lies below it, so the
        ' next serial jumps straight to today's.
        Dim today = New SerialNumbers.SerialNumber(CUInt(Now.Year * 1000000 + Now.Month * 10000 + Now.Day * 100 + 1))
        Assert.Equal(today, New SerialNumbers.SerialNumber(1UI).NextSerial())
        ' A serial already five past today's value only grows by one.
        Assert.Equal(New SerialNumbers.SerialNumber(CUInt(today) + 6UI), New SerialNumbers.SerialNumber(CUInt(today) + 5UI).NextSerial())
    End Sub

    <Fact>
    Public Sub SignerRefusesWithoutAZoneKeyAndWithAnAlias()
        ' Kind KEY serves as the key-signing key and ZONE as the zone-signing key; with only the
        ' KEY kind in the list, preparing fails.
        Dim ksk As New DnsKeyTools.DnsKeyPair(DnsKeyTools.DnsKeyPair.KeyKind.KEY, DnsKeyTools.DnsAlgorithm.DSA, 1024)
        Dim zsk As New DnsKeyTools.DnsKeyPair(DnsKeyTools.DnsKeyPair.KeyKind.ZONE, DnsKeyTools.DnsAlgorithm.DSA, 1024)
        Dim err As String = Nothing
        Dim signer As New DnsSigning.ZoneSigner With {.ZoneName = Zone, .SigningKeys = New List(Of DnsKeyTools.DnsKeyPair) From {ksk}}
        Assert.False(signer.TryPrepare({Soa("example.com", 1UI)}, err))
        Assert.StartsWith("Keys do not include any ZSK", err)
        signer = New DnsSigning.ZoneSigner With {.ZoneName = Zone, .SigningKeys = New List(Of DnsKeyTools.DnsKeyPair) From {ksk, zsk}}
        ' With both keys present the zone passes the key check, and the ALIAS record at the apex
        ' is what stops it.
        Assert.False(signer.TryPrepare({Soa("example.com", 1UI), Rec("example.com", DNSRecType.ALIAS, 300, DomName.Parse("www.example.net", False).GetBytes())}, err))
        Assert.StartsWith("Zone contains one or more ALIAS records", err)
    End Sub

    <Fact>
    Public Sub RecordsFromTheServerMustBeWhole()
        Dim data = ZoneRequests.EncodeRecords({Rec("www.example.com", DNSRecType.A, 300, {192, 0, 2, 1})})
        ' Cutting off the last 6 bytes leaves the A record incomplete, and decoding from offset 0
        ' throws a plain Exception instead of returning part of the data.
        Dim ex = Assert.Throws(Of Exception)(Sub() ZoneRequests.DecodeRecords(data.Take(data.Length - 6).ToArray(), 0))
        Assert.Equal("Bad record data from the server", ex.Message)
    End Sub

End Class
