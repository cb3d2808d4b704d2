' Holds an IPv4 address record whose data is four raw bytes kept in the inherited Data array. The
' text forms and both typed properties read or write that same array, and parsing from a packet
' reads exactly four bytes.
Imports System.Net
Imports WelviLix.SimpleDNS

Friend Class DNSRec_A
    Inherits DNSRec_BinData

    Public Sub New()
        MyBase.New(DNSRecType.A)
    End Sub

    Friend Overrides Function DataToListFormat(IDNAware As Boolean) As String
        Return Data(0) & "." & Data(1) & "." & Data(2) & "." & Data(3)
    End Function

    Public Property Data_IPAddress As IPAddress
        Get
            Return New IPAddress(Data)
        End Get
        Set(value As IPAddress)
            If value.AddressFamily <> Net.Sockets.AddressFamily.InterNetwork Then Throw New ArgumentException("Invalid IP address")
            Data = value.GetAddressBytes
        End Set
    End Property
    Public Property Data_IPv4 As SdnsIPv4
        Get
            Return New SdnsIPv4(Data)
        End Get
        Set(value As SdnsIPv4)
            Data = value.GetBytes()
        End Set
    End Property

    Friend Overrides Function DataToMF() As String
        Return Data(0) & "." & Data(1) & "." & Data(2) & "." & Data(3)
    End Function

    Friend Overrides Function TryParseMsgData(rdr As DNSPacketReader) As Boolean
        ' Fails without moving the reader when fewer than four bytes remain.
        If rdr.Remaining < 4 Then Return False
        Data = rdr.ReadBytes(4)
        Return True
    End Function
End Class
