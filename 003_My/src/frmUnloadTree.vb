''' <summary>
''' Removes the child tree nodes below ClNode (ClCt name nodes in all) while showing progress;
''' frmMain removes ClNode itself afterwards.
''' </summary>
Public Class frmUnloadTree
    Friend ClCt As Integer
    Friend ClNode As TreeNode
    Private Done As Integer

    Private Sub frmUnloadTree_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Refresh()
        ProgressBar1.Maximum = Math.Max(ClCt, 1)
        Done = 0
        Unload(ClNode)
        Close()
    End Sub

    ''' <summary>
    ''' Deepest nodes first, so each level is cleared in one call.
    ''' </summary>
    Private Sub Unload(n As TreeNode)
        For Each cn As TreeNode In n.Nodes
            Unload(cn)
        Next
        n.Nodes.Clear()
        If TypeOf n.Tag Is String Then Exit Sub
        Done += 1
        If Done Mod 200 = 0 Then
            ProgressBar1.Value = Math.Min(Done, ProgressBar1.Maximum)
            ProgressBar1.Refresh()
        End If
    End Sub

End Class
