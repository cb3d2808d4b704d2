<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DnsClassDialog
  Inherits OptionsDialogBase

  'Form overrides dispose to clean up the component list.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
    If disposing Then
      If Not (components Is Nothing) Then
        components.Dispose()
      End If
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
    Me.ClassCombo = New System.Windows.Forms.ComboBox
    Me.OptionsGroup.SuspendLayout()
    Me.SuspendLayout()
    '
    'OptionsGroup
    '
    Me.OptionsGroup.Controls.Add(Me.ClassCombo)
    Me.OptionsGroup.Size = New System.Drawing.Size(290, 67)
    '
    'OkButton
    '
    Me.OkButton.Location = New System.Drawing.Point(146, 85)
    '
    'CancelButton
    '
    Me.CancelButton.Location = New System.Drawing.Point(227, 85)
    '
    'NegateCheck
    '
    Me.NegateCheck.Location = New System.Drawing.Point(12, 91)
    Me.NegateCheck.Visible = False
    '
    'ClassCombo
    '
    Me.ClassCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
    Me.ClassCombo.FormattingEnabled = True
    Me.ClassCombo.Location = New System.Drawing.Point(18, 26)
    Me.ClassCombo.Name = "cmbAddOps"
    Me.ClassCombo.Size = New System.Drawing.Size(255, 21)
    Me.ClassCombo.TabIndex = 2
    '
    'DnsClassDialog
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.ClientSize = New System.Drawing.Size(314, 120)
    Me.Name = "ctlGetRootHints"
    Me.OptionsGroup.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents ClassCombo As System.Windows.Forms.ComboBox

End Class
