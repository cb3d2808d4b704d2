''' <summary>
''' Add, Edit and Remove buttons stacked beside a list. Edit and Remove start disabled; the owner
''' enables them while the list has a selection.
''' </summary>
Public Class ctlAddEditRemove
    Inherits UserControl

    ''' <summary>
    ''' The events carry no arguments, so the owner reads its own list's selection when it handles
    ''' them.
    ''' </summary>
    Friend Event ClickedAdd()
    Friend Event ClickedEdit()
    Friend Event ClickedRemove()

    Private WithEvents btnAdd As New Button With {.Text = "Add...", .Bounds = New Rectangle(0, 0, 65, 21)}
    Private WithEvents btnEdit As New Button With {.Text = "Edit...", .Bounds = New Rectangle(0, 27, 65, 21), .Enabled = False}
    Private WithEvents btnRemove As New Button With {.Text = "Remove", .Bounds = New Rectangle(0, 54, 65, 21), .Enabled = False}

    Public Sub New()
        Controls.AddRange({btnAdd, btnEdit, btnRemove})
        ' Three buttons 21 pixels high, placed at 0, 27 and 54, end at 54 + 21 = 75.
        Size = New Size(65, 75)
    End Sub

    ''' <summary>
    ''' Only this setter changes Edit and Remove, and it sets both together. Reading Edit's state
    ''' therefore reports both buttons.
    ''' </summary>
    Friend Property EnableEditRemove As Boolean
        Get
            Return btnEdit.Enabled
        End Get
        Set(value As Boolean)
            btnEdit.Enabled = value
            btnRemove.Enabled = value
        End Set
    End Property

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click
        RaiseEvent ClickedAdd()
    End Sub

    Private Sub btnEdit_Click(sender As Object, e As EventArgs) Handles btnEdit.Click
        RaiseEvent ClickedEdit()
    End Sub

    Private Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        RaiseEvent ClickedRemove()
    End Sub
End Class
