''' <summary>
''' A settings page that moves values between a ServerSettings object and two check-box-led radio
''' groups, two further check boxes and a path text box. LoadSettings turns stored codes and flags
''' into control states, and SaveSettings writes them back. ValidateInput runs between the two: it
''' tidies the path and rejects a folder that does not exist. The CheckedChanged handlers keep
''' panels and labels enabled in step with their check boxes. Several of them call UpdateControls,
''' which limits the rbConfig choices to those allowed by the rbAppData choice and sets
''' lblUsingValue. Setting Checked in code raises these events, so loading settings refreshes the
''' page whenever a value changes.
''' </summary>
Public NotInheritable Class CachePathOptionsPage
    Inherits OptionsPanelBase
    Public Sub New()
        InitializeComponent()
        Caption = StringTable.kn(-1842926496)
        Identifier = StringTable.kn(-1842926512)
    End Sub

    Friend Overrides Sub LoadSettings(conf As ServerSettings)
        ' Any LogFilesBegin other than 1 or 3 selects rbAppDataUserProfile, including 0. So a
        ' stored 0 loads with cbAppData unchecked and the user-profile option preselected.
        cbAppData.Checked = conf.LogFilesBegin <> 0
        If conf.LogFilesBegin = 1 Then
            rbAppDataInstall.Checked = True
        ElseIf conf.LogFilesBegin = 3 Then
            rbAppDataPortable.Checked = True
        Else
            rbAppDataUserProfile.Checked = True
        End If
        chInheritVariables.Checked = conf.LogFilesRecycle <> 0
        ' Only codes 2 and 3 have their own option, and every other value selects
        ' rbConfigPortable. A stored 1 therefore loads as portable and is saved back as 4.
        If conf.LogFilesRecycle = 2 Then
            rbConfigInstall.Checked = True
        ElseIf conf.LogFilesRecycle = 3 Then
            rbConfigUserProfile.Checked = True
        Else
            rbConfigPortable.Checked = True
        End If
        cb3rdpartyapps.Checked = conf.LogFilesRaw
        cbVariablesCurrent.Checked = conf.LogFilesHttpFullReq
        txtConfig.Text = conf.LogFilesPath
    End Sub

    Friend Overrides Sub ValidateInput(ByRef errstrparam As String, ByRef errctrlparam As Control)
        ' This double negation equals cbAppData.Checked Or cb3rdpartyapps.Checked. The path is
        ' checked only when at least one of the two is on.
        If Not (Not cbAppData.Checked And Not cb3rdpartyapps.Checked) Then
            ' Reuses the LostFocus cleanup, so the comparison and the existence test see the
            ' trimmed path without trailing backslashes.
            txtConfig_LostFocus(Nothing, Nothing)
            ' A value equal to AppState.CommonDataPath plus the suffix, ignoring case, passes even if the
            ' folder does not exist.
            If Not HostServices.IsRemote AndAlso txtConfig.Text.ToLowerInvariant() <> (AppState.CommonDataPath.ToLowerInvariant() + StringTable.kn(-1842925389)) AndAlso Not My.Computer.FileSystem.DirectoryExists(txtConfig.Text) Then
                ' On failure both ByRef outputs are set and the method returns. On success they
                ' are left as the caller passed them.
                errstrparam = StringTable.kn(-1842925405)
                errctrlparam = txtConfig
                Return
            End If
        End If
    End Sub

    ''' <summary>
    ''' The else branches take whatever option remains, so if no option in a group is checked, code
    ''' 3 or 4 is still written.
    ''' </summary>
    Friend Overrides Sub SaveSettings(conf As ServerSettings)
        If Not cbAppData.Checked Then
            conf.LogFilesBegin = 0
        Else
            If rbAppDataInstall.Checked Then
                conf.LogFilesBegin = 1
            ElseIf rbAppDataUserProfile.Checked Then
                conf.LogFilesBegin = 2
            Else
                conf.LogFilesBegin = 3
            End If
        End If

        If Not chInheritVariables.Checked Then
            conf.LogFilesRecycle = 0
        Else
            If rbConfigInstall.Checked Then
                conf.LogFilesRecycle = 2
            ElseIf rbConfigUserProfile.Checked Then
                conf.LogFilesRecycle = 3
            Else
                conf.LogFilesRecycle = 4
            End If
        End If

        conf.LogFilesRaw = cb3rdpartyapps.Checked
        conf.LogFilesHttpFullReq = cbVariablesCurrent.Checked
        conf.LogFilesPath = txtConfig.Text
    End Sub

    Private Sub AppDataChecked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbAppData.CheckedChanged
        pnVariables.Enabled = cbAppData.Checked
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' In a remote session a message is shown instead of a local folder dialog. This matches
        ' ValidateInput, which skips the existence test when HostServices.IsRemote is set.
        If HostServices.IsRemote Then
            AppState.ShowRemoteUnavailable(StringTable.kn(-1842925471))
            Return
        End If
        With fbd
            ' Seeding with the current text opens the dialog at that folder. Cancel leaves
            ' txtConfig unchanged.
            .SelectedPath = txtConfig.Text
            If .ShowDialog() = DialogResult.OK Then
                txtConfig.Text = .SelectedPath
            End If
        End With
    End Sub

    Private Sub AppDataRadioClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbAppDataPortable.CheckedChanged, rbAppDataUserProfile.CheckedChanged, rbAppDataInstall.CheckedChanged
        UpdateControls()
    End Sub

    Private Sub AppDataToggled(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chInheritVariables.CheckedChanged
        pnConfig.Enabled = chInheritVariables.Checked
        UpdateControls()
    End Sub

    Private Sub RadioClicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbConfigPortable.CheckedChanged, rbConfigUserProfile.CheckedChanged, rbConfigInstall.CheckedChanged
        UpdateControls()
    End Sub

    Private Sub UpdateControls()
        ' A checked option is moved away before it is disabled. The two rules run in order: with
        ' rbAppDataPortable chosen, a checked rbConfigInstall goes to rbConfigUserProfile and then
        ' on to rbConfigPortable. Each Checked change raises RadioClicked, which re-enters this
        ' method.
        If chInheritVariables.Checked Then
            If rbAppDataInstall.Checked Then
                rbConfigInstall.Enabled = True
            Else
                If rbConfigInstall.Checked Then
                    rbConfigUserProfile.Checked = True
                End If
                rbConfigInstall.Enabled = False
            End If

            If rbAppDataInstall.Checked Or rbAppDataUserProfile.Checked Then
                rbConfigUserProfile.Enabled = True
            Else
                If rbConfigUserProfile.Checked Then
                    rbConfigPortable.Checked = True
                End If
                rbConfigUserProfile.Enabled = False
            End If
        End If

        ' With chInheritVariables off, the label depends on the rbAppData choice alone, and the
        ' rbConfig enable states are left as they were.
        If Not chInheritVariables.Checked Then
            If rbAppDataInstall.Checked Then
                lblUsingValue.Text = StringTable.kn(-1842925330)
            End If

            If rbAppDataUserProfile.Checked Then
                lblUsingValue.Text = StringTable.kn(-1842925349)
            End If

            If rbAppDataPortable.Checked Then
                lblUsingValue.Text = StringTable.kn(-1842925370)
            End If

            Return
        End If

        ' The rules above make rbConfigInstall reachable only with rbAppDataInstall, and
        ' rbConfigUserProfile only with the install or user-profile options. So these branches
        ' cover every reachable pair.
        If rbConfigInstall.Checked Then
            If rbAppDataInstall.Checked Then
                lblUsingValue.Text = StringTable.kn(-1842925513)
            End If
        ElseIf rbConfigUserProfile.Checked Then
            If rbAppDataInstall.Checked Then
                lblUsingValue.Text = StringTable.kn(-1842925528)
            End If

            If rbAppDataUserProfile.Checked Then
                lblUsingValue.Text = StringTable.kn(-1842925541)
            End If
        ElseIf rbConfigPortable.Checked Then
            If rbAppDataInstall.Checked Then
                lblUsingValue.Text = StringTable.kn(-1842925556)
            End If

            If rbAppDataUserProfile.Checked Then
                lblUsingValue.Text = StringTable.kn(-1842925443)
            End If

            If rbAppDataPortable.Checked Then
                lblUsingValue.Text = StringTable.kn(-1842925460)
            End If
        End If
    End Sub

    Private Sub SearchChecked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cb3rdpartyapps.CheckedChanged
        lblConfig.Enabled = cb3rdpartyapps.Checked
        lblScanDesc.Enabled = cb3rdpartyapps.Checked
    End Sub

    Private Sub txtConfig_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtConfig.LostFocus
        Dim cleanpath As String = txtConfig.Text.Trim()
        ' Trailing backslashes and spaces are stripped in turns until neither is left. For
        ' example, " C:\Logs\ \ " becomes "C:\Logs", and "C:\" becomes "C:".
        Do While cleanpath.Length > 0 AndAlso cleanpath.Chars(cleanpath.Length - 1) = "\"c
            cleanpath = cleanpath.Substring(0, cleanpath.Length - 1).Trim()
        Loop
        txtConfig.Text = cleanpath
    End Sub

    Private Sub VariablesChecked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbVariablesCurrent.CheckedChanged
        lblConfigNote.Enabled = cbVariablesCurrent.Checked
        lblVarNote.Enabled = cbVariablesCurrent.Checked
    End Sub
End Class
