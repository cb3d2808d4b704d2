<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class QueryLimitPanel
    Inherits OptionsPanelBase

    'Required by the Control Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents LimitBox As System.Windows.Forms.NumericUpDown
    Friend WithEvents DetailLabel As System.Windows.Forms.Label

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Control Designer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DetailLabel = New System.Windows.Forms.Label()
        Me.LimitBox = New System.Windows.Forms.NumericUpDown()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        CType(Me.LimitBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DetailLabel
        '
        Me.DetailLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DetailLabel.Location = New System.Drawing.Point(-3, 46)
        Me.DetailLabel.Name = StringTable.kn(-1842931599)
        Me.DetailLabel.Size = New System.Drawing.Size(379, 35)
        Me.DetailLabel.TabIndex = 2
        Me.DetailLabel.Text = StringTable.kn(-1842916216)
        '
        'LimitBox
        '
        Me.LimitBox.Location = New System.Drawing.Point(210, 1)
        Me.LimitBox.Maximum = New Decimal(New Integer() {9999, 0, 0, 0})
        Me.LimitBox.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.LimitBox.Name = StringTable.kn(-1842916250)
        Me.LimitBox.Size = New System.Drawing.Size(67, 20)
        Me.LimitBox.TabIndex = 1
        Me.LimitBox.Tag = ""
        Me.LimitBox.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.AutoSize = True
        Me.DescriptionLabel.Location = New System.Drawing.Point(-3, 3)
        Me.DescriptionLabel.Name = StringTable.kn(-1842937199)
        Me.DescriptionLabel.Size = New System.Drawing.Size(210, 13)
        Me.DescriptionLabel.TabIndex = 0
        Me.DescriptionLabel.Text = StringTable.kn(-1842916264)
        '
        'QueryLimitPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.Controls.Add(Me.DetailLabel)
        Me.Controls.Add(Me.LimitBox)
        Me.Controls.Add(Me.DescriptionLabel)
        Me.Name = StringTable.kn(-1842914394)
        Me.Size = New System.Drawing.Size(385, 310)
        Me.Tag = StringTable.kn(-1842914420)
        CType(Me.LimitBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
