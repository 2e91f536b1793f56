Partial Class FormConfig
    Inherits System.Windows.Forms.Form

    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelBase As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents PanelHome As System.Windows.Forms.Panel
    Friend WithEvents PanelBatch As System.Windows.Forms.Panel
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents tabCommon As System.Windows.Forms.TabControl
    Friend WithEvents tabCommonMain As System.Windows.Forms.TabPage
    Friend WithEvents tabBatch As System.Windows.Forms.TabControl
    Friend WithEvents tabBatchMain As System.Windows.Forms.TabPage
    Friend WithEvents tabBatchLog As System.Windows.Forms.TabPage
    Friend WithEvents tabCommonLog As System.Windows.Forms.TabPage
    Friend WithEvents btnCommonRefErrLogFile As System.Windows.Forms.Button
    Friend WithEvents txtCommonErrLogFile As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents btnCommonRefLogFile As System.Windows.Forms.Button
    Friend WithEvents txtCommonLogFile As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtCommonLogCyclicMax As System.Windows.Forms.TextBox
    Friend WithEvents lblCommonLogCyclicMax As System.Windows.Forms.Label
    Friend WithEvents rdoCommonLogAppend As System.Windows.Forms.RadioButton
    Friend WithEvents rdoCommonLogCyclic As System.Windows.Forms.RadioButton
    Friend WithEvents cboCommonLogAppendType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCommonLogAppendType As System.Windows.Forms.Label
    Friend WithEvents PanelBatchLogTop As System.Windows.Forms.Panel
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents cboBatchLog As System.Windows.Forms.ComboBox
    Friend WithEvents PanelBatchLogMain As System.Windows.Forms.Panel
    Friend WithEvents cboBatchLogAppendType As System.Windows.Forms.ComboBox
    Friend WithEvents lblBatchLogAppendType As System.Windows.Forms.Label
    Friend WithEvents txtBatchLogCyclicMax As System.Windows.Forms.TextBox
    Friend WithEvents lblBatchLogCyclicMax As System.Windows.Forms.Label
    Friend WithEvents rdoBatchLogAppend As System.Windows.Forms.RadioButton
    Friend WithEvents rdoBatchLogCyclic As System.Windows.Forms.RadioButton
    Friend WithEvents btnBatchRefErrLogFile As System.Windows.Forms.Button
    Friend WithEvents txtBatchErrLogFile As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents btnBatchRefLogFile As System.Windows.Forms.Button
    Friend WithEvents txtBatchLogFile As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel21 As System.Windows.Forms.Panel
    Friend WithEvents Panel22 As System.Windows.Forms.Panel

    Friend WithEvents chkCommonNotListClearBeforeSearch As System.Windows.Forms.CheckBox
    Friend WithEvents chkCommonIconDisable As System.Windows.Forms.CheckBox
    Friend WithEvents Panel19 As System.Windows.Forms.Panel
    Friend WithEvents Panel20 As System.Windows.Forms.Panel
    Friend WithEvents Panel25 As System.Windows.Forms.Panel
    Friend WithEvents Panel26 As System.Windows.Forms.Panel
    Friend WithEvents Panel23 As System.Windows.Forms.Panel
    Friend WithEvents Panel24 As System.Windows.Forms.Panel
    Friend WithEvents chkCommonWriteLog As System.Windows.Forms.CheckBox
    Friend WithEvents Panel45 As System.Windows.Forms.Panel
    Friend WithEvents PanelBatchList As System.Windows.Forms.Panel
    Friend WithEvents Label64 As System.Windows.Forms.Label
    Friend WithEvents splGlobalData As System.Windows.Forms.SplitContainer
    Friend WithEvents livGlobalDataList As System.Windows.Forms.ListView
    Friend WithEvents Panel89 As System.Windows.Forms.Panel
    Friend WithEvents txtGlobalDataString As System.Windows.Forms.TextBox
    Private WithEvents chkGlobalDataMultiLine As System.Windows.Forms.CheckBox
    Friend WithEvents Panel87 As System.Windows.Forms.Panel
    Friend WithEvents txtGlobalDataName As System.Windows.Forms.TextBox
    Friend WithEvents Panel88 As System.Windows.Forms.Panel
    Friend WithEvents Label78 As System.Windows.Forms.Label
    Friend WithEvents Label74 As System.Windows.Forms.Label
    Friend WithEvents Panel92 As System.Windows.Forms.Panel
    Friend WithEvents btnGlobalDataAdd As System.Windows.Forms.Button
    Friend WithEvents btnGlobalDataUpdate As System.Windows.Forms.Button
    Friend WithEvents btnGlobalDataDelete As System.Windows.Forms.Button
    Friend WithEvents tabGlobalData As System.Windows.Forms.TabPage
    Friend WithEvents Label79 As System.Windows.Forms.Label
    Friend WithEvents PanelMailServer As Panel
    Friend WithEvents Panel83 As Panel
    Friend WithEvents Label39 As Label
    Friend WithEvents PanelMailServerList As Panel
    Friend WithEvents Panel90 As Panel
    Friend WithEvents Label37 As Label
    Friend WithEvents Panel95 As Panel
    Friend WithEvents GroupBox8 As GroupBox
    Friend WithEvents Panel99 As Panel
    Friend WithEvents Panel100 As Panel
    Friend WithEvents cboMailServerSmtpAuthMode As ComboBox
    Friend WithEvents lblMailServerSmtpAuthMode As Label
    Friend WithEvents Panel96 As Panel
    Friend WithEvents Panel98 As Panel
    Friend WithEvents txtMailServerSmtpAuthPassword As TextBox
    Friend WithEvents lblMailServerSmtpAuthPassword As Label
    Friend WithEvents Panel97 As Panel
    Friend WithEvents txtMailServerSmtpAuthUser As TextBox
    Friend WithEvents lblMailServerSmtpAuthUser As Label
    Friend WithEvents chkMailServerSmtpAuth As CheckBox
    Friend WithEvents Panel93 As Panel
    Friend WithEvents Panel94 As Panel
    Friend WithEvents txtMailServerSmtpPort As TextBox
    Friend WithEvents Label72 As Label
    Friend WithEvents Panel82 As Panel
    Friend WithEvents Panel91 As Panel
    Friend WithEvents txtMailServerSmtpServer As TextBox
    Friend WithEvents Label40 As Label
    Friend WithEvents ToolTip1 As ToolTip
    Friend WithEvents Panel111 As Panel
    Friend WithEvents btnGlobalDataListUp As Button
    Friend WithEvents btnGlobalDataListDown As Button
    Friend WithEvents Panel154 As Panel
    Friend WithEvents Label121 As Label
    Friend WithEvents Label122 As Label
    Friend WithEvents cboCommonLogMaxLine As ComboBox
    Friend WithEvents PanelMoveCopy As Panel
    Friend WithEvents Panel156 As Panel
    Friend WithEvents Panel157 As Panel
    Friend WithEvents cboMoveCopyOverlap As ComboBox
    Friend WithEvents lblMoveCopyOverlap As Label
    Friend WithEvents Panel167 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents txtMoveCopyRename As System.Windows.Forms.TextBox
    Friend WithEvents Label135 As System.Windows.Forms.Label
    Friend WithEvents chkMoveCopyRename As System.Windows.Forms.CheckBox
    Friend WithEvents Panel168 As System.Windows.Forms.Panel
    Friend WithEvents Panel169 As System.Windows.Forms.Panel
    Friend WithEvents txtMoveCopyFolderTo As System.Windows.Forms.TextBox
    Friend WithEvents lblMoveCopyFolderTo As System.Windows.Forms.Label
    Friend WithEvents lblMoveCopyTitle As System.Windows.Forms.Label
    Friend WithEvents tabSearch As System.Windows.Forms.TabPage
    Friend WithEvents splitWathcFolder As System.Windows.Forms.SplitContainer
    Friend WithEvents livWatchFolder As System.Windows.Forms.ListView
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnWatchFolderDel As System.Windows.Forms.Button
    Friend WithEvents Panel9 As System.Windows.Forms.Panel
    Friend WithEvents txtWatchFolderSearchFile As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Panel7 As System.Windows.Forms.Panel
    Friend WithEvents txtWatchFolder As System.Windows.Forms.TextBox
    Friend WithEvents Panel8 As System.Windows.Forms.Panel
    Friend WithEvents btnWatchFolderAdd As System.Windows.Forms.Button
    Friend WithEvents btnWatchFolderRef As System.Windows.Forms.Button
    Friend WithEvents Panel6 As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents chkWatchUnderFolder As System.Windows.Forms.CheckBox
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tabSchedule As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents PanelInterval As System.Windows.Forms.Panel
    Friend WithEvents btnOutDel As System.Windows.Forms.Button
    Friend WithEvents lstOutInterval As System.Windows.Forms.ListBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents btnOutAdd As System.Windows.Forms.Button
    Friend WithEvents txtOutEndTime As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtOutStartTime As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtIntervalSecond As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtIntervalMinute As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtIntervalHour As System.Windows.Forms.TextBox
    Friend WithEvents PanelTime As System.Windows.Forms.Panel
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents btnTimeDel As System.Windows.Forms.Button
    Friend WithEvents lstTime As System.Windows.Forms.ListBox
    Friend WithEvents btnTimeAdd As System.Windows.Forms.Button
    Friend WithEvents txtTime As System.Windows.Forms.TextBox
    Friend WithEvents rdoScheduleTime As System.Windows.Forms.RadioButton
    Friend WithEvents rdoScheduleInterval As System.Windows.Forms.RadioButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PanelConvertXdw As System.Windows.Forms.Panel
    Friend WithEvents chkConvertXdwAutoRotation As System.Windows.Forms.CheckBox
    Friend WithEvents Panel10 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents txtConvertXdwSizeFile As System.Windows.Forms.TextBox
    Friend WithEvents lblConvertXdwSizeFile As System.Windows.Forms.Label
    Friend WithEvents chkConvertXdwSizeFile As System.Windows.Forms.CheckBox
    Friend WithEvents Panel30 As System.Windows.Forms.Panel
    Friend WithEvents cboConvertXdwSizeSelect As System.Windows.Forms.ComboBox
    Friend WithEvents lblConvertXdwSizeSelect As System.Windows.Forms.Label
    Friend WithEvents cboConvertXdwSizePattern As System.Windows.Forms.ComboBox
    Friend WithEvents Panel29 As System.Windows.Forms.Panel
    Friend WithEvents cboConvertXdwCompress As System.Windows.Forms.ComboBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents Panel11 As System.Windows.Forms.Panel
    Friend WithEvents Panel12 As System.Windows.Forms.Panel
    Friend WithEvents cboConvertXdwOverlap As System.Windows.Forms.ComboBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Panel13 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtConvertXdwRename As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents chkConvertXdwRename As System.Windows.Forms.CheckBox
    Friend WithEvents Panel27 As System.Windows.Forms.Panel
    Friend WithEvents Panel28 As System.Windows.Forms.Panel
    Friend WithEvents txtConvertXdwToFolder As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents PanelSendMail As System.Windows.Forms.Panel
    Friend WithEvents Panel43 As System.Windows.Forms.Panel
    Friend WithEvents tabSendMail As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Panel44 As System.Windows.Forms.Panel
    Friend WithEvents Panel46 As System.Windows.Forms.Panel
    Friend WithEvents txtSendMailBody As System.Windows.Forms.TextBox
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Panel41 As System.Windows.Forms.Panel
    Friend WithEvents Panel42 As System.Windows.Forms.Panel
    Friend WithEvents txtSendMailSubject As System.Windows.Forms.TextBox
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Panel32 As System.Windows.Forms.Panel
    Friend WithEvents Panel35 As System.Windows.Forms.Panel
    Friend WithEvents txtSendMailTo As System.Windows.Forms.TextBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents Panel33 As System.Windows.Forms.Panel
    Friend WithEvents Panel34 As System.Windows.Forms.Panel
    Friend WithEvents cboSendMailSmtpServer As System.Windows.Forms.ComboBox
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents Panel50 As System.Windows.Forms.Panel
    Friend WithEvents Panel51 As System.Windows.Forms.Panel
    Friend WithEvents cboSendMailAttachFile As System.Windows.Forms.ComboBox
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents Panel47 As System.Windows.Forms.Panel
    Friend WithEvents Panel48 As System.Windows.Forms.Panel
    Friend WithEvents cboSendMailTiming As System.Windows.Forms.ComboBox
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Panel38 As System.Windows.Forms.Panel
    Friend WithEvents Panel39 As System.Windows.Forms.Panel
    Friend WithEvents txtSendMailBcc As System.Windows.Forms.TextBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    Friend WithEvents Panel36 As System.Windows.Forms.Panel
    Friend WithEvents Panel37 As System.Windows.Forms.Panel
    Friend WithEvents txtSendMailCc As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents Panel49 As System.Windows.Forms.Panel
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Panel31 As System.Windows.Forms.Panel
    Friend WithEvents Panel52 As System.Windows.Forms.Panel
    Friend WithEvents cboSendMailTarget As System.Windows.Forms.ComboBox
    Friend WithEvents Label48 As System.Windows.Forms.Label
    Friend WithEvents Panel53 As System.Windows.Forms.Panel
    Friend WithEvents cboSendMailTargetSetting As System.Windows.Forms.ComboBox
    Private WithEvents chkLoopFileErrCatch As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel40 As System.Windows.Forms.Panel
    Friend WithEvents cboLoopFileSortOrder As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents cboLoopFileSortTarget As System.Windows.Forms.ComboBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents chkLoopFileSort As System.Windows.Forms.CheckBox
    Friend WithEvents PanelDeleteFile As System.Windows.Forms.Panel
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents PanelNotify As System.Windows.Forms.Panel
    Friend WithEvents Panel14 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel15 As System.Windows.Forms.Panel
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Panel16 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel17 As System.Windows.Forms.Panel
    Friend WithEvents txtNotifyWindowDispTime As System.Windows.Forms.TextBox
    Friend WithEvents lblNotifyWindowDispTime As System.Windows.Forms.Label
    Friend WithEvents chkNotifyWindowDispTime As System.Windows.Forms.CheckBox
    Friend WithEvents chkNotifyWindow As System.Windows.Forms.CheckBox
    Friend WithEvents Panel56 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel57 As System.Windows.Forms.Panel
    Friend WithEvents Panel58 As System.Windows.Forms.Panel
    Friend WithEvents btnNotifySoundRef As System.Windows.Forms.Button
    Friend WithEvents txtNotifySound As System.Windows.Forms.TextBox
    Friend WithEvents chkNotifySound As System.Windows.Forms.CheckBox
    Friend WithEvents Panel54 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel55 As System.Windows.Forms.Panel
    Friend WithEvents txtNotifyBalloonMessage As System.Windows.Forms.TextBox
    Friend WithEvents lblNotifyBalloonMessage As System.Windows.Forms.Label
    Friend WithEvents chkNotifyBalloon As System.Windows.Forms.CheckBox
    Friend WithEvents Panel18 As System.Windows.Forms.Panel
    Friend WithEvents txtNotifyWindowMessage As System.Windows.Forms.TextBox
    Friend WithEvents lblNotifyWindowMessage As System.Windows.Forms.Label
    Private WithEvents chkWriteLogNoFile As System.Windows.Forms.CheckBox
    Friend WithEvents chkNotifySoundAll As System.Windows.Forms.CheckBox
    Friend WithEvents PanelIf As System.Windows.Forms.Panel
    Friend WithEvents SplitContainer2 As SplitContainer
    Friend WithEvents Panel61 As Panel
    Friend WithEvents lstIfProcList As CheckedListBox
    Friend WithEvents Panel60 As Panel
    Friend WithEvents Label25 As Label
    Friend WithEvents Panel63 As Panel
    Friend WithEvents Label27 As Label
    Friend WithEvents Panel64 As Panel
    Friend WithEvents cboIfOkNg As ComboBox
    Friend WithEvents Panel62 As Panel
    Friend WithEvents cboIfAndOr As ComboBox
    Friend WithEvents Label26 As Label
    Friend WithEvents Panel59 As Panel
    Friend WithEvents Panel65 As Panel
    Friend WithEvents txtSendMailFrom As TextBox
    Friend WithEvents Label29 As Label
    Friend WithEvents Panel66 As Panel
    Friend WithEvents Panel74 As Panel
    Friend WithEvents Panel75 As Panel
    Friend WithEvents txtMailServerTestBody As TextBox
    Friend WithEvents Label52 As Label
    Friend WithEvents Panel72 As Panel
    Friend WithEvents Panel73 As Panel
    Friend WithEvents txtMailServerTestSubject As TextBox
    Friend WithEvents Label51 As Label
    Friend WithEvents Panel70 As Panel
    Friend WithEvents Panel71 As Panel
    Friend WithEvents txtMailServerTestFrom As TextBox
    Friend WithEvents Label50 As Label
    Friend WithEvents Panel68 As Panel
    Friend WithEvents Panel69 As Panel
    Friend WithEvents txtMailServerTestTo As TextBox
    Friend WithEvents Label49 As Label
    Friend WithEvents Panel67 As Panel
    Friend WithEvents Label30 As Label

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form は、コンポーネント一覧に後処理を実行するために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    ' Containers (tab pages too) are sized before their children are added, so the anchors keep
    ' the distances laid out here when the window is resized.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim aTLR As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        Dim aTR As AnchorStyles = AnchorStyles.Top Or AnchorStyles.Right
        Dim aBL As AnchorStyles = AnchorStyles.Bottom Or AnchorStyles.Left
        Dim aAll As AnchorStyles = aTLR Or AnchorStyles.Bottom
        Me.components = New System.ComponentModel.Container()

        'フォーム
        Me.Name = "FormConfig"
        Me.Text = "設定"
        Me.ClientSize = New System.Drawing.Size(624, 421)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.ImageList1 = New ImageList(Me.components) With {.ImageSize = New Size(16, 16), .ColorDepth = ColorDepth.Depth32Bit}
        Me.ToolTip1 = New ToolTip(Me.components)
        Me.SplitContainer1 = New SplitContainer With {.Name = "SplitContainer1", .Dock = DockStyle.Fill, .FixedPanel = FixedPanel.Panel1}
        Me.PanelBottom = New Panel With {.Name = "PanelBottom", .Dock = DockStyle.Bottom, .Height = 40}
        Me.StatusStrip1 = New StatusStrip With {.Name = "StatusStrip1"}
        Me.ToolStripStatusLabel1 = New ToolStripStatusLabel With {.Name = "ToolStripStatusLabel1"}
        Me.StatusStrip1.Items.Add(Me.ToolStripStatusLabel1)
        Me.Controls.AddRange(New Control() {Me.SplitContainer1, Me.PanelBottom, Me.StatusStrip1})
        Me.ButtonOK = New Button With {.Name = "ButtonOK", .Text = "OK", .Bounds = New Rectangle(436, 8, 84, 26), .Anchor = aTR}
        Me.ButtonCancel = New Button With {.Name = "ButtonCancel", .Text = "キャンセル", .Bounds = New Rectangle(528, 8, 84, 26), .Anchor = aTR}
        Me.PanelBottom.Controls.AddRange(New Control() {Me.ButtonOK, Me.ButtonCancel})
        Me.SplitContainer1.SplitterDistance = 160
        Me.TreeView1 = New TreeView With {.Name = "TreeView1", .Dock = DockStyle.Fill, .ImageList = Me.ImageList1, .HideSelection = False}
        Me.SplitContainer1.Panel1.Controls.Add(Me.TreeView1)

        'ノード毎のパネル
        Me.PanelHome = New Panel With {.Name = "PanelHome", .Dock = DockStyle.Fill}
        Me.PanelMailServerList = New Panel With {.Name = "PanelMailServerList", .Dock = DockStyle.Fill}
        Me.PanelBatchList = New Panel With {.Name = "PanelBatchList", .Dock = DockStyle.Fill}
        Me.PanelMailServer = New Panel With {.Name = "PanelMailServer", .Dock = DockStyle.Fill, .AutoScroll = True}
        Me.PanelBatch = New Panel With {.Name = "PanelBatch", .Dock = DockStyle.Fill}
        Me.PanelMoveCopy = New Panel With {.Name = "PanelMoveCopy", .Dock = DockStyle.Fill, .AutoScroll = True}
        Me.PanelConvertXdw = New Panel With {.Name = "PanelConvertXdw", .Dock = DockStyle.Fill, .AutoScroll = True}
        Me.PanelSendMail = New Panel With {.Name = "PanelSendMail", .Dock = DockStyle.Fill}
        Me.PanelDeleteFile = New Panel With {.Name = "PanelDeleteFile", .Dock = DockStyle.Fill}
        Me.PanelIf = New Panel With {.Name = "PanelIf", .Dock = DockStyle.Fill}
        Me.PanelNotify = New Panel With {.Name = "PanelNotify", .Dock = DockStyle.Fill, .AutoScroll = True}
        Me.SplitContainer1.Panel2.Controls.AddRange(New Control() {Me.PanelHome, Me.PanelMailServerList, Me.PanelBatchList, Me.PanelMailServer, Me.PanelBatch, Me.PanelMoveCopy, Me.PanelConvertXdw, Me.PanelSendMail, Me.PanelDeleteFile, Me.PanelIf, Me.PanelNotify})

        '共通設定
        Me.tabCommon = New TabControl With {.Name = "tabCommon", .Dock = DockStyle.Fill}
        Me.PanelHome.Controls.Add(Me.tabCommon)
        Me.tabCommonMain = New TabPage With {.Name = "tabCommonMain", .Text = "一般", .Bounds = New Rectangle(4, 22, 452, 350)}
        Me.tabGlobalData = New TabPage With {.Name = "tabGlobalData", .Text = "グローバルデータ", .Bounds = New Rectangle(4, 22, 452, 350)}
        Me.tabCommonLog = New TabPage With {.Name = "tabCommonLog", .Text = "ログ", .Bounds = New Rectangle(4, 22, 452, 350)}
        Me.tabCommon.TabPages.AddRange(New TabPage() {Me.tabCommonMain, Me.tabGlobalData, Me.tabCommonLog})
        Me.chkCommonNotListClearBeforeSearch = New CheckBox With {.Name = "chkCommonNotListClearBeforeSearch", .Text = "検索前に一覧をクリアしない", .Location = New Point(12, 10), .AutoSize = True}
        Me.chkCommonIconDisable = New CheckBox With {.Name = "chkCommonIconDisable", .Text = "状態アイコンを表示しない", .Location = New Point(12, 34), .AutoSize = True}
        Me.chkCommonWriteLog = New CheckBox With {.Name = "chkCommonWriteLog", .Text = "ログファイルを出力する", .Location = New Point(12, 58), .AutoSize = True}
        Me.Label121 = New Label With {.Name = "Label121", .Text = "ログ一覧の最大行数", .Location = New Point(12, 89), .AutoSize = True}
        Me.cboCommonLogMaxLine = New ComboBox With {.Name = "cboCommonLogMaxLine", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(150, 86, 90, 20)}
        Me.Label122 = New Label With {.Name = "Label122", .Text = "行", .Location = New Point(246, 89), .AutoSize = True}
        Me.Label79 = New Label With {.Name = "Label79", .Text = "タスク動作", .Location = New Point(12, 122), .AutoSize = True}
        Me.chkCommonNotifyIcon = New CheckBox With {.Name = "chkCommonNotifyIcon", .Text = "タスクトレイにアイコンを表示する", .Location = New Point(24, 142), .AutoSize = True}
        Me.chkCommonTimerStart = New CheckBox With {.Name = "chkCommonTimerStart", .Text = "起動時に監視を開始する", .Location = New Point(24, 166), .AutoSize = True}
        Me.chkCommonStartMinimize = New CheckBox With {.Name = "chkCommonStartMinimize", .Text = "最小化で起動する", .Location = New Point(24, 190), .AutoSize = True}
        Me.chkCommonEndQuestion = New CheckBox With {.Name = "chkCommonEndQuestion", .Text = "終了時に確認する", .Location = New Point(24, 214), .AutoSize = True}
        Me.tabCommonMain.Controls.AddRange(New Control() {Me.chkCommonNotListClearBeforeSearch, Me.chkCommonIconDisable, Me.chkCommonWriteLog, Me.Label121, Me.cboCommonLogMaxLine, Me.Label122, Me.Label79, Me.chkCommonNotifyIcon, Me.chkCommonTimerStart, Me.chkCommonStartMinimize, Me.chkCommonEndQuestion})

        'グローバルデータ
        Me.splGlobalData = New SplitContainer With {.Name = "splGlobalData", .Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        Me.tabGlobalData.Controls.Add(Me.splGlobalData)
        Me.splGlobalData.SplitterDistance = 130
        Me.livGlobalDataList = New ListView With {.Name = "livGlobalDataList", .Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False, .MultiSelect = False}
        Me.splGlobalData.Panel1.Controls.Add(Me.livGlobalDataList)
        Me.Label74 = New Label With {.Name = "Label74", .Text = "名前", .Location = New Point(6, 9), .AutoSize = True}
        Me.txtGlobalDataName = New TextBox With {.Name = "txtGlobalDataName", .Bounds = New Rectangle(60, 6, 250, 19), .Anchor = aTLR}
        Me.chkGlobalDataMultiLine = New CheckBox With {.Name = "chkGlobalDataMultiLine", .Text = "複数行", .Location = New Point(320, 7), .AutoSize = True, .Anchor = aTR}
        Me.Label78 = New Label With {.Name = "Label78", .Text = "文字列", .Location = New Point(6, 35), .AutoSize = True}
        Me.txtGlobalDataString = New TextBox With {.Name = "txtGlobalDataString", .Bounds = New Rectangle(60, 32, 380, 125), .Anchor = aAll, .ScrollBars = ScrollBars.Vertical}
        Me.btnGlobalDataAdd = New Button With {.Name = "btnGlobalDataAdd", .Text = "追加", .Bounds = New Rectangle(60, 164, 70, 25), .Anchor = aBL}
        Me.btnGlobalDataUpdate = New Button With {.Name = "btnGlobalDataUpdate", .Text = "変更", .Bounds = New Rectangle(134, 164, 70, 25), .Anchor = aBL}
        Me.btnGlobalDataDelete = New Button With {.Name = "btnGlobalDataDelete", .Text = "削除", .Bounds = New Rectangle(208, 164, 70, 25), .Anchor = aBL}
        Me.btnGlobalDataListUp = New Button With {.Name = "btnGlobalDataListUp", .Text = "上へ", .Bounds = New Rectangle(296, 164, 70, 25), .Anchor = aBL}
        Me.btnGlobalDataListDown = New Button With {.Name = "btnGlobalDataListDown", .Text = "下へ", .Bounds = New Rectangle(370, 164, 70, 25), .Anchor = aBL}
        Me.splGlobalData.Panel2.Controls.AddRange(New Control() {Me.Label74, Me.txtGlobalDataName, Me.chkGlobalDataMultiLine, Me.Label78, Me.txtGlobalDataString, Me.btnGlobalDataAdd, Me.btnGlobalDataUpdate, Me.btnGlobalDataDelete, Me.btnGlobalDataListUp, Me.btnGlobalDataListDown})

        '共通ログ
        Me.rdoCommonLogAppend = New RadioButton With {.Name = "rdoCommonLogAppend", .Text = "追記", .Location = New Point(12, 10), .AutoSize = True}
        Me.lblCommonLogAppendType = New Label With {.Name = "lblCommonLogAppendType", .Text = "ファイルの単位", .Location = New Point(130, 12), .AutoSize = True}
        Me.cboCommonLogAppendType = New ComboBox With {.Name = "cboCommonLogAppendType", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(230, 9, 100, 20)}
        Me.rdoCommonLogCyclic = New RadioButton With {.Name = "rdoCommonLogCyclic", .Text = "サイクリック", .Location = New Point(12, 38), .AutoSize = True}
        Me.lblCommonLogCyclicMax = New Label With {.Name = "lblCommonLogCyclicMax", .Text = "最大", .Location = New Point(130, 40), .AutoSize = True}
        Me.txtCommonLogCyclicMax = New TextBox With {.Name = "txtCommonLogCyclicMax", .Bounds = New Rectangle(230, 37, 60, 19)}
        Me.lblCommonLogCyclicMax2 = New Label With {.Name = "lblCommonLogCyclicMax2", .Text = "行", .Location = New Point(296, 40), .AutoSize = True}
        Me.Label13 = New Label With {.Name = "Label13", .Text = "ログファイル", .Location = New Point(12, 72), .AutoSize = True}
        Me.txtCommonLogFile = New TextBox With {.Name = "txtCommonLogFile", .Bounds = New Rectangle(12, 90, 340, 19), .Anchor = aTLR}
        Me.btnCommonRefLogFile = New Button With {.Name = "btnCommonRefLogFile", .Text = "参照...", .Bounds = New Rectangle(360, 88, 76, 25), .Anchor = aTR}
        Me.Label14 = New Label With {.Name = "Label14", .Text = "エラーログファイル", .Location = New Point(12, 122), .AutoSize = True}
        Me.txtCommonErrLogFile = New TextBox With {.Name = "txtCommonErrLogFile", .Bounds = New Rectangle(12, 140, 340, 19), .Anchor = aTLR}
        Me.btnCommonRefErrLogFile = New Button With {.Name = "btnCommonRefErrLogFile", .Text = "参照...", .Bounds = New Rectangle(360, 138, 76, 25), .Anchor = aTR}
        Me.tabCommonLog.Controls.AddRange(New Control() {Me.rdoCommonLogAppend, Me.lblCommonLogAppendType, Me.cboCommonLogAppendType, Me.rdoCommonLogCyclic, Me.lblCommonLogCyclicMax, Me.txtCommonLogCyclicMax, Me.lblCommonLogCyclicMax2, Me.Label13, Me.txtCommonLogFile, Me.btnCommonRefLogFile, Me.Label14, Me.txtCommonErrLogFile, Me.btnCommonRefErrLogFile})

        'メールサーバー設定・バッチ設定
        Me.Label37 = New Label With {.Name = "Label37", .Text = "メールサーバー設定", .Location = New Point(12, 12), .AutoSize = True}
        Me.Label55 = New Label With {.Name = "Label55", .Text = "メール送信に使う SMTP サーバーを登録します。", .Location = New Point(12, 40), .AutoSize = True}
        Me.btnMailServerListAddMailServer = New Button With {.Name = "btnMailServerListAddMailServer", .Text = "メールサーバーを追加", .Bounds = New Rectangle(12, 70, 170, 26)}
        Me.PanelMailServerList.Controls.AddRange(New Control() {Me.Label37, Me.Label55, Me.btnMailServerListAddMailServer})
        Me.Label64 = New Label With {.Name = "Label64", .Text = "バッチ設定", .Location = New Point(12, 12), .AutoSize = True}
        Me.Label54 = New Label With {.Name = "Label54", .Text = "監視するフォルダと処理の組(バッチ)を登録します。", .Location = New Point(12, 40), .AutoSize = True}
        Me.btnBatchListAddBatch = New Button With {.Name = "btnBatchListAddBatch", .Text = "バッチを追加", .Bounds = New Rectangle(12, 70, 170, 26)}
        Me.PanelBatchList.Controls.AddRange(New Control() {Me.Label64, Me.Label54, Me.btnBatchListAddBatch})

        'メールサーバー
        Me.Label40 = New Label With {.Name = "Label40", .Text = "SMTPサーバー", .Location = New Point(8, 11), .AutoSize = True}
        Me.txtMailServerSmtpServer = New TextBox With {.Name = "txtMailServerSmtpServer", .Bounds = New Rectangle(110, 8, 330, 19), .Anchor = aTLR}
        Me.Label72 = New Label With {.Name = "Label72", .Text = "ポート", .Location = New Point(8, 37), .AutoSize = True}
        Me.txtMailServerSmtpPort = New TextBox With {.Name = "txtMailServerSmtpPort", .Bounds = New Rectangle(110, 34, 60, 19)}
        Me.Label53 = New Label With {.Name = "Label53", .Text = "暗号化", .Location = New Point(186, 37), .AutoSize = True}
        Me.cboMailServerSecureType = New ComboBox With {.Name = "cboMailServerSecureType", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(240, 33, 200, 20)}
        Me.chkMailServerNoCheckHost = New CheckBox With {.Name = "chkMailServerNoCheckHost", .Text = "証明書のホスト名を検証しない", .Location = New Point(110, 60), .AutoSize = True}
        Me.GroupBox8 = New GroupBox With {.Name = "GroupBox8", .Text = "SMTP認証", .Bounds = New Rectangle(8, 84, 432, 98), .Anchor = aTLR}
        Me.chkMailServerSmtpAuth = New CheckBox With {.Name = "chkMailServerSmtpAuth", .Text = "SMTP認証を使用する", .Location = New Point(10, 20), .AutoSize = True}
        Me.lblMailServerSmtpAuthMode = New Label With {.Name = "lblMailServerSmtpAuthMode", .Text = "認証方式", .Location = New Point(200, 22), .AutoSize = True}
        Me.cboMailServerSmtpAuthMode = New ComboBox With {.Name = "cboMailServerSmtpAuthMode", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(270, 18, 140, 20)}
        Me.lblMailServerSmtpAuthUser = New Label With {.Name = "lblMailServerSmtpAuthUser", .Text = "ユーザー名", .Location = New Point(10, 48), .AutoSize = True}
        Me.txtMailServerSmtpAuthUser = New TextBox With {.Name = "txtMailServerSmtpAuthUser", .Bounds = New Rectangle(100, 45, 200, 19)}
        Me.lblMailServerSmtpAuthPassword = New Label With {.Name = "lblMailServerSmtpAuthPassword", .Text = "パスワード", .Location = New Point(10, 73), .AutoSize = True}
        Me.txtMailServerSmtpAuthPassword = New TextBox With {.Name = "txtMailServerSmtpAuthPassword", .Bounds = New Rectangle(100, 70, 200, 19), .PasswordChar = "*"c}
        Me.GroupBox8.Controls.AddRange(New Control() {Me.chkMailServerSmtpAuth, Me.lblMailServerSmtpAuthMode, Me.cboMailServerSmtpAuthMode, Me.lblMailServerSmtpAuthUser, Me.txtMailServerSmtpAuthUser, Me.lblMailServerSmtpAuthPassword, Me.txtMailServerSmtpAuthPassword})
        Me.Label30 = New Label With {.Name = "Label30", .Text = "テスト送信", .Location = New Point(8, 192), .AutoSize = True}
        Me.Label49 = New Label With {.Name = "Label49", .Text = "宛先(To)", .Location = New Point(8, 215), .AutoSize = True}
        Me.txtMailServerTestTo = New TextBox With {.Name = "txtMailServerTestTo", .Bounds = New Rectangle(110, 212, 330, 19), .Anchor = aTLR}
        Me.Label50 = New Label With {.Name = "Label50", .Text = "差出人(From)", .Location = New Point(8, 241), .AutoSize = True}
        Me.txtMailServerTestFrom = New TextBox With {.Name = "txtMailServerTestFrom", .Bounds = New Rectangle(110, 238, 330, 19), .Anchor = aTLR}
        Me.Label51 = New Label With {.Name = "Label51", .Text = "件名", .Location = New Point(8, 267), .AutoSize = True}
        Me.txtMailServerTestSubject = New TextBox With {.Name = "txtMailServerTestSubject", .Bounds = New Rectangle(110, 264, 330, 19), .Anchor = aTLR}
        Me.Label52 = New Label With {.Name = "Label52", .Text = "本文", .Location = New Point(8, 293), .AutoSize = True}
        Me.txtMailServerTestBody = New TextBox With {.Name = "txtMailServerTestBody", .Multiline = True, .ScrollBars = ScrollBars.Vertical, .Bounds = New Rectangle(110, 290, 330, 40), .Anchor = aTLR}
        Me.btnMailServerTestSend = New Button With {.Name = "btnMailServerTestSend", .Text = "テスト送信", .Bounds = New Rectangle(110, 334, 100, 25)}
        Me.PanelMailServer.Controls.AddRange(New Control() {Me.Label40, Me.txtMailServerSmtpServer, Me.Label72, Me.txtMailServerSmtpPort, Me.Label53, Me.cboMailServerSecureType, Me.chkMailServerNoCheckHost, Me.GroupBox8, Me.Label30, Me.Label49, Me.txtMailServerTestTo, Me.Label50, Me.txtMailServerTestFrom, Me.Label51, Me.txtMailServerTestSubject, Me.Label52, Me.txtMailServerTestBody, Me.btnMailServerTestSend})

        'バッチ
        Me.tabBatch = New TabControl With {.Name = "tabBatch", .Dock = DockStyle.Fill}
        Me.PanelBatch.Controls.Add(Me.tabBatch)
        Me.tabSearch = New TabPage With {.Name = "tabSearch", .Text = "フォルダ監視", .Bounds = New Rectangle(4, 22, 452, 350)}
        Me.tabSchedule = New TabPage With {.Name = "tabSchedule", .Text = "実行スケジュール", .Bounds = New Rectangle(4, 22, 452, 350)}
        Me.tabBatchMain = New TabPage With {.Name = "tabBatchMain", .Text = "ファイル処理", .Bounds = New Rectangle(4, 22, 452, 350)}
        Me.tabBatchLog = New TabPage With {.Name = "tabBatchLog", .Text = "ログ", .Bounds = New Rectangle(4, 22, 452, 350)}
        Me.tabBatch.TabPages.AddRange(New TabPage() {Me.tabSearch, Me.tabSchedule, Me.tabBatchMain, Me.tabBatchLog})

        'フォルダ監視
        Me.splitWathcFolder = New SplitContainer With {.Name = "splitWathcFolder", .Dock = DockStyle.Fill, .Orientation = Orientation.Horizontal}
        Me.tabSearch.Controls.Add(Me.splitWathcFolder)
        Me.splitWathcFolder.SplitterDistance = 170
        Me.livWatchFolder = New ListView With {.Name = "livWatchFolder", .Dock = DockStyle.Fill, .View = View.Details, .FullRowSelect = True, .HideSelection = False, .MultiSelect = False}
        Me.splitWathcFolder.Panel1.Controls.Add(Me.livWatchFolder)
        Me.Label8 = New Label With {.Name = "Label8", .Text = "監視フォルダ", .Location = New Point(6, 9), .AutoSize = True}
        Me.txtWatchFolder = New TextBox With {.Name = "txtWatchFolder", .Bounds = New Rectangle(90, 6, 270, 19), .Anchor = aTLR}
        Me.btnWatchFolderRef = New Button With {.Name = "btnWatchFolderRef", .Text = "参照...", .Bounds = New Rectangle(366, 4, 76, 25), .Anchor = aTR}
        Me.Label1 = New Label With {.Name = "Label1", .Text = "ファイル名", .Location = New Point(6, 35), .AutoSize = True}
        Me.txtWatchFolderSearchFile = New TextBox With {.Name = "txtWatchFolderSearchFile", .Bounds = New Rectangle(90, 32, 270, 19), .Anchor = aTLR}
        Me.Label2 = New Label With {.Name = "Label2", .Text = "(; 区切り)", .Location = New Point(366, 35), .AutoSize = True, .Anchor = aTR}
        Me.chkWatchUnderFolder = New CheckBox With {.Name = "chkWatchUnderFolder", .Text = "下位フォルダも検索する", .Location = New Point(90, 58), .AutoSize = True}
        Me.btnWatchFolderAdd = New Button With {.Name = "btnWatchFolderAdd", .Text = "追加", .Bounds = New Rectangle(90, 84, 76, 25)}
        Me.btnWatchFolderDel = New Button With {.Name = "btnWatchFolderDel", .Text = "削除", .Bounds = New Rectangle(172, 84, 76, 25)}
        Me.splitWathcFolder.Panel2.Controls.AddRange(New Control() {Me.Label8, Me.txtWatchFolder, Me.btnWatchFolderRef, Me.Label1, Me.txtWatchFolderSearchFile, Me.Label2, Me.chkWatchUnderFolder, Me.btnWatchFolderAdd, Me.btnWatchFolderDel})

        '実行スケジュール
        Me.rdoScheduleInterval = New RadioButton With {.Name = "rdoScheduleInterval", .Text = "一定間隔で実行", .Location = New Point(12, 10), .AutoSize = True}
        Me.rdoScheduleTime = New RadioButton With {.Name = "rdoScheduleTime", .Text = "指定時刻に実行", .Location = New Point(160, 10), .AutoSize = True}
        Me.PanelInterval = New Panel With {.Name = "PanelInterval", .Bounds = New Rectangle(0, 36, 440, 260), .Anchor = aAll}
        Me.PanelTime = New Panel With {.Name = "PanelTime", .Bounds = New Rectangle(0, 36, 440, 260), .Anchor = aAll, .Visible = False}
        Me.tabSchedule.Controls.AddRange(New Control() {Me.rdoScheduleInterval, Me.rdoScheduleTime, Me.PanelInterval, Me.PanelTime})
        Me.Label6 = New Label With {.Name = "Label6", .Text = "実行間隔", .Location = New Point(12, 10), .AutoSize = True}
        Me.txtIntervalHour = New TextBox With {.Name = "txtIntervalHour", .Bounds = New Rectangle(80, 7, 36, 19)}
        Me.Label7 = New Label With {.Name = "Label7", .Text = "時間", .Location = New Point(120, 10), .AutoSize = True}
        Me.txtIntervalMinute = New TextBox With {.Name = "txtIntervalMinute", .Bounds = New Rectangle(160, 7, 36, 19)}
        Me.Label3 = New Label With {.Name = "Label3", .Text = "分", .Location = New Point(200, 10), .AutoSize = True}
        Me.txtIntervalSecond = New TextBox With {.Name = "txtIntervalSecond", .Bounds = New Rectangle(226, 7, 36, 19)}
        Me.Label4 = New Label With {.Name = "Label4", .Text = "秒", .Location = New Point(266, 10), .AutoSize = True}
        Me.GroupBox1 = New GroupBox With {.Name = "GroupBox1", .Text = "実行しない時間帯(HH:MM)", .Bounds = New Rectangle(12, 38, 310, 206)}
        Me.PanelInterval.Controls.AddRange(New Control() {Me.Label6, Me.txtIntervalHour, Me.Label7, Me.txtIntervalMinute, Me.Label3, Me.txtIntervalSecond, Me.Label4, Me.GroupBox1})
        Me.txtOutStartTime = New TextBox With {.Name = "txtOutStartTime", .Bounds = New Rectangle(10, 22, 50, 19)}
        Me.Label5 = New Label With {.Name = "Label5", .Text = "～", .Location = New Point(64, 25), .AutoSize = True}
        Me.txtOutEndTime = New TextBox With {.Name = "txtOutEndTime", .Bounds = New Rectangle(86, 22, 50, 19)}
        Me.btnOutAdd = New Button With {.Name = "btnOutAdd", .Text = "追加", .Bounds = New Rectangle(146, 20, 70, 25)}
        Me.lstOutInterval = New ListBox With {.Name = "lstOutInterval", .Bounds = New Rectangle(10, 50, 206, 146)}
        Me.btnOutDel = New Button With {.Name = "btnOutDel", .Text = "削除", .Bounds = New Rectangle(224, 50, 70, 25)}
        Me.GroupBox1.Controls.AddRange(New Control() {Me.txtOutStartTime, Me.Label5, Me.txtOutEndTime, Me.btnOutAdd, Me.lstOutInterval, Me.btnOutDel})
        Me.Label12 = New Label With {.Name = "Label12", .Text = "実行時刻(HH:MM)", .Location = New Point(12, 10), .AutoSize = True}
        Me.txtTime = New TextBox With {.Name = "txtTime", .Bounds = New Rectangle(124, 7, 60, 19)}
        Me.btnTimeAdd = New Button With {.Name = "btnTimeAdd", .Text = "追加", .Bounds = New Rectangle(194, 5, 70, 25)}
        Me.lstTime = New ListBox With {.Name = "lstTime", .Bounds = New Rectangle(12, 36, 172, 206)}
        Me.btnTimeDel = New Button With {.Name = "btnTimeDel", .Text = "削除", .Bounds = New Rectangle(194, 36, 70, 25)}
        Me.PanelTime.Controls.AddRange(New Control() {Me.Label12, Me.txtTime, Me.btnTimeAdd, Me.lstTime, Me.btnTimeDel})

        'ファイル処理
        Me.GroupBox2 = New GroupBox With {.Name = "GroupBox2", .Text = "ファイルの並べ替え", .Bounds = New Rectangle(8, 8, 428, 96), .Anchor = aTLR}
        Me.chkLoopFileSort = New CheckBox With {.Name = "chkLoopFileSort", .Text = "並べ替えてから処理する", .Location = New Point(10, 20), .AutoSize = True}
        Me.Label9 = New Label With {.Name = "Label9", .Text = "並べ替え項目", .Location = New Point(26, 46), .AutoSize = True}
        Me.cboLoopFileSortTarget = New ComboBox With {.Name = "cboLoopFileSortTarget", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(130, 43, 160, 20)}
        Me.Label10 = New Label With {.Name = "Label10", .Text = "並び順", .Location = New Point(26, 72), .AutoSize = True}
        Me.cboLoopFileSortOrder = New ComboBox With {.Name = "cboLoopFileSortOrder", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(130, 69, 160, 20)}
        Me.GroupBox2.Controls.AddRange(New Control() {Me.chkLoopFileSort, Me.Label9, Me.cboLoopFileSortTarget, Me.Label10, Me.cboLoopFileSortOrder})
        Me.chkLoopFileErrCatch = New CheckBox With {.Name = "chkLoopFileErrCatch", .Text = "エラーが発生したら残りのファイルを処理しない", .Location = New Point(12, 116), .AutoSize = True}
        Me.chkWriteLogNoFile = New CheckBox With {.Name = "chkWriteLogNoFile", .Text = "対象ファイルが無い時も開始・終了をログに出力する", .Location = New Point(12, 140), .AutoSize = True}
        Me.tabBatchMain.Controls.AddRange(New Control() {Me.GroupBox2, Me.chkLoopFileErrCatch, Me.chkWriteLogNoFile})

        'バッチのログ
        Me.PanelBatchLogMain = New Panel With {.Name = "PanelBatchLogMain", .Dock = DockStyle.Fill}
        Me.PanelBatchLogTop = New Panel With {.Name = "PanelBatchLogTop", .Dock = DockStyle.Top, .Height = 36}
        Me.tabBatchLog.Controls.AddRange(New Control() {Me.PanelBatchLogMain, Me.PanelBatchLogTop})
        Me.Label15 = New Label With {.Name = "Label15", .Text = "ログ出力", .Location = New Point(12, 11), .AutoSize = True}
        Me.cboBatchLog = New ComboBox With {.Name = "cboBatchLog", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(90, 8, 200, 20)}
        Me.PanelBatchLogTop.Controls.AddRange(New Control() {Me.Label15, Me.cboBatchLog})
        Me.rdoBatchLogAppend = New RadioButton With {.Name = "rdoBatchLogAppend", .Text = "追記", .Location = New Point(12, 4), .AutoSize = True}
        Me.lblBatchLogAppendType = New Label With {.Name = "lblBatchLogAppendType", .Text = "ファイルの単位", .Location = New Point(130, 6), .AutoSize = True}
        Me.cboBatchLogAppendType = New ComboBox With {.Name = "cboBatchLogAppendType", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(230, 3, 100, 20)}
        Me.rdoBatchLogCyclic = New RadioButton With {.Name = "rdoBatchLogCyclic", .Text = "サイクリック", .Location = New Point(12, 32), .AutoSize = True}
        Me.lblBatchLogCyclicMax = New Label With {.Name = "lblBatchLogCyclicMax", .Text = "最大", .Location = New Point(130, 34), .AutoSize = True}
        Me.txtBatchLogCyclicMax = New TextBox With {.Name = "txtBatchLogCyclicMax", .Bounds = New Rectangle(230, 31, 60, 19)}
        Me.lblBatchLogCyclicMax2 = New Label With {.Name = "lblBatchLogCyclicMax2", .Text = "行", .Location = New Point(296, 34), .AutoSize = True}
        Me.Label23 = New Label With {.Name = "Label23", .Text = "ログファイル", .Location = New Point(12, 66), .AutoSize = True}
        Me.txtBatchLogFile = New TextBox With {.Name = "txtBatchLogFile", .Bounds = New Rectangle(12, 84, 340, 19), .Anchor = aTLR}
        Me.btnBatchRefLogFile = New Button With {.Name = "btnBatchRefLogFile", .Text = "参照...", .Bounds = New Rectangle(360, 82, 76, 25), .Anchor = aTR}
        Me.Label22 = New Label With {.Name = "Label22", .Text = "エラーログファイル", .Location = New Point(12, 116), .AutoSize = True}
        Me.txtBatchErrLogFile = New TextBox With {.Name = "txtBatchErrLogFile", .Bounds = New Rectangle(12, 134, 340, 19), .Anchor = aTLR}
        Me.btnBatchRefErrLogFile = New Button With {.Name = "btnBatchRefErrLogFile", .Text = "参照...", .Bounds = New Rectangle(360, 132, 76, 25), .Anchor = aTR}
        Me.PanelBatchLogMain.Controls.AddRange(New Control() {Me.rdoBatchLogAppend, Me.lblBatchLogAppendType, Me.cboBatchLogAppendType, Me.rdoBatchLogCyclic, Me.lblBatchLogCyclicMax, Me.txtBatchLogCyclicMax, Me.lblBatchLogCyclicMax2, Me.Label23, Me.txtBatchLogFile, Me.btnBatchRefLogFile, Me.Label22, Me.txtBatchErrLogFile, Me.btnBatchRefErrLogFile})

        'ファイル移動・コピー
        Me.lblMoveCopyTitle = New Label With {.Name = "lblMoveCopyTitle", .Text = "ファイル移動", .Location = New Point(8, 8), .AutoSize = True}
        Me.lblMoveCopyFolderTo = New Label With {.Name = "lblMoveCopyFolderTo", .Text = "移動先フォルダ", .Location = New Point(8, 34), .AutoSize = True}
        Me.txtMoveCopyFolderTo = New TextBox With {.Name = "txtMoveCopyFolderTo", .Bounds = New Rectangle(8, 52, 360, 19), .Anchor = aTLR}
        Me.btnMoveCopyRefFolderTo = New Button With {.Name = "btnMoveCopyRefFolderTo", .Text = "参照...", .Bounds = New Rectangle(374, 50, 76, 25), .Anchor = aTR}
        Me.GroupBox12 = New GroupBox With {.Name = "GroupBox12", .Text = "ファイル名", .Bounds = New Rectangle(8, 82, 442, 74), .Anchor = aTLR}
        Me.chkMoveCopyRename = New CheckBox With {.Name = "chkMoveCopyRename", .Text = "ファイル名を変更する", .Location = New Point(10, 20), .AutoSize = True}
        Me.Label135 = New Label With {.Name = "Label135", .Text = "新しい名前", .Location = New Point(26, 46), .AutoSize = True}
        Me.txtMoveCopyRename = New TextBox With {.Name = "txtMoveCopyRename", .Bounds = New Rectangle(110, 43, 320, 19), .Anchor = aTLR}
        Me.GroupBox12.Controls.AddRange(New Control() {Me.chkMoveCopyRename, Me.Label135, Me.txtMoveCopyRename})
        Me.lblMoveCopyOverlap = New Label With {.Name = "lblMoveCopyOverlap", .Text = "移動先に同名のファイルがある場合", .Location = New Point(8, 166), .AutoSize = True}
        Me.cboMoveCopyOverlap = New ComboBox With {.Name = "cboMoveCopyOverlap", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(8, 184, 260, 20)}
        Me.PanelMoveCopy.Controls.AddRange(New Control() {Me.lblMoveCopyTitle, Me.lblMoveCopyFolderTo, Me.txtMoveCopyFolderTo, Me.btnMoveCopyRefFolderTo, Me.GroupBox12, Me.lblMoveCopyOverlap, Me.cboMoveCopyOverlap})

        'DocuWorks文書変換
        Me.Label34 = New Label With {.Name = "Label34", .Text = "DocuWorks文書変換", .Location = New Point(8, 8), .AutoSize = True}
        Me.Label33 = New Label With {.Name = "Label33", .Text = "出力先フォルダ", .Location = New Point(8, 30), .AutoSize = True}
        Me.txtConvertXdwToFolder = New TextBox With {.Name = "txtConvertXdwToFolder", .Bounds = New Rectangle(8, 48, 360, 19), .Anchor = aTLR}
        Me.btnConvertXdwRefToFolder = New Button With {.Name = "btnConvertXdwRefToFolder", .Text = "参照...", .Bounds = New Rectangle(374, 46, 76, 25), .Anchor = aTR}
        Me.GroupBox3 = New GroupBox With {.Name = "GroupBox3", .Text = "ファイル名", .Bounds = New Rectangle(8, 74, 442, 70), .Anchor = aTLR}
        Me.chkConvertXdwRename = New CheckBox With {.Name = "chkConvertXdwRename", .Text = "ファイル名を変更する", .Location = New Point(10, 18), .AutoSize = True}
        Me.Label28 = New Label With {.Name = "Label28", .Text = "新しい名前", .Location = New Point(26, 44), .AutoSize = True}
        Me.txtConvertXdwRename = New TextBox With {.Name = "txtConvertXdwRename", .Bounds = New Rectangle(110, 41, 320, 19), .Anchor = aTLR}
        Me.GroupBox3.Controls.AddRange(New Control() {Me.chkConvertXdwRename, Me.Label28, Me.txtConvertXdwRename})
        Me.Label11 = New Label With {.Name = "Label11", .Text = "同名のファイルがある場合", .Location = New Point(8, 155), .AutoSize = True}
        Me.cboConvertXdwOverlap = New ComboBox With {.Name = "cboConvertXdwOverlap", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(170, 152, 220, 20)}
        Me.Label35 = New Label With {.Name = "Label35", .Text = "圧縮方式", .Location = New Point(8, 181), .AutoSize = True}
        Me.cboConvertXdwCompress = New ComboBox With {.Name = "cboConvertXdwCompress", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(170, 178, 220, 20)}
        Me.GroupBox9 = New GroupBox With {.Name = "GroupBox9", .Text = "用紙サイズ", .Bounds = New Rectangle(8, 204, 442, 96), .Anchor = aTLR}
        Me.cboConvertXdwSizePattern = New ComboBox With {.Name = "cboConvertXdwSizePattern", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(10, 18, 250, 20)}
        Me.lblConvertXdwSizeSelect = New Label With {.Name = "lblConvertXdwSizeSelect", .Text = "サイズ", .Location = New Point(272, 21), .AutoSize = True}
        Me.cboConvertXdwSizeSelect = New ComboBox With {.Name = "cboConvertXdwSizeSelect", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(320, 18, 100, 20)}
        Me.chkConvertXdwSizeFile = New CheckBox With {.Name = "chkConvertXdwSizeFile", .Text = "用紙サイズ定義ファイルを使う", .Location = New Point(10, 44), .AutoSize = True}
        Me.lblConvertXdwSizeFile = New Label With {.Name = "lblConvertXdwSizeFile", .Text = "ファイル", .Location = New Point(26, 70), .AutoSize = True}
        Me.txtConvertXdwSizeFile = New TextBox With {.Name = "txtConvertXdwSizeFile", .Bounds = New Rectangle(90, 67, 340, 19), .Anchor = aTLR}
        Me.GroupBox9.Controls.AddRange(New Control() {Me.cboConvertXdwSizePattern, Me.lblConvertXdwSizeSelect, Me.cboConvertXdwSizeSelect, Me.chkConvertXdwSizeFile, Me.lblConvertXdwSizeFile, Me.txtConvertXdwSizeFile})
        Me.chkConvertXdwAutoRotation = New CheckBox With {.Name = "chkConvertXdwAutoRotation", .Text = "ページの向きを自動で回転する", .Location = New Point(8, 308), .AutoSize = True}
        Me.PanelConvertXdw.Controls.AddRange(New Control() {Me.Label34, Me.Label33, Me.txtConvertXdwToFolder, Me.btnConvertXdwRefToFolder, Me.GroupBox3, Me.Label11, Me.cboConvertXdwOverlap, Me.Label35, Me.cboConvertXdwCompress, Me.GroupBox9, Me.chkConvertXdwAutoRotation})

        'メール送信
        Me.tabSendMail = New TabControl With {.Name = "tabSendMail", .Dock = DockStyle.Fill}
        Me.PanelSendMail.Controls.Add(Me.tabSendMail)
        Me.TabPage1 = New TabPage With {.Name = "TabPage1", .Text = "メール", .Bounds = New Rectangle(4, 22, 452, 350)}
        Me.TabPage2 = New TabPage With {.Name = "TabPage2", .Text = "送信単位・添付", .Bounds = New Rectangle(4, 22, 452, 350)}
        Me.tabSendMail.TabPages.AddRange(New TabPage() {Me.TabPage1, Me.TabPage2})
        Me.Label36 = New Label With {.Name = "Label36", .Text = "送信サーバー", .Location = New Point(8, 10), .AutoSize = True}
        Me.cboSendMailSmtpServer = New ComboBox With {.Name = "cboSendMailSmtpServer", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(90, 7, 200, 20)}
        Me.Label38 = New Label With {.Name = "Label38", .Text = "宛先(To)", .Location = New Point(8, 36), .AutoSize = True}
        Me.txtSendMailTo = New TextBox With {.Name = "txtSendMailTo", .Bounds = New Rectangle(90, 33, 346, 19), .Anchor = aTLR}
        Me.Label41 = New Label With {.Name = "Label41", .Text = "CC", .Location = New Point(8, 62), .AutoSize = True}
        Me.txtSendMailCc = New TextBox With {.Name = "txtSendMailCc", .Bounds = New Rectangle(90, 59, 346, 19), .Anchor = aTLR}
        Me.Label42 = New Label With {.Name = "Label42", .Text = "BCC", .Location = New Point(8, 88), .AutoSize = True}
        Me.txtSendMailBcc = New TextBox With {.Name = "txtSendMailBcc", .Bounds = New Rectangle(90, 85, 346, 19), .Anchor = aTLR}
        Me.Label29 = New Label With {.Name = "Label29", .Text = "差出人(From)", .Location = New Point(8, 114), .AutoSize = True}
        Me.txtSendMailFrom = New TextBox With {.Name = "txtSendMailFrom", .Bounds = New Rectangle(90, 111, 346, 19), .Anchor = aTLR}
        Me.Label43 = New Label With {.Name = "Label43", .Text = "件名", .Location = New Point(8, 140), .AutoSize = True}
        Me.txtSendMailSubject = New TextBox With {.Name = "txtSendMailSubject", .Bounds = New Rectangle(90, 137, 346, 19), .Anchor = aTLR}
        Me.Label45 = New Label With {.Name = "Label45", .Text = "本文", .Location = New Point(8, 166), .AutoSize = True}
        Me.txtSendMailBody = New TextBox With {.Name = "txtSendMailBody", .Multiline = True, .ScrollBars = ScrollBars.Vertical, .Bounds = New Rectangle(90, 163, 346, 140), .Anchor = aAll}
        Me.TabPage1.Controls.AddRange(New Control() {Me.Label36, Me.cboSendMailSmtpServer, Me.Label38, Me.txtSendMailTo, Me.Label41, Me.txtSendMailCc, Me.Label42, Me.txtSendMailBcc, Me.Label29, Me.txtSendMailFrom, Me.Label43, Me.txtSendMailSubject, Me.Label45, Me.txtSendMailBody})
        Me.Label46 = New Label With {.Name = "Label46", .Text = "送信単位", .Location = New Point(8, 10), .AutoSize = True}
        Me.cboSendMailTiming = New ComboBox With {.Name = "cboSendMailTiming", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(110, 7, 200, 20)}
        Me.Label47 = New Label With {.Name = "Label47", .Text = "ファイル添付", .Location = New Point(8, 36), .AutoSize = True}
        Me.cboSendMailAttachFile = New ComboBox With {.Name = "cboSendMailAttachFile", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(110, 33, 200, 20)}
        Me.Label48 = New Label With {.Name = "Label48", .Text = "添付対象", .Location = New Point(8, 62), .AutoSize = True}
        Me.cboSendMailTarget = New ComboBox With {.Name = "cboSendMailTarget", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(110, 59, 200, 20)}
        Me.Label44 = New Label With {.Name = "Label44", .Text = "変換設定", .Location = New Point(8, 88), .AutoSize = True}
        Me.cboSendMailTargetSetting = New ComboBox With {.Name = "cboSendMailTargetSetting", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(110, 85, 200, 20)}
        Me.TabPage2.Controls.AddRange(New Control() {Me.Label46, Me.cboSendMailTiming, Me.Label47, Me.cboSendMailAttachFile, Me.Label48, Me.cboSendMailTarget, Me.Label44, Me.cboSendMailTargetSetting})

        'ファイル削除
        Me.Label20 = New Label With {.Name = "Label20", .Text = "ファイル削除", .Location = New Point(8, 8), .AutoSize = True}
        Me.Label21 = New Label With {.Name = "Label21", .Text = "処理中のファイルを削除します。", .Location = New Point(8, 34), .AutoSize = True}
        Me.PanelDeleteFile.Controls.AddRange(New Control() {Me.Label20, Me.Label21})

        '条件分岐
        Me.SplitContainer2 = New SplitContainer With {.Name = "SplitContainer2", .Dock = DockStyle.Fill}
        Me.PanelIf.Controls.Add(Me.SplitContainer2)
        Me.SplitContainer2.SplitterDistance = 220
        Me.lstIfProcList = New CheckedListBox With {.Name = "lstIfProcList", .Dock = DockStyle.Fill, .CheckOnClick = True}
        Me.Label25 = New Label With {.Name = "Label25", .Text = "判定する処理", .Dock = DockStyle.Top, .Height = 20}
        Me.SplitContainer2.Panel1.Controls.AddRange(New Control() {Me.lstIfProcList, Me.Label25})
        Me.Label26 = New Label With {.Name = "Label26", .Text = "判定方法", .Location = New Point(8, 10), .AutoSize = True}
        Me.cboIfAndOr = New ComboBox With {.Name = "cboIfAndOr", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(8, 28, 200, 20)}
        Me.Label27 = New Label With {.Name = "Label27", .Text = "処理結果", .Location = New Point(8, 58), .AutoSize = True}
        Me.cboIfOkNg = New ComboBox With {.Name = "cboIfOkNg", .DropDownStyle = ComboBoxStyle.DropDownList, .Bounds = New Rectangle(8, 76, 200, 20)}
        Me.Label24 = New Label With {.Name = "Label24", .Text = "の場合に配下の処理を実行します。", .Location = New Point(8, 104), .AutoSize = True}
        Me.SplitContainer2.Panel2.Controls.AddRange(New Control() {Me.Label26, Me.cboIfAndOr, Me.Label27, Me.cboIfOkNg, Me.Label24})

        '通知
        Me.GroupBox4 = New GroupBox With {.Name = "GroupBox4", .Text = "メッセージ画面", .Bounds = New Rectangle(8, 8, 442, 104), .Anchor = aTLR}
        Me.chkNotifyWindow = New CheckBox With {.Name = "chkNotifyWindow", .Text = "メッセージ画面で通知する", .Location = New Point(10, 18), .AutoSize = True}
        Me.lblNotifyWindowMessage = New Label With {.Name = "lblNotifyWindowMessage", .Text = "メッセージ", .Location = New Point(26, 44), .AutoSize = True}
        Me.txtNotifyWindowMessage = New TextBox With {.Name = "txtNotifyWindowMessage", .Bounds = New Rectangle(100, 41, 330, 19), .Anchor = aTLR}
        Me.chkNotifyWindowDispTime = New CheckBox With {.Name = "chkNotifyWindowDispTime", .Text = "表示時間を指定する", .Location = New Point(26, 70), .AutoSize = True}
        Me.txtNotifyWindowDispTime = New TextBox With {.Name = "txtNotifyWindowDispTime", .Bounds = New Rectangle(190, 69, 40, 19)}
        Me.lblNotifyWindowDispTime = New Label With {.Name = "lblNotifyWindowDispTime", .Text = "秒間表示する", .Location = New Point(234, 72), .AutoSize = True}
        Me.GroupBox4.Controls.AddRange(New Control() {Me.chkNotifyWindow, Me.lblNotifyWindowMessage, Me.txtNotifyWindowMessage, Me.chkNotifyWindowDispTime, Me.txtNotifyWindowDispTime, Me.lblNotifyWindowDispTime})
        Me.GroupBox7 = New GroupBox With {.Name = "GroupBox7", .Text = "バルーン", .Bounds = New Rectangle(8, 118, 442, 70), .Anchor = aTLR}
        Me.chkNotifyBalloon = New CheckBox With {.Name = "chkNotifyBalloon", .Text = "バルーンで通知する", .Location = New Point(10, 18), .AutoSize = True}
        Me.lblNotifyBalloonMessage = New Label With {.Name = "lblNotifyBalloonMessage", .Text = "メッセージ", .Location = New Point(26, 44), .AutoSize = True}
        Me.txtNotifyBalloonMessage = New TextBox With {.Name = "txtNotifyBalloonMessage", .Bounds = New Rectangle(100, 41, 330, 19), .Anchor = aTLR}
        Me.GroupBox7.Controls.AddRange(New Control() {Me.chkNotifyBalloon, Me.lblNotifyBalloonMessage, Me.txtNotifyBalloonMessage})
        Me.GroupBox10 = New GroupBox With {.Name = "GroupBox10", .Text = "サウンド", .Bounds = New Rectangle(8, 194, 442, 98), .Anchor = aTLR}
        Me.chkNotifySound = New CheckBox With {.Name = "chkNotifySound", .Text = "サウンドを鳴らす", .Location = New Point(10, 18), .AutoSize = True}
        Me.txtNotifySound = New TextBox With {.Name = "txtNotifySound", .Bounds = New Rectangle(26, 42, 320, 19), .Anchor = aTLR}
        Me.btnNotifySoundRef = New Button With {.Name = "btnNotifySoundRef", .Text = "参照...", .Bounds = New Rectangle(354, 40, 76, 25), .Anchor = aTR}
        Me.chkNotifySoundAll = New CheckBox With {.Name = "chkNotifySoundAll", .Text = "メッセージ画面の表示中は鳴らさない", .Location = New Point(26, 68), .AutoSize = True}
        Me.GroupBox10.Controls.AddRange(New Control() {Me.chkNotifySound, Me.txtNotifySound, Me.btnNotifySoundRef, Me.chkNotifySoundAll})
        Me.PanelNotify.Controls.AddRange(New Control() {Me.GroupBox4, Me.GroupBox7, Me.GroupBox10})
    End Sub
End Class
