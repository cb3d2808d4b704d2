Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' An IPv4 or IPv6 address. Instances are immutable; compare with = and &lt;&gt;.
''' </summary>
Public MustInherit Class SdnsIP
    Implements IComparable(Of SdnsIP), IEquatable(Of SdnsIP)

    Public MustOverride ReadOnly Property IsIPv4 As Boolean

    Public Function IsIPv6() As Boolean
        Return Not IsIPv4
    End Function

    ''' <summary>32 for IPv4, 128 for IPv6.</summary>
    Public MustOverride ReadOnly Property BitSize As Byte

    Public ReadOnly Property AddressFamily As AddressFamily
        Get
            Return If(IsIPv4, AddressFamily.InterNetwork, AddressFamily.InterNetworkV6)
        End Get
    End Property

    Public MustOverride Function IsLoopback() As Boolean

    ''' <summary>The address in network byte order (4 or 16 bytes).</summary>
    Public MustOverride Function GetBytes() As Byte()

    ''' <summary>The first address of the /maskSize network holding this address.</summary>
    Public MustOverride Function MaskFirst(ByVal maskSize As Byte) As SdnsIP

    ''' <summary>The last address of the /maskSize network holding this address.</summary>
    Public MustOverride Function MaskLast(ByVal maskSize As Byte) As SdnsIP

    Public Function ToIPAddress() As IPAddress
        Return New IPAddress(GetBytes())
    End Function

    Public Overrides Function ToString() As String
        Return ToIPAddress().ToString()
    End Function

    ''' <summary>IPv4 sorts before IPv6; within a family the numeric order.</summary>
    Public Function CompareTo(ByVal other As SdnsIP) As Integer Implements IComparable(Of SdnsIP).CompareTo
        ' A missing address sorts before any address, so Nothing goes first when sorting and never
        ' equals one.
        If other Is Nothing Then Return 1
        If IsIPv4 <> other.IsIPv4 Then Return If(IsIPv4, -1, 1)
        Dim a = GetBytes(), b = other.GetBytes()
        For i = 0 To a.Length - 1
            If a(i) <> b(i) Then Return If(a(i) < b(i), -1, 1)
        Next
        Return 0
    End Function

    Public Overloads Function Equals(ByVal other As SdnsIP) As Boolean Implements IEquatable(Of SdnsIP).Equals
        ' Equality is defined through the ordering, so = and CompareTo never disagree.
        Return CompareTo(other) = 0
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Any object that is not an SdnsIP casts to Nothing, which CompareTo answers with 1, so
        ' the result is False.
        Return Equals(TryCast(obj, SdnsIP))
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Equal addresses have the same BitSize and bytes, so they hash alike, as Equals requires.
        Dim h As Integer = BitSize
        For Each b In GetBytes()
            h = h * 31 + b
        Next
        Return h
    End Function

    Public Shared Operator =(ByVal a As SdnsIP, ByVal b As SdnsIP) As Boolean
        ' Two Nothings are equal. A Nothing on the left only equals a Nothing, and a Nothing on
        ' the right falls through to CompareTo, which gives False.
        If a Is Nothing Then Return b Is Nothing
        Return a.Equals(b)
    End Operator

    Public Shared Operator <>(ByVal a As SdnsIP, ByVal b As SdnsIP) As Boolean
        Return Not a = b
    End Operator

    Public Shared Function FromIPAddress(ByVal ip As IPAddress) As SdnsIP
        ' A plain IPv4 IPAddress gives its 4 bytes directly.
        If ip.AddressFamily = AddressFamily.InterNetwork Then Return New SdnsIPv4(ip.GetAddressBytes())
        If ip.IsIPv4MappedToIPv6 Then Return New SdnsIPv4(ip.MapToIPv4().GetAddressBytes())
        Return New SdnsIPv6(ip.GetAddressBytes())
    End Function

    ''' <summary>An address from 4 or 16 bytes; other lengths throw.</summary>
    Public Shared Function FromBytes(ByVal ba() As Byte, ByVal offset As Integer, ByVal length As Integer) As SdnsIP
        ' The bytes are copied into a new array before the length check, so the result does not
        ' depend on later changes to ba. An offset and length that reach past ba make Array.Copy
        ' throw.
        Dim b(length - 1) As Byte
        Array.Copy(ba, offset, b, 0, length)
        Select Case length
            Case 4 : Return New SdnsIPv4(b)
            Case 16 : Return New SdnsIPv6(b)
        End Select
        Throw New ArgumentException("An IP address is 4 or 16 bytes")
    End Function

    Public Shared Function FromBytes(ByVal ba() As Byte) As SdnsIP
        Return FromBytes(ba, 0, ba.Length)
    End Function

    ''' <summary>
    ''' Unlike FromIPAddress, this never maps ::ffff:a.b.c.d to IPv4: any text containing a colon
    ''' yields an SdnsIPv6 or fails.
    ''' </summary>
    Public Shared Function TryParse(ByVal s As String, ByRef ip As SdnsIP) As Boolean
        Dim a As IPAddress = Nothing
        ip = Nothing
        If s Is Nothing Then Return False
        s = s.Trim()
        ' IPAddress.TryParse also takes "1" or "1.2" as short forms and zone suffixes; only full forms count.
        If s.Contains(":") Then
            ' A "%" marks a zone suffix such as fe80::1%3, which is refused. The family check also
            ' rejects any colon text that IPAddress reads as IPv4.
            If s.Contains("%") OrElse Not IPAddress.TryParse(s, a) OrElse a.AddressFamily <> AddressFamily.InterNetworkV6 Then Return False
            ip = New SdnsIPv6(a.GetAddressBytes())
        Else
            Dim parts = s.Split("."c)
            If parts.Length <> 4 Then Return False
            Dim b(3) As Byte
            For i = 0 To 3
                If parts(i).Length = 0 OrElse parts(i).Length > 3 OrElse Not parts(i).All(AddressOf Char.IsDigit) OrElse Not Byte.TryParse(parts(i), b(i)) Then Return False
            Next
            ip = New SdnsIPv4(b)
        End If
        Return True
    End Function

    Public Shared Function Parse(ByVal s As String) As SdnsIP
        Dim ip As SdnsIP = Nothing
        If Not TryParse(s, ip) Then Throw New FormatException("Invalid IP address: " & s)
        Return ip
    End Function

End Class

Public NotInheritable Class SdnsIPv4
    Inherits SdnsIP
    Implements IComparable(Of SdnsIPv4)

    Public Shared ReadOnly Any As New SdnsIPv4(0UI)
    Public Shared ReadOnly Loopback As New SdnsIPv4(&H7F000001UI)

    ''' <summary>The address as a number: 1.2.3.4 is &amp;H01020304.</summary>
    Public ReadOnly Data As UInt32

    Public Sub New(ByVal data As UInt32)
        Me.Data = data
    End Sub

    Public Sub New(ByVal ba() As Byte)
        If ba.Length <> 4 Then Throw New ArgumentException("An IPv4 address is 4 bytes")
        ' The bytes are big-endian: {192,168,1,2} becomes &HC0A80102.
        Data = (CUInt(ba(0)) << 24) Or (CUInt(ba(1)) << 16) Or (CUInt(ba(2)) << 8) Or ba(3)
    End Sub

    Public Overrides ReadOnly Property IsIPv4 As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property BitSize As Byte
        Get
            Return 32
        End Get
    End Property

    Public Overrides Function IsLoopback() As Boolean
        Return (Data >> 24) = 127
    End Function

    Public Overrides Function GetBytes() As Byte()
        ' GetBytes reverses the byte-array constructor, giving the bytes from the high end of Data
        ' down.
        Return {CByte(Data >> 24), CByte((Data >> 16) And 255), CByte((Data >> 8) And 255), CByte(Data And 255)}
    End Function

    Private Shared Function HostMask(ByVal maskSize As Byte) As UInt32
        ' A VB shift of a UInt32 uses only the low 5 bits of its count. A shift by 32 would
        ' therefore act as a shift by 0 and give all ones, which is why /32 or more returns an
        ' empty host part here. At /24 the mask is &HFF, and at /0 it is all ones.
        If maskSize >= 32 Then Return 0
        Return UInt32.MaxValue >> maskSize
    End Function

    Public Overrides Function MaskFirst(ByVal maskSize As Byte) As SdnsIP
        Return New SdnsIPv4(Data And Not HostMask(maskSize))
    End Function

    Public Overrides Function MaskLast(ByVal maskSize As Byte) As SdnsIP
        Return New SdnsIPv4(Data Or HostMask(maskSize))
    End Function

    Public Overloads Function CompareTo(ByVal other As SdnsIPv4) As Integer Implements IComparable(Of SdnsIPv4).CompareTo
        ' The numeric order of Data is the same order that the byte comparison in SdnsIP.CompareTo
        ' gives.
        Return Data.CompareTo(other.Data)
    End Function

    Public Overloads Shared Function FromIPAddress(ByVal ip As IPAddress) As SdnsIPv4
        ' Any IPv6 address that is not IPv4-mapped comes back as an SdnsIPv6, and the DirectCast
        ' then throws InvalidCastException.
        Return DirectCast(SdnsIP.FromIPAddress(ip), SdnsIPv4)
    End Function

    Public Overloads Shared Function TryParse(ByVal s As String, ByRef ip As SdnsIPv4) As Boolean
        Dim a As SdnsIP = Nothing
        ip = Nothing
        ' Parsing goes through the shared full-form rules, and only a result in the IPv4 family is
        ' kept.
        If Not SdnsIP.TryParse(s, a) OrElse Not a.IsIPv4 Then Return False
        ip = DirectCast(a, SdnsIPv4)
        Return True
    End Function

    Public Overloads Shared Function Parse(ByVal s As String) As SdnsIPv4
        Dim ip As SdnsIPv4 = Nothing
        If Not TryParse(s, ip) Then Throw New FormatException("Invalid IPv4 address: " & s)
        Return ip
    End Function

