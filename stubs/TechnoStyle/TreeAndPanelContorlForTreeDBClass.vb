' Small working stand-in for the maker's library class of the same name (tree nodes, their panels and their
' stored values in a TreeDBClass), written from the callers in the settings window.
Namespace Global.TechnoStyle

    Public Class TreeAndPanelContorlForTreeDBClass
        Public Event eInitializePanel(vName As String, vNode As TreeNode, vTreeDB As TreeDBClass)
        Public Event eCustomLoad(vCtrlSaveLoad As CtrlSaveLoadForTreeDBClass, vData As TreeDBClass, vGroupName As String, vContainer As Control.ControlCollection)
        Public Event eCustomSave(vCtrlSaveLoad As CtrlSaveLoadForTreeDBClass, vData As TreeDBClass, vGroupName As String, vContainer As Control.ControlCollection)

        Private mForm As Form
        Private mTreeView As TreeView
        Private mCtrl As CtrlSaveLoadForTreeDBClass
        Private mPanels As New Dictionary(Of String, Control)
        ' node type -> {Tag, image key}
        Private mNodeTypes As New Dictionary(Of String, String())
        ' the node whose panel is shown, saved when another node is chosen
        Private mShownNode As TreeNode

        ''' <summary>Key given to a node added with an empty key.</summary>
        Public Property BaseKeyName As String = ""

        Public Sub New(ByVal vForm As Form, ByVal vTreeView As TreeView)
            mForm = vForm
            mTreeView = vTreeView
        End Sub

        Public Sub CreateControlSaveLoad(ByVal vForm As Form)
            mCtrl = New CtrlSaveLoadForTreeDBClass(vForm)
        End Sub

        Public ReadOnly Property Ctrl As CtrlSaveLoadForTreeDBClass
            Get
                Return mCtrl
            End Get
        End Property

#Region "パネル"
        Public Sub RegisterPanel(ByVal vTag As String, ByVal vPanel As Control)
            mPanels(vTag) = vPanel
        End Sub

        ''' <summary>
        ''' Puts every registered panel into the pane beside the tree, filling it, and shows only the
        ''' panel of the selected node's Tag.
        ''' </summary>
        Public Sub FillAllPanel()
            Dim lPane As Control = Nothing
            If TypeOf mTreeView.Parent Is SplitterPanel Then lPane = CType(mTreeView.Parent.Parent, SplitContainer).Panel2
            For Each lPanel As Control In mPanels.Values.Distinct()
                If lPane IsNot Nothing AndAlso lPanel.Parent IsNot lPane Then lPane.Controls.Add(lPanel)
                lPanel.Dock = DockStyle.Fill
            Next
            ShowPanel(If(mTreeView.SelectedNode Is Nothing, "", CStr(mTreeView.SelectedNode.Tag)))
        End Sub

        Private Sub ShowPanel(ByVal vTag As String)
            Dim lShow As Control = Nothing
            mPanels.TryGetValue(vTag, lShow)
            For Each lPanel As Control In mPanels.Values.Distinct()
                If lPanel IsNot lShow Then lPanel.Visible = False
            Next
            If lShow IsNot Nothing Then
                lShow.Visible = True
                lShow.BringToFront()
                RelayoutListViews(lShow)
            End If
        End Sub

        ' Under Mono a ListView whose columns were made again while its panel or tab page was hidden
        ' shows no headers until it is laid out once more: on showing the panel, and the tab page.
        Private Shared Sub RelayoutListViews(ByVal vControl As Control)
            For Each lChild As Control In vControl.Controls
                If TypeOf lChild Is ListView Then CType(lChild, ListView).BeginUpdate() : CType(lChild, ListView).EndUpdate()
                If TypeOf lChild Is TabControl Then
                    RemoveHandler CType(lChild, TabControl).SelectedIndexChanged, AddressOf RelayoutSelectedTab
                    AddHandler CType(lChild, TabControl).SelectedIndexChanged, AddressOf RelayoutSelectedTab
                End If
                RelayoutListViews(lChild)
            Next
        End Sub

        Private Shared Sub RelayoutSelectedTab(ByVal sender As Object, ByVal e As EventArgs)
            If CType(sender, TabControl).SelectedTab IsNot Nothing Then RelayoutListViews(CType(sender, TabControl).SelectedTab)
        End Sub

        ''' <summary>
        ''' Saves the panel of the node left, resets the panel for the new node's Tag, loads its saved
        ''' values and shows its panel.
        ''' </summary>
        Public Sub ChangePanel(ByVal vForm As Form, ByVal vNode As TreeNode, ByVal vData As TreeDBClass)
            If vNode Is Nothing Then Return
            SavePanelOfSelectedNode(vForm, vData, mShownNode)
            Dim lTag As String = CStr(vNode.Tag)
            RaiseEvent eInitializePanel(lTag, vNode, vData)
            Dim lThread As TreeDBClass = NodeThread(vData, vNode)
            If lThread.Exists(lTag) Then
                mCtrl.Load(lThread, lTag, vForm.Controls)
                RaiseEvent eCustomLoad(mCtrl, lThread, lTag, vForm.Controls)
            End If
            ShowPanel(lTag)
            mShownNode = vNode
        End Sub

        ''' <summary>Stores the shown panel's values under the node's thread (a node no longer in the tree is skipped).</summary>
        Public Sub SavePanelOfSelectedNode(ByVal vForm As Form, ByVal vData As TreeDBClass, ByVal vNode As TreeNode)
            If vNode Is Nothing OrElse vNode.TreeView Is Nothing Then Return
            Dim lTag As String = CStr(vNode.Tag)
            Dim lThread As TreeDBClass = NodeThread(vData, vNode)
            mCtrl.Save(lThread, lTag, vForm.Controls)
            RaiseEvent eCustomSave(mCtrl, lThread, lTag, vForm.Controls)
        End Sub

        ''' <summary>
        ''' Removes the stored thread of the node at the path (GetFullPathOfKey form). The shown panel,
        ''' when it is of that node or one below, is then not saved on the next ChangePanel.
        ''' </summary>
        Public Sub RemovePanel(ByVal vData As TreeDBClass, ByVal vPath As String)
            If mShownNode IsNot Nothing AndAlso (GetFullPathOfKey(mShownNode) & "\").StartsWith(vPath.TrimEnd("\"c) & "\") Then mShownNode = Nothing
            If Not vData.ExistsOfPath(vPath) Then Return
            Dim lPos As Integer = vPath.TrimEnd("\"c).LastIndexOf("\"c)
            Dim lParent As TreeDBClass = If(lPos <= 0, vData, vData.ThreadOfPath(vPath.Substring(0, lPos)))
            lParent.RemoveData(vPath.TrimEnd("\"c).Substring(lPos + 1))
        End Sub

        ''' <summary>The node's thread in the data, made (with Text, Tag and ThreadType) where missing.</summary>
        Private Function NodeThread(ByVal vData As TreeDBClass, ByVal vNode As TreeNode) As TreeDBClass
            If vNode Is Nothing Then Return vData
            Dim lParent As TreeDBClass = NodeThread(vData, vNode.Parent)
            If lParent.Exists(vNode.Name) Then Return lParent.Thread(vNode.Name)
            Dim lThread As TreeDBClass = lParent.CreateThread(vNode.Name)
            lThread.AddData(vNode.Text, "Text")
            lThread.AddData(CStr(vNode.Tag), "Tag")
            lThread.AddData("Node", "ThreadType")
            Return lThread
        End Function
#End Region

#Region "ノード"
        Public Sub RegisterNode(ByVal vType As String, ByVal vTag As String, ByVal vImageKey As String, ByVal vSelectedImageKey As String)
            mNodeTypes(vType) = New String() {vTag, vImageKey, If(vSelectedImageKey = "", vImageKey, vSelectedImageKey)}
        End Sub

        Public Function AddNode(ByVal vNodes As TreeNodeCollection, ByVal vType As String, ByVal vText As String, ByVal vKey As String) As TreeNode
            Return InsertNode(-1, vNodes, vType, vText, vKey)
        End Function

        ''' <summary>
        ''' Inserts a node of the registered type at vIndex (-1 = at the end). Its Name is the key,
        ''' numbered (Key1, Key2, …) while a sibling has it.
        ''' </summary>
        Public Function InsertNode(ByVal vIndex As Integer, ByVal vNodes As TreeNodeCollection, ByVal vType As String, ByVal vText As String, ByVal vKey As String) As TreeNode
            If vKey = "" Then vKey = BaseKeyName
            Dim lKey As String = vKey
            Dim lNo As Integer = 0
            While vNodes.ContainsKey(lKey)
                lNo += 1
                lKey = vKey & lNo.ToString()
            End While
            Dim lType As String() = mNodeTypes(vType)
            Dim lNode As New TreeNode(vText)
            lNode.Name = lKey
            lNode.Tag = lType(0)
            lNode.ImageKey = lType(1)
            lNode.SelectedImageKey = lType(2)
            If vIndex < 0 OrElse vIndex >= vNodes.Count Then vNodes.Add(lNode) Else vNodes.Insert(vIndex, lNode)
            Return lNode
        End Function

        ''' <summary>The node at a key path such as \Home\BatchList\Batch, else Nothing.</summary>
        Public Function GetNode(ByVal vPath As String) As TreeNode
            Dim lNodes As TreeNodeCollection = mTreeView.Nodes
            Dim lNode As TreeNode = Nothing
            For Each lKey As String In vPath.Split(New Char() {"\"c}, StringSplitOptions.RemoveEmptyEntries)
                lNode = Nothing
                For Each n As TreeNode In lNodes
                    If n.Name = lKey Then lNode = n : Exit For
                Next
                If lNode Is Nothing Then Return Nothing
                lNodes = lNode.Nodes
            Next
            Return lNode
        End Function

        ''' <summary>The node's ancestor (or itself) at the TreeNode level, else Nothing.</summary>
        Public Function GetNode(ByVal vNode As TreeNode, ByVal vLevel As Integer) As TreeNode
            Dim lNode As TreeNode = vNode
            While lNode IsNot Nothing AndAlso lNode.Level > vLevel
                lNode = lNode.Parent
            End While
            If lNode IsNot Nothing AndAlso lNode.Level <> vLevel Then Return Nothing
            Return lNode
        End Function

        ''' <summary>The node's siblings in order, itself included.</summary>
        Public Function GetNodes(ByVal vNode As TreeNode) As TreeNodeCollection
            If vNode.Parent Is Nothing Then Return vNode.TreeView.Nodes
            Return vNode.Parent.Nodes
        End Function

        Public Function GetFullPathOfKey(ByVal vNode As TreeNode) As String
            If vNode Is Nothing Then Return ""
            Return GetFullPathOfKey(vNode.Parent) & "\" & vNode.Name
        End Function

        ''' <summary>vText plus the smallest number (from 1) that no node below vNodes has as Text.</summary>
        Public Function GetUniqueTextOfNoInAllNode(ByVal vNodes As TreeNodeCollection, ByVal vText As String) As String
            Dim lNo As Integer = 1
            While ExistsUniqueTextInAllNode(vNodes, vText & lNo.ToString())
                lNo += 1
            End While
            Return vText & lNo.ToString()
        End Function

        ''' <summary>True when one of the nodes has the Name (and the Tag, unless vTag is "").</summary>
        Public Function ExistsUniqueName(ByVal vNodes As TreeNodeCollection, ByVal vName As String, ByVal vTag As String) As Boolean
            For Each n As TreeNode In vNodes
                If n.Name = vName AndAlso (vTag = "" OrElse CStr(n.Tag) = vTag) Then Return True
            Next
            Return False
        End Function

        ''' <summary>True when one of the nodes has the Text.</summary>
        Public Function ExistsUniqueText(ByVal vNodes As TreeNodeCollection, ByVal vText As String) As Boolean
            For Each n As TreeNode In vNodes
                If n.Text = vText Then Return True
            Next
            Return False
        End Function

        ''' <summary>True when a node at any depth below vNodes has the Text.</summary>
        Public Function ExistsUniqueTextInAllNode(ByVal vNodes As TreeNodeCollection, ByVal vText As String) As Boolean
            For Each n As TreeNode In vNodes
                If n.Text = vText OrElse ExistsUniqueTextInAllNode(n.Nodes, vText) Then Return True
            Next
            Return False
        End Function

        ''' <summary>Adds the direct children of vNode whose Tag is vTag.</summary>
        Public Sub FindTagEnumerateNodes(ByVal vTag As String, ByVal vNode As TreeNode, ByVal vList As ArrayList)
            For Each n As TreeNode In vNode.Nodes
                If CStr(n.Tag) = vTag Then vList.Add(n)
            Next
        End Sub

        ''' <summary>Adds the Texts of the nodes below vNode whose Tag is vTag, from the top down.</summary>
        Public Sub FindTagEnumerateNamesFromTopToDown(ByVal vTag As String, ByVal vNode As TreeNode, ByVal vList As ArrayList)
            If vNode Is Nothing Then Return
            For Each n As TreeNode In vNode.Nodes
                If CStr(n.Tag) = vTag Then vList.Add(n.Text)
                FindTagEnumerateNamesFromTopToDown(vTag, n, vList)
            Next
        End Sub

        ''' <summary>Adds the Texts of the nodes with the Tag in vNode's batch (its level-2 node).</summary>
        Public Sub FindTagAllEnumerateNames(ByVal vTag As String, ByVal vNode As TreeNode, ByVal vList As ArrayList)
            Dim lTop As TreeNode = GetNode(vNode, 2)
            FindTagEnumerateNamesFromTopToDown(vTag, If(lTop, vNode), vList)
        End Sub

        ''' <summary>
        ''' Swaps two neighbouring sibling nodes. The one not selected is taken out and put back, so
        ''' the selection (and the panel shown) stays.
        ''' </summary>
        Public Sub MoveNode(ByVal vNode1 As TreeNode, ByVal vNode2 As TreeNode)
            Dim lNodes As TreeNodeCollection = GetNodes(vNode1)
            Dim lMove As TreeNode = If(vNode2 Is mTreeView.SelectedNode, vNode1, vNode2)
            Dim lStay As TreeNode = If(lMove Is vNode1, vNode2, vNode1)
            Dim lStayIndex As Integer = lStay.Index
            Dim lExpanded As Boolean = lMove.IsExpanded
            lNodes.Remove(lMove)
            lNodes.Insert(lStayIndex, lMove)
            If lExpanded Then lMove.Expand()
        End Sub
#End Region

#Region "リストビュー"
        Public Sub ListViewItemUp(ByVal vListView As ListView)
            MoveListViewItem(vListView, -1)
        End Sub

        Public Sub ListViewItemDown(ByVal vListView As ListView)
            MoveListViewItem(vListView, 1)
        End Sub

        Private Sub MoveListViewItem(ByVal vListView As ListView, ByVal vStep As Integer)
            If vListView.SelectedItems.Count = 0 Then Return
            Dim lItem As ListViewItem = vListView.SelectedItems(0)
            Dim lIndex As Integer = lItem.Index + vStep
            If lIndex < 0 OrElse lIndex >= vListView.Items.Count Then Return
            vListView.Items.Remove(lItem)
            vListView.Items.Insert(lIndex, lItem)
            lItem.Selected = True
            lItem.EnsureVisible()
        End Sub
#End Region
    End Class

End Namespace
