Imports WelviLix.SimpleDNS
Imports System.Net

''' <summary>
''' Represents a range of IP addresses
''' </summary>
Friend NotInheritable Class IpRange
    Implements IComparable(Of IpRange)
    Friend ReadOnly First As SdnsIP
    Friend ReadOnly Last As SdnsIP
    Friend ReadOnly PrefixLength As Byte
    ''' <summary>
    ''' Constructs an IP range consisting of a single IP address
    ''' </summary>
    ''' <param name="ip">the IP address in the range</param>
    Public Sub New(ByVal ip As SdnsIP)
        First = ip
        Last = ip
        ' A single address carries a full-length prefix, which ToString prints as the bare
        ' address.
        PrefixLength = ip.BitSize
    End Sub
    ''' <summary>
    ''' Constructs an IP range based on IP address and netmask
    ''' </summary>
    ''' <param name="ip">IP address</param>
    ''' <param name="mask">netmask bit length</param>
    Public Sub New(ByVal ip As SdnsIP, ByVal mask As Byte)
        If mask < 0 Or mask > ip.BitSize Then Throw New ArgumentException("Invalid mask size")
        Me.First = ip.MaskFirst(mask)
        Me.Last = ip.MaskLast(mask)
        Me.PrefixLength = mask
    End Sub
    Public Sub New(ByVal ip As IPAddress, ByVal mask As Byte)
        Me.New(SdnsIP.FromIPAddress(ip), mask)
    End Sub

    ''' <summary>
    ''' Constructs an IP range based on an arbitrary start and end IP
    ''' </summary>
    ''' <param name="firstIP">first (lowest) IP in range</param>
    ''' <param name="lastIP">last (highest) IP in range</param>
    ''' <remarks>The first and last IPs must be same address family</remarks>
    Public Sub New(ByVal firstIP As SdnsIP, ByVal lastIP As SdnsIP)
        Me.First = firstIP
        Me.Last = lastIP
        ' No family reaches 255 bits, so this value marks the range as unmasked for IsUnmasked and
        ' ToString.
        Me.PrefixLength = 255 'not standard mask
    End Sub
    ''' <summary>
    ''' Returns true if the range consists of a single IP address
    ''' </summary>
    Public Function IsSingleAddress() As Boolean
        Return First = Last
    End Function
    ''' <summary>
    ''' Returns true if the range is defined by an arbitrary start and end IP rather than a netmask
    ''' </summary>
    Public Function IsUnmasked() As Boolean
        Return PrefixLength = 255
    End Function
    Public Overrides Function ToString() As String
        If PrefixLength < 255 Then
            If PrefixLength = First.BitSize Then
                Return First.ToString
            Else
                Return First.ToString & "/" & PrefixLength
            End If
        Else
            If First = Last Then
                Return First.ToString
            Else
                Return First.ToString + "-" + Last.ToString
            End If
        End If
    End Function

    Public Function Contains(ByVal ip As SdnsIP) As Boolean
        ' Both ends of the range count as inside it.
        If ((First.CompareTo(ip)) > 0) Then
            Return False
        Else
            Return (Last.CompareTo(ip)) >= 0
        End If
    End Function
    ''' <summary>
    ''' Attempts to parse a string containing an IP range, address
    ''' or CIDR-style subnet
    ''' </summary>
    Public Shared Function TryParse(ByVal text As String, ByRef result As IpRange) As Boolean

        ' The "/" form is tried before "-". A separator at index 0 falls through to parsing the
        ' whole text as one address.
        Dim i As Integer = text.IndexOf("/")
        If i > 0 Then
            Dim ip As SdnsIP
            Dim m As Byte
            If Not SdnsIP.TryParse(text.Substring(0, i), ip) Then Return False
            ' Byte.TryParse rejects negative numbers and values above 255, and the next check
            ' rejects lengths beyond the family's bit size.
            If Not Byte.TryParse(text.Substring(i + 1), m) Then Return False
            If m > ip.BitSize Then Return False
            result = New IpRange(ip, m)
            Return True
        Else
            i = text.IndexOf("-")
            If i > 0 Then
                Dim ip1 As SdnsIP
                Dim ip2 As SdnsIP
                If Not SdnsIP.TryParse(text.Substring(0, i), ip1) Then Return False
                If Not SdnsIP.TryParse(text.Substring(i + 1), ip2) Then Return False
                ' Endpoints must be the same family and in ascending order, so a reversed range
                ' fails to parse.
                If ip1.AddressFamily <> ip2.AddressFamily Then Return False
                If ip1.CompareTo(ip2) > 0 Then Return False
                result = New IpRange(ip1, ip2)
                Return True
            Else
                Dim ip As SdnsIP
                If Not SdnsIP.TryParse(text, ip) Then Return False
                result = New IpRange(ip)
                Return True
            End If
        End If
    End Function
    ''' <summary>
    ''' Parses a string containing an IP range, address
    ''' or CIDR-style subnet
    ''' </summary>
    Public Shared Function Parse(text As String) As IpRange
        Dim ipr As IpRange = Nothing
        If Not TryParse(text, ipr) Then Throw New ArgumentException
        Return ipr
    End Function
    ''' <summary>
    ''' Compares IP ranges
    ''' </summary>
    ''' <param name="other"></param>
    ''' <returns>0 if IP ranges overlap, -1 if this range is lower, 1 if higher</returns>
    Public Function CompareTo(ByVal other As IpRange) As Integer Implements IComparable(Of IpRange).CompareTo
        If (Last.CompareTo(other.First) < 0) Then
            Return -1
        ElseIf First.CompareTo(other.Last) > 0 Then
            Return 1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Compares an IP with this range
    ''' </summary>
    ''' <param name="ip">IP to test</param>
    ''' <returns>0 if IP is in the range, -1 if this range is lower, 1 if higher</returns>
    Public Function CompareToAddress(ByVal ip As SdnsIP) As Integer
        ' Returns -1 when the whole range lies below ip, and 1 when it lies above.
        If (Last.CompareTo(ip) < 0) Then
            Return -1
        ElseIf First.CompareTo(ip) > 0 Then
            Return 1
        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' Gets the range as text
    ''' </summary>
    Public Function ToText() As String
        Return ToString()
    End Function
    ''' <summary>
    ''' calculates the netmask with the prefix length bits 1, the remainder 0
    ''' </summary>
    Public Function GetNetmask() As SdnsIP
        Dim mask As SdnsIP
        If TypeOf First Is SdnsIPv4 Then
            mask = New SdnsIPv4(UInt32.MaxValue).MaskFirst(PrefixLength)
        Else
            mask = New SdnsIPv6(UInt32.MaxValue, UInt32.MaxValue, UInt32.MaxValue, UInt32.MaxValue).MaskFirst(PrefixLength)
        End If
        Return mask
    End Function
    ''' <summary>
    ''' returns the number of IP addresses in this range
    ''' </summary>
    Public Function GetAddressCount() As Double
        ' A Double is used because IPv6 counts can reach 2^128. With a 32-bit family and prefix
        ' 24, this gives 2^8 = 256.
        If IsUnmasked() Then
            Dim fb As Byte() = First.GetBytes()
            Dim lb As Byte() = Last.GetBytes()
            Dim n As Double = 0
            For i As Integer = 0 To fb.Length - 1
                n = n * 256 + (CInt(lb(i)) - CInt(fb(i)))
            Next
            Return n + 1
        End If
        Return Math.Pow(2, First.BitSize - PrefixLength)
    End Function

    Friend Shared Function Intersect(range1 As IpRange, range2 As IpRange) As IpRange
        ' The result runs from the higher First to the lower Last of the two inputs. It is always
        ' an unmasked range, or Nothing when the inputs do not overlap.
        Dim l, h As SdnsIP
        If range1.First.CompareTo(range2.First) > 0 Then
            l = range1.First
        Else
            l = range2.First
        End If
        If range1.Last.CompareTo(range2.Last) < 0 Then
            h = range1.Last
        Else
            h = range2.Last
        End If
        If l.CompareTo(h) > 0 Then Return Nothing
        Return New IpRange(l, h)
    End Function
End Class
