Public Class ConfigTreeTests
    Implements IDisposable

    Private ReadOnly mFile As String = Path.Combine(Path.GetTempPath(), "ConfigTreeTests_" & Guid.NewGuid().ToString("N") & ".db")
    Private ReadOnly mForm As New Form
    Private ReadOnly mTree As New TreeView
    Private ReadOnly mCtrl As TreeAndPanelContorlForTreeDBClass
    Private mData As TreeDBClass

    Public Sub New()
        mForm.Controls.Add(mTree)
        mCtrl = New TreeAndPanelContorlForTreeDBClass(mForm, mTree)
        mCtrl.CreateControlSaveLoad(mForm)
        mCtrl.RegisterNode("Home", "HomeType", "Home16", "")
        mCtrl.RegisterNode("BatchList", "BatchListType", "Batch16", "")
        mCtrl.RegisterNode("Batch", "BatchType", "Batch16", "")
        mCtrl.RegisterNode("FileMove", "FileMoveType", "Move16", "")
        mCtrl.RegisterNode("Notify", "NotifyType", "Info16", "")
        mData = New TreeDBClass(mFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mData.Sqlite.Disconnect()
        mForm.Dispose()
        File.Delete(mFile)
    End Sub

    ''' <summary>Home ▸ BatchList ▸ Batch ▸ (FileMove, Notify)</summary>
    Private Function BuildBatch() As TreeNode
        Dim lHome = mCtrl.AddNode(mTree.Nodes, "Home", "共通設定", "Home")
        Dim lList = mCtrl.AddNode(lHome.Nodes, "BatchList", "バッチ設定", "BatchList")
        Dim lBatch = mCtrl.AddNode(lList.Nodes, "Batch", "バッチ1", "Batch")
        mCtrl.AddNode(lBatch.Nodes, "FileMove", "ファイル移動1", "FileMove")
        mCtrl.AddNode(lBatch.Nodes, "Notify", "通知1", "Notify")
        Return lBatch
    End Function

    Private Shared Function Names(ByVal vNodes As TreeNodeCollection) As String
        Return String.Join(",", vNodes.Cast(Of TreeNode).Select(Function(n) n.Name & "/" & CStr(n.Tag)))
    End Function

    <Fact>
    Public Sub AddNode_NumbersTheKeyWhileASiblingHasIt_AndInsertNodeKeepsThePosition()
        Dim lBatch = BuildBatch()
        Dim lList = lBatch.Parent
        Dim lSecond = mCtrl.AddNode(lList.Nodes, "Batch", "バッチ2", "Batch")
        Dim lThird = mCtrl.InsertNode(0, lList.Nodes, "Batch", "バッチ3", "Batch")
        Assert.Equal("Batch1", lSecond.Name)
        Assert.Equal("Batch2", lThird.Name)
        Assert.Equal("BatchType", lThird.Tag)
        Assert.Equal("Batch16", lThird.ImageKey)
        Assert.Equal("Batch2,Batch,Batch1", String.Join(",", lList.Nodes.Cast(Of TreeNode).Select(Function(n) n.Name)))
        ' a key used only in another branch is kept as it is
        Assert.Equal("Notify", mCtrl.InsertNode(-1, lSecond.Nodes, "Notify", "通知2", "Notify").Name)
        Assert.Equal(lSecond.Nodes.Count - 1, lSecond.LastNode.Index)
    End Sub

    <Fact>
    Public Sub FullPathOfKey_IsThePathOfItsThread_AndGetNodeTakesItBack()
        Dim lMove = BuildBatch().Nodes(0)
        Dim lPath = mCtrl.GetFullPathOfKey(lMove)
        Assert.Equal("\Home\BatchList\Batch\FileMove", lPath)
        Assert.Same(lMove, mCtrl.GetNode(lPath))
        Assert.Null(mCtrl.GetNode("\Home\Nothing"))
        Assert.Equal("BatchList", mCtrl.GetNode(lMove, 1).Name)
        Assert.Equal("Batch", mCtrl.GetNode(lMove, 2).Name)
        Dim lSave As New TreeViewSaveLoadForTreeDBClass(mTree, Nothing)
        lSave.TreeData = mData
        lSave.Save(Nothing)
        Assert.Equal(lPath, mData.ThreadOfPath(lPath).GetPathOfKey)
    End Sub

    <Fact>
    Public Sub SaveThenLoad_KeepsTreeOrderTagsAndPanels_AndDropsRemovedNodes()
        Dim lBatch = BuildBatch()
        Dim lSave As New TreeViewSaveLoadForTreeDBClass(mTree, Nothing)
        lSave.TreeData = mData
        lSave.Save(Nothing)
        mData.ThreadOfPath("\Home\BatchList\Batch\Notify").CreateThread("NotifyType").AddData("x", "Value")
        ' a step put before the others after the first save, and one removed
        mCtrl.InsertNode(0, lBatch.Nodes, "FileMove", "ファイル移動2", "FileMove")
        lBatch.Nodes.RemoveByKey("FileMove")
        mTree.SelectedNode = lBatch.Nodes(0)
        lSave.Save()
        Dim lKeys = mData.ThreadOfPath("\Home\BatchList\Batch").Keys.Cast(Of String).Where(Function(k) k.StartsWith("FileMove") OrElse k = "Notify")
        Assert.Equal("FileMove1,Notify", String.Join(",", lKeys))

        Dim lTree2 As New TreeView
        Dim lLoad As New TreeViewSaveLoadForTreeDBClass(lTree2, Nothing)
        lLoad.TreeData = mData
        lLoad.Load(Nothing, TreeViewSaveLoadForTreeDBClass.eCreateMode.Add, False, "")
        lLoad.LoadSelectedNode("\", "")
        Dim lBatch2 = lTree2.Nodes("Home").Nodes("BatchList").Nodes("Batch")
        Assert.Equal("FileMove1/FileMoveType,Notify/NotifyType", Names(lBatch2.Nodes))
        Assert.Equal("ファイル移動2", lBatch2.Nodes(0).Text)
        Assert.Equal("Move16", lBatch2.Nodes(0).ImageKey)
        Assert.Same(lBatch2.Nodes(0), lTree2.SelectedNode)
        Assert.Equal("x", mData.ThreadOfPath("\Home\BatchList\Batch\Notify\NotifyType").DataValue("Value"))
    End Sub

    <Fact>
    Public Sub MoveNode_SwapsNeighboursAndKeepsTheSelection()
        Dim lBatch = BuildBatch()
        Dim lMove = lBatch.Nodes(0)
        mTree.SelectedNode = lMove
        mCtrl.MoveNode(lMove, lBatch.Nodes(1))
        Assert.Equal("Notify/NotifyType,FileMove/FileMoveType", Names(lBatch.Nodes))
        Assert.Same(lMove, mTree.SelectedNode)
        mCtrl.MoveNode(lMove, lMove.PrevNode)
        Assert.Equal("FileMove/FileMoveType,Notify/NotifyType", Names(lBatch.Nodes))
    End Sub

    <Fact>
    Public Sub UniqueText_CountsEveryNodeBelow()
        Dim lBatch = BuildBatch()
        Dim lList = lBatch.Parent
        Assert.Equal("ファイル移動2", mCtrl.GetUniqueTextOfNoInAllNode(lList.Nodes, "ファイル移動"))
        Assert.Equal("バッチ2", mCtrl.GetUniqueTextOfNoInAllNode(lList.Nodes, "バッチ"))
        Assert.Equal("コピー1", mCtrl.GetUniqueTextOfNoInAllNode(lList.Nodes, "コピー"))
        Assert.True(mCtrl.ExistsUniqueTextInAllNode(lList.Nodes, "通知1"))
        Assert.False(mCtrl.ExistsUniqueText(lList.Nodes, "通知1"))
    End Sub

    <Fact>
    Public Sub ChangePanel_ShowsDefaultsForANewNodeAndSavedValuesWhenSelectedAgain()
        Dim lPanel As New Panel
        Dim lText As New TextBox With {.Name = "txtValue"}
        lPanel.Controls.Add(lText)
        mForm.Controls.Add(lPanel)
        mCtrl.RegisterPanel("FileMoveType", lPanel)
        mCtrl.Ctrl.Group("FileMoveType").AddControlName("txtValue")
        Dim lOrder As New List(Of String)
        AddHandler mCtrl.eInitializePanel, Sub(vName, vNode, vDb)
                                               lOrder.Add("init " & vName)
                                               lText.Text = "default"
                                           End Sub
        AddHandler mCtrl.eCustomLoad, Sub(c, vData, vGroup, vCtrls) lOrder.Add("load " & lText.Text)
        Dim lBatch = BuildBatch()
        Dim lFirst = lBatch.Nodes(0)
        Dim lSecond = mCtrl.AddNode(lBatch.Nodes, "FileMove", "ファイル移動2", "FileMove")

        mCtrl.ChangePanel(mForm, lFirst, mData)
        Assert.Equal("default", lText.Text)
        lText.Text = "edited"
        mCtrl.ChangePanel(mForm, lSecond, mData)
        Assert.Equal("default", lText.Text)
        mCtrl.ChangePanel(mForm, lFirst, mData)
        Assert.Equal("edited", lText.Text)
        Assert.Equal("init FileMoveType,init FileMoveType,init FileMoveType,load edited", String.Join(",", lOrder))
        Assert.Equal("edited", mData.ThreadOfPath("\Home\BatchList\Batch\FileMove\FileMoveType\txtValue").DataValue("Text"))
        ' a removed node's panel is not saved again when the selection moves on
        Dim lPath = mCtrl.GetFullPathOfKey(lFirst)
        mCtrl.RemovePanel(mData, lPath)
        mCtrl.ChangePanel(mForm, lSecond, mData)
        Assert.False(mData.ExistsOfPath(lPath))
    End Sub
End Class
