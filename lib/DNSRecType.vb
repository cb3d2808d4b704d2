''' <summary>
''' DNS record types with their wire codes. ALIAS, the master-zone-list types and "end" are this
''' product's own types in the private range; BINDVERSION is a pseudo-type of the look-up tool
''' (a CHAOS TXT query) and never goes on the wire.
''' </summary>
Public Enum DNSRecType As UShort
    A = 1
    NS = 2
    MD = 3
    MF = 4
    CNAME = 5
    SOA = 6
    MB = 7
    MG = 8
    MR = 9
    NULL = 10
    PTR = 12
    HINFO = 13
    MINFO = 14
    MX = 15
    TXT = 16
    RP = 17
    AFSDB = 18
    X25 = 19
    ISDN = 20
    RT = 21
    NSAP = 22
    SIG = 24
    PX = 26
    AAAA = 28
    LOC = 29
    NXT = 30
    SRV = 33
    ATMA = 34
    NAPTR = 35
    CERT = 37
    A6 = 38
    DNAME = 39
    ''' <summary>
    ''' D_NAME is a second name for code 39, the same value as DNAME. Enum.ToString may return
    ''' either name for that value, which is why Name checks DNAME itself first.
    ''' </summary>
    D_NAME = DNAME
    OPT = 41
    DS = 43
    RRSIG = 46
    NSEC = 47
    DNSKEY = 48
    DHCID = 49
    NSEC3 = 50
    NSEC3PARAM = 51
    TLSA = 52
    SVCB = 64
    HTTPS = 65
    SPF = 99
    TKEY = 249
    TSIG = 250
    IXFR = 251
    AXFR = 252
    MAILB = 253
    MAILA = 254
    ANY = 255
    CAA = 257
    DLV = 32769
    ''' <summary>
    ''' ALIAS and end are bracketed because Alias and End are Visual Basic keywords. From
    ''' master_zone_header (65358) up, Name writes codes as TYPEnnn, so ALIAS (65357) is the highest
    ''' code that keeps its mnemonic.
    ''' </summary>
    [ALIAS] = 65357
    master_zone_header = 65358
    master_zone_section = 65359
    [end] = 65360
    ''' <summary>
    ''' BINDVERSION lies above master_zone_header, so Name gives "TYPE65534" for it.
    ''' TryParseDNSRecType never matches the word "BINDVERSION", though it does accept "TYPE65534".
    ''' </summary>
    BINDVERSION = 65534
End Enum

