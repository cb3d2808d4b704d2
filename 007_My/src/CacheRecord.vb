''' <summary>
''' Class for containing one record of the zone database.
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class CacheRecord
    Inherits Object

    ' Class variables.
    ' Enabled.
    Friend IsEnabled As Boolean
    ' Visible.
    Friend IsVisible As Boolean
    ' Last modified.
    Friend LastModified As String
    ' Has rank.
    Friend HasRank As Boolean
    ' Rank.
    Friend Rank As UInteger
    ' Width.
    Friend Width As Integer
    ' Height.
    Friend Height As Integer
    ' Depth.
    Friend Depth As Integer
    ' Size.
    Friend Size As Integer
    ' Name.
    Friend Name As String
    ' Category.
    Friend Category As String
    ' Description.
    Friend Description As String
    ' Author.
    Friend Author As String

    ''' <summary>
    ''' The constructor is empty, so every field keeps its type default (False, zero or Nothing)
    ''' until a caller assigns it.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Return currently selected field.
    ''' </summary>
    ''' <param name="iElement">Integer.</param>
    ''' <returns>IComparable.</returns>
    ''' <remarks></remarks>
    Friend Function GetSortKey(ByVal iElement As Integer) As IComparable

        ' Maps a column index from 0 to 11 to one field, boxed as IComparable. Each index always
        ' returns the same field type or Nothing, so keys taken from two records at one index are
        ' alike.
        Select Case iElement
            Case 0 : Return IsEnabled
            Case 1 : Return IsVisible
            Case 2 : Return Name
            Case 3 : Return Me.LastModified
            Case 4
                ' Rank is returned only when HasRank is set. Otherwise Nothing is returned, so an
                ' unranked record gives no key rather than zero.
                If Me.HasRank Then
                    Return Me.Rank
                Else
                    Return Nothing
                End If
            ' Width is also gated on HasRank, with no flag of its own: HasRank False with Width 5
            ' returns Nothing.
            Case 5
                If Me.HasRank Then
                    Return Me.Width
                Else
                    Return Nothing
                End If
            Case 6
                If Me.HasRank Then
                    Return Me.Height
                Else
                    Return Nothing
                End If
            Case 7
                If Me.HasRank Then
                    Return Me.Depth
                Else
                    Return Nothing
                End If
            ' Size, Category, Description and Author are returned whatever HasRank holds.
            Case 8 : Return Me.Size
            Case 9 : Return Me.Category
            Case 10 : Return Me.Description
            Case 11 : Return Me.Author
            ' Any index outside 0 to 11, such as -1 or 12, returns Nothing instead of raising an
            ' error.
            Case Else : Return Nothing
        End Select

    End Function

End Class
