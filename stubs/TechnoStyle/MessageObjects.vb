' A small working stand-in for the maker's library: the message objects (message box, list view, log file, label, progress bar).
Namespace Global.TechnoStyle

    ''' <summary>Shows each message in a modal box owned by the form.</summary>
    Public Class MsgboxMessage
        Inherits MessageObject
        Private ReadOnly mTitle As String
        Private ReadOnly mButtons As MessageBoxButtons
        Private ReadOnly mIcon As MessageBoxIcon
        Private ReadOnly mOwner As Form

        Public Sub New(vTitle As String, vButtons As MessageBoxButtons, vIcon As MessageBoxIcon, vOwner As Form)
            mTitle = vTitle
            mButtons = vButtons
            mIcon = vIcon
            mOwner = vOwner
        End Sub

        Public Overrides Sub MessageOut(vText As String, vSubText As String)
            OnUiThread(mOwner, Sub() MessageBoxEx.Show(mOwner, vText, mTitle, mButtons, mIcon, MessageBoxDefaultButton.Button1))
        End Sub
    End Class

    ''' <summary>
    ''' Writes each message as a row of a ListView. The text goes to the column named NameOfMessage, the time (when
    ''' a time column is given) to that column, the sub text to NameOfSubText, and SetSubItemMessage values to
    ''' their columns. A message with a sub text updates the row named after it, or adds it; one without adds a row.
    ''' </summary>
    Public Class ListViewMessage
        Inherits MessageObject
        Public Enum eListSequence
            Tail
        End Enum
        Private ReadOnly mListView As ListView
        Private ReadOnly mNameOfTime As String
        Private ReadOnly mSubItems As New Dictionary(Of String, String)

        ''' <summary>Column (by Name) that receives the message text; "" is the first column.</summary>
        Public Property NameOfMessage As String = ""
        ''' <summary>Column (by Name) that receives the sub text; "" writes it nowhere.</summary>
        Public Property NameOfSubText As String = ""
        ''' <summary>Rows kept; above 0 the oldest rows beyond it are dropped.</summary>
        Public Property MaxCount As Integer

        ''' <param name="vNameOfTime">column (by Name) that receives the time of the message; "" for none</param>
        Public Sub New(vListView As ListView, vNameOfTime As String, vSequence As eListSequence, vMaxCount As Integer)
            mListView = vListView
            mNameOfTime = vNameOfTime
            MaxCount = vMaxCount
        End Sub

        ''' <summary>Gives column vName the text vText for the next message.</summary>
        Public Sub SetSubItemMessage(vName As String, vText As String)
            mSubItems(vName) = vText
        End Sub

        Public Overrides Sub MessageOut(vText As String, vSubText As String)
            Dim lValues As New Dictionary(Of String, String)(mSubItems)
            mSubItems.Clear()
            If mNameOfTime <> "" Then lValues(mNameOfTime) = Now.ToString("yyyy/MM/dd HH:mm:ss")
            If NameOfSubText <> "" Then lValues(NameOfSubText) = vSubText
            lValues(NameOfMessage) = vText
            OnUiThread(mListView, Sub() WriteRow(vSubText, lValues))
        End Sub

        Private Sub WriteRow(vSubText As String, vValues As Dictionary(Of String, String))
            With mListView
                Dim lItem As ListViewItem = Nothing
                If vSubText <> "" Then lItem = .Items(vSubText)
                If lItem Is Nothing Then
                    lItem = New ListViewItem With {.Name = vSubText}
                    For i As Integer = 1 To .Columns.Count - 1
                        lItem.SubItems.Add(New ListViewItem.ListViewSubItem(lItem, "") With {.Name = mListView.Columns(i).Name})
                    Next
                    .Items.Add(lItem)
                    Do While MaxCount > 0 AndAlso .Items.Count > MaxCount
                        .Items.RemoveAt(0)
                    Loop
                End If
                For Each lValue In vValues
                    If lValue.Key = "" OrElse .Columns.IndexOfKey(lValue.Key) = 0 Then
                        lItem.Text = lValue.Value
                    Else
                        Dim lSub As ListViewItem.ListViewSubItem = lItem.SubItems(lValue.Key)
                        If lSub Is Nothing Then
                            lSub = lItem.SubItems.Add(New ListViewItem.ListViewSubItem(lItem, "") With {.Name = lValue.Key})
                        End If
                        lSub.Text = lValue.Value
                    End If
                Next
            End With
        End Sub
    End Class

    ''' <summary>Writes each message with its sub text to a log file.</summary>
    Public Class LogClassMessage
        Inherits MessageObject
        Private ReadOnly mLog As LogClass

        Public Sub New(vLog As LogClass)
            mLog = vLog
        End Sub

        Public Overrides Sub MessageOut(vText As String, vSubText As String)
            mLog.Write(vText, vSubText)
        End Sub
    End Class

    ''' <summary>Shows each message as the Text of a Label, a ToolStripStatusLabel or any Control/ToolStripItem.</summary>
    Public Class LabelMessage
        Inherits MessageObject
        Private ReadOnly mTarget As Object

        Public Sub New(vTarget As Object)
            mTarget = vTarget
        End Sub

        Public Overrides Sub MessageOut(vText As String, vSubText As String)
            OnUiThread(mTarget, Sub() mTarget.Text = vText)
        End Sub
    End Class

    ''' <summary>Drives a ProgressBar or ToolStripProgressBar through Clear, SetMax and CountUp; text is ignored.</summary>
    Public Class ProgressBarMessage
        Inherits MessageObject
        Private ReadOnly mTarget As Object

        Public Sub New(vTarget As Object)
            mTarget = vTarget
        End Sub

        Public Overrides Sub MessageOut(vText As String, vSubText As String)
        End Sub

        Public Overrides Sub Clear()
            OnUiThread(mTarget, Sub() mTarget.Value = mTarget.Minimum)
        End Sub

        Public Overrides Sub SetMax(vMax As Integer)
            OnUiThread(mTarget, Sub() mTarget.Maximum = vMax)
        End Sub

        Public Overrides Sub CountUp(vCount As Integer)
            OnUiThread(mTarget, Sub() mTarget.Value = Math.Min(CInt(mTarget.Value) + vCount, CInt(mTarget.Maximum)))
        End Sub
    End Class
End Namespace
