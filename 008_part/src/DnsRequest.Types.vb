Partial Friend NotInheritable Class DnsRequest

    ''' <summary>How a request arrived; the order is the order of the duplicate-request index.</summary>
    Friend Enum Transport2
        UDP
        TCP
        DoT
        DoH
    End Enum

    ''' <summary>What BuildErrorResponse logs about a request it refuses.</summary>
    Friend Enum ErrorReason
        None
        UnsupportedOpcode
        NoQuestion
        QuestionBadName
        Malformed
        Incomplete
        BadClass
    End Enum

End Class
