''' <summary>About the plug-in of the instance selected in the plug-in list: its name, file, type, version and kind.</summary>
Public NotInheritable Class AboutForm
    Inherits Form

    ''' <summary>
    ''' Must be set before the form loads, because Load reads the plug-in list's selected item and
    ''' looks up the plug-in through it.
    ''' </summary>
    Friend Caller As PluginListForm
    Private ReadOnly InfoLabel As New Label With {.Location = New Point(12, 12), .Size = New Size(360, 100)}
    Private ReadOnly CloseButton As New Button With {.Text = "OK", .Location = New Point(297, 120), .Size = New Size(75, 23), .DialogResult = DialogResult.OK}

    Public Sub New()
        Text = "About"
        ClientSize = New Size(384, 155)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange({InfoLabel, CloseButton})
        AcceptButton = CloseButton
    End Sub

    Private Sub AboutForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The selection counts only when the item is a PluginSettings. With nothing selected, or
        ' when FindPlugin finds no plug-in for its Info, the label says so and nothing else is
        ' read.
        Dim entry = TryCast(Caller.PluginList.SelectedItem, PluginSettings)
        Dim info = If(entry Is Nothing, Nothing, Caller.FindPlugin(entry.Info))
        If info Is Nothing Then
            InfoLabel.Text = "No installed plug-in is selected."
            Exit Sub
        End If
        ' The version shown is the file version of the plug-in's file in the plug-ins folder, read
        ' from disk rather than from the loaded type.
        Dim file = IO.Path.Combine(AppState.PluginsPath, info.Key.FileName)
        InfoLabel.Text = info.LoadedName & vbCrLf & vbCrLf & "File: " & info.Key.FileName & vbCrLf & "Type: " & info.Key.TypeName & vbCrLf &
            "Version: " & FileVersionInfo.GetVersionInfo(file).FileVersion & vbCrLf & "Kind: " & info.Key.Kind.ToString
    End Sub
End Class
