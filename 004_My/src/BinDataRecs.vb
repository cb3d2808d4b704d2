' Defines DNS record types whose data is a plain byte buffer: IPv4 (A), IPv6 (AAAA) and TLSA. Each
' class keeps its bytes in the inherited Data array and fills it from one of two places.
' TryParseMsgData reads a fixed or remaining byte count from a DNSPacketReader. TryParseStringData
' parses address text with IPAddress.TryParse and checks the address family. The text writers
' rebuild the display and master-file forms from those same bytes.
Imports WelviLix.SimpleDNS

Friend Class DNSRec_A
    Inherits DNSRec_BinData

    Sub New()
        MyBase.New(DNSRecType.A)
    End Sub

    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        Return Data(0) & "." & Data(1) & "." & Data(2) & "." & Data(3)
    End Function

    Public Property Data_IPAddress As Net.IPAddress
        Get
            Return New Net.IPAddress(Data)
        End Get
        Set(value As Net.IPAddress)
            ' Rejecting IPv6 here keeps Data at four bytes, which the dotted-decimal writers index
            ' as 0 to 3.
            If value.AddressFamily <> Net.Sockets.AddressFamily.InterNetwork Then Throw New ArgumentException("Invalid IP address")
            Data = value.GetAddressBytes
        End Set
    End Property

    Public Property Data_IPv4 As SdnsIPv4
        Get
            Return New SdnsIPv4(Data)
        End Get
        Set(value As SdnsIPv4)
            Data = value.GetBytes
        End Set
    End Property

    Friend Overrides Function DataToMF() As String
        Return Data(0) & "." & Data(1) & "." & Data(2) & "." & Data(3)
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' Needs four bytes; extra bytes in the data area are not read here.
        If rdr.Remaining < 4 Then Return False
        Data = rdr.ReadBytes(4)
        Return True
    End Function

    Friend Overrides Function DataFieldCount() As Integer
        Return 1
    End Function

    Friend Overrides Function DataToString(Index As Integer, Optional IDNAware As Boolean = True) As String
        If Index <> 0 Then Throw New ArgumentException("Invalid data field index")
        Return Data(0) & "." & Data(1) & "." & Data(2) & "." & Data(3)
    End Function

    Friend Overrides Function TryParseStringData(values() As String, Optional IDNAware As Boolean = True) As Boolean
        If values.Length <> 1 Then Return False
        Dim Addr As Net.IPAddress
        If Not Net.IPAddress.TryParse(values(0), Addr) Then Return False
        ' IPv6 text is also accepted by IPAddress.TryParse, so it is rejected here by family, and
        ' the record is left unchanged.
        If Addr.AddressFamily <> Net.Sockets.AddressFamily.InterNetwork Then Return False
        Data = Addr.GetAddressBytes()
        Return True
    End Function

End Class

Friend Class DNSRec_AAAA
    Inherits DNSRec_BinData

    Friend Sub New()
        MyBase.New(DNSRecType.AAAA)
    End Sub

    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        ' IPAddress.ToString gives the compressed IPv6 form, collapsing runs of zero groups to
        ' "::".
        Return New Net.IPAddress(Data).ToString
    End Function

    Friend Property Data_IPAddress As Net.IPAddress
        Get
            Return New Net.IPAddress(Data)
        End Get
        Set(value As Net.IPAddress)
            ' Keeps Data at 16 bytes so it can be read back as an IPv6 address.
            If value.AddressFamily <> Net.Sockets.AddressFamily.InterNetworkV6 Then Throw New ArgumentException("Not an IPv6 address")
            Data = value.GetAddressBytes
        End Set
    End Property

    Friend Property Data_IPv6 As SdnsIPv6
        Get
            Return New SdnsIPv6(Data)
        End Get
        Set(value As SdnsIPv6)
            Data = value.GetBytes()
        End Set
    End Property

    Friend Overrides Function DataToMF() As String
        Return New Net.IPAddress(Data).ToString
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' Reads exactly 16 bytes, the IPv6 address size.
        If rdr.Remaining < 16 Then Return False
        Data = rdr.ReadBytes(16)
        Return True
    End Function

    Friend Overrides Function DataFieldCount() As Integer
        Return 1
    End Function

    Friend Overrides Function DataToString(Index As Integer, Optional IDNAware As Boolean = True) As String
        If Index <> 0 Then Throw New ArgumentException("Invalid data field index")
        Return New Net.IPAddress(Data).ToString
    End Function

    Friend Overrides Function TryParseStringData(values() As String, Optional IDNAware As Boolean = True) As Boolean
        If values.Length <> 1 Then Return False
        Dim Addr As Net.IPAddress
        If Not Net.IPAddress.TryParse(values(0), Addr) Then Return False
        If Addr.AddressFamily <> Net.Sockets.AddressFamily.InterNetworkV6 Then Return False
        Data = Addr.GetAddressBytes()
        Return True
    End Function

End Class

Friend Class DNSRec_TLSA
    Inherits DNSRec_BinData

    Public Sub New()
        MyBase.New(DNSRecType.TLSA)
        ' Three zero bytes let DataToMF index bytes 0 to 2 before any data has been parsed.
        ReDim Data(2)
    End Sub

    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        Return DataToMF()
    End Function

    Friend Overrides Function DataToMF() As String
        ' The first three bytes are printed as decimal and the rest as lowercase hex; bytes
        ' 3,1,1,AB,CD give "3 1 1 abcd".
        Return Data(0) & " " & Data(1) & " " & Data(2) & " " & Data.SubBuf(3, -1).ToHex.ToLower
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' Takes all the remaining data. Data is replaced even when the result is False because
        ' fewer than three bytes were present.
        Data = rdr.ReadBytes(rdr.Remaining())
        Return Data.Length >= 3
    End Function
End Class
