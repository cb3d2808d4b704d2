Namespace Plugin

    ''' <summary>The DNS request a plug-in is asked about. The server's query implements it.</summary>
    Public Interface IRequestContext
        ReadOnly Property FromIP As SdnsIP
        ReadOnly Property RD As Boolean
        ReadOnly Property QName As DomName
        ReadOnly Property QType As DNSRecType
        ''' <summary>The address a reverse-lookup name stands for; Nothing for other names.</summary>
        ReadOnly Property QNameIP As SdnsIP
        ReadOnly Property RA As Boolean
        ReadOnly Property AA As Boolean
    End Interface

    ''' <summary>One looked-up value and its TTL. A lookup returns Nothing for no answer.</summary>
    Public Class LookupResult(Of T)
        Public Property Value As T
        Public Property TTL As Integer
    End Class

    ''' <summary>Answers A (ipv6 False) and AAAA (ipv6 True) queries.</summary>
    Public Interface ILookupHost
        Function LookupHost(ByVal name As DomName, ByVal ipv6 As Boolean, ByVal request As IRequestContext) As Task(Of LookupResult(Of SdnsIP))
    End Interface

    Public Interface ILookupTXT
        Function LookupTXT(ByVal name As DomName, ByVal request As IRequestContext) As Task(Of LookupResult(Of String))
    End Interface

    ''' <summary>Answers PTR queries for the address the name stands for.</summary>
    Public Interface ILookupReverse
        Function LookupReverse(ByVal ip As SdnsIP, ByVal request As IRequestContext) As Task(Of LookupResult(Of DomName))
    End Interface

    ''' <summary>One record as text: Data is the record data in master-file form.</summary>
    Public Class DNSRecord
        Public Property Name As DomName
        Public Property RRType As DNSRecType
        ''' <summary>A negative TTL is taken as 0.</summary>
        Public Property TTL As Integer
        Public Property Data As String
    End Class

    ''' <summary>A whole answer: response code, AA flag and the three record sections.</summary>
    Public Class DNSAnswer
        Public Property RCode As Integer
        ''' <summary>UseDefault (the default) gives an authoritative answer.</summary>
        Public Property AA As TriState = TriState.UseDefault
        Public Property Answer As New List(Of DNSRecord)
        Public Property Authority As New List(Of DNSRecord)
        Public Property Additional As New List(Of DNSRecord)
    End Class

    Public Interface ILookupAnswer
        Function LookupAnswer(ByVal request As IRequestContext) As Task(Of DNSAnswer)
    End Interface

    ''' <summary>One record of the queried name: its type, TTL and data in master-file form.</summary>
    Public Class RecordData
        Public Property RRType As DNSRecType
        Public Property TTL As Integer
        Public Property Data As String
    End Class

    Public Interface ILookupRecord
        Function LookupRecord(ByVal request As IRequestContext) As Task(Of RecordData)
    End Interface

    ''' <summary>Answers a query from another zone's data: the name with its first PrefixLabels labels kept and the rest replaced by CloneFromZone.</summary>
    Public Interface ICloneAnswer

        Function LookupCloneAnswer(ByVal request As IRequestContext) As Task(Of Result)

        Class Result
            Public Property PrefixLabels As Integer
            Public Property CloneFromZone As DomName
            ''' <summary>Makes the answer authoritative even when the cloned one is not.</summary>
            Public Property ForceAA As Boolean
        End Class

    End Interface

    ''' <summary>Returns how many of the following plug-ins to skip (0 none; negative or over 65535 all).</summary>
    Public Interface ISkip
        Function LookupSkip(ByVal request As IRequestContext) As Task(Of Integer)
    End Interface

    ''' <summary>True drops the request unanswered.</summary>
    Public Interface IIgnoreRequest
        Function IgnoreRequest(ByVal request As IRequestContext) As Task(Of Boolean)
    End Interface

    ''' <summary>Marks a plug-in that answers no DNS queries.</summary>
    Public Interface INoDNS
    End Interface

End Namespace
