Imports System.Threading

''' <summary>
''' Main window: the log list, the monitoring that runs each batch on its schedule over the files of
''' its watch folders (one run at a time, off the window's thread), and the tray icon.
''' </summary>
Public Class FormMain
    ''' <summary>
    ''' ChangeNotifyIconCall maps ok to the application icon and ng to the error icon.
    ''' </summary>
    Public Enum enumStatusIconType
        ok
        ng
    End Enum

    Private mLogList As ListViewMessage         'ログ一覧（正常、エラー、エラー画面のみ、状態）
    ''' <summary>
    ''' Set and cleared by RunBatch on the run thread and read by CancelRun on the window's thread;
    ''' it is Nothing between runs.
    ''' </summary>
    Private mExec As AppExecClass               '実行中のバッチ
    ''' <summary>
    ''' Nothing until the first run starts, so IsRunning also checks for Nothing before asking
    ''' IsAlive.
    ''' </summary>
    Private mRunThread As Thread
    ''' <summary>
    ''' Written when a batch is picked as due, not when it finishes, so an interval counts from the
    ''' start of a run; a key with no entry counts as never run.
    ''' </summary>
    Private mLastRun As New Dictionary(Of String, DateTime)   'バッチキーごとの最後の実行時刻
    Private mLogMenu As AppLogListMenuClass
    ' 共通設定のタスク動作（設定画面を閉じた時に読み直す）
    Private mEndQuestion As Boolean
    Private mIconDisable As Boolean
    Private mNotListClear As Boolean

    Private Sub FormMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Text = AppName
            ' Built before LoadCommonOption because that method sets its MaxCount.
            mLogList = New ListViewMessage(livLog, "Time", ListViewMessage.eListSequence.Tail, -1) With {
                .NameOfMessage = "Message", .NameOfSubText = "File"}
            LoadCommonOption()
            If CommonValue("chkCommonStartMinimize", "Checked") = "True" Then
                Me.WindowState = FormWindowState.Minimized
            End If
            If CommonValue("chkCommonTimerStart", "Checked") = "True" Then
                StartMonitoring()
            Else
                SBar.Text = "停止中"
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub FormMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user asks for confirmation; closes for other reasons go straight on.
        If mEndQuestion AndAlso e.CloseReason = CloseReason.UserClosing Then
            If MessageBox.Show(Me, "終了しますか？", AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then
                e.Cancel = True
                Return
            End If
        End If
        ' The timer stops first so that no new run can start while the current one is told to
        ' cancel.
        Timer1.Stop()
        ' This only raises the cancel flag; the background run thread does not keep the process
        ' alive.
        CancelRun()
        NotifyIcon1.Visible = False
    End Sub

#Region "メニュー"
    Private Sub mnuConfig_Click(sender As Object, e As EventArgs) Handles mnuConfig.Click
        Try
            ' One settings window at a time; runs wait while it is open (see Timer1_Tick).
            If gFormConfig IsNot Nothing OrElse IsRunning() Then Return
            gFormConfig = New FormConfig
            gFormConfig.ShowDialog(Me)
            ' Reloads the common options after the dialog closes, so changed task settings take
            ' effect at once.
            LoadCommonOption()
        Catch ex As Exception
            ErrorMessage(ex)
        Finally
            ' Clearing the reference lets Timer1_Tick start runs again.
            gFormConfig = Nothing
        End Try
    End Sub

    Private Sub mnuStart_Click(sender As Object, e As EventArgs) Handles mnuStart.Click
        StartMonitoring()
    End Sub

    Private Sub mnuStop_Click(sender As Object, e As EventArgs) Handles mnuStop.Click
        ' Stops only new runs; a batch that is running goes on, and RunBatches sets the status bar
        ' from Timer1.Enabled when it ends.
        Timer1.Stop()
        mnuStart.Enabled = True
        mnuStop.Enabled = False
        SBar.Text = "停止中"
    End Sub

    Private Sub mnuCancel_Click(sender As Object, e As EventArgs) Handles mnuCancel.Click
        CancelRun()
    End Sub

    Private Sub CancelRun()
        ' A local copy, because the run thread can set mExec to Nothing between the check and the
        ' assignment.
        Dim lExec As AppExecClass = mExec
        If lExec IsNot Nothing Then lExec.Cancel = True
    End Sub

    Private Sub mnuExit_Click(sender As Object, e As EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub NotifyIcon1_DoubleClick(sender As Object, e As EventArgs) Handles NotifyIcon1.DoubleClick
        Me.Show()
        Me.WindowState = FormWindowState.Normal
        Me.Activate()
    End Sub

    ''' <summary>
    ''' ログ一覧の右クリックで、その行のメニューを開く
    ''' </summary>
    Private Sub livLog_MouseUp(sender As Object, e As MouseEventArgs) Handles livLog.MouseUp
        Try
            If e.Button <> MouseButtons.Right Then Return
            Dim lItem As ListViewItem = livLog.GetItemAt(e.X, e.Y)
            If lItem Is Nothing Then Return
            ' A new menu is built on each right click and kept in mLogMenu so that
            ' LogListMenu_Click can read the clicked row.
            mLogMenu = New AppLogListMenuClass(Me, lItem)
            mLogMenu.AddCustomMenuOfLogList(AddressOf LogListMenu_Click)
            mLogMenu.ContextMenuStrip.Show(livLog, e.Location)
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    Private Sub LogListMenu_Click(sender As Object, e As EventArgs)
        Try
            ' The item tagged CopyMessage copies the Message column text of the row that was
            ' right-clicked.
            If CStr(CType(sender, ToolStripItem).Tag) = "CopyMessage" Then
                Clipboard.SetText(mLogMenu.ListViewItem.SubItems(colMessage.Name).Text)
            End If
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub
#End Region

