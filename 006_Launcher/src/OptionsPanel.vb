Public NotInheritable Class OptionsPanel
    Inherits OptionsPanelBase

    Public Sub New()
        InitializeComponent()
        Caption = StringTable.GetString(-1842926026)
        Identifier = StringTable.GetString(-1842926044)
    End Sub

    ''' <summary>
    ''' PrintQueries chooses the radio: True checks DefaultModeRadio, False checks CustomModeRadio.
    ''' The check fires rb_CheckedChanged, so the detail boxes are enabled to match.
    ''' </summary>
    Friend Overrides Sub LoadSettings(ByVal dev As ServerSettings)
        If dev.PrintQueries Then
            DefaultModeRadio.Checked = True
        Else
            CustomModeRadio.Checked = True
        End If
        ShowTrayIconCheck.Checked = dev.SaveOnExit
        AutoStartCheck.Checked = dev.DebugMode
        LogErrorsCheck.Checked = dev.ShowStats
        VerboseLogCheck.Checked = dev.ShowTimestamps
        ConfirmExitCheck.Checked = dev.ReportErrors
    End Sub

    ''' <summary>
    ''' There is nothing to check here, so every combination of boxes is accepted.
    ''' </summary>
    Friend Overrides Sub ValidateInput(ByRef name As String, ByRef img As Control)
    End Sub

    ''' <summary>
    ''' PrintQueries is stored only as DefaultModeRadio.Checked, so CustomModeRadio needs no field
    ''' of its own.
    ''' </summary>
    Friend Overrides Sub SaveSettings(ByVal dev As ServerSettings)
        dev.PrintQueries = DefaultModeRadio.Checked
        dev.SaveOnExit = ShowTrayIconCheck.Checked
        dev.DebugMode = AutoStartCheck.Checked
        dev.ShowStats = LogErrorsCheck.Checked
        dev.ShowTimestamps = VerboseLogCheck.Checked
        dev.ReportErrors = ConfirmExitCheck.Checked
    End Sub

    ''' <summary>
    ''' Handles both radios. ConfirmExitCheck is left out, so it stays enabled in either mode.
    ''' </summary>
    Private Sub rb_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DefaultModeRadio.CheckedChanged, CustomModeRadio.CheckedChanged
        AutoStartCheck.Enabled = CustomModeRadio.Checked
        VerboseLogCheck.Enabled = CustomModeRadio.Checked
        LogErrorsCheck.Enabled = CustomModeRadio.Checked
        ShowTrayIconCheck.Enabled = CustomModeRadio.Checked
    End Sub
End Class
