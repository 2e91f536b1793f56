' Small working stand-in for the maker's library class of the same name (keeps which TreeView nodes are
' expanded while nodes are moved), written from the callers in the settings window.
Namespace Global.TechnoStyle

    Public Class TreeViewSaveLoadClass
        Private mTreeView As TreeView
        Private mExpanded As New List(Of KeyValuePair(Of TreeNode, Boolean))

        Public Sub New(ByVal vTreeView As TreeView)
            mTreeView = vTreeView
        End Sub

        ''' <summary>Records, for every node at any depth below vNodes, whether it is expanded.</summary>
        Public Sub SaveTreeViewExpanded(ByVal vNodes As TreeNodeCollection)
            For Each n As TreeNode In vNodes
                mExpanded.Add(New KeyValuePair(Of TreeNode, Boolean)(n, n.IsExpanded))
                SaveTreeViewExpanded(n.Nodes)
            Next
        End Sub

        ''' <summary>Expands or collapses every recorded node as it was when recorded.</summary>
        Public Sub LoadTreeViewExpanded()
            For Each lItem As KeyValuePair(Of TreeNode, Boolean) In mExpanded
                If lItem.Value Then lItem.Key.Expand() Else lItem.Key.Collapse()
            Next
        End Sub
    End Class

End Namespace
