<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public NotInheritable Class QuestionPromptPanel
    Inherits OptionsDialogBase

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents ValueBox As System.Windows.Forms.TextBox
    Friend WithEvents PromptLabel As System.Windows.Forms.Label

    'Component overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not components Is Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PromptLabel = New System.Windows.Forms.Label
        Me.ValueBox = New System.Windows.Forms.TextBox
        Me.GetOptionsGroup().SuspendLayout()
        Me.SuspendLayout()
        '
        'OptionsGroup
        '
        Me.GetOptionsGroup().Controls.Add(Me.ValueBox)
        Me.GetOptionsGroup().Controls.Add(Me.PromptLabel)
        Me.GetOptionsGroup().Size = New System.Drawing.Size(459, 97)
        '
        'OkButton
        '
        Me.GetOkButton().Location = New System.Drawing.Point(315, 115)
        '
        'CancelButton
        '
        Me.GetCancelButton().Location = New System.Drawing.Point(396, 115)
        '
        'NegateCheck
        '
        Me.GetNegateCheck().Location = New System.Drawing.Point(12, 121)
        '
        'PromptLabel
        '
        Me.PromptLabel.AutoSize = True
        Me.PromptLabel.Location = New System.Drawing.Point(18, 34)
        Me.PromptLabel.Name = "Label1"
        Me.PromptLabel.Size = New System.Drawing.Size(39, 13)
        Me.PromptLabel.TabIndex = 0
        Me.PromptLabel.Text = "Label1"
        '
        'ValueBox
        '
        Me.ValueBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ValueBox.Location = New System.Drawing.Point(18, 50)
        Me.ValueBox.Name = "tbNotType"
        Me.ValueBox.Size = New System.Drawing.Size(423, 20)
        Me.ValueBox.TabIndex = 1
        '
        'QuestionPromptPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(483, 150)
        Me.Name = "QuestionPromptPanel"
        Me.GetOptionsGroup().ResumeLayout(False)
        Me.GetOptionsGroup().PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
