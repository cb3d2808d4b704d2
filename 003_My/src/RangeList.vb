Partial Friend Class RangeList(Of T As IComparable(Of T))

    Private Structure Range
        Implements IComparable(Of Range)
        Friend First As T
        Friend Last As T

        ''' <summary>
        ''' Orders by First, then by Last.
        ''' </summary>
        Public Function CompareTo(other As Range) As Integer Implements IComparable(Of Range).CompareTo
            Dim c As Integer = First.CompareTo(other.First)
            If c <> 0 Then Return c
            Return Last.CompareTo(other.Last)
        End Function

        ''' <summary>
        ''' Bounds are inclusive: returns 0 when First &lt;= value &lt;= Last, and -1 when the range
        ''' lies wholly below value.
        ''' </summary>
        Public Function CompareToValue(value As T) As Integer
            If Last.CompareTo(value) < 0 Then Return -1
            If First.CompareTo(value) > 0 Then Return 1
            Return 0
        End Function

        Friend Shared Function Merge(a As Range, b As Range) As Range
            Dim firstValue As T
            If a.First.CompareTo(b.First) < 0 Then firstValue = a.First Else firstValue = b.First
            Dim lastValue As T
            If a.Last.CompareTo(b.Last) > 0 Then lastValue = a.Last Else lastValue = b.Last
            Return New Range With {.First = firstValue, .Last = lastValue}
        End Function
    End Structure

    Private _List As New List(Of Range)

    Friend Sub Add(valueFrom As T, valueTo As T)
        Dim ra As Range
        ra.First = valueFrom
        ra.Last = valueTo
        _List.Add(ra)
    End Sub

    ''' <summary>
    ''' Binary search for the first range whose Last is not below value, which requires _List to be
    ''' sorted and free of overlaps. Example: with [1-5], [10-20] and value 7, the search stops at
    ''' [10-20], which starts above 7, so the result is False.
    ''' </summary>
    Friend Function Contains(value As T) As Boolean
        If _List.Count = 0 Then Return False
        Dim Low As Integer, Mid As Integer
        Dim High As Integer = _List.Count - 1
        Do While (Low < High)
            Mid = Low + (High - Low) \ 2
            If _List(Mid).CompareToValue(value) < 0 Then
                Low = Mid + 1
            Else
                High = Mid
            End If
        Loop
        Return (_List(Low).CompareToValue(value) = 0)
    End Function

End Class
