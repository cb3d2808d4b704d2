''' <summary>
''' Holds the values of one DHCP request in plain fields and answers whether a given option code is
''' in the client's requested parameter list.
''' </summary>
Class dhcpRequest
    Public FromIP As WelviLix.SimpleDNS.SdnsIPv4
    Public txID As WelviLix.SimpleDNS.ByteLabel
    Public HWType As Byte
    Public HWAddr As WelviLix.SimpleDNS.ByteLabel
    Friend ClientIP As WelviLix.SimpleDNS.SdnsIPv4
    Public ClientID As WelviLix.SimpleDNS.ByteLabel
    Public WantsIP As WelviLix.SimpleDNS.SdnsIPv4
    Public NoName As Boolean
    Public ClientName As String
    ''' <summary>
    ''' Starts empty rather than Nothing, so WantsParam returns False instead of throwing when no
    ''' list was set.
    ''' </summary>
    Public ParamsWanted() As Byte = New Byte() {}
    Public UpdateOption As Boolean
    Public Function WantsParam(p As Byte) As Boolean
        ' With {1, 3, 6}, WantsParam(3) finds index 1 and returns True, while 15 gives -1 and
        ' False.
        Return Array.IndexOf(ParamsWanted, p) >= 0
    End Function
End Class
