''' <summary>
''' Settings panel listing known event log entries with checkboxes. Ticked entries are kept.
''' Unticked ones are stored by id in WinEventsExclude as excluded.
''' </summary>
Public NotInheritable Class EventLogFilterPanel
    Inherits OptionsPanelBase

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        Caption = "Check to select the event logs and settings to include/exclude in object's monitoring"
        Identifier = "Filtering of event log entries"
    End Sub

#Region " implements "

#Region "values"
    ''' <summary>
    ''' Rebuilds the list from the fixed catalogue and then applies the stored exclusions, so the
    ''' ticks shown are the inverse of WinEventsExclude. SaveSettings maps them back the other way.
    ''' </summary>
    Friend Overrides Sub LoadSettings(ByVal Configuration As ServerSettings)
        ' Assigning this raises CheckedChanged only when the value actually differs from the
        ' checkbox's current state. That handler is what enables or disables the list and buttons.
        EnableCheckBox.Checked = Configuration.WinEventsEnabled

        ' Must run before the loop below. AddEntry ticks every item it creates, and the exclusions
        ' can only untick items that already exist.
        AddEntries()

        Dim i As Integer
        ' Each stored id is looked up in the list, and an id with no matching entry is ignored.
        For i = 0 To Configuration.WinEventsExclude.Count - 1
            ' An empty WinEventsExclude leaves every entry ticked.
            UncheckEntry(Configuration.WinEventsExclude.Item(i))
        Next

    End Sub
    Friend Overrides Sub ValidateInput(ByRef ctrlname As String, ByRef ctrl As Control)

    End Sub
    ''' <summary>
    ''' Writes the tick state back: unticked entries become the exclusion list, and ticked ones are
    ''' simply left out of it.
    ''' </summary>
    Friend Overrides Sub SaveSettings(ByVal Configuration As ServerSettings)

        ' A fresh list replaces the stored one, so exclusions from an earlier save do not carry
        ' over. An id that LoadSettings read but found no row for is also dropped here.
        Configuration.WinEventsExclude = New List(Of Integer)


        Dim anyChecked As Boolean = False
        Dim litem As ListViewItem
        ' Rows are read even while the list is disabled, because disabling it leaves each tick
        ' state unchanged.
        For Each litem In EntryListView.Items
            If litem.Checked = True Then
                anyChecked = True
            Else
                ' Unticked ids are stored in list order. If 2 of 29 entries are unticked, WinEventsExclude
                ' holds exactly those 2 ids.
                Configuration.WinEventsExclude.Add(DirectCast(litem.Tag, Integer))
            End If
        Next

        ' Monitoring is stored as enabled only when the master checkbox is ticked and at least one
        ' entry is kept. With the checkbox ticked but all 29 entries unticked, anyChecked stays
        ' False and the result is False, while WinEventsExclude holds all 29 ids.
        Configuration.WinEventsEnabled = anyChecked And EnableCheckBox.Checked
    End Sub
