''' <summary>
''' Context menu for one row of a log list that keeps the row's ListViewItem and exposes it through
''' ListViewItem. AddCustomMenuOfLogList adds a single copy-content entry, with C as its access key,
''' to the base menu and wires it to the given handler.
''' </summary>
Public Class AppLogListMenuClass
    Inherits BaseContextMenuClass
    Private mListViewItem As System.Windows.Forms.ListViewItem
    Public Property ListViewItem As System.Windows.Forms.ListViewItem
        Get
            Return mListViewItem
        End Get
        Set
            mListViewItem = Value
        End Set
    End Property

    Public Sub New(ByVal vForm As System.Windows.Forms.Form, ByVal vListViewItem As System.Windows.Forms.ListViewItem)
        MyBase.New(vForm)
        mListViewItem = vListViewItem
    End Sub
    Public Sub AddCustomMenuOfLogList(ByVal pClick As dClick)
        With mContextMenuStrip
            AddMenu(pClick, .Items, "CopyMessage", "内容をコピー(&C)", "CopyMessage")
        End With
    End Sub
End Class
