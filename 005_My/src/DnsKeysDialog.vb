''' <summary>
''' The zone's DNSSEC keys as the server holds them (GetDnsSecKeys): new keys are made here or
''' imported from an XML key file; Save sends the list back (UpdateDnsSecKeys).
''' </summary>
Friend NotInheritable Class DnsKeysDialog
    Inherits Form

    ''' <summary>
    ''' This is the one working list. Load fills it, AddKey, ImportKeys and RemoveKey change it in
    ''' place, SaveKeys sends it whole, and ShowKeys rebuilds the view from it.
    ''' </summary>
    Friend Keys As List(Of DnsKeyTools.DnsKeyPair)
    Friend WithEvents KeyList As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True}
    Private ReadOnly zone As DomName
    ''' <summary>
    ''' This chooses the algorithm for new keys and is also passed to LoadFromXml on import.
    ''' </summary>
    Private ReadOnly nsec3 As Boolean

    Friend Sub New(ByVal zone As DomName, ByVal nsec3 As Boolean)
        Me.zone = zone
        Me.nsec3 = nsec3
        Text = "DNSSEC keys - " & zone.ToString(True)
        Size = New Size(600, 320)
        StartPosition = FormStartPosition.CenterParent
        For Each c In {"Key tag", "Kind", "Algorithm", "Size", "Created", "Label"}
            KeyList.Columns.Add(c, 90)
        Next
        Dim bar As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        ' mk adds buttons to the bar in call order and returns each one, so the Close button can
        ' become CancelButton.
        Dim mk = Function(t As String, h As EventHandler)
                     Dim b As New Button With {.Text = t, .AutoSize = True}
                     AddHandler b.Click, h
                     bar.Controls.Add(b)
                     Return b
                 End Function
        mk("New KSK", Sub() AddKey(DnsKeyTools.DnsKeyPair.KeyKind.KEY))
        mk("New ZSK", Sub() AddKey(DnsKeyTools.DnsKeyPair.KeyKind.ZONE))
        mk("Import...", Sub() ImportKeys())
        mk("Remove", Sub() RemoveKey())
        mk("Save", Sub() SaveKeys())
        CancelButton = mk("Close", Sub() Close())
        Controls.Add(KeyList)
        Controls.Add(bar)
    End Sub

    Private Sub DnsKeysDialog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            ' If loading fails, the error is shown and the list starts empty, so the dialog still
            ' opens.
            Keys = ZoneRequests.GetDnsSecKeys(zone)
        Catch ex As Exception
            DnsApplication.Program.ShowError(ex.Message)
            Keys = New List(Of DnsKeyTools.DnsKeyPair)
        End Try
        ShowKeys()
    End Sub

    Friend Sub ShowKeys()
        KeyList.Items.Clear()
        For Each k In Keys
            ' Tag holds the key object itself, which is how RemoveKey maps selected rows back to
            ' entries in Keys.
            KeyList.Items.Add(New ListViewItem(New String() {k.KeyTag.ToString(), k.Kind.ToString(), k.Algorithm.ToString(), k.KeySize.ToString(), k.Created.ToString("yyyy-MM-dd HH:mm"), k.Label}) With {.Tag = k})
        Next
    End Sub

    Friend Sub AddKey(ByVal kind As DnsKeyTools.DnsKeyPair.KeyKind)
        ' The algorithm depends on nsec3, and the size is always 1024.
        Dim k As New DnsKeyTools.DnsKeyPair(kind, If(nsec3, DnsKeyTools.DnsAlgorithm.RSA_NSEC3, DnsKeyTools.DnsAlgorithm.RSASHA256), 1024)
        k.Created = Date.UtcNow
        ' The label is the kind plus the tag. For example, kind ZONE with tag 12345 gives "ZONE
        ' 12345".
        k.Label = kind.ToString() & " " & k.KeyTag
        Keys.Add(k)
        ShowKeys()
    End Sub

    ''' <summary>Reads every key element under the root of an XML key file.</summary>
    Friend Sub ImportKeys(Optional ByVal fileName As String = Nothing)
        ' With no file name the user is asked for one. Cancelling returns with Keys unchanged.
        If fileName Is Nothing Then
            Using ofd As New OpenFileDialog With {.Filter = "Key files (*.xml)|*.xml|All files|*.*"}
                If ofd.ShowDialog(Me) <> DialogResult.OK Then Return
                fileName = ofd.FileName
            End Using
        End If
        Dim doc As New Xml.XmlDocument
        ' This one variable is declared once for the whole file and passed to every LoadFromXml
        ' call.
        Dim passphrase As String = Nothing
        Try
            doc.Load(fileName)
            For Each el In doc.DocumentElement.ChildNodes.OfType(Of Xml.XmlElement)()
                Dim k = DnsKeyTools.DnsKeyPair.LoadFromXml(el, nsec3, 2, Me, passphrase)
                ' A Nothing result ends the import at that element. Keys added before it stay in
                ' the list.
                If k Is Nothing Then Exit For
                Keys.Add(k)
            Next
        Catch ex As Exception
            ' Keys added before an exception also stay, and ShowKeys runs in both cases.
            DnsApplication.Program.ShowError("The key file could not be read: " & ex.Message)
        End Try
        ShowKeys()
    End Sub

    Private Sub RemoveKey()
        For Each it As ListViewItem In KeyList.SelectedItems
            ' The loop changes Keys, not the ListView, so SelectedItems stays intact until
            ' ShowKeys rebuilds the view.
            Keys.Remove(CType(it.Tag, DnsKeyTools.DnsKeyPair))
        Next
        ShowKeys()
    End Sub

    Friend Function SaveKeys() As Boolean
        ' A non-Nothing result is error text. The Boolean lets callers tell whether the save
        ' succeeded.
        Dim err = ZoneRequests.UpdateDnsSecKeys(zone, Keys)
        If err IsNot Nothing Then DnsApplication.Program.ShowError(err)
        Return err Is Nothing
    End Function
End Class
