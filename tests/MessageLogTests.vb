Public Class MessageLogTests

    Private Shared Function NewList(ParamArray vNames As String()) As ListView
        Dim lList As New ListView
        For Each lName In vNames
            lList.Columns.Add(lName).Name = lName
        Next
        Return lList
    End Function

    Private Shared Function TempFolder() As String
        Return Path.Combine(Path.GetTempPath(), "msglog_" & Guid.NewGuid().ToString("N"))
    End Function

    <Fact>
    Public Sub ListViewMessage_AddsAndUpdatesRowsBySubTextWithNamedSubItems()
        ' As the settings window's global-data list: Name, MultiLine, String.
        Dim lList = NewList("Name", "MultiLine", "String")
        Dim lCtrl As New MessageControlClass
        lCtrl.RegisterObject("GlobalData", "list", New ListViewMessage(lList, "", ListViewMessage.eListSequence.Tail, -1) With {.NameOfMessage = "Name"})
        Dim lMsg = DirectCast(lCtrl.GetObject("GlobalData", "list"), ListViewMessage)

        lMsg.SetSubItemMessage("String", "abc")
        lMsg.SetSubItemMessage("MultiLine", "1行")
        lCtrl.MessageOut("KEY1", "GlobalData", "KEY1")
        lMsg.SetSubItemMessage("String", "xyz")
        lMsg.SetSubItemMessage("MultiLine", "複数行")
        lCtrl.MessageOut("KEY1", "GlobalData", "KEY1")
        lMsg.SetSubItemMessage("String", "second")
        lCtrl.MessageOut("KEY2", "GlobalData", "KEY2")

        Assert.Equal(2, lList.Items.Count)
        Dim lItem = lList.Items("KEY1")
        Assert.Equal("KEY1", lItem.Text)
        Assert.Equal("xyz", lItem.SubItems("String").Text)
        Assert.Equal("複数行", lItem.SubItems("MultiLine").Text)
        ' Sub-item values are for the next message only.
        Assert.Equal("", lList.Items("KEY2").SubItems("MultiLine").Text)
        Assert.Equal("second", lList.Items("KEY2").SubItems("String").Text)
    End Sub

    <Fact>
    Public Sub ListViewMessage_EmptySubTextAddsRowsAndMaxDropsOldest()
        Dim lTail = NewList("Message")
        Dim lHead = NewList("Time", "Message")
        Dim lCtrl As New MessageControlClass
        lCtrl.RegisterObject("正常", "tail", New ListViewMessage(lTail, "", ListViewMessage.eListSequence.Tail, 2))
        lCtrl.RegisterObject("正常", "head", New ListViewMessage(lHead, "Time", ListViewMessage.eListSequence.Head, 2) With {.NameOfMessage = "Message"})
        For Each lText In {"a", "b", "c"}
            lCtrl.MessageOut(lText, "正常", "")
        Next

        Assert.Equal({"b", "c"}, lTail.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
        Assert.Equal({"c", "b"}, lHead.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems("Message").Text).ToArray())
        Assert.True(IsDate(lHead.Items(0).Text))
    End Sub

    <Fact>
    Public Sub MessageOut_ReachesOnlyObjectsRegisteredUnderTheName()
        Dim lFolder = TempFolder()
        Dim lCtrl As New MessageControlClass
        Dim lOld As New LogClass(Path.Combine(lFolder, "old.txt"), LogClass.eLogType.Cyclic, LogClass.eFileCycle.Day, Nothing)
        Dim lNew As New LogClass(Path.Combine(lFolder, "new.txt"), LogClass.eLogType.Cyclic, LogClass.eFileCycle.Day, Nothing)
        lCtrl.RegisterObject("エラー", "Log1", New LogClassMessage(lOld))
        ' The same pair again replaces the object.
        lCtrl.RegisterObject("エラー", "Log1", New LogClassMessage(lNew))
        lCtrl.MessageOut("nobody", "正常", "")
        lCtrl.MessageOut("failed", "エラー", "file.tif")
        lCtrl.SetMax("プログレスバー1", 3)

        Assert.False(File.Exists(Path.Combine(lFolder, "old.txt")))
        Dim lLines = File.ReadAllLines(Path.Combine(lFolder, "new.txt"))
        Assert.Single(lLines)
        Assert.EndsWith(vbTab & "failed" & vbTab & "file.tif", lLines(0))
        Directory.Delete(lFolder, True)
    End Sub

    <Fact>
    Public Sub LogClass_AppendWritesOneFilePerPeriod()
        Dim lFolder = TempFolder()
        Dim lDay As New LogClass(Path.Combine(lFolder, "sub", "Log.txt"), LogClass.eLogType.Append, LogClass.eFileCycle.Day, Nothing)
        Dim lMonth As New LogClass(Path.Combine(lFolder, "Log.log"), LogClass.eLogType.Append, LogClass.eFileCycle.Month, Nothing)
        Dim lCtrl As New MessageControlClass
        lCtrl.RegisterObject("正常", "Log1", New LogClassMessage(lDay))
        lCtrl.RegisterObject("正常", "Log2", New LogClassMessage(lMonth))
        lCtrl.MessageOut("one", "正常")
        lCtrl.MessageOut("two", "正常")
        lDay.Close()

        Dim lDayLines = File.ReadAllLines(Path.Combine(lFolder, "sub", "Log_" & Now.ToString("yyyyMMdd") & ".txt"))
        Assert.Equal(2, lDayLines.Length)
        Assert.Contains(vbTab & "two" & vbTab, lDayLines(1))
        Assert.Equal(2, File.ReadAllLines(Path.Combine(lFolder, "Log_" & Now.ToString("yyyyMM") & ".log")).Length)
        Directory.Delete(lFolder, True)
    End Sub

    <Fact>
    Public Sub LogClass_CyclicKeepsTheNewestMaxLineLines()
        Dim lFolder = TempFolder()
        Dim lFile = Path.Combine(lFolder, "Cyclic.txt")
        Dim lLog As New LogClass(lFile, LogClass.eLogType.Cyclic, LogClass.eFileCycle.Day, Nothing)
        lLog.MaxLine = "3"
        Dim lMsg As New LogClassMessage(lLog)
        For i As Integer = 1 To 5
            lMsg.MessageOut("line" & i, "")
        Next

        Dim lLines = File.ReadAllLines(lFile)
        Assert.Equal(3, lLines.Length)
        Assert.Contains(vbTab & "line3" & vbTab, lLines(0))
        Assert.Contains(vbTab & "line5" & vbTab, lLines(2))
        Directory.Delete(lFolder, True)
    End Sub
End Class
