' Small working stand-in for the maker's library: a context menu builder for a form (items, sub menus, separators, text-box editing).
Namespace Global.TechnoStyle
    Public Class BaseContextMenuClass
        Public Delegate Sub dClick(ByVal sender As Object, ByVal e As EventArgs)

        Protected mForm As Form
        Protected mContextMenuStrip As ContextMenuStrip
        Private mIsShowing As Boolean = False

        Public Sub New(ByVal vForm As Form)
            mForm = vForm
            mContextMenuStrip = New ContextMenuStrip
            ' The control the menu opened on gets the focus, so the item handlers find it as the active control.
            AddHandler mContextMenuStrip.Opening, Sub(s, e)
                                                      If mContextMenuStrip.SourceControl IsNot Nothing Then mContextMenuStrip.SourceControl.Focus()
                                                  End Sub
            AddHandler mContextMenuStrip.Opened, Sub(s, e) mIsShowing = True
            AddHandler mContextMenuStrip.Closed, Sub(s, e) mIsShowing = False
        End Sub

        Public ReadOnly Property ContextMenuStrip As ContextMenuStrip
            Get
                Return mContextMenuStrip
            End Get
        End Property

        Public ReadOnly Property IsShowing As Boolean
            Get
                Return mIsShowing
            End Get
        End Property

        Public Sub MenuItemClear()
            mContextMenuStrip.Items.Clear()
        End Sub

        Public Function AddMenu(ByVal vClick As dClick, ByVal vItems As ToolStripItemCollection, ByVal vName As String, ByVal vText As String, ByVal vTag As Object) As ToolStripMenuItem
            Dim lItem As New ToolStripMenuItem(vText) With {.Name = vName, .Tag = vTag}
            If vClick IsNot Nothing Then AddHandler lItem.Click, New EventHandler(AddressOf vClick.Invoke)
            Items(vItems).Add(lItem)
            Return lItem
        End Function

        Private Function Items(ByVal vItems As ToolStripItemCollection) As ToolStripItemCollection
            Return If(vItems, mContextMenuStrip.Items)
        End Function

        Public Function AddSubMenu(ByVal vItems As ToolStripItemCollection, ByVal vName As String, ByVal vText As String) As ToolStripMenuItem
            Return AddMenu(Nothing, vItems, vName, vText, Nothing)
        End Function

        Public Function AddSeparator(ByVal vItems As ToolStripItemCollection, ByVal vName As String) As ToolStripSeparator
            Dim lItem As New ToolStripSeparator With {.Name = vName}
            Items(vItems).Add(lItem)
            Return lItem
        End Function

        ''' <summary>Cut, copy, paste, delete and select all on the active text box.</summary>
        Public Sub AddDefaultMenuOfTextBox()
            AddMenu(AddressOf TextBoxMenu_Click, Nothing, "Cut", "切り取り(&T)", "Cut")
            AddMenu(AddressOf TextBoxMenu_Click, Nothing, "Copy", "コピー(&C)", "Copy")
            AddMenu(AddressOf TextBoxMenu_Click, Nothing, "Paste", "貼り付け(&P)", "Paste")
            AddMenu(AddressOf TextBoxMenu_Click, Nothing, "Delete", "削除(&D)", "Delete")
            AddMenu(AddressOf TextBoxMenu_Click, Nothing, "SelectAll", "すべて選択(&A)", "SelectAll")
        End Sub

        Private Sub TextBoxMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
            Dim lBox = TryCast(GetActiveControl(mForm.ActiveControl), TextBoxBase)
            If lBox Is Nothing Then Return
            Select Case CStr(CType(sender, ToolStripItem).Tag)
                Case "Cut" : lBox.Cut()
                Case "Copy" : lBox.Copy()
                Case "Paste" : If Clipboard.ContainsText() Then PasteText(lBox, Clipboard.GetText())
                Case "Delete" : PasteText(lBox, "")
                Case "SelectAll" : lBox.SelectAll()
            End Select
        End Sub

        ''' <summary>The innermost active control below vControl (itself when it holds none).</summary>
        Public Function GetActiveControl(ByVal vControl As Control) As Control
            Do While TypeOf vControl Is ContainerControl AndAlso CType(vControl, ContainerControl).ActiveControl IsNot Nothing
                vControl = CType(vControl, ContainerControl).ActiveControl
            Loop
            Return vControl
        End Function

        ''' <summary>Replaces the text box's selection with vText and puts the caret after it.</summary>
        Public Sub PasteText(ByVal vControl As Control, ByVal vText As String)
            Dim lBox = TryCast(vControl, TextBoxBase)
            If lBox Is Nothing Then Return
            Dim lStart As Integer = lBox.SelectionStart
            lBox.Text = lBox.Text.Remove(lStart, lBox.SelectionLength).Insert(lStart, vText)
            lBox.SelectionStart = lStart + vText.Length
            lBox.SelectionLength = 0
        End Sub
    End Class
End Namespace
