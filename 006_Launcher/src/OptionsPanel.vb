''' <summary>
''' Options page mapping six log settings of ServerSettings to controls. LoadSettings and
''' SaveSettings copy the same fields in opposite directions. The radio handler enables four of the
''' check boxes only in custom mode, while ConfirmExitCheck stays enabled in both modes.
''' </summary>
Public NotInheritable Class OptionsPanel
    Inherits OptionsPanelBase

    Public Sub New()
        InitializeComponent()
        Caption = StringTable.GetString(-1842926026)
        Identifier = StringTable.GetString(-1842926044)
    End Sub

    Friend Overrides Sub LoadSettings(ByVal dev As ServerSettings)
        If dev.LogOnlyErrors Then
            ' Checking either radio button fires rb_CheckedChanged, so the boxes' enabled state
            ' follows the loaded mode.
            DefaultModeRadio.Checked = True
        Else
            CustomModeRadio.Checked = True
        End If
        ShowTrayIconCheck.Checked = dev.LogRecords
        AutoStartCheck.Checked = dev.LogEdns0
        LogErrorsCheck.Checked = dev.LogOutgoing
        VerboseLogCheck.Checked = dev.LogBlocked
        ConfirmExitCheck.Checked = dev.LogIdnNative
    End Sub

    ''' <summary>
    ''' Performs no checks and leaves name and img unchanged.
    ''' </summary>
    Friend Overrides Sub ValidateInput(ByRef name As String, ByRef img As Control)
    End Sub

    Friend Overrides Sub SaveSettings(ByVal dev As ServerSettings)
        ' Disabled boxes are still saved, keeping whatever values they last held.
        dev.LogOnlyErrors = DefaultModeRadio.Checked
        dev.LogRecords = ShowTrayIconCheck.Checked
        dev.LogEdns0 = AutoStartCheck.Checked
        dev.LogOutgoing = LogErrorsCheck.Checked
        dev.LogBlocked = VerboseLogCheck.Checked
        dev.LogIdnNative = ConfirmExitCheck.Checked
    End Sub

    Private Sub rb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DefaultModeRadio.CheckedChanged, CustomModeRadio.CheckedChanged
        AutoStartCheck.Enabled = CustomModeRadio.Checked
        VerboseLogCheck.Enabled = CustomModeRadio.Checked
        LogErrorsCheck.Enabled = CustomModeRadio.Checked
        ShowTrayIconCheck.Enabled = CustomModeRadio.Checked
    End Sub
End Class
