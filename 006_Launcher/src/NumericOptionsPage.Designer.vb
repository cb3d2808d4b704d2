<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NumericOptionsPage
    Inherits OptionsPanelBase

    'UserControl overrides dispose to clean up the component list.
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
    'Do not remove or modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.AutoCheckBox = New System.Windows.Forms.CheckBox()
        Me.NoteLabel = New System.Windows.Forms.Label()
        Me.OptionCheckBox = New System.Windows.Forms.CheckBox()
        Me.NumberTextBox = New WelviLix.SimpleDNS.TextBoxInt()
        Me.NumberCaptionLabel = New System.Windows.Forms.Label()
        Me.ListGroupBox = New RecordSelector()
        Me.SuspendLayout()
        '
        'AutoCheckBox
        '
        Me.AutoCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AutoCheckBox.AutoSize = True
        Me.AutoCheckBox.Location = New System.Drawing.Point(0, 290)
        Me.AutoCheckBox.Name = "_chkEnabled"
        Me.AutoCheckBox.Size = New System.Drawing.Size(299, 17)
        Me.AutoCheckBox.TabIndex = 28
        Me.AutoCheckBox.Text = "LBL_ENABLE_THIS_ZONE_LOCAL2LOCALFILE"
        Me.AutoCheckBox.UseVisualStyleBackColor = True
        '
        'NoteLabel
        '
        Me.NoteLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NoteLabel.AutoSize = True
        Me.NoteLabel.Location = New System.Drawing.Point(-3, 238)
        Me.NoteLabel.Margin = New System.Windows.Forms.Padding(3, 15, 3, 0)
        Me.NoteLabel.Name = "_labelDontLoad"
        Me.NoteLabel.Size = New System.Drawing.Size(335, 26)
        Me.NoteLabel.TabIndex = 27
        Me.NoteLabel.Text = "LBL_DONT_LOAD"
        '
        'OptionCheckBox
        '
        Me.OptionCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.OptionCheckBox.AutoSize = True
        Me.OptionCheckBox.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.OptionCheckBox.Location = New System.Drawing.Point(0, 267)
        Me.OptionCheckBox.Name = "_chkDontLoad"
        Me.OptionCheckBox.Size = New System.Drawing.Size(351, 17)
        Me.OptionCheckBox.TabIndex = 25
        Me.OptionCheckBox.Text = "LBL_DS_CASAW_DONT_LOAD"
        Me.OptionCheckBox.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.OptionCheckBox.UseVisualStyleBackColor = True
        '
        'NumberTextBox
        '
        Me.NumberTextBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NumberTextBox.Location = New System.Drawing.Point(274, 197)
        Me.NumberTextBox.MaxLength = 11
        Me.NumberTextBox.Name = "_listenerPort"
        Me.NumberTextBox.Size = New System.Drawing.Size(50, 20)
        Me.NumberTextBox.TabIndex = 24
        '
        'NumberCaptionLabel
        '
        Me.NumberCaptionLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NumberCaptionLabel.AutoSize = True
        Me.NumberCaptionLabel.Location = New System.Drawing.Point(3, 200)
        Me.NumberCaptionLabel.Margin = New System.Windows.Forms.Padding(3, 15, 3, 10)
        Me.NumberCaptionLabel.Name = "_labelListenerPort"
        Me.NumberCaptionLabel.Size = New System.Drawing.Size(265, 13)
        Me.NumberCaptionLabel.TabIndex = 23
        Me.NumberCaptionLabel.Text = "LBL_LISTENER_PORT"
        '
        'ListGroupBox
        '
        Me.ListGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ListGroupBox.Location = New System.Drawing.Point(0, 0)
        Me.ListGroupBox.Name = "_fileChooser"
        Me.ListGroupBox.Size = New System.Drawing.Size(358, 182)
        Me.ListGroupBox.TabIndex = 3
        Me.ListGroupBox.SetLabelName("LBL_ZONE_FILE")
        Me.ListGroupBox.SetButtonName("LBL_EDIT")
        Me.ListGroupBox.SetToolTipName("TIP_ZTF_FILE")
        '
        'NumericOptionsPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.AutoCheckBox)
        Me.Controls.Add(Me.ListGroupBox)
        Me.Controls.Add(Me.NoteLabel)
        Me.Controls.Add(Me.NumberCaptionLabel)
        Me.Controls.Add(Me.OptionCheckBox)
        Me.Controls.Add(Me.NumberTextBox)
        Me.Name = "go"
        Me.Tag = StringTable.kn(-1842917841)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ListGroupBox As RecordSelector
    Friend WithEvents NumberTextBox As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents NumberCaptionLabel As System.Windows.Forms.Label
    Friend WithEvents NoteLabel As System.Windows.Forms.Label
    Friend WithEvents OptionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents AutoCheckBox As System.Windows.Forms.CheckBox
End Class
