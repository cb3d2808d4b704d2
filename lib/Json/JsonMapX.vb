' Maps objects to and from a JSON object model through one per-type JsonMap routine that runs in
' both directions. JsonMapX.DeSerialize builds a new instance and passes its JsonMap a Mapper
' whose DeSerialize flag is set and whose obj holds the JSON object being read. Each Map-family
' call either adds the field's converted value to obj or reads the key back into the ByRef field,
' so one field list serves writing and reading. The typed overloads all end in one of three core
' routines: required, defaulted and nullable. EnumMap supplies the two-way text lookups used by
' MapEnum.
Imports WelviLix.SimpleDNS
Imports WelviLix.SimpleDNS.Json

Public Class JsonMapX

    ''' <summary>
    ''' On the read path, a fresh T from its parameterless constructor receives a Mapper in read
    ''' mode over obj, so each Map call in its JsonMap assigns a field from obj. Nested mappable
    ''' fields come back through this method, and each nesting level gets its own Mapper.
    ''' </summary>
    Public Shared Function DeSerialize(Of T As {JhJsonMappable, New})(ByVal obj As [Object]) As T
        Dim r As New T

        Dim x As New Mapper
        ' The flag must be set before JsonMap runs. If it stays False, the Map calls add the new
        ' instance's initial field values into obj instead of reading from it.
        x.DeSerialize = True
        x.obj = obj
        r.JsonMap(x)

        Return r
    End Function

    Public Shared Function DeSerialize(Of T As {JhJsonMappable, New})(ByVal v As BaseValue) As T
        ' DirectCast succeeds only when v really is a JSON object; any other value kind raises
        ' InvalidCastException.
        Return DeSerialize(Of T)(DirectCast(v, [Object]))
    End Function

    Public Shared Function DeSerialize(Of T As {JhJsonMappable, New})(ByVal s As String) As T
        Dim i As Integer = 0
        ' The parsed root goes through the same cast, so text whose top-level value is not an
        ' object fails with InvalidCastException.
        Return DeSerialize(Of T)(DirectCast(Parse(s, i), [Object]))
    End Function

    Public Shared Function Serialize(Of T As JhJsonMappable)(ByVal itm As T) As [Object]
        ' The write path hands off to the item's own Serialize member. Its result is the JSON
        ' object that MapObject stores when the item is nested in another object.
        Return itm.Serialize
    End Function

    ''' <summary>
    ''' Holds the direction and the JSON object for one nesting level. Every mapping method branches
    ''' on DeSerialize, either writing to obj or reading from it.
    ''' </summary>
    Public Class Mapper


        Public DeSerialize As Boolean
        ''' <summary>
        ''' Starts as an empty object that collects entries when writing. The read path in
        ''' JsonMapX.DeSerialize replaces it with the object being read.
        ''' </summary>
        Public obj As New [Object]

        ''' <summary>
        ''' For a required field, the value is always written. On read, a missing key throws with
        ''' the key name and leaves val unchanged. A present key of the wrong JSON kind fails at the
        ''' cast inside the deSerialize delegate.
        ''' </summary>
        Public Sub Map(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, BaseValue), ByVal deSerialize As Func(Of BaseValue, T))
            ' Me. is needed here because VB names ignore case. The parameter deSerialize hides
            ' this field, so the bare name would refer to the delegate.
            If Not Me.DeSerialize Then
                obj.Add(key, serialize.Invoke(val))
            Else
                Dim bv As BaseValue
                If Not obj.Members.TryGetValue(key, bv) Then Throw New Exception("Setting is missing: " & key)
                val = deSerialize.Invoke(bv)
            End If
        End Sub

        ''' <summary>
        ''' For a defaulted field, values that isDefault accepts are left out of the output, and an
        ''' absent key reads back as getDefault. With MapDef("port", val, 53), val = 53 writes
        ''' nothing and reads back as 53, while val = 80 writes "port": 80.
        ''' </summary>
        Public Sub Map(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, BaseValue), ByVal deSerialize As Func(Of BaseValue, T), ByVal isDefault As Func(Of T, Boolean), ByVal getDefault As Func(Of T))
            If Not Me.DeSerialize Then
                If Not isDefault.Invoke(val) Then
                    obj.Add(key, serialize.Invoke(val))
                End If
            Else
                Dim bv As BaseValue
                If Not obj.Members.TryGetValue(key, bv) Then
                    val = getDefault.Invoke
                Else
                    val = deSerialize.Invoke(bv)
                End If
            End If
        End Sub

        ''' <summary>
        ''' For an optional value, Nothing is left out on write and an absent key reads as Nothing.
        ''' T is unconstrained, so for a value type val IsNot Nothing is always True and the value
        ''' is always written; an absent key then yields the type's default.
        ''' </summary>
        Public Sub MapDefNull(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, BaseValue), ByVal deSerialize As Func(Of BaseValue, T))
            If Not Me.DeSerialize Then
                If val IsNot Nothing Then
                    obj.Add(key, serialize.Invoke(val))
                End If
            Else
                Dim bv As BaseValue
                If Not obj.Members.TryGetValue(key, bv) Then
                    val = Nothing
                Else
                    val = deSerialize.Invoke(bv)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Nested mappable objects reuse the object pipeline. JsonMapX.DeSerialize gives each
        ''' nested value its own Mapper over the nested JSON object.
        ''' </summary>
        Public Sub Map(Of T As {JhJsonMappable, New})(ByVal key As String, ByRef val As T, _
                ByVal isDefault As Func(Of T, Boolean), ByVal getDefault As Func(Of T))
            MapObject(Of T)(key, val, AddressOf JsonMapX.Serialize(Of T), AddressOf JsonMapX.DeSerialize(Of T), isDefault, getDefault)
        End Sub

        Public Sub Map(Of T As {JhJsonMappable, New})(ByVal key As String, ByRef val As T)
            MapObject(Of T)(key, val, AddressOf JsonMapX.Serialize(Of T), AddressOf JsonMapX.DeSerialize(Of T))
        End Sub

        Public Sub MapDefNull(Of T As {JhJsonMappable, New})(ByVal key As String, ByRef val As T)
            MapObjectDefNull(Of T)(key, val, AddressOf JsonMapX.Serialize(Of T), AddressOf JsonMapX.DeSerialize(Of T))
        End Sub

        Public Sub Map(ByVal key As String, ByRef val As Boolean)
            Map(Of Boolean)(key, val, _
                    Function(v As Boolean) New [Boolean](v), _
                    Function(j As BaseValue) DirectCast(j, [Boolean]).Value)
        End Sub

        Public Sub Map(ByVal key As String, ByRef val As Boolean, ByVal isDefault As Func(Of Boolean, Boolean), ByVal getDefault As Func(Of Boolean))
            Map(Of Boolean)(key, val, _
                    Function(v As Boolean) New [Boolean](v), _
                    Function(j As BaseValue) DirectCast(j, [Boolean]).Value, _
                    isDefault, getDefault)
        End Sub

        ''' <summary>
        ''' Equality with defaultVal decides whether the field is left out, so a field equal to its
        ''' default never appears in the output.
        ''' </summary>
        Public Sub MapDef(ByVal key As String, ByRef val As Boolean, ByVal defaultVal As Boolean)
            Map(Of Boolean)(key, val, _
                    Function(v As Boolean) New [Boolean](v), _
                    Function(bv As BaseValue) DirectCast(bv, [Boolean]).Value, _
                    Function(v As Boolean) v = defaultVal, _
                    Function() defaultVal)
        End Sub

        ''' <summary>
        ''' MapBool, MapInt and MapString store a custom T through a primitive JSON value. The
        ''' two-delegate call resolves to the required Map(Of T), so the key must be present on
        ''' read.
        ''' </summary>
        Public Sub MapBool(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, Boolean), ByVal deSerialize As Func(Of Boolean, T))
            Map(key, val, _
                    Function(v As T) New [Boolean](serialize.Invoke(v)), _
                    Function(j As BaseValue) deSerialize.Invoke(DirectCast(j, [Boolean]).Value))
        End Sub

        Public Sub Map(ByVal key As String, ByRef val As Integer)
            ' On read, the stored number goes through CInt. If the stored value is of a wider
            ' type, anything outside Integer range raises OverflowException.
            Map(Of Integer)(key, val, _
                    Function(v As Integer) New [Integer](v), _
                    Function(j As BaseValue) CInt(DirectCast(j, [Integer]).Value))
        End Sub

        Public Sub MapDef(ByVal key As String, ByRef val As Integer, ByVal def As Integer)
            ' Routes to the delegate-based Integer overload, so a value equal to def is left out
            ' and an absent key reads back as def.
            Map(key, val, Function(v As Integer) v = def, Function() def)
        End Sub

        Public Sub Map(ByVal key As String, ByRef val As Integer, ByVal isDefault As Func(Of Integer, Boolean), ByVal getDefault As Func(Of Integer))
            Map(Of Integer)(key, val, _
                    Function(v As Integer) New [Integer](v), _
                    Function(j As BaseValue) CInt(DirectCast(j, [Integer]).Value), _
                    isDefault, getDefault)
        End Sub

        Public Sub MapInt(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, Integer), ByVal deSerialize As Func(Of Integer, T))
            Map(key, val, _
                    Function(v As T) New [Integer](serialize.Invoke(v)), _
                    Function(j As BaseValue) deSerialize.Invoke(CInt(DirectCast(j, [Integer]).Value)))
        End Sub

        Public Sub Map(ByVal key As String, ByRef val As String)
            Map(Of String)(key, val, _
                    Function(v As String) New [String](v), _
                    Function(j As BaseValue) DirectCast(j, [String]).Value)
        End Sub

        Public Sub MapDef(ByVal key As String, ByRef val As String, ByVal defaultVal As String)
            Map(key, val, Function(s As String) s = defaultVal, Function() defaultVal)
        End Sub

        Public Sub Map(ByVal key As String, ByRef val As String, ByVal isDefault As Func(Of String, Boolean), ByVal getDefault As Func(Of String))
            Map(Of String)(key, val, _
                    Function(v As String) New [String](v), _
                    Function(j As BaseValue) DirectCast(j, [String]).Value, _
                    isDefault, getDefault)
        End Sub

        Public Sub MapString(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, String), ByVal deSerialize As Func(Of String, T))
            Map(key, val, _
                    Function(v As T) New [String](serialize.Invoke(v)), _
                    Function(j As BaseValue) deSerialize.Invoke(DirectCast(j, [String]).Value))
        End Sub

        Public Sub MapString(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, String), ByVal deSerialize As Func(Of String, T), ByVal isDefault As Func(Of T, Boolean), ByVal getDefault As Func(Of T))
            Map(key, val, _
                    Function(v As T) New [String](serialize.Invoke(v)), _
                    Function(j As BaseValue) deSerialize.Invoke(DirectCast(j, [String]).Value), _
                    isDefault, getDefault)
        End Sub

        ''' <summary>
        ''' Unlike MapString, a Nothing value is left out instead of being passed to serialize. An
        ''' absent key yields Nothing without calling deSerialize.
        ''' </summary>
        Public Sub MapStringDefNull(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, String), ByVal deSerialize As Func(Of String, T))
            MapDefNull(key, val, _
                    Function(v As T) New [String](serialize.Invoke(v)), _
                    Function(j As BaseValue) deSerialize.Invoke(DirectCast(j, [String]).Value))
        End Sub

        ''' <summary>
        ''' CType widens the produced object to BaseValue for the core Map. On read, the stored
        ''' value must be an object, or the inner DirectCast throws InvalidCastException.
        ''' </summary>
        Public Sub MapObject(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, [Object]), ByVal deSerialize As Func(Of [Object], T))
            Map(key, val, _
                    Function(v As T) CType(serialize.Invoke(v), BaseValue), _
                    Function(j As BaseValue) DirectCast(deSerialize.Invoke(DirectCast(j, [Object])), T))
        End Sub

        Public Sub MapObject(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, [Object]), ByVal deSerialize As Func(Of [Object], T), ByVal isDefault As Func(Of T, Boolean), ByVal getDefault As Func(Of T))
            Map(key, val, _
                    Function(v As T) CType(serialize.Invoke(v), BaseValue), _
                    Function(j As BaseValue) DirectCast(deSerialize.Invoke(DirectCast(j, [Object])), T), _
                    isDefault, getDefault)
        End Sub

        Public Sub MapObjectDefNull(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, [Object]), ByVal deSerialize As Func(Of [Object], T))
            MapDefNull(key, val, _
                    Function(v As T) CType(serialize.Invoke(v), BaseValue), _
                    Function(j As BaseValue) DirectCast(deSerialize.Invoke(DirectCast(j, [Object])), T))
        End Sub

        ''' <summary>
        ''' Follows the same pattern as MapObject but for JSON arrays; a stored value that is not an
        ''' array fails the cast on read.
        ''' </summary>
        Public Sub MapArray(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, [Array]), ByVal deSerialize As Func(Of [Array], T))
            Map(key, val, _
                    Function(v As T) CType(serialize.Invoke(v), BaseValue), _
                    Function(j As BaseValue) DirectCast(deSerialize.Invoke(DirectCast(j, [Array])), T))
        End Sub

        Public Sub MapArray(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, [Array]), ByVal deSerialize As Func(Of [Array], T), ByVal isDefault As Func(Of T, Boolean), ByVal getDefault As Func(Of T))
            Map(key, val, _
                    Function(v As T) CType(serialize.Invoke(v), BaseValue), _
                    Function(j As BaseValue) DirectCast(deSerialize.Invoke(DirectCast(j, [Array])), T), _
                    isDefault, getDefault)
        End Sub

        ''' <summary>
        ''' On read, deSerialize receives a lazy LINQ sequence. The per-element casts run only when
        ''' it is enumerated, so a non-string element throws at that point. If deSerialize keeps the
        ''' sequence without enumerating it, the error is deferred until later.
        ''' </summary>
        Public Sub MapStringArray(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, IEnumerable), ByVal deSerialize As Func(Of IEnumerable(Of String), T))
            Map(key, val, _
                    Function(v As T) CType(serialize.Invoke(v).ToJsonStringArray, BaseValue), _
                    Function(j As BaseValue) deSerialize.Invoke(DirectCast(j, [Array]).Select(Function(itm) DirectCast(itm, [String]).Value)))
        End Sub

        Public Sub MapStringArray(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, IEnumerable), ByVal deSerialize As Func(Of IEnumerable(Of String), T), ByVal isDefault As Func(Of T, Boolean), ByVal getDefault As Func(Of T))
            Map(key, val, _
                    Function(v As T) CType(serialize.Invoke(v).ToJsonStringArray, BaseValue), _
                    Function(j As BaseValue) deSerialize.Invoke(DirectCast(j, [Array]).Select(Function(itm) DirectCast(itm, [String]).Value)), _
                    isDefault, getDefault)
        End Sub

        Public Sub MapIntArray(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, IEnumerable(Of Integer)), ByVal deSerialize As Func(Of IEnumerable(Of Integer), T))
            ' Elements are read through CInt, the same way as a single Integer field, and this
            ' also happens lazily during enumeration.
            Map(key, val, _
                    Function(v As T) CType(serialize.Invoke(v).ToJsonArray, BaseValue), _
                    Function(j As BaseValue) deSerialize.Invoke(DirectCast(j, [Array]).Select(Function(itm) CInt(DirectCast(itm, [Integer]).Value))))
        End Sub

        Public Sub MapObjectArray(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, IEnumerable(Of [Object])), ByVal deSerialize As Func(Of IEnumerable(Of [Object]), T))
            ' Cast(Of [Object]) is lazy, so an element that is not a JSON object throws
            ' InvalidCastException only when deSerialize enumerates it.
            Map(key, val, _
                    Function(v As T) CType(serialize.Invoke(v).ToJsonArray, BaseValue), _
                    Function(j As BaseValue) deSerialize.Invoke(DirectCast(j, [Array]).Cast(Of [Object])))
        End Sub

        Public Sub MapObjectArray(Of T)(ByVal key As String, ByRef val As T, ByVal serialize As Func(Of T, IEnumerable(Of [Object])), ByVal deSerialize As Func(Of IEnumerable(Of [Object]), T), ByVal isDefault As Func(Of T, Boolean), ByVal getDefault As Func(Of T))
            Map(key, val, _
                    Function(v As T) CType(serialize.Invoke(v).ToJsonArray, BaseValue), _
                    Function(j As BaseValue) deSerialize.Invoke(DirectCast(j, [Array]).Cast(Of [Object])), _
                    isDefault, getDefault)
        End Sub

        ''' <summary>
        ''' Enum-like values are stored as their registered text. A value missing from mp throws
        ''' KeyNotFoundException on write. On read, text is matched case-insensitively, and unknown
        ''' text throws KeyNotFoundException.
        ''' </summary>
        Public Sub MapEnum(Of T)(ByVal key As String, ByRef val As T, ByVal mp As EnumMap(Of T))
            Map(Of T)(key, val, _
                    Function(v As T) New [String](mp.GetString(v)), _
                    Function(j As BaseValue) mp.Parse(DirectCast(j, [String]).Value))
        End Sub

        ''' <summary>
        ''' The key is required. Each element is written as a JSON object in list order, and the
        ''' read side builds a new List with ToList, replacing the existing reference. A Nothing
        ''' list makes Select throw ArgumentNullException on write.
        ''' </summary>
        Public Sub Map(Of T As {JhJsonMappable, New})(ByVal key As String, ByRef val As List(Of T))
            MapObjectArray(Of List(Of T))(key, val, _
                    Function(lst As List(Of T)) lst.Select(AddressOf JsonMapX.Serialize(Of T)), _
                    Function(arr As IEnumerable(Of [Object])) arr.Select(AddressOf JsonMapX.DeSerialize(Of T)).ToList)
        End Sub

        ''' <summary>
        ''' Only the dictionary's values are stored, as an array, and keys are rebuilt on read by
        ''' applying getKey to each deserialized value. Keys therefore come back as getKey computes
        ''' them, not as they were in the dictionary. If two elements give the same key, for example
        ''' both "a", ToDictionary throws ArgumentException.
        ''' </summary>
        Public Sub Map(Of TKey, TValue As {JhJsonMappable, New})(ByVal key As String, ByRef val As Dictionary(Of TKey, TValue), _
                ByVal getKey As Func(Of TValue, TKey))
            MapObjectArray(Of Dictionary(Of TKey, TValue))(key, val, _
                    Function(dict) dict.Values.Select(AddressOf JsonMapX.Serialize(Of TValue)), _
                    Function(col) col.Select(AddressOf JsonMapX.DeSerialize(Of TValue)).ToDictionary(getKey))
        End Sub

        Public Sub Map(Of TKey, TValue As {JhJsonMappable, New})(ByVal key As String, ByRef val As Dictionary(Of TKey, TValue), _
                ByVal getKey As Func(Of TValue, TKey), _
                ByVal isDefault As Func(Of Dictionary(Of TKey, TValue), Boolean), ByVal getDefault As Func(Of Dictionary(Of TKey, TValue)))
            ' In the defaulted form, isDefault sees the whole dictionary, and an absent key reads
            ' back as the dictionary getDefault returns.
            MapObjectArray(Of Dictionary(Of TKey, TValue))(key, val, _
                    Function(dict) dict.Values.Select(AddressOf JsonMapX.Serialize(Of TValue)), _
                    Function(col) col.Select(AddressOf JsonMapX.DeSerialize(Of TValue)).ToDictionary(getKey), _
                    isDefault, getDefault)
        End Sub

    End Class

    ''' <summary>
    ''' Provides lookup in both directions between values and their text names. Text is keyed
    ''' lowercased so parsing ignores case, while GetString and enumeration return the text as it
    ''' was registered.
    ''' </summary>
    Public Class EnumMap(Of T)
        Implements IEnumerable(Of KeyValuePair(Of T, String))

        Private TextByValue As New Dictionary(Of T, String)
        Private ValueByText As New Dictionary(Of String, T)

        Public Sub Add(ByVal v As T, ByVal s As String)
            ' TextByValue is filled first. A text that matches an earlier one apart from case
            ' throws ArgumentException from the second Add after the value is already in
            ' TextByValue. For example, Add(A, "Tcp") then Add(B, "TCP") leaves B with text but
            ' unparsable.
            TextByValue.Add(v, s)
            ValueByText.Add(s.ToLower, v)
        End Sub

        Public Function Parse(ByVal s As String) As T
            ' Item throws KeyNotFoundException for unknown text, and ToLower throws
            ' NullReferenceException on Nothing. TryParse is the form that does not throw.
            Return ValueByText.Item(s.ToLower)
        End Function

        Public Function TryParse(ByVal s As String, ByRef rv As T) As Boolean
            ' The Nothing check short-circuits before ToLower. On failure, TryGetValue sets rv to
            ' the default of T.
            Return (s IsNot Nothing) AndAlso ValueByText.TryGetValue(s.ToLower, rv)
        End Function

        Public Function GetString(ByVal v As T) As String
            ' Throws KeyNotFoundException for a value that was never added.
            Return TextByValue.Item(v)
        End Function

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of System.Collections.Generic.KeyValuePair(Of T, String)) Implements System.Collections.Generic.IEnumerable(Of System.Collections.Generic.KeyValuePair(Of T, String)).GetEnumerator
            ' Enumerates TextByValue, so pairs carry the text as registered. The non-generic
            ' enumerator below returns the same sequence.
            Return TextByValue.GetEnumerator
        End Function

        Private Function GetEnumerator1() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return TextByValue.GetEnumerator
        End Function
    End Class

End Class
