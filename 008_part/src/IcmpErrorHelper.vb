Imports System.Net
Imports System.Net.Sockets

Friend Module IcmpErrorHelper
    Friend Function DescribeIcmpError(ByVal ex As SocketException, ep As EndPoint) As String
        ' Only Winsock codes 10052 and 10054 are described; any other error throws.
        If (ex.ErrorCode <> &H2744 AndAlso ex.ErrorCode <> &H2746) Then Throw New Exception("Not ICMP message")
        ' ep must be an IPEndPoint, because any other endpoint type fails this cast and throws.
        Dim a = CType(ep, IPEndPoint).Address
        Return "ICMP """ & If(ex.ErrorCode = &H2746, "Destination unreachable", "TTL expired") & """ message received" &
            If(a.Equals(IPAddress.Any) OrElse a.Equals(IPAddress.IPv6Any), "", " from " & a.ToString)
    End Function
End Module
