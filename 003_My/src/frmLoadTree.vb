''' <summary>
''' Fills ExNode with the (already sorted) child names in CNList, for a node with so many children
''' that frmMain hands the work to this dialog.
''' </summary>
Public Class frmLoadTree
    Friend ShowNative As Boolean
    Friend ExNode As TreeNode
    Friend CNList As List(Of CacheNode)

    Private Sub frmLoadTree_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Refresh()
        ProgressBar1.Maximum = CNList.Count
        Dim nodes(CNList.Count - 1) As TreeNode
        Dim n As TreeNode
        For i As Integer = 0 To CNList.Count - 1
            Dim cn As CacheNode = CNList(i)
            If ShowNative Then
                n = New TreeNode(cn.NativeName)
            Else
                n = New TreeNode(cn.Name.ToString(False))
            End If
            n.Tag = cn
            cn.TreeNode = n
            ' Names with children get the same "DUMMY" placeholder as in frmMain.
            If cn.Children IsNot Nothing Then
                n.Nodes.Add("DUMMY").Tag = "DUMMY"
            End If
            nodes(i) = n
            If i Mod 200 = 0 Then
                ProgressBar1.Value = i
                ProgressBar1.Refresh()
            End If
        Next
        ExNode.TreeView.BeginUpdate()
        ExNode.Nodes.AddRange(nodes)
        ExNode.TreeView.EndUpdate()
        Close()
    End Sub

End Class
