<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial NotInheritable Class SettingsForm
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
        Me.CloseButton = New System.Windows.Forms.Button()
        Me.AutoUpdateCheckBox = New System.Windows.Forms.CheckBox()
        Me.InfoGroup = New System.Windows.Forms.GroupBox()
        Me.VersionLabel = New System.Windows.Forms.Label()
        Me.HomepageLink = New System.Windows.Forms.LinkLabel()
        Me.InfoGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'CloseButton
        '
        Me.CloseButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CloseButton.Location = New System.Drawing.Point(344, 136)
        Me.CloseButton.Name = "btnOK"
        Me.CloseButton.Size = New System.Drawing.Size(75, 23)
        Me.CloseButton.TabIndex = 1
        Me.CloseButton.Text = "OK"
        Me.CloseButton.UseVisualStyleBackColor = True
        '
        'AutoUpdateCheckBox
        '
        Me.AutoUpdateCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.AutoUpdateCheckBox.AutoSize = True
        Me.AutoUpdateCheckBox.Location = New System.Drawing.Point(12, 140)
        Me.AutoUpdateCheckBox.Name = "CheckBox"
        Me.AutoUpdateCheckBox.Size = New System.Drawing.Size(217, 17)
        Me.AutoUpdateCheckBox.TabIndex = 3
        Me.AutoUpdateCheckBox.Text = "&Show on startup in future versions"
        Me.AutoUpdateCheckBox.UseVisualStyleBackColor = True
        '
        'InfoGroup
        '
        Me.InfoGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.InfoGroup.Controls.Add(Me.HomepageLink)
        Me.InfoGroup.Controls.Add(Me.VersionLabel)
        Me.InfoGroup.Location = New System.Drawing.Point(12, 12)
        Me.InfoGroup.Name = "groupBox"
        Me.InfoGroup.Size = New System.Drawing.Size(407, 118)
        Me.InfoGroup.TabIndex = 5
        Me.InfoGroup.TabStop = False
        Me.InfoGroup.Text = "New Version"
        '
        'VersionLabel
        '
        Me.VersionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.VersionLabel.Location = New System.Drawing.Point(6, 39)
        Me.VersionLabel.Name = "Label1"
        Me.VersionLabel.Size = New System.Drawing.Size(395, 23)
        Me.VersionLabel.TabIndex = 0
        Me.VersionLabel.Text = "An updated version of Simple DNS PRO is available."
        Me.VersionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'HomepageLink
        '
        Me.HomepageLink.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.HomepageLink.Location = New System.Drawing.Point(9, 67)
        Me.HomepageLink.Name = "linkLabel"
        Me.HomepageLink.Size = New System.Drawing.Size(392, 23)
        Me.HomepageLink.TabIndex = 1
        Me.HomepageLink.TabStop = True
        Me.HomepageLink.Text = "Click here to continue"
        Me.HomepageLink.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SettingsForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(431, 171)
        Me.Controls.Add(Me.InfoGroup)
        Me.Controls.Add(Me.AutoUpdateCheckBox)
        Me.Controls.Add(Me.CloseButton)
        Me.MinimumSize = New System.Drawing.Size(200, 150)
        Me.Name = "frmCheckBoxDlg"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Simple DNS PRO"
        Me.InfoGroup.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents CloseButton As System.Windows.Forms.Button
    Friend WithEvents AutoUpdateCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents InfoGroup As System.Windows.Forms.GroupBox
    Friend WithEvents HomepageLink As System.Windows.Forms.LinkLabel
    Friend WithEvents VersionLabel As System.Windows.Forms.Label
End Class
