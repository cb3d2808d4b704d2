' Wraps a 16-byte IPv6 address stored raw in Data, exposed as IPAddress or SdnsIPv6 and shown as
' the address text.
Imports System.Net
Imports System.Net.Sockets
Imports WelviLix.SimpleDNS

Class DNSRec_AAAA
Inherits DNSRec_BinData

Friend Sub New()
    MyBase.New(DNSRecType.AAAA)
End Sub

Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
    Return (New IPAddress(Data)).ToString()
End Function

Friend Property Data_IPAddress As IPAddress
    Get
        Return New IPAddress(Data)
    End Get
    Set(value As IPAddress)
        ' Refusing IPv4 keeps Data at 16 bytes, since an IPv4 address would yield only 4.
        If value.AddressFamily <> AddressFamily.InterNetworkV6 Then Throw New ArgumentException("Not an IPv6 address")
        Data = value.GetAddressBytes()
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
    Return (New IPAddress(Data)).ToString()
End Function

Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
    ' Exactly 16 bytes are consumed, and any further bytes stay unread by this method.
    If rdr.Remaining() < 16 Then Return False
    Data = rdr.ReadBytes(16)
    Return True
End Function

End Class
