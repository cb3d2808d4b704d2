''' <summary>
''' A plug-in type: its kind, its DLL file name and its type name.
''' </summary>
Friend Structure DnsNameKey
    Friend Kind As DomainName
    Friend FileName As String
    Friend TypeName As String

    ''' <summary>
    ''' Kind takes no part in equality; FileName is compared ignoring case, TypeName with the =
    ''' operator.
    ''' </summary>
    Public Overloads Shared Operator =(kp1 As DnsNameKey, kp2 As DnsNameKey) As Boolean
        Return String.Equals(kp1.FileName, kp2.FileName, StringComparison.InvariantCultureIgnoreCase) _
            AndAlso kp1.TypeName = kp2.TypeName
    End Operator
    Public Overloads Shared Operator <>(kp1 As DnsNameKey, kp2 As DnsNameKey) As Boolean
        Return Not (kp1 = kp2)
    End Operator
End Structure
