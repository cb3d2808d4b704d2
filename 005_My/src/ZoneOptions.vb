' Holds the per-zone options and moves them to and from JSON, and can also load a subset of them
' from directive lines in zone text. JsonMap serves both directions. Which keys it visits depends
' on whether a master address is set, and on the _autoSign, _genZsk and _nsec3 flags, each mapped
' just before the keys it guards. The reverse range is fixed by the constructor when
' DnsHelpers.ParseArpaNetwork recognises the domain; otherwise it comes from the options.
' ParseZoneText resets the fields it can set before reading the text.
Imports WelviLix.SimpleDNS

Friend NotInheritable Class ZoneOptions
    Inherits JsonModel

    Friend _group As Integer = 0
    Friend _suspended As Boolean = False
    ''' <summary>
    ''' JsonMap passes a test on spec.None and a fresh RangeSpec for this field, matching this
    ''' initial value.
    ''' </summary>
    Friend _transferList As RangeSpec = New RangeSpec()
    ''' <summary>
    ''' Stays Nothing until the first key is added; JsonMap treats Nothing and an empty map alike.
    ''' </summary>
    Friend _transferKeys As Dictionary(Of DomName, ZoneEntry) = Nothing
    Friend _comments As String = String.Empty
    Friend _account As String = String.Empty
    ''' <summary>
    ''' A non-Nothing value marks the zone as secondary; HasMaster, HasNoMaster and the branch in
    ''' JsonMap all follow it.
    ''' </summary>
    Friend _masterAddress As SdnsIP = Nothing
    Friend _transferKey As ZoneEntry = Nothing
    Friend _allowNotify As Boolean = True
    Friend _notifyAddresses As List(Of SdnsIP) = New List(Of SdnsIP)
    Friend _defaultTtl As Integer = 3600
    Friend _updateList As RangeSpec = New RangeSpec()
    Private m_ReverseRange As AddressSpec = Nothing
    ''' <summary>
    ''' Set only in the constructor, so it is fixed for the object's lifetime.
    ''' </summary>
    Private ReadOnly reverseByName As Boolean
    Friend _autoSign As Boolean
    Friend _autoSignRepeatDays As Integer = 15
    Friend _autoSignValidDays As Integer = 45
    Friend _genZsk As Boolean
    Friend _genZskDays As Integer = 30
    Friend _genZskAlgorithm As DnsKeyTools.DnsAlgorithm = DnsKeyTools.DnsAlgorithm.RSASHA256
    Friend _genZskKeySize As Integer = 1024
    Friend _genZskRemoveDays As Integer = 15
    Friend _nsec3 As Boolean
    Friend _nsec3SaltLength As Integer = 8
    Friend _nsec3Iterations As Integer = 0
    Friend _dnssecKeyFile As String = Nothing
    Friend _defaultKskDays As Integer = 180
    Friend _defaultZskDays As Integer = 45

    ''' <summary>
    ''' When the domain has a built-in spec, that spec is fixed for the zone's lifetime and SetReverseRange
    ''' ignores later values.
    ''' </summary>
    Friend Sub New(ByVal domain As DomName)
        m_ReverseRange = DnsUtilities.DnsHelpers.ParseArpaNetwork(domain)
        reverseByName = m_ReverseRange IsNot Nothing
    End Sub

    Friend Function GetReverseRange() As AddressSpec
        Return m_ReverseRange
    End Function

    Friend Sub SetReverseRange(ByVal soa As AddressSpec)
        If Not reverseByName Then
            m_ReverseRange = soa
        End If
    End Sub

    Public Function HasNoMaster() As Boolean
        Return (_masterAddress Is Nothing)
    End Function

    Public Function HasMaster() As Boolean
        Return (_masterAddress IsNot Nothing)
    End Function

    Public Function HasReverseRange() As Boolean
        Return GetReverseRange() IsNot Nothing
    End Function

    ''' <summary>
    ''' The object is built for the domain first, so any reverse range taken from the name is
    ''' already in place when JsonMap runs in deserialize mode.
    ''' </summary>
    Friend Shared Function FromJson(ByVal domain As DomName, ByVal obj As Json.Object) As ZoneOptions
        Dim options As New ZoneOptions(domain)
        options.JsonMap(New JsonMapX.Mapper() With {.DeSerialize = True, .obj = obj})
        Return options
    End Function

    Friend Shared Function FromText(ByVal domain As DomName, ByVal text As String) As ZoneOptions
        ' The DirectCast requires the parsed JSON to be an object; any other top-level value
        ' throws InvalidCastException.
        Return FromJson(domain, DirectCast(Json.Parse(text, 0), Json.Object))
    End Function

    Public Overrides Sub JsonMap(ByVal jp As JsonMapX.Mapper)
        ' When saving, secondary is taken from HasMaster. The last lambda tests whether the JSON
        ' object has the key mapped to _masterAddress below. The text converter lowercases its
        ' input, accepts two fixed words and throws on anything else.
        Dim secondary As Boolean = HasMaster()
        jp.MapString(Of Boolean)(StringTable.Get(-1683176628), secondary,
            Function(value) If(value, StringTable.Get(-1683168323), StringTable.Get(-1683168341)),
            Function(text As String) As Boolean
                text = text.ToLower()
                If text = StringTable.Get(-1683168307) Then
                    Return True
                ElseIf text = StringTable.Get(-1683168291) Then
                    Return False
                Else
                    Throw New Exception(StringTable.Get(-1683168273))
                End If
            End Function,
            Function(value) False,
            Function() jp.obj.Members.ContainsKey(StringTable.Get(-1683176870)))
        ' A secondary zone maps only the master address and transfer key; the primary-only fields
        ' below are left untouched.
        If secondary Then
            jp.Map(StringTable.Get(-1683176870), _masterAddress)
            jp.MapDefNull(Of ZoneEntry)(StringTable.Get(-1683168268), _transferKey)
        Else
            jp.MapDef(StringTable.Get(-1683168358), _defaultTtl, 3600)
            jp.Map(Of RangeSpec)(StringTable.Get(-1683168504), _updateList,
                Function(spec) spec.None,
                Function() New RangeSpec())
            jp.MapDef(StringTable.Get(-1683170182), _allowNotify, True)
            jp.MapStringArray(Of List(Of SdnsIP))(StringTable.Get(-1683168371), _notifyAddresses,
                Function(list) list,
                Function(texts) New List(Of SdnsIP)(texts.Select(Of SdnsIP)(AddressOf SdnsIP.Parse)),
                Function(list) list.Count = 0,
                Function() New List(Of SdnsIP))
            ' The reverse range is reached through a getter and setter rather than a field, so it
            ' is mapped through a local and converted with ToString and AddressSpec.Parse.
            Dim soa As AddressSpec = GetReverseRange()
            jp.MapStringDefNull(Of AddressSpec)(StringTable.Get(-1683168490), soa,
                Function(spec) spec.ToString(),
                Function(text) AddressSpec.Parse(text))
            ' This writes back through SetReverseRange, so a built-in SOA spec survives a load that carries
            ' a different value.
            SetReverseRange(soa)
            jp.MapDef(StringTable.Get(-1683168474), _autoSign, False)
            ' On load, _autoSign was read by the line just above, so the keys it guards are read
            ' only when the JSON enables it. This makes key order significant; the same holds for
            ' _genZsk and _nsec3 below.
            If _autoSign Then
                jp.Map(StringTable.Get(-1683168455), _autoSignRepeatDays)
                jp.Map(StringTable.Get(-1683168418), _autoSignValidDays)
                jp.MapDef(StringTable.Get(-1683168410), _genZsk, False)
                If _genZsk Then
                    jp.Map(StringTable.Get(-1683168389), _genZskDays)
                    ' The algorithm is stored by its name from AlgorithmInfo.GetName and read back
                    ' with DnsKeyTools.ParseAlgorithm.
                    jp.MapString(Of DnsKeyTools.DnsAlgorithm)(StringTable.Get(-1683168632), _genZskAlgorithm, AddressOf AlgorithmInfo.GetName, AddressOf DnsKeyTools.ParseAlgorithm)
                    jp.Map(StringTable.Get(-1683168615), _genZskKeySize)
                    jp.Map(StringTable.Get(-1683168603), _genZskRemoveDays)
                End If
            End If
            jp.MapDef(StringTable.Get(-1683173542), _nsec3, False)
            If _nsec3 Then
                jp.Map(StringTable.Get(-1683173522), _nsec3SaltLength)
                jp.Map(StringTable.Get(-1683173512), _nsec3Iterations)
            End If
            ' A null or empty key file counts as the default, which is Nothing.
            jp.Map(StringTable.Get(-1683168564), _dnssecKeyFile,
                Function(text) String.IsNullOrEmpty(text),
                Function() Nothing)
            jp.MapDef(StringTable.Get(-1683168552), _defaultKskDays, 180)
            jp.MapDef(StringTable.Get(-1683168539), _defaultZskDays, 45)
        End If
        ' These keys are mapped for both primary and secondary zones.
        jp.MapDef(StringTable.Get(-1683168754), _group, 0)
        jp.MapDef(StringTable.Get(-1683168766), _suspended, False)
        jp.Map(Of RangeSpec)(StringTable.Get(-1683170200), _transferList,
            Function(spec) spec.None,
            Function() New RangeSpec())
        ' Each entry is stored under its own _keyName, so the dictionary key is rebuilt from the
        ' entry itself.
        jp.Map(Of DomName, ZoneEntry)(StringTable.Get(-1683168750), _transferKeys,
            Function(entry) entry._keyName,
            Function(map) map Is Nothing OrElse map.Count = 0,
            Function() Nothing)
        jp.MapDef(StringTable.Get(-1683168736), _comments, String.Empty)
        jp.MapDef(StringTable.Get(-1683168717), _account, String.Empty)
    End Sub

    ''' <summary>
    ''' The fields this text can set are reset first, so the result reflects only the text.
    ''' _masterAddress, _group, _suspended and the signing settings keep their values. Each line is
    ''' trimmed before it is examined.
    ''' </summary>
    Friend Sub ParseZoneText(ByVal text As String)
        Dim entry As ZoneEntry
        Dim ttl As Integer
        _transferKey = Nothing
        _allowNotify = True
        _notifyAddresses = New List(Of SdnsIP)
        _dnssecKeyFile = Nothing
        _updateList = New RangeSpec()
        _transferList = New RangeSpec()
        _transferKeys = Nothing
        _comments = String.Empty
        _defaultTtl = 3600
        Dim line As String, value As String
        Dim pos As Integer
        Dim keyword As String
        Dim spec As RangeSpec
        Dim reader As New System.IO.StringReader(text)
        Do
            line = reader.ReadLine()
            If line Is Nothing Then Exit Do
            line = line.Trim()
            If line.StartsWith(StringTable.Get(-1683171169), StringComparison.InvariantCultureIgnoreCase) Then
                ' The first five characters are dropped, and the line is cut at the comment marker
                ' used below. The rest is parsed as a duration; a value that fails to parse keeps
                ' the previous _defaultTtl.
                line = line.Substring(5).Trim()
                pos = line.IndexOf(StringTable.Get(-1683171043))
                If pos >= 0 Then line = line.Substring(0, pos).Trim()
                If DnsUtilities.DnsHelpers.TryParseDuration(line, ttl) Then _defaultTtl = ttl
            ElseIf line.Length >= 2 Then
                If line.StartsWith(StringTable.Get(-1683171043)) Then
                    line = line.Substring(1).Trim()
                    ' After the marker, a '$' starts a keyword directive; any other text is
                    ' collected as a comment.
                    If line(0) = "$"c Then
                        pos = line.IndexOf(" "c)
                        If pos < 0 Then pos = line.Length
                        If pos < line.Length Then
                            value = line.Substring(pos + 1).Trim()
                        Else
                            value = String.Empty
                        End If
                        ' The keyword starts at index 1, hence pos - 1; it is uppercased with
                        ' invariant culture before the comparisons.
                        keyword = line.Substring(1, pos - 1).ToUpperInvariant()
                        Select Case keyword
                            Case StringTable.Get(-1683168699)
                                If value.Length > 0 Then _transferList = RangeSpec.FromString(value)
                            Case StringTable.Get(-1683168681)
                                ' An entry that fails to parse is skipped. Dictionary.Add throws
                                ' ArgumentException if two entries share a key name.
                                If DnsTsig.TsigRecord.TryParseMfString(value, entry) Then
                                    If _transferKeys Is Nothing Then _transferKeys = New Dictionary(Of DomName, ZoneEntry)
                                    _transferKeys.Add(entry._keyName, entry)
                                End If
                            Case StringTable.Get(-1683168668)
                                ' The value is ignored; the keyword alone turns notification off.
                                _allowNotify = False
                            Case StringTable.Get(-1683168649)
                                If value.Length > 0 Then
                                    spec = RangeSpec.FromString(value)
                                    ' Items are used only when the spec is in the Some state, and
                                    ' each contributes only its FirstIP, so a prefix adds a single
                                    ' address.
                                    If spec.State = RangeSpec.StateEnum.Some Then
                                        Messages.ForEach(Of AddressSpec)(spec.Items, Sub(item) _notifyAddresses.Add(item.FirstIP))
                                    End If
                                End If
                            Case StringTable.Get(-1683168892)
                                If value.Length > 0 Then _updateList = RangeSpec.FromString(value)
                            Case StringTable.Get(-1683168878)
                                If value.Length > 0 Then _dnssecKeyFile = value
                            Case StringTable.Get(-1683168834)
                                ' Parses straight into _transferKey through the ByRef argument.
                                DnsTsig.TsigRecord.TryParseMfString(value, _transferKey)
                        End Select
                    Else
                        ' The separator string goes only between collected comment lines, never
                        ' before the first one.
                        _comments &= If(_comments.Length > 0, StringTable.Get(-1683175371), String.Empty) & line
                    End If
                End If
            End If
        Loop
    End Sub

End Class
