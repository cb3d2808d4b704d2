Namespace DnsApplication
''' <summary>
''' The editor's main window: the records of one zone as the server returns them (GetZone), the
''' record dialogs for the types they edit, and Save, which sends the records back
''' (UpdateZoneRecords). The Zone menu holds the zone-wide jobs: bulk update, zone transfer access,
''' DNSSEC keys and signing.
''' </summary>
Friend Class frmMain
    Inherits Form

    ''' <summary>The window state to go back to when a second start activates a minimized window.</summary>
    Friend RestoreWindowState As FormWindowState = FormWindowState.Normal
    ''' <summary>
    ''' The list items' Tag values are these same objects, so Edit and Delete find records by
    ''' reference. LoadZone, SignZone and Save replace the whole list.
    ''' </summary>
    Friend Records As New List(Of DnsRecord)
    ''' <summary>
    ''' ZoneSettings is Nothing until the first successful load. ZoneCombo_SelectedIndexChanged uses
    ''' that to tell a first selection from a repeat one.
    ''' </summary>
    Friend ZoneSettings As ZoneOptions
    ''' <summary>
    ''' Set by Changed and cleared only by LoadZone. AskSave prompts only while it is set.
    ''' </summary>
    Friend Dirty As Boolean

    Friend WithEvents ZoneCombo As New ToolStripComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList, .Width = 220}
    Friend WithEvents RecordList As New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False}
    Private ReadOnly status As New StatusStrip
    Private ReadOnly statusText As New ToolStripStatusLabel

    ''' <summary>The record types the record dialogs edit, in the Add menu's order.</summary>
    Friend Shared ReadOnly EditableTypes() As DNSRecType = {DNSRecType.A, DNSRecType.AAAA, DNSRecType.MX, DNSRecType.RT, DNSRecType.AFSDB, DNSRecType.NS, DNSRecType.PTR, DNSRecType.DNAME, DNSRecType.ALIAS, DNSRecType.NAPTR, DNSRecType.TLSA}

    Public Sub New()
        Text = My.Application.Info.Title
        Size = New Size(820, 520)
        StartPosition = FormStartPosition.CenterScreen
        For Each c In {"Name", "Type", "TTL", "Data", "Comment"}
            ' Data gets 300 pixels, Name gets 180, and the other columns get 70.
            RecordList.Columns.Add(c, If(c = "Data", 300, If(c = "Name", 180, 70)))
        Next
        Dim menu As New MenuStrip
        Dim rec As New ToolStripMenuItem("&Record")
        Dim add As New ToolStripMenuItem("&Add")
        For Each t In EditableTypes
            ' The copy gives each menu lambda its own record type.
            Dim tt = t
            add.DropDownItems.Add(ModuleDNSRecTypes.Name(t) & " - " & ModuleDNSRecTypes.LongName(t), Nothing, Sub() AddRecord(tt))
        Next
        rec.DropDownItems.Add(add)
        rec.DropDownItems.Add("&Edit...", Nothing, Sub() EditSelected())
        rec.DropDownItems.Add("&Delete", Nothing, Sub() DeleteSelected())
        Dim zone As New ToolStripMenuItem("&Zone")
        zone.DropDownItems.Add("&Save", Nothing, Sub() SaveZone())
        zone.DropDownItems.Add("&Reload", Nothing, Sub() LoadZone())
        zone.DropDownItems.Add(New ToolStripSeparator)
        zone.DropDownItems.Add("&Bulk update...", Nothing, Sub() RunBulkUpdate())
        zone.DropDownItems.Add("Allow zone &transfers from...", Nothing, Sub() AddTransferAddress())
        zone.DropDownItems.Add("DNSSEC &keys...", Nothing, Sub() EditKeys())
        zone.DropDownItems.Add("Si&gn zone", Nothing, Sub() SignZone())
        menu.Items.AddRange(New ToolStripItem() {zone, rec, New ToolStripLabel("Zone:"), ZoneCombo})
        status.Items.Add(statusText)
        ' The Fill list is added first, so it lies lowest in docking order. The menu and status
        ' strip take their edges first, and the list fills what is left.
        Controls.Add(RecordList)
        Controls.Add(menu)
        Controls.Add(status)
        MainMenuStrip = menu
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Program.Zones may be Nothing. The combo then stays empty, and only the start-up zone can
        ' be loaded.
        If Program.Zones IsNot Nothing Then
            For Each z In Program.Zones
                ZoneCombo.Items.Add(z)
            Next
        End If
        ' The zone named at start-up, else the first zone of the server's list.
        Dim sel = ZoneCombo.Items.Cast(Of ZoneListEntry)().FirstOrDefault(Function(z) z.Name = Program.ZoneName)
        If sel Is Nothing AndAlso ZoneCombo.Items.Count > 0 Then sel = CType(ZoneCombo.Items(0), ZoneListEntry)
        If sel IsNot Nothing Then
            ' Setting SelectedItem raises SelectedIndexChanged. ZoneSettings is still Nothing
            ' then, so that handler loads the zone.
            ZoneCombo.SelectedItem = sel
        ElseIf Not Program.ZoneName.IsRoot Then
            LoadZone()
        End If
    End Sub

    Private Sub ZoneCombo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ZoneCombo.SelectedIndexChanged
        Dim z = CType(ZoneCombo.SelectedItem, ZoneListEntry)
        ' Re-selecting the zone that is already loaded does nothing. This also ends the second
        ' raise caused by putting the selection back below.
        If z.Name = Program.ZoneName AndAlso ZoneSettings IsNot Nothing Then Return
        If Not AskSave() Then
            ' When the user cancels the save prompt, the combo goes back to the loaded zone and
            ' the records stay as they are.
            ZoneCombo.SelectedItem = ZoneCombo.Items.Cast(Of ZoneListEntry)().First(Function(x) x.Name = Program.ZoneName)
            Return
        End If
        Program.ZoneName = z.Name
        LoadZone()
    End Sub

    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Resize
        ' Keeps the last state that was not minimized, for RestoreWindowState.
        If WindowState <> FormWindowState.Minimized Then RestoreWindowState = WindowState
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' While Program.IsClosing is set, the window closes without the save prompt.
        If Not Program.IsClosing AndAlso Not AskSave() Then e.Cancel = True
    End Sub

    Private Sub RecordList_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles RecordList.DoubleClick
        EditSelected()
    End Sub

    ''' <summary>Fetches the zone's records and options from the server and lists them.</summary>
    Friend Sub LoadZone()
        Try
            ' Records and ZoneSettings are replaced only when the request succeeds. On an error,
            ' the message is shown and Dirty and the list stay as they were.
            Records = ZoneRequests.GetZone(Program.ZoneName, ZoneSettings)
        Catch ex As Exception
            Program.ShowError(ex.Message)
            Return
        End Try
        Dirty = False
        ShowRecords()
    End Sub

    Friend Sub ShowRecords()
        Text = Program.ZoneName.ToString(ModuleCommon.ShowNativeIDNs) & " - " & My.Application.Info.Title
        RecordList.BeginUpdate()
        RecordList.Items.Clear()
        For Each r In Records
            ' Each row's Tag is the record object itself, which EditSelected and DeleteSelected
            ' depend on.
            Dim it As New ListViewItem(New String() {r.Name.ToString(ModuleCommon.ShowNativeIDNs), ModuleDNSRecTypes.Name(r.RecType), r.TTL.ToString(), r.ToString2(True), r.Comment}) With {.Tag = r}
            RecordList.Items.Add(it)
        Next
        RecordList.EndUpdate()
        statusText.Text = Records.Count & " records" & If(Dirty, " (not saved)", "")
    End Sub

    ''' <summary>The dialog that edits records of the type, or Nothing when none does.</summary>
    Friend Shared Function EditorFor(ByVal type As DNSRecType) As RecordEditorBase
        ' The cases match EditableTypes exactly, so AddRecord always gets a dialog. Other types,
        ' such as SOA or CNAME, get Nothing, and EditSelected reports that.
        Select Case type
            Case DNSRecType.A, DNSRecType.AAAA : Return New IpAddressPage
            Case DNSRecType.MX, DNSRecType.RT, DNSRecType.AFSDB : Return New DnsRecordEditor
            Case DNSRecType.NS, DNSRecType.PTR, DNSRecType.DNAME, DNSRecType.ALIAS : Return New DomainRecordForm
            Case DNSRecType.NAPTR : Return New ServiceRecordEditor
            Case DNSRecType.TLSA : Return New DnsTlsaEditor.TlsaRecordDialog
        End Select
        Return Nothing
    End Function

    Friend Sub AddRecord(ByVal type As DNSRecType)
        ' A new record is owned by the zone apex, and its TTL comes from the default SOA values. A
        ' TTL of 0 or less becomes 3600.
        Dim r = DnsRecord.Create(Program.ZoneName, type)
        r.TTL = Program.DefaultSoa.RecordTtl
        If r.TTL <= 0 Then r.TTL = 3600
        Using dlg = EditorFor(type)
            ' The dialog edits r in place. On cancel, the record is dropped and the list is
            ' untouched.
            If Not dlg.EditRecord(Me, r, True, False) Then Return
        End Using
        Records.Add(r)
        Changed()
    End Sub

    Friend Sub EditSelected()
        If RecordList.SelectedItems.Count = 0 Then Return
        Dim r = CType(RecordList.SelectedItems(0).Tag, DnsRecord)
        Using dlg = EditorFor(r.RecType)
            If dlg Is Nothing Then
                Program.ShowInfo("There is no dialog for " & ModuleDNSRecTypes.Name(r.RecType) & " records")
                Return
            End If
            ' The dialog works on a copy, so cancelling leaves the listed record unchanged. On OK,
            ' the copy takes the original's place at the same index.
            Dim copy = r.Clone()
            If Not dlg.EditRecord(Me, copy, False, False) Then Return
            Records(Records.IndexOf(r)) = copy
        End Using
        Changed()
    End Sub

    Friend Sub DeleteSelected()
        If RecordList.SelectedItems.Count = 0 Then Return
        ' Every selected row is removed, found by its Tag reference.
        For Each it As ListViewItem In RecordList.SelectedItems
            Records.Remove(CType(it.Tag, DnsRecord))
        Next
        Changed()
    End Sub

    Private Sub Changed()
        Dirty = True
        ShowRecords()
    End Sub

    ''' <summary>Sends the records back (with the SOA serial advanced), then shows them as the server has them.</summary>
    Friend Function SaveZone(Optional ByVal advanceSerial As Boolean = True) As Boolean
        Dim soa = Records.OfType(Of SoaRecord)().FirstOrDefault()
        ' The serial is advanced in the listed SOA before sending. A zone without an SOA is sent
        ' unchanged.
        If soa IsNot Nothing AndAlso advanceSerial Then soa.SetSerial(soa.Serial.NextSerial())
        Dim err As String
        Try
            ' UpdateZoneRecords returns Nothing on success. A lost connection or any other
            ' exception becomes error text here, so both cases take the same path below.
            err = ZoneRequests.UpdateZoneRecords(Program.ZoneName, Records)
        Catch ex As Exception
            err = ex.Message
        End Try
        If err IsNot Nothing Then
            Program.ShowError("The zone was not saved:" & vbCrLf & err)
            Return False
        End If
        ' Reloading shows the records as the server stored them and clears Dirty.
        LoadZone()
        Return True
    End Function

    ''' <summary>Offers to save unsaved changes; False when the user cancels.</summary>
    Private Function AskSave() As Boolean
        If Not Dirty Then Return True
        ' Yes returns the result of the save, so a failed save keeps the user where they are.
        ' Cancel, or closing the box, returns False.
        Select Case MessageBox.Show(Me, "Save the changes to " & Program.ZoneName.ToString(True) & "?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
            Case DialogResult.Yes : Return SaveZone()
            Case DialogResult.No : Return True
        End Select
        Return False
    End Function

    Friend Sub RunBulkUpdate()
        Using dlg As New RecordOptionsForm
            ' On cancel, nothing is sent and nothing is reloaded. After a send, any text the
            ' server returns is shown, and the zone is reloaded either way.
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
            Dim result = ZoneRequests.SendBulkUpdate(dlg.GetUpdate())
            If result.Length > 0 Then Program.ShowInfo(result)
        End Using
        LoadZone()
    End Sub

    Friend Sub AddTransferAddress()
        Using dlg As New IpEntryDialog
            ' Each address the dialog accepts is added to the in-memory settings. The settings go
            ' to the server only when the dialog ends with OK.
            AddHandler dlg.Accept, Sub(spec, configChange, ce) ZoneSettings._transferList.Add(spec)
            If dlg.ShowDialog(Me) <> DialogResult.OK Then Return
        End Using
        Dim err = ZoneRequests.UpdateZoneSettings(Program.ZoneName, ZoneSettings)
        If err IsNot Nothing Then Program.ShowError(err)
    End Sub

    Friend Sub EditKeys()
        ' The dialog is given the zone's NSEC3 setting.
        Using dlg As New DnsKeysDialog(Program.ZoneName, ZoneSettings._nsec3)
            dlg.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>Signs the listed records with the zone's DNSSEC keys and saves the signed zone.</summary>
    Friend Sub SignZone()
        ' The keys come from the server, and the NSEC3 and key-lifetime values come from the
        ' loaded zone settings.
        Dim signer As New ZoneSigner With {
            .ZoneName = Program.ZoneName,
            .SigningKeys = ZoneRequests.GetDnsSecKeys(Program.ZoneName),
            .UseNsec3 = ZoneSettings._nsec3,
            .Nsec3SaltLength = ZoneSettings._nsec3SaltLength,
            .Nsec3Iterations = ZoneSettings._nsec3Iterations,
            .KskLifetimeDays = ZoneSettings._defaultKskDays,
            .ZskLifetimeDays = ZoneSettings._defaultZskDays}
        Dim err As String = Nothing
        ' TryPrepare checks the records and keys before anything is built. On failure, Records is
        ' left untouched.
        If Not signer.TryPrepare(Records, err) Then
            Program.ShowError("The zone was not signed: " & err)
            Return
        End If
        Try
            Records = signer.BuildSignedRecords()
        Catch ex As Exception
            Program.ShowError("The zone was not signed: " & ex.Message)
            Return
        End Try
        ' The signed records replace the list and mark it unsaved. If the save then fails, the
        ' signed records stay listed and Dirty stays set.
        Changed()
        ' The signer advanced the serial already, and the signatures cover it.
        SaveZone(False)
    End Sub
End Class
End Namespace
