' Keeps cached records in a tree of domain-name labels. Each CacheNode holds one label, a link to
' its parent, a lazily created dictionary of children and a linked list of CacheRecord entries.
' CreateNode walks or extends the path for a name one label per level, and FullName rebuilds the
' name by climbing back to the root, whose Parent is Nothing.
Imports WelviLix.SimpleDNS

Public Class CacheNode
    Friend Name As DomName
    Friend NativeName As String
    Friend Parent As CacheNode
    Friend Children As Dictionary(Of DomName, CacheNode)
    Friend FirstRecord As CacheRecord
    Friend TreeNode As TreeNode

    Public Sub New()
    End Sub

    Friend Function CreateNode(Name As DomName) As CacheNode
        Return CreateNode(Name, Name.SegmentCount)
    End Function

    ''' <summary>
    ''' segCt counts the labels still to place, and each level looks up or creates the label at
    ''' index segCt-1. For a three-label name, the root gets a child for index 2, that child gets
    ''' one for index 1, and the node for index 0 is returned. A segCt of 0 returns this node, so an
    ''' empty name maps to the node itself.
    ''' </summary>
    Friend Function CreateNode(Name As DomName, segCt As Integer) As CacheNode
        If segCt = 0 Then Return Me
        If Children Is Nothing Then Children = New Dictionary(Of DomName, CacheNode)
        Dim cld As CacheNode = Nothing
        Dim n As DomName = Name.GetSegments(segCt - 1, 1)
        If Not Children.TryGetValue(n, cld) Then
            cld = New CacheNode
            cld.Name = n
            cld.NativeName = n.ToString(True)
            cld.Parent = Me
            Children.Add(n, cld)
        End If
        If segCt = 1 Then Return cld
        Return cld.CreateNode(Name, segCt - 1)
    End Function

    ''' <summary>
    ''' Each new record is pushed on the front, so the chain from FirstRecord reads newest first.
    ''' </summary>
    Friend Sub Add(TTL As Integer, Type As Integer, NX As Boolean, Data As Byte())
        Dim rec As New CacheRecord
        rec.TTL = TTL
        rec.Type = Type
        rec.NX = NX
        rec.Data = Data
        rec.NextRecord = FirstRecord
        FirstRecord = rec
    End Sub

    ''' <summary>
    ''' Counts this node plus all its descendants recursively; a leaf counts as 1.
    ''' </summary>
    Friend Function NodeCount() As Integer
        If Children Is Nothing Then Return 1
        Dim rv As Integer = 1
        For Each nd In Children.Values
            rv += nd.NodeCount()
        Next
        Return rv
    End Function

    Friend Function FullName() As DomName
        If Parent Is Nothing Then Return DomName.Root
        Return Name & Parent.FullName
    End Function

    ''' <summary>
    ''' Orders nodes by the display string from ToString(True) using culture-sensitive
    ''' String.Compare, whereas RawComparer uses DomName.CompareTo.
    ''' </summary>
    Friend Class NativeComparer
        Implements IComparer(Of CacheNode)

        Public Function Compare(x As CacheNode, y As CacheNode) As Integer Implements IComparer(Of CacheNode).Compare
            Return String.Compare(x.NativeName, y.NativeName)
        End Function

    End Class

    Friend Class RawComparer
        Implements IComparer(Of CacheNode)

        Public Function Compare(x As CacheNode, y As CacheNode) As Integer Implements IComparer(Of CacheNode).Compare
            Return x.Name.CompareTo(y.Name)
        End Function

    End Class

End Class