#End Region

    ''' <summary>
    ''' Keeps the list and both selection buttons usable only while the master checkbox is ticked.
    ''' It runs for user clicks and also when LoadSettings changes the checkbox value.
    ''' </summary>
    Private Sub cIncludeEventLogs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableCheckBox.CheckedChanged
        EntryListView.Enabled = EnableCheckBox.Checked
        MenuButton.Enabled = EnableCheckBox.Checked
        ClearButton.Enabled = EnableCheckBox.Checked
    End Sub

    ''' <summary>
    ''' Fills the list with a fixed catalogue of known entries, each with a severity, a numeric id
    ''' and a sample message. Only the id is saved, never the text, so reordering or rewording
    ''' entries does not affect stored settings.
    ''' </summary>
    Private Sub AddEntries()
        AddEntry(EventLogEntryType.Information, 1, "1-Information-EventInstaller-Service Microsoft.TeamFoundation.EventService installed successfully.")
        AddEntry(EventLogEntryType.Information, 2, "2-Information-EventInstaller-Service Microsoft.TeamFoundation.EventService started successfully.")
        AddEntry(EventLogEntryType.Information, 3, "3-Information-EventInstaller-Service Microsoft.TeamFoundation.EventService stopped successfully.")

        AddEntry(EventLogEntryType.Error, 101, "101-Error-EventInstaller-GetEventSources failed with the following exception: System.Net.WebException: The request was aborted: Could not create SSL/TLS secure channel.")
        AddEntry(EventLogEntryType.Error, 103, "103-Error-EventInstaller-ProcessNotifyMessage: GetEventSourcesResult is null OR EventSources property is empty. false is returned.")
        AddEntry(EventLogEntryType.Error, 105, "105-Error-EventInstaller-ProcessNotifyMessage failed with the following exception: Microsoft.TeamFoundation.Client.TeamFoundationServerException: TF30233: The current user does not have the proper permission...")
        AddEntry(EventLogEntryType.Warning, 140, "140-Warning-EventInstaller-ProcessNotifyMessagePostInstallCompleted failed with the following exception: System.Net.WebException: The remote server returned an error: (405) Method Not Allowed.")
        AddEntry(EventLogEntryType.Warning, 201, "201-Warning-GetApplicationGroups. GetApplicationGroups is failed with exception: System.ServiceModel.CommunicationException: The underlying connection was closed: The connection was closed unexpectedly.  ")
        AddEntry(EventLogEntryType.Error, 203, "203-Error-GetApplicationGroups. Exception: Microsoft.TeamFoundation.Client.TeamFoundationServerUnauthorizedException: TF30233: The current user does not have the proper permission ")
        AddEntry(EventLogEntryType.Error, 251, "251-Error-SyncApplicationGroups. SyncApplicationGroups is failed with exception: System.ServiceModel.CommunicationException: The underlying connection was closed: The connection was closed unexpectedly.")
        AddEntry(EventLogEntryType.Error, 257, "257-Error-SendEventsToTfsDatabase. SendEvents is failed with exception: System.Net.WebException: Unable to read data from the transport connection: The connection was closed.")
        AddEntry(EventLogEntryType.Error, 258, "258-Error-SendEventsToTfsDatabase. SendEvents is failed with exception: System.ServiceModel.CommunicationException: The underlying connection was closed: An unexpected error occurred on a receive.")
        AddEntry(EventLogEntryType.Warning, 259, "259-Warning-SendEventsToTfsDatabase. Event Notifications databases are offline, sync can not be done.")
        AddEntry(EventLogEntryType.Warning, 302, "302-Warning-StoreSubscription. Failed with exception: System.ServiceModel.ProtocolException: The remote end returned an HTTP Fault: The remote server returned an ill formatted fault: 'runtime error:  sql server ...'.")
        AddEntry(EventLogEntryType.Warning, 303, "303-Warning-StoreSubscription. Failed with exception: System.ServiceModel.CommunicationException: The underlying connection was closed: A connection that was expected to be kept alive was closed by the server.")
        AddEntry(EventLogEntryType.Warning, 305, "305-Warning-StoreSubscription. Failed with Exception: System.ServiceModel.FaultException`1[Microsoft.TeamFoundation.Client.TeamFoundationServerException]: The given value of type String from the data contract type 'String' cannot be written to XML.")
        AddEntry(EventLogEntryType.Warning, 310, "310-Warning-RemoveSubscriptions. Failed with exception: System.ServiceModel.CommunicationException: An HTTP request context ...")
        AddEntry(EventLogEntryType.Warning, 311, "311-Warning-RemoveSubscriptions. Failed with Exception: System.ServiceModel.FaultException`1[Microsoft.TeamFoundation.Client.TeamFoundationServerException]: TF42044:.")
        AddEntry(EventLogEntryType.Warning, 401, "401-Warning-StoreSubscriptionFailuresInEventRegistrationService.                     Branch: newrep")
        AddEntry(EventLogEntryType.Warning, 501, "501-Warning-LoadEventData: [1].LoadEvent. Jobs have failed to categorize:{ id: 0, state: Failed, error: TF50748:... }")
        AddEntry(EventLogEntryType.Warning, 502, "502-Warning-LoadEventData: [2].LoadEvent. Event with id {'eventName':'BuildDefinitionChangeEvent','targetServiceId':'2CFAEFA2-2D06-4BE3-B201-BD40AC180700','messageParameters':[1]} failed (1 total retries):Microsoft.Data.Mapping.SerializationManager.We cannot serialize object of type String... ")
        AddEntry(EventLogEntryType.Warning, 503, "503-Warning-LoadEventData: Failed sending event to event handler stack:System.ServiceModel.CommunicationException: The HTTP request to the remote endpoint has timed out. The time allotted to this operation may have been a portion of a longer timeout.")
        AddEntry(EventLogEntryType.Warning, 504, "504-Warning-LoadEventData: Exception:System.Net.WebException: The operation has timed out... ")
        AddEntry(EventLogEntryType.Warning, 601, "601-Warning-SendEmailAsync: [WAITING] sending {0} emails for {1} jobs:")
        AddEntry(EventLogEntryType.Warning, 701, "701-Warning-SendToCustomServices failed:System.TimeoutException: HTTP could not register URL http://+:8080/Design/.")
        AddEntry(EventLogEntryType.Warning, 702, "702-Warning-SendToCustomServices calls to ... failed: Attempted to retry on AppSleepMilliseconds.  Condition failed after 3 attempts.")
        AddEntry(EventLogEntryType.Warning, 703, "703-Warning-SendEvents: [3407] Event {} was dropped because SendToCustomServices failed with exception:System.Net.WebException: Unable to connect to the remote server...")
        AddEntry(EventLogEntryType.Warning, 704, "704-Warning-QueueEventForDelayedSend: Requeued message with negative ACK for service https://cs.dev.azure.com/xxx/_apis/ProcessGuidanceUpdate/substrate' with message '{}'.")
        AddEntry(EventLogEntryType.Warning, 801, "801-Warning-ProcessScheduledJobs: Job processing loop 'Process' failed for job 'Optimistic'.:System.ServiceModel.ProtocolException: The remote end returned an HTTP Fault: The remote server returned an ill formatted fault: runtime error: OPTIMISTIC_UPDATE_FAILED... ")

    End Sub

    ''' <summary>
    ''' Adds one row whose icon index encodes the severity and whose Tag carries the id. The
    ''' selection menu filters by the icon index, and SaveSettings and UncheckEntry recover the id
    ''' from the Tag.
    ''' </summary>
    Public Sub AddEntry(et As EventLogEntryType, ByVal id As Integer, text As String)
        Dim imageIndex As Integer

        ' The values 0, 1 and 2 must match the checks in the Select...MenuItem handlers below. Any
        ' other entry type leaves imageIndex at its default of 0, so those handlers treat it as
        ' Information.
        Select Case et
            Case EventLogEntryType.Information
                imageIndex = 0

            Case EventLogEntryType.Warning
                imageIndex = 1

            Case EventLogEntryType.Error
                imageIndex = 2
        End Select

        ' For id 101 the row reads "Event ID 101: 101-Error-...", because the message text already
        ' starts with the id.
        Dim lItem As ListViewItem = EntryListView.Items.Add("Event ID " & id & ": " & text, imageIndex)
        ' The id is stored boxed as an Integer. The DirectCast calls in SaveSettings and
        ' UncheckEntry depend on Tag holding exactly that type.
        lItem.Tag = id
        ' New rows start ticked, meaning included, so after loading only ids listed in
        ' WinEventsExclude end up unticked.
        lItem.Checked = True
    End Sub

    Private Sub MenuButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuButton.Click
        ' Opens the selection menu directly below the button. The point is in the button's own
        ' coordinates, with y equal to its height.
        SelectionMenu.Show(MenuButton, New System.Drawing.Point(0, MenuButton.Height))
    End Sub

    ''' <summary>
    ''' The Select handlers only add ticks and never remove them. Choosing Warnings after Clear
    ''' leaves just the warning entries ticked.
    ''' </summary>
    Private Sub SelectAllMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllMenuItem.Click
        Dim litem As ListViewItem
        For Each litem In EntryListView.Items
            litem.Checked = True
        Next
    End Sub

    ''' <summary>
    ''' Picks rows by the icon index set in AddEntry, where 0 stands for Information.
    ''' </summary>
    Private Sub SelectInformationMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectInformationMenuItem.Click
        Dim litem As ListViewItem
        For Each litem In EntryListView.Items
            If litem.ImageIndex = 0 Then
                litem.Checked = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Icon index 1 marks Warning rows.
    ''' </summary>
    Private Sub SelectWarningMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectWarningMenuItem.Click
        Dim litem As ListViewItem
        For Each litem In EntryListView.Items
            If litem.ImageIndex = 1 Then
                litem.Checked = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Icon index 2 marks Error rows.
    ''' </summary>
    Private Sub SelectErrorMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectErrorMenuItem.Click
        Dim litem As ListViewItem
        For Each litem In EntryListView.Items
            If litem.ImageIndex = 2 Then
                litem.Checked = True
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unticks every row. Saving in this state turns WinEventsEnabled off and puts every id into
    ''' WinEventsExclude.
    ''' </summary>
    Private Sub ClearButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearButton.Click
        Dim litem As ListViewItem
        For Each litem In EntryListView.Items
            litem.Checked = False
        Next
    End Sub




    ''' <summary>
    ''' Unticks the first row whose Tag equals id and stops there. If an id appeared twice in the
    ''' catalogue, the later row would stay ticked; if no row matches, nothing changes.
    ''' </summary>
    Private Sub UncheckEntry(id As Integer)
        Dim litem As ListViewItem
        For Each litem In EntryListView.Items
            If DirectCast(litem.Tag, Integer) = id Then
                litem.Checked = False
                Exit Sub
            End If
        Next
    End Sub


#End Region

End Class
