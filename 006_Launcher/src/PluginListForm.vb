Imports System.Reflection
Imports System.Collections.ObjectModel
Imports WelviLix.SimpleDNS

Public NotInheritable Class PluginListForm

    Friend IsAdding As Boolean
    Friend Plugins As New List(Of PluginInfo)
    Private _editPresenter As New EditDialogPresenter(Me, "MF")

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        AddHandler AddButton.Click, AddressOf AddButton_Click
    End Sub

    Private Sub PluginListForm_Load( _
                ByVal sender As Object, _
                ByVal e As System.EventArgs) _
            Handles Me.Load
        Dim dllFiles As ReadOnlyCollection(Of String)
        Try
            dllFiles = My.Computer.FileSystem.GetFiles( _
                        AppState.PluginsPath, _
                        FileIO.SearchOption.SearchTopLevelOnly, _
                        "*.dll")
        Catch ex As Exception
            ' If the plugin folder cannot be read, the dialog opens with an empty list.
            Return
        End Try
        For Each DLLpath As String In dllFiles
            Dim dll As Assembly
            Dim types() As Type
            Try
                dll = Assembly.LoadFrom(DLLpath)
                types = dll.GetExportedTypes()
            Catch ex As Exception
                ' Files that fail to load, or whose exported types cannot be read, are skipped.
                Continue For
            End Try
            For Each t As Type In types
                Dim tkind As PluginKind
                tkind = TypeCategories.GetTypeCategory(t)
                If tkind <> PluginKind.Ignore Then
                    Dim df As New PluginInfo
                    df.Key = New PluginKey
                    With df.Key
                        .Kind = tkind
                        .DllName = IO.Path.GetFileName(DLLpath)
                        .FullName = t.FullName
                    End With

                    Dim fb As Plugin.IPlugInBase
                    ' Each exported type that is not ignored is instantiated once to read its
                    ' name, its questions and the list interfaces it implements.
                    fb = CType(dll.CreateInstance(t.FullName), _
                                Plugin.IPlugInBase)
                    df.LoadedName = fb.GetTypeInfo.Name
                    Plugins.Add(df)
                    If TypeOf fb Is Plugin.IQuestions Then
                        Dim qf As Plugin.IQuestions
                        qf = CType(fb, Plugin.IQuestions)
                        For Each q As Plugin.IQuestions.QuestionInfo In _
                                qf.QuestionList
                            df.Questions.Add(q)
                        Next
                    End If
                    df.ListsIPAddress = TypeOf fb Is Plugin.IListsIPAddress
                    df.ListsDomainName = TypeOf fb Is Plugin.IListsDomainName
                End If
            Next
        Next
        ' The root marker is inserted before the entry at index ItemCount, so it sits after the
        ' first ItemCount entries. For example, ItemCount 2 with entries A, B, C, D gives A, B,
        ' marker, C, D.
        Dim i As Integer = 0
        For Each fc As SessionRecord In AppState.PluginCatalogInstance.Items
            If i = AppState.PluginCatalogInstance.ItemCount Then
                PluginList.Items.Add(New SessionRecord With {.Id = SessionRecord.EmptyId})
            End If
            i += 1
            Dim nk As PluginInfo
            nk = FindPlugin(fc.Appearance)
            If Not nk Is Nothing Then
                fc.Appearance.Kind = nk.Key.Kind
            End If
            ' Entries with no loaded plugin are labelled "<error>", and editing them is refused.
            fc.Label = If(nk Is Nothing, "<error>", nk.LoadedName)
            PluginList.Items.Add(fc)
        Next
        ' After the loop i equals the entry count. If ItemCount is at least that count, the loop
        ' never placed the marker, so it goes at the end. Either way exactly one marker is added.
        If i <= AppState.PluginCatalogInstance.ItemCount Then
            PluginList.Items.Add(New SessionRecord With {.Id = SessionRecord.EmptyId})
        End If
        If PluginList.Items.Count > 0 Then
            PluginList.SelectedIndex = 0
        End If
    End Sub
    Friend Function FindPlugin( _
                ByVal index As PluginKey) _
            As PluginInfo
        Dim fp As PluginInfo
        For Each fp In Plugins
            ' Keys match by reference, not by their field values.
            If fp.Key Is index Then Return fp
        Next
        Return Nothing
    End Function
    Friend Function FindEntry( _
                ByVal searchId As Guid) _
            As SessionRecord
        For Each fc As SessionRecord In PluginList.Items
            If fc.Id = searchId Then
                Return fc
            End If
        Next
        Return Nothing
    End Function

    Private Sub PluginList_SelectedIndexChanged( _
                ByVal sender As Object, _
                ByVal e As System.EventArgs) _
            Handles PluginList.SelectedIndexChanged
        Dim f As Boolean = False
        Dim root As Boolean = False
        ' The root marker cannot be edited, removed or copied, but it can be moved to change where
        ' it splits the list.
        If PluginList.SelectedIndex >= 0 Then
            f = True
            root = CType(PluginList.Items(PluginList.SelectedIndex), _
                         SessionRecord).Id = SessionRecord.EmptyId
        End If
        EditButton.Enabled = f And Not root
        RemoveButton.Enabled = f And Not root
        CopyJsonButton.Enabled = f And Not root
        MoveUpButton.Enabled = f AndAlso PluginList.SelectedIndex > 0
        MoveDownButton.Enabled = f And _
                PluginList.SelectedIndex < PluginList.Items.Count - 1
    End Sub
    Friend Function ContainsName(ByVal name As String) As Boolean
        ' Names are compared case-insensitively.
        name = name.ToLower
        For i As Integer = 0 To PluginList.Items.Count - 1
            If CType(PluginList.Items(i), SessionRecord).Title.ToLower = _
                    name Then Return True
        Next i
        Return False
    End Function

    Friend Sub OnEditorClosing(ByVal sender As Object, _
                                ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Dim efc As PluginEditDialog
        Dim fc As SessionRecord
        Dim fc2 As SessionRecord
        Dim i As Integer
        Dim i2 As Integer
        Dim s2 As String = Nothing

        efc = CType(sender, PluginEditDialog)
        If efc.DialogResult <> Windows.Forms.DialogResult.OK Then Return
        fc = efc.CollectEntry()
        i2 = PluginList.Items.Count - 1

        For i = 0 To i2
            ' When editing, the selected row is skipped so an entry can keep its own name. When
            ' adding, every row is checked.
            If IsAdding Or PluginList.SelectedIndex <> i Then
                fc2 = CType(PluginList.Items(i), SessionRecord)
                If fc.Title.ToLower = fc2.Title.ToLower Then
                    AppState.ShowError("A filter named " & fc.Title & _
                        " already exists.")
                    efc.NameTextBox.Focus()
                    ' Cancelling the close keeps the editor open with its input intact.
                    e.Cancel = True
                    Return
                End If
                ' Instance conflicts are checked only against entries whose Appearance is the same
                ' object. InstanceConflict supplies the message in s2.
                If fc2.Appearance Is fc.Appearance Then
                    If efc._pluginInstance.InstanceConflict( _
                                fc.Description, fc2.Description, s2) Then
                        AppState.ShowError(s2)
                        efc.NameTextBox.Focus()
                        e.Cancel = True
                        Return
                    End If
                End If
                fc2 = Nothing
            End If
        Next i

        If IsAdding Then
            ' Added entries are appended at the very end, after the root marker.
            PluginList.SelectedIndex = PluginList.Items.Add(fc)
        Else
            i = PluginList.SelectedIndex
            ' The item is removed and reinserted so the list shows the new object in the same
            ' place.
            PluginList.Items.RemoveAt(i)
            PluginList.Items.Insert(i, fc)
            PluginList.SelectedIndex = i
        End If
    End Sub

    Private Sub EditButton_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs) _
            Handles EditButton.Click, PluginList.DoubleClick
        ' Double-click also reaches this handler, so the Enabled check keeps it from acting on the
        ' root marker.
        If PluginList.SelectedIndex >= 0 AndAlso EditButton.Enabled Then
            ' Clearing IsAdding makes the closing check skip the selected row.
            IsAdding = False
            Dim fc As SessionRecord = CType(PluginList.SelectedItem,  _
                                        SessionRecord)
            If FindPlugin(fc.Appearance) Is Nothing Then
                AppState.ShowError("Cannot edit a filter which is not installed")
                Return
            End If
            Dim dlg As New PluginEditDialog With {._catalog = Me}
            dlg.LoadExistingPlugin(fc)
            AddHandler dlg.FormClosing, AddressOf OnEditorClosing
            dlg.ShowDialog()
        End If
    End Sub

    Private Sub RemoveButton_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs) _
            Handles RemoveButton.Click
        If PluginList.SelectedIndex >= 0 Then
            PluginList.Items.RemoveAt(PluginList.SelectedIndex)
        End If
    End Sub

    Private Sub MoveDownButton_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs) _
            Handles MoveDownButton.Click
        Dim i As Integer
        i = PluginList.SelectedIndex
        If i < 0 Or i >= PluginList.Items.Count - 1 Then Return
        Dim o As Object
        o = PluginList.Items(i)
        PluginList.Items.RemoveAt(i)
        PluginList.Items.Insert(i + 1, o)
        PluginList.SelectedIndex = i + 1
    End Sub

    Private Sub MoveUpButton_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs) _
            Handles MoveUpButton.Click
        Dim i As Integer
        i = PluginList.SelectedIndex
        If i < 1 Then Return
        Dim o As Object
        o = PluginList.Items(i)
        PluginList.Items.RemoveAt(i)
        PluginList.Items.Insert(i - 1, o)
        PluginList.SelectedIndex = i - 1
    End Sub

    Private Sub OkButton_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs) _
            Handles OkButton.Click

        If PluginList.Items.Count > 0 Then
            Dim fl_last As SessionRecord
            fl_last = CType(PluginList.Items(PluginList.Items.Count - 1),  _
                            SessionRecord)
            ' A match-kind entry in the last position is refused, and nothing is saved.
            If fl_last.Appearance.Kind = PluginKind.Match Then
                AppState.ShowError("No filters exist after the match filter (" _
                            & fl_last.Title & "/" & fl_last.Label & _
                            "), which restricts everything after it")
                Return
            End If
        End If

        Dim i As Integer
        Dim fc As SessionRecord
        Dim old_settings As ItemListSetting
        ' The previous settings are kept so their entry ids can be matched against open dock
        ' windows once the new list is in place.
        old_settings = AppState.PluginCatalogInstance
        AppState.PluginCatalogInstance = New ItemListSetting
        For i = 0 To PluginList.Items.Count - 1
            fc = CType(PluginList.Items(i), SessionRecord)
            ' The marker's position becomes ItemCount, and the marker itself is not stored. For
            ' example, A, B, marker, C saves entries A, B, C with ItemCount 2. Without a marker,
            ' ItemCount keeps the value a new ItemListSetting starts with.
            If fc.Id = SessionRecord.EmptyId Then
                AppState.PluginCatalogInstance.ItemCount = i
                Continue For
            End If
            AppState.PluginCatalogInstance.Items.Add(fc)
        Next i
        AppInfo.SendCommand(Commands.LogCategory.SettingsChanged, _
            EntityJson.ToJson(Of ItemListSetting)(AppState.PluginCatalogInstance).EncodeJson(False, 0), _
            String.Empty)
        AppState.LoadViewPlugins()
        ' An open panel whose entry id is still in AppState.CurrentItems gets the new settings.
        ' Any other open panel is closed.
        For Each oldEntry As SessionRecord In old_settings.Items
            Dim iw As TD.SandDock.DockControl
            iw = AppState.MainWindow.DockManager.FindWindow(oldEntry.Id)
            If Not iw Is Nothing Then
                Dim fImportEx As Boolean = False
                For Each fc In AppState.CurrentItems
                    If oldEntry.Id = fc.Id Then
                        fImportEx = True
                        CType(iw.Controls(0), PluginPanel).ApplySettings(fc)
                        Exit For
                    End If
                Next fc
                If Not fImportEx Then
                    iw.Close()
                End If
            End If
        Next oldEntry
        ' The layout is saved after panels are closed, so closed panels are not part of it.
        AppState.MainWindow.DockManager.SaveLayout()
        Me.Close()
    End Sub

    Private Sub AboutButton_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs) _
            Handles AboutButton.Click
        Dim dlg As New AboutForm
        dlg.Caller = Me
        dlg.ShowDialog(Me)
    End Sub

    Private Sub CopyJsonButton_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs) _
            Handles CopyJsonButton.Click
        Dim doc As System.Xml.XmlDocument
        doc = New Xml.XmlDocument
        ' The copied JSON also carries the running application version.
        Dim obj As Json.[Object] = EntityJson.ToJson(Of SessionRecord)(CType(PluginList.SelectedItem, SessionRecord))
        obj.Add("DNSGUI-Version", My.Application.Info.Version.ToString())
        My.Computer.Clipboard.SetText(obj.EncodeJson(True, 0))

        AppState.ShowInfo("Filter copied to the clipboard.")
    End Sub


    ' Parse a filter and sub-filter name.  If the filter contains a sub-filter name,
    ' the parameter "name" is set to the filter name, the parameter "sname" is set
    ' to the sub-filter name and the function returns true.  Otherwise, the function
    ' returns false.
    Private Function parseSubFiltername(ByVal filter As String, ByRef name As String, ByRef sname As Integer) As Boolean
        Dim ix As Integer

        filter = filter.Trim()

        If Not filter.EndsWith(">") Then
            Return False
        End If

        ix = filter.LastIndexOf("<")
        If ix < 0 Then
            Return False
        End If

        ' The text between the last "<" and the final ">" must be a non-negative integer. For
        ' example, "Foo <12>" gives name "Foo" and sname 12, while "Foo <>" and "Foo <-1>" return
        ' False. The name is only assigned on success.
        If Not Int32.TryParse(filter.Substring(ix + 1, filter.Length - ix - 2), sname) OrElse sname < 0 Then
            Return False
        End If
        name = filter.Substring(0, ix).Trim()
        Return True
    End Function
End Class
