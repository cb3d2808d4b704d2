Imports WelviLix.SimpleDNS
Imports Xunit

Public Class SdnsIPTests

    ''' <summary>
    ''' Valid text must be a complete address: IPv4 needs exactly four parts, each at most 255. An
    ''' IPv6 address with a zone index such as %2 is refused, as is the empty string.
    ''' </summary>
    <Theory>
    <InlineData("192.0.2.1", True)>
    <InlineData("2001:db8::1", True)>
    <InlineData("1.2.3", False)>
    <InlineData("256.1.1.1", False)>
    <InlineData("1.2.3.4.5", False)>
    <InlineData("2001:db8::1%2", False)>
    <InlineData("", False)>
    Public Sub ParseAcceptsOnlyFullAddresses(text As String, valid As Boolean)
        Dim ip As SdnsIP = Nothing
        Assert.Equal(valid, SdnsIP.TryParse(text, ip))
        ' Every accepted case comes back unchanged from ToString, so these inputs are already in
        ' the form the type prints.
        If valid Then Assert.Equal(text, ip.ToString())
    End Sub

    <Fact>
    Public Sub BytesMasksAndOrder()
        Dim v4 = SdnsIP.Parse("10.1.2.3")
        Assert.Equal(New Byte() {10, 1, 2, 3}, v4.GetBytes())
        Assert.Equal("10.1.0.0", v4.MaskFirst(16).ToString())
        Assert.Equal("10.1.255.255", v4.MaskLast(16).ToString())
        Dim v6 = SdnsIP.Parse("2001:db8::1")
        ' The same holds for IPv6 with /64: the last 64 bits are zero for MaskFirst and all ones
        ' for MaskLast.
        Assert.Equal("2001:db8::", v6.MaskFirst(64).ToString())
        Assert.Equal("2001:db8::ffff:ffff:ffff:ffff", v6.MaskLast(64).ToString())
        ' FromBytes rebuilds an equal address from what GetBytes returns.
        Assert.Equal(v6, SdnsIP.FromBytes(v6.GetBytes()))
        Assert.True(v4.CompareTo(v6) < 0)
        Assert.True(SdnsIP.Parse("10.1.2.4").CompareTo(v4) > 0)
        Assert.True(SdnsIPv6.Loopback.IsLoopback() AndAlso SdnsIPv4.Parse("127.0.0.9").IsLoopback())
    End Sub

End Class

Public Class OneAtATimeSyncContextTests

    <Fact>
    Public Sub APostAfterAFailedCallbackStillRuns()
        ' The thread's current context is saved first and put back in Finally, so nothing the
        ' context does to it leaks into other tests.
        Dim saved = Threading.SynchronizationContext.Current
        Try
            Dim ctx As New OneAtATimeSyncContext
            ' Post runs the callback before it returns, so the job's exception comes out of Post
            ' itself.
            Assert.Throws(Of InvalidOperationException)(Sub() ctx.Post(Sub(s) Throw New InvalidOperationException("job failed"), Nothing))
            Dim ran = False
            ' The second Post must still run after the first one threw, so a failed job must not
            ' leave the context stuck; ran is already True on the next line.
            ctx.Post(Sub(s) ran = True, Nothing)
            Assert.True(ran)
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(saved)
        End Try
    End Sub

End Class

Public Class BABuilderTests

    <Fact>
    Public Sub BytesTakenStayWhenTheBuilderIsClearedAndUsedAgain()
        Dim b As New BABuilder(2)
        b.Append(New Byte() {1, 2})
        ' ToBytes must hand out an array that later Clear and Append calls leave alone; the new
        ' bytes 3 and 4 must not overwrite 1 and 2.
        Dim taken = b.ToBytes()
        b.Clear()
        b.Append(New Byte() {3, 4})
        Assert.Equal(New Byte() {1, 2}, taken)
    End Sub

End Class

Public Class DomNameTests

    <Fact>
    Public Sub ParseGivesWireFormAndText()
        ' Parsing lower-cases the labels and drops the trailing dot. GetBytes gives the DNS wire
        ' form: each label is preceded by its length, and the name ends with a zero byte.
        Dim d = DomName.Parse("WWW.Example.com.", False)
        Assert.Equal("www.example.com", d.ToString(False))
        Assert.Equal(New Byte() {3, 119, 119, 119, 7, 101, 120, 97, 109, 112, 108, 101, 3, 99, 111, 109, 0}, d.GetBytes())
        Assert.Equal(3, d.SegmentCount())
        ' Parent drops the leftmost label.
        Assert.Equal("example.com", d.Parent().ToString(False))
        Assert.True(d.EndsWith(DomName.Parse("example.com", False)))
    End Sub

    <Fact>
    Public Sub InvalidNamesAreRefused()
        Dim d As DomName
        ' A 64-character label is one over the 63 limit. Five 60-character labels are each valid,
        ' but their wire form of 5 × 61 + 1 = 306 bytes is over the 255-byte name limit.
        Assert.False(DomName.TryParse(New String("a"c, 64) & ".com", d, False))
        Assert.False(DomName.TryParse(String.Join(".", Enumerable.Repeat(New String("a"c, 60), 5)), d, False))
    End Sub

    <Fact>
    Public Sub IdnRoundTripsThroughPunycode()
        ' With the IDN flag True, Parse turns the non-ASCII label into its xn-- form, and
        ' ToString(True) turns it back.
        Dim d = DomName.Parse("bücher.example", True)
        Assert.Equal("xn--bcher-kva.example", d.ToString(False))
        Assert.Equal("bücher.example", d.ToString(True))
    End Sub

    <Fact>
    Public Sub ReversedIPNamesGiveTheAddress()
        Dim r = DomName.Parse("4.3.2.1.in-addr.arpa", False).TryParseAsReversedIP()
        Assert.Equal("1.2.3.4", r.ReversedIP.ToString())
        Assert.True(r.RemainderOfNameIsArpa)
    End Sub

End Class

Public Class RecordTypeTests

    <Fact>
    Public Sub NamesRoundTrip()
        Dim t As DNSRecType
        ' Names come from the type's mnemonic, and parsing ignores case. A number without a
        ' mnemonic prints as TYPE followed by the number, and that form parses back; an unknown
        ' mnemonic fails.
        Assert.Equal("MX", ModuleDNSRecTypes.Name(DNSRecType.MX))
        Assert.True(ModuleDNSRecTypes.TryParseDNSRecType("aaaa", t) AndAlso t = DNSRecType.AAAA)
        Assert.Equal("TYPE999", ModuleDNSRecTypes.Name(CType(999, DNSRecType)))
        Assert.True(ModuleDNSRecTypes.TryParseDNSRecType("TYPE999", t) AndAlso CInt(t) = 999)
        Assert.Equal("DNAME", ModuleDNSRecTypes.Name(DNSRecType.DNAME))
        Assert.False(ModuleDNSRecTypes.TryParseDNSRecType("NOSUCH", t))
    End Sub

End Class
