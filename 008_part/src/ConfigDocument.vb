' Lazily reads a list item of an object node as plain strings or 64-bit integers.
Partial Public NotInheritable Class ConfigDocument
    Partial Public NotInheritable Class ObjectNode
        Inherits Node
        Implements IEnumerable(Of KeyValuePair(Of String, Node))

        Friend Iterator Function GetStrings(ByVal index As Integer) As IEnumerable(Of String)
            ' Casts run during enumeration, so a non-list item or mismatched element throws
            ' InvalidCastException then, not at the call.
            For Each value In DirectCast(Items(index), ListNode)
                Yield DirectCast(value, StringNode).Text
            Next
        End Function

        Friend Iterator Function GetIntegers(ByVal index As Integer) As IEnumerable(Of Long)
            For Each value In DirectCast(Items(index), ListNode)
                Yield DirectCast(value, IntegerNode).Number
            Next
        End Function

    End Class

End Class
