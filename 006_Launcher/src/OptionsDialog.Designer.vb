<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OptionsDialog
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
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842930572))
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842894254))
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842894403))
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842894427))
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842894443))
        Dim TreeNode6 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842894464))
        Dim TreeNode7 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842894350), New System.Windows.Forms.TreeNode() {TreeNode4, TreeNode5, TreeNode6})
        Dim TreeNode8 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842915592))
        Dim TreeNode9 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842922021))
        Dim TreeNode10 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842918217))
        Dim TreeNode11 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842916832))
        Dim TreeNode12 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842915381))
        Dim TreeNode13 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842916165))
        Dim TreeNode14 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842894363), New System.Windows.Forms.TreeNode() {TreeNode8, TreeNode9, TreeNode10, TreeNode11, TreeNode12, TreeNode13})
        Dim TreeNode15 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842894381))
        Dim TreeNode16 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842894400))
        Dim TreeNode17 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842920177))
        Dim TreeNode18 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842894548))
        Dim TreeNode19 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842894565))
        Dim TreeNode20 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842934531), New System.Windows.Forms.TreeNode() {TreeNode2, TreeNode3, TreeNode7, TreeNode14, TreeNode15, TreeNode16, TreeNode17, TreeNode18, TreeNode19})
        Dim TreeNode21 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842928820))
        Dim TreeNode22 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842926026))
        Dim TreeNode23 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842926496))
        Dim TreeNode24 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842917088))
        Dim TreeNode25 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842931423))
        Dim TreeNode26 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842923585))
        Dim TreeNode27 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842895756), New System.Windows.Forms.TreeNode() {TreeNode22, TreeNode23, TreeNode24, TreeNode25, TreeNode26})
        Dim TreeNode28 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(StringTable.GetString(-1842917857))
        Me.NavigationTree = New System.Windows.Forms.TreeView()
        Me.OkButton = New System.Windows.Forms.Button()
        Me.CancelDialogButton = New System.Windows.Forms.Button()
        Me.DetailsGroup = New System.Windows.Forms.GroupBox()
        Me.PagePanel = New System.Windows.Forms.Panel()
        Me.DetailsGroup.SuspendLayout()
        Me.SuspendLayout()
        '
        'NavigationTree
        '
        Me.NavigationTree.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.NavigationTree.HideSelection = False
        Me.NavigationTree.Location = New System.Drawing.Point(8, 12)
        Me.NavigationTree.Name = StringTable.GetString(-1842894585)
        TreeNode1.Name = StringTable.GetString(-1842894473)
        TreeNode1.Tag = StringTable.GetString(-1842928777)
        TreeNode1.Text = StringTable.GetString(-1842930572)
        TreeNode2.Name = StringTable.GetString(-1842894485)
        TreeNode2.Tag = StringTable.GetString(-1842928493)
        TreeNode2.Text = StringTable.GetString(-1842894254)
        TreeNode3.Name = StringTable.GetString(-1842894497)
        TreeNode3.Tag = StringTable.GetString(-1842919242)
        TreeNode3.Text = StringTable.GetString(-1842894403)
        TreeNode4.Name = StringTable.GetString(-1842894509)
        TreeNode4.Tag = StringTable.GetString(-1842917841)
        TreeNode4.Text = StringTable.GetString(-1842894427)
        TreeNode5.Name = StringTable.GetString(-1842894509)
        TreeNode5.Tag = StringTable.GetString(-1842926852)
        TreeNode5.Text = StringTable.GetString(-1842894443)
        TreeNode6.Name = StringTable.GetString(-1842894509)
        TreeNode6.Tag = StringTable.GetString(-1842930076)
        TreeNode6.Text = StringTable.GetString(-1842894464)
        TreeNode7.Name = StringTable.GetString(-1842894509)
        TreeNode7.Tag = StringTable.GetString(-1842895770)
        TreeNode7.Text = StringTable.GetString(-1842894350)
        TreeNode8.Name = StringTable.GetString(-1842894521)
        TreeNode8.Tag = StringTable.GetString(-1842915986)
        TreeNode8.Text = StringTable.GetString(-1842915592)
        TreeNode9.Name = StringTable.GetString(-1842894509)
        TreeNode9.Tag = StringTable.GetString(-1842920561)
        TreeNode9.Text = StringTable.GetString(-1842922021)
        TreeNode10.Name = StringTable.GetString(-1842894661)
        TreeNode10.Tag = StringTable.GetString(-1842916816)
        TreeNode10.Text = StringTable.GetString(-1842918217)
        TreeNode11.Name = StringTable.GetString(-1842894509)
        TreeNode11.Tag = StringTable.GetString(-1842917072)
        TreeNode11.Text = StringTable.GetString(-1842916832)
        TreeNode12.Name = StringTable.GetString(-1842894509)
        TreeNode12.Tag = StringTable.GetString(-1842915659)
        TreeNode12.Text = StringTable.GetString(-1842915381)
        TreeNode13.Name = StringTable.GetString(-1842894509)
        TreeNode13.Tag = StringTable.GetString(-1842914420)
        TreeNode13.Text = StringTable.GetString(-1842916165)
        TreeNode14.Name = StringTable.GetString(-1842894673)
        TreeNode14.Tag = StringTable.GetString(-1842895804)
        TreeNode14.Text = StringTable.GetString(-1842894363)
        TreeNode15.Name = StringTable.GetString(-1842894509)
        TreeNode15.Tag = StringTable.GetString(-1842930489)
        TreeNode15.Text = StringTable.GetString(-1842894381)
        TreeNode16.Name = StringTable.GetString(-1842894509)
        TreeNode16.Tag = StringTable.GetString(-1842925664)
        TreeNode16.Text = StringTable.GetString(-1842894400)
        TreeNode17.Name = StringTable.GetString(-1842894509)
        TreeNode17.Tag = StringTable.GetString(-1842918429)
        TreeNode17.Text = StringTable.GetString(-1842920177)
        TreeNode18.Name = StringTable.GetString(-1842894509)
        TreeNode18.Tag = StringTable.GetString(-1842920003)
        TreeNode18.Text = StringTable.GetString(-1842894548)
        TreeNode19.Name = StringTable.GetString(-1842894673)
        TreeNode19.Tag = StringTable.GetString(-1842919446)
        TreeNode19.Text = StringTable.GetString(-1842894565)
        TreeNode20.Name = StringTable.GetString(-1842894685)
        TreeNode20.Tag = StringTable.GetString(-1842895860)
        TreeNode20.Text = StringTable.GetString(-1842934531)
        TreeNode21.Name = StringTable.GetString(-1842894673)
        TreeNode21.Tag = StringTable.GetString(-1842927741)
        TreeNode21.Text = StringTable.GetString(-1842928820)
        TreeNode22.Name = StringTable.GetString(-1842894509)
        TreeNode22.Tag = StringTable.GetString(-1842926477)
        TreeNode22.Text = StringTable.GetString(-1842926026)
        TreeNode23.Name = StringTable.GetString(-1842894673)
        TreeNode23.Tag = StringTable.GetString(-1842925248)
        TreeNode23.Text = StringTable.GetString(-1842926496)
        TreeNode24.Name = StringTable.GetString(-1842894509)
        TreeNode24.Tag = StringTable.GetString(-1842917151)
        TreeNode24.Text = StringTable.GetString(-1842917088)
        TreeNode25.Name = StringTable.GetString(-1842894509)
        TreeNode25.Tag = StringTable.GetString(-1842931507)
        TreeNode25.Text = StringTable.GetString(-1842931423)
        TreeNode26.Name = StringTable.GetString(-1842894509)
        TreeNode26.Tag = StringTable.GetString(-1842923948)
        TreeNode26.Text = StringTable.GetString(-1842923585)
        TreeNode27.Name = StringTable.GetString(-1842894661)
        TreeNode27.Tag = StringTable.GetString(-1842895870)
        TreeNode27.Text = StringTable.GetString(-1842895756)
        TreeNode28.Name = StringTable.GetString(-1842894509)
        TreeNode28.Tag = StringTable.GetString(-1842917926)
        TreeNode28.Text = StringTable.GetString(-1842917857)
        Me.NavigationTree.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode20, TreeNode21, TreeNode27, TreeNode28})
        Me.NavigationTree.Size = New System.Drawing.Size(190, 405)
        Me.NavigationTree.TabIndex = 0
        '
        'OkButton
        '
        Me.OkButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkButton.Location = New System.Drawing.Point(460, 426)
        Me.OkButton.Name = StringTable.GetString(-1842909741)
        Me.OkButton.Size = New System.Drawing.Size(75, 23)
        Me.OkButton.TabIndex = 1
        Me.OkButton.Text = StringTable.GetString(-1842909753)
        Me.OkButton.UseVisualStyleBackColor = True
        '
        'CancelDialogButton
        '
        Me.CancelDialogButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CancelDialogButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelDialogButton.Location = New System.Drawing.Point(541, 426)
        Me.CancelDialogButton.Name = StringTable.GetString(-1842908408)
        Me.CancelDialogButton.Size = New System.Drawing.Size(75, 23)
        Me.CancelDialogButton.TabIndex = 2
        Me.CancelDialogButton.Text = StringTable.GetString(-1842908296)
        Me.CancelDialogButton.UseVisualStyleBackColor = True
        '
        'DetailsGroup
        '
        Me.DetailsGroup.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DetailsGroup.Controls.Add(Me.PagePanel)
        Me.DetailsGroup.Location = New System.Drawing.Point(205, 12)
        Me.DetailsGroup.Name = StringTable.GetString(-1842908307)
        Me.DetailsGroup.Size = New System.Drawing.Size(411, 405)
        Me.DetailsGroup.TabIndex = 3
        Me.DetailsGroup.TabStop = False
        Me.DetailsGroup.Text = StringTable.GetString(-1842908307)
        '
        'PagePanel
        '
        Me.PagePanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PagePanel.AutoScroll = True
        Me.PagePanel.Location = New System.Drawing.Point(13, 26)
        Me.PagePanel.Margin = New System.Windows.Forms.Padding(10)
        Me.PagePanel.Name = StringTable.GetString(-1842929758)
        Me.PagePanel.Size = New System.Drawing.Size(385, 366)
        Me.PagePanel.TabIndex = 0
        '
        'OptionsDialog
        '
        Me.AcceptButton = Me.OkButton
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelDialogButton
        Me.ClientSize = New System.Drawing.Size(624, 461)
        Me.Controls.Add(Me.DetailsGroup)
        Me.Controls.Add(Me.CancelDialogButton)
        Me.Controls.Add(Me.OkButton)
        Me.Controls.Add(Me.NavigationTree)
        Me.HelpButton = True
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(640, 444)
        Me.Name = StringTable.GetString(-1842894699)
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = StringTable.GetString(-1842897092)
        Me.DetailsGroup.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents NavigationTree As System.Windows.Forms.TreeView
    Friend WithEvents OkButton As System.Windows.Forms.Button
    Friend WithEvents CancelDialogButton As System.Windows.Forms.Button
    Friend WithEvents DetailsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents PagePanel As System.Windows.Forms.Panel
End Class
