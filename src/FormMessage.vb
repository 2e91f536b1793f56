''' <summary>
''' 通知画面: lists the 正常通知 messages of the notify step. Closing only hides it.
''' </summary>
Public Class FormMessage
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer
    Friend WithEvents livMessage As System.Windows.Forms.ListView
    Friend WithEvents TimerHide As System.Windows.Forms.Timer
    ''' <summary>
    ''' Exposed through MessageList so FormMain can register it as the 正常通知 target.
    ''' </summary>
    Private mMessageList As ListViewMessage

    Public ReadOnly Property MessageList As ListViewMessage
        Get
            Return mMessageList
        End Get
    End Property

    Public Sub New()
        InitializeComponent()
        mMessageList = New ListViewMessage(livMessage, "Time", ListViewMessage.eListSequence.Tail, -1) With {.NameOfMessage = "Message"}
        ' The window handle exists from the start, so a run on another thread writes to the list
        ' through this window's thread.
        CreateHandle()
    End Sub

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.livMessage = New System.Windows.Forms.ListView()
        Me.TimerHide = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        With Me.livMessage
            .Dock = System.Windows.Forms.DockStyle.Fill
            .FullRowSelect = True
            .Name = "livMessage"
            .View = System.Windows.Forms.View.Details
            .Columns.Add("Time", "時刻", 140)
            .Columns.Add("Message", "メッセージ", 320)
        End With
        Me.ClientSize = New System.Drawing.Size(480, 200)
        Me.Controls.Add(Me.livMessage)
        Me.Name = "FormMessage"
        Me.Text = "通知"
        Me.TopMost = True
        Me.ResumeLayout(False)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' 表示する（vSeconds が 0 より大きい時は、その秒数後に隠す）
    ''' </summary>
    Public Sub ShowFor(vSeconds As Integer)
        ' Stops any earlier pending hide so that an older timer cannot hide the window early.
        TimerHide.Stop()
        Me.Show()
        If vSeconds > 0 Then
            ' Seconds to milliseconds: 3 gives 3000.
            TimerHide.Interval = vSeconds * 1000
            TimerHide.Start()
        End If
    End Sub

    Private Sub TimerHide_Tick(sender As Object, e As EventArgs) Handles TimerHide.Tick
        ' Stopped first so that it fires only once per ShowFor.
        TimerHide.Stop()
        Me.Hide()
    End Sub

    Private Sub FormMessage_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' A user close only hides the window, keeping the list; closes for other reasons go ahead.
        If e.CloseReason = CloseReason.UserClosing Then
            e.Cancel = True
            Me.Hide()
        End If
    End Sub
End Class
