Imports WelviLix.SimpleDNS

''' <summary>
''' A record whose data is two domain names written one after the other: a mailbox and a target.
''' </summary>
Friend NotInheritable Class MailboxRecord
    Inherits DnsRecord

    Friend ReadOnly MailboxName As DomName
    Friend ReadOnly TargetName As DomName

    Friend Sub New(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal mailbox As DomName, ByVal target As DomName, Optional ByVal comment As String = "")
        MyBase.New(name, recType, ttl, comment)
        MailboxName = mailbox
        TargetName = target
    End Sub

    ''' <summary>
    ''' The sum of both names' lengths, which matches the size of the array built by GetDataBytes.
    ''' </summary>
    Friend Overrides Function GetDataLength() As Integer
        Return MailboxName.Length() + TargetName.Length()
    End Function

    ''' <summary>
    ''' RP shows the target as a domain name, while other types show it in email form. A root target
    ''' is left out of the display.
    ''' </summary>
    Friend Overrides Function ToDisplayString(ByVal escape As Boolean) As String
        If RecType = DNSRecType.RP Then
            Return MailboxName.ToEmail(escape) & If(TargetName.IsRoot(), "", " " & TargetName.ToString(escape))
        Else
            Return MailboxName.ToEmail(escape) & If(TargetName.IsRoot(), "", " " & TargetName.ToEmail(escape))
        End If
    End Function

    Protected Overrides Function ContentEquals(ByVal other As DnsRecord) As Boolean
        ' The cast throws if other is not a MailboxRecord, so both records must be of this class.
        Dim o = DirectCast(other, MailboxRecord)
        If Not (MailboxName = o.MailboxName) Then Return False
        Return TargetName = o.TargetName
    End Function

    ''' <summary>
    ''' The mailbox bytes come first, then the target bytes directly after them.
    ''' </summary>
    Friend Overrides Function GetDataBytes() As Byte()
        Dim b(MailboxName.Length() + TargetName.Length() - 1) As Byte
        MailboxName.CopyBytesTo(b, 0)
        TargetName.CopyBytesTo(b, MailboxName.Length())
        Return b
    End Function

    Friend Overrides Function CloneWith(ByVal name As DomName, ByVal ttl As Integer, ByVal comment As String) As DnsRecord
        Return New MailboxRecord(name, RecType, ttl, MailboxName, TargetName, comment)
    End Function

    ''' <summary>
    ''' Returns Nothing if either name cannot be read, so no record is built from half its data.
    ''' </summary>
    Friend Shared Function Parse(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal reader As RecordReader, ByVal comment As String) As MailboxRecord
        Dim mbox, target As DomName
        If Not reader.TryReadDomain(mbox, False) Then Return Nothing
        If Not reader.TryReadDomain(target, False) Then Return Nothing
        Return New MailboxRecord(name, recType, ttl, mbox, target, comment)
    End Function

    Friend Overrides Function WriteTo(ByVal msg As MessageBase) As Boolean
        ' The second argument is True only for record types ordered before RP in the enumeration,
        ' and the same value is used for both names.
        If Not msg.TryWriteName(MailboxName, RecType < DNSRecType.RP) Then Return False
        Return msg.TryWriteName(TargetName, RecType < DNSRecType.RP)
    End Function

    ''' <summary>
    ''' Reads the two names in the same order as the other Parse overload, passing origin to each
    ''' read. The comment is taken from the lookup.
    ''' </summary>
    Friend Shared Function Parse(ByVal name As DomName, ByVal recType As DNSRecType, ByVal ttl As Integer, ByVal lookup As RecordTools.LookupResult2, ByVal origin As DomName) As MailboxRecord
        Dim mbox, target As DomName
        If Not lookup.NextDomName(origin, mbox) Then Return Nothing
        If Not lookup.NextDomName(origin, target) Then Return Nothing
        Return New MailboxRecord(name, recType, ttl, mbox, target, lookup.Comment())
    End Function

    Friend Overrides Function ToMasterFileData() As String
        Return MailboxName.ToMFRecData() & " " & TargetName.ToMFRecData()
    End Function
End Class
