' Stand-in for the commercial docking library TD.SandDock (not served): a DockControl is a plain panel that holds one
' docked view, and the SandDockManager keeps the open ones by their Guid.
Namespace Global.TD.SandDock

    Public Class DockControl
        Inherits UserControl

        Public Guid As Guid
        Friend Manager As SandDockManager

        Public Sub New(ByVal id As Guid, ByVal view As Control, ByVal title As String)
            Guid = id
            Text = title
            view.Dock = DockStyle.Fill
            Controls.Add(view)
        End Sub

        ''' <summary>Removes the window from its host and disposes the view.</summary>
        Public Sub Close()
            If Manager IsNot Nothing Then Manager.Windows.Remove(Me)
            If Parent IsNot Nothing Then Parent.Controls.Remove(Me)
            Dispose()
        End Sub
    End Class

    Public Class SandDockManager
        Friend ReadOnly Windows As New List(Of DockControl)
        Public DockSystemContainer As Control

        Public Sub Open(ByVal window As DockControl)
            window.Manager = Me
            window.Dock = DockStyle.Fill
            Windows.Add(window)
            DockSystemContainer.Controls.Add(window)
            window.BringToFront()
        End Sub

        Public Function FindWindow(ByVal id As Guid) As DockControl
            Return Windows.Find(Function(w) w.Guid = id)
        End Function

        ''' <summary>The layout is the set of open windows, which lives as long as the main window: nothing to write.</summary>
        Public Sub SaveLayout()
        End Sub
    End Class

End Namespace
