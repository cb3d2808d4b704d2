' Builds DNS query packets in one shared 64 KiB buffer and turns parsed DNS records into readable
' text. DNSPacketBuilder must be started with Prep, which writes the 12-byte header (one question)
' and the question itself. AppendEDNS0 may then add an OPT record, and GetBytes, CopyBytesTo or
' CopyToBAB hand out the first Length() bytes. The buffer, write position and current section are
' all Shared, so only one packet is under construction at a time and each Prep discards the
' previous one. SetRollBackPoint/RollBack and ZTRecycle rewind the position and header counts
' without clearing bytes, while LookupParser.SayRec works independently on a single DNSRecord.
Imports System.Net
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Client

Friend Class DNSPacketBuilder

    ''' <summary>
    ''' Working buffer with indices 0 to 65535; only the first curPos bytes form the packet, and
    ''' stale bytes beyond that are never handed out.
    ''' </summary>
    Shared Bytes(65535) As Byte
    ''' <summary>
    ''' Next write offset, which is also the current packet length.
    ''' </summary>
    Private Shared curPos As Integer
    ''' <summary>
    ''' Section being filled: 0 question, 1 answer, 2 authority, 3 additional. It selects which
    ''' header counter CurSecCt reads and writes.
    ''' </summary>
    Private Shared curSec As Integer
    ''' <summary>
    ''' Size limit checked by AppendEDNS0. It is set only in Prep, so before the first Prep it is 0
    ''' and AppendEDNS0 returns False.
    ''' </summary>
    Private Shared _MaxSize As Integer

    ''' <summary>
    ''' No instances; the class is used only through its Shared members.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Shared Sub Prep(reqID As UInt16, qName As DomName, qType As DNSRecType, qClass As UInt16,
                           Optional flags As HdrFlag = HdrFlag.None, Optional opCode As DNSUtil.DNSOpCode = DNSUtil.DNSOpCode.Query,
                           Optional rCode As DNSUtil.DNSRCode = DNSUtil.DNSRCode.NoError)
        _MaxSize = 65535
        ' The request ID is stored big-endian in bytes 0 and 1.
        Bytes(0) = reqID >> 8
        Bytes(1) = reqID And &HFF
        ' The high byte of the flag word carries QR, AA, TC and RD, with the opcode shifted into
        ' bits 3 and up. E.g. RD with opcode Query (0) gives &H01, and Response Or AA gives &H80
        ' Or &H04 = &H84.
        Bytes(2) = flags >> 8 Or (CInt(opCode) << 3)
        ' The low byte carries RA, AD and CD, and the response code is Or-ed into the low bits.
        Bytes(3) = (flags And &HFF) Or rCode
        ' Question count is set to 1 and the answer, authority and additional counts to 0,
        ' matching the single question written below.
        Bytes(4) = 0
        Bytes(5) = 1
        Bytes(6) = 0
        Bytes(7) = 0
        Bytes(8) = 0
        Bytes(9) = 0
        Bytes(10) = 0
        Bytes(11) = 0
        ' The name is copied in its byte form at offset 12, and its Length is used as the number
        ' of bytes written. E.g. a 13-byte name puts the type at offsets 25-26, the class at
        ' 27-28, and leaves curPos at 29.
        qName.CopyBytesTo(Bytes, 12)
        curPos = 12 + qName.Length
        Bytes(curPos) = qType >> 8
        Bytes(curPos + 1) = qType And &HFF
        Bytes(curPos + 2) = qClass >> 8
        Bytes(curPos + 3) = qClass And &HFF
        curPos += 4
        ' The current section is reset to the question section, so CurSecCt now refers to the
        ' question count of 1.
        curSec = 0
    End Sub
    ''' <summary>
    ''' Bit values of the 16-bit header flag word, combinable with Or; Prep splits the combined
    ''' value across header bytes 2 and 3.
    ''' </summary>
    Friend Enum HdrFlag As UInt16
        Response = &H8000
        AA = &H400
        TC = &H200
        RD = &H100
        RA = &H80
        AD = &H20
        CD = &H10
        None = 0
    End Enum
    ''' <summary>
    ''' Number of bytes written so far, which is exactly what GetBytes and the copy methods emit.
    ''' </summary>
    Friend Shared Function Length() As Integer
        Return curPos
    End Function
    ''' <summary>Number of records in the current section</summary>
    Private Shared Property CurSecCt As Integer
        Get
            ' Each section count is a big-endian 16-bit value at offset 4 + 2 * curSec. Any curSec
            ' outside 0-3 reads as 0, and the setter ignores it.
            Select Case curSec
                Case 0
                    Return (Bytes(4) << 8) + Bytes(5)
                Case 1
                    Return (Bytes(6) << 8) + Bytes(7)
                Case 2
                    Return (Bytes(8) << 8) + Bytes(9)
                Case 3
                    Return (Bytes(10) << 8) + Bytes(11)
                Case Else
                    Return 0
            End Select
        End Get
        Set(value As Integer)
            Select Case curSec
                Case 0
                    Bytes(4) = value >> 8
                    Bytes(5) = value And &HFF
                Case 1
                    Bytes(6) = value >> 8
                    Bytes(7) = value And &HFF
                Case 2
                    Bytes(8) = value >> 8
                    Bytes(9) = value And &HFF
                Case 3
                    Bytes(10) = value >> 8
                    Bytes(11) = value And &HFF
            End Select
        End Set
    End Property

    ''' <summary>Returns the number of records in the specified section</summary>
    ''' <param name="SectNo">0-based integer indicating the section to return</param>
    Friend Shared Function SectionCount(SectNo As Integer) As Integer
        ' Reads a section count directly, without touching curSec. E.g. SectNo 1 combines bytes 6
        ' and 7, the answer count.
        Return (Bytes(SectNo * 2 + 4) << 8) Or Bytes(SectNo * 2 + 5)
    End Function

    Friend Shared Function AppendEDNS0(PayLoad As Integer, Optional DnsSec As Boolean = False) As Boolean
        ' Refuses the record when its 11 bytes would push the packet past _MaxSize; nothing is
        ' changed in that case.
        If curPos + 11 > _MaxSize Then Return False
        ' The OPT record belongs to the additional section, so that section becomes current and
        ' its count is raised by one.
        curSec = 3
        CurSecCt += 1
        ' Zeroing all 11 bytes leaves the fields that stay 0 already in place: the root owner name
        ' (1 byte), the high byte of the type, extended rcode and version, the low flag byte and
        ' the 2-byte data length.
        Array.Clear(Bytes, curPos, 11)
        ' Record type 41 (OPT), low byte of the type field at offsets 1-2.
        Bytes(curPos + 2) = &H29
        ' The advertised UDP payload size goes in the class field. E.g. 4096 = &H1000 gives &H10,
        ' &H00.
        Bytes(curPos + 3) = (PayLoad >> 8) And &HFF
        Bytes(curPos + 4) = PayLoad And &HFF
        ' Offset 7 is the first flag byte inside the TTL field, and &H80 there sets the DNSSEC OK
        ' bit.
        If DnsSec Then Bytes(curPos + 7) = &H80
        curPos += 11
        Return True
    End Function

    Friend Shared Function GetBytes() As Byte()
        ' The result is sized to exactly curPos bytes, so with curPos 0 the array is empty.
        ' Callers get a copy that later builds do not change.
        Dim result(curPos - 1) As Byte
        Array.Copy(Bytes, result, curPos)
        Return result
    End Function

    Friend Shared Sub CopyBytesTo(toBA() As Byte, toPos As Integer)
        ' The destination needs room for curPos bytes starting at toPos, otherwise Array.Copy
        ' throws.
        Array.Copy(Bytes, 0, toBA, toPos, curPos)
    End Sub

    Friend Shared Sub CopyToBAB(BAB As BABuilder)
        ' Appends the same curPos bytes that GetBytes would return.
        BAB.Append(Bytes, 0, curPos)
    End Sub

    ''' <summary>
    ''' There is a single saved rollback point, and each SetRollBackPoint overwrites it.
    ''' </summary>
    Private Shared RBcurPos As Integer
    Private Shared RBcurSec, RBcurSecCt As Integer
    ''' <summary>
    ''' Saves the write position, the current section and that section's record count, so that
    ''' RollBack can restore them.
    ''' </summary>
    Friend Shared Sub SetRollBackPoint()
        RBcurPos = curPos
        RBcurSec = curSec
        RBcurSecCt = CurSecCt
    End Sub
    Friend Shared Sub RollBack()
        ' Every section opened after the saved one has its count zeroed while stepping back. E.g.
        ' saved at section 0, then AppendEDNS0 moves to section 3, so counts 3, 2 and 1 are zeroed
        ' before count 0 is restored.
        While curSec > RBcurSec
            CurSecCt = 0
            curSec -= 1
        End While
        ' The saved section's count and position are restored. Bytes written after the point stay
        ' in the buffer but fall outside curPos, so they are never emitted.
        CurSecCt = RBcurSecCt
        curPos = RBcurPos
    End Sub
    ''' <summary>
    ''' Cuts the packet back to AnswPos and makes the answer section current with a count of 0,
    ''' keeping the header and question. E.g. passing the Length() value taken right after Prep
    ''' keeps exactly the question. The authority and additional counts are not changed here.
    ''' </summary>
    Friend Shared Sub ZTRecycle(AnswPos As Integer)
        curPos = AnswPos
        curSec = 1
        CurSecCt = 0
    End Sub
End Class

''' <summary>
''' Formats DNS records as indented human-readable text.
''' </summary>
Friend Class LookupParser

    ''' <summary>
    ''' Writes a first line with the type name and owner name, then one indented line per data field
    ''' chosen by record type, and always ends with a TTL line. Fields are fetched by index through
    ''' DataToString, in the order each type defines; OutputNative is passed on to every name
    ''' formatting call.
    ''' </summary>
    Friend Shared Function SayRec(Rec As DNSRecord, OutputNative As Boolean) As String
        Dim sb As New System.Text.StringBuilder
        sb.AppendLine(ModuleDNSRecTypes.Name(Rec.Type) &
                         "-record for " & Rec.Name.ToString(OutputNative) & ":")

        Select Case Rec.Type
            Case DNSRecType.A
                ' A and AAAA addresses pass True instead of OutputNative.
                sb.AppendLine("    IP address: " & Rec.DataToString(0, True))
            Case DNSRecType.AAAA
                sb.AppendLine("    IPv6 address: " & Rec.DataToString(0, True))
            Case DNSRecType.NS
                sb.AppendLine("    DNS server: " & Rec.DataToString(0, OutputNative))
            Case DNSRecType.CNAME
                sb.AppendLine("    Alias for: " & Rec.DataToString(0, OutputNative))
            Case DNSRecType.MB
                sb.AppendLine("    Mailbox host: " & Rec.DataToString(0, OutputNative))
            Case DNSRecType.MG
                sb.AppendLine("    Mail group member: " & Rec.DataToString(0, OutputNative))
            Case DNSRecType.MR
                sb.AppendLine("    Mailbox renamed to: " & Rec.DataToString(0, OutputNative))
            Case DNSRecType.PTR
                sb.AppendLine("    Points to: " & Rec.DataToString(0, OutputNative))
            Case DNSRecType.DNAME
                sb.AppendLine("    Redirect to: " & Rec.DataToString(0, OutputNative))
            Case DNSRecType.MD
                sb.AppendLine("    Mail destination: " & Rec.DataToString(0, OutputNative))
            Case DNSRecType.MF
                sb.AppendLine("    Mail forwarder: " & Rec.DataToString(0, OutputNative))
            Case DNSRecType.MINFO
                sb.AppendLine("    Responsible person: " & Rec.DataToString(0, OutputNative))
                sb.AppendLine("    Error mailbox: " & Rec.DataToString(1, OutputNative))
            Case DNSRecType.RP
                sb.AppendLine("    Responsible person: " & Rec.DataToString(0, OutputNative))
                sb.AppendLine("    TXT-Record: " & Rec.DataToString(1, OutputNative))
            Case DNSRecType.MX
                sb.AppendLine("    Preference: " & Rec.DataToString(0, OutputNative))
                sb.AppendLine("    Mail server: " & Rec.DataToString(1, OutputNative))
            Case DNSRecType.RT
                sb.AppendLine("    Preference:" & Rec.DataToString(0, OutputNative))
                sb.AppendLine("    Intermediate host: " & Rec.DataToString(1, OutputNative))
            Case DNSRecType.AFSDB
                ' AFSDB shares the MX-like layout, so Data_Pref holds the subtype. Subtypes 1 and
                ' 2 get a description; any other value is printed as-is.
                Dim rr = DirectCast(Rec, DNSRec_like_MX)
                Select Case rr.Data_Pref
                    Case 1
                        sb.AppendLine("    Subtype: 1 (AFS volume location server)")
                    Case 2
                        sb.AppendLine("    Subtype: 2 (DCE-authenticated server)")
                    Case Else
                        sb.AppendLine("    Subtype: " & Rec.DataToString(0, OutputNative))
                End Select
                sb.AppendLine("    Database server: " & Rec.DataToString(1, OutputNative))
            Case DNSRecType.SRV
                sb.AppendLine("    Priority: " & Rec.DataToString(0, OutputNative))
                sb.AppendLine("    Weight: " & Rec.DataToString(1, OutputNative))
                sb.AppendLine("    Port: " & Rec.DataToString(2, OutputNative))
                sb.AppendLine("    Target host: " & Rec.DataToString(3, OutputNative))
            Case DNSRecType.HINFO
                sb.AppendLine("    CPU type: """ & Rec.DataToString(0, OutputNative) & """")
                sb.AppendLine("    Operating system: """ & Rec.DataToString(1, OutputNative) & """")
            Case DNSRecType.ISDN
                sb.AppendLine("    ISDN phone number and DDI: """ & Rec.DataToString(0, OutputNative) & """")
                ' The subaddress is optional and printed only when a second data field exists.
                If Rec.DataFieldCount > 1 Then sb.AppendLine("    ISDN subaddress: """ & Rec.DataToString(1, OutputNative) & """")
            Case DNSRecType.X25
                sb.AppendLine("    X.25 PSDN address: """ & Rec.DataToString(0, OutputNative) & """")
            Case DNSRecType.TXT
                ' One "Text" line per string in the record; a record with no strings prints none.
                For i As Integer = 0 To Rec.DataFieldCount - 1
                    sb.AppendLine("    Text: """ & Rec.DataToString(i, OutputNative) & """")
                Next
            Case DNSRecType.SOA
                Dim rr = DirectCast(Rec, DNSRec_SOA)
                sb.AppendLine("    Primary DNS server: " & Rec.DataToString(0, OutputNative))
                sb.AppendLine("    Responsible person: " & Rec.DataToString(1, OutputNative))
                sb.AppendLine("    Serial number: " & Rec.DataToString(2, OutputNative))
                sb.AppendLine("    Refresh interval: " & Rec.DataToString(3, OutputNative))
                sb.AppendLine("    Retry interval: " & Rec.DataToString(4, OutputNative))
                sb.AppendLine("    Expire interval: " & Rec.DataToString(5, OutputNative))
                sb.AppendLine("    Default / minimum TTL: " & Rec.DataToString(6, OutputNative))
            Case DNSRecType.NSAP
                sb.AppendLine("    NSAP address: " & Rec.DataToString(0, OutputNative))
            Case DNSRecType.ATMA
                ' Format 0 is labelled NSAP and any other value E164. The address itself is field
                ' 1 in both cases.
                If DirectCast(Rec, DNSRec_ATMA).Data_Format = 0 Then
                    sb.AppendLine("    ATMA address: (NSAP) " & Rec.DataToString(1, OutputNative))
                Else
                    sb.AppendLine("    ATMA address: (E164) " & Rec.DataToString(1, OutputNative))
                End If
            Case DNSRecType.LOC
                ' Only version 0 fields are decoded; other versions print just the version number
                ' and a notice.
                If DirectCast(Rec, DNSRec_LOC).Data_Version = 0 Then
                    sb.AppendLine("    Latitude: " & Rec.DataToString(0, OutputNative))
                    sb.AppendLine("    Longitude: " & Rec.DataToString(1, OutputNative))
                    sb.AppendLine("    Altitude: " & Rec.DataToString(2, OutputNative) & " Meters")
                    sb.AppendLine("    Size: " & Rec.DataToString(3, OutputNative) & " Meters")
                    sb.AppendLine("    Horizontal precision: " & Rec.DataToString(4, OutputNative) & " Meters")
                    sb.AppendLine("    Vertical precision: " & Rec.DataToString(5, OutputNative) & " Meters")
                Else
                    sb.AppendLine("    Version: " & DirectCast(Rec, DNSRec_LOC).Data_Version)
                    sb.AppendLine("    *** Don't know how to display data for this LOC-record version ***")
                End If
            Case DNSRecType.NAPTR
                sb.AppendLine("    Order: " & Rec.DataToString(0, OutputNative))
                sb.AppendLine("    Preference: " & Rec.DataToString(1, OutputNative))
                sb.AppendLine("    Flags: """ & Rec.DataToString(2, OutputNative) & """")
                sb.AppendLine("    Services: """ & Rec.DataToString(3, OutputNative) & """")
                sb.AppendLine("    Reg. Exp.: """ & Rec.DataToString(4, OutputNative) & """")
                sb.AppendLine("    Replacement: " & Rec.DataToString(5, OutputNative))
            Case DNSRecType.DNSKEY
                Dim rr = DirectCast(Rec, DNSRec_DNSKEY)
                Dim ts As String = ""
                ' Flag bit 256 marks a zone key and bit 1 a secure entry point. E.g. 257 prints
                ' "Flags: 257 (Zone Key, Secure Entry Point)", 256 prints "(Zone Key)", and 0
                ' prints no parentheses.
                If (rr.Data_Flags And 256) = 256 Then
                    ts = "Zone Key"
                End If
                If (rr.Data_Flags And 1) = 1 Then
                    ts &= If(ts.Length = 0, "", ", ") & "Secure Entry Point"
                End If
                sb.AppendLine("    Flags: " & rr.Data_Flags & If(ts.Length = 0, "", " (" & ts & ")"))
                ' Raw data layout: bytes 0-1 are flags, byte 2 is the protocol, byte 3 the
                ' algorithm, and the public key runs from byte 4 to the end, shown as Base64.
                sb.AppendLine("    Protocol:" & rr.Data(2).ToString)
                sb.AppendLine("    Algorithm: " & rr.Data(3) & " (" & rr.Data_Algorithm.ToDisplay & ")")
                sb.AppendLine("    Public key: " & Convert.ToBase64String(rr.Data, 4, rr.Data.Length - 4))
                ' The key tag is computed from the full raw data, not read from the record.
                sb.AppendLine("    Key tag (calculated): " & DnsSec.CalcKeyTag(rr.Data))
            Case DNSRecType.RRSIG
                Dim rr = DirectCast(Rec, DNSRec_RRSIG)
                sb.AppendLine("    Type covered: " & ModuleDNSRecTypes.Name(rr.Data_TypeCovered))
                ' The algorithm is shown both as its byte value and as its display name.
                sb.AppendLine("    Algorithm: " & DirectCast(rr.Data_Algorithm, Byte) & " (" & rr.Data_Algorithm.ToDisplay & ")")
                sb.AppendLine("    Labels: " & rr.Data_Labels)
                sb.AppendLine("    Original TTL: " & DNSUtil.TTLToText(rr.Data_OriginalTTL))
                sb.AppendLine("    Signature expiration: " & rr.Data_SignExpiration)
                sb.AppendLine("    Signature inception: " & rr.Data_SignInception)
                sb.AppendLine("    Key tag: " & rr.Data_KeyTag)
                sb.AppendLine("    Signer's name: " & rr.Data_SignName.ToString(OutputNative))
                sb.AppendLine("    Signature: " & Convert.ToBase64String(rr.Data_Signature))
            Case DNSRecType.DS, DNSRecType.DLV
                Dim rr = DirectCast(Rec, DNSRec_like_DS)
                sb.AppendLine("    Key tag: " & rr.Data_KeyTag)
                sb.AppendLine("    Algorithm: " & DirectCast(rr.Data_Algorithm, Byte) & " (" & rr.Data_Algorithm.ToDisplay & ")")
                sb.AppendLine("    Digest type: " & DirectCast(rr.Data_DigestType, Byte) & " (" & rr.Data_DigestType.ToDisplay & ")")
                sb.AppendLine("    Digest: " & rr.Data_Digest.ToHex)
            Case DNSRecType.NSEC
                Dim rr = DirectCast(Rec, DNSRec_NSEC)
                sb.AppendLine("    Next: " & rr.Data_NextName.ToString(OutputNative))
                sb.AppendLine("    Types: " & rr.Data_TypeBitMaps.ToMFData)
            Case DNSRecType.NSEC3
                Dim rr = DirectCast(Rec, DNSRec_NSEC3)
                ' Hash algorithm 1 is labelled SHA-1 and flag bit 1 is labelled Opt-Out. An empty
                ' salt prints "-", and the next hashed owner is shown in Base32.
                sb.AppendLine("    Hash algorithm: " & rr.Data_HashAlgo & If(rr.Data_HashAlgo = 1, " (SHA-1)", ""))
                sb.AppendLine("    Flags: " & rr.Data_Flags & If((rr.Data_Flags And 1) = 1, " (Opt-Out)", ""))
                sb.AppendLine("    Iterations: " & rr.Data_Iterations)
                sb.AppendLine("    Salt: " & If(rr.Data_Salt.Length = 0, "-", rr.Data_Salt.ToHex()))
                sb.AppendLine("    Next: " & DNSRec_NSEC3.ToBase32(rr.Data_Next))
                sb.AppendLine("    Types: " & rr.Data_TypeBitMaps.ToMFData)
            Case DNSRecType.NSEC3PARAM
                Dim rr = DirectCast(Rec, DNSRec_NSEC3PARAM)
                sb.AppendLine("    Hash algorithm: " & rr.Data_HashAlgo & If(rr.Data_HashAlgo = 1, " (SHA-1)", ""))
                sb.AppendLine("    Flags: " & rr.Data_Flags & If((rr.Data_Flags And 1) = 1, " (Opt-Out)", ""))
                sb.AppendLine("    Iterations: " & rr.Data_Iterations)
                sb.AppendLine("    Salt: " & If(rr.Data_Salt.Length = 0, "-", rr.Data_Salt.ToHex()))
            Case DNSRecType.CERT
                Dim rr = DirectCast(Rec, DNSRec_CERT)
                sb.AppendLine("    Type: " & rr.DataType.ToString)
                sb.AppendLine("    Key tag: " & rr.KeyTag)
                sb.AppendLine("    Algorithm: " & rr.Algorithm.ToDisplay)
                sb.AppendLine("    Certificate/CRL: " & Convert.ToBase64String(rr.CertCrl))
            Case DNSRecType.TLSA
                With DirectCast(Rec, DNSRec_TLSA)
                    ' The first three data bytes print as plain numbers; the bytes from offset 3
                    ' on print as lowercase hex.
                    sb.AppendLine("    Cert. usage: " & .Data(0))
                    sb.AppendLine("    Selector: " & .Data(1))
                    sb.AppendLine("    Matching type: " & .Data(2))
                    sb.AppendLine("    Certificate ass. data: " & .Data.SubBuf(3, -1).ToHex().ToLower)
                End With
            Case DNSRecType.ALIAS
                Dim rr = DirectCast(Rec, DNSRec_ALIAS)
                sb.AppendLine("    Alias for record type: " & ModuleDNSRecTypes.Name(rr.ForType))
                sb.AppendLine("    Alias for name: " & rr.ForName.ToString(OutputNative))
            Case DNSRecType.CAA
                Dim rr = DirectCast(Rec, DNSRec_CAA)
                ' Flag bit &H80 is labelled Issuer Critical. E.g. 128 prints "128 (Issuer
                ' Critical)", while 0 prints just "0".
                sb.AppendLine("    Flags: " & rr.Flags & If((rr.Flags And &H80) = &H80, " (Issuer Critical)", ""))
                sb.AppendLine("    Tag: " & rr.Tag)
                sb.AppendLine("    Value: " & rr.Value.ToMFString())
            Case DNSRecType.SVCB, DNSRecType.HTTPS
                Dim rr = DirectCast(Rec, DNSRec_Like_SVCB)
                If rr.Data_Priority = 0 Then
                    If rr.Data_DomainName.IsRoot Then
                        sb.AppendLine("    Mode: Service not avialble / does not exist")
                    Else
                        sb.AppendLine("    Mode: Alias")
                        sb.AppendLine("    Alias for: " & rr.Data_DomainName.ToString(OutputNative))
                    End If
                Else
                    sb.AppendLine("    Mode: Service")
                    sb.AppendLine("    Priority: " & rr.Data_Priority)
                    sb.AppendLine("    Domain name: " & If(rr.Data_DomainName.IsRoot, rr.Name, rr.Data_DomainName).ToString(OutputNative))
                    ' One line per parameter, with multi-valued parameters joined by ", ".
                    For Each x In rr.Data_Parameters
                        sb.AppendLine("    Parameter: " &
                                      DNSRec_Like_SVCB.ParamKeyName(x.Key) & " = " &
                                      DNSRec_Like_SVCB.ParamValueToString(x.Key, x.Value, ", "))
                    Next
                End If
            Case Else
                ' Records parsed as unknown types show only their data length; other types without
                ' their own case use the generic list format.
                If TypeOf Rec Is DNSRec_Unknown Then
                    sb.AppendLine("    [" & Rec.DataLength & " bytes of data]")
                Else
                    sb.AppendLine("    Data: " & Rec.DataToListFormat(OutputNative))
                End If
        End Select
        ' The TTL line is added for every record type, including the fallback cases.
        sb.AppendLine("    TTL = " & DNSUtil.TTLToText(Rec.TTL))
        Return sb.ToString()
    End Function

End Class
