''' <summary>
''' Maps each DomainName kind to its text name, filled once by the module's constructor before the
''' module is first used, and classifies a type by the interfaces it implements. ClassifyKind checks
''' interface names in a fixed order and the first hit wins, so a type implementing both
''' ILookupAnswer and ILookupRecord gets GetAnswer. Host, reverse and TXT lookups all map to
''' GetHost. A type that matches none of the names gets the enum value 0.
''' </summary>
Friend Module LookupKinds

    Friend KindNames As JsonMapX.EnumMap(Of DomainName)
    Sub New()
        Dim names As New JsonMapX.EnumMap(Of DomainName)
        names.Add(DomainName.GetHost, "GetHost")
        names.Add(DomainName.GetRecord, "GetRecord")
        names.Add(DomainName.GetAnswer, "GetAnswer")
        names.Add(DomainName.Skip, "Skip")
        names.Add(DomainName.Ignore, "Ignore")
        names.Add(DomainName.CloneAnswer, "CloneAnswer")
        names.Add(DomainName.NoDNS, "NoDNS")
        KindNames = names
    End Sub

    Public Function ClassifyKind(ByVal t As Type) As DomainName
        If t.GetInterface("ILookupAnswer") IsNot Nothing Then Return DomainName.GetAnswer
        If t.GetInterface("ICloneAnswer") IsNot Nothing Then Return DomainName.CloneAnswer
        If t.GetInterface("ILookupRecord") IsNot Nothing Then Return DomainName.GetRecord
        If t.GetInterface("ILookupHost") IsNot Nothing Then Return DomainName.GetHost
        If t.GetInterface("ILookupReverse") IsNot Nothing Then Return DomainName.GetHost
        If t.GetInterface("ILookupTXT") IsNot Nothing Then Return DomainName.GetHost
        If t.GetInterface("ISkip") IsNot Nothing Then Return DomainName.Skip
        If t.GetInterface("IIgnoreRequest") IsNot Nothing Then Return DomainName.Ignore
        If t.GetInterface("INoDNS") IsNot Nothing Then Return DomainName.NoDNS
        Return 0
    End Function

End Module
