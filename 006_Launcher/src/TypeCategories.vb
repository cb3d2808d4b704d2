''' <summary>
''' Maps a plugin type to a PluginKind by probing it for interfaces by name in a fixed order. A type
''' that implements several gets the kind of the earliest matching test, and one that implements
''' none gets None. Several interfaces lead to the same kind. TypeCategoryMap pairs seven kinds with
''' their text names.
''' </summary>
Module TypeCategories
    Friend TypeCategoryMap As New EntityJson.KeyedStringTable(Of PluginKind) From {
        {PluginKind.A, "A"},
        {PluginKind.AAAA, "AAAA"},
        {PluginKind.CNAME, "CNAME"},
        {PluginKind.MR, "MR"},
        {PluginKind.NS, "NS"},
        {PluginKind.MX, "MX"},
        {PluginKind.PTR, "PTR"}
    }

    Public Function GetTypeCategory(ByVal t As Type) As PluginKind
        If Not t.GetInterface("IRecA") Is Nothing Then Return PluginKind.CNAME
        If Not t.GetInterface("IRecAAAA") Is Nothing Then Return PluginKind.MX
        If Not t.GetInterface("IRecMX") Is Nothing Then Return PluginKind.AAAA
        If Not t.GetInterface("IRecHost") Is Nothing Then Return PluginKind.A
        If Not t.GetInterface("IRecHostIPv6") Is Nothing Then Return PluginKind.A
        If Not t.GetInterface("IRecHostIdent") Is Nothing Then Return PluginKind.A
        If Not t.GetInterface("IRecPtr") Is Nothing Then Return PluginKind.MR
        If Not t.GetInterface("IRecDname") Is Nothing Then Return PluginKind.NS
        If Not t.GetInterface("IRecTxt") Is Nothing Then Return PluginKind.PTR
        Return PluginKind.None

    End Function

End Module
