' Small working stand-in for the maker's library: saves and loads the values of named controls, by group, in a TreeDBClass.
Imports eDocMonitor2
Namespace Global.TechnoStyle
    Public Class CtrlSaveLoadForTreeDBClass
        Private mForm As Form
        Private mNames As New DataClass
        Private mGroups As New Dictionary(Of String, CtrlSaveLoadGroupClass)
        Private mListBoxOptions As New Dictionary(Of String, ListBoxOptionClass)

        Public Sub New(ByVal vForm As Form)
            mForm = vForm
        End Sub

        ''' <summary>The group of control names saved under data.Thread(vName).</summary>
        Public Function Group(ByVal vName As String) As CtrlSaveLoadGroupClass
            If Not mGroups.ContainsKey(vName) Then mGroups(vName) = New CtrlSaveLoadGroupClass(mNames.CreateThread(vName))
            Return mGroups(vName)
        End Function

        Public Function AddListBoxOption(ByVal vName As String) As ListBoxOptionClass
            If Not mListBoxOptions.ContainsKey(vName) Then mListBoxOptions(vName) = New ListBoxOptionClass
            Return mListBoxOptions(vName)
        End Function

        Private Function FindControl(ByVal vName As String, ByVal vControls As Control.ControlCollection) As Control
            If mForm IsNot Nothing AndAlso mForm.Name = vName Then Return mForm
            Dim lFound = vControls.Find(vName, True)
            Return If(lFound.Length > 0, lFound(0), Nothing)
        End Function

        Private Function ControlNames(ByVal vGroup As String) As IEnumerable
            If Not mNames.Exists(vGroup) Then Return New String() {}
            Return mNames.Thread(vGroup).Key
        End Function

        Private Shared Function ItemKey(ByVal vList As ListControl, ByVal vItem As Object) As String
            If vList.ValueMember <> "" Then Return CStr(CallByName(vItem, vList.ValueMember, CallType.Get))
            Return vItem.ToString
        End Function

        Public Sub Save(ByVal vData As TreeDBClass, ByVal vGroup As String, ByVal vControls As Control.ControlCollection)
            Dim lGroup As TreeDBClass = vData.CreateThread(vGroup)
            For Each lName As String In ControlNames(vGroup)
                Dim lCtrl = FindControl(lName, vControls)
                ' A control not on the form (on a hidden tab page) keeps no value.
                If lCtrl Is Nothing Then lGroup.RemoveData(lName) : Continue For
                Dim t As TreeDBClass = lGroup.CreateThread(lName)
                t.Clear()
                t.AddData(lCtrl.GetType.Name, "Type")
                If TypeOf lCtrl Is Form Then
                    t.AddData(lCtrl.Width.ToString, "Width")
                    t.AddData(lCtrl.Height.ToString, "Height")
                ElseIf TypeOf lCtrl Is CheckBox Then
                    t.AddData(CType(lCtrl, CheckBox).Checked.ToString, "Checked")
                ElseIf TypeOf lCtrl Is RadioButton Then
                    t.AddData(CType(lCtrl, RadioButton).Checked.ToString, "Checked")
                ElseIf TypeOf lCtrl Is ComboBox Then
                    Dim lValue = CType(lCtrl, ComboBox).SelectedValue
                    t.AddData(If(lValue Is Nothing, "", lValue.ToString), "SelectedValue")
                ElseIf TypeOf lCtrl Is CheckedListBox Then
                    Dim lList = CType(lCtrl, CheckedListBox)
                    Dim lChecked = t.CreateThread("Checked")
                    For i As Integer = 0 To lList.Items.Count - 1
                        lChecked.AddData(lList.GetItemChecked(i).ToString, ItemKey(lList, lList.Items(i)))
                    Next
                ElseIf TypeOf lCtrl Is ListBox Then
                    If AddListBoxOption(lName).SaveListItems Then
                        Dim lItems = t.CreateThread("Items")
                        Dim lNo As Integer = 0
                        For Each lItem In CType(lCtrl, ListBox).Items
                            lNo += 1
                            lItems.AddData(lItem.ToString, lNo.ToString)
                        Next
                    End If
                ElseIf TypeOf lCtrl Is ListView Then
                    Dim lView = CType(lCtrl, ListView)
                    Dim lRows = t.CreateThread("ListViewItem")
                    For Each lItem As ListViewItem In lView.Items
                        Dim lRow = lRows.CreateThread(lItem.Name)
                        lRow.AddData(lItem.Text, "Text")
                        Dim lSubs = lRow.CreateThread("SubItem")
                        For j As Integer = 1 To lItem.SubItems.Count - 1
                            Dim lSubName As String = lItem.SubItems(j).Name
                            If lSubName = "" AndAlso j < lView.Columns.Count Then lSubName = lView.Columns(j).Name
                            lSubs.AddData(lItem.SubItems(j).Text, lSubName)
                        Next
                    Next
                ElseIf TypeOf lCtrl Is TabControl Then
                    t.AddData(CType(lCtrl, TabControl).SelectedIndex.ToString, "SelectedIndex")
                ElseIf TypeOf lCtrl Is SplitContainer Then
                    t.AddData(CType(lCtrl, SplitContainer).SplitterDistance.ToString, "SplitterDistance")
                Else
                    t.AddData(lCtrl.Text, "Text")
                End If
            Next
        End Sub

        Public Sub Load(ByVal vData As TreeDBClass, ByVal vGroup As String, ByVal vControls As Control.ControlCollection)
            If Not vData.Exists(vGroup) Then Return
            Dim lGroup As TreeDBClass = vData.Thread(vGroup)
            For Each lName As String In ControlNames(vGroup)
                Dim lCtrl = FindControl(lName, vControls)
                If lCtrl Is Nothing OrElse Not lGroup.Exists(lName) Then Continue For
                Dim t As TreeDBClass = lGroup.Thread(lName)
                If TypeOf lCtrl Is Form Then
                    If t.DataValue("Width") <> "" Then lCtrl.Size = New Size(CInt(t.DataValue("Width")), CInt(t.DataValue("Height")))
                ElseIf TypeOf lCtrl Is CheckBox Then
                    CType(lCtrl, CheckBox).Checked = (t.DataValue("Checked") = "True")
                ElseIf TypeOf lCtrl Is RadioButton Then
                    CType(lCtrl, RadioButton).Checked = (t.DataValue("Checked") = "True")
                ElseIf TypeOf lCtrl Is ComboBox Then
                    If t.DataValue("SelectedValue") <> "" Then CType(lCtrl, ComboBox).SelectedValue = t.DataValue("SelectedValue")
                ElseIf TypeOf lCtrl Is CheckedListBox Then
                    Dim lList = CType(lCtrl, CheckedListBox)
                    If Not t.Exists("Checked") Then Continue For
                    Dim lChecked = t.Thread("Checked")
                    For i As Integer = 0 To lList.Items.Count - 1
                        Dim lKey = ItemKey(lList, lList.Items(i))
                        If lChecked.Exists(lKey) Then lList.SetItemChecked(i, lChecked.DataValue(lKey) = "True")
                    Next
                ElseIf TypeOf lCtrl Is ListBox Then
                    If AddListBoxOption(lName).SaveListItems AndAlso t.Exists("Items") Then
                        Dim lList = CType(lCtrl, ListBox)
                        Dim lItems = t.Thread("Items")
                        lList.Items.Clear()
                        For Each lKey As String In lItems.Keys
                            lList.Items.Add(lItems.DataValue(lKey))
                        Next
                    End If
                ElseIf TypeOf lCtrl Is ListView Then
                    If Not t.Exists("ListViewItem") Then Continue For
                    Dim lView = CType(lCtrl, ListView)
                    Dim lRows = t.Thread("ListViewItem")
                    lView.Items.Clear()
                    For Each lKey As String In lRows.Keys
                        Dim lRow = lRows.Thread(lKey)
                        Dim lItem = lView.Items.Add(lKey, lRow.DataValue("Text"), "")
                        If Not lRow.Exists("SubItem") Then Continue For
                        Dim lSubs = lRow.Thread("SubItem")
                        For Each lSubKey As String In lSubs.Keys
                            lItem.SubItems.Add(lSubs.DataValue(lSubKey)).Name = lSubKey
                        Next
                    Next
                ElseIf TypeOf lCtrl Is TabControl Then
                    Dim lTab = CType(lCtrl, TabControl)
                    Dim lIndex As Integer = CInt(Val(t.DataValue("SelectedIndex")))
                    If lIndex < lTab.TabCount Then lTab.SelectedIndex = lIndex
                ElseIf TypeOf lCtrl Is SplitContainer Then
                    If t.DataValue("SplitterDistance") <> "" Then CType(lCtrl, SplitContainer).SplitterDistance = CInt(t.DataValue("SplitterDistance"))
                Else
                    lCtrl.Text = t.DataValue("Text")
                End If
            Next
        End Sub
    End Class
End Namespace
