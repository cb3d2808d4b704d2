''' <summary>
''' Builds a Json.Array from a sequence, in the sequence's order.
''' </summary>
Public Module JhJsonExtensionMethods

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToJsonArray(Of T As Json.BaseValue)(ByVal items As IEnumerable(Of T)) As Json.Array
        Dim a As New Json.Array
        For Each v In items
            a.Add(v)
        Next
        Return a
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToJsonArray(Of T)(ByVal items As IEnumerable(Of T), ByVal toJson As Func(Of T, Json.BaseValue)) As Json.Array
        Return items.Select(toJson).ToJsonArray
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToJsonArray(ByVal items As IEnumerable(Of Integer)) As Json.Array
        Return items.ToJsonArray(Function(v) New Json.Integer(v))
    End Function

    ''' <summary>
    ''' Each item is written as its ToString text.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToJsonStringArray(ByVal items As IEnumerable) As Json.Array
        Return items.Cast(Of Object).ToJsonArray(Function(v) New Json.String(v.ToString))
    End Function

End Module
