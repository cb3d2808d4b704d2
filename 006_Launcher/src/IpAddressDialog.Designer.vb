<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class IpAddressDialog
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
        Me.PromptLabel = New System.Windows.Forms.Label
        Me.IpAddressInput = New WelviLix.SimpleDNS.ctlIP
        Me.OptionsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Location = New System.Drawing.Point(179, 102)
        '
        'CancelButton
        '
        Me.CancelButton.Location = New System.Drawing.Point(260, 102)
        '
        'OptionsGroup
        '
        Me.OptionsGroup.Controls.Add(Me.PromptLabel)
        Me.OptionsGroup.Controls.Add(Me.IpAddressInput)
        Me.OptionsGroup.Size = New System.Drawing.Size(323, 84)
        '
        'NegateCheck
        '
        Me.NegateCheck.Location = New System.Drawing.Point(12, 108)
        '
        'PromptLabel
        '
        Me.PromptLabel.AutoSize = True
        Me.PromptLabel.Location = New System.Drawing.Point(18, 23)
        Me.PromptLabel.Name = "Label1"
        Me.PromptLabel.Size = New System.Drawing.Size(39, 13)
        Me.PromptLabel.TabIndex = 0
        Me.PromptLabel.Text = "Label1"
        '
        'IpAddressInput
        '
        Me.IpAddressInput.AutoSize = True
        Me.IpAddressInput.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.IpAddressInput.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.IPv4
        Me.IpAddressInput.Location = New System.Drawing.Point(21, 39)
        Me.IpAddressInput.Name = "ipRange"
        Me.IpAddressInput.Size = New System.Drawing.Size(281, 22)
        Me.IpAddressInput.TabIndex = 1
        '
        'IpAddressDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(347, 137)
        Me.Name = "fmLimitItem"
        Me.OptionsGroup.ResumeLayout(False)
        Me.OptionsGroup.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PromptLabel As System.Windows.Forms.Label
    Friend WithEvents IpAddressInput As WelviLix.SimpleDNS.ctlIP
End Class
