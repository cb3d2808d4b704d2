Imports WelviLix.SimpleDNS

''' <summary>
''' DNS header codes and classes, with the texts the logs and status pages show for them.
''' </summary>
Friend Module DnsConstants

    Friend Enum DnsOpCode As Byte
        Query = 0
        IQuery = 1
        Status = 2
        Notify = 4
        Update = 5
    End Enum

    ''' <summary>
    ''' Codes above 15 only travel in a TSIG record (the header then says NotAuth). NotifReply is no
    ''' wire code: a plug-in answers with it to have the request dropped.
    ''' </summary>
    Friend Enum DnsResponseCode As Byte
        NoError = 0
        no_errors = 0
        FormatError = 1
        ServerFailure = 2
        NameError = 3
        nx_domain = 3
        NotImplemented = 4
        Refused = 5
        YXDomain = 6
        YXRRSet = 7
        NXRRSet = 8
        NotAuth = 9
        NotZone = 10
        BadSig = 16
        BadKey = 17
        BadTime = 18
        NotifReply = 255
    End Enum

    Friend Enum QueryClass As UShort
        INET = 1
        [IN] = 1
        CHAOS = 3
        HESIOD = 4
        NONE = 254
        ANY = 255
    End Enum

    Friend Function OpCodeName(ByVal op As DnsOpCode) As String
        Select Case op
            Case DnsOpCode.Query : Return "Request"
            Case DnsOpCode.IQuery : Return "Inverse query"
            Case DnsOpCode.Status : Return "Status request"
            Case DnsOpCode.Notify : Return "Notify request"
            Case DnsOpCode.Update : Return "Update request"
            Case Else : Return "Request with OpCode " & CInt(op)
        End Select
    End Function

    ''' <summary>The OpCode's name alone, as the status page lists it.</summary>
    Friend Function GetOpCode(ByVal op As Integer) As String
        Select Case op
            Case 0 : Return "QUERY"
            Case 1 : Return "IQUERY"
            Case 2 : Return "STATUS"
            Case 4 : Return "NOTIFY"
            Case 5 : Return "UPDATE"
            Case Else : Return "Unassigned"
        End Select
    End Function

    Friend Function GetRCodeText(ByVal code As Integer) As String
        Select Case code
            Case 0 To 10 : Return DNSUtil.RCodeDesc(CByte(code))
            Case 16 : Return "Bad signature"
            Case 17 : Return "Key not recognized"
            Case 18 : Return "Signature out of time window"
            Case Else : Return "Unknown"
        End Select
    End Function

    Friend Function ResponseCodeName(ByVal code As DnsResponseCode) As String
        Return GetRCodeText(code) & " (RCODE " & CInt(code) & ")"
    End Function

    Friend Function ClassName(ByVal cls As Integer) As String
        Select Case cls
            Case 1 : Return "IN"
            Case 3 : Return "CH"
            Case 4 : Return "HS"
            Case 254 : Return "NONE"
            Case 255 : Return "ANY"
            Case Else : Return "CLASS" & cls
        End Select
    End Function

    ''' <summary>Types a dynamic update may add or delete: everything but the meta and query types.</summary>
    Friend Function IsValidUpdateType(ByVal t As DNSRecType) As Boolean
        Select Case t
            Case 0, DNSRecType.OPT, DNSRecType.TKEY, DNSRecType.TSIG, DNSRecType.IXFR, DNSRecType.AXFR,
                 DNSRecType.MAILA, DNSRecType.MAILB, DNSRecType.ANY
                Return False
        End Select
        Return t < DNSRecType.master_zone_header
    End Function

    ''' <summary>
    ''' The address range a reverse zone covers: "2.0.192.in-addr.arpa" gives 192.0.2.0/24 and each
    ''' nibble under "ip6.arpa" 4 bits. Nothing for other names.
    ''' </summary>
    Friend Function ReverseZoneRange(ByVal zone As DomName) As IpRange
        Dim labels = zone.ToString(False).TrimEnd("."c).ToLowerInvariant().Split("."c)
        Dim n = labels.Length
        If n >= 3 AndAlso n <= 6 AndAlso labels(n - 2) = "in-addr" AndAlso labels(n - 1) = "arpa" Then
            Dim b(3) As Byte
            For i = 0 To n - 3
                If Not Byte.TryParse(labels(n - 3 - i), b(i)) OrElse b(i).ToString() <> labels(n - 3 - i) Then Return Nothing
            Next
            Return New IpRange(New SdnsIPv4(b), CByte((n - 2) * 8))
        End If
        If n >= 3 AndAlso n <= 34 AndAlso labels(n - 2) = "ip6" AndAlso labels(n - 1) = "arpa" Then
            Dim b(15) As Byte
            For i = 0 To n - 3
                Dim v = "0123456789abcdef".IndexOf(labels(n - 3 - i))
                If labels(n - 3 - i).Length <> 1 OrElse v < 0 Then Return Nothing
                b(i \ 2) = b(i \ 2) Or CByte(If(i Mod 2 = 0, v << 4, v))
            Next
            Return New IpRange(New SdnsIPv6(b), CByte((n - 2) * 4))
        End If
        Return Nothing
    End Function

End Module
