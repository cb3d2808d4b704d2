Partial Class TimedTipForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TipLabel = New System.Windows.Forms.Label()
        Me.HideTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'TipLabel
        '
        Me.TipLabel.AutoSize = True
        Me.TipLabel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TipLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TipLabel.Location = New System.Drawing.Point(0, 0)
        Me.TipLabel.Name = StringTable.kn(-1842888190)
        Me.TipLabel.Padding = New System.Windows.Forms.Padding(5)
        Me.TipLabel.Size = New System.Drawing.Size(28, 25)
        Me.TipLabel.TabIndex = 7
        Me.TipLabel.Text = StringTable.kn(-1842935909)
        '
        'TimedTipForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(527, 307)
        Me.Controls.Add(Me.TipLabel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Name = StringTable.kn(-1842888077)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = StringTable.kn(-1842888096)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TipLabel As System.Windows.Forms.Label
    Friend WithEvents HideTimer As System.Windows.Forms.Timer
End Class
