' Maps model objects to and from JSON objects through one two-way routine: a model's Conv method
' receives a MappingContext, and each Sync call inside it either writes a field into the context's
' JsonObject or reads it back into the ByRef field, depending on the Read flag. FromJson creates
' an empty model and runs Conv in read mode, while ToJson hands off to the model's own ToJson. The
' typed Sync helpers all end in one of three core routines, which differ only in how an absent
' member or a skipped value is treated: required, defaulted or left as Nothing.
' BidirectionalNameMap supplies case-insensitive lookups from names to values for enum-like
' fields.
Imports WelviLix.SimpleDNS

Public NotInheritable Class JsonMapper

  ''' <summary>
  ''' The New constraint lets an empty instance be built before Conv fills it; since Read is True,
  ''' each Sync call overwrites its field from jsonObj, and any exception from a missing required
  ''' member or a failed cast propagates, so the partly filled instance is never returned.
  ''' </summary>
  Public Shared Function FromJson(Of T As {JsonModel, New})(ByVal jsonObj As Json.Object) As T
    Dim res As New T
    res.Conv(New MappingContext() With {.Read = True, .JsonObject = jsonObj})
    Return res
  End Function

  Public Shared Function ToJson(Of T As JsonModel)(ByVal obj As T) As Json.Object
    Return obj.ToJson()
  End Function

  ''' <summary>
  ''' One context serves one direction: in write mode members accumulate in JsonObject in the order
  ''' Conv issues its Sync calls, and in read mode JsonObject holds the object being parsed.
  ''' </summary>
  Public NotInheritable Class MappingContext
    Public Read As Boolean
    Public JsonObject As New Json.Object

    ''' <summary>
    ''' Required member: writing always adds it, and reading throws when it is absent; the
    ''' converters use DirectCast, so a member of the wrong JSON kind fails with
    ''' InvalidCastException instead of being coerced.
    ''' </summary>
    Public Sub SyncValue(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, Json.BaseValue), ByVal FromJsonFunc As Func(Of Json.BaseValue, T))
      If Not Read Then
        JsonObject.Add(Name, ToJsonFunc(Value))
      Else
        Dim jstr As Json.BaseValue
        ' For example, reading with no "ttl" member throws with the message "JSON: Missing member
        ' ttl".
        If Not JsonObject.Members.TryGetValue(Name, jstr) Then Throw New Exception("JSON: Missing member " & Name)
        Value = FromJsonFunc(jstr)
      End If
    End Sub
    ''' <summary>
    ''' ShouldBeSkipped is consulted only when writing and DefaultValue only when reading an absent
    ''' member, so a present member is always converted even if it equals the default; the two
    ''' delegates should agree, or a skipped value will not survive a round trip.
    ''' </summary>
    Public Sub SyncValueOrDefault(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, Json.BaseValue), ByVal FromJsonFunc As Func(Of Json.BaseValue, T), ByVal ShouldBeSkipped As Func(Of T, Boolean), ByVal DefaultValue As Func(Of T))
      If Not Read Then
        If Not ShouldBeSkipped(Value) Then
          JsonObject.Add(Name, ToJsonFunc(Value))
        End If
      Else
        Dim jstr As Json.BaseValue
        If Not JsonObject.Members.TryGetValue(Name, jstr) Then
          Value = DefaultValue()
          Exit Sub
        End If
        Value = FromJsonFunc(jstr)
      End If
    End Sub
    ''' <summary>
    ''' Optional reference-style member: Nothing is omitted on write rather than emitted as a JSON
    ''' null, and an absent member reads back as Nothing without calling FromJsonFunc.
    ''' </summary>
    Public Sub SyncNonNullValue(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, Json.BaseValue), ByVal FromJsonFunc As Func(Of Json.BaseValue, T))
      If Not Read Then
        If Value IsNot Nothing Then
          JsonObject.Add(Name, ToJsonFunc(Value))
        End If
      Else
        Dim jstr As Json.BaseValue
        If Not JsonObject.Members.TryGetValue(Name, jstr) Then
          Value = Nothing
          Exit Sub
        End If
        Value = FromJsonFunc(jstr)
      End If
    End Sub

    Public Sub SyncBool(ByVal Name As String, ByRef Value As Boolean)
      SyncValue(Name, Value, Function(v) New Json.Boolean(v), Function(v) DirectCast(v, Json.Boolean).Value)
    End Sub
    Public Sub SyncBoolOrDefault(ByVal Name As String, ByRef Value As Boolean, ByVal ShouldBeSkipped As Func(Of Boolean, Boolean), ByVal DefaultValue As Func(Of Boolean))
      SyncValueOrDefault(Name, Value, Function(v) New Json.Boolean(v), Function(v) DirectCast(v, Json.Boolean).Value, ShouldBeSkipped, DefaultValue)
    End Sub
    ''' <summary>
    ''' A value equal to def is left out when writing and restored as def when missing; with def =
    ''' False, a False field writes nothing and reads back as False.
    ''' </summary>
    Public Sub SyncBoolExceptConstant(ByVal Name As String, ByRef Value As Boolean, ByVal def As Boolean)
      SyncValueOrDefault(Name, Value, Function(v) New Json.Boolean(v), Function(v) DirectCast(v, Json.Boolean).Value, Function(v) v = def, Function() def)
    End Sub
    ''' <summary>
    ''' In every Mapped variant ToUnderlying turns T into the JSON primitive for writing, and
    ''' fdefault turns the parsed primitive back into T; despite its name it is the reverse
    ''' conversion, not a fallback.
    ''' </summary>
    Public Sub SyncMappedBool(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToUnderlying As Func(Of T, Boolean), ByVal fdefault As Func(Of Boolean, T))
      SyncValue(Name, Value, Function(v) New Json.Boolean(ToUnderlying(v)), Function(v) fdefault(DirectCast(v, Json.Boolean).Value))
    End Sub

    Public Sub SyncInt(ByVal Name As String, ByRef Value As Integer)
      SyncValue(Name, Value, Function(v) New Json.Integer(v), Function(v) CInt(DirectCast(v, Json.Integer).Value))
    End Sub
    Public Sub SyncIntExceptConstant(ByVal Name As String, ByRef Value As Integer, ByVal def As Integer)
      ' The skip test is plain equality with def, and the default returned for a missing member is
      ' that same def.
      SyncIntOrDefault(Name, Value, Function(v) v = def, Function() def)
    End Sub
    Public Sub SyncIntOrDefault(ByVal Name As String, ByRef Value As Integer, ByVal ShouldBeSkipped As Func(Of Integer, Boolean), ByVal DefaultValue As Func(Of Integer))
      SyncValueOrDefault(Name, Value, Function(v) New Json.Integer(v), Function(v) CInt(DirectCast(v, Json.Integer).Value), ShouldBeSkipped, DefaultValue)
    End Sub
    Public Sub SyncMappedInt(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToUnderlying As Func(Of T, Integer), ByVal fdefault As Func(Of Integer, T))
      SyncValue(Name, Value, Function(v) New Json.Integer(ToUnderlying(v)), Function(v) fdefault(CInt(DirectCast(v, Json.Integer).Value)))
    End Sub

    Public Sub SyncString(ByVal Name As String, ByRef Value As String)
      SyncValue(Name, Value, Function(v) New Json.String(v), Function(v) DirectCast(v, Json.String).Value)
    End Sub
    Public Sub SyncStringExceptConstant(ByVal Name As String, ByRef Value As String, ByVal def As String)
      ' VB string equality treats Nothing and "" as equal, so with def = "" a Nothing field is
      ' also skipped and then reads back as "" rather than Nothing.
      SyncStringOrDefault(Name, Value, Function(v) v = def, Function() def)
    End Sub
    Public Sub SyncStringOrDefault(ByVal Name As String, ByRef Value As String, ByVal ShouldBeSkipped As Func(Of String, Boolean), ByVal DefaultValue As Func(Of String))
      SyncValueOrDefault(Name, Value, Function(v) New Json.String(v), Function(v) DirectCast(v, Json.String).Value, ShouldBeSkipped, DefaultValue)
    End Sub
    Public Sub SyncMappedString(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToUnderlying As Func(Of T, String), ByVal fdefault As Func(Of String, T))
      SyncValue(Name, Value, Function(v) New Json.String(ToUnderlying(v)), Function(v) fdefault(DirectCast(v, Json.String).Value))
    End Sub
    ''' <summary>
    ''' Here ShouldBeSkipped and DefaultValue work on T itself, not on the underlying string.
    ''' </summary>
    Public Sub SyncMappedString(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToUnderlying As Func(Of T, String), ByVal fdefault As Func(Of String, T), ByVal ShouldBeSkipped As Func(Of T, Boolean), ByVal DefaultValue As Func(Of T))
      SyncValueOrDefault(Name, Value, Function(v) New Json.String(ToUnderlying(v)), Function(v) fdefault(DirectCast(v, Json.String).Value), ShouldBeSkipped, DefaultValue)
    End Sub
    Public Sub SyncMappedNonNullString(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToUnderlying As Func(Of T, String), ByVal fdefault As Func(Of String, T))
      SyncNonNullValue(Name, Value, Function(v) New Json.String(ToUnderlying(v)), Function(v) fdefault(DirectCast(v, Json.String).Value))
    End Sub

    ''' <summary>
    ''' The caller's functions build and consume the nested Json.Object; a member holding any other
    ''' JSON kind fails the DirectCast on read.
    ''' </summary>
    Public Sub SyncMappedObject(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, Json.Object), ByVal FromJsonFunc As Func(Of Json.Object, T))
      SyncValue(Name, Value, Function(v) ToJsonFunc(v), Function(v) FromJsonFunc(DirectCast(v, Json.Object)))
    End Sub
    Public Sub SyncMappedObject(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, Json.Object), ByVal FromJsonFunc As Func(Of Json.Object, T), ByVal ShouldBeSkipped As Func(Of T, Boolean), ByVal DefaultValue As Func(Of T))
      SyncValueOrDefault(Name, Value, Function(v) ToJsonFunc(v), Function(v) FromJsonFunc(DirectCast(v, Json.Object)), ShouldBeSkipped, DefaultValue)
    End Sub
    Public Sub SyncMappedObjectNonNull(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, Json.Object), ByVal FromJsonFunc As Func(Of Json.Object, T))
      SyncNonNullValue(Name, Value, Function(v) ToJsonFunc(v), Function(v) FromJsonFunc(DirectCast(v, Json.Object)))
    End Sub

    Public Sub SyncMappedArray(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, Json.Array), ByVal FromJsonFunc As Func(Of Json.Array, T))
      SyncValue(Name, Value, Function(v) ToJsonFunc(v), Function(v) FromJsonFunc(DirectCast(v, Json.Array)))
    End Sub
    Public Sub SyncMappedArray(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, Json.Array), ByVal FromJsonFunc As Func(Of Json.Array, T), ByVal ShouldBeSkipped As Func(Of T, Boolean), ByVal DefaultValue As Func(Of T))
      SyncValueOrDefault(Name, Value, Function(v) ToJsonFunc(v), Function(v) FromJsonFunc(DirectCast(v, Json.Array)), ShouldBeSkipped, DefaultValue)
    End Sub

    Public Sub SyncMappedStringArray(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, IEnumerable), ByVal FromJsonFunc As Func(Of IEnumerable(Of String), T))
      ' Reading yields a lazy sequence, so a non-string element throws only when FromJsonFunc
      ' enumerates it, and not at all if FromJsonFunc never does.
      SyncValue(Name, Value, Function(v) ToJsonFunc(v).ToJsonStringArray(), Function(v) FromJsonFunc(DirectCast(v, Json.Array).Cast(Of Object)().Select(Function(a) DirectCast(a, Json.String).Value)))
    End Sub
    Public Sub SyncMappedStringArray(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, IEnumerable), ByVal FromJsonFunc As Func(Of IEnumerable(Of String), T), ByVal ShouldBeSkipped As Func(Of T, Boolean), ByVal DefaultValue As Func(Of T))
      SyncValueOrDefault(Name, Value, Function(v) ToJsonFunc(v).ToJsonStringArray(), Function(v) FromJsonFunc(DirectCast(v, Json.Array).Cast(Of Object)().Select(Function(a) DirectCast(a, Json.String).Value)), ShouldBeSkipped, DefaultValue)
    End Sub

    Public Sub SyncMappedIntArray(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, IEnumerable(Of Integer)), ByVal FromJsonFunc As Func(Of IEnumerable(Of Integer), T))
      ' Each element is cast to Json.Integer and narrowed with CInt as FromJsonFunc enumerates, so
      ' a non-integer element fails at that point.
      SyncValue(Name, Value, Function(v) ToJsonFunc(v).ToJsonArray(), Function(v) FromJsonFunc(DirectCast(v, Json.Array).Cast(Of Object)().Select(Function(a) CInt(DirectCast(a, Json.Integer).Value))))
    End Sub

    Public Sub SyncMappedObjectList(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, IEnumerable(Of Json.Object)), ByVal FromJsonFunc As Func(Of IEnumerable(Of Json.Object), T))
      ' Cast(Of Json.Object) is also lazy: an element that is not an object throws only once
      ' FromJsonFunc walks past it.
      SyncValue(Name, Value, Function(v) ToJsonFunc(v).ToJsonArray(), Function(v) FromJsonFunc(DirectCast(v, Json.Array).Cast(Of Json.Object)()))
    End Sub
    Public Sub SyncMappedObjectList(Of T)(ByVal Name As String, ByRef Value As T, ByVal ToJsonFunc As Func(Of T, IEnumerable(Of Json.Object)), ByVal FromJsonFunc As Func(Of IEnumerable(Of Json.Object), T), ByVal ShouldBeSkipped As Func(Of T, Boolean), ByVal DefaultValue As Func(Of T))
      SyncValueOrDefault(Name, Value, Function(v) ToJsonFunc(v).ToJsonArray(), Function(v) FromJsonFunc(DirectCast(v, Json.Array).Cast(Of Json.Object)()), ShouldBeSkipped, DefaultValue)
    End Sub

    ''' <summary>
    ''' Both directions go through the map's dictionaries, so a value with no registered name fails
    ''' on write, and an unregistered name fails on read with KeyNotFoundException; name matching is
    ''' case-insensitive.
    ''' </summary>
    Public Sub SyncMappedEnum(Of T)(ByVal Name As String, ByRef Value As T, ByVal Map As BidirectionalNameMap(Of T))
      SyncValue(Name, Value, Function(v) New Json.String(Map.GetName(v)), Function(v) Map.GetKey(DirectCast(v, Json.String).Value))
    End Sub

    Public Sub SyncList(Of T As {JsonModel, New})(ByVal Name As String, ByRef Value As List(Of T))
      ' Each element maps through its own ToJson or a fresh FromJson; ToList forces the whole
      ' array to be read here, so cast or missing-member errors surface inside this call.
      SyncMappedObjectList(Name, Value, Function(v) v.Select(AddressOf JsonMapper.ToJson(Of T)), Function(v) v.Select(AddressOf JsonMapper.FromJson(Of T)).ToList())
    End Sub

    Public Sub SyncDictionaryByKey(Of TKey, TValue As {JsonModel, New})(ByVal Name As String, ByRef Value As Dictionary(Of TKey, TValue), ByVal ToKey As Func(Of TValue, TKey))
      ' Only the values are written; keys are rebuilt on read by applying ToKey to each parsed
      ' value, so ToDictionary throws ArgumentException if two items yield the same key, e.g. two
      ' entries whose ToKey both return "a".
      SyncMappedObjectList(Name, Value, Function(v) v.Values.Select(AddressOf JsonMapper.ToJson(Of TValue)), Function(v) v.Select(AddressOf JsonMapper.FromJson(Of TValue)).ToDictionary(ToKey))
    End Sub
    Public Sub SyncDictionaryByKeyOrDefault(Of TKey, TValue As {JsonModel, New})(ByVal Name As String, ByRef Value As Dictionary(Of TKey, TValue), ByVal ToKey As Func(Of TValue, TKey), ByVal ShouldBeSkipped As Func(Of Dictionary(Of TKey, TValue), Boolean), ByVal DefaultValue As Func(Of Dictionary(Of TKey, TValue)))
      ' Same as SyncDictionaryByKey, but a skipped dictionary writes nothing and a missing member
      ' reads as DefaultValue().
      SyncMappedObjectList(Name, Value, Function(v) v.Values.Select(AddressOf JsonMapper.ToJson(Of TValue)), Function(v) v.Select(AddressOf JsonMapper.FromJson(Of TValue)).ToDictionary(ToKey), ShouldBeSkipped, DefaultValue)
    End Sub

    Friend Sub SyncDomName(ByVal Name As String, ByRef Value As DomName)
      ' The root name is written as an empty string; any other name is written with
      ' ToString(False) and read back through DomName.Parse with True.
      SyncValue(Name, Value, Function(v) New Json.String(If(v.IsRoot(), "", v.ToString(False))), Function(v) DomName.Parse(DirectCast(v, Json.String).Value, True))
    End Sub
    Friend Sub SyncIPv4(ByVal Name As String, ByRef Value As SdnsIPv4)
      ' Addresses travel in their textual form, produced by ToString and turned back by the type's
      ' Parse method.
      SyncValue(Name, Value, Function(v) New Json.String(v.ToString()), Function(v) SdnsIPv4.Parse(DirectCast(v, Json.String).Value))
    End Sub
    Friend Sub SyncIPv4NonNull(ByVal Name As String, ByRef Value As SdnsIPv4)
      SyncNonNullValue(Name, Value, Function(v) New Json.String(v.ToString()), Function(v) SdnsIPv4.Parse(DirectCast(v, Json.String).Value))
    End Sub
    Friend Sub SyncIPv6(ByVal Name As String, ByRef Value As SdnsIPv6)
      SyncValue(Name, Value, Function(v) New Json.String(v.ToString()), Function(v) SdnsIPv6.Parse(DirectCast(v, Json.String).Value))
    End Sub
    Friend Sub SyncIPv6NonNull(ByVal Name As String, ByRef Value As SdnsIPv6)
      SyncNonNullValue(Name, Value, Function(v) New Json.String(v.ToString()), Function(v) SdnsIPv6.Parse(DirectCast(v, Json.String).Value))
    End Sub
    Friend Sub SyncIP(ByVal Name As String, ByRef Value As SdnsIP)
      SyncValue(Name, Value, Function(v) New Json.String(v.ToString()), Function(v) SdnsIP.Parse(DirectCast(v, Json.String).Value))
    End Sub
    Friend Sub SyncIPNonNull(ByVal Name As String, ByRef Value As SdnsIP)
      SyncNonNullValue(Name, Value, Function(v) New Json.String(v.ToString()), Function(v) SdnsIP.Parse(DirectCast(v, Json.String).Value))
    End Sub
    Friend Sub SyncToken(ByVal Name As String, ByRef Value As CharacterString)
      SyncValue(Name, Value, Function(v) New Json.String(v.ToString()), Function(v) CharacterString.Parse(DirectCast(v, Json.String).Value))
    End Sub
    Friend Sub SyncTokenExceptConstant(ByVal Name As String, ByRef Value As CharacterString, ByVal fdefault As CharacterString)
      ' The skip test uses CharacterString's own = operator against fdefault, and a missing member
      ' reads back as that same fdefault instance.
      SyncValueOrDefault(Name, Value, Function(v) New Json.String(v.ToString()), Function(v) CharacterString.Parse(DirectCast(v, Json.String).Value), Function(v) v = fdefault, Function() fdefault)
    End Sub
    Friend Sub SyncRecord(ByVal Name As String, ByRef Value As IpRangeList)
      ' The range list supplies its own array form via ToJson and is rebuilt with
      ' IpRangeList.FromArray; a member that is not an array fails the cast.
      SyncValue(Name, Value, Function(v) v.ToJson(), Function(v) IpRangeList.FromArray(DirectCast(v, Json.Array)))
    End Sub
    Friend Sub SyncRecordNonNull(ByVal Name As String, ByRef Value As IpRangeList)
      SyncNonNullValue(Name, Value, Function(v) v.ToJson(), Function(v) IpRangeList.FromArray(DirectCast(v, Json.Array)))
    End Sub
  End Class

  ''' <summary>
  ''' Two dictionaries keep the mapping in both directions: keys map to names in their original
  ''' casing, and lower-cased names map back to keys, which is what makes name lookups
  ''' case-insensitive.
  ''' </summary>
  Public NotInheritable Class BidirectionalNameMap(Of U)
    Implements IEnumerable(Of KeyValuePair(Of U, String))

    Private ToUnderlyingD As New Dictionary(Of U, String)
    Private FromUnderlyingD As New Dictionary(Of String, U)

    Public Sub Add(ByVal Key As U, ByVal Name As String)
      ToUnderlyingD.Add(Key, Name)
      ' The name is lower-cased only for the reverse map, so "A" and "a" collide there, and
      ' Dictionary.Add throws ArgumentException on a duplicate key or name.
      FromUnderlyingD.Add(Name.ToLower, Key)
    End Sub

    Public Function GetKey(ByVal Name As String) As U
      ' An unknown name throws KeyNotFoundException, and a Nothing name fails on ToLower;
      ' TryGetKey is the non-throwing form.
      Return FromUnderlyingD(Name.ToLower)
    End Function
    Public Function TryGetKey(ByVal Name As String, ByRef Key As U) As Boolean
      ' Unlike GetKey, a Nothing name returns False here instead of throwing.
      If Name Is Nothing Then Return False
      Return FromUnderlyingD.TryGetValue(Name.ToLower, Key)
    End Function

    Public Function GetName(ByVal Key As U) As String
      ' A key that was never added throws KeyNotFoundException.
      Return ToUnderlyingD(Key)
    End Function

    ''' <summary>
    ''' Enumeration yields the pairs from the key-to-name dictionary, so names keep the casing given
    ''' to Add.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator(Of KeyValuePair(Of U, String)) Implements IEnumerable(Of KeyValuePair(Of U, String)).GetEnumerator
      Return ToUnderlyingD.GetEnumerator
    End Function

    ''' <summary>
    ''' The non-generic enumerator walks the same key-to-name pairs as the generic one.
    ''' </summary>
    Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return ToUnderlyingD.GetEnumerator
    End Function
  End Class

End Class
