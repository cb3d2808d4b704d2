' Holds one session's identity, title, appearance key, flags, mode and class records, and maps
' them to and from configuration in a single SerializeFields sequence. The shared constructor
' builds the mode name table and a random sentinel Id before any instance is used. SerializeFields
' reads the appearance kind before deciding whether mode and items are handled, so that order must
' stay. ToString gives fixed text for the sentinel record and otherwise joins Title and Label.
Imports WelviLix.SimpleDNS.Plugin
Imports VB = Microsoft.VisualBasic

Friend NotInheritable Class SessionRecord
    Inherits ConfigSerializable
    Friend Appearance As PluginKey
    Friend Id As Guid
    Friend Title As String
    Friend Description As String
    Friend IsEnabled As Boolean
    Friend IsVisible As Boolean
    Friend Mode As VB.TriState
    Friend Items As DnsRecords.ClassRecord

    Private Shared ModeNames As EntityJson.KeyedStringTable(Of VB.TriState)

    Friend Shared EmptyId As Guid

    Friend Label As String

    Shared Sub New()
        Dim names As New EntityJson.KeyedStringTable(Of VB.TriState)
        names.Add(VB.TriState.True, StringTable.Lookup(-1842936798))
        names.Add(VB.TriState.False, StringTable.Lookup(-1842914309))
        names.Add(VB.TriState.UseDefault, StringTable.Lookup(-1842914321))
        ModeNames = names
        ' EmptyId is a new random Guid for each run, not Guid.Empty, so a record made by the
        ' instance constructor matches it only if its Id is set to it.
        EmptyId = Guid.NewGuid
    End Sub

    Public Sub New()
        Id = Guid.NewGuid()
        Title = String.Empty
    End Sub

    Public Overrides Sub SerializeFields(sf As EntityJson.ConfigReader)
        sf.XML(Of Guid)(StringTable.Lookup(-1842914334), Id, Function(g As Guid) g.ToString(), Function(s As String) New Guid(s))
        sf.String(StringTable.Lookup(-1842914341), Title)
        ' While reading, one particular stored kind text becomes Disabled directly instead of
        ' passing through TypeCategoryMap.
        If sf.Reading AndAlso sf.XmlOld.GetString(StringTable.Lookup(-1842914359)) = StringTable.Lookup(-1842914503) Then
            Appearance.Kind = PluginKind.Disabled
        Else
            sf.Enum(Of PluginKind)(StringTable.Lookup(-1842914359), Appearance.Kind, TypeCategories.TypeCategoryMap)
        End If
        sf.String(StringTable.Lookup(-1842914516), Appearance.Name)
        sf.String(StringTable.Lookup(-1842914526), Appearance.Source)
        sf.Bool(StringTable.Lookup(-1842914539), IsEnabled, False)
        sf.Bool(StringTable.Lookup(-1842914440), IsVisible, False)
        sf.String(StringTable.Lookup(-1842914465), Description)
        ' A Disabled kind skips Mode and Items, so they keep their current values.
        If Appearance.Kind <> PluginKind.Disabled Then
            sf.Enum(Of VB.TriState)(StringTable.Lookup(-1842914480), Mode, ModeNames)
            ' FromJson's result is cast with DirectCast, so a stored object of another type
            ' throws; a record that is Nothing or has no entries is reported as empty.
            sf.ObjList(Of DnsRecords.ClassRecord)(StringTable.Lookup(-1842914491), Items,
                Function(r As DnsRecords.ClassRecord) r.ToJson(),
                Function(j As WelviLix.SimpleDNS.Json.[Object]) DirectCast(DnsRecords.ConfigBase.FromJson(j), DnsRecords.ClassRecord),
                Function(r As DnsRecords.ClassRecord) r Is Nothing OrElse r.Entries.Count = 0,
                Function() Nothing)
        End If
    End Sub

    Public Overrides Function ToString() As String
        Dim result As String
        If Id = EmptyId Then
            result = StringTable.Lookup(-1842914638)
        Else
            result = Title & StringTable.Lookup(-1842935670) & Label & StringTable.Lookup(-1842935124)
        End If
        Return result
    End Function
End Class