#Region "監視"
    Public Sub StartMonitoring()
        Timer1.Start()
        mnuStart.Enabled = False
        mnuStop.Enabled = True
        SBar.Text = "監視中"
    End Sub

    Private Function IsRunning() As Boolean
        Return mRunThread IsNot Nothing AndAlso mRunThread.IsAlive
    End Function

    ''' <summary>
    ''' 実行時刻になったバッチを、別スレッドで１つずつ実行する
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            ' A tick is skipped while settings are open or a run is alive; nothing is recorded
            ' then, so the batches are checked again on the next tick.
            If gFormConfig IsNot Nothing OrElse IsRunning() Then Return
            ' GetDueBatchKeys records each returned key as run at this moment, before the thread
            ' starts.
            Dim lKeys As List(Of String) = GetDueBatchKeys(Now)
            If lKeys.Count = 0 Then Return
            mnuConfig.Enabled = False
            mnuCancel.Enabled = True
            ' A background thread, so it does not keep the process alive at exit; the lambda
            ' captures this tick's key list.
            mRunThread = New Thread(Sub() RunBatches(lKeys)) With {.IsBackground = True}
            ' The apartment state has to be set before Start.
            mRunThread.SetApartmentState(ApartmentState.STA)
            mRunThread.Start()
        Catch ex As Exception
            ' Tick errors go to the log list and not to a dialog, so the timer keeps going.
            mLogList.MessageOut(ex.Message, "")
        End Try
    End Sub

    Private Sub RunBatches(vKeys As List(Of String))
        For Each lKey As String In vKeys
            RunBatch(lKey)
        Next
        ' Runs on the run thread, so the menus and status bar are restored through OnWindow.
        OnWindow(Sub()
                     mnuConfig.Enabled = True
                     mnuCancel.Enabled = False
                     ' Shows 停止中 if monitoring was stopped while the run was going.
                     SBar.Text = If(Timer1.Enabled, "監視中", "停止中")
                 End Sub)
    End Sub

    ''' <summary>
    ''' Keys of the batches under \Home\BatchList that are due at vNow; each one returned counts as
    ''' run at vNow. 間隔: due when the interval has passed since its last run (at once when never
    ''' run), unless vNow is in an lstOutInterval range "HH:MM～HH:MM" (end excluded). 時刻: due once
    ''' within the minute of each lstTime "HH:MM".
    ''' </summary>
    Public Function GetDueBatchKeys(vNow As DateTime) As List(Of String)
        Dim lKeys As New List(Of String)
        If Not gConfig.ExistsOfPath("\Home\BatchList\") Then Return lKeys
        With gConfig.Thread("Home").Thread("BatchList")
            For Each lKey As String In .Keys
                ' Only child threads whose Tag value is BatchType are batches; other entries are
                ' skipped.
                If .DataType(lKey) = TreeDBClass.eDataType.Thread AndAlso .Thread(lKey).DataValue("Tag") = "BatchType" Then
                    If IsDue(lKey, .Thread(lKey).Thread("BatchType"), vNow) Then
                        ' Recorded here so the same batch is not picked again on the next tick
                        ' while it runs.
                        mLastRun(lKey) = vNow
                        lKeys.Add(lKey)
                    End If
                End If
            Next
        End With
        Return lKeys
    End Function

    Private Function IsDue(vKey As String, vType As TreeDBClass, vNow As DateTime) As Boolean
        ' A never-run key stays at MinValue, so vNow minus it exceeds any interval and the batch
        ' is due at once.
        Dim lLast As DateTime = DateTime.MinValue
        mLastRun.TryGetValue(vKey, lLast)
        Dim lMinute As Double = vNow.TimeOfDay.TotalMinutes
        ' A checked time schedule decides alone; the interval settings are not read.
        If CtrlValue(vType, "rdoScheduleTime", "Checked") = "True" Then
            For Each lTime As String In ListItems(vType, "lstTime")
                Dim lAt As Integer = ToMinute(lTime)
                ' Example: "09:30" gives 570; at 09:30:40 the floor of 570.67 is 570, and lLast is
                ' before today's 09:30, so it is due. lLast then becomes 09:30:40, so later ticks
                ' in that minute fail. Entries that are not times give -1 and never match.
                If lAt >= 0 AndAlso Math.Floor(lMinute) = lAt AndAlso lLast < vNow.Date.AddMinutes(lAt) Then Return True
            Next
            Return False
        End If
        ' With neither schedule checked, the batch is never due.
        If CtrlValue(vType, "rdoScheduleInterval", "Checked") <> "True" Then Return False
        For Each lRange As String In ListItems(vType, "lstOutInterval")
            Dim lPart() As String = lRange.Split("～"c)
            ' Example: "12:00～13:00" gives 720 to 780, so 12:59 (779) is skipped and 13:00 (780)
            ' is not.
            If lPart.Length = 2 AndAlso ToMinute(lPart(0)) <= lMinute AndAlso lMinute < ToMinute(lPart(1)) Then Return False
        Next
        ' Val reads a leading number and gives 0 for empty text; for example 1, 30, 0 is 1 h 30
        ' min, and all empty is a zero interval, due on every tick.
        Dim lInterval As New TimeSpan(CInt(Val(CtrlValue(vType, "txtIntervalHour", "Text"))),
                                      CInt(Val(CtrlValue(vType, "txtIntervalMinute", "Text"))),
                                      CInt(Val(CtrlValue(vType, "txtIntervalSecond", "Text"))))
        Return vNow - lLast >= lInterval
    End Function

    ''' <summary>
    ''' "HH:MM" as minutes of the day ("24:00" is 1440), -1 when it is no time
    ''' </summary>
    Private Shared Function ToMinute(vTime As String) As Integer
        Dim lPart() As String = vTime.Trim.Split(":"c)
        ' Example: " 9:05" gives 545; "24:00" gives 1440, so a range can end at midnight.
        If lPart.Length <> 2 OrElse Not IsNumeric(lPart(0)) OrElse Not IsNumeric(lPart(1)) Then Return -1
        Return CInt(lPart(0)) * 60 + CInt(lPart(1))
    End Function

    Private Shared Function CtrlValue(vData As TreeDBClass, vName As String, vValue As String) As String
        ' A missing control gives "", so every comparison with "True" fails and the option counts
        ' as off.
        If vData.Exists(vName) Then Return vData.Thread(vName).DataValue(vValue)
        Return ""
    End Function

    Private Shared Function ListItems(vData As TreeDBClass, vName As String) As List(Of String)
        Dim lItems As New List(Of String)
        ' Values are returned in the order of the Items thread's keys; a missing list gives an
        ' empty list.
        If vData.ExistsOfPath("\" & vName & "\Items\") Then
            With vData.Thread(vName).Thread("Items")
                For Each lKey As String In .Keys
                    lItems.Add(.DataValue(lKey))
                Next
            End With
        End If
        Return lItems
    End Function

    ''' <summary>
    ''' Runs one batch now on the calling thread: searches its watch folders, then Exec.
    ''' </summary>
    Public Sub RunBatch(vKey As String)
        Dim lMsg As MessageControlClass = CreateMessageControl()
        Try
            ' One database per batch key in the temp FileList folder, deleted first so that it
            ' holds only this run's files.
            Dim lDbFile As String = Path.Combine(CreateTempFolder("FileList"), vKey & ".db")
            If IO.File.Exists(lDbFile) Then IO.File.Delete(lDbFile)
            mExec = New AppExecClass(vKey, lMsg, lDbFile)
            Try
                Dim lCount As Integer = SearchFiles(mExec)
                ' The log is cleared only when files were found and the keep-list option is off,
                ' through OnWindow because this runs on the run thread.
                If lCount > 0 AndAlso Not mNotListClear Then OnWindow(Sub() livLog.Items.Clear())
                ' Exec is called even when no file was found.
                mExec.Exec(lCount)
            Finally
                ' Disposed and cleared even if Exec throws, so CancelRun has nothing to flag
                ' between runs.
                mExec.Dispose()
                mExec = Nothing
            End Try
        Catch ex As Exception
            Dim lText As String = ex.Message
            ' An AppException supplies its own message text; other exceptions use Message.
            If TypeOf ex Is AppException Then lText = CType(ex, AppException).CreateMessage
            lMsg.MessageOut(lText, "エラー画面のみ")
        End Try
    End Sub

    ''' <summary>
    ''' Registers the files of the batch's watch folders (livWatchFolder rows: folder, patterns split
    ''' on ";", subfolders when UnderFolder is する, all through the run's macros) as InputFileList
    ''' in the run's database and returns their count.
    ''' </summary>
    Public Function SearchFiles(vExec As AppExecClass) As Integer
        Dim lCount As Integer = 0
        Dim lType As TreeDBClass = vExec.CurrentData.Thread("BatchType")
        If Not lType.ExistsOfPath("\livWatchFolder\ListViewItem\") Then Return 0
        ' Ignores case, so a file matched by several rows or patterns (for example "*.txt;*.TXT")
        ' is counted and registered once.
        Dim lFound As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Dim lFileList As New AppFileListClass(vExec.DbFilePath)
        Try
            lFileList.BeginTransaction()
            With lType.Thread("livWatchFolder").Thread("ListViewItem")
                For Each lName As String In .Keys
                    If .DataType(lName) <> TreeDBClass.eDataType.Thread Then Continue For
                    Dim lRow As TreeDBClass = .Thread(lName)
                    Try
                        ' The folder is the row's Text, or the row's key when Text is empty, after
                        ' macro expansion.
                        Dim lFolder As String = vExec.ParseMacro(If(lRow.DataValue("Text") <> "", lRow.DataValue("Text"), lName))
                        Dim lOption As SearchOption = SearchOption.TopDirectoryOnly
                        If CtrlValue(lRow, "SubItem", "UnderFolder") = "する" Then lOption = SearchOption.AllDirectories
                        For Each lPattern As String In vExec.ParseMacro(CtrlValue(lRow, "SubItem", "File")).Split(";"c)
                            If lPattern.Trim = "" Then Continue For
                            For Each lFile As String In Directory.GetFiles(lFolder, lPattern.Trim, lOption)
                                If lFound.Add(lFile) Then
                                    lCount += 1
                                    ' The number passed is the running count, so the files are
                                    ' numbered 1 to n in the order found.
                                    lFileList.AddFileList("InputFileList", Path.GetDirectoryName(lFile), Path.GetFileName(lFile), lCount.ToString)
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        ' An error on one row is logged under that row's name, and the next row is
                        ' still searched; files already added stay.
                        vExec.Msg.MessageOut(vExec.GetErrorMessage(ex), "エラー", lName)
                    End Try
                Next
            End With
        Finally
            ' Committed in Finally, so the files added before an exception are kept.
            lFileList.Commit()
            lFileList.DisConnect()
        End Try
        Return lCount
    End Function

    ''' <summary>
    ''' A fresh message controller for one run, holding the window's message objects
    ''' </summary>
    Private Function CreateMessageControl() As MessageControlClass
        Dim lMsg As New MessageControlClass With {.Form = Me}
        ' All four message kinds go to the same log list.
        For Each lName As String In {"正常", "エラー", "エラー画面のみ", "状態"}
            lMsg.RegisterObject(lName, livLog.Name, mLogList)
        Next
        lMsg.RegisterObject("SBar", SBar.Name, New LabelMessage(SBar))
        lMsg.RegisterObject("プログレスバー1", ProgressBar1.Name, New ProgressBarMessage(ProgressBar1))
        ' 正常通知 messages go to the list of the notification window.
        lMsg.RegisterObject("正常通知", gFormMessage.Name, gFormMessage.MessageList)
        Return lMsg
    End Function
#End Region

#Region "共通設定とタスクトレイ"
    Private Function CommonValue(vName As String, vValue As String) As String
        ' Without a HomeType thread every option reads as "", so the checkboxes count as off and
        ' MaxCount as 0.
        If Not gConfig.ExistsOfPath("\Home\HomeType\") Then Return ""
        Return CtrlValue(gConfig.Thread("Home").Thread("HomeType"), vName, vValue)
    End Function

    ''' <summary>
    ''' 共通設定のログ行数とタスク動作を読み込む
    ''' </summary>
    Private Sub LoadCommonOption()
        mLogList.MaxCount = CInt(Val(CommonValue("cboCommonLogMaxLine", "SelectedValue")))
        mEndQuestion = CommonValue("chkCommonEndQuestion", "Checked") = "True"
        mIconDisable = CommonValue("chkCommonIconDisable", "Checked") = "True"
        mNotListClear = CommonValue("chkCommonNotListClearBeforeSearch", "Checked") = "True"
        NotifyIcon1.Text = AppName
        NotifyIcon1.Visible = CommonValue("chkCommonNotifyIcon", "Checked") = "True"
    End Sub

    ''' <summary>
    ''' Runs vAction on the window's thread (queued when called from a run).
    ''' </summary>
    Private Sub OnWindow(vAction As Action)
        If Me.InvokeRequired Then
            ' BeginInvoke queues the action without waiting, so the run thread goes on at once.
            Me.BeginInvoke(vAction)
        Else
            vAction()
        End If
    End Sub

    Public Sub ChangeNotifyIconCall(vType As enumStatusIconType)
        ' With the icon option disabled the tray icon is never changed.
        If mIconDisable Then Return
        Dim lIcon As Icon = If(vType = enumStatusIconType.ok, SystemIcons.Application, SystemIcons.Error)
        OnWindow(Sub() NotifyIcon1.Icon = lIcon)
    End Sub

    ''' <summary>
    ''' メッセージ画面を表示する（vSeconds が 0 より大きい時は、その秒数後に閉じる）
    ''' </summary>
    Public Sub ShowMessageCall(vSeconds As Integer)
        OnWindow(Sub() gFormMessage.ShowFor(vSeconds))
    End Sub

    Public Sub ShowBalloonMessageCall(vText As String)
        ' Empty text shows no balloon; a shown one has a 5000 ms timeout.
        If vText = "" Then Return
        OnWindow(Sub() NotifyIcon1.ShowBalloonTip(5000, AppName, vText, ToolTipIcon.Info))
    End Sub
#End Region
End Class
