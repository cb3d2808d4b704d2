''' <summary>
''' Lazily yields, in source order, only the items the predicate accepts; neither the source nor the
''' predicate runs until enumeration begins.
''' </summary>
<RecordModule>
Friend Module RecordFilter

    Iterator Function Where(Of T)(ByVal source As Generic.IEnumerable(Of T), ByVal predicate As Func(Of T, Boolean)) As Generic.IEnumerable(Of T)
        For Each item As T In source
            If predicate(item) Then
                Yield item
            End If
        Next
    End Function

End Module
