' Describes one DNS endpoint: plain UDP/TCP, DNS-over-TLS or DNS-over-HTTPS, along with the
' settings each kind needs. Shared helpers supply default ports, readable address labels and the
' DoH URL, and ToString combines them into a display line. ToJson and FromJson write and read only
' the fields that matter for the endpoint's kind. CompareTo orders endpoints on that same per-kind
' field set, so two endpoints that serialize alike compare equal.
Imports WelviLix.SimpleDNS

Partial NotInheritable Class DnsEndpoint
    Implements IComparable(Of DnsEndpoint)

    ''' <summary>
    ''' Kind decides which later fields count: Address and IsAnyAddress for DNS and DoT, HostName
    ''' for DoT and DoH, CertificateName for DoT only, and UseSsl and BehindProxy for DoH only.
    ''' </summary>
    Public Kind As EndpointType
    Public IsAnyAddress As Boolean
    Public Address As SdnsIP
    Public Port As UShort
    Public CertificateName As String = ""
    Public UseSsl As Boolean = True
    Public HostName As DomName = DomName.Root
    Public BehindProxy As Boolean = False

    Friend Shared Function GetDefaultPort(ByVal type As EndpointType, ByVal ssl As Boolean) As UShort
        Select Case type
            Case EndpointType.DNS
                Return 53
            Case EndpointType.DoT
                Return 853
            Case EndpointType.DoH
                Return If(ssl, 443, 80)
            Case Else
                Throw New Exception("Unknown type")
        End Select
    End Function

    ''' <summary>
    ''' The local flag wins, so ip is not examined when it is set. The Any and Loopback values get
    ''' fixed labels, and any other address falls back to its own ToString.
    ''' </summary>
    Friend Shared Function DescribeAddress(ByVal local As Boolean, ByVal ip As SdnsIP) As String
        If local Then Return "Any local IP address"
        If ip = SdnsIPv4.Any Then Return "Any local IPv4 address"
        If ip = SdnsIPv6.Any Then Return "Any local IPv6 address"
        If ip = SdnsIPv4.Loopback Then Return "Loopback IPv4 (127.0.0.1)"
        If ip = SdnsIPv6.Loopback Then Return "Loopback IPv6 (::1)"
        Return ip.ToString
    End Function

    Friend Function GetAddressDescription() As String
        Return DescribeAddress(IsAnyAddress, Address)
    End Function

    Friend Shared Function BuildDohUrl(ByVal ssl As Boolean, ByVal hostname As DomName, ByVal port As Integer) As String
        Dim s As String = If(ssl, "https://", "http://")
        s &= If(hostname = DomName.Root, "*", hostname.ToString(True))
        ' The port is appended only when it differs from the scheme default. For example, ssl True
        ' with the root host name and port 8443 gives a star host followed by :8443, while port
        ' 443 adds no port part.
        If port <> If(ssl, 443, 80) Then s &= ":" & port
        s &= "/doh/dns-query"
        Return s
    End Function

    Public Overrides Function ToString() As String
        Select Case Me.Kind
            Case EndpointType.DNS
                Return "UDP/TCP: " & GetAddressDescription() & If(Me.Port <> 53, " port " & Me.Port, "")
            Case EndpointType.DoT
                Return "DoT: " & Me.HostName.ToString(True) & " (" & GetAddressDescription() & If(Me.Port <> 853, " port " & Me.Port, "") & ")"
            Case EndpointType.DoH
                Return "DoH: " & BuildDohUrl(Me.UseSsl, Me.HostName, Me.Port)
            Case Else
                Throw New Exception("Unknown EndPoint type")
        End Select
    End Function

    Public Function ToJson() As Json.Object
        Dim j As New Json.Object
        ' Kind's numeric value indexes this array, and FromJson maps the text back with the same
        ' order, so the two arrays must stay in step.
        j.Add("type", {"DNS", "DoT", "DoH"}(Me.Kind))
        j.Add("port", Me.Port)
        If Me.Kind = EndpointType.DoH Then
            j.Add("ssl", Me.UseSsl)
            j.Add("behindproxy", Me.BehindProxy)
        Else
            j.Add("ip", If(Me.IsAnyAddress, "*", Me.Address.ToString))
        End If
        If Me.Kind = EndpointType.DoT OrElse Me.Kind = EndpointType.DoH Then j.Add("hostname", Me.HostName.ToString(False))
        If Me.Kind = EndpointType.DoT Then j.Add("certificate", Me.CertificateName)
        Return j
    End Function

    Public Shared Function FromJson(ByVal x As Json.Object) As DnsEndpoint
        Dim pn As New DnsEndpoint()
        ' The text is upper-cased before lookup, so "DoT", "dot" and "DOT" all give the index that
        ' ToJson wrote.
        pn.Kind = Array.IndexOf({"DNS", "DOT", "DOH"}, x.GetString("type").ToUpper())
        pn.Port = x.GetInt("port")
        If pn.Kind = EndpointType.DoH Then
            pn.UseSsl = x.GetBool("ssl")
            pn.BehindProxy = x.GetBool("behindproxy")
        Else
            Dim s As String = x.GetString("ip")
            ' A star means any address and leaves Address unset; any other text must parse as an
            ' IP.
            pn.IsAnyAddress = (s = "*")
            If Not pn.IsAnyAddress Then pn.Address = SdnsIP.Parse(s)
        End If
        If pn.Kind = EndpointType.DoT OrElse pn.Kind = EndpointType.DoH Then pn.HostName = DomName.Parse(x.GetString("hostname"), True)
        If pn.Kind = EndpointType.DoT Then pn.CertificateName = x.GetString("certificate")
        Return pn
    End Function

    Public Function CompareTo(ByVal other As DnsEndpoint) As Integer Implements IComparable(Of DnsEndpoint).CompareTo
        ' Ties are broken in a fixed order: kind; then, except for DoH, the any-address flag and
        ' address; port; host name for DoT and DoH; certificate for DoT; and SSL then proxy flag
        ' for DoH.
        Dim c As Integer = Me.Kind.CompareTo(other.Kind)
        If c <> 0 Then Return c
        If Me.Kind <> EndpointType.DoH Then
            ' False sorts before True, so specific addresses come before the any-address entry of
            ' the same kind. Address is compared only when both sides are specific.
            c = Me.IsAnyAddress.CompareTo(other.IsAnyAddress)
            If c <> 0 Then Return c
            If Not Me.IsAnyAddress Then
                c = Me.Address.CompareTo(other.Address)
                If c <> 0 Then Return c
            End If
        End If
        c = Me.Port.CompareTo(other.Port)
        If c <> 0 Then Return c
        If Me.Kind = EndpointType.DoT OrElse Me.Kind = EndpointType.DoH Then
            c = Me.HostName.CompareTo(other.HostName)
            If c <> 0 Then Return c
        End If
        If Me.Kind = EndpointType.DoT Then
            c = Me.CertificateName.CompareTo(other.CertificateName)
            If c <> 0 Then Return c
        End If
        If Me.Kind = EndpointType.DoH Then
            c = Me.UseSsl.CompareTo(other.UseSsl)
            If c <> 0 Then Return c
            c = Me.BehindProxy.CompareTo(other.BehindProxy)
            If c <> 0 Then Return c
        End If
        Return 0
    End Function
End Class
