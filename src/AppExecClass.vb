' Runs one configured batch. The constructor loads the batch's settings subtree from gConfig,
' builds the macro tokenizer, parser and macro object around one shared tokenizer, and registers
' log files. Exec opens the file-list database in a transaction, empties the merge temp folder,
' runs a top-level file loop, and runs scheduled mail and notify steps when files were handled.
' Its Finally block commits and disconnects. ExcProc dispatches each Node child of a settings tree
' to a step class by its Tag and records the running step in CurrentProcObject; AppDeleteFileClass
' is one such step.
Imports TechnoStyle.DocuWorks

Public Class AppExecClass
    Implements IDisposable
    Private mCancel As Boolean
    ''' <summary>
    ''' Settings subtree for this batch, taken from Home/BatchList/&lt;batch key&gt;; Exec and
    ''' LogRegist read their options from it.
    ''' </summary>
    Private mCurrent As TreeDBClass
    Private mBatchKey As String
    Private mMsg As MessageControlClass
    ''' <summary>
    ''' LogClass objects keyed by the macro-expanded log file path, so an error log and a normal log
    ''' that resolve to one path share a single object; LogClose closes each entry.
    ''' </summary>
    Private mLog As New Hashtable
    ''' <summary>
    ''' Created only inside Exec, so it is Nothing before then; GetErrorMessage, Exec's Finally
    ''' block and Dispose all check for that.
    ''' </summary>
    Private mFileList As AppFileListClass
    ''' <summary>
    ''' Holds the step object most recently started and is overwritten by each new step; during Exec
    ''' setup it holds Me.
    ''' </summary>
    Private mCurrentProcObject As Object
    ''' <summary>
    ''' One tokenizer is shared by mParse and mAppMacro; ParseMacro clears and refills it on every
    ''' call.
    ''' </summary>
    Private mSt As StringTokenizerOfeDocArrangementClass
    Private mParse As ParseOfeDocArrangementClass
    Private mAppMacro As AppMacroClass
    Private mDbFilePath As String
    Private mUserData As DataClass
    ''' <summary>
    ''' Both constructors replace this inline instance with a new one.
    ''' </summary>
    Private mDataManager As New AppDataManagerClass
    Public ReadOnly Property Msg As MessageControlClass
        Get
            Return mMsg
        End Get
    End Property
    Public Property Cancel As Boolean
        Get
            Return mCancel
        End Get
        Set(value As Boolean)
            mCancel = value
        End Set
    End Property
    Public ReadOnly Property DbFilePath As String
        Get
            Return mDbFilePath
        End Get
    End Property
    Public ReadOnly Property UserData As DataClass
        Get
            Return mUserData
        End Get
    End Property
    Public ReadOnly Property CurrentProcObject As Object
        Get
            Return mCurrentProcObject
        End Get
    End Property
    Public ReadOnly Property AppMacro As AppMacroClass
        Get
            Return mAppMacro
        End Get
    End Property
    Public ReadOnly Property DataManager As AppDataManagerClass
        Get
            Return mDataManager
        End Get
    End Property
    Public ReadOnly Property CurrentData As TreeDBClass
        Get
            Return mCurrent
        End Get
    End Property
    ''' <summary>
    ''' Order matters here: mSt must exist before mAppMacro and mParse are built, mParse takes
    ''' mAppMacro.pMacro, and LogRegist comes last because it expands log paths through ParseMacro,
    ''' which needs mSt, mParse and mMsg.
    ''' </summary>
    Public Sub New(vBatchKey As String, vMsg As MessageControlClass, vDbFile As String)
        mBatchKey = vBatchKey
        mMsg = vMsg
        mDataManager = New AppDataManagerClass()
        mDbFilePath = vDbFile
        mCurrent = gConfig.Thread("Home").Thread("BatchList").Thread(vBatchKey)
        mUserData = New DataClass
        mSt = New StringTokenizerOfeDocArrangementClass
        mAppMacro = New AppMacroClass(mSt, Me, mDataManager, mUserData, mMsg, False)
        mParse = New ParseOfeDocArrangementClass(mSt, mAppMacro.pMacro)
        LogRegist()
    End Sub
    ''' <summary>
    ''' Sets only the data manager and user data; Exec, ParseMacro and LogRegist need the fields
    ''' that the other constructor fills.
    ''' </summary>
    Public Sub New()
        mDataManager = New AppDataManagerClass()
        mUserData = New DataClass
    End Sub
    ''' <summary>
    ''' Closes every registered log; Dispose also calls this.
    ''' </summary>
    Public Sub LogClose()
        If mLog.Count > 0 Then
            For Each lLog As LogClass In mLog.Values
                lLog.Close()
            Next
        End If
    End Sub
    ''' <summary>
    ''' aFileCount only decides whether the start and end messages are written and whether to return
    ''' early; the mail and notify steps instead depend on the loop's own FileCount.
    ''' </summary>
    Public Sub Exec(aFileCount As Integer)
        Dim lStopWatch As New Stopwatch
        lStopWatch.Start()
        Dim lAppLoopFile As AppLoopFileClass
        Try
            Try
                ' With chkWriteLogNoFile checked, the start message is written even for zero
                ' files. This Return sits inside the outer Try, so the outer Finally still runs
                ' and writes the end message, while mFileList is still Nothing and the commit is
                ' skipped. Unchecked, zero files returns with no message at all.
                If mCurrent.Thread("BatchType").Thread("chkWriteLogNoFile").DataValue("Checked") = "True" Then
                    mMsg.MessageOut(mCurrent.DataValue("Text") & ":開始", "正常", "")
                    If aFileCount = 0 Then
                        Return
                    End If
                Else
                    If aFileCount = 0 Then
                        Return
                    End If
                    mMsg.MessageOut(mCurrent.DataValue("Text") & ":開始", "正常", "")
                End If
            Catch ex As Exception
                mMsg.MessageOut(GetErrorMessage(ex), "エラー画面のみ", "")
            End Try

            ' The transaction begun here is committed in the Finally block below, whether or not a
            ' step failed.
            mFileList = New AppFileListClass(mDbFilePath)
            mFileList.BeginTransaction()
            mCurrentProcObject = Me
            ' Empties .xdw files from the merge temp folder so the run starts with none there.
            AppCommonClass.DeleteFileInFolder(CreateTempFolder("marge_xdw"), "*.xdw")
            ' The top-level loop gets process level 1 and Me as both the executor and the parent.
            lAppLoopFile = New AppLoopFileClass(Me, mBatchKey, mCurrent, mDataManager, mFileList, mMsg, 1, Me)
            mCurrentProcObject = lAppLoopFile
            lAppLoopFile.Exec()
            ' Scheduled mail and notify steps run only when the loop reported at least one file.
            If lAppLoopFile.FileCount > 0 Then
                ' Scans the direct children of the batch tree; every child thread tagged
                ' SendMailScheduleType gets its own mail step, run in key order.
                For Each lKey As String In mCurrent.Keys
                    If mCurrent.DataType(lKey) = TreeDBClass.eDataType.Thread Then
                        If mCurrent.Thread(lKey).DataValue("Tag") = "SendMailScheduleType" Then
                            Dim lProc As New AppSendMailClass(Me, mBatchKey, mCurrent.Thread(lKey).Thread("SendMailScheduleType"), mDataManager, mFileList, mMsg, 1, Me)
                            mCurrentProcObject = lProc
                            lProc.Exec()
                        End If
                    End If
                Next
                ' The notify step runs after all scheduled mail steps.
                If mCurrent.Exists("Notify") Then
                    Dim lProc = New AppNotifyClass(Me, mBatchKey, mCurrent.Thread("Notify").Thread("NotifyType"), mDataManager, mFileList, mMsg, 1, Me)
                    mCurrentProcObject = lProc
                    lProc.Exec()
                End If
            End If
        Catch ex As Exception
            Try
                mMsg.MessageOut(GetErrorMessage(ex), "エラー", "")
            Catch ex2 As Exception
                mMsg.MessageOut(GetErrorMessage(ex2), "エラー画面のみ", "")
            End Try
        Finally
            Try
                lStopWatch.Stop()
                ' AfterProc runs even after a failure. ClearAll runs before Commit, so the
                ' committed state is the cleared list.
                mDataManager.AfterProc()
                If mFileList IsNot Nothing Then
                    mFileList.ClearAll()
                    mFileList.Commit()
                    mFileList.DisConnect()
                End If
                ' The elapsed time is appended in TimeSpan form, for example ":終了
                ' 処理時間:00:00:03.1234567". Unchecked with aFileCount 0, no end message is written.
                If mCurrent.Thread("BatchType").Thread("chkWriteLogNoFile").DataValue("Checked") = "True" Then
                    mMsg.MessageOut(mCurrent.DataValue("Text") & ":終了 処理時間:" & lStopWatch.Elapsed.ToString, "正常", "")
                Else
                    If aFileCount > 0 Then
                        mMsg.MessageOut(mCurrent.DataValue("Text") & ":終了 処理時間:" & lStopWatch.Elapsed.ToString, "正常", "")
                    End If
                End If
            Catch ex As Exception
                Try
                    mMsg.MessageOut(GetErrorMessage(ex), "エラー", "")
                Catch ex2 As Exception
                    mMsg.MessageOut(GetErrorMessage(ex2), "エラー画面のみ", "")
                End Try
            End Try
        End Try
    End Sub
    ''' <summary>
    ''' Shows the global message form; a failure is passed to ErrorMessage instead of being thrown.
    ''' </summary>
    Private Sub ShowMessage()
        Try
            gFormMessage.Show()
        Catch ex As Exception
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the direct children of vCurrent whose ThreadType is "Node", in key order; Tag selects
    ''' the step class, and an unlisted Tag writes only the progress messages. An AppException from
    ''' one step is reported and the next sibling still runs, and a single AppException is raised
    ''' after the loop. Any other exception type escapes immediately and skips the remaining
    ''' siblings.
    ''' </summary>
    Public Sub ExcProc(vCurrent As TreeDBClass, vProcLevel As Integer, vParent As Object)
        Dim lProcName As String = ""
        Dim lError As Boolean = False
        With vCurrent
            For Each lKey As String In .Keys
                If .DataType(lKey) = TreeDBClass.eDataType.Thread Then
                    With .Thread(lKey)
                        If .Exists("ThreadType") Then
                            If .DataValue("ThreadType") = "Node" Then
                                Try
                                    MessageOut(vCurrent, .DataValue("Text") & "処理中")
                                    lProcName = .DataValue("Text")
                                    ' A LoopFileType step receives the node itself; every other
                                    ' step receives the node's child named after its tag, for
                                    ' example node.Thread("IfType").
                                    Select Case .DataValue("Tag")
                                        Case "LoopFileType"
                                            Dim lLoop As New AppLoopFileClass(Me, mBatchKey, vCurrent.Thread(lKey), Me.mDataManager, Me.mFileList, Me.mMsg, vProcLevel, vParent)
                                            mCurrentProcObject = lLoop
                                            lLoop.Exec()
                                        Case "IfType"
                                            Dim lIf As New AppIfClass(Me, mBatchKey, vCurrent.Thread(lKey).Thread(.DataValue("Tag")), Me.mDataManager, Me.mFileList, Me.mMsg, vProcLevel, vParent)
                                            mCurrentProcObject = lIf
                                            lIf.Exec()
                                        Case "FileMoveType"
                                            Dim lFileMove As New AppFileMoveCopyClass(Me, mBatchKey, vCurrent.Thread(lKey).Thread(.DataValue("Tag")), Me.mDataManager, Me.mFileList, Me.mMsg, vProcLevel, vParent)
                                            mCurrentProcObject = lFileMove
                                            ' Move and copy share one class; Type must be set
                                            ' before Exec.
                                            lFileMove.Type = AppFileMoveCopyClass.eType.Move
                                            lFileMove.Exec()
                                        Case "FileCopyType"
                                            Dim lFileCopy As New AppFileMoveCopyClass(Me, mBatchKey, vCurrent.Thread(lKey).Thread(.DataValue("Tag")), Me.mDataManager, Me.mFileList, Me.mMsg, vProcLevel, vParent)
                                            mCurrentProcObject = lFileCopy
                                            lFileCopy.Type = AppFileMoveCopyClass.eType.Copy
                                            lFileCopy.Exec()
                                        Case "ConvertXdwType"
                                            Dim lConvertXdw As New AppConvertXdwClass(Me, mBatchKey, vCurrent.Thread(lKey).Thread(.DataValue("Tag")), Me.mDataManager, Me.mFileList, Me.mMsg, vProcLevel, vParent)
                                            mCurrentProcObject = lConvertXdw
                                            lConvertXdw.Exec()
                                        Case "DeleteFileType"
                                            Dim lFileDelete As New AppDeleteFileClass(Me, mBatchKey, vCurrent.Thread(lKey).Thread(.DataValue("Tag")), Me.mDataManager, Me.mFileList, Me.mMsg, vProcLevel, vParent)
                                            mCurrentProcObject = lFileDelete
                                            lFileDelete.Exec()
                                        Case "SendMailType"
                                            Dim lSendMail As New AppSendMailClass(Me, mBatchKey, vCurrent.Thread(lKey).Thread(.DataValue("Tag")), Me.mDataManager, Me.mFileList, Me.mMsg, vProcLevel, vParent)
                                            mCurrentProcObject = lSendMail
                                            lSendMail.Exec()
                                    End Select
                                    ' The completion message is written only when the step did not
                                    ' throw.
                                    MessageOut(vCurrent, .DataValue("Text") & "完了")
                                Catch ex As AppException
                                    ' ProcName is set to the node's Text so the error message
                                    ' names the step that failed.
                                    ex.ProcName = lProcName
                                    mMsg.MessageOut(GetErrorMessage(ex), "エラー", "")
                                    lError = True
                                End Try
                            End If
                        End If
                    End With
                End If
            Next
        End With
        If lError Then
            Throw New AppException("処理の一部でエラーが発生しました。")
        End If
    End Sub
    ''' <summary>
    ''' Writes progress only for trees that have a LoopFileType child. When the loop targets
    ''' MainFileList with File grouping, it writes one message carrying the current file name. With
    ''' any other grouping it queries FileListGroup and writes one message per file.
    ''' </summary>
    Public Sub MessageOut(vCurrent As TreeDBClass, vMessage As String)
        With vCurrent
            If .Exists("LoopFileType") Then
                With .Thread("LoopFileType")
                    If .Thread("cboLoopTarget").DataValue("SelectedValue") = "MainFileList" Then
                        If .Thread("cboLoopFileGroup").DataValue("SelectedValue") = "File" Then
                            mMsg.MessageOut(vMessage, "状態", mDataManager.GetFileNameByPathKey(vCurrent.GetPathOfKey))
                        Else
                            ' Rows are matched on this tree level and the current ProcNo of
                            ' InputFileList; both values are passed as T_STRING.
                            Dim lProcNo As Integer = mFileList.GetProcNo("InputFileList")
                            Dim lCreator As New SqlCreateClass(New SqlModuleSQLite, mFileList.SQL)
                            lCreator.AddTable("FileListGroup")
                            lCreator.PushItem("*")
                            With lCreator.Block("and", "条件", "")
                                .AddOperator("Level", "=", GetTreeLevel(vCurrent.GetPathOfKey), SqlCreateClass.enumDataType.T_STRING, "")
                                .AddOperator("ProcNo", "=", lProcNo, SqlCreateClass.enumDataType.T_STRING, "")
                                ' The WHERE clause is built from the "条件" block filled just above.
                                lCreator.Where = lCreator.Block("条件", "SqlBlockClassNullString", "").CreateWhere
                            End With
                            Dim lReader As MySQLiteDataReader = mFileList.SQL.GetReader(lCreator.CreateSelect)
                            Try
                                With lReader
                                    Do Until .Read = False
                                        ' Path and FileName are joined with a backslash, for
                                        ' example "C:\in" and "a.xdw" give "C:\in\a.xdw".
                                        Dim lFullPathFileName As String = .GetString("Path") & "\" & .GetString("FileName")
                                        mMsg.MessageOut(vMessage, "状態", lFullPathFileName)
                                    Loop
                                End With
                            Catch ex As Exception
                                Throw ex
                            Finally
                                ' The reader is closed in Finally whether the loop ends normally
                                ' or throws.
                                lReader.Close()
                            End Try
                        End If
                    End If
                End With
            End If
        End With
    End Sub
    ''' <summary>
    ''' Clears the shared tokenizer, loads the text and runs the parser from its entry point. An
    ''' AppException passes through unchanged; any other exception is wrapped with a title, and the
    ''' macro text becomes the detail.
    ''' </summary>
    Public Function ParseMacro(vText As String) As String
        Try
            mSt.Clear()
            mSt.Text = vText
            Return mParse.Entry
        Catch ex As AppException
            Throw ex
        Catch ex As Exception
            Throw New AppException(ex.Message) With {.TitleMessage = "マクロ文の解析でエラー", .DetailMessage = vText}
        End Try
    End Function

    ''' <summary>
    ''' SelectedValue "None" registers no log. "Common" uses Home/HomeType settings, and only when
    ''' txtCommonLogFile exists there. "OutLog" uses this batch's BatchType settings. In both cases
    ''' an error log is set up first, then a normal log.
    ''' </summary>
    Public Sub LogRegist()
        If mCurrent.ExistsOfPath("\BatchType\cboBatchLog\") Then
            With mCurrent.Thread("BatchType").Thread("cboBatchLog")
                If .DataValue("SelectedValue") <> "None" Then
                    Dim lDataROOT As TreeDBClass
                    If .DataValue("SelectedValue") = "Common" Then
                        If gConfig.ExistsOfPath("\Home\HomeType\txtCommonLogFile\") Then
                            lDataROOT = gConfig.Thread("Home")
                            With lDataROOT
                                Try
                                    ' A failure setting up the error log is shown on screen only;
                                    ' a failure with the normal log is first reported as an error,
                                    ' which can reach the error log if it was registered.
                                    CreateLogClass(.Thread("HomeType"), "エラー", "Common", "Err")
                                Catch ex As Exception
                                    mMsg.MessageOut(GetErrorMessage(ex), "エラー画面のみ", "")
                                End Try
                                Try
                                    CreateLogClass(.Thread("HomeType"), "正常", "Common", "")
                                Catch ex As Exception
                                    Try
                                        mMsg.MessageOut(GetErrorMessage(ex), "エラー", "")
                                    Catch ex2 As Exception
                                        mMsg.MessageOut(GetErrorMessage(ex2), "エラー画面のみ", "")
                                    End Try
                                End Try
                            End With
                        End If
                    ElseIf .DataValue("SelectedValue") = "OutLog" Then
                        With mCurrent
                            Try
                                CreateLogClass(.Thread("BatchType"), "エラー", "Batch", "Err")
                            Catch ex As Exception
                                mMsg.MessageOut(GetErrorMessage(ex), "エラー画面のみ", "")
                            End Try
                            Try
                                CreateLogClass(.Thread("BatchType"), "正常", "Batch", "")
                            Catch ex As Exception
                                Try
                                    mMsg.MessageOut(GetErrorMessage(ex), "エラー", "")
                                Catch ex2 As Exception
                                    mMsg.MessageOut(GetErrorMessage(ex2), "エラー画面のみ", "")
                                End Try
                            End Try
                        End With
                    End If
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Setting names are built from vThreadName and vError; for example "Batch" and "Err" read
    ''' txtBatchErrLogFile, rdoBatchLogAppend and cboBatchLogAppendType. The path text is
    ''' macro-expanded, and an empty result registers nothing.
    ''' </summary>
    Private Sub CreateLogClass(ByRef vData As TreeDBClass,
                               vMsgName As String,
                               vThreadName As String,
                               vError As String)
        With vData
            Dim lPath As String = ParseMacro(.Thread("txt" & vThreadName & vError & "LogFile").DataValue("Text"))
            If lPath.Length > 0 Then
                ' A path already in mLog is reused, so an error and a normal log sharing a path
                ' both register the same LogClass.
                If Not mLog.ContainsKey(lPath) Then
                    ' Append mode picks a Day, Month or Year file cycle; otherwise the log is
                    ' cyclic on a daily cycle, with MaxLine taken from the txt<name>LogCyclicMax
                    ' text.
                    If .Thread("rdo" & vThreadName & "LogAppend").DataValue("Checked") = "True" Then
                        Dim lCycleType As String = .Thread("cbo" & vThreadName & "LogAppendType").DataValue("SelectedValue")
                        Select Case lCycleType
                            Case "Day"
                                mLog.Add(lPath, New LogClass(lPath, LogClass.eLogType.Append, LogClass.eFileCycle.Day, Nothing))
                            Case "Month"
                                mLog.Add(lPath, New LogClass(lPath, LogClass.eLogType.Append, LogClass.eFileCycle.Month, Nothing))
                            Case "Year"
                                mLog.Add(lPath, New LogClass(lPath, LogClass.eLogType.Append, LogClass.eFileCycle.Year, Nothing))
                        End Select
                    Else
                        mLog.Add(lPath, New LogClass(lPath, LogClass.eLogType.Cyclic, LogClass.eFileCycle.Day, Nothing))
                        mLog(lPath).MaxLine = .Thread("txt" & vThreadName & "LogCyclicMax").DataValue("Text")
                    End If
                End If
                ' Registers the log with the message control under the message kind vMsgName and
                ' the key "Log1".
                mMsg.RegisterObject(vMsgName, "Log1", New LogClassMessage(mLog(lPath)))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Counts backslash-separated parts minus 4; for example "\A\B\C\D\" splits into 6 parts (empty
    ''' ones included), giving 2.
    ''' </summary>
    Private Function GetTreeLevel(vPath As String) As Integer
        Return vPath.Split("\").Length - 4
    End Function

    ''' <summary>
    ''' Builds the text shown for an error. SQLite errors get the file list's last SQL appended when
    ''' the file list exists. DocuWorks errors become an AppException carrying the situation text,
    ''' the API message and Class.Method as detail. An AppException uses its own CreateMessage.
    ''' </summary>
    Public Function GetErrorMessage(ex As Exception) As String
        Dim lMessage As String = ""
        If TypeOf ex Is System.Data.SQLite.SQLiteException Then
            If mFileList Is Nothing Then
                lMessage = ex.Message
            Else
                lMessage = ex.Message & Environment.NewLine & mFileList.SQL.SQL
            End If
        ElseIf TypeOf ex Is TechnoStyle.DocuWorksException Then
            Dim lEX As TechnoStyle.DocuWorksException = CType(ex, TechnoStyle.DocuWorksException)
            lMessage = (New AppException(lEX.ErrorMessageSituation) With {.DwApi = lEX.ErrorMessage, .DetailMessage = lEX.ClassName & "." & lEX.MethodName}).CreateMessage
        ElseIf TypeOf ex Is AppException Then
            lMessage = CType(ex, AppException).CreateMessage
        Else
            ' Other exceptions are treated as SQLite errors when their message contains "SQLite";
            ' the match is case-sensitive.
            If ex.Message.IndexOf("SQLite") > -1 Then
                If mFileList Is Nothing Then
                    lMessage = ex.Message
                Else
                    lMessage = ex.Message & Environment.NewLine & mFileList.SQL.SQL
                End If
            Else
                lMessage = ex.Message
            End If
        End If
        Return lMessage

    End Function

#Region "IDisposable Support"
    ''' <summary>
    ''' Guards so that repeated Dispose calls do nothing after the first.
    ''' </summary>
    Private disposedValue As Boolean ' 重複する呼び出しを検出するには
    ''' <summary>
    ''' Disconnects the file list and closes logs only when disposing is True.
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If mFileList IsNot Nothing Then
                    mFileList.DisConnect()
                End If
                LogClose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(disposing As Boolean) に記述します。
        Dispose(True)
    End Sub
#End Region

End Class

''' <summary>
''' A step that deletes the current file and records a True or False result under its step name in
''' the data manager; every failure is rethrown as an AppException.
''' </summary>
Public Class AppDeleteFileClass
    Inherits AppBaseFunctionClass
    Public Sub New(vAppExec As AppExecClass,
                   vBatchKey As String,
                   vCurrent As TreeDBClass,
                   vData As AppDataManagerClass,
                   vFileList As AppFileListClass,
                   vMsg As MessageControlClass,
                   vProcLevel As Integer,
                   vParent As Object)
        MyBase.New(vAppExec, vBatchKey, vCurrent, vData, vFileList, vMsg, vProcLevel, vParent)

    End Sub

    Public Overrides Sub Exec()
        Try
            ' The macro resolves to the full path of the current file.
            Dim lFilePath As String = ParseMacro("{%GET(FullPathFileName)}")
            FileSystemClass.DeleteFile(lFilePath, 5.0)
            mMsg.MessageOut("[" & ProcName & "] ファイル=""" & lFilePath & """", "正常", "")
            ' A True result is recorded only after both the delete and the message succeed.
            mData.AddObjectByName(ProcName, True, AppDataManagerClass.enumObjectTypeByName.ProcResult)
        Catch ex As AppException
            mData.AddObjectByName(ProcName, False, AppDataManagerClass.enumObjectTypeByName.ProcResult)
            Throw ex
        Catch ex As Exception
            mData.AddObjectByName(ProcName, False, AppDataManagerClass.enumObjectTypeByName.ProcResult)
            ' An exception that is not an AppException is wrapped with a title, while an
            ' AppException is rethrown as it is; a False result is recorded in both cases.
            Throw New AppException(ex.Message) With {.TitleMessage = "ファイル削除処理でエラー"}
        End Try
    End Sub
End Class
