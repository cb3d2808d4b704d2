' Edits a schedule rule made of seven weekday flags, an optional time-of-day window, an optional
' date range and a negate flag. LoadSettings pushes an existing rule's WeekSchedule into the
' controls through ApplyScheduleData, and CreateSettings builds a new TimePeriod rule from
' ReadScheduleData. Both transfer methods index the shared daysChecks array, which the constructor
' fills. IsValid checks the current control state, and the radio handlers enable each pair of
' pickers only while its range radio is selected.
Partial Public NotInheritable Class ScheduleEditor
    Inherits OptionsDialogBase


    Private daysChecks As CheckBox()
    Public Sub New()
        InitializeComponent()

        ' Index 0 is the "Mon." box and 6 is "Sun."; ApplyScheduleData and ReadScheduleData map
        ' Days by this order.
        daysChecks = New CheckBox() {Me.DayCheckBox1, Me.DayCheckBox2, Me.DayCheckBox3, Me.DayCheckBox4, Me.DayCheckBox5, Me.DayCheckBox6, Me.DayCheckBox7}

    End Sub
    Friend Overrides Sub LoadSettings(ByVal rule As DnsRules.RuleBase, ByVal owner As PluginListForm, ByVal isNew As Boolean)

        If rule IsNot Nothing Then
            ' Any rule that is not a ScheduleRule throws here; a null rule leaves the designer
            ' defaults in place.
            ApplyScheduleData(CType(rule, DnsRules.ScheduleRule).Schedule)
            ' The negate flag is copied only when a rule is given, so a new dialog keeps the
            ' checkbox's designer value.
            GetNegateCheck.Checked = rule.Negated
        End If
    End Sub

    Friend Overrides Function IsValid() As Boolean

        ' This branch runs only when no time window is selected.
        If Not Me.TimeRangeRadio.Checked Then
            For i As Integer = 0 To 6
                ' Leaving on the first unchecked box means the i = 6 test below is reached only
                ' when all seven boxes are checked.
                If Me.daysChecks(i).Checked = False Then
                    Exit For
                End If
                If i = 6 Then
                    If Me.DateRangeRadio.Checked = False Then
                        MessageBox.Show("You must specify at least one day to clean.", "Exchange clean limit error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Return False
                    End If

                End If
            Next
        End If
        ' Only one of these two range checks can report per call; the date range is checked only
        ' when the time order is fine.
        If Me.TimeRangeRadio.Checked AndAlso Me.StartTimePicker.Value > Me.EndTimePicker.Value Then
            MessageBox.Show("The Beginning of clean Time is later than the end of clean Time.", "Exchange clean limit error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        ElseIf Me.DateRangeRadio.Checked AndAlso Me.StartDatePicker.Value > Me.EndDatePicker.Value Then
            MessageBox.Show("The Beginning of clean Date is later than the end of clean Date.", "Exchange clean limit error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If
        Return True

    End Function
    Friend Overrides Function CreateSettings() As DnsRules.RuleBase
        ' CType throws if CreateRule returns a rule of another type.
        Dim ps As DnsRules.ScheduleRule = CType(DnsRules.CreateRule(RecordKind.TimePeriod), DnsRules.ScheduleRule)

        ps.Schedule = Me.ReadScheduleData
        ps.Negated = Me.GetNegateCheck.Checked

        Return ps
    End Function

    Private Sub TimeRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllTimesRadio.CheckedChanged, TimeRangeRadio.CheckedChanged
        Me.StartTimePicker.Enabled = Me.TimeRangeRadio.Checked
        Me.EndTimePicker.Enabled = Me.TimeRangeRadio.Checked
    End Sub

    ''' <summary>
    ''' Only AllDatesRadio is handled here, but it reads DateRangeRadio, so the pickers follow
    ''' whichever date radio is selected.
    ''' </summary>
    Private Sub DateRadio_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AllDatesRadio.CheckedChanged
        Me.StartDatePicker.Enabled = Me.DateRangeRadio.Checked
        Me.EndDatePicker.Enabled = Me.DateRangeRadio.Checked
    End Sub

    Friend Sub ApplyScheduleData(ByVal timeInfo As DnsRules.WeekSchedule)

        ' A True IsAllDay means all times, so it selects AllTimesRadio, not the time window.
        If timeInfo.IsAllDay Then
            Me.AllTimesRadio.Checked = True
        Else
            Me.TimeRangeRadio.Checked = True
        End If

        ' Seconds are added to a fixed base DateTime so the picker can show them as a time;
        ' ReadScheduleData reads back only TimeOfDay.
        Me.StartTimePicker.Value = New DateTime(630822816000000000L).AddSeconds(timeInfo.StartSeconds)
        Me.EndTimePicker.Value = New DateTime(630822816000000000L).AddSeconds(timeInfo.EndSeconds)


        For i As Integer = 0 To 6
            ' Days must have at least seven entries, or this throws.
            Me.daysChecks(i).Checked = timeInfo.Days(i)
        Next

        If timeInfo.AllDates Then
            Me.AllDatesRadio.Checked = True
        Else
            Me.DateRangeRadio.Checked = True
        End If

        Me.StartDatePicker.Value = timeInfo.StartDate
        Me.EndDatePicker.Value = timeInfo.EndDate


    End Sub


    Friend Function ReadScheduleData() As DnsRules.WeekSchedule

        Dim ps As New DnsRules.WeekSchedule
        ps.IsAllDay = Me.AllTimesRadio.Checked

        ' CInt rounds fractional seconds, and 13:30:00 gives 48600.
        ps.StartSeconds = CInt(Me.StartTimePicker.Value.TimeOfDay.TotalSeconds)
        ps.EndSeconds = CInt(Me.EndTimePicker.Value.TimeOfDay.TotalSeconds)


        For i As Integer = 0 To 6
            ps.Days(i) = Me.daysChecks(i).Checked
        Next


        ps.AllDates = Me.AllDatesRadio.Checked
        ' .Date drops the time part, so only the calendar day is stored.
        ps.StartDate = Me.StartDatePicker.Value.Date
        ps.EndDate = Me.EndDatePicker.Value.Date
        Return ps

    End Function
End Class
