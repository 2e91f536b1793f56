Imports System.Reflection

' The settings window as the main window opens it, on settings files of its own; its "Err" box records.
Public Class SettingsWindowTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets a new folder under the temp path, so Proc.ini and Info.ini start
    ''' empty and tests do not see each other's settings.
    ''' </summary>
    Private ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), "SettingsWindowTests", Guid.NewGuid.ToString("N"))
    Private ReadOnly mErrors As New List(Of String)
    Private ReadOnly mBoxes As New List(Of String)
    ''' <summary>
    ''' The field initializer starts the answering timer as the instance is made; being a Windows
    ''' Forms timer, its Tick only runs while messages are pumped, such as inside a modal box's own
    ''' loop.
    ''' </summary>
    Private ReadOnly mAnswer As Timer = AnswerBoxes(mBoxes)
    Private mForm As FormConfig

    ''' <summary>
    ''' B ends with a backslash so names can be appended; TrimEnd gives the BatchList node's own
    ''' path.
    ''' </summary>
    Private Const B As String = "\Home\BatchList\"
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    ''' <summary>
    ''' Keeps only the main text of each message in the list it is given; the sub text is dropped.
    ''' </summary>
    Private Class RecordMessage
        Inherits MessageObject
        Public Texts As List(Of String)
        Public Overrides Sub MessageOut(vText As String, vSubText As String)
            Texts.Add(vText)
        End Sub
    End Class

    Public Sub New()
        Directory.CreateDirectory(mDir)
        gConfig = New TreeDBClass(Path.Combine(mDir, "Proc.ini"))
        gConfigInfo = New TreeDBClass(Path.Combine(mDir, "Info.ini"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If mForm IsNot Nothing Then mForm.Close() : mForm.Dispose()
        mAnswer.Dispose()
    End Sub

    ''' <summary>
    ''' Open can run twice in a test: the second window is made on what the first stored, which is
    ''' how saved settings are checked.
    ''' </summary>
    Private Sub Open()
        If mForm IsNot Nothing Then mForm.Dispose()
        mForm = New FormConfig
        gFormConfig = mForm
        mForm.Show()
        ' Registers RecordMessage under Err in the window's private mMsg, so error texts go to
        ' mErrors.
        CType(GetType(FormConfig).GetProperty("mMsg", Hidden).GetValue(mForm), MessageControlClass).RegisterObject("Err", "MsgBox1", New RecordMessage With {.Texts = mErrors})
    End Sub

    Private Function Node(vPath As String) As TreeNode
        ' Reads the private mTreeCtrl to map a settings path such as \Home\BatchList to its tree
        ' node.
        Return CType(GetType(FormConfig).GetProperty("mTreeCtrl", Hidden).GetValue(mForm), TreeAndPanelContorlForTreeDBClass).GetNode(vPath)
    End Function

    ' Selects the node and runs the action of its context menu item with that Tag, as a click on it does
    ' (the delete items ask first).
    Private Sub Menu(vNode As TreeNode, vAction As String)
        mForm.TreeView1.SelectedNode = vNode
        ' Single fails the test when no item, or more than one, carries this Tag.
        Dim lItem = mForm.TreeView1.ContextMenuStrip.Items.Cast(Of ToolStripItem).Single(Function(i) CStr(i.Tag) = vAction)
        ' The handler is invoked directly and would run even for a disabled item, so this check
        ' stands in for what a real click would refuse.
        Assert.True(lItem.Enabled, vAction)
        GetType(FormConfig).GetMethod("ContextMenu_Click", Hidden).Invoke(mForm, {lItem, EventArgs.Empty})
    End Sub

    ' Ends the label edit begun by 名前の変更 with vText as the tree does; True when the name is refused.
    Private Function Rename(vNode As TreeNode, vText As String, vAction As String) As Boolean
        Menu(vNode, vAction)
        Dim lArgs As New NodeLabelEditEventArgs(vNode, vText)
        GetType(FormConfig).GetMethod("TreeView1_AfterLabelEdit", Hidden).Invoke(mForm, {mForm.TreeView1, lArgs})
        ' Invoking the handler does not end the edit, so an accepted name is committed and put on
        ' the node by hand, as the tree would after the event.
        If Not lArgs.CancelEdit Then vNode.EndEdit(True) : vNode.Text = vText
        Return lArgs.CancelEdit
    End Function

    Private Shared Function Keys(vPath As String) As String
        Dim lThread As TreeDBClass = gConfig.ThreadOfPath(vPath)
        ' Only threads holding ThreadType count, that is nodes as SettingsBuilder writes them, so
        ' value threads such as HomeType are left out; under \Home this gives
        ' MailServerList,BatchList.
        Return String.Join(",", lThread.Keys.Where(Function(k) lThread.DataType(k) = TreeDBClass.eDataType.Thread AndAlso lThread.Thread(k).Exists("ThreadType")))
    End Function

    Private Shared Function Value(vPath As String, vName As String) As String
        Return gConfig.ThreadOfPath(vPath).DataValue(vName)
    End Function

    <Fact>
    Public Sub OpensWithTheDefaultTreeAndOkStoresIt()
        Open()
        Assert.Equal("共通設定", mForm.TreeView1.Nodes.Cast(Of TreeNode).Single.Text)
        Assert.Equal("メールサーバー設定,バッチ設定", Texts(Node("\Home")))
        Assert.True(Node("\Home").IsSelected AndAlso mForm.PanelHome.Visible)
        ' A right click below the last node keeps the selection and shows no error.
        GetType(FormConfig).GetMethod("TreeView1_MouseClick", Hidden).Invoke(mForm, {mForm.TreeView1, New MouseEventArgs(MouseButtons.Right, 1, 5, mForm.TreeView1.Height - 5, 0)})
        Assert.True(Node("\Home").IsSelected)
        ' The log line limit shows 500 on a new settings file.
        Assert.Equal("500", mForm.cboCommonLogMaxLine.SelectedValue)
        mForm.ButtonOK.PerformClick()
        Assert.Equal("MailServerList,BatchList", Keys("\Home"))
        ' After OK the default common settings are in gConfig, with chkCommonEndQuestion checked.
        Assert.Equal("True", Value("\Home\HomeType\chkCommonEndQuestion", "Checked"))
    End Sub

    <Fact>
    Public Sub CommonSettingsAreKeptOnOkAndDroppedOnCancel_SizeAndSplitterRemembered()
        Open()
        mForm.chkCommonTimerStart.Checked = True
        mForm.cboCommonLogMaxLine.SelectedValue = "1000"
        mForm.txtCommonLogFile.Text = "common.log"
        mForm.TreeView1.SelectedNode = Node("\Home\BatchList")
        ' Moving to another node already writes the panel's values to gConfig, before OK.
        Assert.Equal("common.log", Value("\Home\HomeType\txtCommonLogFile", "Text"))
        mForm.TreeView1.SelectedNode = Node("\Home")
        ' Unchecking this hides the log tab, which the reopened window no longer shows, and OK
        ' then drops its settings.
        mForm.chkCommonWriteLog.Checked = False
        mForm.Size = New Size(800, 600)
        mForm.SplitContainer1.SplitterDistance = 220
        mForm.ButtonOK.PerformClick()
        Assert.Equal("True", Value("\Home\HomeType\chkCommonTimerStart", "Checked"))
        ' The hidden log tab's settings are dropped, so no common log is written.
        Assert.False(gConfig.ExistsOfPath("\Home\HomeType\txtCommonLogFile\"))

        Open()
        Assert.Equal(New Size(800, 600), mForm.Size)
        Assert.Equal(220, mForm.SplitContainer1.SplitterDistance)
        Assert.True(mForm.chkCommonTimerStart.Checked)
        Assert.Equal("1000", mForm.cboCommonLogMaxLine.SelectedValue)
        Assert.DoesNotContain(mForm.tabCommonLog, mForm.tabCommon.TabPages.Cast(Of TabPage))
        mForm.chkCommonTimerStart.Checked = False
        mForm.ButtonCancel.PerformClick()
        ' Cancel leaves the stored True in place even though the box was unchecked.
        Assert.Equal("True", Value("\Home\HomeType\chkCommonTimerStart", "Checked"))
    End Sub

    Private Sub GlobalData(vButton As Button, vName As String, vText As String)
        mForm.txtGlobalDataName.Text = vName
        mForm.txtGlobalDataString.Text = vText
        vButton.PerformClick()
    End Sub

    <Fact>
    Public Sub GlobalDataIsAddedChangedMovedAndDeleted_UsedOrUnknownNamesRefused()
        Open()
        mForm.tabCommon.SelectedTab = mForm.tabGlobalData
        For Each lName In {"A", "B", "C"}
            GlobalData(mForm.btnGlobalDataAdd, lName, lName.ToLower)
        Next
        ' Adding A again and updating the unknown Z are both refused, each giving one recorded
        ' error.
        GlobalData(mForm.btnGlobalDataAdd, "A", "x")
        GlobalData(mForm.btnGlobalDataUpdate, "Z", "x")
        Assert.Equal({"既に使用されている名前です。", "名前が見つかりません。追加してください。"}, mErrors)
        GlobalData(mForm.btnGlobalDataUpdate, "B", "two")
        mForm.livGlobalDataList.Items("C").Selected = True
        mForm.btnGlobalDataListUp.PerformClick()
        ' C moves up twice: A,B,C becomes A,C,B and then C,A,B; deleting A leaves C,B as stored.
        mForm.btnGlobalDataListUp.PerformClick()
        mForm.livGlobalDataList.SelectedItems.Clear()
        mForm.livGlobalDataList.Items("A").Selected = True
        mForm.btnGlobalDataDelete.PerformClick()
        mForm.ButtonOK.PerformClick()

        Const lList As String = "\Home\HomeType\livGlobalDataList\ListViewItem"
        Assert.Equal({"C", "B"}, gConfig.ThreadOfPath(lList).Keys)
        Assert.Equal("two", Value(lList & "\B\SubItem", "String"))
        Dim lExec As New AppExecClass()
        ' A new macro object reads the saved list on its own, so this shows OK stored what
        ' GET_GLOBAL_DATA uses; C was added with the value c.
        Dim lMacro As New AppMacroClass(New StringTokenizerOfeDocArrangementClass, lExec, lExec.DataManager, lExec.UserData, Nothing, False)
        Assert.Equal("c", lMacro.Macro("GET_GLOBAL_DATA", New ArrayList From {"C"}))
    End Sub

    <Fact>
    Public Sub MailServerIsAddedAndDeleted_UsedNameRefused_PasswordEncrypted_TestSendReachesSmtp()
        Open()
        mForm.TreeView1.SelectedNode = Node("\Home\MailServerList")
        ' The button and the menu item each add a server, giving MailServer and MailServer1.
        mForm.btnMailServerListAddMailServer.PerformClick()
        Menu(Node("\Home\MailServerList"), "AddMailServer")
        Dim lServer As New StepHostTests.TinySmtpServer
        mForm.TreeView1.SelectedNode = Node("\Home\MailServerList\MailServer")
        mForm.txtMailServerSmtpServer.Text = "127.0.0.1"
        mForm.txtMailServerSmtpPort.Text = lServer.Port.ToString
        mForm.chkMailServerSmtpAuth.Checked = True
        mForm.cboMailServerSmtpAuthMode.SelectedValue = "Login"
        mForm.txtMailServerSmtpAuthUser.Text = "user"
        mForm.txtMailServerSmtpAuthPassword.Text = "secret"
        mForm.txtMailServerTestTo.Text = "to@example.com"
        mForm.txtMailServerTestFrom.Text = "from@example.com"
        mForm.btnMailServerTestSend.PerformClick()
        ' Waits at most ten seconds for the local SMTP server to receive the test mail.
        Assert.True(lServer.Done.Wait(10000))
        Assert.Contains("AUTH LOGIN", lServer.Log)
        Assert.Equal("[eDocMonitor2]テストメール", MimeKit.MimeMessage.Load(New MemoryStream(Text.Encoding.UTF8.GetBytes(lServer.Data))).Subject)
        ' The timer answered the confirmation with Yes and the closing note with OK, and recorded
        ' both texts.
        Assert.Equal({"テストメールを送信します。よろしいですか？", "テストメールを送信しました。"}, mBoxes)

        ' The new name is already in use, so the rename is refused, and the second server is then
        ' deleted.
        Assert.True(Rename(Node("\Home\MailServerList\MailServer1"), "メールサーバー1", "RenameBatch"))
        Assert.Equal({"既に使用されている名前です。"}, mErrors)
        Menu(Node("\Home\MailServerList\MailServer1"), "DeleteBatch")
        mForm.ButtonOK.PerformClick()

        Assert.Equal("MailServer", Keys("\Home\MailServerList"))
        Const lType As String = "\Home\MailServerList\MailServer\MailServerType\"
        ' The password is stored as CryptRc4Class.CryptString of the typed text with the SMTP_PASS
        ' key, not as typed.
        Assert.Equal(CryptRc4Class.CryptString("secret", AppMacroClass.SMTP_PASS), Value(lType & "txtMailServerSmtpAuthPassword", "Text"))
    End Sub

    Private Shared Function Texts(vNode As TreeNode) As String
        Return String.Join(",", vNode.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text))
    End Function

    Private Sub Add(vButton As Button, ParamArray vTexts As String())
        ' Takes control name and text in pairs; Find searches all child controls, and a trailing
        ' odd name is ignored because the loop stops at Length - 2.
        For i As Integer = 0 To vTexts.Length - 2 Step 2
            CType(mForm.Controls.Find(vTexts(i), True)(0), TextBox).Text = vTexts(i + 1)
        Next
        vButton.PerformClick()
    End Sub

    <Fact>
    Public Sub BatchIsAddedWithDefaultStepsCopiedMovedDeleted_SettingsSaved_BadTimesRefused()
        Open()
        mForm.TreeView1.SelectedNode = Node(B.TrimEnd("\"c))
        mForm.btnBatchListAddBatch.PerformClick()
        ' Adding a batch selects it, so SelectedNode is the new batch.
        Dim lBatch As TreeNode = mForm.TreeView1.SelectedNode
        Assert.Equal("DocuWorks文書変換1,正常の場合1,エラーの場合1,通知1", Texts(lBatch))
        ' The third default step, Nodes(2), holds a file move of its own.
        Assert.Equal("ファイル移動2", Texts(lBatch.Nodes(2)))
        mForm.chkWatchUnderFolder.Checked = True
        Add(mForm.btnWatchFolderAdd, "txtWatchFolder", mDir)
        mForm.tabBatch.SelectedTab = mForm.tabSchedule
        Add(mForm.btnOutAdd, "txtOutStartTime", "13:00", "txtOutEndTime", "12:00")
        Add(mForm.btnOutAdd, "txtOutStartTime", "12:00", "txtOutEndTime", "25:00")
        Add(mForm.btnOutAdd, "txtOutStartTime", "12:00", "txtOutEndTime", "13:00")
        mForm.rdoScheduleTime.Checked = True
        Add(mForm.btnTimeAdd, "txtTime", "9:7x")
        Add(mForm.btnTimeAdd, "txtTime", "09:00")
        Add(mForm.btnTimeAdd, "txtTime", "09:00")
        ' The first five characters of the four errors, in order: end before start (13:00 to
        ' 12:00), 25:00, 9:7x, then the repeated 09:00.
        Assert.Equal("終了時刻は,HH:MM,HH:MM,既に同じ時", String.Join(",", mErrors.Select(Function(m) m.Substring(0, 5))))
        CType(mForm.Controls.Find("chkLoopFileSort", True)(0), CheckBox).Checked = True
        mForm.cboLoopFileSortTarget.SelectedValue = "UpdateDate"
        mForm.cboBatchLog.SelectedValue = "OutLog"
        ' The copy is Batch1 with text バッチ2 and the same panel values; it is moved above Batch,
        ' and Batch2, added after, is deleted, leaving Batch1,Batch.
        Menu(lBatch, "CopyBatch")
        Menu(Node(B & "Batch1"), "UpBatch")
        Menu(Node(B.TrimEnd("\"c)), "AddBatch")
        Menu(Node(B & "Batch2"), "DeleteBatch")
        mForm.ButtonOK.PerformClick()

        Assert.Equal("Batch1,Batch", Keys("\Home\BatchList"))
        Assert.Equal("バッチ2", Value(B & "Batch1", "Text"))
        ' The copy carries every value checked here, so both batches must match.
        For Each lType In {B & "Batch\BatchType\", B & "Batch1\BatchType\"}
            Assert.Equal("する", Value(lType & "livWatchFolder\ListViewItem\" & mDir & "\SubItem", "UnderFolder"))
            Assert.Equal("12:00～13:00|09:00", Value(lType & "lstOutInterval\Items", "1") & "|" & Value(lType & "lstTime\Items", "1"))
            Assert.Equal("True|UpdateDate|OutLog", Value(lType & "rdoScheduleTime", "Checked") & "|" & Value(lType & "cboLoopFileSortTarget", "SelectedValue") & "|" & Value(lType & "cboBatchLog", "SelectedValue"))
        Next
    End Sub

    <Fact>
    Public Sub StepsAreAddedAtTheirPlaceRenamedMovedAndDeleted_PanelValuesKept()
        Open()
        Menu(Node("\Home\MailServerList"), "AddMailServer")
        Menu(Node(B.TrimEnd("\"c)), "AddBatch")
        Dim lBatch As TreeNode = Node(B & "Batch")
        ' A batch made with a notify step offers no second one.
        Assert.DoesNotContain("AddNotify", mForm.TreeView1.ContextMenuStrip.Items.Cast(Of ToolStripItem).Select(Function(i) CStr(i.Tag)))
        For Each lAction In {"AddFileCopy", "AddSendMailSchedule", "AddConvertXdw"}
            Menu(lBatch, lAction)
        Next
        Menu(lBatch.Nodes("If"), "AddSendMail")
        Assert.Equal("DocuWorks文書変換1,DocuWorks文書変換2,正常の場合1,エラーの場合1,ファイルコピー1,メール送信(スケジュール毎)1,通知1", Texts(lBatch))
        ' Each step goes to its own place and not simply last: the second DocuWorks step follows
        ' the first, copy and scheduled mail come before 通知1, and the per-file mail lands before
        ' the move in If.
        Assert.Equal("メール送信(ファイル毎)1,ファイル移動1", Texts(lBatch.Nodes("If")))
        ' Up is off on the first step, down on the last.
        mForm.TreeView1.SelectedNode = lBatch.FirstNode
        Assert.False(mForm.TreeView1.ContextMenuStrip.Items("UpProc").Enabled)
        mForm.TreeView1.SelectedNode = lBatch.Nodes("If").LastNode
        Assert.False(mForm.TreeView1.ContextMenuStrip.Items("DownProc").Enabled)

        Dim lCopy As TreeNode = lBatch.Nodes("FileCopy")
        mForm.TreeView1.SelectedNode = lCopy
        mForm.txtMoveCopyFolderTo.Text = mDir
        mForm.TreeView1.SelectedNode = lBatch.Nodes("If").Nodes("FileMove")
        ' FileCopy and FileMove share the text box, but each step keeps its own value: the move
        ' shows empty and the copy gets mDir back.
        Assert.Equal("", mForm.txtMoveCopyFolderTo.Text)
        mForm.TreeView1.SelectedNode = lCopy
        Assert.Equal(mDir, mForm.txtMoveCopyFolderTo.Text)
        Assert.True(Rename(lCopy, "ファイル移動2", "RenameProc"))
        ' A name already used is refused with a recorded error; 控え is accepted.
        Assert.False(Rename(lCopy, "控え", "RenameProc"))
        Menu(lCopy, "UpProc")
        Menu(lBatch.Nodes("ConvertXdw1"), "DeleteProc")
        ' Without its notify step the batch offers one again, added last.
        Menu(lBatch.Nodes("Notify"), "DeleteProc")
        Menu(lBatch, "AddNotify")
        mForm.ButtonOK.PerformClick()

        Assert.Equal({"既に使用されている名前です。"}, mErrors)
        Assert.Empty(mBoxes)
        ' FileCopy now sits above If1, ConvertXdw1 is gone and the re-added Notify is last.
        Assert.Equal("ConvertXdw,If,FileCopy,If1,SendMailSchedule,Notify", Keys(B & "Batch"))
        Assert.Equal("控え", Value(B & "Batch\FileCopy", "Text"))
        Assert.Equal(mDir, Value(B & "Batch\FileCopy\FileCopyType\txtMoveCopyFolderTo", "Text"))
        ' A scheduled mail step is stored with its timing set to Schedule.
        Assert.Equal("Schedule", Value(B & "Batch\SendMailSchedule\SendMailScheduleType\cboSendMailTiming", "SelectedValue"))
    End Sub

    <Fact>
    Public Sub MacroMenuOnATextBoxEditsItAndPastesTheMacroAtTheCaret()
        Open()
        mForm.tabCommon.SelectedTab = mForm.tabGlobalData
        GlobalData(mForm.btnGlobalDataAdd, "COMPANY", "ACME")
        ' OK stores the global data, and the reopened window lists it in its macro menu.
        mForm.ButtonOK.PerformClick()
        Open()
        Menu(Node(B.TrimEnd("\"c)), "AddBatch")
        Dim lBox As TextBox = mForm.txtWatchFolder
        Dim lItems As ToolStripItemCollection = lBox.ContextMenuStrip.Items
        Assert.Null(lBox.ContextMenu)
        mForm.ActiveControl = lBox
        lBox.Text = "C:\in\"
        ' The caret sits after C:\, at index 3, where the date macro is inserted.
        lBox.Select(3, 0)
        Dim lMacro As ToolStripItemCollection = CType(lItems("Sub1"), ToolStripMenuItem).DropDownItems
        CType(lMacro("Date"), ToolStripMenuItem).DropDownItems("Date3").PerformClick()
        Assert.Equal("C:\{%DATE(yyyyMMdd)}in\", lBox.Text)
        Assert.Contains("{%GET_GLOBAL_DATA(COMPANY)}", CType(lMacro("GlobalData"), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).Select(Function(i) CStr(i.Tag)))
        lItems("SelectAll").PerformClick()
        lItems("Cut").PerformClick()
        Assert.Equal("", lBox.Text)
        ' Cut moved the text through the clipboard, and Paste puts it back whole.
        lItems("Paste").PerformClick()
        Assert.Equal("C:\{%DATE(yyyyMMdd)}in\", lBox.Text)
    End Sub

    ' Answers each modal box the window shows with はい or OK, recording its text, so that none is left waiting.
    Private Shared Function AnswerBoxes(vTexts As List(Of String)) As Timer
        Dim lTimer As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler lTimer.Tick, Sub()
                                    ' ToList takes the modal forms first, since setting
                                    ' DialogResult closes a box and changes OpenForms during the
                                    ' loop.
                                    For Each lBox In Application.OpenForms.Cast(Of Form).Where(Function(f) f.Modal).ToList
                                        Dim lAll = Descendants(lBox)
                                        vTexts.AddRange(lAll.OfType(Of Label).Select(Function(l) l.Text))
                                        ' Yes is chosen when a button returns Yes, else OK;
                                        ' setting DialogResult on a modal form ends its
                                        ' ShowDialog.
                                        lBox.DialogResult = If(lAll.OfType(Of Button).Any(Function(b) b.DialogResult = DialogResult.Yes), DialogResult.Yes, DialogResult.OK)
                                    Next
                                End Sub
        Return lTimer
    End Function

    ''' <summary>
    ''' Walks the control tree depth first, each control listed before its children.
    ''' </summary>
    Private Shared Function Descendants(vControl As Control) As List(Of Control)
        Dim lList As New List(Of Control)
        For Each lChild As Control In vControl.Controls
            lList.Add(lChild)
            lList.AddRange(Descendants(lChild))
        Next
        Return lList
    End Function
End Class
