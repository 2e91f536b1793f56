''' <summary>
''' Drives the main window on settings written by SettingsBuilder: its log columns, menu and timer
''' at start, a real batch run that moves matching files from a watch folder and logs its start and
''' end, and GetDueBatchKeys for interval and time-list schedules. MainWindowTestBase gives each
''' test a new settings file in its own folder and a new FormMain, so settings are built before
''' gFormMain is shown or asked. The due checks call GetDueBatchKeys in time order on one window,
''' and the time-list answers within one minute depend on the earlier due answer.
''' </summary>
Public Class MainWindowTests
    Inherits MainWindowTestBase

    ' \Home\BatchList\Batch with an interval of 10 seconds and no log files.
    Private Function AddBatch() As TreeDBClass
        Return SettingsBuilder.AddBatch("Batch", "バッチ1").Thread("BatchType")
    End Function

    <Fact>
    Public Sub MainWindowOpensWithLogListMenuAndTimerStartOption()
        ' Parent three times climbs from the BatchType thread through the Batch and BatchList
        ' nodes to Home, whose HomeType thread holds the common settings.
        SetValue(AddBatch().Parent.Parent.Parent.Thread("HomeType"), "chkCommonTimerStart", "Checked", "True")
        gFormMain.Show()
        Assert.True(gFormMain.Visible)
        Assert.Equal({"Time", "Message", "File"}, gFormMain.livLog.Columns.Cast(Of ColumnHeader).Select(Function(c) c.Name).ToArray)
        Assert.Equal({"設定(&S)", "開始(&R)", "停止(&T)", "キャンセル(&C)", "終了(&X)"},
                     gFormMain.MenuStrip1.Items.Cast(Of ToolStripItem).Select(Function(i) i.Text).ToArray)
        ' chkCommonTimerStart started the monitoring at launch.
        Assert.True(gFormMain.Timer1.Enabled)
        ' While the monitoring timer runs, the start menu item is off.
        Assert.False(gFormMain.mnuStart.Enabled)
        gFormMain.Close()
        Assert.False(gFormMain.Visible)
    End Sub

    <Fact>
    Public Sub BatchMovesTheFilesOfItsWatchFolderWithSubfolders()
        Dim lIn As String = Path.Combine(mDir, "in"), lOut As String = Path.Combine(mDir, "out")
        Directory.CreateDirectory(Path.Combine(lIn, "sub"))
        Directory.CreateDirectory(lOut)
        File.WriteAllText(Path.Combine(lIn, "a.tif"), "a")
        File.WriteAllText(Path.Combine(lIn, "sub", "b.xdw"), "b")
        File.WriteAllText(Path.Combine(lIn, "c.txt"), "c")
        Dim lType As TreeDBClass = AddBatch()
        AddWatchFolder(lType, lIn, "*.tif;*.xdw;", "する")
        ' lType.Parent is the Batch node, so FileMove becomes a step of that batch, moving files
        ' to lOut.
        Dim lMove As TreeDBClass = Node(lType.Parent, "FileMove", "FileMoveType", "ファイル移動").Thread("FileMoveType")
        SetValue(lMove, "txtMoveCopyFolderTo", "Text", lOut)
        SetValue(lMove, "chkMoveCopyRename", "Checked", "False")
        SetValue(lMove, "cboMoveCopyOverlap", "SelectedValue", "AddSeqNo")

        gFormMain.Show()
        gFormMain.RunBatch("Batch")
        Application.DoEvents()

        Assert.Equal({"a.tif", "b.xdw"}, Directory.GetFiles(lOut).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray)
        Assert.True(File.Exists(Path.Combine(lIn, "c.txt")))
        Dim lMessages = gFormMain.livLog.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems("Message").Text).ToList
        Assert.Contains("バッチ1:開始", lMessages)
        Assert.Contains(lMessages, Function(m) m.StartsWith("バッチ1:終了"))
        Assert.Equal(2, gFormMain.ProgressBar1.Maximum)
        gFormMain.Close()
    End Sub

    <Fact>
    Public Sub IntervalIsDueAfterItsTimeOutsideTheExcludedRanges()
        Dim lType As TreeDBClass = AddBatch()
        lType.CreateThread("lstOutInterval").CreateThread("Items").AddData("12:00～13:00", "1")
        Dim lDay As Date = #2024-05-01#
        Assert.Equal({"Batch"}, gFormMain.GetDueBatchKeys(lDay.AddHours(10)).ToArray)
        ' 10:00:09 is not due but 10:00:10 is; 12:30 falls in the excluded 12:00～13:00 range,
        ' while 13:00 itself is due again.
        Assert.Empty(gFormMain.GetDueBatchKeys(lDay.AddHours(10).AddSeconds(9)))
        Assert.Equal({"Batch"}, gFormMain.GetDueBatchKeys(lDay.AddHours(10).AddSeconds(10)).ToArray)
        Assert.Empty(gFormMain.GetDueBatchKeys(lDay.AddHours(12.5)))
        Assert.Equal({"Batch"}, gFormMain.GetDueBatchKeys(lDay.AddHours(13)).ToArray)
    End Sub

    <Fact>
    Public Sub TimeListIsDueOnceWithinEachListedMinute()
        Dim lType As TreeDBClass = AddBatch()
        SetValue(lType, "rdoScheduleInterval", "Checked", "False")
        SetValue(lType, "rdoScheduleTime", "Checked", "True")
        lType.CreateThread("lstTime").CreateThread("Items").AddData("09:00", "1")
        Dim lAt As Date = #2024-05-01 09:00:00#
        Assert.Empty(gFormMain.GetDueBatchKeys(lAt.AddSeconds(-1)))
        Assert.Equal({"Batch"}, gFormMain.GetDueBatchKeys(lAt.AddSeconds(10)).ToArray)
        ' A second check at 09:00:50 is not due since the listed minute was already served, 09:01
        ' is not listed, and 09:00 the next day is due again.
        Assert.Empty(gFormMain.GetDueBatchKeys(lAt.AddSeconds(50)))
        Assert.Empty(gFormMain.GetDueBatchKeys(lAt.AddMinutes(1)))
        Assert.Equal({"Batch"}, gFormMain.GetDueBatchKeys(lAt.AddDays(1)).ToArray)
    End Sub
End Class
