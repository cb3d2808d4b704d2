<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ServiceRecordEditor
    Inherits RecordEditorBase

    'Control overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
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
        Me.LayoutPanel = New System.Windows.Forms.TableLayoutPanel
        Me.OrderBox = New WelviLix.SimpleDNS.TextBoxInt
        Me.PreferenceBox = New WelviLix.SimpleDNS.TextBoxInt
        Me.FlagsBox = New System.Windows.Forms.TextBox
        Me.ServicesBox = New System.Windows.Forms.TextBox
        Me.RegexpBox = New System.Windows.Forms.TextBox
        Me.ReplacementBox = New WelviLix.SimpleDNS.TextBoxDomain
        Dim Label1 As System.Windows.Forms.Label
        Dim Label2 As System.Windows.Forms.Label
        Dim Label3 As System.Windows.Forms.Label
        Dim Label4 As System.Windows.Forms.Label
        Dim Label5 As System.Windows.Forms.Label
        Dim Label6 As System.Windows.Forms.Label
        Label1 = New System.Windows.Forms.Label
        Label2 = New System.Windows.Forms.Label
        Label3 = New System.Windows.Forms.Label
        Label4 = New System.Windows.Forms.Label
        Label5 = New System.Windows.Forms.Label
        Label6 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.LayoutPanel.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.LayoutPanel)
        Me.GroupBox1.Size = New System.Drawing.Size(385, 255)
        '
        'Label1
        '
        Label1.AutoSize = True
        Label1.Location = New System.Drawing.Point(13, 10)
        Label1.Name = "Label1"
        Label1.Size = New System.Drawing.Size(36, 13)
        Label1.TabIndex = 0
        Label1.Text = "Order:"
        '
        'Label2
        '
        Label2.AutoSize = True
        Label2.Location = New System.Drawing.Point(114, 10)
        Label2.Name = "Label2"
        Label2.Size = New System.Drawing.Size(62, 13)
        Label2.TabIndex = 1
        Label2.Text = "Preference:"
        '
        'Label3
        '
        Label3.AutoSize = True
        Me.LayoutPanel.SetColumnSpan(Label3, 2)
        Label3.Location = New System.Drawing.Point(13, 59)
        Label3.Name = "Label3"
        Label3.Size = New System.Drawing.Size(35, 13)
        Label3.TabIndex = 4
        Label3.Text = "Flags:"
        '
        'Label4
        '
        Label4.AutoSize = True
        Me.LayoutPanel.SetColumnSpan(Label4, 2)
        Label4.Location = New System.Drawing.Point(13, 108)
        Label4.Name = "Label4"
        Label4.Size = New System.Drawing.Size(51, 13)
        Label4.TabIndex = 6
        Label4.Text = "Services:"
        '
        'Label5
        '
        Label5.AutoSize = True
        Me.LayoutPanel.SetColumnSpan(Label5, 2)
        Label5.Location = New System.Drawing.Point(13, 157)
        Label5.Name = "Label5"
        Label5.Size = New System.Drawing.Size(100, 13)
        Label5.TabIndex = 8
        Label5.Text = "Regular Expression:"
        '
        'Label6
        '
        Label6.AutoSize = True
        Me.LayoutPanel.SetColumnSpan(Label6, 2)
        Label6.Location = New System.Drawing.Point(13, 206)
        Label6.Name = "Label6"
        Label6.Size = New System.Drawing.Size(112, 13)
        Label6.TabIndex = 10
        Label6.Text = "Replacement Domain:"
        '
        'LayoutPanel
        '
        Me.LayoutPanel.AutoSize = True
        Me.LayoutPanel.ColumnCount = 2
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle)
        Me.LayoutPanel.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.LayoutPanel.Controls.Add(Label1, 0, 0)
        Me.LayoutPanel.Controls.Add(Label2, 1, 0)
        Me.LayoutPanel.Controls.Add(Me.OrderBox, 0, 1)
        Me.LayoutPanel.Controls.Add(Me.PreferenceBox, 1, 1)
        Me.LayoutPanel.Controls.Add(Label3, 0, 2)
        Me.LayoutPanel.Controls.Add(Me.FlagsBox, 0, 3)
        Me.LayoutPanel.Controls.Add(Label4, 0, 4)
        Me.LayoutPanel.Controls.Add(Me.ServicesBox, 0, 5)
        Me.LayoutPanel.Controls.Add(Label5, 0, 6)
        Me.LayoutPanel.Controls.Add(Me.RegexpBox, 0, 7)
        Me.LayoutPanel.Controls.Add(Label6, 0, 8)
        Me.LayoutPanel.Controls.Add(Me.ReplacementBox, 0, 9)
        Me.LayoutPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.LayoutPanel.Location = New System.Drawing.Point(0, 0)
        Me.LayoutPanel.Name = "TableLayoutPanel1"
        Me.LayoutPanel.Padding = New System.Windows.Forms.Padding(10)
        Me.LayoutPanel.RowCount = 10
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.RowStyles.Add(New System.Windows.Forms.RowStyle)
        Me.LayoutPanel.Size = New System.Drawing.Size(385, 255)
        Me.LayoutPanel.TabIndex = 0
        '
        'OrderBox
        '
        Me.OrderBox.Location = New System.Drawing.Point(13, 26)
        Me.OrderBox.Margin = New System.Windows.Forms.Padding(3, 3, 33, 13)
        Me.OrderBox.MaxLength = 5
        Me.OrderBox.Name = "numOrder"
        Me.OrderBox.Size = New System.Drawing.Size(65, 20)
        Me.OrderBox.TabIndex = 2
        '
        'PreferenceBox
        '
        Me.PreferenceBox.Location = New System.Drawing.Point(114, 26)
        Me.PreferenceBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.PreferenceBox.MaxLength = 5
        Me.PreferenceBox.Name = "numPref"
        Me.PreferenceBox.Size = New System.Drawing.Size(65, 20)
        Me.PreferenceBox.TabIndex = 3
        '
        'FlagsBox
        '
        Me.FlagsBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LayoutPanel.SetColumnSpan(Me.FlagsBox, 2)
        Me.FlagsBox.Location = New System.Drawing.Point(13, 75)
        Me.FlagsBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.FlagsBox.MaxLength = 255
        Me.FlagsBox.Name = "ivcSvcs"
        Me.FlagsBox.Size = New System.Drawing.Size(359, 20)
        Me.FlagsBox.TabIndex = 5
        '
        'ServicesBox
        '
        Me.ServicesBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LayoutPanel.SetColumnSpan(Me.ServicesBox, 2)
        Me.ServicesBox.Location = New System.Drawing.Point(13, 124)
        Me.ServicesBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.ServicesBox.MaxLength = 255
        Me.ServicesBox.Name = "ivcRegex"
        Me.ServicesBox.Size = New System.Drawing.Size(359, 20)
        Me.ServicesBox.TabIndex = 7
        '
        'RegexpBox
        '
        Me.RegexpBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LayoutPanel.SetColumnSpan(Me.RegexpBox, 2)
        Me.RegexpBox.Location = New System.Drawing.Point(13, 173)
        Me.RegexpBox.Margin = New System.Windows.Forms.Padding(3, 3, 3, 13)
        Me.RegexpBox.MaxLength = 255
        Me.RegexpBox.Name = "ivcReplace"
        Me.RegexpBox.Size = New System.Drawing.Size(359, 20)
        Me.RegexpBox.TabIndex = 9
        '
        'ReplacementBox
        '
        Me.ReplacementBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ReplacementBox.CharacterCasing = System.Windows.Forms.CharacterCasing.Lower
        Me.LayoutPanel.SetColumnSpan(Me.ReplacementBox, 2)
        Me.ReplacementBox.Email = False
        Me.ReplacementBox.Location = New System.Drawing.Point(13, 222)
        Me.ReplacementBox.MaxLength = 255
        Me.ReplacementBox.Name = "ivcKey"
        Me.ReplacementBox.Size = New System.Drawing.Size(359, 20)
        Me.ReplacementBox.TabIndex = 11
        '
        'ServiceRecordEditor
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(419, 480)
        Me.Name = "EditCtl"
        Me.Text = "NAPTR Record"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.LayoutPanel.ResumeLayout(False)
        Me.LayoutPanel.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LayoutPanel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OrderBox As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents PreferenceBox As WelviLix.SimpleDNS.TextBoxInt
    Friend WithEvents FlagsBox As System.Windows.Forms.TextBox
    Friend WithEvents ServicesBox As System.Windows.Forms.TextBox
    Friend WithEvents RegexpBox As System.Windows.Forms.TextBox
    Friend WithEvents ReplacementBox As WelviLix.SimpleDNS.TextBoxDomain
End Class
