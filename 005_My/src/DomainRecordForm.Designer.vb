<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DomainRecordForm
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.DomainLabel = New System.Windows.Forms.Label()
        Me.DomainBox = New WelviLix.SimpleDNS.TextBoxDomain()
        Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel()
        Me.TypeLabel = New System.Windows.Forms.Label()
        Me.TypeCombo = New System.Windows.Forms.ComboBox()
        Me.GroupBox1.SuspendLayout()
        Me.LayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LayoutPanel)
        Me.GroupBox1.Size = New System.Drawing.Size(385, 110)
        '
        'DomainLabel
        '
        Me.DomainLabel.Anchor = System.Windows.Forms.AnchorStyles.Left
        Me.DomainLabel.AutoSize = True
        Me.DomainLabel.Location = New System.Drawing.Point(13, 60)
        Me.DomainLabel.Margin = New System.Windows.Forms.Padding(3, 10, 3, 0)
        Me.DomainLabel.Name = "Label1"
        Me.DomainLabel.Size = New System.Drawing.Size(115, 13)
        Me.DomainLabel.TabIndex = 2
        Me.DomainLabel.Text = "Mail Server Content:"
        '
        'DomainBox
        '
        Me.DomainBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DomainBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.DomainBox.Location = New System.Drawing.Point(13, 76)
        Me.DomainBox.MaxLength = 255
        Me.DomainBox.Name = "TextBoxDomain1"
        Me.DomainBox.Size = New System.Drawing.Size(359, 20)
        Me.DomainBox.TabIndex = 3
        '
        'LayoutPanel
        '
        Me.LayoutPanel.AutoSize = True
        Me.LayoutPanel.ColumnCount = 1
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPanel.Controls.Add(Me.DomainBox, 0, 3)
        Me.LayoutPanel.Controls.Add(Me.DomainLabel, 0, 2)
        Me.LayoutPanel.Controls.Add(Me.TypeLabel, 0, 0)
        Me.LayoutPanel.Controls.Add(Me.TypeCombo, 0, 1)
        Me.LayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.LayoutPanel.Name = "TableLayoutPanel1"
        Me.LayoutPanel.Padding = New System.Windows.Forms.Padding(10)
        Me.LayoutPanel.RowCount = 4
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.LayoutPanel.Size = New System.Drawing.Size(385, 109)
        Me.LayoutPanel.TabIndex = 3
        '
        'TypeLabel
        '
        Me.TypeLabel.AutoSize = True
        Me.TypeLabel.Location = New System.Drawing.Point(13, 10)
        Me.TypeLabel.Name = "Label2"
        Me.TypeLabel.Size = New System.Drawing.Size(103, 13)
        Me.TypeLabel.TabIndex = 0
        Me.TypeLabel.Text = "Record type:"
        '
        'TypeCombo
        '
        Me.TypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeCombo.FormattingEnabled = True
        Me.TypeCombo.Location = New System.Drawing.Point(13, 26)
        Me.TypeCombo.Name = "ComboType"
        Me.TypeCombo.Size = New System.Drawing.Size(86, 21)
        Me.TypeCombo.TabIndex = 1
        '
        'DomainRecordForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(419, 335)
        Me.Name = "MailServer"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.LayoutPanel.ResumeLayout(False)
        Me.LayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DomainLabel As System.Windows.Forms.Label
    Friend WithEvents DomainBox As WelviLix.SimpleDNS.TextBoxDomain
    Friend WithEvents LayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TypeLabel As System.Windows.Forms.Label
    Friend WithEvents TypeCombo As System.Windows.Forms.ComboBox
End Class
