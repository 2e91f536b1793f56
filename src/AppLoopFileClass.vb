' Runs a nested procedure once for each file in an input list kept in SQLite. Exec first copies
' the FileList rows for its ProcNo into FileListAfterEdit under the current tree level. Each
' copied row gets a running number and, for date sorts, a sortable timestamp in Group2. Exec then
' reads those rows back in the configured order, publishes each full path to the data manager and
' calls the executor one level deeper with itself as parent. A progress bar is picked from a
' shared stack. mProcNo is only set inside Exec, so FileCount and the SQL helpers depend on Exec
' having started.
Option Explicit On

Public Class AppLoopFileClass
    Inherits AppBaseFunctionClass

    Private mFileListAfterEdit As DataClass
    ''' <summary>
    ''' Process number of the "InputFileList" list, set at the start of Exec; every query here
    ''' filters on it, so before Exec it is Nothing.
    ''' </summary>
    Private mProcNo As String
    ''' <summary>
    ''' Set before the child procedures are started for a row, and left at the last path reached
    ''' after the loop ends.
    ''' </summary>
    Private mCurrentFilePath As String
    ''' <summary>
    ''' 1-based position of the current row; failed rows also advance it, so if the second of three
    ''' rows throws, the third still sees 3.
    ''' </summary>
    Private mLoopCount As Integer

    Private mRecordCount As Integer

    Public ReadOnly Property LoopCount As Integer
        Get
            Return mLoopCount
        End Get

    End Property
    ''' <summary>
    ''' Runs a count query on each read, using the current tree level and mProcNo, so it reflects
    ''' FileListAfterEdit as it is at that moment.
    ''' </summary>
    Public ReadOnly Property FileCount As Integer
        Get
            Return GetFileListAfterEditRecordCount(GetTreeLevel(mCurrent.GetPathOfKey))
        End Get

    End Property
    Public ReadOnly Property CurrentFilePath As String
        Get
            Return mCurrentFilePath
        End Get

    End Property

    ''' <summary>
    ''' Passes every dependency to the base class; mProcNo and the per-level file list are only
    ''' prepared later by Exec.
    ''' </summary>
    Public Sub New(ByVal vAppExec As AppExecClass, ByVal vBatchKey As String,
                   ByVal vCurrent As TreeDBClass, ByVal vData As AppDataManagerClass,
                   ByVal vFileList As AppFileListClass, ByVal vMsg As MessageControlClass,
                   ByVal vProcLevel As Integer, ByVal vParent As Object)
        MyBase.New(vAppExec, vBatchKey, vCurrent, vData, vFileList, vMsg, vProcLevel, vParent)

    End Sub

    ''' <summary>
    ''' Order matters: ProcNo must be fetched before the FileList reader and the rebuild, and the
    ''' rebuild must finish before the count and the sorted select, since both read
    ''' FileListAfterEdit.
    ''' </summary>
    Public Overrides Sub Exec()

        Dim lLoopCount As Long
        Dim lBefFileListOfReader As MySQLiteDataReader
        Dim lAftFileList As MySQLiteDataReader
        Dim lErrResume As Boolean

        Dim lErrString As String
        Dim lFilePath As String

        lLoopCount = 1

        mMsg.MessageOut("", "SBar", "")
        mProcNo = mFileList.GetProcNo("InputFileList")
        lBefFileListOfReader = Me.GetFileListReader()
        ' ExecBeforeProc closes this reader, so it is not read again after this call.
        Call ExecBeforeProc(lBefFileListOfReader)

        ' When this checkbox is ticked, the resume flag handed to LoopErrProc for each failing
        ' file is True.
        If mCurrent.Thread("BatchType").Thread("chkLoopFileErrCatch").DataValue("Checked") = "True" Then
            lErrResume = True
        Else
            lErrResume = False
        End If

        ' Each nested loop gets its own bar number: an empty stack starts at 1, and a loop started
        ' during an iteration of bar 1 pushes 2, so its progress goes to "プログレスバー2".
        If mMsg.ProgressBarStack.Count = 0 Then
            mMsg.ProgressBarStack.Push(1)
        Else
            With mMsg.ProgressBarStack
                .Push(CInt(.Peek) + 1)
            End With
        End If

        Dim lMax As Integer
        ' Same count as FileCount; taken after ExecBeforeProc so the bar maximum equals the number
        ' of rows the loop will read.
        lMax = GetFileListAfterEditRecordCount(GetTreeLevel(mCurrent.GetPathOfKey))

        With mMsg.ProgressBarStack
            mMsg.Clear("プログレスバー" & CStr(.Peek))
            mMsg.SetMax("プログレスバー" & CStr(.Peek), lMax)
        End With

        lAftFileList = mFileList.SQL.GetReader(Me.GetSelectSqlOfFileList())
        With lAftFileList
            Try
                Do While .Read
                    Try
                        ' mLoopCount is set before the cancel check, so a cancelled run reports
                        ' the position it stopped at; cancelling closes the reader and returns
                        ' without counting that row up.
                        mLoopCount = lLoopCount
                        'キャンセルチェック
                        If mAppExec.Cancel Then
                            mMsg.MessageOut("処理をキャンセルしました。", "SBar", "")
                            mMsg.MessageOut("ユーザーによりキャンセルされました。", "エラー", "")
                            lAftFileList.Close()
                            Return
                        End If

                        lFilePath = IO.Path.Combine(
                            lAftFileList.GetString("Path"),
                            lAftFileList.GetString("FileName"))

                        ' The path is registered both under this node's path key and under the
                        ' name "Main検索", so it can be looked up by either key.
                        mData.AddDataByPathKey(mCurrent.GetPathOfKey, lFilePath, AppDataManagerClass.enumObjectTypeByPathKey.FileName)

                        mCurrentFilePath = lFilePath

                        mData.AddObjectByName("Main検索", lFilePath, AppDataManagerClass.enumObjectTypeByName.FullPathFiles)

                        mMsg.MessageOut(lFilePath & "を処理します。", "正常", "")

                        ' Runs the child procedures of this node one level deeper, passing Me as
                        ' their parent.
                        mAppExec.ExcProc(mCurrent, mProcLevel + 1, Me)

                        With mMsg.ProgressBarStack
                            mMsg.CountUp("プログレスバー" & CStr(.Peek), 1)
                        End With
                        lLoopCount += 1
                        gFormMain.ChangeNotifyIconCall(FormMain.enumStatusIconType.ok)

                    Catch ex As Exception
                        '------------------------------------------------------------------------
                        '②エラーログ出力
                        '------------------------------------------------------------------------
                        lErrString = "txtLoopFileErrorProc"
                        ' A failure in one file goes to LoopErrProc with the resume flag; the bar
                        ' still counts up and the position still advances, so progress matches the
                        ' rows read.
                        Call LoopErrProc("LoopFileType", lErrString, "ファイルの繰り返しのエラー処理でエラー", lErrResume, ex)
                        With mMsg.ProgressBarStack
                            mMsg.CountUp("プログレスバー" & CStr(.Peek), 1)
                        End With

                        gFormMain.ChangeNotifyIconCall(FormMain.enumStatusIconType.ng)
                        lLoopCount += 1
                    End Try

                Loop
            Finally
                ' Finally closes the reader and gives the progress bar number back even when a
                ' cancel or an exception leaves the loop.
                .Close()
                If mMsg.ProgressBarStack.Count > 0 Then
                    mMsg.ProgressBarStack.Pop()
                End If
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Counts FileListAfterEdit rows for the given level and mProcNo; Level is compared as text and
    ''' ProcNo as a number. With 12 rows stored for level 2, passing 2 returns 12.
    ''' </summary>
    Private Function GetFileListAfterEditRecordCount(ByVal vLevel As Integer) As Integer

        Dim lSql As New SqlCreateClass(New SqlModuleSQLite, mFileList.SQL)
        Dim lWhere As SqlBlockClass

        lSql.AddTable("FileListAfterEdit")
        lSql.PushItem("count(*)")

        With lSql
            lWhere = .Block("and", "条件", "")
            lWhere.AddOperator("Level", "=", vLevel, SqlCreateClass.enumDataType.T_STRING, "")
            lWhere.AddOperator("ProcNo", "=", mProcNo, SqlCreateClass.enumDataType.T_NUMERIC, "")
            .Where = .Block("条件", "SqlBlockClassNullString", "").CreateWhere
        End With

        Return mFileList.SQL.GetRecordCount(lSql.CreateSelect)

    End Function

    ''' <summary>
    ''' Deletes the FileListGroup rows for the current tree level and mProcNo, leaving rows of other
    ''' levels and process numbers untouched.
    ''' </summary>
    Private Sub ClearGroupFileList()
        Dim lSql As New SqlCreateClass(New SqlModuleSQLite, mFileList.SQL)
        Dim lWhere As SqlBlockClass
        lSql.AddTable("FileListGroup")

        With lSql
            lWhere = .Block("and", "条件", "")
            lWhere.AddOperator("Level", "=", GetTreeLevel(mCurrent.GetPathOfKey), SqlCreateClass.enumDataType.T_STRING, "")
            lWhere.AddOperator("ProcNo", "=", mProcNo, SqlCreateClass.enumDataType.T_NUMERIC, "")
            .Where = .Block("条件", "SqlBlockClassNullString", "").CreateWhere
        End With

        mFileList.SQL.ExecuteNonQuery(lSql.CreateDelete)

        lSql = Nothing

    End Sub
    ''' <summary>
    ''' Inserts one FileListGroup row from the reader's current Path and FileName under the current
    ''' level and mProcNo, with the given No and blank group columns; the reader is only read, not
    ''' advanced.
    ''' </summary>
    Private Sub InsertFileInGroupFileList(ByRef vReader As MySQLiteDataReader, ByVal vNo As Integer)

        Dim lSql As New SqlCreateClass(New SqlModuleSQLite, mFileList.SQL)

        lSql.AddTable("FileListGroup")

        With lSql
            .PushItemAndValue("Level", GetTreeLevel(mCurrent.GetPathOfKey), SqlCreateClass.enumDataType.T_STRING)
            .PushItemAndValue("ProcNo", mProcNo, SqlCreateClass.enumDataType.T_NUMERIC)
            .PushItemAndValue("Path", vReader.GetString("Path"), SqlCreateClass.enumDataType.T_STRING)
            .PushItemAndValue("FileName", vReader.GetString("FileName"), SqlCreateClass.enumDataType.T_STRING)
            .PushItemAndValue("No", vNo, SqlCreateClass.enumDataType.T_NUMERIC)
            .PushItemAndValue("Group1", "", SqlCreateClass.enumDataType.T_STRING)
            .PushItemAndValue("Group2", "", SqlCreateClass.enumDataType.T_STRING)
        End With

        mFileList.SQL.ExecuteNonQuery(lSql.CreateInsert)

        lSql = Nothing

    End Sub
    ''' <summary>
    ''' Rebuilds FileListAfterEdit for the current level and mProcNo from the given reader, one row
    ''' per record read, and closes the reader when done.
    ''' </summary>
    Private Sub ExecBeforeProc(ByRef vTargetReader As MySQLiteDataReader)

        Dim lRegExpGrp1 As String
        Dim lRegExpGrp2 As String
        Dim lLoopFileSortTarget As String
        Dim lBatchType As TreeDBClass
        Dim lFilePath As String

        lRegExpGrp1 = ""
        lRegExpGrp2 = ""
        lLoopFileSortTarget = ""
        lFilePath = ""

        lBatchType = mCurrent.Thread("BatchType")

        ' A sort target is read only when sorting is enabled; otherwise lLoopFileSortTarget stays
        ' empty and Group2 is left blank.
        If lBatchType.Thread("chkLoopFileSort").DataValue("Checked") = "True" Then
            lLoopFileSortTarget = lBatchType.Thread("cboLoopFileSortTarget").DataValue("SelectedValue")
        End If

        Dim lSql As New SqlCreateClass(New SqlModuleSQLite, mFileList.SQL)
        Dim lWhere As SqlBlockClass

        lSql.AddTable("FileListAfterEdit")

        With lSql
            lWhere = .Block("and", "条件", "")
            lWhere.AddOperator("Level", "=", GetTreeLevel(mCurrent.GetPathOfKey), SqlCreateClass.enumDataType.T_STRING, "")
            lWhere.AddOperator("ProcNo", "=", mProcNo, SqlCreateClass.enumDataType.T_NUMERIC, "")
            .Where = .Block("条件", "SqlBlockClassNullString", "").CreateWhere
        End With

        ' Clearing first means a repeated run for the same level and ProcNo starts from an empty
        ' set instead of appending duplicate rows.
        mFileList.SQL.ExecuteNonQuery(lSql.CreateDelete)

        Dim lNo As Integer
        lNo = 1

        With vTargetReader
            Try
                Do While .Read
                    lSql = New SqlCreateClass(New SqlModuleSQLite, mFileList.SQL)
                    With lSql
                        .AddTable("FileListAfterEdit")
                        .PushItemAndValue("Level", GetTreeLevel(mCurrent.GetPathOfKey), SqlCreateClass.enumDataType.T_STRING)
                        .PushItemAndValue("ProcNo", mProcNo, SqlCreateClass.enumDataType.T_NUMERIC)
                        .PushItemAndValue("Path", vTargetReader.GetString("Path"), SqlCreateClass.enumDataType.T_STRING)
                        .PushItemAndValue("FileName", vTargetReader.GetString("FileName"), SqlCreateClass.enumDataType.T_STRING)
                        ' No follows the reader's order: 1 for the first row read, 2 for the
                        ' second, and so on.
                        .PushItemAndValue("No", lNo, SqlCreateClass.enumDataType.T_STRING)

                        With vTargetReader
                            lFilePath = .GetString("Path") & "\" & .GetString("FileName")
                        End With

                        ' Group1 holds the regex match of the path only when a pattern is present;
                        ' both pattern variables start empty.
                        If lRegExpGrp1.Length > 0 Then
                            .PushItemAndValue("Group1", CommonLibClass.GetStringWithRegEx(lFilePath, lRegExpGrp1, Text.RegularExpressions.RegexOptions.None), SqlCreateClass.enumDataType.T_STRING)
                        Else
                            .PushItemAndValue("Group1", "", SqlCreateClass.enumDataType.T_STRING)
                        End If

                        If lRegExpGrp2.Length > 0 Then
                            .PushItemAndValue("Group2", CommonLibClass.GetStringWithRegEx(lFilePath, lRegExpGrp2, Text.RegularExpressions.RegexOptions.None), SqlCreateClass.enumDataType.T_STRING)
                        Else
                            If lLoopFileSortTarget = "UpdateDate" OrElse
                                lLoopFileSortTarget = "CreateDate" Then
                                ' For date targets the path is rebuilt with Path.Combine before
                                ' the file times are read from disk.
                                lFilePath = IO.Path.Combine(
                                    vTargetReader.GetString("Path"),
                                    vTargetReader.GetString("FileName"))
                            End If
                            If lLoopFileSortTarget = "UpdateDate" Then
                                ' The fixed-width, zero-padded format makes text order equal time
                                ' order, so GetSortOrder can sort by Group2 as a string.
                                .PushItemAndValue("Group2", Format(IO.File.GetLastWriteTime(lFilePath), "yyyy/MM/dd HH:mm:ss"), SqlCreateClass.enumDataType.T_STRING)
                            ElseIf lLoopFileSortTarget = "CreateDate" Then
                                .PushItemAndValue("Group2", Format(IO.File.GetCreationTime(lFilePath), "yyyy/MM/dd HH:mm:ss"), SqlCreateClass.enumDataType.T_STRING)
                            Else
                                .PushItemAndValue("Group2", "", SqlCreateClass.enumDataType.T_STRING)
                            End If
                        End If

                    End With

                    mFileList.SQL.ExecuteNonQuery(lSql.CreateInsert)
                    lNo += 1
                Loop
            Finally
                ' The reader is closed even when an insert or a file-time read throws.
                .Close()
            End Try
        End With

        lBatchType = Nothing
    End Sub
    ''' <summary>
    ''' Selects every FileListAfterEdit column for the current level and mProcNo, appending the
    ''' clause from GetSortOrder; with no sort configured the statement has no order by.
    ''' </summary>
    Private Function GetSelectSqlOfFileList() As String
        Dim lSql As New SqlCreateClass(New SqlModuleSQLite, mFileList.SQL)
        Dim lWhere As SqlBlockClass

        lSql.AddTable("FileListAfterEdit")
        lSql.PushItem("*")

        With lSql
            lWhere = .Block("and", "条件", "")
            lWhere.AddOperator("Level", "=", GetTreeLevel(mCurrent.GetPathOfKey), SqlCreateClass.enumDataType.T_STRING, "")
            lWhere.AddOperator("ProcNo", "=", mProcNo, SqlCreateClass.enumDataType.T_NUMERIC, "")
            .Where = .Block("条件", "SqlBlockClassNullString", "").CreateWhere
            .OtherOption = Me.GetSortOrder
        End With

        Return lSql.CreateSelect

    End Function
    ''' <summary>
    ''' Reads the raw FileList rows for mProcNo with no level filter; AllClear resets the builder
    ''' before it is filled.
    ''' </summary>
    Private Function GetFileListReader() As MySQLiteDataReader
        Dim lSql As New SqlCreateClass(New SqlModuleSQLite, mFileList.SQL)
        Dim lWhere As SqlBlockClass

        lSql.AllClear()
        lSql.AddTable("FileList")
        lSql.PushItem("*")

        With lSql
            lWhere = .Block("and", "条件", "")
            lWhere.AddOperator("ProcNo", "=", mProcNo, SqlCreateClass.enumDataType.T_NUMERIC, "")
            .Where = .Block("条件", "SqlBlockClassNullString", "").CreateWhere
        End With

        Return mFileList.SQL.GetReader(lSql.CreateSelect)

    End Function
    ''' <summary>
    ''' Reads the FileListGroup rows of the level above this one in No order; at tree level 3 it
    ''' returns the rows stored for level 2.
    ''' </summary>
    Public Function GetParentLoopFileListReader() As MySQLiteDataReader
        Dim lSql As New SqlCreateClass(New SqlModuleSQLite, mFileList.SQL)
        Dim lWhere As SqlBlockClass

        lSql.AddTable("FileListGroup")
        lSql.PushItem("*")

        With lSql
            lWhere = .Block("and", "条件", "")
            lWhere.AddOperator("Level", "=", GetTreeLevel(mCurrent.GetPathOfKey) - 1, SqlCreateClass.enumDataType.T_STRING, "")
            lWhere.AddOperator("ProcNo", "=", mProcNo, SqlCreateClass.enumDataType.T_NUMERIC, "")
            .Where = .Block("条件", "SqlBlockClassNullString", "").CreateWhere
            .OtherOption = "order by No asc"
        End With

        Return mFileList.SQL.GetReader(lSql.CreateSelect)

    End Function
    ''' <summary>
    ''' Builds the order clause from the batch settings: File sorts by FileName, FullPath by Path
    ''' then FileName, and RegExp, UpdateDate or CreateDate by Group2. Any order value other than
    ''' "Ascending" gives descending, so FullPath with Descending yields "order by Path desc,
    ''' FileName desc".
    ''' </summary>
    Private Function GetSortOrder() As String

        Dim lSort As DataClass
        Dim lSortOrderString As String
        Dim lColumnName As String
        Dim lBatchType As TreeDBClass

        lSort = New DataClass

        lBatchType = mCurrent.Thread("BatchType")

        If lBatchType.Thread("chkLoopFileSort").DataValue("Checked") = "True" Then
            lColumnName = lBatchType.Thread("cboLoopFileSortTarget").DataValue("SelectedValue")
            Select Case lColumnName
                Case "File"
                    If lBatchType.Thread("cboLoopFileSortOrder").DataValue("SelectedValue") = "Ascending" Then
                        lSort.AddData("FileName asc", "")
                    Else
                        lSort.AddData("FileName desc", "")
                    End If
                Case "FullPath"
                    If lBatchType.Thread("cboLoopFileSortOrder").DataValue("SelectedValue") = "Ascending" Then
                        lSort.AddData("Path asc, FileName asc", "")
                    Else
                        lSort.AddData("Path desc, FileName desc", "")
                    End If
                Case "RegExp", "UpdateDate", "CreateDate"
                    If lBatchType.Thread("cboLoopFileSortOrder").DataValue("SelectedValue") = "Ascending" Then
                        lSort.AddData("Group2 asc", "")
                    Else
                        lSort.AddData("Group2 desc", "")
                    End If
            End Select
        End If

        lSortOrderString = lSort.GetAllDataValue(",")

        ' An unchecked box or an unknown target leaves lSort empty, and an empty string is
        ' returned so no order clause is added.
        If lSortOrderString.Length = 0 Then
            GetSortOrder = ""
        Else
            GetSortOrder = "order by " & lSortOrderString
        End If

    End Function

End Class
