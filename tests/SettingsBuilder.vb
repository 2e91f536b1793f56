''' <summary>
''' Builds settings in gConfig the way the settings window saves them: a node holds Text, Tag and
''' ThreadType=Node, and its Tag thread one thread per control with the control's value.
''' </summary>
Public Module SettingsBuilder
    ' vValues: (control, value name, value) triples for the node's Tag thread.
    Public Function Node(vParent As TreeDBClass, vKey As String, vTag As String, vText As String, ParamArray vValues As String()) As TreeDBClass
        Dim lNode As TreeDBClass = vParent.CreateThread(vKey)
        lNode.AddData(vText, "Text")
        lNode.AddData(vTag, "Tag")
        lNode.AddData("Node", "ThreadType")
        lNode.CreateThread(vTag)
        For i As Integer = 0 To vValues.Length - 1 Step 3
            SetValue(lNode.Thread(vTag), vValues(i), vValues(i + 1), vValues(i + 2))
        Next
        Return lNode
    End Function

    Public Sub SetValue(vType As TreeDBClass, vControl As String, vName As String, vValue As String)
        vType.CreateThread(vControl).AddData(vValue, vName)
    End Sub

    ' A livWatchFolder row: folder, file patterns and する/しない for subfolders.
    Public Sub AddWatchFolder(vType As TreeDBClass, vFolder As String, vFiles As String, vUnderFolder As String)
        Dim lRow As TreeDBClass = vType.CreateThread("livWatchFolder").CreateThread("ListViewItem").CreateThread(vFolder)
        lRow.AddData(vFolder, "Text")
        lRow.CreateThread("SubItem").AddData(vFiles, "File")
        lRow.Thread("SubItem").AddData(vUnderFolder, "UnderFolder")
    End Sub

    ' \Home\BatchList\<vKey> (Home and BatchList made when missing) due every 10 seconds with no log
    ' files, unless vValues say otherwise.
    Public Function AddBatch(vKey As String, vText As String, ParamArray vValues As String()) As TreeDBClass
        If Not gConfig.Exists("Home") Then Node(gConfig, "Home", "HomeType", "共通設定", "chkCommonEndQuestion", "Checked", "False")
        Dim lHome As TreeDBClass = gConfig.Thread("Home")
        If Not lHome.Exists("BatchList") Then Node(lHome, "BatchList", "BatchListType", "バッチ設定")
        Dim lDefaults As String() = {"chkWriteLogNoFile", "Checked", "False", "chkLoopFileSort", "Checked", "False",
            "chkLoopFileErrCatch", "Checked", "False", "rdoScheduleTime", "Checked", "False", "cboBatchLog", "SelectedValue", "None",
            "rdoScheduleInterval", "Checked", "True", "txtIntervalHour", "Text", "00", "txtIntervalMinute", "Text", "00",
            "txtIntervalSecond", "Text", "10"}
        Return Node(lHome.Thread("BatchList"), vKey, "BatchType", vText, lDefaults.Concat(vValues).ToArray)
    End Function
End Module

''' <summary>A settings file and main window of their own for each test, as ModuleMain makes them.</summary>
Public MustInherit Class MainWindowTestBase
    Implements IDisposable
    Protected ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), "eDocMonitor2Tests", Guid.NewGuid.ToString("N"))

    Protected Sub New()
        Directory.CreateDirectory(mDir)
        gConfig = New TreeDBClass(Path.Combine(mDir, "Proc.ini"))
        gFormMessage = New FormMessage
        gFormMain = New FormMain
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        gFormMain.Dispose()
        gFormMessage.Dispose()
    End Sub
End Class
