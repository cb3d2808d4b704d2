<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DomainEditForm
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
        Me.OkButton = New System.Windows.Forms.Button
        Me.CancelButton = New System.Windows.Forms.Button
        Me.DomainGroup = New System.Windows.Forms.GroupBox
        Me.HintLabel = New System.Windows.Forms.Label
        Me.DomainBox = New WelviLix.SimpleDNS.TextBoxDomain
        Me.DomainGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(188, 118)
        Me.OkButton.Name = "btnOk"
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = "OK"
        '
        'CancelButton
        '
        Me.CancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelButton.Location = New System.Drawing.Point(269, 118)
        Me.CancelButton.Name = "btnCancel"
        Me.CancelButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelButton.TabIndex = 2
        Me.CancelButton.Text = "Cancel"
        '
        'DomainGroup
        '
        Me.DomainGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DomainGroup.Controls.Add(Me.DomainBox)
        Me.DomainGroup.Controls.Add(Me.HintLabel)
        Me.DomainGroup.Location = New System.Drawing.Point(12, 12)
        Me.DomainGroup.Name = "GroupBox2"
        Me.DomainGroup.Padding = New System.Windows.Forms.Padding(15)
        Me.DomainGroup.Size = New System.Drawing.Size(332, 100)
        Me.DomainGroup.TabIndex = 0
        Me.DomainGroup.TabStop = False
        Me.DomainGroup.Text = "Enter Start of Authority name"
        '
        'HintLabel
        '
        Me.HintLabel.AutoSize = True
        Me.HintLabel.Location = New System.Drawing.Point(15, 66)
        Me.HintLabel.Name = "lblEntType"
        Me.HintLabel.Size = New System.Drawing.Size(257, 13)
        Me.HintLabel.TabIndex = 1
        Me.HintLabel.Text = "Example: for zone넝ample.com. enter example.com."
        '
        'DomainBox
        '
        Me.DomainBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DomainBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.DomainBox.Location = New System.Drawing.Point(18, 31)
        Me.DomainBox.MaxLength = 255
        Me.DomainBox.Name = "txtName"
        Me.DomainBox.Size = New System.Drawing.Size(296, 20)
        Me.DomainBox.TabIndex = 2
        Me.DomainBox.WildcardIsValid = True
        '
        'DomainEditForm
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        MyBase.CancelButton = Me.CancelButton
        Me.ClientSize = New System.Drawing.Size(356, 153)
        Me.Controls.Add(Me.DomainGroup)
        Me.Controls.Add(Me.CancelButton)
        Me.Controls.Add(Me.OkButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "NewZoneSOA"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Enter Start of Authority name"
        Me.DomainGroup.ResumeLayout(False)
        Me.DomainGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend Shadows WithEvents CancelButton As System.Windows.Forms.Button
    Friend WithEvents DomainGroup As System.Windows.Forms.GroupBox
    Friend WithEvents HintLabel As System.Windows.Forms.Label
    Friend WithEvents DomainBox As WelviLix.SimpleDNS.TextBoxDomain
End Class
