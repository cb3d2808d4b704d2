Imports WelviLix.SimpleDNS

''' <summary>
''' The licence states. The six editions are the edition byte of a licence key (1 to 6); the state
''' byte goes to the GUI in the greeting.
''' </summary>
Friend Enum LicenseState As Byte
    None = 0
    Unlimited = 1
    Limited_V5 = 2
    HTTP_V25 = 3
    Professional_V100 = 4
    Enterprise_V1000 = 5
    TrialHTTP_V25 = 6
    Trial = 7
    Invalid = 8
End Enum

''' <summary>
''' The kind of a plug-in (the interface it serves queries through). The settings file names them
''' GetHost..NoDNS; the query path Lookup*. 0 is no kind.
''' </summary>
Friend Enum DomainName
    GetHost = 1
    GetRecord = 2
    GetAnswer = 3
    Skip = 4
    Ignore = 5
    CloneAnswer = 6
    NoDNS = 7
    Base = 8
    LookupHost = GetHost
    LookupRecord = GetRecord
    LookupAnswer = GetAnswer
    LookupSkip = Skip
    IgnoreRequest = Ignore
End Enum

''' <summary>
''' The kinds of rule in a plug-in's "ask when" condition. The numbers are those the legacy XML
''' settings store; RuleKind names the same numbers for the JSON names table.
''' </summary>
Friend Enum RecordKind
    None = 0
    all = 1
    sourceIP = 10
    sourceIPv4 = 11
    sourceIPv6 = 12
    destIP = 13
    plugIn = 14
    domain = 20
    DomainList = 21
    plugIn_domain = 22
    recType = 30
    sourceIP_answer = 40
    answerIPv4 = 41
    answerIPv6 = 42
    destIP_answer = 43
    plugIn_answer = 44
    sourceIP_additional = 50
    destIP_additional = 53
    plugIn_additional = 54
    additionalHasIP = 55
    IsTCP_answer = 60
    IsTCP = 61
    IsEDNS = 62
    TimePeriod = 70
    plugInQuestion = 80
    DomainOnly = domain
    RRType = recType
    ReverseRanges = destIP_answer
    IPRanges = destIP
    RecursiveQuery = IsTCP
End Enum

Friend Enum RuleKind
    None = 0
    RuleList = 1
    FromIpIs = 10
    FromIpV4 = 11
    FromIpV6 = 12
    FromIpInList = 13
    FromIpInPlugIn = 14
    QNameIs = 20
    QNameInList = 21
    QNameInPlugIn = 22
    QTypeIs = 30
    RevIpIs = 40
    RevIpV4 = 41
    RevIpV6 = 42
    RevIpInList = 43
    RevIpInPlugIn = 44
    DnsBlIpIs = 50
    DnsBlIpInList = 53
    DnsBlIpInPlugIn = 54
    IsDNSBL = 55
    RA = 60
    RD = 61
    AA = 62
    DateTimeIs = 70
    PlugIn = 80
End Enum

''' <summary>A name server address found in a reply's additional section, or a family with none.</summary>
Friend NotInheritable Class AddressEntry
    Friend ReadOnly Target As DomName
    Friend ReadOnly Address As SdnsIP
    ''' <summary>For an entry without address: the family that has none.</summary>
    Friend ReadOnly IsIPv6 As Boolean

    Friend Sub New(ByVal target As DomName, ByVal address As SdnsIP)
        Me.Target = target
        Me.Address = address
        IsIPv6 = address.IsIPv6
    End Sub

    Friend Sub New(ByVal target As DomName, ByVal isIPv6 As Boolean)
        Me.Target = target
        Me.IsIPv6 = isIPv6
    End Sub
End Class
