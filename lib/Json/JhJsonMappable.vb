''' <summary>
''' Serialize creates an empty Json.Object, passes the subclass's JsonMap a Mapper holding it with
''' DeSerialize set to False, then returns that object.
''' </summary>
Public MustInherit Class JhJsonMappable

    Public Function Serialize() As Json.Object
        Dim m As Json.Object = New Json.Object()

        JsonMap(New JsonMapX.Mapper() With {.DeSerialize = False, .obj = m})
        Return m
    End Function


    Protected Sub New()
    End Sub

    Public MustOverride Sub JsonMap(ByVal m As JsonMapX.Mapper)
End Class
