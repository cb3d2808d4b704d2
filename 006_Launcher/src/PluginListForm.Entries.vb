Imports WelviLix.SimpleDNS

Partial Public NotInheritable Class PluginListForm

    ''' <summary>The Id of the list's root marker, the line above which the first LocalZones instances stand.</summary>
    Friend Shared ReadOnly EmptyId As Guid = Guid.NewGuid
    ''' <summary>Per instance, the name of its loaded plug-in, or "&lt;error&gt;" when the plug-in is not installed.</summary>
    Friend ReadOnly Labels As New Dictionary(Of Guid, String)

    ''' <summary>An instance shows as its name and its plug-in's name; the marker as its own text.</summary>
    Private Sub PluginList_Format(ByVal sender As Object, ByVal e As ListControlConvertEventArgs) Handles PluginList.Format
        Dim fc = CType(e.ListItem, PluginSettings)
        Dim label As String = Nothing
        If fc.Id = EmptyId Then
            e.Value = StringTable.Lookup(-1842914638)
        Else
            Labels.TryGetValue(fc.Id, label)
            e.Value = fc.DisplayName & StringTable.Lookup(-1842935670) & label & StringTable.Lookup(-1842935124)
        End If
    End Sub

    ''' <summary>Add: one of the plug-ins found in the plugins folder; its new instance goes to the end of the list.</summary>
    Private Sub AddButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim menu As New ContextMenuStrip
        For Each p In Plugins
            Dim info = p
            menu.Items.Add(info.LoadedName, Nothing, Sub()
                                                         IsAdding = True
                                                         Dim dlg As New PluginEditDialog With {._catalog = Me}
                                                         dlg.LoadNewPlugin(info)
                                                         AddHandler dlg.FormClosing, AddressOf OnEditorClosing
                                                         dlg.ShowDialog()
                                                     End Sub)
        Next
        If menu.Items.Count = 0 Then
            AppState.ShowWarning("No plug-ins found in " & AppState.PluginsPath)
            Exit Sub
        End If
        menu.Show(AddButton, 0, AddButton.Height)
    End Sub

End Class
