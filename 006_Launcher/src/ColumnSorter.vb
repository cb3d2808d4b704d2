Public NotInheritable Class ColumnSorter
	Implements System.Collections.IComparer

#Region "Fields"
	''' <summary>
	''' Column 0 starts as ascending, so the first click on column 0 sorts it descending.
	''' </summary>
	Private sortColumn As Integer = 0
	Private currentSortOrder As SortOrder = SortOrder.Ascending
	Private targetListView As ListView
#End Region

#Region "Constructors"
	Public Sub New(ByVal list As ListView)
		targetListView = list
		AddHandler list.ColumnClick, AddressOf OnColumnClick
	End Sub
#End Region

#Region "Methods"
	Private Sub OnColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs)
		' Determine if the clicked column is already the column that is being
		' sorted.
		If e.Column = sortColumn Then
			' Reverse the current sort direction for this column.
			If currentSortOrder = SortOrder.Ascending Then
				currentSortOrder = SortOrder.Descending
			Else
				currentSortOrder = SortOrder.Ascending
			End If
		Else
			' Set the column number that is to be sorted; default to ascending.
			sortColumn = e.Column
			currentSortOrder = SortOrder.Ascending
		End If

		' Perform the sort with these new sort options.
		targetListView.Sort()
	End Sub

	Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
		Dim itemX As ListViewItem
		Dim itemY As ListViewItem
		Dim compareResult, result As Integer
		itemX = CType(x, ListViewItem)
		itemY = CType(y, ListViewItem)
		' Texts compare with culture rules, not as numbers, so "10" sorts before "9". Every row
		' needs a subitem at sortColumn, or Item throws.
		compareResult = itemX.SubItems.Item(sortColumn).Text.CompareTo(itemY.SubItems.Item(sortColumn).Text)
		If currentSortOrder = SortOrder.Ascending Then
			result = compareResult
		Else
			' Negating reverses the order; equal texts still return 0.
			result = -compareResult
		End If
		Return result
	End Function
#End Region

End Class
