' Holds resolver cache settings plus include and exclude name lists, and converts them to and from
' JSON in JsonMap. On write, the scalar settings go into one nested object and each list into its
' own member. On read, that nested object is used when present; otherwise flat members are read
' and Mode is derived from the stored time-to-live. The two lists are mapped after the scalars in
' both directions.
Imports WelviLix.SimpleDNS

Partial Friend NotInheritable Class ResolverSettings
    Inherits JhJsonMappable

    ''' <summary>
    ''' These defaults stay in place for an object that is never deserialized.
    ''' </summary>
    Friend Enabled As Boolean = False
    Friend QueryLimit As Integer = 250
    Friend RetryCount As Integer = 5
    Friend Mode As CacheMode = CacheMode.Standard
    Friend TimeToLive As Integer = 86400

    Friend IncludeList As New NameList
    Friend ExcludeList As New NameList

    ''' <summary>
    ''' Two-way table between CacheMode values and their JSON strings; reads use Parse and writes
    ''' use GetString on the same table.
    ''' </summary>
    Private Shared ModeEncoding As New JsonMapX.EnumMap(Of CacheMode) From {
        {CacheMode.Standard, StringTable.GetString(-1842933932)},
        {CacheMode.OnlyMatching, StringTable.GetString(-1842933948)},
        {CacheMode.AllDynamicAndSecondary, StringTable.GetString(-1842934092)}}

    Public Overrides Sub JsonMap(sio As JsonMapX.Mapper)

        If sio.DeSerialize Then
            If sio.obj.HasMember(StringTable.GetString(-1842934106)) Then
                Dim o As Json.Object = sio.obj.GetObject(StringTable.GetString(-1842934106))
                Enabled = o.GetBool(StringTable.GetString(-1842934122))
                QueryLimit = o.GetInt(StringTable.GetString(-1842934136))
                RetryCount = o.GetInt(StringTable.GetString(-1842934022))
                Mode = ModeEncoding.Parse(o.GetString(StringTable.GetString(-1842934037)))
                ' Unlike the other reads, this one passes 86400, the field's default, as a second
                ' argument.
                TimeToLive = o.GetInt(StringTable.GetString(-1842933948), 86400)
            Else
                Enabled = sio.obj.GetBool(StringTable.GetString(-1842934050))
                QueryLimit = sio.obj.GetInt(StringTable.GetString(-1842934068))
                ' The flat form has no retry or mode member, so RetryCount is set to 1 and Mode is
                ' derived below.
                RetryCount = 1
                TimeToLive = sio.obj.GetInt(StringTable.GetString(-1842934216))
                ' For example, a stored 0 gives AllDynamicAndSecondary with TimeToLive 86400,
                ' while 3600 keeps 3600 with OnlyMatching.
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
            ' Integers are widened to Long before Add, and the keys match those of the nested read
            ' branch, so written data reads back through that branch.
            o.Add(StringTable.GetString(-1842934136), CLng(QueryLimit))
            o.Add(StringTable.GetString(-1842934022), CLng(RetryCount))
            o.Add(StringTable.GetString(-1842934037), ModeEncoding.GetString(Mode))
            o.Add(StringTable.GetString(-1842933948), CLng(TimeToLive))
            sio.obj.Add(StringTable.GetString(-1842934106), o)
        End If

        ' Runs in both directions; the lambda turns a list into JSON and NameList.FromJson builds
        ' one back.
        sio.MapObject(Of NameList)(StringTable.GetString(-1842934233), IncludeList, Function(list) list.ToJson(), AddressOf NameList.FromJson)
        sio.MapObject(Of NameList)(StringTable.GetString(-1842934247), ExcludeList, Function(list) list.ToJson(), AddressOf NameList.FromJson)

    End Sub

End Class
