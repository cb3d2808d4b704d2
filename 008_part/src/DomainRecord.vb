' A DNS record whose data is a single domain name. Every per-record hook of DnsRecord (length,
' display, equality, hash, wire bytes, cloning, writing, master-file text) is answered by
' delegating to Target. Instances come from the constructor, from a wire reader or from a parsed
' lookup, and both factories return Nothing when no name can be taken.
Imports WelviLix.SimpleDNS

Friend NotInheritable Class DomainRecord
    Inherits DnsRecord

    Friend ReadOnly Target As DomName

    Friend Sub New(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal targetName As DomName, Optional ByVal info As String = "")
        MyBase.New(name, recType, ttl, info)
        Target = targetName
    End Sub

    Friend Overrides Function GetDataLength() As Integer
        Return Target.Length()
    End Function

    Friend Overrides Function ToDisplayString(ByVal absolute As Boolean) As String
        Dim s As String
        Select Case RecType
            ' MG and MR targets name mailboxes, so they are shown in e-mail form; every other type
            ' uses the plain name text.
            Case DNSRecType.MG, DNSRecType.MR
                s = Target.ToEmail(absolute)
            Case Else
                s = Target.ToString(absolute)
        End Select
        Return s
    End Function

    Protected Overrides Function ContentEquals(ByVal other As DnsRecord) As Boolean
        ' The cast throws unless other is a DomainRecord, and only the two targets are compared
        ' here.
        Return Target = DirectCast(other, DomainRecord).Target
    End Function

    Friend Overrides Function GetContentHash() As Integer
        Return Target.GetHashCode()
    End Function

    Friend Overrides Function GetDataBytes() As Byte()
        Return Target.GetBytes()
    End Function

    Friend Overrides Function CloneWith(ByVal name As DomName, ByVal ttl As Integer, ByVal info As String) As DnsRecord
        Return New DomainRecord(name, RecType, ttl, Target, info)
    End Function

    Friend Shared Function FromReader(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal reader As RecordReader, ByVal info As String) As DomainRecord
        Dim dn As DomName = Nothing
        ' An exhausted reader gives Nothing rather than a record with an empty target.
        If reader.Remaining() <= 0 Then
            Return Nothing
        ElseIf Not reader.TryReadDomain(dn, False) Then
            Return Nothing
        Else
            Return New DomainRecord(name, recType, ttl, dn, info)
        End If
    End Function

    Friend Overrides Function WriteTo(ByVal msg As MessageBase) As Boolean
        ' The flag passed to TryWriteName is True only for record types whose DNSRecType value is
        ' below RP.
        Return msg.TryWriteName(Target, RecType < DNSRecType.RP)
    End Function

    Friend Overrides Function ToMasterFileData() As String
        Return Target.ToMFRecData()
    End Function

    Friend Shared Function FromLookup(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal lookup As RecordTools.LookupResult2, ByVal origin As DomName) As DomainRecord
        Dim dn As DomName = Nothing
        If Not lookup.NextDomName(origin, dn) Then
            Return Nothing
        Else
            Return New DomainRecord(name, recType, ttl, dn, lookup.Comment())
        End If
    End Function
End Class
