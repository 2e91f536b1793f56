Public Class ConfigControlTests

    Private Shared Function Pairs(ParamArray vKeys As String()) As ArrayList
        Dim lList As New ArrayList
        For Each lKey In vKeys
            lList.Add(New KeyValuePair(Of String, String)(lKey, "表示" & lKey))
        Next
        Return lList
    End Function

    ' A form as the settings window builds its panels: controls inside a container, lists bound to KeyValuePairs.
    Private Shared Function NewForm() As Form
        Dim lForm As New Form With {.Name = "FormTest", .BindingContext = New BindingContext}
        Dim lPanel As New Panel With {.Name = "PanelTest"}
        lForm.Controls.Add(lPanel)
        Dim lCombo As New ComboBox With {.Name = "cboTest"}
        Dim lChecked As New CheckedListBox With {.Name = "lstIf"}
        Dim lView As New ListView With {.Name = "livTest"}
        lView.Columns.Add("名前").Name = "Name"
        lView.Columns.Add("文字列").Name = "String"
        lPanel.Controls.AddRange(New Control() {New TextBox With {.Name = "txtTest"}, New CheckBox With {.Name = "chkTest"}, lCombo, lChecked, lView,
                                                New ListBox With {.Name = "lstKeep"}, New ListBox With {.Name = "lstOther"}})
        lCombo.DataSource = Pairs("A", "B", "C") : lCombo.DisplayMember = "Value" : lCombo.ValueMember = "Key"
        lChecked.DataSource = Pairs("p1", "p2") : lChecked.DisplayMember = "Value" : lChecked.ValueMember = "Key"
        Return lForm
    End Function

    Private Shared Function NewCtrl(vForm As Form) As CtrlSaveLoadForTreeDBClass
        Dim lCtrl As New CtrlSaveLoadForTreeDBClass(vForm)
        With lCtrl.Group("BatchType")
            For Each lName In {"txtTest", "chkTest", "cboTest", "lstIf", "livTest", "lstKeep", "lstOther", "splitBatch"}
                .AddControlName(lName)
            Next
        End With
        lCtrl.AddListBoxOption("lstKeep").SaveListItems = True
        Return lCtrl
    End Function

    Private Shared Function Find(vForm As Form, vName As String) As Object
        Return vForm.Controls.Find(vName, True)(0)
    End Function

    <Fact>
    Public Sub SaveThenLoad_RestoresEachControlThroughTheTree()
        Dim lData As New TreeDBClass(Path.Combine(Path.GetTempPath(), "ctrl_" & Guid.NewGuid().ToString("N") & ".db"))
        Dim lForm = NewForm()
        Find(lForm, "txtTest").Text = "abc"
        Find(lForm, "chkTest").Checked = True
        Find(lForm, "cboTest").SelectedValue = "B"
        Find(lForm, "lstIf").SetItemChecked(1, True)
        Dim lItem = Find(lForm, "livTest").Items.Add("KEY1", "KEY1", "")
        lItem.SubItems.Add("xyz").Name = "String"
        Find(lForm, "lstKeep").Items.AddRange(New Object() {"09:00", "12:30"})
        Find(lForm, "lstOther").Items.Add("not kept")
        Dim lNode As TreeDBClass = lData.CreateThread("Batch")
        NewCtrl(lForm).Save(lNode, "BatchType", lForm.Controls)

        ' The forms the engine reads.
        With lNode.Thread("BatchType")
            Assert.Equal("abc", .Thread("txtTest").DataValue("Text"))
            Assert.Equal("TextBox", .Thread("txtTest").DataValue("Type"))
            Assert.Equal("True", .Thread("chkTest").DataValue("Checked"))
            Assert.Equal("B", .Thread("cboTest").DataValue("SelectedValue"))
            Assert.Equal("True", .Thread("lstIf").Thread("Checked").DataValue("p2"))
            Assert.Equal("False", .Thread("lstIf").Thread("Checked").DataValue("p1"))
            Assert.Equal("xyz", .Thread("livTest").Thread("ListViewItem").Thread("KEY1").Thread("SubItem").DataValue("String"))
            Assert.False(.Exists("splitBatch"))
        End With

        Dim lForm2 = NewForm()
        Find(lForm2, "lstOther").Items.Add("own")
        NewCtrl(lForm2).Load(lNode, "BatchType", lForm2.Controls)
        Assert.Equal("abc", CStr(Find(lForm2, "txtTest").Text))
        Assert.True(Find(lForm2, "chkTest").Checked)
        Assert.Equal("B", CStr(Find(lForm2, "cboTest").SelectedValue))
        Assert.False(Find(lForm2, "lstIf").GetItemChecked(0))
        Assert.True(Find(lForm2, "lstIf").GetItemChecked(1))
        Dim lRow As ListViewItem = Find(lForm2, "livTest").Items("KEY1")
        Assert.Equal("KEY1", lRow.Text)
        Assert.Equal("xyz", lRow.SubItems("String").Text)
        Assert.Equal({"09:00", "12:30"}, CType(Find(lForm2, "lstKeep"), ListBox).Items.Cast(Of String).ToArray())
        ' Without SaveListItems the list keeps what it has.
        Assert.Equal({"own"}, CType(Find(lForm2, "lstOther"), ListBox).Items.Cast(Of String).ToArray())
    End Sub

    <Fact>
    Public Sub TabPageManager_HideAndShowKeepTheFirstOrder()
        Dim lTab As New TabControl
        For Each lName In {"a", "b", "c", "d"}
            lTab.TabPages.Add(New TabPage(lName) With {.Name = lName})
        Next
        Dim lManager As New TabPageManagerClass(lTab)
        lManager.ChangeTabPageVisible(1, False)
        lManager.ChangeTabPageVisible(2, False)
        lManager.ChangeTabPageVisible(2, True)
        Assert.Equal({"a", "c", "d"}, lTab.TabPages.Cast(Of TabPage).Select(Function(p) p.Name).ToArray())
        lManager.ChangeTabPageVisible(1, True)
        lManager.ChangeTabPageVisible(1, True)
        Assert.Equal({"a", "b", "c", "d"}, lTab.TabPages.Cast(Of TabPage).Select(Function(p) p.Name).ToArray())
    End Sub

    <Fact>
    Public Sub ConfigMenu_OffersNotifyOnceAndMovesOnlyWithinSiblings()
        Dim lTree As New TreeView
        Dim lBatch = lTree.Nodes.Add("Batch", "バッチ1")
        lBatch.Tag = "BatchType"
        Dim lFirst = lBatch.Nodes.Add("ConvertXdw", "DocuWorks文書変換1")
        lFirst.Tag = "ConvertXdwType"
        Dim lNotify = lBatch.Nodes.Add("Notify", "通知1")
        lNotify.Tag = "NotifyType"
        Dim lClicked As String = ""
        Dim lClick As BaseContextMenuClass.dClick = Sub(s, e) lClicked = s.Tag

        Dim lMenu As New AppConfigMenuClass(Nothing, lBatch, Nothing)
        lMenu.AddCustomMenuOfBatchNode(lClick, "Batch", lBatch)
        Assert.Null(lMenu.ContextMenuStrip.Items("AddNotify"))
        lMenu.ContextMenuStrip.Items("AddIf").PerformClick()
        Assert.Equal("AddIf", lClicked)

        lNotify.Remove()
        lMenu = New AppConfigMenuClass(Nothing, lBatch, Nothing)
        lMenu.AddCustomMenuOfBatchNode(lClick, "Batch", lBatch)
        Assert.NotNull(lMenu.ContextMenuStrip.Items("AddNotify"))

        lBatch.Nodes.Add("FileMove", "ファイル移動1").Tag = "FileMoveType"
        lMenu = New AppConfigMenuClass(Nothing, lFirst, Nothing)
        lMenu.AddCustomMenuOfProcNode(lClick, lFirst)
        Assert.False(lMenu.ContextMenuStrip.Items("UpProc").Enabled)
        Assert.True(lMenu.ContextMenuStrip.Items("DownProc").Enabled)
        lMenu = New AppConfigMenuClass(Nothing, lFirst.NextNode, Nothing)
        lMenu.AddCustomMenuOfProcNode(lClick, lFirst.NextNode)
        Assert.True(lMenu.ContextMenuStrip.Items("UpProc").Enabled)
        Assert.False(lMenu.ContextMenuStrip.Items("DownProc").Enabled)
    End Sub
End Class
