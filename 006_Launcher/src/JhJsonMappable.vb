' Base for self-mapping types: Serialize runs the subclass's JsonMap with Deserializing off, then
' returns the JsonValue it passed as dX.
Imports sdnsplugin

Public MustInherit Class JhJsonMappable
    Public Function Serialize() As JsonValue
        Dim ser As New JsonValue
        JsonMap(New JsonMapper() With {.Deserializing = False, .dX = ser})
        Return ser
    End Function
    Public MustOverride Sub JsonMap(ByVal m As JsonMapper)

End Class