End Class

Public NotInheritable Class SdnsIPv6
    Inherits SdnsIP
    Implements IComparable(Of SdnsIPv6)

    ''' <summary>
    ''' Any is :: and Loopback is ::1. For IPv6, IsLoopback accepts only ::1.
    ''' </summary>
    Public Shared ReadOnly Any As New SdnsIPv6(New UInt128(0, 0))
    Public Shared ReadOnly Loopback As New SdnsIPv6(New UInt128(0, 1))

    Public ReadOnly Data As UInt128

    Public Sub New(ByVal data As UInt128)
        Me.Data = data
    End Sub

    ''' <summary>From four 32-bit words, most significant first.</summary>
    Public Sub New(ByVal w0 As UInt32, ByVal w1 As UInt32, ByVal w2 As UInt32, ByVal w3 As UInt32)
        ' w0 is widened to ULong before the shift, so its bits reach the top of High instead of
        ' being lost in 32 bits. w0 and w1 make up High, and w2 and w3 make up Low.
        Data = New UInt128((CULng(w0) << 32) Or w1, (CULng(w2) << 32) Or w3)
    End Sub

    Public Sub New(ByVal ba() As Byte)
        If ba.Length <> 16 Then Throw New ArgumentException("An IPv6 address is 16 bytes")
        Dim hi, lo As ULong
        ' Bytes 0 to 7 shift into High and bytes 8 to 15 into Low, with the first byte of each
        ' ending up most significant.
        For i = 0 To 7
            hi = (hi << 8) Or ba(i)
            lo = (lo << 8) Or ba(i + 8)
        Next
        Data = New UInt128(hi, lo)
    End Sub

    Public Overrides ReadOnly Property IsIPv4 As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property BitSize As Byte
        Get
            Return 128
        End Get
    End Property

    Public Overrides Function IsLoopback() As Boolean
        Return Data.CompareTo(Loopback.Data) = 0
    End Function

    Public Overrides Function GetBytes() As Byte()
        Dim ba(15) As Byte
        For i = 0 To 7
            ' Byte i of each half sits 56 - 8i bits up. This mirrors the byte-array constructor,
            ' so GetBytes returns the same 16 bytes.
            ba(i) = CByte((Data.High >> (56 - 8 * i)) And 255UL)
            ba(i + 8) = CByte((Data.Low >> (56 - 8 * i)) And 255UL)
        Next
        Return ba
    End Function

    Private Shared Function HostMask(ByVal maskSize As Byte) As UInt128
        ' A ULong shift uses only the low 6 bits of its count, so prefixes of 128 or more are
        ' handled here and never reach a shift by 64.
        If maskSize >= 128 Then Return New UInt128(0, 0)
        ' For a prefix of 64 or more, the network covers all of High, and the host bits are the
        ' low 128 - maskSize bits of Low. For example, /96 gives Low = &HFFFFFFFF.
        If maskSize >= 64 Then Return New UInt128(0, ULong.MaxValue >> (maskSize - 64))
        Return New UInt128(ULong.MaxValue >> maskSize, ULong.MaxValue)
    End Function

    Public Overrides Function MaskFirst(ByVal maskSize As Byte) As SdnsIP
        Dim m = HostMask(maskSize)
        ' The host bits are cleared in each half separately. 2001:db8::5 at /32 gives 2001:db8::.
        Return New SdnsIPv6(New UInt128(Data.High And Not m.High, Data.Low And Not m.Low))
    End Function

    Public Overrides Function MaskLast(ByVal maskSize As Byte) As SdnsIP
        Dim m = HostMask(maskSize)
        ' The host bits are set in each half. 2001:db8::5 at /64 gives
        ' 2001:db8::ffff:ffff:ffff:ffff.
        Return New SdnsIPv6(New UInt128(Data.High Or m.High, Data.Low Or m.Low))
    End Function

    Public Overloads Function CompareTo(ByVal other As SdnsIPv6) As Integer Implements IComparable(Of SdnsIPv6).CompareTo
        Return Data.CompareTo(other.Data)
    End Function

    Public Overloads Shared Function FromIPAddress(ByVal ip As IPAddress) As SdnsIPv6
        ' The bytes are used as given, so an IPv4 IPAddress, with its 4 bytes, makes the 16-byte
        ' constructor throw.
        Return New SdnsIPv6(ip.GetAddressBytes())
    End Function

    Public Overloads Shared Function TryParse(ByVal s As String, ByRef ip As SdnsIPv6) As Boolean
        Dim a As SdnsIP = Nothing
        ip = Nothing
        ' Any text that parses to the IPv4 family is refused here, even though it is a valid
        ' address.
        If Not SdnsIP.TryParse(s, a) OrElse a.IsIPv4 Then Return False
        ip = DirectCast(a, SdnsIPv6)
        Return True
    End Function

    Public Overloads Shared Function Parse(ByVal s As String) As SdnsIPv6
        Dim ip As SdnsIPv6 = Nothing
        If Not TryParse(s, ip) Then Throw New FormatException("Invalid IPv6 address: " & s)
        Return ip
    End Function

End Class

''' <summary>An unsigned 128-bit number (an IPv6 address as a number).</summary>
Public Structure UInt128
    Implements IComparable(Of UInt128)

    Public ReadOnly High As ULong
    Public ReadOnly Low As ULong

    Public Sub New(ByVal high As ULong, ByVal low As ULong)
        Me.High = high
        Me.Low = low
    End Sub

    Public Function CompareTo(ByVal other As UInt128) As Integer Implements IComparable(Of UInt128).CompareTo
        ' High decides the order unless the two High values are equal, and only then is Low
        ' compared. This is the same as numeric order over all 128 bits.
        If High <> other.High Then Return High.CompareTo(other.High)
        Return Low.CompareTo(other.Low)
    End Function

End Structure

''' <summary>Which address families an IP edit control accepts (the parts name the values two ways).</summary>
Public Enum IPVersionEnum
    Any
    V4
    V6
    ''' <summary>
    ''' IPv4 and UseV4Only have the value of V4 (1), and IPv6 and UseV6 have the value of V6 (2).
    ''' Values compare equal whichever name sets them.
    ''' </summary>
    IPv4 = V4
    IPv6 = V6
    UseV4Only = V4
    UseV6 = V6
End Enum
