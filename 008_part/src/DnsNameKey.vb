''' <summary>
''' A key made of a domain, a name and a suffix.
''' </summary>
Friend Structure DnsNameKey
    Friend Domain As DomainName
    Friend Name As String
    Friend Suffix As String

    ''' <summary>
    ''' Domain takes no part in equality; Name is compared ignoring case, Suffix with the =
    ''' operator.
    ''' </summary>
    Public Overloads Shared Operator =(kp1 As DnsNameKey, kp2 As DnsNameKey) As Boolean
        Return String.Equals(kp1.Name, kp2.Name, StringComparison.InvariantCultureIgnoreCase) _
            AndAlso kp1.Suffix = kp2.Suffix
    End Operator
    Public Overloads Shared Operator <>(kp1 As DnsNameKey, kp2 As DnsNameKey) As Boolean
        Return Not (kp1 = kp2)
    End Operator
End Structure
