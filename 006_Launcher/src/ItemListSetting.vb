''' <summary>
''' Holds a list of session records and a count, and moves both through the config reader in either
''' direction.
''' </summary>
Friend NotInheritable Class ItemListSetting
    Inherits ConfigSerializable

    Friend Items As List(Of SessionRecord) = New List(Of SessionRecord)
    Friend ItemCount As Integer

    Public Overrides Sub Serialize(ByVal reader As EntityJson.ConfigReader)
        reader.Field(Of SessionRecord)(StringTable.GetString(-1842914664), Items)
        If reader.IsReading AndAlso reader.Json.HasMember(StringTable.GetString(-1842914680)) Then
            ' Items is read first, so a true value with five records gives 5, and the separate
            ' count field is skipped.
            ItemCount = If(reader.Json.GetBool(StringTable.GetString(-1842914680)), Items.Count, 0)
            Return
        End If
        reader.Field(StringTable.GetString(-1842914564), ItemCount)
    End Sub
End Class
