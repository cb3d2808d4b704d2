Imports WelviLix.SimpleDNS
Imports Xunit

' The client record model's rules: reading RDATA from messages, the look-up tool's display
' (LookupParser.SayRec) and the text forms the record classes parse.
Public Class RecordRulesTests

    ' One record read from a message by DNSPacketReader, as the look-up tool shows it.
    Private Shared Function Say(type As DNSRecType, data As Byte(), Optional name As String = "example.com") As String
        ' The record is built in wire form with TTL 300 and the given owner name. The SRV and TLSA
        ' calls pass an underscore name in place of the default.
        Dim rr = ClientTestKit.RR(name, type, 300, data)
        Dim rec = DNSRec_Unknown.CreateNew(DomName.Root, type)
        ' TryParseRec fills the holder from the whole message. A False here fails the test before
        ' any display is compared.
        Assert.True(New DNSPacketReader(rr, rr.Length, 0).TryParseRec(rec))
        ' SayRec's output is brought to LF line ends, so the expected strings need only vbLf.
        Dim s = LookupParser.SayRec(rec, True).Replace(vbCrLf, vbLf)
        ' Every record in these tests has TTL 300, so its display line is asserted to be the last
        ' one.
        Assert.EndsWith("    TTL = 300 (5 minutes)" & vbLf, s)
        ' Everything up to the first line break is dropped and the TTL line is removed. That
        ' leaves only the per-type data lines, e.g. two lines for AFSDB.
        Return s.Substring(s.IndexOf(vbLf) + 1).Replace("    TTL = 300 (5 minutes)" & vbLf, "")
    End Function

    <Fact>
    Public Sub HostNameRecords()
        ' Each host-name type shows one labelled name. The later types show each field on its own
        ' line, in RDATA order.
        Assert.Equal("    DNS server: ns1.example.com" & vbLf, Say(DNSRecType.NS, RData(DNSRecType.NS, "ns1.example.com")))
        Assert.Equal("    Alias for: example.com" & vbLf, Say(DNSRecType.CNAME, RData(DNSRecType.CNAME, "example.com")))
        Assert.Equal("    Points to: host.example.com" & vbLf, Say(DNSRecType.PTR, RData(DNSRecType.PTR, "host.example.com")))
        ' AFSDB's numeric subtype 1 is shown with its meaning in brackets.
        Assert.Equal("    Subtype: 1 (AFS volume location server)" & vbLf & "    Database server: afs.example.com" & vbLf,
                     Say(DNSRecType.AFSDB, RData(DNSRecType.AFSDB, "1", "afs.example.com")))
        Assert.Equal("    Responsible person: admin@example.com" & vbLf & "    TXT-Record: info.example.com" & vbLf,
                     Say(DNSRecType.RP, RData(DNSRecType.RP, "admin@example.com", "info.example.com")))
        Assert.Equal("    Priority: 10" & vbLf & "    Weight: 5" & vbLf & "    Port: 5060" & vbLf & "    Target host: sip.example.com" & vbLf,
                     Say(DNSRecType.SRV, RData(DNSRecType.SRV, "10", "5", "5060", "sip.example.com"), "_sip._tcp.example.com"))
        ' SOA timers take TTL units; the serial does not.
        Assert.Equal("    Primary DNS server: ns1.example.com" & vbLf & "    Responsible person: hostmaster@example.com" & vbLf &
                     "    Serial number: 2024010101" & vbLf & "    Refresh interval: 3600" & vbLf & "    Retry interval: 600" & vbLf &
                     "    Expire interval: 1209600" & vbLf & "    Default / minimum TTL: 300" & vbLf,
                     Say(DNSRecType.SOA, RData(DNSRecType.SOA, "ns1.example.com", "hostmaster@example.com", "2024010101", "1h", "10m", "2w", "300")))
        ' As the SOA display above shows, 1h, 10m and 2w become 3600, 600 and 1209600 (14 ×
        ' 86400), while the serial and 300 stay as given.
        Dim soa = DNSRec_Unknown.CreateNew(DomName.Root, DNSRecType.SOA)
        ' TryParseStringData takes the seven fields in display order. A unit suffix on the serial
        ' (third field) fails the whole parse.
        Assert.False(soa.TryParseStringData({"ns1.example.com", "hostmaster@example.com", "1h", "1", "1", "1", "1"}))
        ' An unknown suffix, here x on the refresh interval, also fails the parse.
        Assert.False(soa.TryParseStringData({"ns1.example.com", "hostmaster@example.com", "1", "1x", "1", "1", "1"}))
    End Sub

    <Fact>
    Public Sub AddressTextAndBinaryRecords()
        ' The IPv6 address comes back in compressed text form.
        Assert.Equal("    IPv6 address: 2001:db8::1" & vbLf, Say(DNSRecType.AAAA, RData(DNSRecType.AAAA, "2001:db8::1")))
        ' An A record's text form refuses an IPv6 address.
        Assert.False(DNSRec_Unknown.CreateNew(DomName.Root, DNSRecType.A).TryParseStringData({"2001:db8::1"}))
        ' Each TXT string gets its own quoted line, and a space inside a string is kept.
        Assert.Equal("    Text: ""one""" & vbLf & "    Text: ""two words""" & vbLf, Say(DNSRecType.TXT, RData(DNSRecType.TXT, "one", "two words")))
        Assert.Equal("    CPU type: ""x86""" & vbLf & "    Operating system: ""Linux""" & vbLf, Say(DNSRecType.HINFO, RData(DNSRecType.HINFO, "x86", "Linux")))
        ' NSAP and ATMA take hex; a bad digit is refused.
        Assert.Equal("    NSAP address: 47000580FFFF" & vbLf, Say(DNSRecType.NSAP, RData(DNSRecType.NSAP, "47000580ffff")))
        ' Lower-case hex is accepted (NSAP shows it upper-case above), but a non-hex digit fails
        ' the parse.
        Assert.False(DNSRec_Unknown.CreateNew(DomName.Root, DNSRecType.NSAP).TryParseStringData({"4x"}))
        ' ATMA format 1 is shown as its label in brackets, followed by the number.
        Assert.Equal("    ATMA address: (E164) 15551234" & vbLf, Say(DNSRecType.ATMA, RData(DNSRecType.ATMA, "1", "15551234")))
        ' A NAPTR regexp makes the replacement the root.
        Assert.Equal("    Order: 100" & vbLf & "    Preference: 10" & vbLf & "    Flags: ""u""" & vbLf & "    Services: ""E2U+sip""" & vbLf &
                     "    Reg. Exp.: ""!^.*$!sip:info@example.com!""" & vbLf & "    Replacement: <root>" & vbLf,
                     Say(DNSRecType.NAPTR, RData(DNSRecType.NAPTR, "100", "10", "u", "E2U+sip", "!^.*$!sip:info@example.com!", "other.example.com")))
        ' TLSA association data is shown in lower-case hex, unlike NSAP's upper-case form.
        Assert.Equal("    Cert. usage: 3" & vbLf & "    Selector: 1" & vbLf & "    Matching type: 1" & vbLf & "    Certificate ass. data: abcdef" & vbLf,
                     Say(DNSRecType.TLSA, Hex("030101ABCDEF"), "_443._tcp.example.com"))
        ' CAA flags are shown with their name. The value is quoted while the tag is not.
        Assert.Equal("    Flags: 128 (Issuer Critical)" & vbLf & "    Tag: issue" & vbLf & "    Value: ""ca.example""" & vbLf,
                     Say(DNSRecType.CAA, Hex("80 05 6973737565 63612e6578616d706c65")))
        ' A type number the display has no layout for shows only the length of its RDATA.
        Assert.Equal("    [3 bytes of data]" & vbLf, Say(CType(999, DNSRecType), Hex("010203")))
    End Sub

    <Fact>
    Public Sub DnssecRecords()
        Dim key = Hex("0101 03 08 03010001ABCDEF")
        ' The public key is the base64 of the bytes after the first four (flags, protocol,
        ' algorithm). The key tag comes from DnsSec.CalcKeyTag itself, so this checks the display
        ' and not the tag arithmetic. Flags 257 name both of its bits.
        Assert.Equal("    Flags: 257 (Zone Key, Secure Entry Point)" & vbLf & "    Protocol:3" & vbLf & "    Algorithm: 8 (RSA/SHA-256)" & vbLf &
                     "    Public key: " & Convert.ToBase64String(key, 4, key.Length - 4) & vbLf &
                     "    Key tag (calculated): " & DnsSec.CalcKeyTag(key) & vbLf, Say(DNSRecType.DNSKEY, key))
        ' The DS digest is shown as plain lower-case hex.
        Assert.Equal("    Key tag: 12345" & vbLf & "    Algorithm: 8 (RSA/SHA-256)" & vbLf & "    Digest type: 2 (SHA-256)" & vbLf & "    Digest: 00112233" & vbLf,
                     Say(DNSRecType.DS, Hex("3039 08 02 00112233")))
        ' The NSEC type bitmap is listed as type mnemonics in ascending type-number order.
        Assert.Equal("    Next: www.example.com" & vbLf & "    Types: A MX RRSIG NSEC" & vbLf,
                     Say(DNSRecType.NSEC, Hex("03777777076578616d706c6503636f6d00 0006 40 01 00 00 00 03")))
        ' A non-zero priority gives Service mode. Each parameter gets its own line, and alpn's
        ' list is joined with a comma and space.
        Assert.Equal("    Mode: Service" & vbLf & "    Priority: 1" & vbLf & "    Domain name: example.com" & vbLf &
                     "    Parameter: alpn = h2, h3" & vbLf & "    Parameter: ipv4hint = 192.0.2.1" & vbLf,
                     Say(DNSRecType.HTTPS, Hex("0001 00 0001 0006 026832 026833 0004 0004 c0000201")))
        ' Priority 0 gives Alias mode: the target is shown as an alias and no priority line is
        ' printed.
        Assert.Equal("    Mode: Alias" & vbLf & "    Alias for: svc.example.com" & vbLf,
                     Say(DNSRecType.HTTPS, Hex("0000 03737663076578616d706c6503636f6d00")))
    End Sub

    <Fact>
    Public Sub LocSouthAndWestOfZero()
        ' Angles are in thousandths of an arc second: 33 × 3600000 + 52 × 60000 + 30500 is 33° 52'
        ' 30.500", made negative for south, and 151° 12' is made negative for west. Altitude, size
        ' and precisions are in centimetres, so -2550 is -25.50 m and 1000000 is 10000.00 m.
        Dim loc As New DNSRec_LOC With {.Data_Latitude = -(33 * 3600000 + 52 * 60000 + 30500), .Data_Longitude = -(151 * 3600000 + 12 * 60000),
            .Data_Altitude = -2550, .Data_Size = 100, .Data_HorPrec = 1000000, .Data_VerPrec = 1000}
        ' The negative latitude reads back unchanged.
        Assert.Equal(-(33 * 3600000 + 52 * 60000 + 30500), loc.Data_Latitude)
        ' The list form drops zero seconds, so the longitude shows only degrees and minutes.
        Assert.Equal("33 52 30.500 S 151 12 W -25.50m", loc.DataToListFormat(False))
        ' The same record, written to wire form by Data and read back, shows each field on a
        ' labelled line in meters.
        Assert.Equal("    Latitude: 33 52 30.500 S" & vbLf & "    Longitude: 151 12 W" & vbLf & "    Altitude: -25.50 Meters" & vbLf &
                     "    Size: 1.00 Meters" & vbLf & "    Horizontal precision: 10000.00 Meters" & vbLf & "    Vertical precision: 10.00 Meters" & vbLf,
                     Say(DNSRecType.LOC, loc.Data))
        ' Zero and one thousandth of a second test the shortest forms.
        loc.Data_Latitude = 0
        loc.Data_Longitude = 1
        ' Argument 0 picks the latitude. Zero degrees prints without minutes or seconds, followed
        ' by N.
        Assert.Equal("0 N", loc.DataToString(0))
        ' Argument 1 picks the longitude. One thousandth of a second forces zero-padded minutes
        ' and seconds.
        Assert.Equal("0 00 00.001 E", loc.DataToString(1))
    End Sub

End Class
