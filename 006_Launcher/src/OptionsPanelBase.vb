''' <summary>
''' Base user control for options pages, carrying a caption and an identifier that subclasses can
''' override.
''' </summary>
Public Class OptionsPanelBase
    Inherits System.Windows.Forms.UserControl

    Friend Caption As String
    Friend Identifier As String = StringTable.GetString(-1842931652)

    Friend Overridable Sub LoadSettings(ByVal dev As ServerSettings)
        ' A subclass that does not override LoadSettings stops here in the debugger.
        System.Diagnostics.Debugger.Break()
    End Sub
    Friend Overridable Sub SaveSettings(ByVal dev As ServerSettings)
    End Sub
    Friend Overridable Sub ValidateInput(ByRef name As String, ByRef img As Control)
    End Sub
End Class
