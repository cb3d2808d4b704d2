''' <summary>
''' Pairs an integer ID with a name, and sorts and displays each item by its name alone.
''' </summary>
Friend NotInheritable Class NamedItem
    Implements IComparable(Of NamedItem)
    Friend ID As Integer
    Friend Name As String
    Public Function CompareTo(ByVal other As NamedItem) As Integer Implements IComparable(Of NamedItem).CompareTo

        ' The comparison ignores case and ID, so "abc" and "ABC" return 0.
        Return String.Compare(Name, other.Name, True)
    End Function
    Public Overrides Function ToString() As String
        Return Name
    End Function
End Class
