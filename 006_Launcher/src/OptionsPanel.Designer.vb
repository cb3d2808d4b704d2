<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsPanel
    Inherits OptionsPanelBase

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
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
        Me.AutoStartCheck = New System.Windows.Forms.CheckBox
        Me.DescriptionLabel = New System.Windows.Forms.Label
        Me.ConfirmExitCheck = New System.Windows.Forms.CheckBox
        Me.VerboseLogCheck = New System.Windows.Forms.CheckBox
        Me.LogErrorsCheck = New System.Windows.Forms.CheckBox
        Me.ShowTrayIconCheck = New System.Windows.Forms.CheckBox
        Me.DefaultModeRadio = New System.Windows.Forms.RadioButton
        Me.CustomModeRadio = New System.Windows.Forms.RadioButton
        Me.SuspendLayout()
        '
        'AutoStartCheck
        '
        Me.AutoStartCheck.AutoSize = True
        Me.AutoStartCheck.Location = New System.Drawing.Point(20, 71)
        Me.AutoStartCheck.Name = "cbLog"
        Me.AutoStartCheck.Size = New System.Drawing.Size(226, 17)
        Me.AutoStartCheck.TabIndex = 3
        Me.AutoStartCheck.Text = "Detect and log aggressive perfom queries"
        Me.AutoStartCheck.UseVisualStyleBackColor = True
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(-3, 0)
        Me.DescriptionLabel.Name = "Label1"
        Me.DescriptionLabel.Size = New System.Drawing.Size(309, 13)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = "Prevent aggressive performing of external zone queries:"
        '
        'ConfirmExitCheck
        '
        Me.ConfirmExitCheck.AutoSize = True
        Me.ConfirmExitCheck.Location = New System.Drawing.Point(0, 175)
        Me.ConfirmExitCheck.Name = "cbSubnet1"
        Me.ConfirmExitCheck.Size = New System.Drawing.Size(323, 17)
        Me.ConfirmExitCheck.TabIndex = 7
        Me.ConfirmExitCheck.Text = "Use one subnet for punishment detection (not recommended)"
        Me.ConfirmExitCheck.UseVisualStyleBackColor = True
        '
        'VerboseLogCheck
        '
        Me.VerboseLogCheck.AutoSize = True
        Me.VerboseLogCheck.Location = New System.Drawing.Point(20, 117)
        Me.VerboseLogCheck.Name = "cbShowDetail"
        Me.VerboseLogCheck.Size = New System.Drawing.Size(258, 17)
        Me.VerboseLogCheck.TabIndex = 5
        Me.VerboseLogCheck.Text = "Log aggressive queries per domain instead of zone"
        Me.VerboseLogCheck.UseVisualStyleBackColor = True
        '
        'LogErrorsCheck
        '
        Me.LogErrorsCheck.AutoSize = True
        Me.LogErrorsCheck.Location = New System.Drawing.Point(20, 94)
        Me.LogErrorsCheck.Name = "cbShowAvg"
        Me.LogErrorsCheck.Size = New System.Drawing.Size(178, 17)
        Me.LogErrorsCheck.TabIndex = 4
        Me.LogErrorsCheck.Text = "Show details about average rates"
        Me.LogErrorsCheck.UseVisualStyleBackColor = True
        '
        'ShowTrayIconCheck
        '
        Me.ShowTrayIconCheck.AutoSize = True
        Me.ShowTrayIconCheck.Location = New System.Drawing.Point(20, 48)
        Me.ShowTrayIconCheck.Name = "cbShowPer"
        Me.ShowTrayIconCheck.Size = New System.Drawing.Size(153, 17)
        Me.ShowTrayIconCheck.TabIndex = 2
        Me.ShowTrayIconCheck.Text = "Show details about peak rate"
        Me.ShowTrayIconCheck.UseVisualStyleBackColor = True
        '
        'DefaultModeRadio
        '
        Me.DefaultModeRadio.AutoSize = True
        Me.DefaultModeRadio.Location = New System.Drawing.Point(0, 140)
        Me.DefaultModeRadio.Margin = New System.Windows.Forms.Padding(3, 3, 3, 15)
        Me.DefaultModeRadio.Name = "rbRRL"
        Me.DefaultModeRadio.Size = New System.Drawing.Size(158, 17)
        Me.DefaultModeRadio.TabIndex = 6
        Me.DefaultModeRadio.TabStop = True
        Me.DefaultModeRadio.Text = "Use Response Rate Limiting"
        Me.DefaultModeRadio.UseVisualStyleBackColor = True
        '
        'CustomModeRadio
        '
        Me.CustomModeRadio.AutoSize = True
        Me.CustomModeRadio.Location = New System.Drawing.Point(0, 25)
        Me.CustomModeRadio.Name = "rbNone"
        Me.CustomModeRadio.Size = New System.Drawing.Size(294, 17)
        Me.CustomModeRadio.TabIndex = 1
        Me.CustomModeRadio.TabStop = True
        Me.CustomModeRadio.Text = "Disable perform detection and use internal mechanisms"
        Me.CustomModeRadio.UseVisualStyleBackColor = True
        '
        'OptionsPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.AutoStartCheck)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Controls.Add(Me.ConfirmExitCheck)
        Me.Controls.Add(Me.CustomModeRadio)
        Me.Controls.Add(Me.VerboseLogCheck)
        Me.Controls.Add(Me.DefaultModeRadio)
        Me.Controls.Add(Me.LogErrorsCheck)
        Me.Controls.Add(Me.ShowTrayIconCheck)
        Me.Name = "fmSpacing"
        Me.Size = New System.Drawing.Size(385, 310)
        Me.Tag = StringTable.GetString(-1842926477)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ConfirmExitCheck As System.Windows.Forms.CheckBox
    Friend WithEvents AutoStartCheck As System.Windows.Forms.CheckBox
    Friend WithEvents LogErrorsCheck As System.Windows.Forms.CheckBox
    Friend WithEvents ShowTrayIconCheck As System.Windows.Forms.CheckBox
    Friend WithEvents VerboseLogCheck As System.Windows.Forms.CheckBox
    Friend WithEvents DefaultModeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents CustomModeRadio As System.Windows.Forms.RadioButton
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label

End Class
