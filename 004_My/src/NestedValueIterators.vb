' Lazily flattens xw's values, their values and each inner sequence into one stream of dk
' elements.
Partial Friend NotInheritable Class NestedValueIterators

    Public Iterator Function CAchedElement() As IEnumerable(Of dk)
        For Each ln In xw.Values
            For Each ln2 In ln.Values
                For Each x In ln2
                    Yield x
                Next
            Next
        Next
    End Function
End Class
