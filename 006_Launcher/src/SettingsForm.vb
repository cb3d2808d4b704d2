''' <summary>
''' Shows update details and the automatic update preference, where the check box is the inverse of
''' the stored setting: it loads as the negation of GetAutoUpdateCheck, and each change writes the
''' negation back. CurrentVersion must be assigned before the form loads, since Load reads it. When
''' CurrentVersion's major part is higher than the server's, or the majors match and its minor part
''' is higher, the label shows two version parts; otherwise it adds the build number. The link opens
''' a page keyed by the server version's first three parts.
''' </summary>
Public Class SettingsForm
    Friend CurrentVersion As System.Version

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub SettingsForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        AutoUpdateCheckBox.Checked = Not AppState.GetAutoUpdateCheck()
        If CurrentVersion.Major > HostServices.ServerVersion.Major OrElse CurrentVersion.Major = HostServices.ServerVersion.Major AndAlso CurrentVersion.Minor > HostServices.ServerVersion.Minor Then
            VersionLabel.Text = "An updated version of Simple DNS PRO ( v" & CurrentVersion.ToString(2) & " ) is available."
        Else
            VersionLabel.Text = "An updated version of Simple DNS PRO ( v" & CurrentVersion.ToString(2) & " build " & CurrentVersion.Build & " ) is available."
        End If

    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseButton.Click
        Me.Close()
    End Sub

    Private Sub AutoUpdateCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoUpdateCheckBox.CheckedChanged
        AppState.SetAutoUpdateCheck(Not AutoUpdateCheckBox.Checked)
    End Sub

    Private Sub HomepageLink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HomepageLink.Click
        AppState.OpenUrl("http://www.dnsvendor.example/beta/changes.aspx?beta=" & HostServices.ServerVersion.ToString(3))
    End Sub

End Class
