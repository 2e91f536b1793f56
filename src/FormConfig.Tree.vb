' Edits the configuration tree of the settings form: a TreeView lists mail servers, batches and
' the processing steps inside each batch, and each node's Tag selects the context menu built for
' it. Selecting a node shows its panel through mTreeCtrl. A right-click builds mContextMenu, and
' every menu command in ContextMenu_Click then acts on mContextMenu.TreeNode. Commands add,
' delete, rename, move or copy nodes and keep the stored settings in mSetting in step with the
' tree. Copy and paste first write the visible panel back into mSetting so the stored data matches
' the screen. The file also attaches one shared macro menu to the form's text boxes.
Imports TechnoStyle.Control
Imports TechnoStyle.DocuWorks

Partial Public Class FormConfig
    Inherits Form

#Region "イベント"

#Region "コンテキストメニュー"
    ''' <summary>
    ''' Dispatches on the Tag of the clicked menu item. Each case works on mContextMenu.TreeNode,
    ''' the node the menu was built for, not on TreeView1.SelectedNode. Any exception is passed to
    ''' ModuleMain.ErrorMessage, so a command that fails partway leaves the tree as far as it got.
    ''' </summary>
    Private Sub ContextMenu_Click(sender As Object, e As EventArgs)
        Try
            mAddProcRefName = ""
            Select Case sender.tag
                Case "AddMailServer"
                    AddMailServer()
                Case "AddBatch"
                    AddBatch()
                Case "DeleteBatch", "DeleteProc"        'バッチ削除(確認済み)　,プロセス削除(確認済み)
                    ' The key path is taken while the node is still in the tree; after
                    ' Remove its Parent is Nothing and the path could not be built. The
                    ' stored settings are removed first for the same reason.
                    mTreeCtrl.RemovePanel(mSetting, mTreeCtrl.GetFullPathOfKey(mContextMenu.TreeNode))
                    mContextMenu.TreeNode.Remove()
                Case "AddFileMove"
                    Dim lSendMailScheduleNodes As New ArrayList
                    Dim lNotifyNodes As New ArrayList
                    Dim lIndex As Integer = -1
                    mTreeCtrl.FindTagEnumerateNodes("NotifyType", mContextMenu.TreeNode, lNotifyNodes)
                    mTreeCtrl.FindTagEnumerateNodes("SendMailScheduleType", mContextMenu.TreeNode, lSendMailScheduleNodes)
                    ' Later assignments win, so the new step goes before the first
                    ' SendMailSchedule node if one is found, otherwise before the first Notify
                    ' node, otherwise (lIndex stays -1) at the end. Example: Notify at index 4 and
                    ' SendMailSchedule at 3 give lIndex 3.
                    If lNotifyNodes.Count > 0 Then lIndex = CType(lNotifyNodes(0), TreeNode).Index
                    If lSendMailScheduleNodes.Count > 0 Then lIndex = CType(lSendMailScheduleNodes(0), TreeNode).Index
                    If lIndex = -1 Then
                        With mTreeCtrl
                            ' The text is made unique by numbering "ファイル移動" against all nodes
                            ' under the node GetNode returns for level 2, so two steps never share
                            ' a label there.
                            TreeView1.SelectedNode = .AddNode(mContextMenu.TreeNode.Nodes, "FileMove", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 2).Nodes, "ファイル移動"), "FileMove")
                        End With
                    Else
                        With mTreeCtrl
                            TreeView1.SelectedNode = .InsertNode(lIndex, mContextMenu.TreeNode.Nodes, "FileMove", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 2).Nodes, "ファイル移動"), "FileMove")
                        End With
                    End If
                Case "AddFileCopy"
                    Dim lSendMailScheduleNodes As New ArrayList
                    Dim lFileMoveNodes As New ArrayList
                    Dim lFileDeleteNodes As New ArrayList
                    Dim lNotifyNodes As New ArrayList
                    Dim lIndex As Integer = -1
                    mTreeCtrl.FindTagEnumerateNodes("NotifyType", mContextMenu.TreeNode, lNotifyNodes)
                    mTreeCtrl.FindTagEnumerateNodes("SendMailScheduleType", mContextMenu.TreeNode, lSendMailScheduleNodes)
                    mTreeCtrl.FindTagEnumerateNodes("FileMoveType", mContextMenu.TreeNode, lFileMoveNodes)
                    mTreeCtrl.FindTagEnumerateNodes("DeleteFileType", mContextMenu.TreeNode, lFileDeleteNodes)
                    ' The priority here is DeleteFile, then FileMove, then SendMailSchedule, then
                    ' Notify, because each later line overrides the one before. Example: FileMove
                    ' at 2, DeleteFile at 3 and Notify at 5 give lIndex 3, so the copy lands just
                    ' before the delete step.
                    If lNotifyNodes.Count > 0 Then lIndex = CType(lNotifyNodes(0), TreeNode).Index
                    If lSendMailScheduleNodes.Count > 0 Then lIndex = CType(lSendMailScheduleNodes(0), TreeNode).Index
                    If lFileMoveNodes.Count > 0 Then lIndex = CType(lFileMoveNodes(0), TreeNode).Index
                    If lFileDeleteNodes.Count > 0 Then lIndex = CType(lFileDeleteNodes(0), TreeNode).Index
                    If lIndex = -1 Then
                        With mTreeCtrl
                            TreeView1.SelectedNode = .AddNode(mContextMenu.TreeNode.Nodes, "FileCopy", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 2).Nodes, "ファイルコピー"), "FileCopy")
                        End With
                    Else
                        With mTreeCtrl
                            TreeView1.SelectedNode = .InsertNode(lIndex, mContextMenu.TreeNode.Nodes, "FileCopy", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 2).Nodes, "ファイルコピー"), "FileCopy")
                        End With
                    End If
                Case "AddFileDelete"
                    Dim lSendMailScheduleNodes As New ArrayList
                    Dim lNotifyNodes As New ArrayList
                    Dim lIndex As Integer = -1
                    mTreeCtrl.FindTagEnumerateNodes("NotifyType", mContextMenu.TreeNode, lNotifyNodes)
                    mTreeCtrl.FindTagEnumerateNodes("SendMailScheduleType", mContextMenu.TreeNode, lSendMailScheduleNodes)
                    If lNotifyNodes.Count > 0 Then lIndex = CType(lNotifyNodes(0), TreeNode).Index
                    If lSendMailScheduleNodes.Count > 0 Then lIndex = CType(lSendMailScheduleNodes(0), TreeNode).Index
                    ' Unlike FileMove, this always calls InsertNode, including when no Notify or
                    ' SendMailSchedule node was found and lIndex is still -1.
                    With mTreeCtrl
                        TreeView1.SelectedNode = .InsertNode(lIndex, mContextMenu.TreeNode.Nodes, "DeleteFile", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 2).Nodes, "ファイル削除"), "DeleteFile")
                    End With
                Case "AddConvertXdw"
                    Dim lNodes As New ArrayList
                    Dim lIndex As Integer = 0
                    mTreeCtrl.FindTagEnumerateNodes("ConvertXdwType", mContextMenu.TreeNode, lNodes)
                    If lNodes.Count > 0 Then
                        ' The conversion goes right after the last existing ConvertXdw node.
                        ' Example: conversions at indexes 0 and 1 give lIndex 2. With none, lIndex
                        ' stays 0 and it becomes the first child.
                        lIndex = CType(lNodes(lNodes.Count - 1), TreeNode).Index + 1
                    End If
                    With mTreeCtrl
                        TreeView1.SelectedNode = .InsertNode(lIndex, mContextMenu.TreeNode.Nodes, "ConvertXdw", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 2).Nodes, "DocuWorks文書変換"), "ConvertXdw")
                    End With
                Case "AddSendMail"
                    Dim lSendMailScheduleNodes As New ArrayList
                    Dim lFileMoveNodes As New ArrayList
                    Dim lFileDeleteNodes As New ArrayList
                    Dim lNotifyNodes As New ArrayList
                    Dim lIfNodes As New ArrayList
                    Dim lIndex As Integer = -1
                    Dim lServer As New ArrayList
                    ' A per-file mail step needs at least one mail server. Only nodes tagged
                    ' MailServerType under \Home\MailServerList count, and the check returns
                    ' before the tree is touched.
                    mTreeCtrl.FindTagEnumerateNamesFromTopToDown("MailServerType", mTreeCtrl.GetNode("\Home\MailServerList"), lServer)
                    If lServer.Count = 0 Then
                        MsgBox("メールサーバー設定がありません。メールサーバー設定の右クリックメニューからメールサーバーを追加してください。")
                        Return
                    End If
                    mTreeCtrl.FindTagEnumerateNodes("NotifyType", mContextMenu.TreeNode, lNotifyNodes)
                    mTreeCtrl.FindTagEnumerateNodes("SendMailScheduleType", mContextMenu.TreeNode, lSendMailScheduleNodes)
                    mTreeCtrl.FindTagEnumerateNodes("IfType", mContextMenu.TreeNode, lIfNodes)
                    mTreeCtrl.FindTagEnumerateNodes("FileMoveType", mContextMenu.TreeNode, lFileMoveNodes)
                    mTreeCtrl.FindTagEnumerateNodes("DeleteFileType", mContextMenu.TreeNode, lFileDeleteNodes)
                    ' The order of overrides makes DeleteFile the strongest anchor, then FileMove,
                    ' If, SendMailSchedule and Notify. The mail step is inserted before whichever
                    ' of these is found last in that order.
                    If lNotifyNodes.Count > 0 Then lIndex = CType(lNotifyNodes(0), TreeNode).Index
                    If lSendMailScheduleNodes.Count > 0 Then lIndex = CType(lSendMailScheduleNodes(0), TreeNode).Index
                    If lIfNodes.Count > 0 Then lIndex = CType(lIfNodes(0), TreeNode).Index
                    If lFileMoveNodes.Count > 0 Then lIndex = CType(lFileMoveNodes(0), TreeNode).Index
                    If lFileDeleteNodes.Count > 0 Then lIndex = CType(lFileDeleteNodes(0), TreeNode).Index
                    With mTreeCtrl
                        TreeView1.SelectedNode = .InsertNode(lIndex, mContextMenu.TreeNode.Nodes, "SendMail", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 2).Nodes, "メール送信(ファイル毎)"), "SendMail")
                    End With
                Case "AddSendMailSchedule"
                    Dim lNotifyNodes As New ArrayList
                    Dim lIndex As Integer = -1
                    mTreeCtrl.FindTagEnumerateNodes("NotifyType", mContextMenu.TreeNode, lNotifyNodes)
                    ' A scheduled mail step goes before the first Notify node, or at lIndex -1
                    ' when there is none.
                    If lNotifyNodes.Count > 0 Then lIndex = CType(lNotifyNodes(0), TreeNode).Index
                    With mTreeCtrl
                        TreeView1.SelectedNode = .InsertNode(lIndex, mContextMenu.TreeNode.Nodes, "SendMailSchedule", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 2).Nodes, "メール送信(スケジュール毎)"), "SendMailSchedule")
                    End With
                Case "AddNotify"
                    With mTreeCtrl
                        ' Notify is always appended, so it ends up after the steps that the other
                        ' cases insert in front of it.
                        TreeView1.SelectedNode = .AddNode(mContextMenu.TreeNode.Nodes, "Notify", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 2).Nodes, "通知"), "Notify")
                    End With
                Case "AddIf"
                    Dim lSendMailScheduleNodes As New ArrayList
                    Dim lNotifyNodes As New ArrayList
                    Dim lIndex As Integer = -1
                    mTreeCtrl.FindTagEnumerateNodes("NotifyType", mContextMenu.TreeNode, lNotifyNodes)
                    mTreeCtrl.FindTagEnumerateNodes("SendMailScheduleType", mContextMenu.TreeNode, lSendMailScheduleNodes)
                    ' A branch is placed like FileMove: before the first SendMailSchedule node,
                    ' else before the first Notify node.
                    If lNotifyNodes.Count > 0 Then lIndex = CType(lNotifyNodes(0), TreeNode).Index
                    If lSendMailScheduleNodes.Count > 0 Then lIndex = CType(lSendMailScheduleNodes(0), TreeNode).Index
                    With mTreeCtrl
                        TreeView1.SelectedNode = .InsertNode(lIndex, mContextMenu.TreeNode.Nodes, "If", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 2).Nodes, "条件分岐"), "If")
                    End With
                Case "RenameBatch", "RenameProc"        'バッチ名称変更(確認済み) ,プロセス名称変更(確認済み)
                    'ラベルの編集を許可
                    TreeView1.LabelEdit = True
                    '編集状態にする
                    mContextMenu.TreeNode.BeginEdit()
                Case "UpBatch", "UpProc"
                    ' The node changes places with its previous sibling. MoveNode swaps both the
                    ' tree positions and the stored settings entries.
                    MoveNode(mTreeCtrl, mSetting, mContextMenu.TreeNode, mContextMenu.TreeNode.Parent.Nodes(mContextMenu.TreeNode.Index - 1))
                Case "DownBatch", "DownProc"        'バッチ下へ(確認済み) ,プロセス下へ(確認済み)
                    MoveNode(mTreeCtrl, mSetting, mContextMenu.TreeNode, mContextMenu.TreeNode.Parent.Nodes(mContextMenu.TreeNode.Index + 1))
                Case "CopyBatch"
                    '先に選択されているノードのパネルの内容を取得
                    mTreeCtrl.SavePanelOfSelectedNode(Me, mSetting, TreeView1.SelectedNode)
                    Dim lTree As New TreeViewSaveLoadForTreeDBClass(TreeView1)
                    lTree.TreeData = mSetting
                    ' This writes the current tree into mSetting, so the stored data matches what
                    ' is on screen before it is copied.
                    lTree.Save()
                    'メインのデータをテンポラリにコピー
                    Dim lBatchSetting As TreeDBClass = mSetting.ThreadOfPath(mTreeCtrl.GetFullPathOfKey(mContextMenu.TreeNode))
                    'テンポラリをクリアする
                    mSetting.CreateThread("temp").Clear()

                    'コピーの始点パスをファイルフォルダ内のパスから相対パスを作成し、末尾に\を付与する
                    Dim wCopyFromPath As String = mTreeCtrl.GetFullPathOfKey(mContextMenu.TreeNode) + "\"
                    'コピーの終点パスを作成する
                    Dim wCopyToPath As String = "\temp\" + lBatchSetting.Name + "\"

                    'メインからテンポラリにコピーをする
                    mSetting.CopyThread(wCopyFromPath, wCopyToPath)

                    ' The copied batch receives a "バッチ" text numbered against the nodes under
                    ' GetNode's level-1 node, the same numbering AddBatch uses, so its label
                    ' differs from the original.
                    mSetting.Thread("temp").ThreadOfNumber(1).AddData(mTreeCtrl.GetUniqueTextOfNoInAllNode(mTreeCtrl.GetNode(mContextMenu.TreeNode, 1).Nodes, "バッチ"), "Text")

                    'ストリングへ変換
                    Dim wDataSaveLoad As New DataSaveLoadForTreeDBClass()
                    Dim wStr As String = wDataSaveLoad.GetSaveString(mSetting.Thread("temp"), "eDocMonitor2SettingProc")
                    ' Position 3 makes PasteProc append the copy as the last sibling of the batch
                    ' the menu was opened on.
                    PasteProc(wStr, 3)
            End Select
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Appends a mail server under the menu's node, numbered against the nodes under GetNode's
    ''' level-1 node.
    ''' </summary>
    Private Sub AddMailServer()
        With mTreeCtrl
            TreeView1.SelectedNode = .AddNode(mContextMenu.TreeNode.Nodes, "MailServer", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 1).Nodes, "メールサーバー"), "MailServer")
        End With
    End Sub
    ''' <summary>
    ''' Builds a new batch with a default skeleton: a conversion step, a "正常の場合" branch and an
    ''' "エラーの場合" branch each holding a file move, and a final Notify. Each name is computed after
    ''' the previous node is added, so it is checked against the nodes already created.
    ''' </summary>
    Private Sub AddBatch()
        Dim lNodeBatch As TreeNode
        Dim lNodeIf As TreeNode
        Dim lNodeIfError As TreeNode
        With mTreeCtrl
            lNodeBatch = .AddNode(mContextMenu.TreeNode.Nodes, "Batch", .GetUniqueTextOfNoInAllNode(.GetNode(mContextMenu.TreeNode, 1).Nodes, "バッチ"), "Batch")
            ' Each assignment to SelectedNode raises TreeView1_AfterSelect, which runs ChangePanel
            ' for the node just added.
            TreeView1.SelectedNode = lNodeBatch
        End With
        With mTreeCtrl
            TreeView1.SelectedNode = .AddNode(lNodeBatch.Nodes, "ConvertXdw", .GetUniqueTextOfNoInAllNode(.GetNode(lNodeBatch, 2).Nodes, "DocuWorks文書変換"), "ConvertXdw")
        End With
        With mTreeCtrl
            lNodeIf = .AddNode(lNodeBatch.Nodes, "If", .GetUniqueTextOfNoInAllNode(.GetNode(lNodeBatch, 2).Nodes, "正常の場合"), "If")
            TreeView1.SelectedNode = lNodeIf
        End With
        With mTreeCtrl
            ' The file move is a child of the If node, but its name is still made unique against
            ' the batch-level node from GetNode(lNodeBatch, 2).
            TreeView1.SelectedNode = .AddNode(lNodeIf.Nodes, "FileMove", .GetUniqueTextOfNoInAllNode(.GetNode(lNodeBatch, 2).Nodes, "ファイル移動"), "FileMove")
        End With
        With mTreeCtrl
            lNodeIfError = .AddNode(lNodeBatch.Nodes, "If", .GetUniqueTextOfNoInAllNode(.GetNode(lNodeBatch, 2).Nodes, "エラーの場合"), "If")
            TreeView1.SelectedNode = lNodeIfError
        End With
        With mTreeCtrl
            TreeView1.SelectedNode = .AddNode(lNodeIfError.Nodes, "FileMove", .GetUniqueTextOfNoInAllNode(.GetNode(lNodeBatch, 2).Nodes, "ファイル移動"), "FileMove")
        End With
        With mTreeCtrl
            TreeView1.SelectedNode = .AddNode(lNodeBatch.Nodes, "Notify", .GetUniqueTextOfNoInAllNode(.GetNode(lNodeBatch, 2).Nodes, "通知"), "Notify")
        End With
        ' After the children are created, the batch itself is selected again and fully expanded,
        ' so its panel is the one left showing.
        TreeView1.SelectedNode = lNodeBatch
        TreeView1.SelectedNode.ExpandAll()
    End Sub

    ''' <summary>
    ''' Creates one AppMacroMenuClass and shares its ContextMenuStrip among the form's path, mail
    ''' and message text boxes. It then removes their own menus and fills the strip with the default
    ''' text box items, a separator and the custom items.
    ''' </summary>
    Private Sub CreateContextMenuMacro()
        mMacroContextMenu = New AppMacroMenuClass(Me, mSetting)

        txtCommonLogFile.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtCommonErrLogFile.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtBatchErrLogFile.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtBatchErrLogFile.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtWatchFolder.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtWatchFolderSearchFile.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtBatchLogFile.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtBatchErrLogFile.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtMailServerSmtpServer.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtMoveCopyFolderTo.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtMoveCopyRename.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtConvertXdwToFolder.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtConvertXdwRename.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtConvertXdwSizeFile.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtNotifyWindowMessage.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtNotifyBalloonMessage.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtNotifySound.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtSendMailTo.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtSendMailFrom.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtSendMailSubject.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtSendMailBody.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtSendMailCc.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        txtSendMailBcc.ContextMenuStrip = mMacroContextMenu.ContextMenuStrip
        ' This must come after the assignments above, because ClearOwnMenuOfTextBox finds the
        ' boxes by comparing their strip with the macro strip.
        ClearOwnMenuOfTextBox(Controls)

        With mMacroContextMenu
            ' The strip is emptied before filling, so its items do not pile up if this runs again.
            .MenuItemClear()
            'デフォルトのテキストボックスのそれを呼び出し
            .AddDefaultMenuOfTextBox()

            'セパレータ
            .AddSeparator(Nothing, "")

            'カスタムのテキストボックスのそれを作成
            .AddCustomMenuOfTextBox()
        End With
    End Sub

    ''' <summary>
    ''' Mono gives each TextBox a ContextMenu of its own, which is shown instead of its
    ''' ContextMenuStrip: it is dropped where the macro menu is set.
    ''' </summary>
    Private Sub ClearOwnMenuOfTextBox(ByVal vControls As Control.ControlCollection)
        For Each lControl As Control In vControls
            ' Only controls holding exactly the macro strip lose their ContextMenu. The recursive
            ' call reaches text boxes nested inside panels and other containers.
            If lControl.ContextMenuStrip Is mMacroContextMenu.ContextMenuStrip Then lControl.ContextMenu = Nothing
            ClearOwnMenuOfTextBox(lControl.Controls)
        Next
    End Sub

    ''' <summary>
    ''' Swaps two sibling nodes in the tree and in the settings, keeping the expanded state of both
    ''' subtrees and the menu in step with the new position.
    ''' </summary>
    Private Sub MoveNode(aTreeCtrl As TreeAndPanelContorlForTreeDBClass, aSetting As TreeDBClass, aNode1 As TreeNode, aNode2 As TreeNode)
        Dim lTree As New TreeViewSaveLoadClass(TreeView1)
        '移動前の展開状態をテンポラリに保存
        lTree.SaveTreeViewExpanded(aNode1.Nodes)
        lTree.SaveTreeViewExpanded(aNode2.Nodes)
        aTreeCtrl.MoveNode(aNode1, aNode2)
        'テンポラリから展開状態を復元
        lTree.LoadTreeViewExpanded()
        ' Both nodes share one parent, so aNode1.Parent locates the settings thread whose entries,
        ' keyed by the node names, are exchanged to match the tree.
        aSetting.ThreadOfPath(aTreeCtrl.GetFullPathOfKey(aNode1.Parent)).SwapData(aNode1.Name, aNode2.Name)
        'コンテキストメニューを作成
        CreateContextMenu(aNode1)
        'コンテキストメニューをセット
        TreeView1.ContextMenuStrip = mContextMenu.ContextMenuStrip
        aNode1.EnsureVisible()
    End Sub

    ''' <summary>
    ''' Inserts a serialized process string into the settings next to, under or after the menu's
    ''' node, then loads that entry into the tree and selects the new node. Position 0 means before
    ''' the node, 1 after it, 2 as its last child, and 3 as the last sibling.
    ''' </summary>
    Private Sub PasteProc(setting As String, position As Integer)
        Dim wSetting As TreeDBClass = mSetting.ThreadOfPath(mTreeCtrl.GetFullPathOfKey(mContextMenu.TreeNode))

        Dim lTree As New TreeViewSaveLoadForTreeDBClass(TreeView1)
        'TreeDBClassのデータに含まれる情報をすべて表示しているパネル内の設定としてTreeDBClassに保存する
        mTreeCtrl.SavePanelOfSelectedNode(Me, mSetting, TreeView1.SelectedNode)
        '挿入
        Dim lDataSaveLoad As New DataSaveLoadForTreeDBClass
        If position = 2 Then '子供として最後
            ' Count + 1 is one past the last entry, so the data is appended. ThreadOfNumber(Count)
            ' then addresses that new last entry.
            lDataSaveLoad.InsertLoadString(wSetting, setting, "eDocMonitor2SettingProc", wSetting.Count + 1)
            lTree.TreeData = wSetting.ThreadOfNumber(wSetting.Count)

        ElseIf position = 3 Then '最後
            lDataSaveLoad.InsertLoadString(wSetting.Parent, setting, "eDocMonitor2SettingProc", wSetting.Parent.Count + 1)
            lTree.TreeData = wSetting.Parent.ThreadOfNumber(wSetting.Parent.Count)
        Else
            ' The parent's entry for this node's name is used as its number, plus position.
            ' Example: for number 3, position 0 inserts at 3 (before it) and position 1 inserts at
            ' 4 (after it).
            lDataSaveLoad.InsertLoadString(wSetting.Parent, setting, "eDocMonitor2SettingProc", CInt(wSetting.Parent(wSetting.Name) + position))
            lTree.TreeData = wSetting.Parent.ThreadOfNumber(CInt(wSetting.Parent(wSetting.Name) + position))

        End If
        ' Only the newly inserted settings entry is loaded, added under the parent of the selected
        ' node.
        lTree.Load(TreeView1.SelectedNode.Parent, TreeViewSaveLoadForTreeDBClass.eCreateMode.Add)
        With mTreeCtrl
            ' The new node is found from the original node's key: its previous or next sibling for
            ' positions 0 and 1, its last child for 2, and its parent's last child for 3.
            If position = 0 Then
                TreeView1.SelectedNode = .GetNode(wSetting.GetPathOfKey).PrevNode
            ElseIf position = 1 Then
                TreeView1.SelectedNode = .GetNode(wSetting.GetPathOfKey).NextNode
            ElseIf position = 2 Then
                TreeView1.SelectedNode = .GetNode(wSetting.GetPathOfKey).LastNode
            ElseIf position = 3 Then
                TreeView1.SelectedNode = .GetNode(wSetting.GetPathOfKey).Parent.LastNode
            End If
        End With

    End Sub

