' A settings page that moves the HTTP API fields of ServerSettings between form controls and
' ServerSettings. LoadSettings fills the controls. ValidateInput checks the entries and rewrites
' some of them in place while EnableCheckBox is checked. SaveSettings writes the trimmed,
' lowercased values back. The event handlers keep the dependent controls enabled or disabled to
' match. Each edit of ServerBox re-parses an https host and port into testDomain and testPort, and
' TestButton only becomes clickable when that parse succeeds, so TestButton_Click always uses
' values from the last successful parse.
Imports WelviLix.SimpleDNS

Partial Public NotInheritable Class DnsUpstreamSettingsControl

    ''' <summary>
    ''' Only ServerBox_TextChanged assigns these, so they are current whenever TestButton is
    ''' enabled.
    ''' </summary>
    Private testDomain As DomName
    Private testPort As UShort

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem Aufruf von InitializeComponent() hinzu.
        Caption = StringTable.kn(-1842928820)
        Identifier = StringTable.kn(-1842928961)
    End Sub
    ''' <summary>
    ''' AuthModeBox's index maps one to one onto HttpApiAuth, and the origin list is shown as one
    ''' string joined by AppState.JoinToString.
    ''' </summary>
    Friend Overrides Sub LoadSettings(ByVal settings As ServerSettings)
        With settings
            EnableCheckBox.Checked = .HttpApiEnabled
            ServerBox.Text = .HttpApiPrefix
            AuthModeBox.SelectedIndex = .HttpApiAuth
            CredentialsCheckBox.Checked = .HttpApiWinUser
            UserNameBox.Text = .HttpApiUserId
            PasswordBox.Text = .HttpApiPassword
            BootstrapIpsCheckBox.Checked = .CorsEnabled
            BootstrapIpsBox.Text = AppState.JoinToString(.CorsOrigins)
            OptionCheckBox.Checked = .HttpApiEnableV1
        End With
    End Sub
    ''' <summary>
    ''' Reports only the first problem found, by setting ErrText and ErrCtrl and returning. ErrCtrl
    ''' is set to ServerBox even when every check passes, so only ErrText marks a failure. It also
    ''' rewrites UserNameBox and BootstrapIpsBox in place.
    ''' </summary>
    Friend Overrides Sub ValidateInput(ByRef ErrText As String, ByRef ErrCtrl As Control)
        If EnableCheckBox.Checked Then
            ErrCtrl = ServerBox
            Dim tmp As String = ServerBox.Text.Trim().ToLower
            ' The text was lowercased first, so the placeholder is rejected in any casing.
            If tmp.IndexOf("$myrevip$") >= 0 Then
                ErrText = "The text ""$MyRevIP$"" is not allowed for <Key_127>"
                Exit Sub
            End If
            If tmp.StartsWith("http://") Then
                tmp = tmp.Substring(7)
            ElseIf tmp.StartsWith("https://") Then
                tmp = tmp.Substring(8)
            Else
                ErrText = "The URL must start with ""http://"" or ""https://"""
                Exit Sub
            End If
            If tmp.Length = 0 Then
                ErrText = "You must specify a URL that will be queried to find out your static IP"
                Exit Sub
            End If
            If tmp.StartsWith("/") Then
                ErrText = "You must specify a URL that will be queried to find out your static IP"
                Exit Sub
            End If
            If tmp.IndexOf("?") >= 0 Then
                ErrText = "You must specify a URL that will be queried to find out your static IP"
                Exit Sub
            End If
            ' Index 0 needs no user name; every higher index needs one.
            If AuthModeBox.SelectedIndex > 0 Then
                UserNameBox.Text = UserNameBox.Text.Trim.ToLower
                If UserNameBox.Text.Length = 0 Then
                    ErrText = "You must specify an FQDN if using one of the above methods"
                    ErrCtrl = UserNameBox
                    Exit Sub
                End If
                ' Splitting on every allowed character and joining the pieces leaves only the
                ' disallowed ones, e.g. "ab!c" leaves "!", so any non-empty result fails.
                If String.Concat(UserNameBox.Text.Split("abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ01234567890-._".ToCharArray)).Length > 0 Then
                    ErrText = "Not a valid FQDN"
                    ErrCtrl = UserNameBox
                    Exit Sub
                End If
                ' When CredentialsCheckBox is checked, the ASCII and password checks are skipped.
                If Not CredentialsCheckBox.Checked Then
                    If Not IsAsciiWithoutSpaces(UserNameBox.Text) Then
                        ErrText = "Not a valid FQDN"
                        ErrCtrl = UserNameBox
                        Exit Sub
                    End If
                    If PasswordBox.Text.Trim.Length = 0 Then
                        ErrText = "You must specify the password if using one of the above methods"
                        ErrCtrl = PasswordBox
                        Exit Sub
                    End If
                End If
            End If
            If BootstrapIpsCheckBox.Checked Then
                BootstrapIpsBox.Text = BootstrapIpsBox.Text.Trim.ToLower
                If BootstrapIpsBox.Text <> "$myext$" Then
                    Dim addrArr() As String = BootstrapIpsBox.Text.Split(","c)
                    Dim p As Integer
                    Dim addr As String
                    Dim lst As New List(Of String)
                    For Each tmp In addrArr
                        addr = tmp.Trim
                        If addr.Length = 0 Then Continue For
                        If addr.StartsWith("http://") Then
                            p = addr.IndexOf("/", 7)
                        ElseIf addr.StartsWith("https://") Then
                            p = addr.IndexOf("/", 8)
                        Else
                            ErrText = "The URL must start with ""http://"" or ""https://"" and must be empty if the static server IP is disabled"
                            ErrCtrl = BootstrapIpsBox
                            Exit Sub
                        End If
                        ' IndexOf returns -1 when there is no slash after the host, so the entry
                        ' is kept whole.
                        If p > 0 Then
                            addr = addr.Substring(0, p)
                        End If
                        lst.Add(addr)
                    Next
                    If lst.Count = 0 Then
                        ErrText = "You must enter your (resolved) server name to add it to the IP addresses answered"
                        ErrCtrl = BootstrapIpsBox
                        Exit Sub
                    End If
                    ' The normalized list is written back, so SaveSettings splits cleaned entries.
                    BootstrapIpsBox.Text = AppState.JoinToString(lst)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns False for a space or any character above '~', which rejects DEL and all non-ASCII
    ''' characters. Control characters below space pass, and an empty string returns True.
    ''' </summary>
    Friend Function IsAsciiWithoutSpaces(ByVal s As String) As Boolean
        For i As Integer = 0 To s.Length - 1
            If s(i) = " "c OrElse s(i) > "~"c Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Saves even when EnableCheckBox is off, in which case ValidateInput has not normalized the
    ''' text.
    ''' </summary>
    Friend Overrides Sub SaveSettings(ByVal settings As ServerSettings)
        With settings
            .HttpApiEnabled = EnableCheckBox.Checked
            .HttpApiPrefix = ServerBox.Text.Trim.ToLower
            If Not .HttpApiPrefix.EndsWith("/") Then .HttpApiPrefix &= "/"
            .HttpApiAuth = AuthModeBox.SelectedIndex
            .HttpApiWinUser = CredentialsCheckBox.Checked
            .HttpApiUserId = UserNameBox.Text.Trim.ToLower
            .HttpApiPassword = PasswordBox.Text.Trim
            .CorsEnabled = BootstrapIpsCheckBox.Checked
            ' Entries are split on commas only, not trimmed, and empty entries are discarded.
            .CorsOrigins = New List(Of String)(BootstrapIpsBox.Text.Split({","c}, StringSplitOptions.RemoveEmptyEntries))
            .HttpApiEnableV1 = OptionCheckBox.Checked
        End With
    End Sub
    Private Sub EnableCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EnableCheckBox.CheckedChanged
        ContentPanel.Enabled = EnableCheckBox.Checked
    End Sub
    Private Sub AuthModeBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AuthModeBox.SelectedIndexChanged
        ' CredentialsCheckBox is editable only for indexes 1 and 2. Index 3 forces it checked,
        ' which in turn keeps PasswordBox disabled.
        CredentialsCheckBox.Enabled = AuthModeBox.SelectedIndex > 0 And AuthModeBox.SelectedIndex < 3
        If AuthModeBox.SelectedIndex = 3 Then CredentialsCheckBox.Checked = True
        UserNameBox.Enabled = AuthModeBox.SelectedIndex > 0
        PasswordBox.Enabled = AuthModeBox.SelectedIndex > 0 And Not CredentialsCheckBox.Checked
    End Sub
    Private Sub CredentialsCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CredentialsCheckBox.CheckedChanged
        PasswordBox.Enabled = AuthModeBox.SelectedIndex > 0 And Not CredentialsCheckBox.Checked
    End Sub
    Private Sub BootstrapIpsCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BootstrapIpsCheckBox.CheckedChanged
        BootstrapIpsBox.Enabled = BootstrapIpsCheckBox.Checked
    End Sub
    Private Sub ServerBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ServerBox.TextChanged
        Dim tmp As String = ServerBox.Text.Trim.ToLower & "/"
        If tmp.StartsWith("https://") Then
            Dim p As Integer = tmp.IndexOf("/", 8)
            If p >= 9 Then
                Dim nam As String = tmp.Substring(8, p - 8)
                ' Names starting with "$" never enable the test.
                If Not nam.StartsWith("$") Then
                    p = nam.LastIndexOf(":")
                    ' Uses the last colon; with no port given, the https default 443 is used.
                    If p > 0 Then
                        If Not UShort.TryParse(nam.Substring(p + 1), testPort) Then
                            TestButton.Enabled = False
                            Exit Sub
                        End If
                        nam = nam.Substring(0, p)
                    Else
                        testPort = 443
                    End If
                    Dim ip As SdnsIP
                    ' The test is offered only for a name that is not an IP literal and that
                    ' DomName accepts.
                    If Not SdnsIP.TryParse(nam, ip) AndAlso DomName.TryParse(nam, testDomain, True) Then
                        TestButton.Enabled = True
                        Exit Sub
                    End If
                End If
            End If
        End If
        TestButton.Enabled = False
    End Sub
    Private Sub TestButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TestButton.Click
        Using wnd As New DomainActionForm
            wnd.SetPort(testPort)
            wnd.SetDomain(testDomain)
            wnd.ShowDialog()
        End Using
    End Sub
End Class
