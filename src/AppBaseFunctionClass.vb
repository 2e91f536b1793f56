''' <summary>
''' Shared base for the step objects that Exec runs. The constructor stores the execution context.
''' The helpers walk the Parent chain from the step now running up to the AppExecClass root, find
''' the enclosing AppLoopFileClass, and query the file list at that loop's depth. GetTreeLevel
''' derives depth from a node's key path. mProcName is read once from the parent node's Text, so a
''' step's name is fixed at construction.
''' </summary>
Public MustInherit Class AppBaseFunctionClass
    Protected mFilePath As String
    Protected mBatchKey As String
    Protected mMsg As MessageControlClass
    Protected mData As AppDataManagerClass
    Protected mCurrent As TreeDBClass
    Protected mAppExec As AppExecClass
    Protected mUserData As DataClass
    Protected mProcLevel As Integer
    Protected mFileList As AppFileListClass
    Protected mParent As Object
    Protected mProcName As String

    ' 処理実行
    Public MustOverride Sub Exec()

    Public Sub New(vAppExec As AppExecClass, ByVal vBatchKey As String, ByVal vCurrent As TreeDBClass, ByVal vData As AppDataManagerClass, ByVal vFileList As AppFileListClass, ByVal vMsg As MessageControlClass, ByVal vProcLevel As Integer, ByVal vParent As Object)
        mAppExec = vAppExec
        mBatchKey = vBatchKey
        mData = vData
        mFileList = vFileList
        mMsg = vMsg
        mCurrent = vCurrent
        mUserData = vAppExec.UserData
        mProcLevel = vProcLevel
        mParent = vParent
        ' mCurrent must have a parent node, and that node's Text becomes the name used in messages
        ' and stored results.
        mProcName = mCurrent.Parent.DataValue("Text")
    End Sub

    Public ReadOnly Property ProcName() As String
        Get
            Return mProcName
        End Get
    End Property


    Public ReadOnly Property Current() As TreeDBClass
        Get
            Return mCurrent
        End Get
    End Property


    Public ReadOnly Property Parent() As Object
        Get
            Return mParent
        End Get
    End Property

    Protected Function ParseMacro(ByVal vText As String) As String
        Return mAppExec.ParseMacro(vText)
    End Function

    Public Function GetCurrentLoopFileListReader() As MySQLiteDataReader

        ' Starts from the step currently running rather than from Me, and stops at the first
        ' AppLoopFileClass, which is the innermost loop; every object passed on the way must be an
        ' AppBaseFunctionClass or the DirectCast fails.
        Dim Parent As Object = mAppExec.CurrentProcObject
        Dim path As String = ""

        Do Until TypeOf (Parent) Is AppExecClass
            If TypeOf (Parent) Is AppLoopFileClass Then
                path = DirectCast(Parent, AppLoopFileClass).Current.GetPathOfKey
                Exit Do
            End If
            Parent = DirectCast(Parent, AppBaseFunctionClass).Parent
        Loop

        ' Outside any file loop the path stays empty and the caller gets Nothing instead of a
        ' reader.
        If path = "" Then
            Return Nothing
        End If
        Return mFileList.GetCurrentLoopFileListReader(GetTreeLevel(path))
    End Function


    Public Function GetCurrentFileListGroupRecordCount(Optional ByVal vLevel As Integer = 0) As Integer

        Dim Parent As Object = mAppExec.CurrentProcObject
        Dim path As String = ""

        Do Until TypeOf (Parent) Is AppExecClass
            If TypeOf (Parent) Is AppLoopFileClass Then
                path = DirectCast(Parent, AppLoopFileClass).Current.GetPathOfKey
                Exit Do
            End If
            Parent = DirectCast(Parent, AppBaseFunctionClass).Parent
        Loop

        If path = "" Then
            Return 0
        End If
        Return GetFileListGroupRecordCount(GetTreeLevel(path))
    End Function

    Public Function GetFileListGroupRecordCount(Optional ByVal vLevel As Integer = 0) As Integer

        Dim level As Integer
        If vLevel = 0 Then
            ' A level of 0 means this step's own node depth is used.
            level = GetTreeLevel(mCurrent.GetPathOfKey())
        Else
            level = vLevel
        End If

        Return mFileList.GetFileListGroupRecordCount(level)
    End Function

    Public Function GetTreeLevel(vPath As String) As Integer
        ' Counts the parts of the path and subtracts four; for example, a\b\c\d\e splits into 5
        ' parts, giving level 1.
        Return vPath.Split("\").Length - 4
    End Function

    Public Sub LoopErrProc(ByVal aProcType As String, ByVal aErrorProcTextBox As String, ByVal aErrorTitle As String, ByVal aErrCatch As Boolean, ByVal aEx As Exception)
        ' With aErrCatch set, the exception goes back to the caller; otherwise it is reported as a
        ' message and the step is marked as ended abnormally.
        If aErrCatch = True Then
            Throw aEx
        End If

        Dim msg As String = mAppExec.GetErrorMessage(aEx)
        mMsg.MessageOut(msg, "エラー")
        mAppExec.MessageOut(mCurrent, "異常終了")
    End Sub


End Class
