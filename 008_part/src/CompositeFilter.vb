''' <summary>
''' A value matches when any contained filter matches it, so an empty list matches nothing.
''' Serialize picks the encoding by filter count: an empty filter for none, the single filter
''' itself, a pair, or cud with 4.
''' </summary>
Friend NotInheritable Class CompositeFilter(Of T)
    Inherits IFilter(Of T)

    Public Filters As List(Of IFilter(Of T))

    Public Overrides Function Matches(ByVal val As T) As Boolean
        For Each m As IFilter(Of T) In Filters
            If m.Matches(val) Then Return True
        Next
        Return False
    End Function

    Public Overrides Function Serialize() As Byte()
        Select Case Filters.Count
            Case 0 : Return New EmptyFilter(Of T)().Serialize
            Case 1 : Return Filters(0).Serialize
            Case 2 : Return New PairFilter(Of T)(Filters(0), Filters(1)).Serialize
            Case Else : Return cud(4, Filters)
        End Select
    End Function
End Class
