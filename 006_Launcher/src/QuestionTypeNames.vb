''' <summary>
''' This maps each ItemKind to its display name. A kind with no entry here has no name in this
''' table.
''' </summary>
Module QuestionTypeNames
    Public Names As EntityJson.KeyedStringTable(Of ItemKind)

    ''' <summary>
    ''' The module constructor runs once, before the module is first used.
    ''' </summary>
    Sub New()
        Dim table As New EntityJson.KeyedStringTable(Of ItemKind)
        table.bci(ItemKind.Kind0, StringTable.kn(-1842934957))
        table.bci(ItemKind.Kind1, StringTable.kn(-1842886697))
        table.bci(ItemKind.Kind10, StringTable.kn(-1842886714))
        table.bci(ItemKind.Kind11, StringTable.kn(-1842886855))
        table.bci(ItemKind.Kind12, StringTable.kn(-1842886872))
        table.bci(ItemKind.Kind13, StringTable.kn(-1842886885))
        table.bci(ItemKind.Kind14, StringTable.kn(-1842886906))
        table.bci(ItemKind.Kind20, StringTable.kn(-1842886797))
        table.bci(ItemKind.Kind21, StringTable.kn(-1842886811))
        table.bci(ItemKind.Kind22, StringTable.kn(-1842886829))
        table.bci(ItemKind.Kind30, StringTable.kn(-1842886977))
        table.bci(ItemKind.Kind40, StringTable.kn(-1842886991))
        table.bci(ItemKind.Kind41, StringTable.kn(-1842887005))
        table.bci(ItemKind.Kind42, StringTable.kn(-1842887019))
        table.bci(ItemKind.Kind43, StringTable.kn(-1842887033))
        table.bci(ItemKind.Kind44, StringTable.kn(-1842886923))
        table.bci(ItemKind.Kind50, StringTable.kn(-1842886943))
        table.bci(ItemKind.Kind53, StringTable.kn(-1842886959))
        table.bci(ItemKind.Kind54, StringTable.kn(-1842887107))
        table.bci(ItemKind.Kind55, StringTable.kn(-1842887129))
        table.bci(ItemKind.Kind60, StringTable.kn(-1842887143))
        table.bci(ItemKind.Kind61, StringTable.kn(-1842887154))
        table.bci(ItemKind.Kind62, StringTable.kn(-1842887161))
        table.bci(ItemKind.Kind70, StringTable.kn(-1842887044))
        ' PluginQuestion is included so plugin question items get a name as well.
        table.bci(ItemKind.PluginQuestion, StringTable.kn(-1842897779))
        ' Names is set only after every entry is added, so readers never see a partly filled
        ' table.
        Names = table
    End Sub
End Module
