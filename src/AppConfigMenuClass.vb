''' <summary>
''' Context menu of one node of the settings tree. Each item's Tag is the action that
''' FormConfig.ContextMenu_Click carries out on TreeNode.
''' </summary>
Public Class AppConfigMenuClass
    Inherits BaseContextMenuClass

    Private mTreeNode As TreeNode

    Public Sub New(ByVal vForm As Form, ByVal vTreeNode As TreeNode, ByVal vTreeCtrl As TreeAndPanelContorlForTreeDBClass)
        MyBase.New(vForm)
        mTreeNode = vTreeNode
    End Sub

    Public ReadOnly Property TreeNode As TreeNode
        Get
            Return mTreeNode
        End Get
    End Property

    'メールサーバー設定ノード
    Public Sub AddCustomMenuOfMailServerListNode(ByVal pClick As dClick)
        AddMenu(pClick, Nothing, "AddMailServer", "メールサーバー追加", "AddMailServer")
    End Sub

    'バッチ設定ノード
    Public Sub AddCustomMenuOfBatchListNode(ByVal pClick As dClick)
        AddMenu(pClick, Nothing, "AddBatch", "バッチ追加", "AddBatch")
    End Sub

    ''' <summary>
    ''' Batch ("Batch") and If ("If") nodes: the steps that can be added below, then the node's own
    ''' actions. Mail per run and notify belong to the batch only, and one notify per batch.
    ''' </summary>
    Public Sub AddCustomMenuOfBatchNode(ByVal pClick As dClick, ByVal vType As String, ByVal vTreeNode As TreeNode)
        AddMenu(pClick, Nothing, "AddConvertXdw", "DocuWorks文書変換追加", "AddConvertXdw")
        AddMenu(pClick, Nothing, "AddFileMove", "ファイル移動追加", "AddFileMove")
        AddMenu(pClick, Nothing, "AddFileCopy", "ファイルコピー追加", "AddFileCopy")
        AddMenu(pClick, Nothing, "AddFileDelete", "ファイル削除追加", "AddFileDelete")
        AddMenu(pClick, Nothing, "AddSendMail", "メール送信(ファイル毎)追加", "AddSendMail")
        If vType = "Batch" Then
            AddMenu(pClick, Nothing, "AddSendMailSchedule", "メール送信(スケジュール毎)追加", "AddSendMailSchedule")
            Dim lHasNotify As Boolean = False
            For Each lNode As TreeNode In vTreeNode.Nodes
                If lNode.Tag = "NotifyType" Then lHasNotify = True
            Next
            If Not lHasNotify Then AddMenu(pClick, Nothing, "AddNotify", "通知追加", "AddNotify")
        End If
        AddMenu(pClick, Nothing, "AddIf", "条件分岐追加", "AddIf")
        AddSeparator(Nothing, "Separator1")
        If vType = "Batch" Then
            AddNodeMenu(pClick, vTreeNode, "Batch", True)
            AddMenu(pClick, Nothing, "CopyBatch", "バッチのコピー", "CopyBatch")
            AddDeleteMenu(pClick, "DeleteBatch")
        Else
            AddNodeMenu(pClick, vTreeNode, "Proc", True)
            AddDeleteMenu(pClick, "DeleteProc")
        End If
    End Sub

    'メールサーバーノード
    Public Sub AddCustomMenuOfMailServerNode(ByVal pClick As dClick)
        AddNodeMenu(pClick, mTreeNode, "Batch", False)
        AddDeleteMenu(pClick, "DeleteBatch")
    End Sub

    '処理ノード
    Public Sub AddCustomMenuOfProcNode(ByVal pClick As dClick, ByVal vTreeNode As TreeNode)
        AddNodeMenu(pClick, vTreeNode, "Proc", True)
        AddDeleteMenu(pClick, "DeleteProc")
    End Sub

    '通知ノード
    Public Sub AddCustomMenuOfProcNodeForNotify(ByVal pClick As dClick)
        AddNodeMenu(pClick, mTreeNode, "Proc", False)
        AddDeleteMenu(pClick, "DeleteProc")
    End Sub

    'メール送信(スケジュール毎)ノード
    Public Sub AddCustomMenuOfProcNodeForSendMailSchedule(ByVal pClick As dClick)
        AddNodeMenu(pClick, mTreeNode, "Proc", False)
        AddDeleteMenu(pClick, "DeleteProc")
    End Sub

    ''' <summary>
    ''' Rename, and with vUpDown the moves: up is off on the first sibling, down on the last.
    ''' </summary>
    Private Sub AddNodeMenu(ByVal pClick As dClick, ByVal vTreeNode As TreeNode, ByVal vKind As String, ByVal vUpDown As Boolean)
        AddMenu(pClick, Nothing, "Rename" & vKind, "名前の変更", "Rename" & vKind)
        If vUpDown Then
            AddMenu(pClick, Nothing, "Up" & vKind, "上へ移動", "Up" & vKind).Enabled = (vTreeNode.PrevNode IsNot Nothing)
            AddMenu(pClick, Nothing, "Down" & vKind, "下へ移動", "Down" & vKind).Enabled = (vTreeNode.NextNode IsNot Nothing)
        End If
    End Sub

    '削除は確認してから処理へ渡す
    Private Sub AddDeleteMenu(ByVal pClick As dClick, ByVal vTag As String)
        AddMenu(Sub(sender As Object, e As EventArgs)
                    If MessageBox.Show(mForm, "「" & mTreeNode.Text & "」を削除します。よろしいですか？", "削除の確認", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                        pClick(sender, e)
                    End If
                End Sub, Nothing, vTag, "削除", vTag)
    End Sub
End Class
