''' <summary>The docked view of a plug-in instance (a plug-in with IViewUI); ApplySettings gives it the instance's new settings.</summary>
Public Class PluginPanel
    Inherits UserControl

    Friend Settings As PluginSettings

    Friend Overridable Sub ApplySettings(ByVal settings As PluginSettings)
        Me.Settings = settings
        Text = settings.DisplayName
    End Sub
End Class
