Partial Friend NotInheritable Class DnsMessageBuilder

    ''' <summary>The header flags as the 16-bit word after the ID: the high byte goes to byte 2.</summary>
    <Flags()>
    Friend Enum DnsFlags As UShort
        None = 0
        Response = &H8000
        Authoritative = &H400
        AuthoritativeAnswer = &H400
        Truncated = &H200
        RecursionDesired = &H100
        RecursionAvailable = &H80
    End Enum

End Class

''' <summary>How DnsMessage2.ResolveAnswer classifies an upstream reply.</summary>
Friend Enum ReplyKind
    Discard
    Answer
    NegativeAnswer
    Referral
    NoData
End Enum
