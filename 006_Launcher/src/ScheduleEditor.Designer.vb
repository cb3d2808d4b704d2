<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ScheduleEditor
    Inherits OptionsDialogBase

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DatePanel = New System.Windows.Forms.Panel
        Me.DateToLabel = New System.Windows.Forms.Label
        Me.EndDatePicker = New System.Windows.Forms.DateTimePicker
        Me.StartDatePicker = New System.Windows.Forms.DateTimePicker
        Me.DateFromLabel = New System.Windows.Forms.Label
        Me.DateRangeRadio = New System.Windows.Forms.RadioButton
        Me.AllDatesRadio = New System.Windows.Forms.RadioButton
        Me.TimePanel = New System.Windows.Forms.Panel
        Me.StartTimePicker = New System.Windows.Forms.DateTimePicker
        Me.TimeToLabel = New System.Windows.Forms.Label
        Me.TimeFromLabel = New System.Windows.Forms.Label
        Me.EndTimePicker = New System.Windows.Forms.DateTimePicker
        Me.AllTimesRadio = New System.Windows.Forms.RadioButton
        Me.TimeRangeRadio = New System.Windows.Forms.RadioButton
        Me.DaysTable = New System.Windows.Forms.TableLayoutPanel
        Me.DayCheckBox1 = New System.Windows.Forms.CheckBox
        Me.DayCheckBox2 = New System.Windows.Forms.CheckBox
        Me.DayCheckBox3 = New System.Windows.Forms.CheckBox
        Me.DayCheckBox4 = New System.Windows.Forms.CheckBox
        Me.DayCheckBox5 = New System.Windows.Forms.CheckBox
        Me.DayCheckBox6 = New System.Windows.Forms.CheckBox
        Me.DayCheckBox7 = New System.Windows.Forms.CheckBox
        Me.WeekdaysLabel = New System.Windows.Forms.Label
        Me.GetOptionsGroup.SuspendLayout()
        Me.DatePanel.SuspendLayout()
        Me.TimePanel.SuspendLayout()
        Me.DaysTable.SuspendLayout()
        Me.SuspendLayout()
        '
        'GetOptionsGroup
        '
        Me.GetOptionsGroup.Controls.Add(Me.WeekdaysLabel)
        Me.GetOptionsGroup.Controls.Add(Me.DatePanel)
        Me.GetOptionsGroup.Controls.Add(Me.TimePanel)
        Me.GetOptionsGroup.Controls.Add(Me.DaysTable)
        Me.GetOptionsGroup.Size = New System.Drawing.Size(396, 244)
        '
        'GetOkButton
        '
        Me.GetOkButton.Location = New System.Drawing.Point(252, 262)
        '
        'GetCancelButton
        '
        Me.GetCancelButton.Location = New System.Drawing.Point(333, 262)
        '
        'GetNegateCheck
        '
        Me.GetNegateCheck.Location = New System.Drawing.Point(12, 268)
        '
        'DatePanel
        '
        Me.DatePanel.AutoSize = True
        Me.DatePanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DatePanel.Controls.Add(Me.DateToLabel)
        Me.DatePanel.Controls.Add(Me.EndDatePicker)
        Me.DatePanel.Controls.Add(Me.StartDatePicker)
        Me.DatePanel.Controls.Add(Me.DateFromLabel)
        Me.DatePanel.Controls.Add(Me.DateRangeRadio)
        Me.DatePanel.Controls.Add(Me.AllDatesRadio)
        Me.DatePanel.Location = New System.Drawing.Point(18, 157)
        Me.DatePanel.Margin = New System.Windows.Forms.Padding(3, 15, 3, 3)
        Me.DatePanel.Name = "panel3"
        Me.DatePanel.Size = New System.Drawing.Size(298, 59)
        Me.DatePanel.TabIndex = 3
        '
        'DateToLabel
        '
        Me.DateToLabel.AutoSize = True
        Me.DateToLabel.Location = New System.Drawing.Point(167, 41)
        Me.DateToLabel.Name = "label1"
        Me.DateToLabel.Size = New System.Drawing.Size(19, 13)
        Me.DateToLabel.TabIndex = 4
        Me.DateToLabel.Text = "To:"
        '
        'EndDatePicker
        '
        Me.EndDatePicker.Enabled = False
        Me.EndDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.EndDatePicker.Location = New System.Drawing.Point(188, 37)
        Me.EndDatePicker.Margin = New System.Windows.Forms.Padding(0)
        Me.EndDatePicker.Name = "untilMaxDate"
        Me.EndDatePicker.Size = New System.Drawing.Size(110, 20)
        Me.EndDatePicker.TabIndex = 5
        '
        'StartDatePicker
        '
        Me.StartDatePicker.Enabled = False
        Me.StartDatePicker.Format = System.Windows.Forms.DateTimePickerFormat.[Short]
        Me.StartDatePicker.Location = New System.Drawing.Point(54, 37)
        Me.StartDatePicker.Margin = New System.Windows.Forms.Padding(0)
        Me.StartDatePicker.Name = "fromMinDate"
        Me.StartDatePicker.Size = New System.Drawing.Size(110, 20)
        Me.StartDatePicker.TabIndex = 3
        '
        'DateFromLabel
        '
        Me.DateFromLabel.AutoSize = True
        Me.DateFromLabel.Location = New System.Drawing.Point(0, 0)
        Me.DateFromLabel.Name = "Label4"
        Me.DateFromLabel.Size = New System.Drawing.Size(38, 13)
        Me.DateFromLabel.TabIndex = 0
        Me.DateFromLabel.Text = "Dates"
        '
        'DateRangeRadio
        '
        Me.DateRangeRadio.AutoSize = True
        Me.DateRangeRadio.Location = New System.Drawing.Point(0, 39)
        Me.DateRangeRadio.Name = "allDateLimit"
        Me.DateRangeRadio.Size = New System.Drawing.Size(51, 17)
        Me.DateRangeRadio.TabIndex = 2
        Me.DateRangeRadio.Text = "From:"
        Me.DateRangeRadio.UseVisualStyleBackColor = True
        '
        'AllDatesRadio
        '
        Me.AllDatesRadio.AutoSize = True
        Me.AllDatesRadio.Checked = True
        Me.AllDatesRadio.Location = New System.Drawing.Point(0, 16)
        Me.AllDatesRadio.Name = "dateLimting"
        Me.AllDatesRadio.Size = New System.Drawing.Size(43, 17)
        Me.AllDatesRadio.TabIndex = 1
        Me.AllDatesRadio.TabStop = True
        Me.AllDatesRadio.Text = "All "
        Me.AllDatesRadio.UseVisualStyleBackColor = True
        '
        'TimePanel
        '
        Me.TimePanel.AutoSize = True
        Me.TimePanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.TimePanel.Controls.Add(Me.StartTimePicker)
        Me.TimePanel.Controls.Add(Me.TimeToLabel)
        Me.TimePanel.Controls.Add(Me.TimeFromLabel)
        Me.TimePanel.Controls.Add(Me.EndTimePicker)
        Me.TimePanel.Controls.Add(Me.AllTimesRadio)
        Me.TimePanel.Controls.Add(Me.TimeRangeRadio)
        Me.TimePanel.Location = New System.Drawing.Point(18, 23)
        Me.TimePanel.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.TimePanel.Name = "panel4"
        Me.TimePanel.Size = New System.Drawing.Size(298, 59)
        Me.TimePanel.TabIndex = 0
        '
        'StartTimePicker
        '
        Me.StartTimePicker.Enabled = False
        Me.StartTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.StartTimePicker.Location = New System.Drawing.Point(54, 37)
        Me.StartTimePicker.Margin = New System.Windows.Forms.Padding(0)
        Me.StartTimePicker.Name = "untilMaxTime"
        Me.StartTimePicker.ShowUpDown = True
        Me.StartTimePicker.Size = New System.Drawing.Size(110, 20)
        Me.StartTimePicker.TabIndex = 3
        Me.StartTimePicker.Value = New Date(2008, 11, 6, 8, 0, 0, 0)
        '
        'TimeToLabel
        '
        Me.TimeToLabel.AutoSize = True
        Me.TimeToLabel.Location = New System.Drawing.Point(167, 41)
        Me.TimeToLabel.Margin = New System.Windows.Forms.Padding(0)
        Me.TimeToLabel.Name = "untilTimeLabel"
        Me.TimeToLabel.Size = New System.Drawing.Size(19, 13)
        Me.TimeToLabel.TabIndex = 4
        Me.TimeToLabel.Text = "To:"
        '
        'TimeFromLabel
        '
        Me.TimeFromLabel.AutoSize = True
        Me.TimeFromLabel.Location = New System.Drawing.Point(-3, 0)
        Me.TimeFromLabel.Name = "fromTimeLabel"
        Me.TimeFromLabel.Size = New System.Drawing.Size(65, 13)
        Me.TimeFromLabel.TabIndex = 0
        Me.TimeFromLabel.Text = "Time Limits"
        '
        'EndTimePicker
        '
        Me.EndTimePicker.Enabled = False
        Me.EndTimePicker.Format = System.Windows.Forms.DateTimePickerFormat.Time
        Me.EndTimePicker.Location = New System.Drawing.Point(188, 37)
        Me.EndTimePicker.Margin = New System.Windows.Forms.Padding(0)
        Me.EndTimePicker.Name = "fromMinTime"
        Me.EndTimePicker.ShowUpDown = True
        Me.EndTimePicker.Size = New System.Drawing.Size(110, 20)
        Me.EndTimePicker.TabIndex = 5
        Me.EndTimePicker.Value = New Date(2008, 11, 6, 17, 0, 0, 0)
        '
        'AllTimesRadio
        '
        Me.AllTimesRadio.AutoSize = True
        Me.AllTimesRadio.Checked = True
        Me.AllTimesRadio.Location = New System.Drawing.Point(0, 16)
        Me.AllTimesRadio.Name = "allTimeLimit"
        Me.AllTimesRadio.Size = New System.Drawing.Size(43, 17)
        Me.AllTimesRadio.TabIndex = 1
        Me.AllTimesRadio.TabStop = True
        Me.AllTimesRadio.Text = "All "
        Me.AllTimesRadio.UseVisualStyleBackColor = True
        '
        'TimeRangeRadio
        '
        Me.TimeRangeRadio.AutoSize = True
        Me.TimeRangeRadio.Location = New System.Drawing.Point(0, 39)
        Me.TimeRangeRadio.Name = "timeLimting"
        Me.TimeRangeRadio.Size = New System.Drawing.Size(51, 17)
        Me.TimeRangeRadio.TabIndex = 2
        Me.TimeRangeRadio.Text = "From:"
        Me.TimeRangeRadio.UseVisualStyleBackColor = True
        '
        'DaysTable
        '
        Me.DaysTable.AutoSize = True
        Me.DaysTable.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.DaysTable.ColumnCount = 7
        Me.DaysTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.DaysTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.DaysTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.DaysTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.DaysTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.DaysTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.DaysTable.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.DaysTable.Controls.Add(Me.DayCheckBox1, 0, 0)
        Me.DaysTable.Controls.Add(Me.DayCheckBox2, 1, 0)
        Me.DaysTable.Controls.Add(Me.DayCheckBox3, 2, 0)
        Me.DaysTable.Controls.Add(Me.DayCheckBox4, 3, 0)
        Me.DaysTable.Controls.Add(Me.DayCheckBox5, 4, 0)
        Me.DaysTable.Controls.Add(Me.DayCheckBox6, 5, 0)
        Me.DaysTable.Controls.Add(Me.DayCheckBox7, 6, 0)
        Me.DaysTable.Location = New System.Drawing.Point(18, 116)
        Me.DaysTable.Name = "tableLayoutPanel1"
        Me.DaysTable.RowCount = 1
        Me.DaysTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.DaysTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
        Me.DaysTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
        Me.DaysTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
        Me.DaysTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
        Me.DaysTable.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 23.0!))
        Me.DaysTable.Size = New System.Drawing.Size(352, 23)
        Me.DaysTable.TabIndex = 2
        '
        'DayCheckBox1
        '
        Me.DayCheckBox1.AutoSize = True
        Me.DayCheckBox1.Checked = True
        Me.DayCheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DayCheckBox1.Location = New System.Drawing.Point(3, 3)
        Me.DayCheckBox1.Name = "checkBox1"
        Me.DayCheckBox1.Size = New System.Drawing.Size(47, 17)
        Me.DayCheckBox1.TabIndex = 0
        Me.DayCheckBox1.Text = "Mon."
        Me.DayCheckBox1.UseVisualStyleBackColor = True
        '
        'DayCheckBox2
        '
        Me.DayCheckBox2.AutoSize = True
        Me.DayCheckBox2.Checked = True
        Me.DayCheckBox2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DayCheckBox2.Location = New System.Drawing.Point(56, 3)
        Me.DayCheckBox2.Name = "checkBox2"
        Me.DayCheckBox2.Size = New System.Drawing.Size(45, 17)
        Me.DayCheckBox2.TabIndex = 1
        Me.DayCheckBox2.Text = "Tue."
        Me.DayCheckBox2.UseVisualStyleBackColor = True
        '
        'DayCheckBox3
        '
        Me.DayCheckBox3.AutoSize = True
        Me.DayCheckBox3.Checked = True
        Me.DayCheckBox3.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DayCheckBox3.Location = New System.Drawing.Point(107, 3)
        Me.DayCheckBox3.Name = "checkBox3"
        Me.DayCheckBox3.Size = New System.Drawing.Size(49, 17)
        Me.DayCheckBox3.TabIndex = 2
        Me.DayCheckBox3.Text = "Wed."
        Me.DayCheckBox3.UseVisualStyleBackColor = True
        '
        'DayCheckBox4
        '
        Me.DayCheckBox4.AutoSize = True
        Me.DayCheckBox4.Checked = True
        Me.DayCheckBox4.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DayCheckBox4.Location = New System.Drawing.Point(162, 3)
        Me.DayCheckBox4.Name = "checkBox4"
        Me.DayCheckBox4.Size = New System.Drawing.Size(45, 17)
        Me.DayCheckBox4.TabIndex = 3
        Me.DayCheckBox4.Text = "Thu."
        Me.DayCheckBox4.UseVisualStyleBackColor = True
        '
        'DayCheckBox5
        '
        Me.DayCheckBox5.AutoSize = True
        Me.DayCheckBox5.Checked = True
        Me.DayCheckBox5.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DayCheckBox5.Location = New System.Drawing.Point(213, 3)
        Me.DayCheckBox5.Name = "checkBox5"
        Me.DayCheckBox5.Size = New System.Drawing.Size(37, 17)
        Me.DayCheckBox5.TabIndex = 4
        Me.DayCheckBox5.Text = "Fri."
        Me.DayCheckBox5.UseVisualStyleBackColor = True
        '
        'DayCheckBox6
        '
        Me.DayCheckBox6.AutoSize = True
        Me.DayCheckBox6.Checked = True
        Me.DayCheckBox6.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DayCheckBox6.Location = New System.Drawing.Point(256, 3)
        Me.DayCheckBox6.Name = "checkBox6"
        Me.DayCheckBox6.Size = New System.Drawing.Size(42, 17)
        Me.DayCheckBox6.TabIndex = 5
        Me.DayCheckBox6.Text = "Sat."
        Me.DayCheckBox6.UseVisualStyleBackColor = True
        '
        'DayCheckBox7
        '
        Me.DayCheckBox7.AutoSize = True
        Me.DayCheckBox7.Checked = True
        Me.DayCheckBox7.CheckState = System.Windows.Forms.CheckState.Checked
        Me.DayCheckBox7.Location = New System.Drawing.Point(304, 3)
        Me.DayCheckBox7.Name = "checkBox7"
        Me.DayCheckBox7.Size = New System.Drawing.Size(45, 17)
        Me.DayCheckBox7.TabIndex = 6
        Me.DayCheckBox7.Text = "Sun."
        Me.DayCheckBox7.UseVisualStyleBackColor = True
        '
        'WeekdaysLabel
        '
        Me.WeekdaysLabel.AutoSize = True
        Me.WeekdaysLabel.Location = New System.Drawing.Point(18, 100)
        Me.WeekdaysLabel.Margin = New System.Windows.Forms.Padding(3, 15, 3, 0)
        Me.WeekdaysLabel.Name = "label2"
        Me.WeekdaysLabel.Size = New System.Drawing.Size(99, 13)
        Me.WeekdaysLabel.TabIndex = 1
        Me.WeekdaysLabel.Text = "Apply to this days"
        '
        'ScheduleEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(420, 297)
        Me.Name = "ExchangeCleanLimitControl"
        Me.GetOptionsGroup.ResumeLayout(False)
        Me.GetOptionsGroup.PerformLayout()
        Me.DatePanel.ResumeLayout(False)
        Me.DatePanel.PerformLayout()
        Me.TimePanel.ResumeLayout(False)
        Me.TimePanel.PerformLayout()
        Me.DaysTable.ResumeLayout(False)
        Me.DaysTable.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DatePanel As System.Windows.Forms.Panel
    Friend WithEvents DateToLabel As System.Windows.Forms.Label
    Friend WithEvents EndDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents StartDatePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents DateFromLabel As System.Windows.Forms.Label
    Friend WithEvents DateRangeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents AllDatesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents TimePanel As System.Windows.Forms.Panel
    Friend WithEvents StartTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents TimeToLabel As System.Windows.Forms.Label
    Friend WithEvents TimeFromLabel As System.Windows.Forms.Label
    Friend WithEvents EndTimePicker As System.Windows.Forms.DateTimePicker
    Friend WithEvents AllTimesRadio As System.Windows.Forms.RadioButton
    Friend WithEvents TimeRangeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DaysTable As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DayCheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents DayCheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents DayCheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents DayCheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents DayCheckBox5 As System.Windows.Forms.CheckBox
    Friend WithEvents DayCheckBox6 As System.Windows.Forms.CheckBox
    Friend WithEvents DayCheckBox7 As System.Windows.Forms.CheckBox
    Friend WithEvents WeekdaysLabel As System.Windows.Forms.Label

End Class
