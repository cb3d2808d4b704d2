<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ToggleSectionPage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ToggleSectionPage))
        Me.LowerGroupBox = New RecordSelector()
        Me.LowerNoteLabel = New System.Windows.Forms.Label()
        Me.HintLabel = New System.Windows.Forms.Label()
        Me.UpperGroupBox = New RecordSelector()
        Me.EnableCheckBox = New System.Windows.Forms.CheckBox()
        Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.LayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'LowerGroupBox
        '
        Me.LowerGroupBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.LowerGroupBox.Enabled = False
        Me.LowerGroupBox.Filter = RecordSelector.GroupBoxStyle.zone
        Me.LowerGroupBox.Location = New System.Drawing.Point(20, 168)
        Me.LowerGroupBox.Margin = New System.Windows.Forms.Padding(20, 3, 3, 15)
        Me.LowerGroupBox.Name = "_fileEditor"
        Me.LowerGroupBox.Size = New System.Drawing.Size(362, 88)
        Me.LowerGroupBox.TabIndex = 4
        Me.LowerGroupBox.SetLabelName("LBL_ZONE_FILE")
        Me.LowerGroupBox.SetButtonName("LBL_EDIT")
        Me.LowerGroupBox.SetToolTipName("TIP_DNS_ZIMP_FILE")
        '
        'LowerNoteLabel
        '
        Me.LowerNoteLabel.AutoSize = True
        Me.LowerNoteLabel.Enabled = False
        Me.LowerNoteLabel.Location = New System.Drawing.Point(20, 139)
        Me.LowerNoteLabel.Margin = New System.Windows.Forms.Padding(20, 0, 3, 0)
        Me.LowerNoteLabel.Name = "_labelMonitorLabel"
        Me.LowerNoteLabel.Size = New System.Drawing.Size(352, 26)
        Me.LowerNoteLabel.TabIndex = 3
        Me.LowerNoteLabel.Text = "LBL_LEAVE_EMPTY_IF_NOT_USING_MONITOR"
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(3, 271)
        Me.HintLabel.Name = "Label1"
        Me.HintLabel.Size = New System.Drawing.Size(365, 39)
        Me.HintLabel.TabIndex = 0
        Me.HintLabel.Text = resources.GetString("Label1.Text")
        '
        'UpperGroupBox
        '
        Me.UpperGroupBox.Dock = System.Windows.Forms.DockStyle.Left
        Me.UpperGroupBox.Enabled = False
        Me.UpperGroupBox.Filter = RecordSelector.GroupBoxStyle.zone
        Me.UpperGroupBox.Location = New System.Drawing.Point(20, 33)
        Me.UpperGroupBox.Margin = New System.Windows.Forms.Padding(20, 0, 3, 15)
        Me.UpperGroupBox.Name = "_monitor"
        Me.UpperGroupBox.Size = New System.Drawing.Size(362, 91)
        Me.UpperGroupBox.TabIndex = 2
        Me.UpperGroupBox.SetLabelName("LBL_MONITOR_FILE")
        Me.UpperGroupBox.SetButtonName("LBL_EDIT")
        Me.UpperGroupBox.SetToolTipName("TIP_DNS_ZIMP_FILE")
        '
        'EnableCheckBox
        '
        Me.EnableCheckBox.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.EnableCheckBox.Location = New System.Drawing.Point(3, 0)
        Me.EnableCheckBox.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.EnableCheckBox.Name = "_chkEnabled"
        Me.EnableCheckBox.Size = New System.Drawing.Size(363, 30)
        Me.EnableCheckBox.TabIndex = 1
        Me.EnableCheckBox.Text = "LBL_ENABLE_THIS_ZONE_ZONEIMP"
        Me.EnableCheckBox.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.EnableCheckBox.UseVisualStyleBackColor = True
        '
        'LayoutPanel
        '
        Me.LayoutPanel.ColumnCount = 1
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPanel.Controls.Add(Me.HintLabel, 0, 4)
        Me.LayoutPanel.Controls.Add(Me.LowerGroupBox, 0, 3)
        Me.LayoutPanel.Controls.Add(Me.EnableCheckBox, 0, 0)
        Me.LayoutPanel.Controls.Add(Me.LowerNoteLabel, 0, 2)
        Me.LayoutPanel.Controls.Add(Me.UpperGroupBox, 0, 1)
        Me.LayoutPanel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.LayoutPanel.Margin = New System.Windows.Forms.Padding(0)
        Me.LayoutPanel.Name = "_tableLayoutPanel"
        Me.LayoutPanel.RowCount = 5
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LayoutPanel.Size = New System.Drawing.Size(385, 310)
        Me.LayoutPanel.TabIndex = 1
        '
        'ToggleSectionPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.LayoutPanel)
        Me.Name = "go"
        Me.Tag = StringTable.kn(-1842925664)
        Me.LayoutPanel.ResumeLayout(False)
        Me.LayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents EnableCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents UpperGroupBox As RecordSelector
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents LowerGroupBox As RecordSelector
    Friend WithEvents LowerNoteLabel As System.Windows.Forms.Label
    Friend WithEvents LayoutPanel As System.Windows.Forms.TableLayoutPanel
End Class
