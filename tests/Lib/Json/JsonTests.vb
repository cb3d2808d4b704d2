Imports WelviLix.SimpleDNS
Imports Xunit

Public Class JsonTests

    ' A zone setting as a part maps it: a name, a port with default 53, a flag and nested items.
    Public Class Setting
        Inherits JhJsonMappable
        Public Name As String
        Public Port As Integer = 53
        Public Enabled As Boolean
        Public Children As New List(Of Setting)
        ''' <summary>
        ''' One JsonMap serves both directions. Map members are required when reading. MapDef leaves
        ''' Port out of the output when it equals 53 and gives it 53 when it is absent.
        ''' </summary>
        Public Overrides Sub JsonMap(m As JsonMapX.Mapper)
            m.Map("Name", Name)
            m.MapDef("Port", Port, 53)
            m.Map("Enabled", Enabled)
            m.Map("Children", Children)
        End Sub
    End Class

    <Fact>
    Public Sub ParseAndEncodeRoundTrip()
        Dim text = "{""a"":[1,-20,true,false,{}],""s"":""q\""b\\n\nt\tc\u0001\u00fc€😀"",""o"":{""x"":[]}}"
        Dim i = 0
        ' Parse skips the leading space and stops at the end of the value, so i ends at
        ' text.Length + 1, on the space before the comma.
        Dim v = Json.Parse(" " & text & " ,", i)
        Assert.Equal(text.Length + 1, i)
        Assert.Equal(text.Replace("\u00fc", "ü"), v.EncodeJson(False, 0))
        Dim o = DirectCast(v, Json.Object)
        Assert.Equal("q""b\n" & vbLf & "t" & vbTab & "c" & ChrW(1) & "ü€😀", o.GetString("s"))
        ' Integers are held as Long values.
        Assert.Equal(New Long() {1, -20}, o.GetArray("a").OfType(Of Json.Integer).Select(Function(n) n.Value))

        ' Indented output uses CRLF and two spaces per level; parsing it and encoding compactly
        ' again gives the same text as before.
        Dim indented = v.EncodeJson(True, 0)
        Assert.StartsWith("{" & vbCrLf & "  ""a"": [" & vbCrLf & "    1," & vbCrLf, indented)
        i = 0
        Assert.Equal(v.EncodeJson(False, 0), Json.Parse(indented, i).EncodeJson(False, 0))
    End Sub

    <Theory>
    <InlineData("{""a"" 1}")>
    <InlineData("[1,]")>
    <InlineData("1.5")>
    <InlineData("null")>
    <InlineData("""open")>
    <InlineData("{""a"":1")>
    Public Sub ParseRejectsBadText(text As String)
        ' Each case must fail with FormatException: a missing colon, a trailing comma, a fraction,
        ' the null literal, an unclosed string and an unclosed object. So this parser accepts
        ' neither fractional numbers nor null.
        Assert.Throws(Of FormatException)(Sub() Json.Parse(text, 0))
    End Sub

    <Fact>
    Public Sub TypedGettersReadWhatAddWrote()
        Dim created = New Date(2024, 2, 29, 13, 5, 7, 250)
        Dim src As New Json.Object
        src.Add("s", "text")
        src.Add("n", 7)
        src.Add("big", 5000000000L)
        src.Add("b", True)
        src.Add("d", created)
        src.Add("bin", New Byte() {0, 1, 254, 255})
        src.Add("ints", (New List(Of Integer) From {3, 4}).ToJsonArray)
        src.Add("strs", (New Object() {"x", 5}).ToJsonStringArray)
        src.Add("objs", {1, 2}.ToJsonArray(Function(n) New Json.Object))
        ' Add refuses a name that is already present with ArgumentException.
        Assert.Throws(Of ArgumentException)(Sub() src.Add("s", "again"))

        Dim i = 0
        ' Every value is read back after a trip through indented text, so each typed getter must
        ' parse what Add wrote: the date to the millisecond, the bytes, and 5000000000 as a Long
        ' beyond the range of Int32.
        Dim o = DirectCast(Json.Parse(src.EncodeJson(True, 0), i), Json.Object)
        Assert.Equal("text", o.GetString("s"))
        Assert.Equal(7, o.GetInt("n"))
        Assert.Equal(5000000000L, DirectCast(o.Members("big"), Json.Integer).Value)
        Assert.True(o.GetBool("b"))
        Assert.Equal(created, o.GetDateTime("d"))
        Assert.Equal(New Byte() {0, 1, 254, 255}, o.GetBinary("bin"))
        Assert.Equal(New Long() {3, 4}, o.GetArrayIntegers("ints"))
        ' ToJsonStringArray turned the number 5 into the string "5".
        Assert.Equal(New String() {"x", "5"}, o.GetArrayStrings("strs"))
        Assert.Equal(2, o.GetArray("objs").Cast(Of Json.Object).Count)

        Assert.False(o.HasMember("missing"))
        ' A getter returns its default only when the member is missing. Without a default, a
        ' missing member throws KeyNotFoundException, and a member of the wrong kind throws
        ' InvalidCastException.
        Assert.Equal("def", o.GetString("missing", "def"))
        Assert.Equal(53, o.GetInt("missing", 53))
        Assert.True(o.GetBool("missing", True))
        Assert.Equal(#1/1/1970#, o.GetDateTime("missing", #1/1/1970#))
        Assert.Equal("text", o.GetString("s", "def"))
        Assert.Throws(Of KeyNotFoundException)(Function() o.GetInt("missing"))
        Assert.Throws(Of InvalidCastException)(Function() o.GetInt("s"))
    End Sub

    <Fact>
    Public Sub MapperSerializesAndDeserializes()
        Dim s As New Setting With {.Name = "example.com", .Enabled = True}
        s.Children.Add(New Setting With {.Name = "child", .Port = 5353})

        Dim text = JsonMapX.Serialize(s).EncodeJson(False, 0)
        ' The outer Setting has Port 53, its default, so Port is absent from its output; the
        ' child's 5353 is written.
        Assert.Equal("{""Name"":""example.com"",""Enabled"":true,""Children"":[{""Name"":""child"",""Port"":5353,""Enabled"":false,""Children"":[]}]}", text)

        Dim back = JsonMapX.DeSerialize(Of Setting)(text)
        Assert.Equal("example.com", back.Name)
        Assert.Equal(53, back.Port)
        Assert.True(back.Enabled)
        Assert.Equal(5353, back.Children.Single.Port)

        ' Port may be missing when reading, but Enabled is mapped with Map, so its absence throws
        ' with this message.
        Dim ex = Assert.Throws(Of Exception)(Function() JsonMapX.DeSerialize(Of Setting)("{""Name"":""x"",""Children"":[]}"))
        Assert.Equal("Setting is missing: Enabled", ex.Message)
    End Sub

End Class
