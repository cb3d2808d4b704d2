Public MustInherit Class JhJsonMappable

    Public Function Serialize() As jk.lb
        Dim m As jk.lb = New jk.lb()

        ' Each call builds a fresh record that JsonMap fills in.
        JsonMap(New jk.jq() With {.dhi = False, .dhj = m})
        Return m
    End Function


    Protected Sub New()
    End Sub

    Public MustOverride Sub JsonMap(ByVal m As jk.jq)
End Class
