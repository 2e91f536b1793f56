' A small working stand-in for the maker's library: the message controller that hands each message to the objects registered under its name.
Namespace Global.TechnoStyle

    ''' <summary>
    ''' Anything MessageControlClass can hand a message to. Progress objects override Clear, SetMax and CountUp.
    ''' </summary>
    Public MustInherit Class MessageObject
        Public MustOverride Sub MessageOut(vText As String, vSubText As String)
        Public Overridable Sub Clear()
        End Sub
        Public Overridable Sub SetMax(vMax As Integer)
        End Sub
        Public Overridable Sub CountUp(vCount As Integer)
        End Sub

        ''' <summary>
        ''' Runs vAction on the thread of the control behind vTarget (a Control or a ToolStripItem), so a batch
        ''' running on another thread can write to the window; the run waits for it, so the window keeps up and
        ''' stays usable (a cancel click is not queued behind the run's messages).
        ''' </summary>
        Protected Shared Sub OnUiThread(vTarget As Object, vAction As Action)
            Dim lControl As Control = Nothing
            If TypeOf vTarget Is Control Then
                lControl = DirectCast(vTarget, Control)
            ElseIf TypeOf vTarget Is ToolStripControlHost Then
                lControl = DirectCast(vTarget, ToolStripControlHost).Control
            ElseIf TypeOf vTarget Is ToolStripItem Then
                lControl = DirectCast(vTarget, ToolStripItem).Owner
            End If
            If lControl IsNot Nothing AndAlso lControl.InvokeRequired Then
                lControl.Invoke(vAction)
            Else
                vAction()
            End If
        End Sub
    End Class

    Public Class MessageControlClass
        ' message name -> object name -> object
        Private ReadOnly mObjects As New Dictionary(Of String, Dictionary(Of String, MessageObject))

        ''' <summary>The owner window of the messages.</summary>
        Public Property Form As Form

        ''' <summary>Progress bar numbers of the nested file loops (the innermost on top).</summary>
        Public ReadOnly Property ProgressBarStack As New Stack

        ''' <summary>Registers vObject under vMessageName; the same pair again replaces the object.</summary>
        Public Sub RegisterObject(vMessageName As String, vObjectName As String, vObject As MessageObject)
            If Not mObjects.ContainsKey(vMessageName) Then
                mObjects.Add(vMessageName, New Dictionary(Of String, MessageObject))
            End If
            mObjects(vMessageName)(vObjectName) = vObject
        End Sub

        Public Function GetObject(vMessageName As String, vObjectName As String) As MessageObject
            Dim lObject As MessageObject = Nothing
            If mObjects.ContainsKey(vMessageName) Then mObjects(vMessageName).TryGetValue(vObjectName, lObject)
            Return lObject
        End Function

        ''' <summary>Hands the text to every object registered under vMessageName; an unregistered name reaches nobody.</summary>
        Public Sub MessageOut(vText As String, vMessageName As String, Optional vSubText As String = "")
            For Each lObject In ObjectsOf(vMessageName)
                lObject.MessageOut(vText, vSubText)
            Next
        End Sub

        Public Sub Clear(vMessageName As String)
            For Each lObject In ObjectsOf(vMessageName)
                lObject.Clear()
            Next
        End Sub

        Public Sub SetMax(vMessageName As String, vMax As Integer)
            For Each lObject In ObjectsOf(vMessageName)
                lObject.SetMax(vMax)
            Next
        End Sub

        Public Sub CountUp(vMessageName As String, vCount As Integer)
            For Each lObject In ObjectsOf(vMessageName)
                lObject.CountUp(vCount)
            Next
        End Sub

        Private Function ObjectsOf(vMessageName As String) As List(Of MessageObject)
            If mObjects.ContainsKey(vMessageName) Then Return mObjects(vMessageName).Values.ToList()
            Return New List(Of MessageObject)
        End Function
    End Class
End Namespace
