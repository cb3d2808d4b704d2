''' <summary>A view the main window docks (the active log); ResetSession runs when its window closes.</summary>
Public Class LogFormBase
    Inherits UserControl

    Public Overridable Sub ResetSession()
    End Sub
End Class