Public Module ModuleDNSRecTypes

    ''' <summary>
    ''' Types with no entry here (the master-zone-list types, end and BINDVERSION) fall back to Name
    ''' in LongName. Each key may appear only once, and a duplicate would make the initializer
    ''' throw.
    ''' </summary>
    Private ReadOnly LongNames As New Dictionary(Of DNSRecType, String) From {
        {DNSRecType.A, "IPv4 address"}, {DNSRecType.NS, "Name server"}, {DNSRecType.MD, "Mail destination"},
        {DNSRecType.MF, "Mail forwarder"}, {DNSRecType.CNAME, "Canonical name"}, {DNSRecType.SOA, "Start of authority"},
        {DNSRecType.MB, "Mailbox domain"}, {DNSRecType.MG, "Mail group member"}, {DNSRecType.MR, "Mail rename domain"},
        {DNSRecType.NULL, "Null"}, {DNSRecType.PTR, "Pointer"}, {DNSRecType.HINFO, "Host information"},
        {DNSRecType.MINFO, "Mailbox information"}, {DNSRecType.MX, "Mail exchanger"}, {DNSRecType.TXT, "Text"},
        {DNSRecType.RP, "Responsible person"}, {DNSRecType.AFSDB, "AFS database"}, {DNSRecType.X25, "X.25 address"},
        {DNSRecType.ISDN, "ISDN address"}, {DNSRecType.RT, "Route through"}, {DNSRecType.NSAP, "NSAP address"},
        {DNSRecType.SIG, "Signature"}, {DNSRecType.PX, "X.400 mail mapping"}, {DNSRecType.AAAA, "IPv6 address"},
        {DNSRecType.LOC, "Location"}, {DNSRecType.NXT, "Next domain"}, {DNSRecType.SRV, "Service location"},
        {DNSRecType.ATMA, "ATM address"}, {DNSRecType.NAPTR, "Naming authority pointer"}, {DNSRecType.CERT, "Certificate"},
        {DNSRecType.A6, "IPv6 address (A6)"}, {DNSRecType.DNAME, "Delegation name"}, {DNSRecType.OPT, "EDNS option"},
        {DNSRecType.DS, "Delegation signer"}, {DNSRecType.RRSIG, "DNSSEC signature"}, {DNSRecType.NSEC, "Next secure"},
        {DNSRecType.DNSKEY, "DNSSEC key"}, {DNSRecType.DHCID, "DHCP identifier"}, {DNSRecType.NSEC3, "Next secure v3"},
        {DNSRecType.NSEC3PARAM, "NSEC3 parameters"}, {DNSRecType.TLSA, "TLS certificate association"},
        {DNSRecType.SVCB, "Service binding"}, {DNSRecType.HTTPS, "HTTPS binding"}, {DNSRecType.SPF, "Sender policy framework"},
        {DNSRecType.TKEY, "Transaction key"}, {DNSRecType.TSIG, "Transaction signature"}, {DNSRecType.IXFR, "Incremental zone transfer"},
        {DNSRecType.AXFR, "Zone transfer"}, {DNSRecType.MAILB, "Mailbox records"}, {DNSRecType.MAILA, "Mail agent records"},
        {DNSRecType.ANY, "Any record"}, {DNSRecType.CAA, "Certification authority authorization"},
        {DNSRecType.DLV, "DNSSEC lookaside validation"}, {DNSRecType.ALIAS, "Alias"}}

    ''' <summary>The mnemonic of a type ("MX"); types without one are written TYPEnnn (RFC 3597).</summary>
    Public Function Name(ByVal t As DNSRecType) As String
        If t = DNSRecType.DNAME Then Return "DNAME"
        ' IsDefined turns away codes with no member, for example 11 gives "TYPE11". The bound
        ' turns away the product's list types, for example 65359 gives "TYPE65359".
        If [Enum].IsDefined(GetType(DNSRecType), t) AndAlso t < DNSRecType.master_zone_header Then Return t.ToString()
        Return "TYPE" & CUShort(t).ToString()
    End Function

    Public Function LongName(ByVal t As DNSRecType) As String
        Dim s As String = Nothing
        If LongNames.TryGetValue(t, s) Then Return s
        Return Name(t)
    End Function

    ''' <summary>Parses a mnemonic (any case) or TYPEnnn.</summary>
    Public Function TryParseDNSRecType(ByVal s As String, ByRef t As DNSRecType) As Boolean
        If String.IsNullOrEmpty(s) Then Return False
        s = s.Trim().ToUpperInvariant()
        Dim n As UShort
        ' Example: "type15" becomes "TYPE15", which gives 15, MX. Any number from 0 to 65535 is
        ' accepted, named or not. "TYPE" alone, or "TYPE70000", fails the UShort parse and falls
        ' through to the name search.
        If s.StartsWith("TYPE") AndAlso UShort.TryParse(s.Substring(4), n) Then
            t = CType(n, DNSRecType)
            Return True
        End If
        ' Matching goes through Name, so both enum members with value 39 compare as "DNAME" and
        ' the text "D_NAME" never matches. Input was upper-cased above, so "mx" finds MX.
        For Each v As DNSRecType In [Enum].GetValues(GetType(DNSRecType))
            If v < DNSRecType.master_zone_header AndAlso Name(v) = s Then
                t = v
                Return True
            End If
        Next
        Return False
    End Function

End Module
