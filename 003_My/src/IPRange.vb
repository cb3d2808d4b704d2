' Represents an IPv4 or IPv6 address block in one of three forms: a single address, a subnet with
' a prefix length, or an explicit first-to-last range marked by MaskSize 255. Every form keeps its
' inclusive bounds in FirstIP and LastIP, so Contains, the comparisons and Merge use only those
' bounds, while ToString, TryParse and Length also depend on the form.
Imports WelviLix.SimpleDNS

Friend Class IPRange
    Implements IComparable(Of IPRange)
    Friend ReadOnly FirstIP As SdnsIP
    Friend ReadOnly LastIP As SdnsIP
    Friend ReadOnly MaskSize As Byte

    Public Function IsSingleIP() As Boolean
        Return Me.FirstIP = Me.LastIP
    End Function

    Public Function IsRange() As Boolean
        ' 255 is the marker set only by the first-to-last constructor; real prefix lengths go no
        ' higher than 128.
        Return Me.MaskSize = 255
    End Function

    Public Sub New(IP As SdnsIP)
        FirstIP = IP
        LastIP = IP
        MaskSize = IP.BitSize
    End Sub

    Public Sub New(FirstIP As SdnsIP, MaskSize As Byte)
        If MaskSize < 0 Or MaskSize > FirstIP.BitSize Then Throw New ArgumentException("Invalid mask size")
        ' Bounds come from MaskFirst and MaskLast, so an address given with a prefix is stored as
        ' its block's bounds, not as written.
        Me.FirstIP = FirstIP.MaskFirst(MaskSize)
        Me.LastIP = FirstIP.MaskLast(MaskSize)
        Me.MaskSize = MaskSize
    End Sub

    Public Sub New(FirstIP As Net.IPAddress, MaskSize As Byte)
        Me.New(SdnsIP.FromIPAddress(FirstIP), MaskSize)
    End Sub

    Public Sub New(FirstIP As SdnsIP, LastIP As SdnsIP)
        Me.FirstIP = FirstIP
        Me.LastIP = LastIP
        MaskSize = 255
    End Sub

    Public Overrides Function ToString() As String
        If MaskSize < 255 Then
            ' A full-width mask prints as a bare address, which matches TryParse's single-address
            ' form.
            If MaskSize = FirstIP.BitSize Then
                Return FirstIP.ToString
            Else
                Return FirstIP.ToString & "/" & MaskSize
            End If
        Else
            If Me.FirstIP = Me.LastIP Then
                Return FirstIP.ToString
            Else
                Return FirstIP.ToString & "-" & LastIP.ToString
            End If
        End If
    End Function

    Public Function Contains(IP As SdnsIP) As Boolean
        If FirstIP.CompareTo(IP) > 0 Then Return False
        If LastIP.CompareTo(IP) < 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Separators are tried in order: "/", then "-", then none. Requiring i &gt; 0 demands text
    ''' before the separator. A range must keep to one address family and run from low to high. On
    ''' failure ipsn is left unchanged.
    ''' </summary>
    Public Shared Function TryParse(s As String, ByRef ipsn As IPRange) As Boolean
        Dim i As Integer = s.IndexOf("/")
        If i > 0 Then
            Dim ip As SdnsIP = Nothing
            Dim mask As Byte
            If Not SdnsIP.TryParse(s.Substring(0, i), ip) Then Return False
            If Not Byte.TryParse(s.Substring(i + 1), mask) Then Return False
            If mask > ip.BitSize Then Return False
            ipsn = New IPRange(ip, mask)
            Return True
        End If
        i = s.IndexOf("-")
        If i > 0 Then
            Dim ipf As SdnsIP = Nothing, ipl As SdnsIP = Nothing
            If Not SdnsIP.TryParse(s.Substring(0, i), ipf) Then Return False
            If Not SdnsIP.TryParse(s.Substring(i + 1), ipl) Then Return False
            If ipf.AddressFamily <> ipl.AddressFamily Then Return False
            If ipf.CompareTo(ipl) > 0 Then Return False
            ipsn = New IPRange(ipf, ipl)
            Return True
        End If
        Dim ipx As SdnsIP = Nothing
        If Not SdnsIP.TryParse(s, ipx) Then Return False
        ipsn = New IPRange(ipx)
        Return True
    End Function

    Public Shared Function Parse(s As String) As IPRange
        Dim rv As IPRange = Nothing
        If Not TryParse(s, rv) Then Throw New ArgumentException
        Return rv
    End Function

    ''' <summary>
    ''' Returns 0 whenever the two ranges overlap at all, so it orders disjoint ranges but treats
    ''' any overlap as equal.
    ''' </summary>
    Public Function CompareTo(other As IPRange) As Integer Implements IComparable(Of IPRange).CompareTo
        If Me.LastIP.CompareTo(other.FirstIP) < 0 Then Return -1
        If Me.FirstIP.CompareTo(other.LastIP) > 0 Then Return 1
        Return 0
    End Function

    ''' <summary>
    ''' Returns -1 when the whole range lies below ip, 1 when it lies wholly above, and 0 when it
    ''' contains ip.
    ''' </summary>
    Public Function CompareToIP(ip As SdnsIP) As Integer
        If LastIP.CompareTo(ip) < 0 Then Return -1
        If FirstIP.CompareTo(ip) > 0 Then Return 1
        Return 0
    End Function

    Public ReadOnly Property _Debugger As String
        Get
            Return Me.ToString
        End Get
    End Property

    ''' <summary>
    ''' Masking an all-ones address to the prefix length gives the netmask; for example, /24 on IPv4
    ''' gives 255.255.255.0.
    ''' </summary>
    Public Function MaskToIP() As SdnsIP
        If TypeOf FirstIP Is SdnsIPv4 Then
            Return New SdnsIPv4(&HFFFFFFFFUI).MaskFirst(MaskSize)
        Else
            Return New SdnsIPv6(&HFFFFFFFFUI, &HFFFFFFFFUI, &HFFFFFFFFUI, &HFFFFFFFFUI).MaskFirst(MaskSize)
        End If
    End Function

    Public Function Length() As Double
        If MaskSize = 255 Then
            Dim fb As Byte() = FirstIP.GetBytes()
            Dim lb As Byte() = LastIP.GetBytes()
            Dim n As Double = 0
            For k As Integer = 0 To fb.Length - 1
                n = n * 256 + (CInt(lb(k)) - CInt(fb(k)))
            Next
            Return n + 1
        End If
        Return 2 ^ (FirstIP.BitSize - MaskSize)
    End Function

    ''' <summary>
    ''' The result spans from the lower first address to the higher last address and is always an
    ''' explicit range (MaskSize 255). The inputs are not checked for overlap, so any gap between
    ''' them is included.
    ''' </summary>
    Friend Shared Function Merge(a As IPRange, b As IPRange) As IPRange
        Dim firstAddr As SdnsIP
        If a.FirstIP.CompareTo(b.FirstIP) < 0 Then firstAddr = a.FirstIP Else firstAddr = b.FirstIP
        Dim lastAddr As SdnsIP
        If a.LastIP.CompareTo(b.LastIP) > 0 Then lastAddr = a.LastIP Else lastAddr = b.LastIP
        Return New IPRange(firstAddr, lastAddr)
    End Function

End Class
