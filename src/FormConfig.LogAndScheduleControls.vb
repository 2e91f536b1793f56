' Event handlers and helpers for the configuration form. They cover log settings, log file and
' folder pickers, the global data list editor, SMTP authentication toggles and schedule time
' entry. Most handlers set the Enabled or Visible state of related controls from a checkbox, radio
' button or combo value, and pass any exception to ModuleMain.ErrorMessage. Persisted values go
' through CtrlSaveLoadForTreeDBClass: control names are registered in a named group, then Load or
' Save is called against a settings source such as mSetting's "Home" thread or gConfigInfo. The
' log-file buttons all funnel into LogFileDialog, which prepares a SaveFileDialog and hands it to
' SaveFile. The schedule lists hold validated time strings as plain list box items.
Imports System
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Collections
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Data.OleDb
Imports System.Threading
Imports System.Windows.Forms

Imports Microsoft.Win32.Registry
Imports TechnoStyle.DocuWorks

Imports System.Runtime.InteropServices

Partial Public Class FormConfig
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the condition controls for an If-type tree node. The check list offers the text of
    ''' earlier tree nodes. The And/Or and Ok/Ng combos get defaults from whether the node text
    ''' contains "エラー".
    ''' </summary>
    Private Sub InitializeControlOnIfType(ByVal vNode As TreeNode)
        Dim lPrevProcList As ArrayList = New ArrayList
        For Each tNode As TreeNode In mTreeCtrl.GetNodes(vNode)
            ' Enumeration stops at the node itself, so only nodes returned before vNode become
            ' candidates. If vNode is never matched, every qualifying node is taken.
            If tNode.Name = vNode.Name Then Exit For
            ' Nodes tagged IfType or NotifyType are skipped, so a condition can only point at
            ' nodes of other kinds.
            If tNode.Tag <> "IfType" AndAlso tNode.Tag <> "NotifyType" Then
                lPrevProcList.Add(tNode.Text)
            End If
        Next
        'IfProcListボックス
        Dim lIfProcListArr = New ArrayList
        ' Key and value are both the node text, so the stored value and the displayed text are the
        ' same string. Two nodes with the same text give two identical entries.
        With lIfProcListArr
            For Each s As String In lPrevProcList
                .Add(New KeyValuePair(Of String, String)(s, s))
            Next
        End With
        With lstIfProcList
            ' The binding is cleared before Items.Clear because a list box throws when its Items
            ' are changed while a DataSource is set.
            .DataSource = Nothing
            .Items.Clear()
            ' With no earlier nodes, the list stays empty and unbound. Setting SelectedIndex to 0
            ' on an empty list would throw, which this check avoids.
            If lIfProcListArr.Count > 0 Then
                .DataSource = lIfProcListArr
                .DisplayMember = "Value"
                .ValueMember = "Key"
                .SelectedIndex = 0
                ' Every candidate starts checked, so by default the condition covers all earlier
                ' nodes.
                For i As Integer = 0 To .Items.Count - 1
                    .SetItemChecked(i, True)
                Next
            End If
        End With
        'OR．ANDボックス
        Dim lIfAndOrArr = New ArrayList
        With lIfAndOrArr
            ' Keys "And" and "Or" are what SelectedValue returns. The Japanese strings are only
            ' the display text.
            .Add(New KeyValuePair(Of String, String)("And", "すべて"))
            .Add(New KeyValuePair(Of String, String)("Or", "どれか一つでも"))
        End With
        With cboIfAndOr
            .DataSource = lIfAndOrArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            ' Defaults to "And". A node whose text contains "エラー", for example "エラー時", switches to
            ' "Or" here and to "Ng" below, so an error branch reacts to any single failure.
            .SelectedValue = "And"
            If vNode.Text.IndexOf("エラー") > -1 Then
                .SelectedValue = "Or"
            End If
        End With
        'OK,NGボックス
        Dim lIfOkNgArr = New ArrayList
        With lIfOkNgArr
            .Add(New KeyValuePair(Of String, String)("Ok", "正常"))
            .Add(New KeyValuePair(Of String, String)("Ng", "エラー"))
        End With
        With cboIfOkNg
            .DataSource = lIfOkNgArr
            .DisplayMember = "Value"
            .ValueMember = "Key"
            .SelectedValue = "Ok"
            ' Same text test as the And/Or combo. A node text without "エラー" keeps "Ok".
            If vNode.Text.IndexOf("エラー") > -1 Then
                .SelectedValue = "Ng"
            End If
        End With
    End Sub

    'タブコントロール
    Private Sub tabCommon_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabCommon.SelectedIndexChanged
        ' SelectedTab is Nothing when the control has no pages, so its Name is read only after
        ' this check.
        If tabCommon.SelectedTab IsNot Nothing Then
            Select Case tabCommon.SelectedTab.Name
                Case "tabCommonDbTable"
            End Select
        End If
    End Sub
    Private Sub chkCommonWriteLog_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCommonWriteLog.CheckedChanged
        Try
            ' Shows or hides the tab page at index 2 to follow the checkbox. When "Home" settings
            ' exist, the six log controls are then reloaded from them, so the page shows stored
            ' values rather than whatever was last typed.
            mTabPageManager.ChangeTabPageVisible(2, chkCommonWriteLog.Checked)
            If mSetting.Exists("Home") Then
                Dim vControlGroup As New CtrlSaveLoadForTreeDBClass(Me)
                ' Only the control names registered in the "HomeType" group are applied by Load,
                ' and only controls found in tabCommonLog.Controls are searched.
                Dim aHomeGroup = vControlGroup.Group("HomeType")
                aHomeGroup.AddControlName("cboCommonLogAppendType")
                aHomeGroup.AddControlName("txtCommonLogCyclicMax")
                aHomeGroup.AddControlName("rdoCommonLogCyclic")
                aHomeGroup.AddControlName("rdoCommonLogAppend")
                aHomeGroup.AddControlName("txtCommonErrLogFile")
                aHomeGroup.AddControlName("txtCommonLogFile")
                vControlGroup.Load(mSetting.Thread("Home"), "HomeType", tabCommonLog.Controls)
            End If
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub chkLoopFileSort_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLoopFileSort.CheckedChanged
        Try
            ' The sort order and sort target combos are usable only while sorting is switched on.
            ' Unchecking keeps their selections but greys them out.
            If chkLoopFileSort.Checked Then
                cboLoopFileSortOrder.Enabled = True
                cboLoopFileSortTarget.Enabled = True
            Else
                cboLoopFileSortOrder.Enabled = False
                cboLoopFileSortTarget.Enabled = False
            End If
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    '一般処理：ログ：ログローテーション
    Private Sub rdoCommonLogCyclic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoCommonLogCyclic.CheckedChanged, rdoCommonLogAppend.CheckedChanged
        ' One handler serves both radio buttons. Switching fires CheckedChanged on each, and the
        ' two If blocks set opposite visibility: cyclic shows the maximum-count fields, append
        ' shows the append-type combo. If neither is checked, visibility is left as it was.
        Try
            If rdoCommonLogCyclic.Checked Then
                txtCommonLogCyclicMax.Visible = True
                lblCommonLogCyclicMax.Visible = True
                lblCommonLogCyclicMax2.Visible = True
                cboCommonLogAppendType.Visible = False
                lblCommonLogAppendType.Visible = False
            End If
            If rdoCommonLogAppend.Checked Then
                txtCommonLogCyclicMax.Visible = False
                lblCommonLogCyclicMax.Visible = False
                lblCommonLogCyclicMax2.Visible = False
                cboCommonLogAppendType.Visible = True
                lblCommonLogAppendType.Visible = True
            End If
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    'バッチ処理：ログ：ログローテーション
    Private Sub rdoBatchLogCyclic_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoBatchLogCyclic.CheckedChanged, rdoBatchLogAppend.CheckedChanged
        ' Same pattern as the general log rotation handler, applied to the batch log controls.
        Try
            If rdoBatchLogCyclic.Checked Then
                txtBatchLogCyclicMax.Visible = True
                lblBatchLogCyclicMax.Visible = True
                lblBatchLogCyclicMax2.Visible = True
                cboBatchLogAppendType.Visible = False
                lblBatchLogAppendType.Visible = False
            End If
            If rdoBatchLogAppend.Checked Then
                txtBatchLogCyclicMax.Visible = False
                lblBatchLogCyclicMax.Visible = False
                lblBatchLogCyclicMax2.Visible = False
                cboBatchLogAppendType.Visible = True
                lblBatchLogAppendType.Visible = True
            End If
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    'バッチ処理：ログ出力指定
    Private Sub cboBatchLog_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboBatchLog.SelectedIndexChanged
        Try
            ' The panel is hidden first, so a null selection or any value other than "OutLog"
            ' leaves it hidden. Only the individual-log option reveals the file settings.
            PanelBatchLogMain.Visible = False
            With cboBatchLog
                If .SelectedValue IsNot Nothing Then
                    Select Case .SelectedValue.ToString
                        Case "None"
                            PanelBatchLogMain.Visible = False
                        Case "Common"
                            PanelBatchLogMain.Visible = False
                        Case "OutLog"
                            '個別ログ
                            PanelBatchLogMain.Visible = True
                    End Select
                End If
            End With
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    'バッチ処理：ログファイル参照
    Private Sub btnBatchRefLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBatchRefLogFile.Click
        Try
            ' Suggests Log.txt for the normal log and ErrorLog.txt for the error log when the box
            ' is still empty.
            LogFileDialog(txtBatchLogFile, "Log.txt")
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub btnBatchRefErrLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBatchRefErrLogFile.Click
        Try
            LogFileDialog(txtBatchErrLogFile, "ErrorLog.txt")
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    '一般処理：ログファイル参照
    Private Sub btnCommonRefLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCommonRefLogFile.Click
        Try
            LogFileDialog(txtCommonLogFile, "Log.txt")
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub btnCommonRefErrLogFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCommonRefErrLogFile.Click
        Try
            LogFileDialog(txtCommonErrLogFile, "ErrorLog.txt")
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    'ログファイルを設定する
    Private Sub LogFileDialog(ByVal vTextBox As TextBox, ByVal vFileName As String)
        ' With an empty text box, the dialog opens in a "Log" folder next to gIni.ProcIniFileName.
        ' For C:\App\proc.ini that gives C:\App\Log\Log.txt, and CreateDirectory makes the folder
        ' if it is absent and does nothing if it exists.
        Dim vDialog As New SaveFileDialog
        With vDialog
            If vTextBox.Text.Length = 0 Then
                .InitialDirectory = Path.Combine(Path.GetDirectoryName(gIni.ProcIniFileName), "Log")
                Directory.CreateDirectory(.InitialDirectory)
                .FileName = Path.Combine(.InitialDirectory, vFileName)
            Else
                ' For an existing path whose folder still exists, the dialog reopens on that
                ' folder and file name. If the folder is gone, the dialog keeps its own defaults.
                If Directory.Exists(Path.GetDirectoryName(vTextBox.Text)) Then
                    .FileName = Path.GetFileName(vTextBox.Text)
                    .InitialDirectory = Path.GetDirectoryName(vTextBox.Text)
                End If
            End If
            .Filter = "テキストファイル(*.txt)|*.txt|すべてのファイル(*.*)|*.*"
            .FilterIndex = 1
        End With
        ' SaveFile returns an empty string on cancel, so the text box is only overwritten when the
        ' user confirms a file.
        Dim vFullFileName As String = SaveFile(vDialog)
        If vFullFileName.Length > 0 Then
           vTextBox.Text = vFullFileName
        End If
    End Sub

    ''' <summary>
    ''' Shows an open dialog owned by this form. Returns the chosen path on OK and an empty string
    ''' otherwise, so callers test Length instead of Nothing.
    ''' </summary>
    Private Function OpenFile(vDialog As OpenFileDialog) As String
        With vDialog
            .Title = "開くファイルを選択してください"
            '最後に開いたフォルダにする
            .RestoreDirectory = True
            If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                Return .FileName
            Else
                Return ""
            End If
        End With
    End Function
    ''' <summary>
    ''' Save counterpart of OpenFile with the same return contract. LogFileDialog depends on the
    ''' empty string to leave its text box untouched on cancel.
    ''' </summary>
    Private Function SaveFile(vDialog As SaveFileDialog) As String
        With vDialog
            .Title = "出力するファイルを指定してください"
            '最後に開いたフォルダにする
            .RestoreDirectory = True
            If .ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                Return .FileName
            Else
                Return ""
            End If
        End With
    End Function

    Private Sub LoadFormSetting()
        ' Registers the form itself and SplitContainer1 under "ConfigForm", then loads their
        ' stored values from gConfigInfo.
        Dim vControlGroup As New CtrlSaveLoadForTreeDBClass(Me)
        Dim aBasic As CtrlSaveLoadGroupClass = vControlGroup.Group("ConfigForm")
        aBasic.AddControlName(Me.Name)
        aBasic.AddControlName(SplitContainer1.Name)
        vControlGroup.Load(gConfigInfo, "ConfigForm", Controls)
    End Sub
    Private Sub SaveFormSetting()
        ' Mirrors LoadFormSetting with the same group name and control names. Both lists must stay
        ' identical, or a saved value is never restored or a loaded one is never saved.
        Dim vControlGroup As New CtrlSaveLoadForTreeDBClass(Me)
        Dim aBasic As CtrlSaveLoadGroupClass = vControlGroup.Group("ConfigForm")
        aBasic.AddControlName(Me.Name)
        aBasic.AddControlName(SplitContainer1.Name)
        vControlGroup.Save(gConfigInfo, "ConfigForm", Controls)
    End Sub
    Private Sub tabCommonMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabCommonMain.Resize
        ' Forces a full repaint of the tab page on every resize.
        tabCommonMain.Refresh()
    End Sub
    Private Sub tabCommonLog_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabCommonLog.Resize
        tabCommonLog.Refresh()
    End Sub
    Private Sub tabBatchMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabBatchMain.Resize
        tabBatchMain.Refresh()
    End Sub
    Private Sub tabBatchLog_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabBatchLog.Resize
        tabBatchLog.Refresh()
    End Sub
    Private Function GetTableName(ByVal vSql As String)
        ' The lazy group captures the text between "create table" and the first optional
        ' whitespace followed by "(". For "CREATE TABLE Orders (id int)" it captures "Orders", and
        ' a match is case-insensitive. The function has no declared return type, so it returns
        ' Object.
        Return CommonLibClass.GetStringWithRegEx(vSql, "create\s+table\s+(.+?)\s*\(", RegexOptions.IgnoreCase)
    End Function
    Private Function GetViewName(ByVal vSql As String)
        ' Captures the text between "create view" and the first whitespace followed by "as". For
        ' "create view v1 as select ..." the group is "v1".
        Return CommonLibClass.GetStringWithRegEx(vSql, "create\s+view\s+(.+?)\s+as", RegexOptions.IgnoreCase)
    End Function
    Private Function GetIndexName(ByVal vSql As String)
        ' Captures the text between "create index" and the first whitespace followed by "on". For
        ' "CREATE INDEX ix1 ON t(c)" the group is "ix1".
        Return CommonLibClass.GetStringWithRegEx(vSql, "create\s+index\s+(.+?)\s+on", RegexOptions.IgnoreCase)
    End Function
    Private Sub SelectFolder(ByVal aTextBox As TextBox)
        ' Opens a folder picker rooted at the desktop that lets the user create new folders. The
        ' text box changes only when OK is pressed.
        Dim fld As New FolderBrowserDialog
        With fld
            .Description = "フォルダを指定してください。"
            .RootFolder = System.Environment.SpecialFolder.Desktop
            .ShowNewFolderButton = True
        End With
        If fld.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            aTextBox.Text = fld.SelectedPath
        End If
    End Sub
    ''' <summary>
    ''' Unlike OpenFile, this dialog is shown without an owner form, and it writes the chosen path
    ''' straight into the given text box instead of returning it.
    ''' </summary>
    Private Sub SelectFile(ByVal aTextBox As TextBox, ByVal aInitialDirectory As String, ByVal aFileName As String, ByVal aFilter As String)
        Dim dialog As New OpenFileDialog
        'はじめのファイル名を指定する
        'はじめに「ファイル名」で表示される文字列を指定する
        dialog.FileName = aFileName
        'はじめに表示されるフォルダを指定する
        '指定しない（空の文字列）の時は、現在のディレクトリが表示される
        dialog.InitialDirectory = aInitialDirectory
        '[ファイルの種類]に表示される選択肢を指定する
        '指定しないとすべてのファイルが表示される
        dialog.Filter = aFilter
        '[ファイルの種類]ではじめに選択されるものを指定する
        dialog.FilterIndex = 1
        'タイトルを設定する
        dialog.Title = "開くファイルを選択してください"
        '最後に開いたフォルダにする
        dialog.RestoreDirectory = True
        '存在しないファイルの名前が指定されたら警告を表示する
        'デフォルトでTrueなので指定する必要はない
        dialog.CheckFileExists = True
        '存在しないパスが指定されたら警告を表示する
        'デフォルトでTrueなので指定する必要はない
        dialog.CheckPathExists = True
        'ダイアログを表示する
        If dialog.ShowDialog() = DialogResult.OK Then
            'OKボタンがクリックされたとき、選択されたファイル名を表示する
            aTextBox.Text = dialog.FileName
        End If
    End Sub
    Private Sub chkGlobalDataMultiLine_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGlobalDataMultiLine.CheckedChanged
        Try
            ' Switches the global data value box between single-line and multi-line editing.
            txtGlobalDataString.Multiline = chkGlobalDataMultiLine.Checked
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub btnGlobalDataAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGlobalDataAdd.Click, btnGlobalDataUpdate.Click
        ' One handler serves both the Add and Update buttons and tells them apart by caption. Add
        ' refuses a name already used as an item key, and Update refuses a name that has no item.
        ' Changing the captions "追加" or "変更" would skip both checks.
        Try
            Dim vMsgCtrl As New MessageControlClass
            '追加するとき一覧にある場合は、リターン
            If CType(sender, Button).Text = "追加" Then
                If livGlobalDataList.Items.ContainsKey(txtGlobalDataName.Text) Then
                    mMsg.MessageOut("既に使用されている名前です。", "Err", "")
                    Exit Sub
                End If
            End If
            '変更するとき一覧にない場合は、リターン
            If CType(sender, Button).Text = "変更" Then
                If Not livGlobalDataList.Items.ContainsKey(txtGlobalDataName.Text) Then
                    mMsg.MessageOut("名前が見つかりません。追加してください。", "Err", "")
                    Exit Sub
                End If
            End If
            With vMsgCtrl
                .Form = Me
                ' The message object is registered under "GlobalData" for this list view. The
                ' sub-items "MultiLine" and "String" are set before MessageOut sends the entered
                ' name.
                Dim vMsgObject As ListViewMessage = New ListViewMessage(livGlobalDataList, "", ListViewMessage.eListSequence.Tail, -1)
                vMsgObject.NameOfMessage = "Name"
                .RegisterObject("GlobalData", livGlobalDataList.Name, vMsgObject)
                ' Stores the caption "複数行" or "1行". livGlobalDataList_SelectedIndexChanged
                ' compares against "複数行" to restore the checkbox, so these strings must match.
                If chkGlobalDataMultiLine.Checked = True Then
                    vMsgObject.SetSubItemMessage("MultiLine", "複数行")
                Else
                    vMsgObject.SetSubItemMessage("MultiLine", "1行")
                End If
                vMsgObject.SetSubItemMessage("String", txtGlobalDataString.Text)
                .MessageOut(txtGlobalDataName.Text, "GlobalData", txtGlobalDataName.Text)
            End With
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub livGlobalDataList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles livGlobalDataList.SelectedIndexChanged
        Try
            With livGlobalDataList
                ' Copies the selected row back into the editor. With several rows selected the
                ' last one wins; with none, the fields are left unchanged.
                For Each vItem As ListViewItem In .SelectedItems
                    txtGlobalDataName.Text = vItem.Text
                    txtGlobalDataString.Text = vItem.SubItems("String").Text
                    ' Any MultiLine text other than "複数行" is read as single-line.
                    If vItem.SubItems("MultiLine").Text = "複数行" Then
                        chkGlobalDataMultiLine.Checked = True
                    Else
                        chkGlobalDataMultiLine.Checked = False
                    End If
                Next
            End With
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub btnGlobalDataDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGlobalDataDelete.Click
        Try
            With livGlobalDataList
                ' Removes each selected row from the list.
                For Each vItem As ListViewItem In .SelectedItems
                    .Items.Remove(vItem)
                Next
            End With
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub chkMailServerSmtpAuth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMailServerSmtpAuth.CheckedChanged
        Try
            ' The user, password and mode fields and their labels are enabled only while SMTP
            ' authentication is checked. Their contents are kept when disabled.
            If chkMailServerSmtpAuth.Checked Then
                txtMailServerSmtpAuthUser.Enabled = True
                txtMailServerSmtpAuthPassword.Enabled = True
                cboMailServerSmtpAuthMode.Enabled = True
                lblMailServerSmtpAuthUser.Enabled = True
                lblMailServerSmtpAuthPassword.Enabled = True
                lblMailServerSmtpAuthMode.Enabled = True
            Else
                txtMailServerSmtpAuthUser.Enabled = False
                txtMailServerSmtpAuthPassword.Enabled = False
                cboMailServerSmtpAuthMode.Enabled = False
                lblMailServerSmtpAuthUser.Enabled = False
                lblMailServerSmtpAuthPassword.Enabled = False
                lblMailServerSmtpAuthMode.Enabled = False
            End If
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub

    Private Sub btnGlobalDataListUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGlobalDataListUp.Click
        Try
            ' Moving items is delegated to mTreeCtrl, which works on this list view's selection.
            mTreeCtrl.ListViewItemUp(livGlobalDataList)
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub btnGlobalDataListDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGlobalDataListDown.Click
        Try
            mTreeCtrl.ListViewItemDown(livGlobalDataList)
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    '座標や大きさにかかわる共通属性
    Private Sub AddBaseAttribute(ByVal aItem As ArrayList)
        Try
            With aItem
                .Add(New KeyValuePair(Of String, String)("HorPos", "X座標"))
                .Add(New KeyValuePair(Of String, String)("VerPos", "Y座標"))
                .Add(New KeyValuePair(Of String, String)("Width", "幅"))
                .Add(New KeyValuePair(Of String, String)("Height", "高さ"))
            End With
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub chkMoveCopyRename_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMoveCopyRename.CheckedChanged
        Try
            ' The rename text is editable only while the rename option is checked.
            If chkMoveCopyRename.Checked Then
                txtMoveCopyRename.Enabled = True
            Else
                txtMoveCopyRename.Enabled = False
            End If
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub rdoScheduleInterval_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoScheduleInterval.CheckedChanged, rdoScheduleTime.CheckedChanged
        Try
            ' Shared by both schedule radio buttons. The interval panel shows only when interval
            ' mode is checked; in every other state the time-of-day panel is shown.
            If rdoScheduleInterval.Checked Then
                PanelInterval.Visible = True
                PanelTime.Visible = False
            Else
                PanelInterval.Visible = False
                PanelTime.Visible = True
            End If
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub

    Private Sub btnTimeAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTimeAdd.Click
        Try
            With txtTime
                ' Checks run in order: empty, format, duplicate. Each failure shows a message and
                ' reselects the text so the user can retype.
                If .Text = "" Then
                    mMsg.MessageOut("時刻が入力されていません。", "Err", "")
                    .Focus()
                    .SelectAll()
                    Exit Sub
                End If
                ' Prefixes today's date and appends ":00" so IsDate can parse the entry. "15:08"
                ' becomes a valid time and passes, while "25:00" or "15-08" fail.
                If IsDate(Format(Today, "yyyy/MM/dd ") + .Text + ":00") = False Then
                    mMsg.MessageOut("HH:MMの形式で時分を入力して下さい。(例 15:08)", "Err", "")
                    .Focus()
                    .SelectAll()
                    Exit Sub
                End If
                ' Duplicates are matched on the exact text already in the list.
                If lstTime.Items.Contains(txtTime.Text) Then
                    mMsg.MessageOut("既に同じ時刻が追加されています。", "Err", "")
                    .Focus()
                    .SelectAll()
                    Exit Sub
                End If
            End With
            ' Focus and selection go back to the input so several times can be entered in a row.
            lstTime.Items.Add(txtTime.Text)
            txtTime.Focus()
            txtTime.SelectAll()
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub btnTimeDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnTimeDel.Click
        Try
            With lstTime
                ' Does nothing when no row is selected. After a removal, the first remaining row
                ' is selected so the next delete has a target.
                If .SelectedIndex = -1 Then Exit Sub
                .Items.RemoveAt(.SelectedIndex)
                If .Items.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End With
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub

    Private Sub btnOutAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutAdd.Click
        Try
            With txtOutStartTime
                ' Adds a "start～end" range. The start value is checked for empty, format,
                ' duplicate range, equal times and order, and only then is the end value checked
                ' for empty and format.
                If .Text = "" Then
                    mMsg.MessageOut("時刻が入力されていません。", "Err", "")
                    .Focus()
                    .SelectAll()
                    Exit Sub
                End If
                ' "00:00" is explicitly accepted as a start even if the date check rejects it.
                If IsDate(Format(Today, "yyyy/MM/dd ") + .Text + ":00") = False And .Text <> "00:00" Then
                    mMsg.MessageOut("HH:MMの形式で時分を入力して下さい。(例 15:08)", "Err", "")
                    .Focus()
                    .SelectAll()
                    Exit Sub
                End If
                ' The duplicate check uses the combined "start～end" string, so the same start with
                ' a different end is allowed.
                If lstOutInterval.Items.Contains(txtOutStartTime.Text + "～" + txtOutEndTime.Text) Then
                    mMsg.MessageOut("既に同じ時刻が追加されています。", "Err", "")
                    .Focus()
                    .SelectAll()
                    Exit Sub
                End If
                If txtOutStartTime.Text = txtOutEndTime.Text Then
                    mMsg.MessageOut("開始時刻と終了時刻が同じです。", "Err", "")
                    .Focus()
                    .SelectAll()
                    Exit Sub
                End If
                ' This compares the two texts as strings. "22:00" against "06:00" compares greater
                ' and is rejected with advice to split the range into 22:00～24:00 and 00:00～06:00.
                If txtOutStartTime.Text > txtOutEndTime.Text Then
                    mMsg.MessageOut("終了時刻は開始時刻以後の時刻を入力してください。" + vbCrLf + "24:00をまたがる場合は、以下の様に設定を2つ追加します。" + vbCrLf + "22:00～24:00" + vbCrLf + "00:00～06:00", "Err", "")
                    .Focus()
                    .SelectAll()
                    Exit Sub
                End If
            End With
            With txtOutEndTime
                If .Text = "" Then
                    mMsg.MessageOut("時刻が入力されていません。", "Err", "")
                    .Focus()
                    .SelectAll()
                    Exit Sub
                End If
                ' "24:00" is not a valid clock time for IsDate, so it is accepted explicitly as an
                ' end-of-day marker.
                If IsDate(Format(Today, "yyyy/MM/dd ") + .Text + ":00") = False And .Text <> "24:00" Then
                    mMsg.MessageOut("HH:MMの形式で時分を入力して下さい。(例 15:08)", "Err", "")
                    .Focus()
                    .SelectAll()
                    Exit Sub
                End If
            End With
            ' For 22:00 and 24:00 the entry stored is "22:00～24:00".
            lstOutInterval.Items.Add(txtOutStartTime.Text + "～" + txtOutEndTime.Text)
            txtOutStartTime.Focus()
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub btnOutDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOutDel.Click
        Try
            With lstOutInterval
                If .SelectedIndex = -1 Then Exit Sub
                .Items.RemoveAt(.SelectedIndex)
                If .Items.Count > 0 Then
                    .SelectedIndex = 0
                End If
            End With
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
    Private Sub txtOutStartTime_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOutStartTime.Enter
        Try
            ' Selects the whole start time on entry so typing replaces it.
            txtOutStartTime.SelectAll()
        Catch ex As Exception
            ModuleMain.ErrorMessage(ex)
        End Try
    End Sub
End Class
