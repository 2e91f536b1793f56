' Small working stand-in for the maker's library class of the same name (a TreeView's nodes kept as threads
' of a TreeDBClass), written from the callers in the settings window.
Namespace Global.TechnoStyle

    Public Class TreeViewSaveLoadForTreeDBClass
        Public Enum eCreateMode
            Add
        End Enum

        Private mTreeView As TreeView

        ''' <summary>The thread the nodes are saved into and loaded from.</summary>
        Public Property TreeData As TreeDBClass

        Public Sub New(ByVal vTreeView As TreeView, Optional ByVal vOption As Object = Nothing)
            mTreeView = vTreeView
        End Sub

#Region "保存"
        ''' <summary>
        ''' Writes the whole tree into TreeData in tree order (callers pass no parent node):
        ''' one thread per node keyed by its Name with Text, Tag, ImageKey, Expanded and ThreadType=Node.
        ''' The other threads of a node (its panel values) stay; node threads no longer in the tree go.
        ''' The selected node's key path is kept as SelectedNode.
        ''' </summary>
        Public Sub Save(Optional ByVal vParentNode As TreeNode = Nothing)
            SaveNodes(mTreeView.Nodes, TreeData)
            If mTreeView.SelectedNode IsNot Nothing Then TreeData.AddData(GetPathOfNode(mTreeView.SelectedNode), "SelectedNode")
        End Sub

        Private Sub SaveNodes(ByVal vNodes As TreeNodeCollection, ByVal vData As TreeDBClass)
            Dim lNames As New List(Of String)
            For Each n As TreeNode In vNodes
                lNames.Add(n.Name)
                Dim lThread As TreeDBClass = vData.CreateThread(n.Name)
                lThread.AddData(n.Text, "Text")
                lThread.AddData(CStr(n.Tag), "Tag")
                lThread.AddData(n.ImageKey, "ImageKey")
                lThread.AddData(n.IsExpanded.ToString(), "Expanded")
                lThread.AddData("Node", "ThreadType")
                SaveNodes(n.Nodes, lThread)
            Next
            ' node threads of removed nodes go
            For Each lKey As String In NodeKeys(vData)
                If Not lNames.Contains(lKey) Then vData.RemoveData(lKey)
            Next
            ' the node threads are put in tree order by swapping (values and other threads keep their places)
            Dim lKeys As List(Of String) = NodeKeys(vData)
            For i As Integer = 0 To lNames.Count - 1
                If lKeys(i) <> lNames(i) Then
                    Dim j As Integer = lKeys.IndexOf(lNames(i))
                    vData.SwapData(lKeys(i), lNames(i))
                    lKeys(j) = lKeys(i)
                    lKeys(i) = lNames(i)
                End If
            Next
        End Sub

        ''' <summary>Keys of the node threads directly below the thread, in stored order.</summary>
        Private Shared Function NodeKeys(ByVal vData As TreeDBClass) As List(Of String)
            Dim lKeys As New List(Of String)
            For Each lKey As String In vData.Keys
                If vData.DataType(lKey) = TreeDBClass.eDataType.Thread AndAlso IsNodeThread(vData.Thread(lKey)) Then lKeys.Add(lKey)
            Next
            Return lKeys
        End Function

        Private Shared Function IsNodeThread(ByVal vData As TreeDBClass) As Boolean
            Return vData.DataValue("ThreadType") = "Node"
        End Function

        Private Shared Function GetPathOfNode(ByVal vNode As TreeNode) As String
            If vNode Is Nothing Then Return ""
            Return GetPathOfNode(vNode.Parent) & "\" & vNode.Name
        End Function
#End Region

#Region "読込"
        ''' <summary>
        ''' Adds TreeNodes for the node threads of TreeData under vParentNode (Nothing = the root);
        ''' callers pass no vPath. When TreeData is itself a node, it is added with its
        ''' children at its place among its stored siblings. vExpandAll expands every node added;
        ''' else each keeps its saved Expanded state.
        ''' </summary>
        Public Sub Load(ByVal vParentNode As TreeNode, ByVal vMode As eCreateMode, Optional ByVal vExpandAll As Boolean = False, Optional ByVal vPath As String = "")
            Dim lData As TreeDBClass = TreeData
            Dim lNodes As TreeNodeCollection = If(vParentNode Is Nothing, mTreeView.Nodes, vParentNode.Nodes)
            If IsNodeThread(lData) Then
                LoadNode(lNodes, NodeKeys(lData.Parent).IndexOf(lData.Name), lData, vExpandAll)
            Else
                LoadNodes(lNodes, lData, vExpandAll)
            End If
        End Sub

        Private Sub LoadNodes(ByVal vNodes As TreeNodeCollection, ByVal vData As TreeDBClass, ByVal vExpandAll As Boolean)
            For Each lKey As String In NodeKeys(vData)
                LoadNode(vNodes, -1, vData.Thread(lKey), vExpandAll)
            Next
        End Sub

        Private Sub LoadNode(ByVal vNodes As TreeNodeCollection, ByVal vIndex As Integer, ByVal vData As TreeDBClass, ByVal vExpandAll As Boolean)
            Dim lNode As New TreeNode(vData.DataValue("Text"))
            lNode.Name = vData.Name
            lNode.Tag = vData.DataValue("Tag")
            lNode.ImageKey = vData.DataValue("ImageKey")
            lNode.SelectedImageKey = lNode.ImageKey
            If vIndex < 0 OrElse vIndex >= vNodes.Count Then vNodes.Add(lNode) Else vNodes.Insert(vIndex, lNode)
            LoadNodes(lNode.Nodes, vData, vExpandAll)
            If vExpandAll OrElse vData.DataValue("Expanded") = "True" Then lNode.Expand()
        End Sub

        ''' <summary>
        ''' Selects the node saved as selected in TreeData, else the first node (callers pass "\" and
        ''' no default path).
        ''' </summary>
        Public Sub LoadSelectedNode(Optional ByVal vPath As String = "\", Optional ByVal vDefaultPath As String = "")
            Dim lNode As TreeNode = FindNode(TreeData.DataValue("SelectedNode"))
            If lNode Is Nothing AndAlso mTreeView.Nodes.Count > 0 Then lNode = mTreeView.Nodes(0)
            If lNode IsNot Nothing Then mTreeView.SelectedNode = lNode
        End Sub

        Private Function FindNode(ByVal vPath As String) As TreeNode
            Dim lNodes As TreeNodeCollection = mTreeView.Nodes
            Dim lNode As TreeNode = Nothing
            For Each lKey As String In vPath.Split(New Char() {"\"c}, StringSplitOptions.RemoveEmptyEntries)
                If Not lNodes.ContainsKey(lKey) Then Return Nothing
                lNode = lNodes(lKey)
                lNodes = lNode.Nodes
            Next
            Return lNode
        End Function
#End Region
    End Class

End Namespace
