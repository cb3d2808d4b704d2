''' <summary>The Add / Edit / Remove buttons beside a list; the list's owner handles the requests.</summary>
Public NotInheritable Class ActionBar
    Inherits UserControl

    Friend WithEvents btnAdd As New Button With {.Text = "Add...", .Location = New Point(0, 0), .Size = New Size(65, 23)}
    Friend WithEvents btnEdit As New Button With {.Text = "Edit...", .Location = New Point(0, 26), .Size = New Size(65, 23)}
    Friend WithEvents btnRemove As New Button With {.Text = "Remove", .Location = New Point(0, 52), .Size = New Size(65, 23)}
    ''' <summary>This bar has no move buttons; lists that want them set False.</summary>
    Public ShowMoveButtons As Boolean

    Public Event AddRequested()
    Public Event EditRequested()
    Public Event DeleteRequested()

    Public Sub New()
        Controls.AddRange({btnAdd, btnEdit, btnRemove})
    End Sub

    ''' <summary>Enables Edit and Remove, which need a selection.</summary>
    Public Property BtnEnabled As Boolean
        Get
            Return btnEdit.Enabled
        End Get
        Set(ByVal value As Boolean)
            btnEdit.Enabled = value
            btnRemove.Enabled = value
        End Set
    End Property

    Private Sub btnAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAdd.Click
        RaiseEvent AddRequested()
    End Sub

    Private Sub btnEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnEdit.Click
        RaiseEvent EditRequested()
    End Sub

    Private Sub btnRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnRemove.Click
        RaiseEvent DeleteRequested()
    End Sub
End Class
