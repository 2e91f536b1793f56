Imports System.Reflection
Imports System.Text.RegularExpressions
Imports System.Threading
Imports TechnoStyle.DocuWorksAPI

' Batch steps, logs, log list, task options, all-users copy and cancel, run through the main window.
Public Class BatchRunTests
    Inherits MainWindowTestBase

    ' mDir\vName holding the files vFiles (each file's text is its name).
    Private Function Folder(vName As String, ParamArray vFiles As String()) As String
        ' CreateDirectory leaves an existing folder as it is, so a later call with the same name
        ' only adds files to it; WriteAllText replaces any file already there.
        Dim lFolder As String = Path.Combine(mDir, vName)
        Directory.CreateDirectory(lFolder)
        For Each lFile As String In vFiles
            ' Each file holds its own name as text (a.tif holds "a.tif"), so a test can tell which
            ' source a copy came from by reading it back.
            File.WriteAllText(Path.Combine(lFolder, lFile), lFile)
        Next
        Return lFolder
    End Function

    ' A batch "Batch" watching mDir\in (made with vFiles) for *.*.
    Private Function Batch(ParamArray vFiles As String()) As TreeDBClass
        ' The key "Batch" is the default key of Run, so Run() with no argument runs this batch.
        Dim lBatch As TreeDBClass = AddBatch("Batch", "バッチ1")
        AddWatchFolder(lBatch.Thread("BatchType"), Folder("in", vFiles), "*.*", "しない")
        Return lBatch
    End Function

    ''' <summary>
    ''' The step's key and its shown text are both vText, which is why log messages name the step as
    ''' [vText]; the rename box is ticked only when vRename is not empty, so vRename "" stores
    ''' "False".
    ''' </summary>
    Private Function MoveCopy(vParent As TreeDBClass, vTag As String, vText As String, vTo As String, vOverlap As String, Optional vRename As String = "") As TreeDBClass
        Return Node(vParent, vText, vTag, vText, "txtMoveCopyFolderTo", "Text", vTo, "chkMoveCopyRename", "Checked", CStr(vRename <> ""),
                    "txtMoveCopyRename", "Text", vRename, "cboMoveCopyOverlap", "SelectedValue", vOverlap)
    End Function

    ' Runs the batch as the monitoring does and gives the log list's messages.
    Private Function Run(Optional vKey As String = "Batch") As List(Of String)
        gFormMain.Show()
        ' The batch is started directly by its key, with no watching or timer; DoEvents then lets
        ' queued window messages run before the log list is read.
        gFormMain.RunBatch(vKey)
        Application.DoEvents()
        Return Messages()
    End Function

    Private Shared Function Messages() As List(Of String)
        ' Reads the sub item keyed "Message" of every log row, in list order.
        Return gFormMain.livLog.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems("Message").Text).ToList
    End Function

    Private Shared Sub PumpUntil(vDone As Func(Of Boolean))
        ' The wait gives up silently after 20 seconds, so a timeout shows up as the caller's
        ' failing assertion; a condition that is already true returns at once.
        Dim lLimit As DateTime = DateTime.Now.AddSeconds(20)
        Do Until vDone() OrElse DateTime.Now > lLimit
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
    End Sub

    ' A one-page stand-in document from an image named vImage.
    Private Sub Xdw(vPath As String, vImage As String)
        ' Only the image's file name matters to the tests: Sources reads the page image names back
        ' from the document.
        Dim lImage As String = Path.Combine(mDir, vImage)
        Using lBitmap As New Bitmap(80, 120)
            lBitmap.Save(lImage)
        End Using
        DocuWorks.CreateDocumentFromImageFile(lImage, vPath, New XDW_CREATE_OPTION_EX2)
    End Sub

    Private Shared Function Sources(vXdw As String) As String()
        ' The document is read as text lines: the first line is skipped and each later line gives
        ' the file name of its second tab-separated field, so a line "1<tab>C:\x\source.bmp"
        ' yields "source.bmp".
        Return File.ReadAllLines(vXdw).Skip(1).Select(Function(l) Path.GetFileName(l.Split(vbTab)(1))).ToArray
    End Function

    <Fact>
    Public Sub CopyStepCopiesToTheMacroNameAndKeepsTheSource()
        Dim lOut As String = Path.Combine(mDir, "out")
        ' The rename macro turns a.tif into "a", then "A", then A_c.tif; the text "a.tif" inside
        ' it proves it is a copy of a.tif.
        MoveCopy(Batch("a.tif"), "FileCopyType", "ファイルコピー1", lOut, "AddSeqNo", "{%TO_UPPER({%GET(FileNameWithoutExtension)})}_c.tif")
        Dim lMessages = Run()
        Assert.Equal("a.tif", File.ReadAllText(Path.Combine(lOut, "A_c.tif")))
        Assert.True(File.Exists(Path.Combine(mDir, "in", "a.tif")))
        Assert.Contains(lMessages, Function(m) m.StartsWith("文書コピー[ファイルコピー1]"))
    End Sub

    <Fact>
    Public Sub OverlapRulesAddSeqNoOverWriteNoneAndXdwInsert()
        ' Batch must come first because it creates mDir\in, where the source document is then
        ' written.
        Dim lBatch As TreeDBClass = Batch()
        Xdw(Path.Combine(mDir, "in", "a.xdw"), "source.bmp")
        For Each lRule As String In {"AddSeqNo", "OverWrite", "None"}
            ' Each rule gets its own target folder mDir\<rule> already holding an a.xdw with the
            ' text "old", and a copy step named after the rule that uses that rule for name
            ' clashes.
            File.WriteAllText(Path.Combine(Folder(lRule), "a.xdw"), "old")
            MoveCopy(lBatch, "FileCopyType", lRule, Path.Combine(mDir, lRule), lRule)
        Next
        For Each lRule As String In {"XdwInsertFront", "XdwInsertBottom"}
            ' These targets are real one-page documents, so inserting the source adds a second
            ' page.
            Xdw(Path.Combine(Folder(lRule), "a.xdw"), "target.bmp")
            MoveCopy(lBatch, "FileCopyType", lRule, Path.Combine(mDir, lRule), lRule)
        Next
        File.WriteAllText(Path.Combine(Folder("text"), "a.txt"), "old")
        ' The move renames its file to a.txt, so with XdwInsertBottom the clashing target is a
        ' text file, not a document.
        MoveCopy(lBatch, "FileMoveType", "束ね", Path.Combine(mDir, "text"), "XdwInsertBottom", "a.txt")

        Dim lMessages = Run()
        Dim lSource As String = File.ReadAllText(Path.Combine(mDir, "in", "a.xdw"))
        ' AddSeqNo leaves the old a.xdw untouched and writes the new copy as a(1).xdw.
        Assert.Equal({"old", lSource}, {"a.xdw", "a(1).xdw"}.Select(Function(f) File.ReadAllText(Path.Combine(mDir, "AddSeqNo", f))).ToArray)
        Assert.Equal(lSource, File.ReadAllText(Path.Combine(mDir, "OverWrite", "a.xdw")))
        Assert.Equal("old", File.ReadAllText(Path.Combine(mDir, "None", "a.xdw")))
        Assert.Contains(lMessages, Function(m) m.StartsWith("文書コピー[None] コピー先に同名のファイルが存在するため"))
        ' InsertFront puts the source page before the target's page; InsertBottom puts it after.
        Assert.Equal({"source.bmp", "target.bmp"}, Sources(Path.Combine(mDir, "XdwInsertFront", "a.xdw")))
        Assert.Equal({"target.bmp", "source.bmp"}, Sources(Path.Combine(mDir, "XdwInsertBottom", "a.xdw")))
        ' Only a .xdw target takes pages; the move is refused and the source stays.
        Assert.Contains(lMessages, Function(m) m.StartsWith("束ねでエラー"))
        Assert.Equal("old", File.ReadAllText(Path.Combine(mDir, "text", "a.txt")))
        Assert.True(File.Exists(Path.Combine(mDir, "in", "a.xdw")))
    End Sub

    <Fact>
    Public Sub DeleteStepDeletesTheCurrentFile()
        Node(Batch("a.tif", "b.tif"), "DeleteFile", "DeleteFileType", "ファイル削除1")
        Dim lMessages = Run()
        Assert.Empty(Directory.GetFiles(Path.Combine(mDir, "in")))
        ' Two files in the folder give two delete lines, one for each file the step runs on.
        Assert.Equal(2, lMessages.Where(Function(m) m.StartsWith("[ファイル削除1] ファイル=")).Count)
    End Sub

    ' An If node that ticks the steps vTicked, with one copy to mDir\<vText> as its child.
    Private Sub AddIf(vBatch As TreeDBClass, vText As String, vAndOr As String, vOkNg As String, ParamArray vTicked As String())
        Dim lIf As TreeDBClass = Node(vBatch, vText, "IfType", vText, "cboIfAndOr", "SelectedValue", vAndOr, "cboIfOkNg", "SelectedValue", vOkNg)
        ' The Checked thread holds one value for each step name, "True" or "False" from CStr of a
        ' Boolean, so every If lists both steps and only the ticked ones are "True".
        Dim lChecked As TreeDBClass = lIf.Thread("IfType").CreateThread("lstIfProcList").CreateThread("Checked")
        For Each lStep As String In {"コピー成功", "コピー失敗"}
            lChecked.AddData(CStr(vTicked.Contains(lStep)), lStep)
        Next
        ' The child copy goes to mDir\<vText>, so whether that folder exists shows whether the If
        ' ran its children.
        MoveCopy(lIf, "FileCopyType", vText & "のコピー", Path.Combine(mDir, vText), "AddSeqNo")
    End Sub

    <Fact>
    Public Sub IfRunsItsChildrenWhenTheTickedResultsMatchUnderAllOrAny()
        Dim lBatch As TreeDBClass = Batch("a.tif")
        MoveCopy(lBatch, "FileCopyType", "コピー成功", Path.Combine(mDir, "out"), "AddSeqNo")
        ' A folder path through a file cannot be made, so this copy fails.
        MoveCopy(lBatch, "FileCopyType", "コピー失敗", Path.Combine(mDir, "in", "a.tif", "x"), "AddSeqNo")
        AddIf(lBatch, "AndOk", "And", "Ok", "コピー成功", "コピー失敗")
        AddIf(lBatch, "OrOk", "Or", "Ok", "コピー成功", "コピー失敗")
        AddIf(lBatch, "AndNg", "And", "Ng", "コピー成功", "コピー失敗")
        AddIf(lBatch, "OrNg", "Or", "Ng", "コピー成功", "コピー失敗")
        AddIf(lBatch, "AndNgOne", "And", "Ng", "コピー失敗")
        AddIf(lBatch, "NoneTicked", "Or", "Ok")
        Dim lMessages = Run()
        ' With one success and one failure ticked: And Ok fails, Or Ok passes, And Ng fails, Or Ng
        ' passes; AndNgOne ticks only the failure, so it passes; NoneTicked creates no folder.
        Assert.Equal({"OrOk", "OrNg", "AndNgOne"}, {"AndOk", "OrOk", "AndNg", "OrNg", "AndNgOne", "NoneTicked"}.Where(
                     Function(d) Directory.Exists(Path.Combine(mDir, d))).ToArray)
        Assert.Contains("条件分岐[AndOk] 条件に合致しないためスキップします。", lMessages)
        ' The failed step is logged and the run goes on with the later steps.
        Assert.Contains(lMessages, Function(m) m.StartsWith("コピー失敗でエラー"))
        Assert.Contains("処理の一部でエラーが発生しました。", lMessages)
    End Sub

    <Fact>
    Public Sub NotifyShowsTheMessageWindowForItsTimeWithBalloonAndSound()
        Dim lSound As String = Path.Combine(mDir, "sound.wav")
        ' A 0.1 second 8 kHz 8-bit mono WAV.
        File.WriteAllBytes(lSound, Convert.FromBase64String("UklGRkQDAABXQVZFZm10IBAAAAABAAEAQB8AAEAfAAABAAgAZGF0YSADAAA=").Concat(Enumerable.Repeat(CByte(128), 800)).ToArray)
        ' The window message {%GET(FullPathFiles)} expands to the full paths of both files joined
        ' by CRLF, as the check below shows; a display time of 1 second lets PumpUntil see the
        ' window hide.
        Node(Batch("a.tif", "b.tif"), "Notify", "NotifyType", "通知", "chkNotifyWindow", "Checked", "True",
             "chkNotifyWindowDispTime", "Checked", "True", "txtNotifyWindowDispTime", "Text", "1",
             "txtNotifyWindowMessage", "Text", "{%GET(FullPathFiles)}", "chkNotifyBalloon", "Checked", "True",
             "txtNotifyBalloonMessage", "Text", "完了", "chkNotifySound", "Checked", "True", "txtNotifySound", "Text", lSound,
             "chkNotifySoundAll", "Checked", "True")
        Dim lMessages = Run()
        Assert.True(gFormMessage.Visible)
        Assert.Equal(String.Join(vbCrLf, {"a.tif", "b.tif"}.Select(Function(f) Path.Combine(mDir, "in", f))),
                     gFormMessage.livMessage.Items.Cast(Of ListViewItem).Single.SubItems("Message").Text)
        Assert.DoesNotContain(lMessages, Function(m) m.Contains("通知処理でエラー"))
        PumpUntil(Function() Not gFormMessage.Visible)
        Assert.False(gFormMessage.Visible)
        ' A sound file that is not there is the step's error, not the program's end.
        SetValue(gConfig.ThreadOfPath("\Home\BatchList\Batch\Notify\NotifyType"), "txtNotifySound", "Text", lSound & ".none")
        Assert.Contains(Run(), Function(m) m.Contains("通知処理でエラー"))
    End Sub

    <Fact>
    Public Sub BatchLogsGoToItsOwnNormalAndErrorFilesPerDay()
        ' With Day appending, the date is put before the extension: batch.log becomes
        ' batch_<yyyyMMdd>.log, and the macro name {%TO_LOWER(ERR)} becomes err_<yyyyMMdd>.log.
        Dim lLog As String = Path.Combine(mDir, "log", "batch.log"), lErr As String = Path.Combine(mDir, "log", "{%TO_LOWER(ERR)}.log")
        Dim lBatch As TreeDBClass = AddBatch("Batch", "バッチ1", "cboBatchLog", "SelectedValue", "OutLog", "txtBatchLogFile", "Text", lLog,
            "txtBatchErrLogFile", "Text", lErr, "rdoBatchLogAppend", "Checked", "True", "cboBatchLogAppendType", "SelectedValue", "Day")
        AddWatchFolder(lBatch.Thread("BatchType"), Folder("in", "a.tif"), "*.*", "しない")
        MoveCopy(lBatch, "FileCopyType", "コピー失敗", Path.Combine(mDir, "in", "a.tif", "x"), "AddSeqNo")
        Run()
        ' Two runs append to the same day's file, so the start line must appear twice.
        Run()
        Dim lNormal As String = File.ReadAllText(Path.Combine(mDir, "log", "batch_" & Now.ToString("yyyyMMdd") & ".log"))
        Dim lError As String = File.ReadAllText(Path.Combine(mDir, "log", "err_" & Now.ToString("yyyyMMdd") & ".log"))
        Assert.Equal(2, Regex.Matches(lNormal, "バッチ1:開始").Count)
        Assert.DoesNotContain("でエラー", lNormal)
        ' An error log line holds its message in its second tab-separated field.
        Assert.StartsWith("コピー失敗でエラー", lError.Split(vbTab)(1))
    End Sub

    <Fact>
    Public Sub LogFilesAreNamedPerMonthOrYearAndCommonCyclicKeepsItsLines()
        ' Normal and error lines both go to common.log, kept cyclically at no more than 3 lines.
        Node(gConfig, "Home", "HomeType", "共通設定", "txtCommonLogFile", "Text", Path.Combine(mDir, "common.log"),
            "txtCommonErrLogFile", "Text", Path.Combine(mDir, "common.log"), "rdoCommonLogAppend", "Checked", "False",
            "rdoCommonLogCyclic", "Checked", "True", "txtCommonLogCyclicMax", "Text", "3")
        Batch("a.tif")
        ' The batch Batch is switched to the common log, while Month and Year write their own
        ' files.
        SetValue(gConfig.ThreadOfPath("\Home\BatchList\Batch\BatchType"), "cboBatchLog", "SelectedValue", "Common")
        For Each lCycle As String In {"Month", "Year"}
            AddWatchFolder(AddBatch(lCycle, lCycle, "cboBatchLog", "SelectedValue", "OutLog", "txtBatchLogFile", "Text", Path.Combine(mDir, lCycle & ".log"),
                "rdoBatchLogAppend", "Checked", "True", "cboBatchLogAppendType", "SelectedValue", lCycle).Thread("BatchType"), Path.Combine(mDir, "in"), "*.tif", "しない")
            Run(lCycle)
        Next
        ' Batch runs last, so its end line must be the last of the 3 lines common.log keeps.
        Run()
        Assert.True(File.Exists(Path.Combine(mDir, "Month_" & Now.ToString("yyyyMM") & ".log")))
        Assert.Contains("Year:開始", File.ReadAllText(Path.Combine(mDir, "Year_" & Now.ToString("yyyy") & ".log")))
        Dim lLines As String() = File.ReadAllLines(Path.Combine(mDir, "common.log"))
        Assert.Equal(3, lLines.Length)
        Assert.Contains("バッチ1:終了", lLines(2))
    End Sub

    <Fact>
    Public Sub LogListKeepsItsLinesAndCopiesARowFromItsMenu()
        Node(gConfig, "Home", "HomeType", "共通設定", "cboCommonLogMaxLine", "SelectedValue", "3")
        Node(Batch("a.tif", "b.tif"), "DeleteFile", "DeleteFileType", "ファイル削除1")
        Dim lMessages = Run()
        ' Deleting two files logs more than 3 lines, yet the list keeps only the newest 3, ending
        ' with the batch's end line.
        Assert.Equal(3, lMessages.Count)
        Assert.StartsWith("バッチ1:終了", lMessages(2))
        ' A point 5 by 3 pixels into the first row's bounds, so the click lands on that row.
        Dim lAt As Point = gFormMain.livLog.Items(0).Bounds.Location + New Size(5, 3)
        ' OnMouseUp is protected on Control, so it is called through reflection to act as a right
        ' click.
        GetType(Control).GetMethod("OnMouseUp", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(
            gFormMain.livLog, {New MouseEventArgs(MouseButtons.Right, 1, lAt.X, lAt.Y, 0)})
        ' The menu is taken from the private field mLogMenu of the main window.
        Dim lMenu As ContextMenuStrip = CType(GetType(FormMain).GetField("mLogMenu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(gFormMain), AppLogListMenuClass).ContextMenuStrip
        Assert.Equal("内容をコピー(&C)", lMenu.Items("CopyMessage").Text)
        lMenu.Items("CopyMessage").PerformClick()
        lMenu.Close()
        ' The copied text is the message of the clicked first row.
        Assert.Equal(lMessages(0), Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub TrayIconAndStartMinimizedAreHonouredAtLaunch()
        Node(gConfig, "Home", "HomeType", "共通設定", "chkCommonNotifyIcon", "Checked", "True", "chkCommonStartMinimize", "Checked", "True",
             "chkCommonEndQuestion", "Checked", "False")
        Dim lState As FormWindowState
        ' The window state is read while Load runs, that is, at launch.
        AddHandler gFormMain.Load, Sub() lState = gFormMain.WindowState
        gFormMain.Show()
        Assert.True(gFormMain.NotifyIcon1.Visible)
        Assert.Equal(FormWindowState.Minimized, lState)
        gFormMain.Close()
        ' Closing the window must also hide the tray icon.
        Assert.False(gFormMain.NotifyIcon1.Visible)
    End Sub

    <Fact>
    Public Sub CopyToAllUsersReplacesTheSettingsFiles()
        Dim lIni As New AppIniFileClass With {.ProcIniFileName = Path.Combine(mDir, "Proc.ini"), .InfoIniFileName = Path.Combine(mDir, "Info.ini"),
            .ProcIniFileNameInAllUsers = Path.Combine(mDir, "all", "Proc.ini"), .InfoIniFileNameInAllUsers = Path.Combine(mDir, "all", "Info.ini"), .ScheduleIniFileName = ""}
        ' Opening a TreeDBClass creates Info.ini as an SQLite file with its Tree table, so there
        ' is a real file to copy.
        gConfigInfo = New TreeDBClass(lIni.InfoIniFileName)
        AddBatch("Batch", "バッチ1")
        lIni.CopyToAllUsers()
        ' Writing "stale" over the all-users copy shows that the second copy replaces an existing
        ' file byte for byte.
        File.WriteAllText(lIni.InfoIniFileNameInAllUsers, "stale")
        lIni.CopyToAllUsers()
        Assert.Equal(File.ReadAllBytes(lIni.ProcIniFileName), File.ReadAllBytes(lIni.ProcIniFileNameInAllUsers))
        Assert.Equal(File.ReadAllBytes(lIni.InfoIniFileName), File.ReadAllBytes(lIni.InfoIniFileNameInAllUsers))
    End Sub

    <Fact>
    Public Sub CancelStopsTheRunningBatchBeforeTheNextFile()
        MoveCopy(Batch("a.txt", "b.txt"), "FileCopyType", "コピー", Path.Combine(mDir, "out"), "AddSeqNo")
        gFormMain.Show()
        gFormMain.mnuStart.PerformClick()
        ' The file loop clears the status bar before its first file: cancel there, as a click would.
        Dim lCancelled As Boolean
        AddHandler gFormMain.SBar.TextChanged, Sub()
                                                   ' The handler acts only when the status bar text
                                                   ' turns empty, before the first file.
                                                   If gFormMain.SBar.Text <> "" Then Return
                                                   gFormMain.mnuCancel.PerformClick()
                                                   gFormMain.mnuStop.PerformClick()
                                                   lCancelled = True
                                               End Sub
        ' Waits until the cancel has happened and the Config menu is enabled again.
        PumpUntil(Function() lCancelled AndAlso gFormMain.mnuConfig.Enabled)
        Assert.Contains("ユーザーによりキャンセルされました。", Messages())
        Assert.Contains(Messages(), Function(m) m.StartsWith("バッチ1:終了"))
        ' The run ends before the first file is copied, so the out folder is never made.
        Assert.False(Directory.Exists(Path.Combine(mDir, "out")))
    End Sub
End Class
