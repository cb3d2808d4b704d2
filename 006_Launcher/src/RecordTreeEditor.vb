' Hosts an editable tree of DNS rules in which group nodes hold a DnsRules.CompositeRule and leaf
' nodes hold any other rule, with each node's Tag carrying its rule object. BindData stores the
' form and zone id, builds the tree through AddNodes, and then BuildMenus fills AddMenu from
' RecordKind values and from the plugins the form lists. NewMenuItemClick turns a menu tag into a
' new rule and places it in the tree, and the edit, toggle, remove, move and drag handlers
' rearrange or change nodes. ExtractRoot walks the tree back into rule objects. BindData must run
' first, because the menus and node texts read the stored form and zone id.
Imports WelviLix.SimpleDNS

Public NotInheritable Class RecordTreeEditor
    Inherits UserControl

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' The form used for display names and plugin lookups. It is set in BindData and read by every
    ''' node text and menu build.
    ''' </summary>
    Private m_theapp As PluginListForm
    ''' <summary>
    ''' Plugin entries whose Id equals this value are skipped in every plugin menu, so the zone
    ''' never lists itself.
    ''' </summary>
    Private m_ThisZoneId As Guid
    ''' <summary>
    ''' Set when a drag starts and read by the drag-over and drop handlers to check and move the
    ''' node.
    ''' </summary>
    Private m_DraggedItem As TreeNode

    Private Sub RecordTreeEditor_EnabledChanged(sender As Object, e As EventArgs) Handles Me.EnabledChanged
        ' Greys the tree background while the control is disabled, because the TreeView's own
        ' colour does not follow Enabled here.
        RecordTree.BackColor = If(Me.Enabled, SystemColors.Window, SystemColors.Control)
    End Sub

    ''' <summary>
    ''' Reloads the UI from the specified items
    ''' </summary>
    ''' <param name="theItems">The item collection</param>
    ''' <param name="theApp">The app</param>
    Friend Sub BindData(theItems As DnsRules.CompositeRule, theapp As PluginListForm, zoneid As Guid)
        m_theapp = theapp
        m_ThisZoneId = zoneid
        ' With no rules, an empty group still becomes the root, so Nodes(0) exists for the
        ' selection below and for ExtractRoot.
        If theItems Is Nothing Then theItems = New DnsRules.CompositeRule
        AddNodes(theItems, RecordTree.Nodes)
        ' Selecting the root raises AfterSelect, which sets the initial enabled state of the
        ' buttons.
        RecordTree.SelectedNode = RecordTree.Nodes.Item(0)

        BuildMenus()
    End Sub

    ''' <summary>
    ''' Adds one group node with image 0, then recurses into child groups and adds other rules as
    ''' leaves with image 1. The recursion rebuilds the nesting of the rule objects as nesting of
    ''' nodes.
    ''' </summary>
    Friend Sub AddNodes(theBaseItem As DnsRules.CompositeRule, theNodes As TreeNodeCollection)
        Dim aNode As New TreeNode(theBaseItem.AsStringUsingNames(m_theapp), 0, 0)
        aNode.Tag = theBaseItem
        theNodes.Add(aNode)
        For Each aResp As DnsRules.RuleBase In theBaseItem.SubRules
            ' Kind all marks a group, and the cast relies on such rules being CompositeRule
            ' instances.
            If aResp.Kind = RecordKind.all Then
                AddNodes(DirectCast(aResp, DnsRules.CompositeRule), aNode.Nodes)
            Else
                Dim bNode As New TreeNode(aResp.AsStringUsingNames(m_theapp), 1, 1)
                bNode.Tag = aResp
                aNode.Nodes.Add(bNode)
            End If
        Next

        ' Expanding after the children are added shows every level open when loading finishes.
        aNode.Expand()

    End Sub

    ''' <summary>
    ''' Builds the context menu, based on things we know and the supplied data
    ''' </summary>
    Friend Sub BuildMenus()
        Dim addItem As ToolStripMenuItem

        'Add Items
        addItem = AddMenuItem(AddMenu.Items, "Add") : With addItem
            ' A kind whose RuleEditing.HasPrompt is true gets a "..." label and opens a dialog
            ' when clicked.
            AddMenuItem(.DropDownItems, "Question", RecordKind.sourceIP)
            AddMenuItem(.DropDownItems, "Query", RecordKind.sourceIPv4)
            AddMenuItem(.DropDownItems, "Action", RecordKind.sourceIPv6)
            AddMenuItem(.DropDownItems, "List", RecordKind.destIP)
            ' This group entry only holds child items, so it is built with kind 0 and does nothing
            ' on its own click.
            Dim subItem = AddMenuItem(.DropDownItems, "Group")
            AddActionsToMenu(subItem, RecordKind.plugIn)
        End With
        addItem = AddMenuItem(AddMenu.Items, "Insert Above") : With addItem
            AddMenuItem(.DropDownItems, "Question", RecordKind.domain)
            AddMenuItem(.DropDownItems, "Query", RecordKind.DomainList)
            Dim subItem = AddMenuItem(.DropDownItems, "Group")
            AddActionsToMenu(subItem, RecordKind.plugIn_domain)
        End With

        addItem = AddMenuItem(AddMenu.Items, "Insert Below") : With addItem
            For Each rt In {
                     DNSRecType.A, DNSRecType.AAAA, DNSRecType.AFSDB, DNSRecType.CAA,
                     DNSRecType.CERT, DNSRecType.CNAME, DNSRecType.DHCID, DNSRecType.DNAME, DNSRecType.DNSKEY,
                     DNSRecType.DS, DNSRecType.HINFO, DNSRecType.HTTPS, DNSRecType.LOC, DNSRecType.MX,
                     DNSRecType.NAPTR, DNSRecType.NS, DNSRecType.NSEC, DNSRecType.NSEC3, DNSRecType.NSEC3PARAM,
                     DNSRecType.PTR, DNSRecType.RP, DNSRecType.RRSIG, DNSRecType.SOA, DNSRecType.SRV,
                     DNSRecType.TLSA, DNSRecType.TXT, DNSRecType.ANY}
                ' The record type travels as the integer Value and no prompt is shown, so a click
                ' inserts the rule at once. For example, choosing MX sets RecordType back from
                ' that integer.
                AddMenuItem(.DropDownItems, ModuleDNSRecTypes.Name(rt) & " = " & ModuleDNSRecTypes.LongName(rt), RecordKind.recType, Nothing, CInt(rt), False)
            Next
        End With
        addItem = AddMenuItem(AddMenu.Items, "Answer") : With addItem
            AddMenuItem(.DropDownItems, "Question", RecordKind.sourceIP_answer)
            AddMenuItem(.DropDownItems, "Query", RecordKind.answerIPv4)
            AddMenuItem(.DropDownItems, "Action", RecordKind.answerIPv6)
            AddMenuItem(.DropDownItems, "List", RecordKind.destIP_answer)
            Dim subItem = AddMenuItem(.DropDownItems, "Group")
            AddActionsToMenu(subItem, RecordKind.plugIn_answer)
        End With
        AddMenuItem(AddMenu.Items, "Change to Raw DNS Answer", RecordKind.additionalHasIP)
        addItem = AddMenuItem(AddMenu.Items, "Change to")
        AddMenuItem(addItem.DropDownItems, "Question", RecordKind.sourceIP_additional)
        AddMenuItem(addItem.DropDownItems, "Query", RecordKind.destIP_additional)
        Dim subItem2 = AddMenuItem(addItem.DropDownItems, "Group")
        AddActionsToMenu(subItem2, RecordKind.plugIn_additional)

        AddMenuItem(AddMenu.Items, "Question", RecordKind.IsTCP_answer)
        AddMenuItem(AddMenu.Items, "Query", RecordKind.IsTCP)
        AddMenuItem(AddMenu.Items, "SetValue", RecordKind.IsEDNS)
        AddMenuItem(AddMenu.Items, "Other", RecordKind.TimePeriod)
        Dim cqList = AddMenuItem(AddMenu.Items, "CustomQuestion")
        ' Lists each other plugin that FindPlugin resolves and that has at least one question, as
        ' a submenu of its questions.
        For Each aref As PluginSettings In m_theapp.PluginList.Items
            If aref.Id = m_ThisZoneId Then Continue For
            Dim cq = m_theapp.FindPlugin(aref.Info)
            If cq IsNot Nothing AndAlso cq.Questions.Count <> 0 Then
                Dim subItem = AddMenuItem(cqList.DropDownItems, aref.DisplayName)
                ' The question's position is stored as Value and becomes QuestionId. A dialog
                ' opens only when the question has a ValuePrompt.
                For idx = 0 To cq.Questions.Count - 1
                    AddMenuItem(subItem.DropDownItems, cq.Questions(idx).Question, RecordKind.plugInQuestion, aref.Id, idx, Not String.IsNullOrEmpty(cq.Questions(idx).ValuePrompt))
                Next
            End If
        Next
        ' Stays disabled when no plugin offers questions, so the user does not open an empty
        ' submenu.
        If cqList.DropDownItems.Count = 0 Then cqList.Enabled = False

        addItem = AddMenuItem(AddMenu.Items, "Change to")
        ' These four entries all create a group, and Value 1 to 4 is later passed to SetMode to
        ' choose the group's mode.
        AddMenuItem(addItem.DropDownItems, "Question", RecordKind.all, Nothing, 1, False)
        AddMenuItem(addItem.DropDownItems, "Query", RecordKind.all, Nothing, 2, False)
        AddMenuItem(addItem.DropDownItems, "Setvalue", RecordKind.all, Nothing, 3, False)
        AddMenuItem(addItem.DropDownItems, "Customquestion", RecordKind.all, Nothing, 4, False)

    End Sub

    ''' <summary>
    ''' Fills a submenu with the plugins that suit the given kind. For plugIn_domain the plugin must
    ''' list domain names, and for any other kind it must list IP addresses. A plugin that lists
    ''' only IP addresses therefore appears under the groups built with plugIn, plugIn_answer and
    ''' plugIn_additional, but not under plugIn_domain.
    ''' </summary>
    Private Sub AddActionsToMenu(theMenu As ToolStripMenuItem, theAction As RecordKind)
        For Each aref As PluginSettings In m_theapp.PluginList.Items
            If aref.Id = m_ThisZoneId Then Continue For
            Dim act = m_theapp.FindPlugin(aref.Info)
            If act Is Nothing Then Continue For
            If (theAction = RecordKind.plugIn_domain) AndAlso Not act.ListsDomainName Then Continue For
            If Not ((theAction = RecordKind.plugIn_domain) OrElse act.ListsIPAddress) Then Continue For
            AddMenuItem(theMenu.DropDownItems, aref.DisplayName, theAction, aref.Id, 0, False)
        Next
        If theMenu.DropDownItems.Count = 0 Then theMenu.Enabled = False
    End Sub

    ''' <summary>
    ''' Creates a header item with kind 0 and no prompt, to which submenus are attached.
    ''' </summary>
    Private Function AddMenuItem(theCollection As ToolStripItemCollection, itemtext As String) As ToolStripMenuItem
        Return AddMenuItem(theCollection, itemtext, 0, Nothing, 0, False)
    End Function
    ''' <summary>
    ''' Creates an item whose prompt flag comes from RuleEditing.HasPrompt for the kind, with no
    ''' plugin id and a Value of 0.
    ''' </summary>
    Private Function AddMenuItem(theCollection As ToolStripItemCollection, itemtext As String, theAction As RecordKind) As ToolStripMenuItem
        Return AddMenuItem(theCollection, itemtext, theAction, Nothing, 0, RuleEditing.HasPrompt(theAction))
    End Function
    ''' <summary>
    ''' Appends the item to the given collection and returns it so callers can nest submenus under
    ''' it.
    ''' </summary>
    Private Function AddMenuItem(theCollection As ToolStripItemCollection, itemtext As String, theAction As RecordKind, condRef As Guid, recType As Integer, hasprompt As Boolean) As ToolStripMenuItem
        Dim newMenuItem As ToolStripMenuItem
        'Add New Option
        newMenuItem = DirectCast(theCollection.Add(itemtext & If(hasprompt, "...", String.Empty)), ToolStripMenuItem)
        ' Nothing is 0 for an enum, so submenu headers built with kind 0 get no click handler and
        ' no tag. Any RecordKind whose value is 0 would also be unclickable.
        If theAction <> Nothing Then
            AddHandler newMenuItem.Click, AddressOf NewMenuItemClick
            newMenuItem.Tag = New MenuActionTag With {.Action = theAction, .ItemId = condRef, .Value = recType, .NeedsPrompt = hasprompt}
        End If
        Return newMenuItem
    End Function

    ''' <summary>
    ''' Creates the rule chosen in the menu, fills it from the tag, optionally lets the user edit
    ''' it, and inserts it relative to the selected node.
    ''' </summary>
    Private Sub NewMenuItemClick(sender As Object, e As EventArgs)
        If RecordTree.SelectedNode Is Nothing Then Return
        Dim mytag = DirectCast(DirectCast(sender, ToolStripMenuItem).Tag, MenuActionTag)

        ' CreateRule picks the rule class from the kind, and the Select below casts to that class
        ' to set the fields the tag carries.
        Dim theNode As DnsRules.RuleBase = DnsRules.CreateRule(mytag.Action)
        Select Case mytag.Action
            Case RecordKind.plugInQuestion
                With DirectCast(theNode, DnsRules.PluginQuestionRule) : .PluginId = mytag.ItemId : .QuestionId = mytag.Value : End With
            Case RecordKind.plugIn, RecordKind.plugIn_domain, RecordKind.plugIn_answer, RecordKind.plugIn_additional
                DirectCast(theNode, DnsRules.PluginListRule).PluginId = mytag.ItemId
            Case RecordKind.recType
                DirectCast(theNode, DnsRules.RecordTypeRule).RecordType = CType(mytag.Value, DNSRecType)
            Case RecordKind.all
                DirectCast(theNode, DnsRules.CompositeRule).SetMode(mytag.Value)
        End Select

        ' The dialog is loaded with the fresh rule and True as the third argument. Cancelling
        ' returns before anything is added, so the new rule is discarded.
        If mytag.NeedsPrompt Then
            Dim proForm = theNode.GetEditDialog()
            proForm.LoadSettings(theNode, m_theapp, True)
            If proForm.ShowDialog() <> DialogResult.OK Then Return
            ' The dialog returns the rule object to insert, which may differ from the one passed
            ' in.
            theNode = proForm.CreateSettings()
        End If
        ' Images 0 and 1 follow the same group and leaf convention as AddNodes.
        Dim newItem As New TreeNode(theNode.AsStringUsingNames(m_theapp), If(theNode.Kind = RecordKind.all, 0, 1), If(theNode.Kind = RecordKind.all, 0, 1))
        newItem.Tag = theNode
        ' When a group is selected, the new rule becomes its last child. When a leaf is selected,
        ' the rule is appended to the end of the leaf's parent group, not placed next to the leaf.
        If DirectCast(RecordTree.SelectedNode.Tag, DnsRules.RuleBase).Kind = RecordKind.all Then
            RecordTree.SelectedNode.Nodes.Add(newItem)
        Else
            RecordTree.SelectedNode.Parent.Nodes.Add(newItem)
        End If
        RecordTree.SelectedNode = newItem
    End Sub

    Private Sub AddButton_Click(sender As Object, e As EventArgs) Handles AddButton.Click
        ' Opens the menu just below the button's bottom edge.
        AddMenu.Show(AddButton, 0, AddButton.Height)
    End Sub

    ''' <summary>
    ''' Returns the root group with its children rebuilt in the tree's current order.
    ''' </summary>
    Friend Function ExtractRoot() As DnsRules.CompositeRule
        Dim thecollection = BuildAnItem(RecordTree.Nodes(0))
        ' Flatten runs only after the whole tree has been copied back.
        thecollection.Flatten()
        Return thecollection
    End Function

    Private Function BuildAnItem(theNode As TreeNode) As DnsRules.CompositeRule
        ' The root and every node reached through recursion are groups, so this tag is treated as
        ' a CompositeRule.
        Dim theItems As DnsRules.CompositeRule = theNode.Tag
        ' This clears and refills the SubRules of the same ClassRecord objects that BindData placed
        ' in the node tags, so the bound records are changed in place. Child order follows the
        ' tree's node order.
        theItems.SubRules.Clear()
        For Each aNode As TreeNode In theNode.Nodes
            Dim aResp As DnsRules.RuleBase = aNode.Tag
            ' Child groups are rebuilt recursively, while leaf rules are reused as they are.
            If (aResp.Kind = RecordKind.all) Then
                theItems.SubRules.Add(BuildAnItem(aNode))
            Else
                theItems.SubRules.Add(aResp)
            End If
        Next
        Return theItems
    End Function

    Private Sub RecordTree_ItemDrag(sender As Object, e As ItemDragEventArgs) Handles RecordTree.ItemDrag
        m_DraggedItem = DirectCast(e.Item, TreeNode)
        'Copy can work too
        If m_DraggedItem.Parent IsNot Nothing Then
            Me.DoDragDrop(m_DraggedItem, DragDropEffects.Move)
        End If
    End Sub

    ''' <summary>
    ''' Shows the move cursor only over a node that GetValidDestNode accepts and shows no effect
    ''' elsewhere.
    ''' </summary>
    Private Sub RecordTree_DragAll(sender As Object, e As DragEventArgs) Handles RecordTree.DragOver, RecordTree.DragEnter
        Dim theNode As TreeNode = GetValidDestNode(e)
        If theNode Is Nothing Then e.Effect = DragDropEffects.None Else e.Effect = DragDropEffects.Move

    End Sub

    Private Sub RecordTree_DragDrop(sender As Object, e As DragEventArgs) Handles RecordTree.DragDrop
        Dim destNode As TreeNode = GetValidDestNode(e)
        If destNode Is Nothing Then Exit Sub
        ' Detaching from the old parent first and then appending puts the node at the end of the
        ' target group.
        m_DraggedItem.Parent.Nodes.Remove(m_DraggedItem)
        destNode.Nodes.Add(m_DraggedItem)
        RecordTree.SelectedNode = m_DraggedItem
    End Sub

    ''' <summary>
    ''' Returns the group under the cursor that may receive the dragged node, or Nothing.
    ''' </summary>
    Private Function GetValidDestNode(e As DragEventArgs) As TreeNode
        Dim destNode As TreeNode, destPoint As Point

        If m_DraggedItem Is Nothing OrElse Not e.Data.GetDataPresent(GetType(TreeNode)) Then Return Nothing
        ' Drag coordinates come in screen space and must be converted before hit-testing the tree.
        destPoint = RecordTree.PointToClient(New Point(e.X, e.Y))
        destNode = RecordTree.GetNodeAt(destPoint)
        ' The target must be a group, must not be the dragged node or its current parent, and for
        ' a dragged group must not lie inside it. For example, dragging group G onto a group H
        ' nested two levels inside G is refused.
        If destNode Is Nothing OrElse DirectCast(destNode.Tag, DnsRules.RuleBase).Kind <> RecordKind.all OrElse destNode Is m_DraggedItem _
                        OrElse m_DraggedItem.Parent Is destNode _
                        OrElse (DirectCast(m_DraggedItem.Tag, DnsRules.RuleBase).Kind = RecordKind.all AndAlso NodeChildOf(m_DraggedItem, destNode)) _
                            Then Return Nothing Else Return destNode
    End Function

    ''' <summary>
    ''' Walks upward from the second node through its parents and reports whether the first node is
    ''' met. A node counts as its own descendant.
    ''' </summary>
    Private Function NodeChildOf(parent As TreeNode, child As TreeNode) As Boolean
        Dim theNode As TreeNode = child
        While (theNode IsNot Nothing)
            If theNode Is parent Then Return True
            theNode = theNode.Parent
        End While
        Return False
    End Function

    ''' <summary>
    ''' Enables each button only when its action is possible for the selected node.
    ''' </summary>
    Private Sub RecordTree_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles RecordTree.AfterSelect
        If RecordTree.SelectedNode Is Nothing Then
            AddButton.Enabled = False
            ToggleButton.Enabled = False
            EditButton.Enabled = False
            RemoveButton.Enabled = False
            MoveUpButton.Enabled = False
            MoveDownButton.Enabled = False
        Else
            AddButton.Enabled = True
            ToggleButton.Enabled = True
            EditButton.Enabled = RuleEditing.HasPrompt(DirectCast(RecordTree.SelectedNode.Tag, DnsRules.RuleBase).Kind)
            ' The root can be edited and toggled but not removed or moved, so it always remains as
            ' Nodes(0).
            If RecordTree.SelectedNode Is RecordTree.Nodes(0) Then
                RemoveButton.Enabled = False
                MoveUpButton.Enabled = False
                MoveDownButton.Enabled = False
            Else
                RemoveButton.Enabled = True
                ' Moving is allowed only within the current parent, so the first child cannot move
                ' up and the last cannot move down.
                MoveUpButton.Enabled = RecordTree.SelectedNode.PrevNode IsNot Nothing
                MoveDownButton.Enabled = RecordTree.SelectedNode.NextNode IsNot Nothing
            End If
        End If

    End Sub

    Private Sub EditButton_Click(sender As Object, e As EventArgs) Handles EditButton.Click
        If RecordTree.SelectedNode Is Nothing Then Return
        Dim theNode As DnsRules.RuleBase = RecordTree.SelectedNode.Tag
        If Not RuleEditing.HasPrompt(theNode.Kind) Then Return

        Dim proForm = theNode.GetEditDialog()
        ' False as the third argument sets this apart from the True used when creating a rule in
        ' NewMenuItemClick.
        proForm.LoadSettings(DirectCast(RecordTree.SelectedNode.Tag, DnsRules.RuleBase), m_theapp, False)
        If proForm.ShowDialog() <> DialogResult.OK Then Return
        theNode = proForm.CreateSettings()
        ' A new object may replace the tag. For a group, BuildAnItem later fills the SubRules of
        ' whatever record the tag then holds, from the child nodes.
        RecordTree.SelectedNode.Tag = theNode
        RecordTree.SelectedNode.Text = theNode.AsStringUsingNames(m_theapp)
    End Sub

    Private Sub RemoveButton_Click(sender As Object, e As EventArgs) Handles RemoveButton.Click
        If RecordTree.SelectedNode IsNot Nothing AndAlso RecordTree.SelectedNode IsNot RecordTree.Nodes(0) Then
            ' Removes the node together with its whole subtree, so those rules are absent from the
            ' next ExtractRoot.
            RecordTree.SelectedNode.Remove()
        End If
    End Sub

    Private Sub MoveUpButton_Click(sender As Object, e As EventArgs) Handles MoveUpButton.Click
        If RecordTree.SelectedNode IsNot Nothing AndAlso RecordTree.SelectedNode IsNot RecordTree.Nodes(0) AndAlso RecordTree.SelectedNode.PrevNode IsNot Nothing Then
            Dim theNode As TreeNode = RecordTree.SelectedNode
            ' Index and parent are read before Remove, because the node loses both once detached.
            ' A node at index 2 is reinserted at index 1.
            Dim theIndex = theNode.Index, theParent = theNode.Parent
            RecordTree.SelectedNode.Remove()
            theParent.Nodes.Insert(theIndex - 1, theNode)
            ' Reselects the node, because removing it cleared the selection and AfterSelect must
            ' refresh the buttons.
            RecordTree.SelectedNode = theNode
        End If
    End Sub

    Private Sub MoveDownButton_Click(sender As Object, e As EventArgs) Handles MoveDownButton.Click
        If RecordTree.SelectedNode IsNot Nothing AndAlso RecordTree.SelectedNode IsNot RecordTree.Nodes(0) AndAlso RecordTree.SelectedNode.NextNode IsNot Nothing Then
            Dim theNode As TreeNode = RecordTree.SelectedNode
            Dim theIndex = theNode.Index, theParent = theNode.Parent
            RecordTree.SelectedNode.Remove()
            ' Inserting at the old index plus one after removal moves the node past its former
            ' next sibling. A node at index 1 is reinserted at index 2.
            theParent.Nodes.Insert(theIndex + 1, theNode)
            RecordTree.SelectedNode = theNode
        End If
    End Sub

    Private Sub ToggleButton_Click(sender As Object, e As EventArgs) Handles ToggleButton.Click
        If RecordTree.SelectedNode Is Nothing Then Return
        Dim theNode As DnsRules.RuleBase = RecordTree.SelectedNode.Tag
        ' Flips Negated on the rule object held in the tag, so the change is kept without
        ' rebuilding the node, and the refreshed text shows the new state.
        theNode.Negated = Not theNode.Negated
        RecordTree.SelectedNode.Text = theNode.AsStringUsingNames(m_theapp)
    End Sub

    ''' <summary>
    ''' Wraps a rule and the form, and ToString returns the rule's display text computed when it is
    ''' called.
    ''' </summary>
    Private NotInheritable Class NodeLabel
        Friend _store As PluginListForm, _item As DnsRules.RuleBase
        Friend Sub New(theitem As DnsRules.RuleBase, theapp As PluginListForm)
            _item = theitem
            _store = theapp
        End Sub
        Public Overrides Function ToString() As String
            Return _item.AsStringUsingNames(_store)
        End Function
    End Class

    ''' <summary>
    ''' Carries what a menu click needs. Action gives the rule kind, ItemId the plugin id or
    ''' Nothing, NeedsPrompt whether a dialog opens, and Value a number whose meaning depends on the
    ''' kind: a record type, a question index or a group mode.
    ''' </summary>
    Private NotInheritable Class MenuActionTag
        Friend Action As RecordKind
        Friend ItemId As Guid
        Friend Value As Integer
        Friend NeedsPrompt As Boolean
    End Class

End Class
