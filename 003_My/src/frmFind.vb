''' <summary>
''' Finds a domain name in the loaded cache and selects it in frmMain's name tree.
''' </summary>
Public Class frmFind

    Private Sub btnFind_Click(sender As Object, e As EventArgs) Handles btnFind.Click
        Dim dn As DomName
        If Not DomName.TryParse(txtName.Text.Trim, dn, True) Then
            MsgBox("Invalid domain name!", MsgBoxStyle.Exclamation, Text)
            txtName.Focus()
            Exit Sub
        End If
        Dim cn As CacheNode = FindNode(dn)
        If cn Is Nothing Then
            MsgBox(dn.ToString(frmMain.mnuIDN.Checked) & " was not found in the cache.", MsgBoxStyle.Information, Text)
            txtName.Focus()
            Exit Sub
        End If
        Dim n As TreeNode = ShowNode(cn)
        frmMain.NameTree.SelectedNode = n
        n.EnsureVisible()
        frmMain.NameTree.Focus()
        Close()
    End Sub

    ''' <summary>
    ''' Walks RootNode from the top label down; Nothing when a label is missing.
    ''' </summary>
    Friend Shared Function FindNode(dn As DomName) As CacheNode
        Dim cn As CacheNode = RootNode
        For i As Integer = dn.SegmentCount - 1 To 0 Step -1
            If cn.Children Is Nothing OrElse Not cn.Children.TryGetValue(dn.GetSegments(i, 1), cn) Then Return Nothing
        Next
        Return cn
    End Function

    ''' <summary>
    ''' Expands the parents from the root down, so that each level's tree nodes exist (frmMain
    ''' fills a node's children on its first expansion).
    ''' </summary>
    Private Shared Function ShowNode(cn As CacheNode) As TreeNode
        If cn.Parent IsNot Nothing Then ShowNode(cn.Parent).Expand()
        Return cn.TreeNode
    End Function

End Class
