Imports WelviLix.SimpleDNS

Public NotInheritable Class DomainEditForm

    ''' <summary>
    ''' Must be set before OK is clicked.
    ''' </summary>
    Friend Registry As DomainRegistry

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Private Sub OkButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OkButton.Click
        If Not DomainBox.IsValid Then
            MessageBox.Show(Strings.ErrEnterMissingOrIT, Strings.EnterSOA, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        Dim n As DomName = DomainBox.Value
        ' The text box accepts wildcards, so a bare wildcard with fewer than two segments is
        ' rejected here, as is the root.
        If n.IsRoot OrElse (n.IsWildcard AndAlso n.SegmentCount() < 2) Then
            MessageBox.Show(Strings.ErrEnterMissingOrIT, Strings.EnterSOA, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' The dialog closes with OK only when TryAdd returns True. The callback shows the duplicate
        ' error when the compared names are equal.
        If Registry.TryAdd(DomainBox.Value, Function(ifp1 As Object, ifp2 As Object)
                                             If DirectCast(ifp1, DomName) = DirectCast(ifp2, DomName) Then
                                                 MessageBox.Show(Strings.ErrSOAAlreadyExists, Strings.EnterSOA, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                 Return True
                                             Else
                                                 Return False
                                             End If
                                         End Function) Then
            DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelButton.Click
        DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
