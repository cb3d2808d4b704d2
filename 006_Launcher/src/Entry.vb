Imports WelviLix.SimpleDNS

''' <summary>An entry of an address list: an address, range or subnet, permanent or until Expire, with a description.</summary>
Friend NotInheritable Class Entry
    Friend Network As WelviLix.SimpleDNS.IPRange
    Friend IsPermanent As Boolean
    Friend Expire As Date
    Friend Description As String
End Class

''' <summary>A list of entries; as JSON an array of {IP, Expire (absent when permanent), Desc}.</summary>
Friend NotInheritable Class NameList
    Friend Items As New List(Of Entry)

    Friend Function ToJson() As Json.Object
        Dim arr As New Json.Array
        For Each e In Items
            Dim o As New Json.Object
            o.Add("IP", e.Network.ToString)
            If Not e.IsPermanent Then o.Add("Expire", e.Expire.ToUniversalTime)
            o.Add("Desc", e.Description)
            arr.Add(o)
        Next
        Dim rv As New Json.Object
        rv.Add("Items", arr)
        Return rv
    End Function

    Friend Shared Function FromJson(ByVal obj As Json.Object) As NameList
        Dim rv As New NameList
        For Each o As Json.Object In obj.GetArray("Items")
            rv.Items.Add(New Entry With {.Network = WelviLix.SimpleDNS.IPRange.Parse(o.GetString("IP")), .IsPermanent = Not o.HasMember("Expire"),
                                         .Expire = If(o.HasMember("Expire"), o.GetDateTime("Expire").ToLocalTime, Date.MinValue), .Description = o.GetString("Desc")})
        Next
        Return rv
    End Function
End Class

''' <summary>How the blocking settings treat addresses (ResolverSettings.Mode).</summary>
Friend Enum CacheMode
    Standard
    OnlyMatching
    AllDynamicAndSecondary
End Enum
