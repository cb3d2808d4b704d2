<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DomainActionForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DomainActionForm))
        Me.TargetGroup = New System.Windows.Forms.GroupBox()
        Me.PortBox = New System.Windows.Forms.TextBox()
        Me.PortLabel = New System.Windows.Forms.Label()
        Me.DescriptionLabel = New System.Windows.Forms.Label()
        Me.DomainBox = New System.Windows.Forms.TextBox()
        Me.CertificateCombo = New System.Windows.Forms.ComboBox()
        Me.CertificateLabel = New System.Windows.Forms.Label()
        Me.DomainLabel = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.TargetGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'TargetGroup
        '
        Me.TargetGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TargetGroup.Controls.Add(Me.PortBox)
        Me.TargetGroup.Controls.Add(Me.PortLabel)
        Me.TargetGroup.Controls.Add(Me.DescriptionLabel)
        Me.TargetGroup.Controls.Add(Me.DomainBox)
        Me.TargetGroup.Controls.Add(Me.CertificateCombo)
        Me.TargetGroup.Controls.Add(Me.CertificateLabel)
        Me.TargetGroup.Controls.Add(Me.DomainLabel)
        Me.TargetGroup.Location = New System.Drawing.Point(12, 12)
        Me.TargetGroup.Name = "gbDomName"
        Me.TargetGroup.Size = New System.Drawing.Size(567, 206)
        Me.TargetGroup.TabIndex = 0
        Me.TargetGroup.TabStop = False
        Me.TargetGroup.Text = "HK"
        '
        'PortBox
        '
        Me.PortBox.Location = New System.Drawing.Point(126, 126)
        Me.PortBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.PortBox.Name = "tbHKID"
        Me.PortBox.ReadOnly = True
        Me.PortBox.Size = New System.Drawing.Size(67, 20)
        Me.PortBox.TabIndex = 6
        Me.PortBox.TabStop = False
        '
        'PortLabel
        '
        Me.PortLabel.AutoSize = True
        Me.PortLabel.Location = New System.Drawing.Point(16, 129)
        Me.PortLabel.Name = "Label1"
        Me.PortLabel.Size = New System.Drawing.Size(67, 13)
        Me.PortLabel.TabIndex = 5
        Me.PortLabel.Text = "HK ID"
        '
        'DescriptionLabel
        '
        Me.DescriptionLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DescriptionLabel.Location = New System.Drawing.Point(16, 31)
        Me.DescriptionLabel.Name = "Label20"
        Me.DescriptionLabel.Size = New System.Drawing.Size(534, 45)
        Me.DescriptionLabel.TabIndex = 4
        Me.DescriptionLabel.Text = resources.GetString("Label20.Text")
        '
        'DomainBox
        '
        Me.DomainBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DomainBox.Location = New System.Drawing.Point(126, 90)
        Me.DomainBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.DomainBox.Name = "TextBox1"
        Me.DomainBox.ReadOnly = True
        Me.DomainBox.Size = New System.Drawing.Size(424, 20)
        Me.DomainBox.TabIndex = 3
        Me.DomainBox.TabStop = False
        '
        'CertificateCombo
        '
        Me.CertificateCombo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CertificateCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CertificateCombo.FormattingEnabled = True
        Me.CertificateCombo.Location = New System.Drawing.Point(126, 162)
        Me.CertificateCombo.Name = "cbProtocol"
        Me.CertificateCombo.Size = New System.Drawing.Size(424, 21)
        Me.CertificateCombo.TabIndex = 2
        '
        'CertificateLabel
        '
        Me.CertificateLabel.AutoSize = True
        Me.CertificateLabel.Location = New System.Drawing.Point(16, 165)
        Me.CertificateLabel.Name = "Label3"
        Me.CertificateLabel.Size = New System.Drawing.Size(104, 13)
        Me.CertificateLabel.TabIndex = 1
        Me.CertificateLabel.Text = "Hosting Company"
        '
        'DomainLabel
        '
        Me.DomainLabel.AutoSize = True
        Me.DomainLabel.Location = New System.Drawing.Point(16, 93)
        Me.DomainLabel.Name = "Label2"
        Me.DomainLabel.Size = New System.Drawing.Size(61, 13)
        Me.DomainLabel.TabIndex = 0
        Me.DomainLabel.Text = "Domain ID"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(504, 224)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "&Cancel"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.Location = New System.Drawing.Point(423, 224)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 3
        Me.btnOK.Text = "&Add"
        '
        'DomainActionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(591, 259)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.TargetGroup)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "HK"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "HK"
        Me.TargetGroup.ResumeLayout(False)
        Me.TargetGroup.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TargetGroup As System.Windows.Forms.GroupBox
    Private WithEvents btnCancel As System.Windows.Forms.Button
    Private WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents DescriptionLabel As System.Windows.Forms.Label
    Friend WithEvents DomainBox As System.Windows.Forms.TextBox
    Friend WithEvents CertificateCombo As System.Windows.Forms.ComboBox
    Friend WithEvents CertificateLabel As System.Windows.Forms.Label
    Friend WithEvents DomainLabel As System.Windows.Forms.Label
    Friend WithEvents PortBox As System.Windows.Forms.TextBox
    Friend WithEvents PortLabel As System.Windows.Forms.Label
End Class
