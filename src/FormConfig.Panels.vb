' Configuration dialog code that resets each settings panel to its defaults and commits or
' discards the dialog's changes. When a tree node is selected, eInitializePanel picks an
' InitializeControlOn* routine by the node's type name, and that routine rebuilds the panel's
' combo lists, list columns and text defaults. The eCustomLoad and eCustomSave handlers add one
' step to the generic control save and load: the SMTP password is stored encrypted. OK writes the
' tree, then the visible panel, then commits the mSetting SQLite transaction; Cancel rolls the
' transaction back. The helper routines call the CheckedChanged and SelectedIndexChanged handlers
' directly so that dependent controls match the defaults just set.
Option Explicit On
Imports TechnoStyle
Imports TechnoStyle.DocuWorks
Imports System.IO
Partial Public Class FormConfig
    Inherits System.Windows.Forms.Form

#Region "画面コントロール設定に関わるイベント定義"
    'カスタマイズ読込
    Private Sub mTreeCtrl_eCustomLoad(vCtrlSaveLoad As TechnoStyle.CtrlSaveLoadForTreeDBClass, vData As TechnoStyle.TreeDBClass, vGroupName As String, vContainer As Control.ControlCollection) Handles mTreeCtrl.eCustomLoad
        ' Only the mail server group stores its password through this custom step. The value sits
        ' under a child thread named after the password text box. It is decrypted with
        ' CryptRc4Class using the same SMTP_PASS key that eCustomSave uses, so the two handlers
        ' must keep the same thread path, entry name and key or the saved password will no longer
        ' round-trip.
        If vGroupName = "MailServerType" Then
            Dim lThread As TechnoStyle.TreeDBClass = vData.Thread("MailServerType").CreateThread("txtMailServerSmtpAuthPassword")
            txtMailServerSmtpAuthPassword.Text = TechnoStyle.CryptRc4Class.DecryptString(lThread.DataValue("Text"), AppMacroClass.SMTP_PASS)
            lThread = Nothing
        End If
    End Sub

    'カスタマイズ保存
    Private Sub mTreeCtrl_eCustomSave(vCtrlSaveLoad As TechnoStyle.CtrlSaveLoadForTreeDBClass, vData As TechnoStyle.TreeDBClass, vGroupName As String, vContainer As Control.ControlCollection) Handles mTreeCtrl.eCustomSave
        If vGroupName = "MailServerType" Then
            Dim lThread As TechnoStyle.TreeDBClass = vData.Thread("MailServerType").CreateThread("txtMailServerSmtpAuthPassword")
            ' The second argument names the entry. The "Text" entry written below is the one
            ' eCustomLoad reads back with DataValue("Text"), and it holds ciphertext rather than
            ' the plain text box value.
            lThread.AddData("TextBox", "Type")
            lThread.AddData(TechnoStyle.CryptRc4Class.CryptString(txtMailServerSmtpAuthPassword.Text, AppMacroClass.SMTP_PASS), "Text")
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the node's type name; a name not listed here leaves the panel untouched. The
    ''' status text is cleared first so that a warning set by the conversion panel does not stay
    ''' visible after another panel is shown. Any exception is reported through ErrorMessage and not
    ''' rethrown, so a failed initializer leaves the panel partly reset.
    ''' </summary>
    Private Sub mTreeCtrl_eInitializePanel(vName As String, vNode As TreeNode, vTreeDB As TechnoStyle.TreeDBClass) Handles mTreeCtrl.eInitializePanel
        Try
            ToolStripStatusLabel1.Text = ""
            Select Case vName
                Case "HomeType"
                    InitializeControlOnHomeType(vNode)
                Case "MailServerType"
                    InitializeControlOnMailServerType(vNode)
                Case "BatchType"
                    InitializeControlOnBatchType(vNode)
                Case "FileMoveType"
                    InitializeControlOnFileMoveType(vNode)
                Case "FileCopyType"
                    InitializeControlOnFileCopyType(vNode)
                Case "ConvertXdwType"
                    InitializeControlOnConvertXdwType(vNode)
                Case "SendMailType"
                    InitializeControlOnSendMailType(vNode)
                Case "SendMailScheduleType"
                    ' A scheduled mail send reuses the mail panel, and the True flag fixes the
                    ' timing to "Schedule" and removes the monitored-file target.
                    InitializeControlOnSendMailType(vNode, True)
                Case "NotifyType"
                    InitializeControlOnNotifyType(vNode)
                Case "IfType"
                    InitializeControlOnIfType(vNode)
            End Select
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The order matters. The tree structure is written into mSetting first, then the controls of
    ''' the panel still on screen are saved for the selected node, and only then is the SQLite
    ''' transaction committed. If any step throws, the error is shown, nothing is committed, and the
    ''' dialog stays open.
    ''' </summary>
    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        Try
            Dim lCtrlTreeNodeSave As TreeViewSaveLoadForTreeDBClass = New TreeViewSaveLoadForTreeDBClass(TreeView1, Nothing)
            lCtrlTreeNodeSave.TreeData = mSetting
            lCtrlTreeNodeSave.Save(Nothing)

            mTreeCtrl.SavePanelOfSelectedNode(Me, mSetting, TreeView1.SelectedNode)

            mSetting.Sqlite.Commit()
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub
    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Try
            ' Discards everything written to mSetting since the transaction began, including panel
            ' saves made while the user moved between nodes, before the dialog closes with Cancel.
            mSetting.Sqlite.Rollback()
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    'ホーム設定
    Private Sub InitializeControlOnHomeType(ByRef vNode As TreeNode)
        '=== 共通設定
        '共通ログの出力
        chkCommonWriteLog.Checked = True
        ' The handler is called directly because assigning Checked a value it already holds raises
        ' no CheckedChanged event. Without this call, controls that depend on the checkbox could
        ' keep a stale enabled state.
        chkCommonWriteLog_CheckedChanged(Nothing, Nothing)

        'コンボボックスの設定
        Dim lMaxLineArr As ArrayList = New ArrayList()
        ' Each item is a KeyValuePair whose Key is the stored value and whose Value is the shown
        ' text. With ValueMember "Key", setting SelectedValue to "500" selects the second entry.
        With lMaxLineArr
            .Add(New KeyValuePair(Of String, String)("100", "100"))
            .Add(New KeyValuePair(Of String, String)("500", "500"))
            .Add(New KeyValuePair(Of String, String)("1000", "1000"))
            .Add(New KeyValuePair(Of String, String)("5000", "5000"))
            .Add(New KeyValuePair(Of String, String)("10000", "10000"))
        End With
        With cboCommonLogMaxLine
            .DataSource = lMaxLineArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "500"
        End With

        'グローバルデータ一覧に研削設定
        With livGlobalDataList
            ' ListView.Clear removes columns as well as items, so the three columns below are
            ' rebuilt on every visit without piling up duplicates.
            .Clear()
            'フォームの設定をもとに、ListViewカラムを設定する
            Dim lColumn1 = .Columns.Add("名前")
            ' The Name values give each column a fixed key that does not depend on the Japanese
            ' header text.
            lColumn1.Name = "Name"
            lColumn1.Width = 160
            lColumn1.TextAlign = HorizontalAlignment.Left
            Dim lColumn2 = .Columns.Add("行")
            lColumn2.Name = "MultiLine"
            lColumn2.Width = 80
            lColumn2.TextAlign = HorizontalAlignment.Left
            Dim lColumn3 = .Columns.Add("文字列")
            lColumn3.Name = "String"
            lColumn3.Width = 200
            lColumn3.TextAlign = HorizontalAlignment.Left
        End With
        txtGlobalDataName.Text = ""
        chkGlobalDataMultiLine.Checked = False
        txtGlobalDataString.Text = ""

        'サイクリックログ出力
        txtCommonLogCyclicMax.Text = "500"

        '共通ログ設定
        rdoCommonLogCyclic.Checked = False
        ' The two radio buttons choose between a cyclic log and an appended log; append is the
        ' default here.
        rdoCommonLogAppend.Checked = True

        txtCommonErrLogFile.Text = ""
        txtCommonLogFile.Text = ""

        'コンボボックスの設定
        Dim lAppendTypeArr As ArrayList = New ArrayList()
        ' The keys "Day", "Month" and "Year" are stored, and the Japanese labels are only shown to
        ' the user. The same three items are built again for the batch log settings.
        With lAppendTypeArr
            .Add(New KeyValuePair(Of String, String)("Day", "日単位"))
            .Add(New KeyValuePair(Of String, String)("Month", "月単位"))
            .Add(New KeyValuePair(Of String, String)("Year", "年単位"))
        End With
        With cboCommonLogAppendType
            .DataSource = lAppendTypeArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "Day"
        End With

        'タスク動作
        chkCommonNotifyIcon.Checked = False
        chkCommonTimerStart.Checked = False
        chkCommonStartMinimize.Checked = False
        ' Of the task behaviour checkboxes, only the confirm-on-exit option starts checked.
        chkCommonEndQuestion.Checked = True

        '画面書き換え
        tabCommon.Refresh()
    End Sub

    'メールサーバメニューの初期化処理
    Private Sub InitializeControlOnMailServerType(ByRef vNode As TreeNode)
        '認証機能の設定
        'コンボボックスの設定
        Dim lMailServerSmtpAuthModeArr As ArrayList = New ArrayList()
        ' The keys "Login" and "CramMd5" are stored; CRAM-MD5 is selected by default.
        With lMailServerSmtpAuthModeArr
            .Add(New KeyValuePair(Of String, String)("Login", "LOGIN"))
            .Add(New KeyValuePair(Of String, String)("CramMd5", "CRAM-MD5"))
        End With
        With cboMailServerSmtpAuthMode
            .DataSource = lMailServerSmtpAuthModeArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "CramMd5"
        End With
        Dim lMailServerSecureTypeArr As ArrayList = New ArrayList()
        ' The "TLS/SSL" key contains a slash and is stored exactly as written, so code that reads
        ' this setting must match the full string.
        With lMailServerSecureTypeArr
            .Add(New KeyValuePair(Of String, String)("NONE", "使用しない"))
            .Add(New KeyValuePair(Of String, String)("STARTTLS", "STARTTLS"))
            .Add(New KeyValuePair(Of String, String)("TLS/SSL", "SMTP over TLS/SSL"))
        End With
        With cboMailServerSecureType
            .DataSource = lMailServerSecureTypeArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "NONE"
        End With
        txtMailServerSmtpServer.Text = ""
        ' Port 25 is the default, matching the default security choice "NONE"; it is not changed
        ' when the user later picks a different security type here.
        txtMailServerSmtpPort.Text = "25"
        chkMailServerSmtpAuth.Checked = False
        txtMailServerSmtpAuthUser.Text = ""
        txtMailServerSmtpAuthPassword.Text = ""

        'メールテスト
        txtMailServerTestTo.Text = ""
        txtMailServerTestFrom.Text = ""
        txtMailServerTestSubject.Text = "[eDocMonitor2]テストメール"
        txtMailServerTestBody.Text = "このメールはeDocMonitor2から送信されたテストメールです。"

        ' Runs last so that the authentication fields follow the unchecked state set above.
        chkMailServerSmtpAuth_CheckedChanged(Nothing, Nothing)
    End Sub

    'バッチメニュー選択
    Private Sub InitializeControlOnBatchType(ByRef vNode As TreeNode)

        'ファイルループ
        Dim lSortTargetArr As ArrayList = New ArrayList()
        ' The sort target keys are file name, full path, update date and creation date, and the
        ' sort order defaults to ascending by file name.
        With lSortTargetArr
            .Add(New KeyValuePair(Of String, String)("File", "ファイル名"))
            .Add(New KeyValuePair(Of String, String)("FullPath", "フルパス"))
            .Add(New KeyValuePair(Of String, String)("UpdateDate", "更新日"))
            .Add(New KeyValuePair(Of String, String)("CreateDate", "作成日"))
        End With
        With cboLoopFileSortTarget
            .DataSource = lSortTargetArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "File"
        End With
        Dim lSortOrderArr As ArrayList = New ArrayList()
        With lSortOrderArr
            .Add(New KeyValuePair(Of String, String)("Ascending", "昇順"))
            .Add(New KeyValuePair(Of String, String)("Descending", "降順"))
        End With
        With cboLoopFileSortOrder
            .DataSource = lSortOrderArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "Ascending"
        End With
        chkLoopFileSort.Checked = False
        ' Syncs the sort combos with the unchecked sort option; this must come after both combos
        ' have their data sources.
        chkLoopFileSort_CheckedChanged(Nothing, Nothing)
        chkLoopFileErrCatch.Checked = False
        chkWriteLogNoFile.Checked = False

        'ログ出力
        Dim lBatchLogArr As ArrayList = New ArrayList()
        With lBatchLogArr
            .Add(New KeyValuePair(Of String, String)("None", "ログを出力しない"))
            .Add(New KeyValuePair(Of String, String)("Common", "共通ログ設定に従う"))
            .Add(New KeyValuePair(Of String, String)("OutLog", "個別設定を行う"))
        End With
        ' "Common" defers to the common log settings on the home panel, "OutLog" uses the
        ' batch-specific fields below, and "None" turns logging off.
        With cboBatchLog
            .DataSource = lBatchLogArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "Common"
        End With

        'サイクリックログ出力
        txtBatchLogCyclicMax.Text = "500"
        rdoBatchLogAppend.Checked = True
        rdoBatchLogCyclic.Checked = False

        txtBatchErrLogFile.Text = ""
        txtBatchLogFile.Text = ""

        'コンボボックスの設定
        Dim lAppendTypeArr As ArrayList = New ArrayList()
        With lAppendTypeArr
            .Add(New KeyValuePair(Of String, String)("Day", "日単位"))
            .Add(New KeyValuePair(Of String, String)("Month", "月単位"))
            .Add(New KeyValuePair(Of String, String)("Year", "年単位"))
        End With
        With cboBatchLogAppendType
            .DataSource = lAppendTypeArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "Day"
        End With

        '実行スケジュールの初期化
        InitializeControlOnScheduleType(vNode)

        'フォルダ監視
        'タブをフォルダ監視に設定
        tabBatch.SelectedIndex = 0

        '画面書き換え
        tabBatch.Refresh()
    End Sub

    'スケジュールの初期化処理
    Private Sub InitializeControlOnScheduleType(ByRef vNode As TreeNode)
        '実行スケジュールの初期化
        lstTime.Items.Clear()
        txtTime.Text = ""
        lstOutInterval.Items.Clear()
        txtOutEndTime.Text = ""
        txtOutStartTime.Text = ""
        ' The interval defaults to 00:00:10 (hour "00", minute "00", second "10"), and interval
        ' scheduling is selected over fixed times.
        txtIntervalSecond.Text = "10"
        txtIntervalMinute.Text = "00"
        txtIntervalHour.Text = "00"
        rdoScheduleTime.Checked = False
        rdoScheduleInterval.Checked = True

        ' The default pattern lists extensions separated by semicolons, with a trailing separator.
        txtWatchFolderSearchFile.Text = "*.tif;*.xdw;"
        chkWatchUnderFolder.Checked = False
        txtWatchFolder.Text = ""

        'フォルダ監視設定一覧
        With livWatchFolder
            ' Clearing also drops the columns, so the three watch-list columns are rebuilt here
            ' each time.
            .Clear()
            'フォームの設定をもとに、ListViewカラムを設定する
            Dim lColumn1 = .Columns.Add("フォルダ名")
            lColumn1.Name = "Folder"
            lColumn1.Width = 220
            lColumn1.TextAlign = HorizontalAlignment.Left
            Dim lColumn2 = .Columns.Add("ファイル名")
            lColumn2.Name = "File"
            lColumn2.Width = 120
            lColumn2.TextAlign = HorizontalAlignment.Left
            Dim lColumn3 = .Columns.Add("下位フォルダ検索")
            lColumn3.Name = "UnderFolder"
            lColumn3.Width = 120
            lColumn3.TextAlign = HorizontalAlignment.Left
        End With
    End Sub

    'ファイル移動ブロック選択
    Private Sub InitializeControlOnFileMoveType(ByRef vNode As TreeNode)

        ' The move and copy panels share the same controls; only the label text and the third
        ' overlap option differ between the two routines.
        lblMoveCopyTitle.Text = "ファイル移動"
        lblMoveCopyFolderTo.Text = "移動先フォルダ"
        lblMoveCopyOverlap.Text = "移動先に同名のファイルがある場合"

        'ファイル移動
        txtMoveCopyFolderTo.Text = ""
        chkMoveCopyRename_CheckedChanged(Nothing, Nothing)
        chkMoveCopyRename.Checked = False
        txtMoveCopyRename.Text = ""

        Dim lOverlapArr As ArrayList = New ArrayList()
        With lOverlapArr
            .Add(New KeyValuePair(Of String, String)("AddSeqNo", "ファイル名に連番を付与する"))
            .Add(New KeyValuePair(Of String, String)("OverWrite", "上書きする"))
            ' "None" (do not move) is the only overlap option that skips the file; the default
            ' "AddSeqNo" adds a sequence number to the new name.
            .Add(New KeyValuePair(Of String, String)("None", "移動しない"))
        End With
        With cboMoveCopyOverlap
            .DataSource = lOverlapArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "AddSeqNo"
        End With
    End Sub

    'ファイルコピーブロック選択
    Private Sub InitializeControlOnFileCopyType(ByRef vNode As TreeNode)
        lblMoveCopyTitle.Text = "ファイルコピー"
        lblMoveCopyFolderTo.Text = "コピー先フォルダ"
        lblMoveCopyOverlap.Text = "コピー先に同名のファイルがある場合"

        'ファイルコピー
        txtMoveCopyFolderTo.Text = ""
        chkMoveCopyRename_CheckedChanged(Nothing, Nothing)
        chkMoveCopyRename.Checked = False
        txtMoveCopyRename.Text = ""

        Dim lOverlapArr As ArrayList = New ArrayList()
        With lOverlapArr
            .Add(New KeyValuePair(Of String, String)("AddSeqNo", "ファイル名に連番を付与する"))
            .Add(New KeyValuePair(Of String, String)("OverWrite", "上書きする"))
            ' The same "None" key is shown as "do not copy", so the stored key does not depend on
            ' whether the block moves or copies.
            .Add(New KeyValuePair(Of String, String)("None", "コピーしない"))
        End With
        With cboMoveCopyOverlap
            .DataSource = lOverlapArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "AddSeqNo"
        End With
    End Sub

    'Xdw変換ブロック選択
    Private Sub InitializeControlOnConvertXdwType(vNode As System.Windows.Forms.TreeNode)
        Try
            ' Warns in red in the status bar but does not block the panel. A missing installation
            ' and a version below 7.1.0 each get a message, and the second one appends the
            ' installed version string.
            If TechnoStyle.DocuWorks.IsInstalled = False Then
                ToolStripStatusLabel1.ForeColor = Color.Red
                ToolStripStatusLabel1.Text = "本処理はDocuWorks7.1以降をインストールする必要があります。"
            Else
                If TechnoStyle.DocuWorks.CheckVersion(7, 1, 0) = False Then
                    ToolStripStatusLabel1.ForeColor = Color.Red
                    ToolStripStatusLabel1.Text = "本処理はDocuWorks7.1以降をインストールする必要があります。[" & TechnoStyle.DocuWorks.Version() & "]"
                End If
            End If
        Catch ex As Exception
            ' A failed check is still reported, and the code then continues so the conversion
            ' controls get their defaults anyway.
            ErrorMessage(ex)
            ToolStripStatusLabel1.ForeColor = Color.Red
            ToolStripStatusLabel1.Text = "インストールされているDocuWorksのバージョンに問題があります。"
        End Try

        'Xdw変換
        txtConvertXdwToFolder.Text = ""
        chkConvertXdwRename.Checked = False
        txtConvertXdwRename.Text = ""
        chkConvertXdwSizeFile.Checked = False
        txtConvertXdwSizeFile.Text = ""
        chkConvertXdwAutoRotation.Checked = False
        ' The seven compression keys cover JPEG and MRC variants, and "NORMAL" is the default.
        Dim lCompressArr As ArrayList = New ArrayList()
        With lCompressArr
            .Add(New KeyValuePair(Of String, String)("NORMAL", "標準(JPEG)"))
            .Add(New KeyValuePair(Of String, String)("LOSSLESS", "劣化無し圧縮"))
            .Add(New KeyValuePair(Of String, String)("HIGHQUALITY", "高画質(JPEG)"))
            .Add(New KeyValuePair(Of String, String)("HIGHCOMPRESS", "高圧縮(JPEG)"))
            .Add(New KeyValuePair(Of String, String)("MRC_NORMAL", "標準(MRC)"))
            .Add(New KeyValuePair(Of String, String)("MRC_HIGHQUALITY", "高画質(MRC)"))
            .Add(New KeyValuePair(Of String, String)("MRC_HIGHCOMPRESS", "高圧縮(MRC)"))
        End With
        With cboConvertXdwCompress
            .DataSource = lCompressArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "NORMAL"
        End With
        Dim lSizePatternArr As ArrayList = New ArrayList()
        With lSizePatternArr
            .Add(New KeyValuePair(Of String, String)("FIT", "イメージと同じ大きさにする"))
            .Add(New KeyValuePair(Of String, String)("FITDEF", "イメージが収まる定型サイズにする"))
            .Add(New KeyValuePair(Of String, String)("NearSize", "最も近い定型サイズにする"))
            .Add(New KeyValuePair(Of String, String)("DefinitionSize", "指定のサイズにする"))
        End With
        ' The default is "FITDEF" (fit within a standard size). The size list below has keys
        ' identical to its labels, and A4 is the default.
        With cboConvertXdwSizePattern
            .DataSource = lSizePatternArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "FITDEF"
        End With
        Dim lSizeSelectArr As ArrayList = New ArrayList()
        With lSizeSelectArr
            .Add(New KeyValuePair(Of String, String)("A3", "A3"))
            .Add(New KeyValuePair(Of String, String)("A4", "A4"))
            .Add(New KeyValuePair(Of String, String)("A5", "A5"))
            .Add(New KeyValuePair(Of String, String)("B4", "B4"))
            .Add(New KeyValuePair(Of String, String)("B5", "B5"))
            .Add(New KeyValuePair(Of String, String)("A3横", "A3横"))
            .Add(New KeyValuePair(Of String, String)("A4横", "A4横"))
            .Add(New KeyValuePair(Of String, String)("A5横", "A5横"))
            .Add(New KeyValuePair(Of String, String)("B4横", "B4横"))
            .Add(New KeyValuePair(Of String, String)("B5横", "B5横"))
            .Add(New KeyValuePair(Of String, String)("A3縦", "A3縦"))
            .Add(New KeyValuePair(Of String, String)("A4縦", "A4縦"))
            .Add(New KeyValuePair(Of String, String)("A5縦", "A5縦"))
            .Add(New KeyValuePair(Of String, String)("B4縦", "B4縦"))
            .Add(New KeyValuePair(Of String, String)("B5縦", "B5縦"))
        End With
        With cboConvertXdwSizeSelect
            .DataSource = lSizeSelectArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "A4"
        End With
        ' Conversion offers only sequence numbering or overwriting on a name clash; unlike move or
        ' copy, it has no skip option.
        Dim lConvertOverLapArr As ArrayList = New ArrayList()
        With lConvertOverLapArr
            .Add(New KeyValuePair(Of String, String)("AddSeqNo", "ファイル名に連番を付与する"))
            .Add(New KeyValuePair(Of String, String)("OverWrite", "上書きする"))
        End With
        With cboConvertXdwOverlap
            .DataSource = lConvertOverLapArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "AddSeqNo"
        End With
        ' Called with the checkbox as sender and after all combos are bound, so the rename and
        ' size-file fields match their unchecked defaults.
        chkConvertXdwRename_CheckedChanged(chkConvertXdwRename, Nothing)
        chkConvertXdwSizeFile_CheckedChanged(chkConvertXdwSizeFile, Nothing)
    End Sub

    'メール送信ブロック選択
    Private Sub InitializeControlOnSendMailType(vNode As System.Windows.Forms.TreeNode, Optional aScheduleSend As Boolean = False)

        '送信サーバの設定
        Dim lSmtpServerList As New ArrayList
        ' Server names are the nodes tagged MailServerType found under \Home\MailServerList, which
        ' ties this panel to the servers defined on the mail server panels.
        mTreeCtrl.FindTagEnumerateNamesFromTopToDown("MailServerType", mTreeCtrl.GetNode("\Home\MailServerList"), lSmtpServerList)
        Dim lSmtpServerArr As ArrayList = New ArrayList()
        For Each lSmtpServer As String In lSmtpServerList
            lSmtpServerArr.Add(New KeyValuePair(Of String, String)(lSmtpServer, lSmtpServer))
        Next
        With cboSendMailSmtpServer
            ' Unbinding and clearing first keeps the previous visit's list from remaining when no
            ' servers are found. With an empty list the combo stays empty; otherwise the first
            ' server is selected.
            .DataSource = Nothing
            .Items.Clear()
        End With
        If lSmtpServerArr.Count > 0 Then
            With cboSendMailSmtpServer
                .DataSource = lSmtpServerArr
                .DisplayMember = "Value"
                .ValueMember = "Key"
                .SelectedIndex = 0
            End With
        End If

        '送信単位の設定
        Dim lSendMailTimingArr As ArrayList = New ArrayList()
        lSendMailTimingArr.Add(New KeyValuePair(Of String, String)("File", "ファイル毎"))
        lSendMailTimingArr.Add(New KeyValuePair(Of String, String)("Schedule", "スケジュール毎"))
        With cboSendMailTiming
            .DataSource = lSendMailTimingArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            ' Timing follows the node type and is then disabled, so the user cannot change a file
            ' send into a scheduled send here.
            If aScheduleSend = True Then
                .SelectedValue = "Schedule"
            Else
                .SelectedValue = "File"
            End If
            .Enabled = False
        End With

        '添付の設定
        Dim lSendMailAttachFileArr As ArrayList = New ArrayList()
        lSendMailAttachFileArr.Add(New KeyValuePair(Of String, String)("None", "添付しない"))
        lSendMailAttachFileArr.Add(New KeyValuePair(Of String, String)("Attach", "添付する"))
        With cboSendMailAttachFile
            .DataSource = lSendMailAttachFileArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "None"
        End With

        'アタッチファイルの変換設定
        Dim lConvertSettings As New ArrayList
        ' Conversion setting names are gathered starting from the current node, so the available
        ' attachment conversions depend on where the mail block sits in the tree.
        mTreeCtrl.FindTagAllEnumerateNames("ConvertXdwType", vNode, lConvertSettings)
        Dim lConvertSettingsArr As ArrayList = New ArrayList()
        For Each lConvertSetting As String In lConvertSettings
            lConvertSettingsArr.Add(New KeyValuePair(Of String, String)(lConvertSetting, lConvertSetting))
        Next
        With cboSendMailTargetSetting
            .DataSource = Nothing
            .Items.Clear()
        End With
        If lConvertSettingsArr.Count > 0 Then
            With cboSendMailTargetSetting
                .DataSource = lConvertSettingsArr
                .DisplayMember = "Value"
                .ValueMember = "Key"
                ' With no pending reference name, the first conversion is chosen. Otherwise the
                ' pattern \((.+)\) takes the text between the first "(" and the last ")"; for
                ' "X(Conv1)" this gives "Conv1", which is assigned to Text to pick that setting.
                If mAddProcRefName = "" Then
                    .SelectedIndex = 0
                Else
                    .Text = CommonLibClass.GetStringWithRegEx(mAddProcRefName, "\((.+)\)", System.Text.RegularExpressions.RegexOptions.None)
                End If
            End With
        End If

        '送信対象の設定
        Dim lSendMailTargetArr As ArrayList = New ArrayList()
        ' A scheduled send has no single monitored file, so only the converted file ("XdwFile") is
        ' offered. For a per-file send with no conversion settings, "TargetFile" is selected
        ' instead.
        If aScheduleSend = False Then
            lSendMailTargetArr.Add(New KeyValuePair(Of String, String)("TargetFile", "監視ファイル"))
        End If
        lSendMailTargetArr.Add(New KeyValuePair(Of String, String)("XdwFile", "変換後ファイル"))
        With cboSendMailTarget
            .DataSource = lSendMailTargetArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            ' The converted file is the default target when this node has any conversion setting,
            ' and the only one a scheduled send offers.
            If lConvertSettings.Count = 0 AndAlso aScheduleSend = False Then
                .SelectedValue = "TargetFile"
            Else
                .SelectedValue = "XdwFile"
            End If
        End With

        '通知本文
        txtSendMailBody.Text = "処理を実行しました。"
        txtSendMailSubject.Text = "eDocMonitor処理通知"
        txtSendMailTo.Text = ""
        txtSendMailFrom.Text = ""
        txtSendMailBcc.Text = ""
        txtSendMailCc.Text = ""
        ' Both handlers run after their combos are bound, so controls that depend on the target
        ' and attachment choices match the defaults above.
        cboSendMailTarget_SelectedIndexChanged(Nothing, Nothing)
        cboSendMailAttachFile_SelectedIndexChanged(Nothing, Nothing)
        'アタッチ設定を選択
        tabSendMail.SelectedIndex = 0
        '画面書き換え
        tabSendMail.Refresh()
    End Sub

    Private Sub InitializeControlOnNotifyType(vNode As System.Windows.Forms.TreeNode)

        ' Only the window notification starts enabled; the display-time limit (15), balloon and
        ' sound start off. Both message defaults keep the {%GET(SettingName)} token as literal
        ' text.
        chkNotifyWindow.Checked = True
        chkNotifyWindowDispTime.Checked = False
        txtNotifyWindowDispTime.Text = "15"
        txtNotifyWindowMessage.Text = "{%GET(SettingName)}:処理を実行しました。"
        chkNotifyBalloon.Checked = False
        txtNotifyBalloonMessage.Text = "{%GET(SettingName)}:処理を実行しました。"
        chkNotifySound.Checked = False
        ' The default sound is Sound01.wav in the folder of the running assembly; for an assembly
        ' at X\app.exe this gives X\Sound01.wav.
        txtNotifySound.Text = Path.Combine(Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location), "Sound01.wav")
        chkNotifySoundAll.Checked = True

        ' The four handlers run after all values are set, so each dependent control follows its
        ' checkbox default.
        chkNotifyWindow_CheckedChanged(Nothing, Nothing)
        chkNotifyWindowDispTime_CheckedChanged(Nothing, Nothing)
        chkNotifyBalloon_CheckedChanged(Nothing, Nothing)
        chkNotifySound_CheckedChanged(Nothing, Nothing)
    End Sub

#End Region
End Class
