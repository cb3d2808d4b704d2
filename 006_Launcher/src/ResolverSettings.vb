Imports WelviLix.SimpleDNS

Partial Friend NotInheritable Class ResolverSettings
    Inherits ConfigSerializable

    Friend Enabled As Boolean = False
    Friend QueryLimit As Integer = 250
    Friend RetryCount As Integer = 5
    Friend Mode As CacheMode = CacheMode.Standard
    Friend TimeToLive As Integer = 86400

    Friend IncludeList As New NameList
    Friend ExcludeList As New NameList

    Private Shared ModeEncoding As New EntityJson.KeyedStringTable(Of CacheMode) From {
        {CacheMode.Standard, StringTable.GetString(-1842933932)},
        {CacheMode.OnlyMatching, StringTable.GetString(-1842933948)},
        {CacheMode.AllDynamicAndSecondary, StringTable.GetString(-1842934092)}}

    ''' <summary>
    ''' One method serves both directions: it reads when sio.Loading is set, otherwise it writes.
    ''' </summary>
    Public Overrides Sub SyncSettings(sio As EntityJson.ConfigReader)

        If sio.Loading Then
            ' The current format keeps the values in one nested object. Without it, the older flat
            ' keys are read.
            If sio.Data.HasMember(StringTable.GetString(-1842934106)) Then
                Dim o As Json.Object = sio.Data.GetObject(StringTable.GetString(-1842934106))
                Enabled = o.GetBool(StringTable.GetString(-1842934122))
                QueryLimit = o.GetInt(StringTable.GetString(-1842934136))
                RetryCount = o.GetInt(StringTable.GetString(-1842934022))
                Mode = ModeEncoding.Decode(o.GetString(StringTable.GetString(-1842934037)))
                ' A missing lifetime defaults to 86400 seconds (24 × 3600, one day).
                TimeToLive = o.GetInt(StringTable.GetString(-1842933948), 86400)
            Else
                Enabled = sio.Data.GetBool(StringTable.GetString(-1842934050))
                QueryLimit = sio.Data.GetInt(StringTable.GetString(-1842934068))
                ' The older format has no retry count, so 1 is used here instead of the field
                ' default of 5.
                RetryCount = 1
                TimeToLive = sio.Data.GetInt(StringTable.GetString(-1842934216))
                ' In the older format the lifetime also encodes the mode. 0 means
                ' AllDynamicAndSecondary with a one-day lifetime; any other value, such as 3600,
                ' means OnlyMatching and is kept as the lifetime.
                If TimeToLive = 0 Then
                    Mode = CacheMode.AllDynamicAndSecondary
                    TimeToLive = 86400
                Else
                    Mode = CacheMode.OnlyMatching
                End If
            End If
        Else
            Dim o As New Json.Object
            o.Add(StringTable.GetString(-1842934122), Enabled)
            o.Add(StringTable.GetString(-1842934136), CLng(QueryLimit))
            o.Add(StringTable.GetString(-1842934022), CLng(RetryCount))
            o.Add(StringTable.GetString(-1842934037), ModeEncoding.Encode(Mode))
            o.Add(StringTable.GetString(-1842933948), CLng(TimeToLive))
            sio.Data.Add(StringTable.GetString(-1842934106), o)
        End If

        ' Both lists are handled outside the branch because AutoIO covers loading and saving
        ' alike.
        sio.AutoIO(Of NameList)(StringTable.GetString(-1842934233), IncludeList, Function(list) list.ToJson(), AddressOf NameList.FromJson)
        sio.AutoIO(Of NameList)(StringTable.GetString(-1842934247), ExcludeList, Function(list) list.ToJson(), AddressOf NameList.FromJson)

    End Sub

End Class
