' Options panel that moves remote-management settings between a ServerSettings object and its
' controls. LoadSettings fills the address list with a fixed first entry followed by the
' AppState.AllowedSubnets addresses, selects the saved address, and keeps the stored password hash
' in a field. SaveSettings reuses that hash if the password box still holds the text LoadSettings
' put there. List index 0 means no address.
Imports WelviLix.SimpleDNS

Public NotInheritable Class ServerSettingsPanel
    Inherits OptionsPanelBase

    ''' <summary>
    ''' Hash from the last LoadSettings call, written back unchanged by SaveSettings when the
    ''' password text was not edited.
    ''' </summary>
    Private storedKeyHash As Byte()

    Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Caption = StringTable.kn(-1842917857)
        Identifier = StringTable.kn(-1842917881)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        EnableCheckBox.Checked = settings.RemoteManEnabled

        ' Item 0 is a fixed entry that stands for no address, so real addresses start at index 1.
        ServerList.Items.Add(StringTable.kn(-1842917942))
        For Each entry As ServerSettings.LocalAddress In AppState.AllowedSubnets
            ServerList.Items.Add(entry.Address)
        Next
        If settings.HasNoRemoteIP() Then
            ServerList.SelectedIndex = 0
        Else
            ' Starts at 1 to skip the fixed entry; if no address matches, the selection is left as
            ' it was.
            For i As Integer = 1 To ServerList.Items.Count - 1
                If CType(ServerList.Items(i), SdnsIP) = settings.RemoteManIP Then
                    ServerList.SelectedIndex = i
                    Exit For
                End If
            Next
        End If

        PortBox.Value = settings.RemoteManPort
        storedKeyHash = settings.RemoteManPassword
        ' A stored hash is shown as fixed StringTable text rather than as the hash itself; with no
        ' hash the box is empty.
        PasswordBox.Text = If(storedKeyHash Is Nothing, String.Empty, StringTable.kn(-1842918097))
    End Sub

    Friend Overrides Sub ValidateInput(ByRef mess As String, ByRef setfocus As Control)
        If EnableCheckBox.Checked Then
            If ServerList.SelectedIndex < 0 Then
                mess = StringTable.kn(-1842918118)
                setfocus = ServerList
                Return
            End If
            ' The password message can only be set after the address check passes, because that
            ' branch returns first.
            If PasswordBox.Text.Trim.Length = 0 Then
                mess = StringTable.kn(-1842918039)
                setfocus = PasswordBox
            End If
        End If
    End Sub

    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        settings.RemoteManEnabled = EnableCheckBox.Checked

        ' Index 0 (the fixed entry) and -1 (nothing selected) both clear the address.
        If ServerList.SelectedIndex <= 0 Then
            settings.RemoteManIP = Nothing
        Else
            settings.RemoteManIP = CType(ServerList.SelectedItem, SdnsIP)
        End If

        settings.RemoteManPort = PortBox.Value
        ' Text equal to the load-time display text keeps the old hash; any other text is trimmed
        ' and then hashed.
        settings.RemoteManPassword = If(PasswordBox.Text = StringTable.kn(-1842918097), storedKeyHash, HostServices.HashPassword(PasswordBox.Text.Trim()))
    End Sub

    Private Sub EnableCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles EnableCheckBox.CheckedChanged
        OptionsPanel.Enabled = EnableCheckBox.Checked
    End Sub
End Class
