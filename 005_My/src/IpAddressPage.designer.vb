<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend NotInheritable Class IpAddressPage
    Inherits RecordEditorBase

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

    Friend WithEvents LayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PromptLabel As System.Windows.Forms.Label
    Friend WithEvents IPAddressInput As WelviLix.SimpleDNS.ctlIP

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.PromptLabel = New System.Windows.Forms.Label()
        Me.IPAddressInput = New WelviLix.SimpleDNS.ctlIP()
        Me.GroupBox1.SuspendLayout()
        Me.LayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LayoutPanel)
        Me.GroupBox1.Size = New System.Drawing.Size(385, 61)
        '
        'LayoutPanel
        '
        Me.LayoutPanel.AutoSize = True
        Me.LayoutPanel.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.LayoutPanel.ColumnCount = 1
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPanel.Controls.Add(Me.PromptLabel, 0, 0)
        Me.LayoutPanel.Controls.Add(Me.IPAddressInput, 0, 1)
        Me.LayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.LayoutPanel.Name = "TableLayoutPanel1"
        Me.LayoutPanel.Padding = New System.Windows.Forms.Padding(10)
        Me.LayoutPanel.RowCount = 2
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPanel.Size = New System.Drawing.Size(385, 61)
        Me.LayoutPanel.TabIndex = 0
        '
        'PromptLabel
        '
        Me.PromptLabel.AutoSize = True
        Me.PromptLabel.Location = New System.Drawing.Point(13, 10)
        Me.PromptLabel.Name = "Label1"
        Me.PromptLabel.Size = New System.Drawing.Size(95, 13)
        Me.PromptLabel.TabIndex = 0
        Me.PromptLabel.Text = "IP address of host:"
        '
        'IPAddressInput
        '
        Me.IPAddressInput.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.IPAddressInput.AutoSize = True
        Me.IPAddressInput.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.IPAddressInput.IPVersion = WelviLix.SimpleDNS.IPVersionEnum.Any
        Me.IPAddressInput.Location = New System.Drawing.Point(13, 26)
        Me.IPAddressInput.Name = "IP"
        Me.IPAddressInput.Size = New System.Drawing.Size(281, 22)
        Me.IPAddressInput.TabIndex = 1
        '
        'IpAddressPage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(419, 286)
        Me.Name = "uiHosts"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.LayoutPanel.ResumeLayout(False)
        Me.LayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
