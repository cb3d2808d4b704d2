' Manages the ordered list of configured plug-in entries: it shows them, validates edits, reorders
' them and saves them back to the application catalog. On load it scans the plug-ins folder for
' DLLs and creates an instance of each exported type that LookupKinds.ClassifyKind gives a nonzero
' kind, recording its key, name, questions and capabilities in Plugins. It then fills PluginList
' from the saved catalog, inserting a marker row with EmptyId at position LocalZoneCount.
' PluginEditDialog's FormClosing is routed to OnEditorClosing, which rejects duplicate names and
' instance conflicts before the list changes. OK rebuilds the catalog from the list order, sends
' it as JSON, reloads view plug-ins and updates or closes open dock panels.
Imports System.Reflection
Imports System.Collections.ObjectModel
Imports WelviLix.SimpleDNS

Public NotInheritable Class PluginListForm

    ''' <summary>
    ''' OnEditorClosing reads this flag: True appends the edited entry and checks it against every
    ''' row, False replaces the selected row and skips it in the checks. EditButton_Click sets it to
    ''' False.
    ''' </summary>
    Friend IsAdding As Boolean
    ''' <summary>
    ''' Filled during Load with one PluginInfo per classified exported type. FindPlugin searches it,
    ''' so every lookup returns Nothing until Load has run.
    ''' </summary>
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
            ' If the plugin folder cannot be read, no plug-in is found, and the saved entries are
            ' still listed (as "<error>").
            dllFiles = New ReadOnlyCollection(Of String)(New String() {})
        End Try
        For Each DLLpath As String In dllFiles
            Dim dll As Assembly
            Dim types() As Type
            ' A DLL that fails to load or to list its exported types is skipped, so the scan still
            ' covers the remaining files.
            Try
                dll = Assembly.LoadFrom(DLLpath)
                types = dll.GetExportedTypes()
            Catch ex As Exception
                Continue For
            End Try
            For Each t As Type In types
                Dim tkind As DomainName
                tkind = LookupKinds.ClassifyKind(t)
                If tkind <> 0 Then
                    Dim df As New PluginInfo
                    df.Key = New DnsNameKey
                    With df.Key
                        .Kind = tkind
                        .FileName = IO.Path.GetFileName(DLLpath)
                        .TypeName = t.FullName
                    End With

                    ' The instance is created by full type name, and CType requires every
                    ' classified type to implement IPlugInBase.
                    Dim fb As Plugin.IPlugInBase
                    fb = CType(dll.CreateInstance(t.FullName), _
                                Plugin.IPlugInBase)
                    df.LoadedName = fb.GetTypeInfo.Name
                    Plugins.Add(df)
                    ' The questions are copied from the plug-in, and the two flags record which
                    ' optional interfaces the instance implements.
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
        ' i counts the saved entries already added; when it equals LocalZoneCount, the marker row
        ' is inserted first. For example, LocalZoneCount 2 with saved A, B, C gives A, B, marker,
        ' C.
        Dim i As Integer = 0
        For Each fc As PluginSettings In AppState.PluginCatalogInstance.Instances
            If i = AppState.PluginCatalogInstance.LocalZoneCount Then
                PluginList.Items.Add(New PluginSettings With {.Id = EmptyId})
            End If
            i += 1
            Dim nk As PluginInfo
            nk = FindPlugin(fc.Info)
            ' The saved Kind is refreshed from the scanned plug-in. An entry whose plug-in was not
            ' found keeps its stored Kind and is labelled "<error>".
            If Not nk Is Nothing Then
                fc.Info.Kind = nk.Key.Kind
            End If
            Labels(fc.Id) = If(nk Is Nothing, "<error>", nk.LoadedName)
            PluginList.Items.Add(fc)
        Next
        ' This handles a loop that never reached LocalZoneCount. With entries A, B and
        ' LocalZoneCount 2, i ends at 2, so the marker goes last; an empty catalog with
        ' LocalZoneCount 0 shows only the marker.
        If i <= AppState.PluginCatalogInstance.LocalZoneCount Then
            PluginList.Items.Add(New PluginSettings With {.Id = EmptyId})
        End If
        If PluginList.Items.Count > 0 Then
            PluginList.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Returns the first scanned plug-in whose key matches, or Nothing. A Nothing result is how the
    ''' form tells that a saved entry's plug-in is not installed.
    ''' </summary>
    Friend Function FindPlugin( _
                ByVal index As DnsNameKey) _
            As PluginInfo
        Dim fp As PluginInfo
        For Each fp In Plugins
            ' Keys match by file name (any case) and type name.
            If fp.Key = index Then Return fp
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Searches every row, including the marker, so searching for EmptyId returns the marker row.
    ''' Returns Nothing when no row has the id.
    ''' </summary>
    Friend Function FindEntry( _
                ByVal searchId As Guid) _
            As PluginSettings
        For Each fc As PluginSettings In PluginList.Items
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
        ' The marker row can be selected and moved, but it cannot be edited, removed or copied.
        Dim f As Boolean = False
        Dim root As Boolean = False
        If PluginList.SelectedIndex >= 0 Then
            f = True
            root = CType(PluginList.Items(PluginList.SelectedIndex), _
                         PluginSettings).Id = EmptyId
        End If
        EditButton.Enabled = f And Not root
        RemoveButton.Enabled = f And Not root
        CopyJsonButton.Enabled = f And Not root
        MoveUpButton.Enabled = f AndAlso PluginList.SelectedIndex > 0
        MoveDownButton.Enabled = f And _
                PluginList.SelectedIndex < PluginList.Items.Count - 1
    End Sub
    ''' <summary>
    ''' The comparison is case-insensitive because both sides are lowered. A name of Nothing throws
    ''' at ToLower.
    ''' </summary>
    Friend Function ContainsName(ByVal name As String) As Boolean
        name = name.ToLower
        For i As Integer = 0 To PluginList.Items.Count - 1
            If CType(PluginList.Items(i), PluginSettings).DisplayName.ToLower = _
                    name Then Return True
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Runs while the editor closes. Setting e.Cancel keeps the dialog open with focus on the name
    ''' box, so the user can correct the entry. The list changes only after every check passes.
    ''' </summary>
    Friend Sub OnEditorClosing(ByVal sender As Object, _
                                ByVal e As System.Windows.Forms.FormClosingEventArgs)
        Dim efc As PluginEditDialog
        Dim fc As PluginSettings
        Dim fc2 As PluginSettings
        Dim i As Integer
        Dim i2 As Integer
        Dim s2 As String = Nothing

        efc = CType(sender, PluginEditDialog)
        ' Any result other than OK closes the dialog and leaves the list unchanged.
        If efc.DialogResult <> Windows.Forms.DialogResult.OK Then Return
        fc = efc.CollectEntry()
        i2 = PluginList.Items.Count - 1

        ' When editing, the selected row is skipped so that the entry is not compared with its own
        ' earlier version. Renaming nothing on row 3, for example, still passes.
        For i = 0 To i2
            If IsAdding Or PluginList.SelectedIndex <> i Then
                fc2 = CType(PluginList.Items(i), PluginSettings)
                If fc.DisplayName.ToLower = fc2.DisplayName.ToLower Then
                    AppState.ShowError("A filter named " & fc.DisplayName & _
                        " already exists.")
                    efc.txtName.Focus()
                    e.Cancel = True
                    Return
                End If
                ' Instance conflicts are checked only against entries of the same plug-in.
                ' InstanceConflict supplies the message in s2.
                If fc2.Info = fc.Info Then
                    If efc._pluginInstance.InstanceConflict( _
                                fc.Config, fc2.Config, s2) Then
                        AppState.ShowError(s2)
                        efc.txtName.Focus()
                        e.Cancel = True
                        Return
                    End If
                End If
                fc2 = Nothing
            End If
        Next i

        ' A new entry is appended after every row, including the marker, and becomes the
        ' selection. An edited entry replaces the selected row at the same index, so its position
        ' is kept.
        If IsAdding Then
            PluginList.SelectedIndex = PluginList.Items.Add(fc)
        Else
            i = PluginList.SelectedIndex
            PluginList.Items.RemoveAt(i)
            PluginList.Items.Insert(i, fc)
            PluginList.SelectedIndex = i
        End If
    End Sub

    Private Sub EditButton_Click( _
                ByVal sender As System.Object, _
                ByVal e As System.EventArgs) _
            Handles EditButton.Click, PluginList.DoubleClick
        ' The Enabled check stops a double-click on the marker row, or on no row, from opening the
        ' editor.
        If PluginList.SelectedIndex >= 0 AndAlso EditButton.Enabled Then
            IsAdding = False
            Dim fc As PluginSettings = CType(PluginList.SelectedItem,  _
                                        PluginSettings)
            If FindPlugin(fc.Info) Is Nothing Then
                AppState.ShowError("Cannot edit a filter which is not installed")
                Return
            End If
            ' The dialog gets this form as its catalog. The closing handler is attached before
            ' ShowDialog, so validation runs when the dialog closes.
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
        ' This changes the list only. The catalog is not changed until OK.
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
        ' No selection or the last row returns early. Otherwise the item is moved by removing and
        ' reinserting it, and the selection follows it: from index 2 of 5, it moves to index 3.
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
        ' Index 0 or no selection (-1) cannot move up.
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

        ' Saving is refused while the last row has kind Skip. The message uses the label stored
        ' for that entry during Load.
        If PluginList.Items.Count > 0 Then
            Dim fl_last As PluginSettings
            fl_last = CType(PluginList.Items(PluginList.Items.Count - 1),  _
                            PluginSettings)
            If fl_last.Info.Kind = DomainName.Skip Then
                AppState.ShowError("No filters exist after the match filter (" _
                            & fl_last.DisplayName & "/" & Labels(fl_last.Id) & _
                            "), which restricts everything after it")
                Return
            End If
        End If

        Dim i As Integer
        Dim fc As PluginSettings
        Dim old_settings As PlugInCollection
        old_settings = AppState.PluginCatalogInstance
        ' The global catalog is replaced by a new one, filled in list order. old_settings keeps
        ' the previous entries so that open panels can be matched afterward.
        AppState.PluginCatalogInstance = New PlugInCollection
        For i = 0 To PluginList.Items.Count - 1
            fc = CType(PluginList.Items(i), PluginSettings)
            ' The marker's position becomes LocalZoneCount, and the marker itself is not stored. For
            ' example, A, B, marker, C saves entries A, B, C with LocalZoneCount 2. Without a marker,
            ' LocalZoneCount keeps the value a new PlugInCollection starts with.
            If fc.Id = EmptyId Then
                AppState.PluginCatalogInstance.LocalZoneCount = i
                Continue For
            End If
            AppState.PluginCatalogInstance.Instances.Add(fc)
        Next i
        ' The new catalog is serialized to JSON and sent under PlugInsSettings. View plug-ins are
        ' then reloaded from it.
        AppInfo.SendCommand(Commands.LogCategory.PlugInsSettings, _
            JsonMapX.Serialize(Of PlugInCollection)(AppState.PluginCatalogInstance).EncodeJson(False, 0), _
            String.Empty)
        AppState.LoadViewPlugins()
        ' An open panel whose entry id is still in the new settings gets them.
        ' Any other open panel is closed.
        For Each oldEntry As PluginSettings In old_settings.Instances
            Dim iw As TD.SandDock.DockControl
            ' Dock windows are looked up by entry id. For a match, the first child control is cast
            ' to PluginPanel.
            iw = AppState.MainWindow.DockManager.FindWindow(oldEntry.Id)
            If Not iw Is Nothing Then
                Dim fImportEx As Boolean = False
                For Each fc In AppState.PluginCatalogInstance.Instances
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
        ' The layout is saved after panels have been closed, so closed panels are not kept in it.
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
        ' The selected entry is serialized, and a DNSGUI-Version key with the application version
        ' is added before the text goes to the clipboard.
        Dim obj As Json.[Object] = JsonMapX.Serialize(Of PluginSettings)(CType(PluginList.SelectedItem, PluginSettings))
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

        ' Traced example: "web <3>" is trimmed and ends with ">". ix is 4, the digits Substring(5,
        ' 1) parse as 3, and name becomes "web".
        filter = filter.Trim()

        If Not filter.EndsWith(">") Then
            Return False
        End If

        ix = filter.LastIndexOf("<")
        If ix < 0 Then
            Return False
        End If

        ' The text between "<" and ">" must parse as a non-negative integer. "x<>" gives an empty
        ' string, and "x<-1>" is negative, so both return False with name unchanged.
        If Not Int32.TryParse(filter.Substring(ix + 1, filter.Length - ix - 2), sname) OrElse sname < 0 Then
            Return False
        End If
        name = filter.Substring(0, ix).Trim()
        Return True
    End Function
End Class
