' Flattens a set of chains, each a singly linked list of entries, either into one entry stream or
' into runs of same-kind entries. Both walks visit chains in Chains.Values order and never mix
' entries of two chains in one group.
Partial Friend NotInheritable Class NodeSequence
    Implements IEnumerable(Of Entry)

    Public Iterator Function Groups() As IEnumerable(Of EntrySet)
        For Each chain As ChainSequence In Chains.Values
            For Each item As EntrySet In chain.Groups()
                Yield item
            Next
        Next
    End Function

    Public Iterator Function GetEnumerator() As IEnumerator(Of Entry) Implements IEnumerable(Of Entry).GetEnumerator
        For Each chain As ChainSequence In Chains.Values
            For Each item As Entry In chain
                Yield item
            Next
        Next
    End Function

    Partial Private NotInheritable Class ChainSequence
        Implements IEnumerable(Of Entry)

        ''' <summary>
        ''' Splits the chain into runs of consecutive entries sharing Kind; kinds A,A,B,A give
        ''' {A,A},{B},{A}, and an empty chain gives none.
        ''' </summary>
        Public Iterator Function Groups() As IEnumerable(Of EntrySet)
            Dim current As EntrySet
            Dim node = Head
            While node IsNot Nothing
                If current Is Nothing Then
                    current = New EntrySet(node.Value)
                ElseIf node.Value.Kind = current.Header.Kind Then
                    current.Add(node.Value)
                Else
                    Yield current
                    current = New EntrySet(node.Value)
                End If
                node = node.NextNode
            End While
            ' Emits the last run, which the loop never yields because it only yields on a kind
            ' change.
            If current IsNot Nothing Then
                Yield current
            End If
        End Function

        Public Iterator Function GetEnumerator() As IEnumerator(Of Entry) Implements IEnumerable(Of Entry).GetEnumerator
            Dim node = Head
            While node IsNot Nothing
                Yield node.Value
                node = node.NextNode
            End While
        End Function

    End Class

End Class
