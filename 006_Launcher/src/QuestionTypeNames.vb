''' <summary>
''' This maps each RecordKind to its display name. A kind with no entry here has no name in this
''' table.
''' </summary>
Module QuestionTypeNames
    ''' <summary>
    ''' Filled once by the constructor below. As a Public field, though, it can still be replaced
    ''' from outside.
    ''' </summary>
    Public Names As JsonMapX.EnumMap(Of RecordKind)

    ''' <summary>
    ''' A module's shared constructor runs before first use of any member. The table is built in a
    ''' local and assigned only at the end, so Names is never seen half-filled.
    ''' </summary>
    Sub New()
        Dim table As New JsonMapX.EnumMap(Of RecordKind)
        ' None gets an entry too, so the enum's default value still has a name.
        table.Add(RecordKind.None, StringTable.kn(-1842934957))
        table.Add(RecordKind.all, StringTable.kn(-1842886697))
        table.Add(RecordKind.sourceIP, StringTable.kn(-1842886714))
        table.Add(RecordKind.sourceIPv4, StringTable.kn(-1842886855))
        table.Add(RecordKind.sourceIPv6, StringTable.kn(-1842886872))
        table.Add(RecordKind.destIP, StringTable.kn(-1842886885))
        table.Add(RecordKind.plugIn, StringTable.kn(-1842886906))
        table.Add(RecordKind.domain, StringTable.kn(-1842886797))
        table.Add(RecordKind.DomainList, StringTable.kn(-1842886811))
        table.Add(RecordKind.plugIn_domain, StringTable.kn(-1842886829))
        table.Add(RecordKind.recType, StringTable.kn(-1842886977))
        table.Add(RecordKind.sourceIP_answer, StringTable.kn(-1842886991))
        table.Add(RecordKind.answerIPv4, StringTable.kn(-1842887005))
        table.Add(RecordKind.answerIPv6, StringTable.kn(-1842887019))
        table.Add(RecordKind.destIP_answer, StringTable.kn(-1842887033))
        table.Add(RecordKind.plugIn_answer, StringTable.kn(-1842886923))
        table.Add(RecordKind.sourceIP_additional, StringTable.kn(-1842886943))
        table.Add(RecordKind.destIP_additional, StringTable.kn(-1842886959))
        table.Add(RecordKind.plugIn_additional, StringTable.kn(-1842887107))
        table.Add(RecordKind.additionalHasIP, StringTable.kn(-1842887129))
        table.Add(RecordKind.IsTCP_answer, StringTable.kn(-1842887143))
        table.Add(RecordKind.IsTCP, StringTable.kn(-1842887154))
        table.Add(RecordKind.IsEDNS, StringTable.kn(-1842887161))
        table.Add(RecordKind.TimePeriod, StringTable.kn(-1842887044))
        ' plugInQuestion is the kind that QuestionPromptPanel passes to DnsRules.CreateRule when
        ' it builds its rule.
        table.Add(RecordKind.plugInQuestion, StringTable.kn(-1842897779))
        Names = table
    End Sub
End Module
