' Defines the load and close behaviour of the configuration form and the right-click menus for its
' tree nodes. On load it sizes the form, sets up message and tab helpers, and starts an SQLite
' transaction on mSetting. It then maps each node type to a detail panel and to the control names
' shown there, and registers node types with their icons. Next it loads the saved tree, builds a
' default tree when nothing was loaded, and makes sure the mail server list node exists. Closing
' saves the form settings and rolls back that transaction. Each CreateContextMenu method swaps the
' one shared mContextMenu for a new menu suited to the clicked node.
Option Strict On

Imports VB = Microsoft.VisualBasic
Imports BelvoRo.Control
Imports BelvoRo.Tool

Partial Public Class FormConfig
    Inherits System.Windows.Forms.Form

#Region "基本ページ"
    ''' <summary>
    ''' Tree helper that links TreeView1 nodes to the panels registered in FormConfig_Load; all node
    ''' lookup, insertion and panel switching in this form goes through it.
    ''' </summary>
    Private WithEvents mTreeCtrl As TreeAndPanelContorlForTreeDBClass

    ''' <summary>
    ''' メッセージコントロール
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents mMsg As MessageControlClass

    ''' <summary>
    ''' Counterpart of FormConfig_Load: it ends the transaction that load opened and clears the
    ''' global form reference.
    ''' </summary>
    Private Sub FormConfig_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' The steps share one Try and run in order, so an exception from SaveFormSetting skips the
        ' rollback, the DialogResult and the reset of gFormConfig.
        Try
            SaveFormSetting()
            ' Rolls back the transaction begun in FormConfig_Load, so any change made through
            ' mSetting.Sqlite since then that was not committed is discarded when the form closes.
            mSetting.Sqlite.Rollback()

            ' The form always reports Cancel on close, whatever was edited.
            Me.DialogResult = DialogResult.Cancel
            ' Clears the global reference so that code checking gFormConfig no longer sees this
            ' closed form.
            gFormConfig = Nothing
        Catch ex As Exception
            ' Any failure while closing goes to ErrorMessage instead of interrupting the close.
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' フォームロード
    ''' 
    ''' 画面サイズの変更
    ''' DBファイルオープン
    ''' 画面レイアウト設定
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub FormConfig_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' The order is significant: helpers and settings come first, then the transaction, then
        ' panels, control groups, nodes and icons, and only then is the tree loaded. Personal
        ' settings are applied last, over the finished layout.
        Try
            '画面サイズ設定
            Me.Width = 640
            ' The form always opens at a fixed 640 by 460, whatever size it had before, until
            ' LoadFormSetting at the end of load applies saved settings.
            Me.Height = 460

            '画面分割設定
            With SplitContainer1
                ' The left panel holds the tree and the right panel holds the detail panels. The
                ' splitter starts at 260, which keeps the left side above its 150 minimum.
                .Panel1MinSize = 150
                .Panel2MinSize = 460
                .SplitterDistance = 260
            End With

            ' Manages the tab pages of tabCommon, the tab control on the home panel.
            mTabPageManager = New TabPageManagerClass(tabCommon)
            '常に表示するタブコントロールを設定してください

            mMsg = New MessageControlClass()
            ' Registers one message target under "Err"/"MsgBox1": an OK-only message box with an
            ' error icon, owned by this form.
            With mMsg
                .Form = Me
                .RegisterObject("Err", "MsgBox1", _
                               New MsgboxMessage("eDocMonitor2", _
                                                  MessageBoxButtons.OK, MessageBoxIcon.Error, Me))
            End With

            '設定ファイルをロードする
            LoadSetting()

            'ポップアップメニュー(メールサーバー用)
            CreateContextMenuMacro()

            ' Every step after this point, including the tree load and the node insertion below,
            ' runs inside this transaction. FormConfig_Closed rolls it back.
            mSetting.Sqlite.BeginTransaction()

            '実行条件treeviewCtrl
            mTreeCtrl = New TreeAndPanelContorlForTreeDBClass(Me, TreeView1)

            ' Called before any panel or group is registered, on the same mTreeCtrl that the
            ' registrations below use.
            mTreeCtrl.CreateControlSaveLoad(Me)


            ' RegisterPanel maps a node type name to the panel shown for it. Several types can
            ' share one panel: FileMove and FileCopy both use PanelMoveCopy, and SendMail and
            ' SendMailSchedule both use PanelSendMail.
            With mTreeCtrl
                .RegisterPanel("HomeType", PanelHome)
                .RegisterPanel("MailServerListType", PanelMailServerList)
                .RegisterPanel("MailServerType", PanelMailServer)
                .RegisterPanel("BatchListType", PanelBatchList)
                .RegisterPanel("BatchType", PanelBatch)
                .RegisterPanel("FileMoveType", PanelMoveCopy)
                .RegisterPanel("FileCopyType", PanelMoveCopy)
                .RegisterPanel("ConvertXdwType", PanelConvertXdw)
                .RegisterPanel("SendMailType", PanelSendMail)
                .RegisterPanel("SendMailScheduleType", PanelSendMail)
                .RegisterPanel("DeleteFileType", PanelDeleteFile)
                .RegisterPanel("NotifyType", PanelNotify)
                .RegisterPanel("IfType", PanelIf)

                ' Runs once every type has its panel.
                .FillAllPanel()

                ' Each group lists, by name, the controls tied to one node type. A name must match
                ' a control on the form exactly.
                With .Ctrl.Group("HomeType")
                    .AddControlName("tabCommon")
                    .AddControlName("chkCommonNotListClearBeforeSearch")
                    .AddControlName("chkCommonIconDisable")
                    .AddControlName("chkCommonWriteLog")
                    .AddControlName("cboCommonLogMaxLine")
                    .AddControlName("cboCommonLogAppendType")
                    .AddControlName("txtCommonLogCyclicMax")
                    .AddControlName("rdoCommonLogCyclic")
                    .AddControlName("rdoCommonLogAppend")
                    .AddControlName("txtCommonErrLogFile")
                    .AddControlName("txtCommonLogFile")
                    .AddControlName("splGlobalData")
                    .AddControlName("livGlobalDataList")
                    .AddControlName("txtGlobalDataName")
                    .AddControlName("chkGlobalDataMultiLine")
                    .AddControlName("txtGlobalDataString")
                    .AddControlName("chkCommonNotifyIcon")
                    .AddControlName("chkCommonTimerStart")
                    .AddControlName("chkCommonStartMinimize")
                    .AddControlName("chkCommonEndQuestion")

                End With

                ' MailServerListType is created with no controls, so that node type has a group
                ' but nothing listed in it.
                With .Ctrl.Group("MailServerListType")
                End With

                ' Each listed control must sit on PanelMailServer, the panel registered for this
                ' type.
                With .Ctrl.Group("MailServerType")
                    .AddControlName("txtMailServerSmtpServer")
                    .AddControlName("txtMailServerSmtpPort")
                    .AddControlName("chkMailServerSmtpAuth")
                    .AddControlName("txtMailServerSmtpAuthUser")
                    .AddControlName("cboMailServerSmtpAuthMode")
                    .AddControlName("cboMailServerSecureType")
                    .AddControlName("chkMailServerNoCheckHost")
                    .AddControlName("txtMailServerTestTo")
                    .AddControlName("txtMailServerTestFrom")
                    .AddControlName("txtMailServerTestSubject")
                    .AddControlName("txtMailServerTestBody")
                End With

                ' BatchListType is left empty, the same as MailServerListType.
                With .Ctrl.Group("BatchListType")
                End With

                ' BatchType lists its tab and split controls alongside the settings inside them.
                ' These cover loop sorting, log options, the target process, time and interval
                ' schedules, and the watch folder.
                With .Ctrl.Group("BatchType")
                    .AddControlName("tabBatch")
                    .AddControlName("cboLoopFileSortOrder")
                    .AddControlName("cboLoopFileSortTarget")
                    .AddControlName("chkLoopFileSort")
                    .AddControlName("chkLoopFileErrCatch")
                    .AddControlName("chkWriteLogNoFile")

                    .AddControlName("cboBatchLogAppendType")
                    .AddControlName("txtBatchLogCyclicMax")
                    .AddControlName("rdoBatchLogAppend")
                    .AddControlName("rdoBatchLogCyclic")
                    .AddControlName("txtBatchErrLogFile")
                    .AddControlName("txtBatchLogFile")
                    .AddControlName("cboBatchLog")

                    .AddControlName("splitBatch")
                    .AddControlName("cmbTargetProc")

                    .AddControlName("lstTime")
                    .AddControlName("txtTime")
                    .AddControlName("lstOutInterval")
                    .AddControlName("txtOutEndTime")
                    .AddControlName("txtOutStartTime")
                    .AddControlName("txtIntervalSecond")
                    .AddControlName("txtIntervalMinute")
                    .AddControlName("txtIntervalHour")
                    .AddControlName("rdoScheduleTime")
                    .AddControlName("rdoScheduleInterval")

                    .AddControlName("txtWatchFolderSearchFile")
                    .AddControlName("chkWatchUnderFolder")
                    .AddControlName("txtWatchFolder")
                    .AddControlName("livWatchFolder")
                    .AddControlName("splitWathcFolder")

                End With
                ' Sets SaveListItems on the options for the two schedule list boxes, lstTime and
                ' lstOutInterval, both of which belong to the BatchType group.
                .Ctrl.AddListBoxOption("lstTime").SaveListItems = True
                .Ctrl.AddListBoxOption("lstOutInterval").SaveListItems = True

                ' FileMoveType and FileCopyType list the same four controls because both types use
                ' PanelMoveCopy.
                With .Ctrl.Group("FileMoveType")
                    .AddControlName("txtMoveCopyFolderTo")
                    .AddControlName("chkMoveCopyRename")
                    .AddControlName("txtMoveCopyRename")
                    .AddControlName("cboMoveCopyOverlap")
                End With

                With .Ctrl.Group("FileCopyType")
                    .AddControlName("txtMoveCopyFolderTo")
                    .AddControlName("chkMoveCopyRename")
                    .AddControlName("txtMoveCopyRename")
                    .AddControlName("cboMoveCopyOverlap")
                End With

                ' Controls for the ConvertXdwType node type, all on PanelConvertXdw.
                With .Ctrl.Group("ConvertXdwType")
                    .AddControlName("txtConvertXdwToFolder")
                    .AddControlName("chkConvertXdwRename")
                    .AddControlName("txtConvertXdwRename")
                    .AddControlName("cboConvertXdwOverlap")
                    .AddControlName("cboConvertXdwCompress")
                    .AddControlName("cboConvertXdwSizePattern")
                    .AddControlName("cboConvertXdwSizeSelect")
                    .AddControlName("chkConvertXdwSizeFile")
                    .AddControlName("txtConvertXdwSizeFile")
                    .AddControlName("chkConvertXdwAutoRotation")
                End With

                ' SendMailType and SendMailScheduleType list the same controls because both types
                ' use PanelSendMail.
                With .Ctrl.Group("SendMailType")
                    .AddControlName("tabSendMail")

                    .AddControlName("cboSendMailSmtpServer")
                    .AddControlName("txtSendMailTo")
                    .AddControlName("txtSendMailFrom")
                    .AddControlName("txtSendMailSubject")
                    .AddControlName("txtSendMailBody")
                    .AddControlName("txtSendMailCc")
                    .AddControlName("txtSendMailBcc")
                    .AddControlName("cboSendMailTiming")
                    .AddControlName("cboSendMailAttachFile")
                    .AddControlName("cboSendMailTarget")
                    .AddControlName("cboSendMailTargetSetting")

                End With
                With .Ctrl.Group("SendMailScheduleType")
                    .AddControlName("tabSendMail")

                    .AddControlName("cboSendMailSmtpServer")
                    .AddControlName("txtSendMailTo")
                    .AddControlName("txtSendMailFrom")
                    .AddControlName("txtSendMailSubject")
                    .AddControlName("txtSendMailBody")
                    .AddControlName("txtSendMailCc")
                    .AddControlName("txtSendMailBcc")
                    .AddControlName("cboSendMailTiming")
                    .AddControlName("cboSendMailAttachFile")
                    .AddControlName("cboSendMailTarget")
                    .AddControlName("cboSendMailTargetSetting")

                End With


                ' Called without With or AddControlName, so DeleteFileType gets a group with no
                ' control names.
                .Ctrl.Group("DeleteFileType")

                ' Controls for notification by window, balloon and sound.
                With .Ctrl.Group("NotifyType")
                    .AddControlName("chkNotifyWindow")
                    .AddControlName("chkNotifyWindowDispTime")
                    .AddControlName("txtNotifyWindowDispTime")
                    .AddControlName("txtNotifyWindowMessage")
                    .AddControlName("chkNotifyBalloon")
                    .AddControlName("txtNotifyBalloonMessage")
                    .AddControlName("chkNotifySound")
                    .AddControlName("txtNotifySound")
                    .AddControlName("chkNotifySoundAll")

                End With

                ' Controls for the If node type, shown on PanelIf.
                With .Ctrl.Group("IfType")
                    .AddControlName("lstIfProcList")
                    .AddControlName("cboIfAndOr")
                    .AddControlName("cboIfOkNg")
                End With

                '
                ' ノードとパネル情報を登録
                '
                .RegisterNode("Home", "HomeType", "Home16", "")
                ' Arguments are the node name, its type (which must match a RegisterPanel name
                ' above) and an image key. Each image key must be one of the ImageList1 keys added
                ' below.
                .RegisterNode("MailServerList", "MailServerListType", "Mail16", "")
                .RegisterNode("MailServer", "MailServerType", "Mail16", "")
                .RegisterNode("BatchList", "BatchListType", "Batch16", "")
                ' Batch nodes use the Batch16 image, the same as BatchList.
                .RegisterNode("Batch", "BatchType", "Batch16", "")
                .RegisterNode("FileMove", "FileMoveType", "Move16", "")
                .RegisterNode("FileCopy", "FileCopyType", "Copy16", "")
                .RegisterNode("ConvertXdw", "ConvertXdwType", "Xdw16", "")
                ' Mail16 is shared by MailServerList, MailServer, SendMail and SendMailSchedule.
                .RegisterNode("SendMail", "SendMailType", "Mail16", "")
                .RegisterNode("SendMailSchedule", "SendMailScheduleType", "Mail16", "")
                .RegisterNode("DeleteFile", "DeleteFileType", "DeleteFile16", "")
                .RegisterNode("Notify", "NotifyType", "Info16", "")
                ' The last of the thirteen node registrations, one for each registered panel type.
                .RegisterNode("If", "IfType", "If16", "")


                ' Base key name that mTreeCtrl uses for its saved data.
                .BaseKeyName = "設定"


                '
                ' アイコンをImageListに登録
                '
                With ImageList1.Images
                    'ノードタイプ
                    .Add("Home16", My.Resources.Home16)
                    ' Keys here are the image keys passed to RegisterNode above, so a node can
                    ' find its icon by key.
                    .Add("Batch16", My.Resources.BATCH16)
                    .Add("Mail16", My.Resources.Mail16)
                    .Add("Xdw16", My.Resources.Xdw16)
                    .Add("Move16", My.Resources.Move16)
                    .Add("Copy16", My.Resources.Copy16)
                    .Add("Xdw16", My.Resources.Xdw16)
                    .Add("DeleteFile16", My.Resources.DeleteFile16)
                    .Add("Info16", My.Resources.Info16)
                    .Add("If16", My.Resources.If16)
                End With

                ' Loads the saved tree from mSetting into TreeView1 in Add mode. This needs every
                ' panel, group and node registration above to be in place first.
                Dim loadTree As New TreeViewSaveLoadForTreeDBClass(TreeView1, Nothing)
                loadTree.TreeData = mSetting
                loadTree.Load(Nothing, TreeViewSaveLoadForTreeDBClass.eCreateMode.Add, False, "")


                'ツリービュー設定
                If TreeView1.Nodes.Count = 0 Then
                    ' Runs only when the load produced no nodes. It builds the default tree: a
                    ' Home root titled 共通設定 with the mail server list and batch list nodes under
                    ' it.
                    Dim n As System.Windows.Forms.TreeNode
                    'Home
                    n = mTreeCtrl.AddNode(TreeView1.Nodes, "Home", "共通設定", "Home")
                    'メールサーバー設定
                    mTreeCtrl.AddNode(n.Nodes, "MailServerList", "メールサーバー設定", "MailServerList")
                    'バッチ設定
                    mTreeCtrl.AddNode(n.Nodes, "BatchList", "バッチ設定", "BatchList")

                    ' Selects and expands the new Home node so that both children show at once.
                    TreeView1.SelectedNode = n
                    n.ExpandAll()
                End If

                With mTreeCtrl
                    ' Runs on every load. If a loaded Home node has no MailServerList child, one
                    ' is inserted at index 1 of Home's children. The default tree built above
                    ' already has one, so nothing is added in that case.
                    If .ExistsUniqueName(.GetNode("\Home").Nodes, "MailServerList", "") = False Then
                        .InsertNode(1, .GetNode("\Home").Nodes, "MailServerList", "メールサーバー設定", "MailServerList")
                    End If

                End With

                ' Restores the selected node from the root path "\" once the tree is complete.
                loadTree.LoadSelectedNode("\", "")

            End With

            '個人設定をロードする
            LoadFormSetting()

        Catch ex As Exception
            ' An exception at any step is reported here and skips the steps after it, including
            ' LoadFormSetting.
            ErrorMessage(ex)
        End Try

    End Sub

    ''' <summary>
    ''' ポップアップメニュー設定
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CreateContextMenuMailServerList(ByVal vTreeNode As TreeNode)
        ' Every menu item's click is routed to ContextMenu_Click. The same delegate setup is
        ' repeated in each CreateContextMenu method.
        Dim d As New BaseContextMenuClass.dClick(AddressOf ContextMenu_Click)

        ' mContextMenu is replaced on every call, so only the menu for the latest node is kept.
        ' Clearing the items first keeps entries from an earlier menu out of this one.
        mContextMenu = New AppConfigMenuClass(Me, vTreeNode, mTreeCtrl)
        With mContextMenu
            .MenuItemClear()
            .AddCustomMenuOfMailServerListNode(d)
        End With
    End Sub

    ''' <summary>
    ''' Builds the right-click menu for a batch list node.
    ''' </summary>
    Private Sub CreateContextMenuBatchList(ByVal vTreeNode As TreeNode)
        Dim d As New BaseContextMenuClass.dClick(AddressOf ContextMenu_Click)

        mContextMenu = New AppConfigMenuClass(Me, vTreeNode, mTreeCtrl)
        With mContextMenu
            .MenuItemClear()
            .AddCustomMenuOfBatchListNode(d)
        End With
    End Sub
    ''' <summary>
    ''' Batch and If nodes share AddCustomMenuOfBatchNode. The second argument, "Batch" or "If",
    ''' tells the two apart.
    ''' </summary>
    Private Sub CreateContextMenuBatch(ByVal vTreeNode As TreeNode)
        Dim d As New BaseContextMenuClass.dClick(AddressOf ContextMenu_Click)

        mContextMenu = New AppConfigMenuClass(Me, vTreeNode, mTreeCtrl)
        With mContextMenu
            .MenuItemClear()
            .AddCustomMenuOfBatchNode(d, "Batch", vTreeNode)
        End With
    End Sub
    ''' <summary>
    ''' Same as CreateContextMenuBatch, but passes "If" for If nodes.
    ''' </summary>
    Private Sub CreateContextMenuIf(ByVal vTreeNode As TreeNode)
        Dim d As New BaseContextMenuClass.dClick(AddressOf ContextMenu_Click)

        mContextMenu = New AppConfigMenuClass(Me, vTreeNode, mTreeCtrl)
        With mContextMenu
            .MenuItemClear()
            .AddCustomMenuOfBatchNode(d, "If", vTreeNode)
        End With
    End Sub
    ''' <summary>
    ''' Builds the menu for a single mail server node. Unlike the Batch and Proc menus, it passes
    ''' only the click delegate.
    ''' </summary>
    Private Sub CreateContextMenuMailServer(ByVal vTreeNode As TreeNode)
        Dim d As New BaseContextMenuClass.dClick(AddressOf ContextMenu_Click)

        mContextMenu = New AppConfigMenuClass(Me, vTreeNode, mTreeCtrl)
        With mContextMenu
            .MenuItemClear()
            .AddCustomMenuOfMailServerNode(d)
        End With
    End Sub

    ''' <summary>
    ''' Process nodes also get the clicked node, so the menu can depend on it.
    ''' </summary>
    Private Sub CreateContextMenuProc(ByVal vTreeNode As TreeNode)
        Dim d As New BaseContextMenuClass.dClick(AddressOf ContextMenu_Click)

        mContextMenu = New AppConfigMenuClass(Me, vTreeNode, mTreeCtrl)
        With mContextMenu
            .MenuItemClear()
            .AddCustomMenuOfProcNode(d, vTreeNode)
        End With
    End Sub
    ''' <summary>
    ''' Notify nodes use their own process menu, built from the click delegate alone.
    ''' </summary>
    Private Sub CreateContextMenuProcNotify(ByVal vTreeNode As TreeNode)
        Dim d As New BaseContextMenuClass.dClick(AddressOf ContextMenu_Click)

        mContextMenu = New AppConfigMenuClass(Me, vTreeNode, mTreeCtrl)
        With mContextMenu
            .MenuItemClear()
            .AddCustomMenuOfProcNodeForNotify(d) '14/6/4
        End With
    End Sub
    ''' <summary>
    ''' Send-mail schedule nodes use their own process menu, built the same way as the Notify menu.
    ''' </summary>
    Private Sub CreateContextMenuProcSendMailSchedule(ByVal vTreeNode As TreeNode)
        Dim d As New BaseContextMenuClass.dClick(AddressOf ContextMenu_Click)

        mContextMenu = New AppConfigMenuClass(Me, vTreeNode, mTreeCtrl)
        With mContextMenu
            .MenuItemClear()
            .AddCustomMenuOfProcNodeForSendMailSchedule(d) '14/6/4
        End With
    End Sub


#End Region


End Class