#End Region

#Region "ツリー"
    ''' <summary>
    ''' Left or right, the node under the cursor becomes selected. A right-click also builds and
    ''' shows that node's menu at the click point. Clicks on empty space do nothing.
    ''' </summary>
    Private Sub TreeView1_MouseClick(sender As Object, e As MouseEventArgs) Handles TreeView1.MouseClick

        Try
            'まず選択中のノードを移動
            If TreeView1.GetNodeAt(e.X, e.Y) Is Nothing Then Exit Sub
            ' Selecting before building the menu makes a right-click act on the node under the
            ' cursor, and AfterSelect shows that node's panel.
            TreeView1.SelectedNode = TreeView1.GetNodeAt(e.X, e.Y)
            If e.Button = Windows.Forms.MouseButtons.Right Then
                'コンテクストメニューを作成
                CreateContextMenu(TreeView1.SelectedNode)
                ' The Home node yields no menu, so nothing is shown for it.
                If Not mContextMenu Is Nothing Then
                    '作成したコンテクストメニューをセット
                    TreeView1.ContextMenuStrip = mContextMenu.ContextMenuStrip
                    'コンテキストメニューを表示する
                    mContextMenu.ContextMenuStrip.Show(TreeView1, New System.Drawing.Point(e.X, e.Y))
                End If
            End If
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Shows the panel for the selected node and refreshes the tree's context menu to match it.
    ''' </summary>
    Private Sub TreeView1_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles TreeView1.AfterSelect

        Try
            'ノードが選択された時の操作
            'パネルを表示
            mTreeCtrl.ChangePanel(Me, e.Node, mSetting)

            ' While the menu is showing, mContextMenu is left alone, so its TreeNode still names
            ' the node it was opened on even when a command changes the selection.
            If ((mContextMenu Is Nothing) Or (Not mContextMenu Is Nothing AndAlso mContextMenu.IsShowing = False)) Then
                'コンテクストメニューを作成
                CreateContextMenu(TreeView1.SelectedNode)
                If Not mContextMenu Is Nothing Then
                    '作成したコンテクストメニューをセット
                    TreeView1.ContextMenuStrip = mContextMenu.ContextMenuStrip
                Else
                    'クリアする
                    TreeView1.ContextMenuStrip = Nothing
                End If
                'ツリーにフォーカスを戻す
                TreeView1.Focus()
            End If
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Chooses the menu builder by node Tag. Home clears mContextMenu. If nodes get their own menu,
    ''' and other process steps share one. A Tag not listed leaves mContextMenu as it was.
    ''' </summary>
    Private Sub CreateContextMenu(vNode As TreeNode)
        If vNode.Tag = "HomeType" Then
            mContextMenu = Nothing
        ElseIf vNode.Tag = "MailServerListType" Then
            CreateContextMenuMailServerList(vNode)
        ElseIf vNode.Tag = "MailServerType" Then
            CreateContextMenuMailServer(vNode)
        ElseIf vNode.Tag = "BatchListType" Then
            CreateContextMenuBatchList(vNode)
        ElseIf vNode.Tag = "BatchType" Then
            CreateContextMenuBatch(vNode)
        ElseIf vNode.Tag = "IfType" Then
            CreateContextMenuIf(vNode)
        ElseIf vNode.Tag = "FileMoveType" OrElse vNode.Tag = "FileCopyType" OrElse vNode.Tag = "DeleteFileType" OrElse vNode.Tag = "ConvertXdwType" OrElse vNode.Tag = "SendMailType" OrElse vNode.Tag = "IfType" Then
            CreateContextMenuProc(vNode)
        ElseIf vNode.Tag = "NotifyType" Then
            CreateContextMenuProcNotify(vNode)
        ElseIf vNode.Tag = "SendMailScheduleType" Then
            CreateContextMenuProcSendMailSchedule(vNode)
        End If
    End Sub

    Private Sub TreeView1_AfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles TreeView1.AfterLabelEdit

        Try
            'ノードのラベルの編集後の処理
            If Not e.Label Is Nothing Then
                ' Batch and mail server names must be unique among their siblings. Other nodes are
                ' checked against every node under GetNode's level-2 node, the same range the Add
                ' commands number against. A clash sets CancelEdit, so the old label stays.
                If e.Node.Tag = "BatchType" OrElse e.Node.Tag = "MailServerType" Then
                    'バッチの名前変更時のみ行う処理
                    If mTreeCtrl.ExistsUniqueText(e.Node.Parent.Nodes, e.Label) Then
                        mMsg.MessageOut("既に使用されている名前です。", "Err")
                        e.CancelEdit = True
                    End If
                Else
                    'プロセスの名前変更時の処理
                    If mTreeCtrl.ExistsUniqueTextInAllNode(mTreeCtrl.GetNode(e.Node, 2).Nodes, e.Label) Then
                        mMsg.MessageOut("既に使用されている名前です。", "Err")
                        e.CancelEdit = True
                    End If
                End If
                ' Label editing is switched off once a label has been committed, so later clicks
                ' on a node do not start an edit.
                TreeView1.LabelEdit = False
            End If
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try

    End Sub
#End Region

#End Region

#Region "関数"
    ''' <summary>
    ''' Points mSetting at gConfig. Every handler in this file reads and writes settings through
    ''' mSetting, so this has to run before any of them.
    ''' </summary>
    Private Sub LoadSetting()

        mSetting = gConfig
    End Sub
#End Region

End Class
