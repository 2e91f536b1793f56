''' <summary>
''' Stores per-process file lists in a SQLite database whose path is given at construction, and maps
''' each process name to an integer key in ProcNo. The constructor creates the SQLiteClass
''' connection and any missing tables, so the other methods assume the schema exists. GetProcNo
''' resolves or registers a name, and the add and remove methods turn names into keys through it or
''' through GetProcNoSub before touching FileList. Every query is built with a fresh SqlCreateClass
''' and run on the shared mSQL connection. BeginTransaction and Commit bracket batches, and readers
''' returned by GetCurrentLoopFileListReader stay open for the caller.
''' </summary>
Public Class AppFileListClass
    Const TABLE_FILE_LIST As String = "FileList"
    Const TABLE_FILE_LIST_AFTER_EDIT As String = "FileListAfterEdit"
    Const TABLE_FILE_LIST_GROUP As String = "FileListGroup"
    Const TABLE_PROC_NO As String = "ProcNo"
    ''' <summary>
    ''' Shared connection used by every method; replacing it through SQL makes all later calls use
    ''' the new one.
    ''' </summary>
    Private WithEvents mSQL As SQLiteClass
    Private mDbFilePath As String
    Public Sub New(vDbFilePath As String)
        mDbFilePath = vDbFilePath
        CreateDatabase()
    End Sub
    Public Property SQL As SQLiteClass
        Get
            Return mSQL
        End Get
        Set
            mSQL = Value
        End Set
    End Property
    ''' <summary>
    ''' Creates each table only when it is absent, so reopening an existing file keeps its rows.
    ''' ProcName is UNIQUE, so a name maps to at most one number. FileList allows one row per
    ''' process, path and file name, and the two level tables add Level to that key, so inserting
    ''' the same combination twice fails on the primary key.
    ''' </summary>
    Private Sub CreateDatabase()
        mSQL = New SQLiteClass(mDbFilePath, 3)
        If mSQL.ExistsTable(TABLE_PROC_NO) = False Then
            mSQL.ExecuteNonQuery("create table ProcNo (ProcNo integer primary key AUTOINCREMENT, ProcName TEXT NOT NULL UNIQUE)")
            mSQL.ExecuteNonQuery("create index ProcNoIdx on ProcNo(ProcNo)")
        End If

        If mSQL.ExistsTable(TABLE_FILE_LIST) = False Then
            mSQL.ExecuteNonQuery("create table FileList (ProcNo integer,Path , FileName, No integer, primary key (ProcNo, Path, FileName))")
        End If
        If mSQL.ExistsTable(TABLE_FILE_LIST_AFTER_EDIT) = False Then
            mSQL.ExecuteNonQuery("create table FileListAfterEdit (Level, ProcNo integer, Path , FileName, No integer, Group1, Group2, primary key (Level, ProcNo, Path , FileName))")
            mSQL.ExecuteNonQuery("create index FileListAfterEditNo on FileListAfterEdit(No)")
            mSQL.ExecuteNonQuery("create index FileListAfterEditGroup1Index on FileListAfterEdit(Group1)")
            mSQL.ExecuteNonQuery("create index FileListAfterEditGroup2Index on FileListAfterEdit(Group2)")
        End If

        If mSQL.ExistsTable(TABLE_FILE_LIST_GROUP) = False Then
            mSQL.ExecuteNonQuery("create table FileListGroup (Level, ProcNo integer, Path , FileName, No integer, Group1, Group2, primary key (Level, ProcNo, Path , FileName))")
            mSQL.ExecuteNonQuery("create index FileListGroupNo on FileListGroup(No)")
            mSQL.ExecuteNonQuery("create index FileListGroupGroup1Index on FileListGroup(Group1)")
            mSQL.ExecuteNonQuery("create index FileListGroupGroup2Index on FileListGroup(Group2)")
        End If
    End Sub
    Public Sub DisConnect()
        mSQL.Disconnect()
    End Sub
    Public Sub BeginTransaction()
        mSQL.BeginTransaction()
    End Sub
    Public Sub Commit()
        mSQL.Commit()
    End Sub

    ''' <summary>
    ''' Builds a delete with no condition for each table. Because ProcNo uses AUTOINCREMENT, SQLite
    ''' does not reuse numbers already handed out, so names registered after clearing get new,
    ''' higher numbers.
    ''' </summary>
    Public Sub ClearAll()
        With New SqlCreateClass(New SqlModuleSQLite, mSQL)
            .AddTable(TABLE_FILE_LIST)
            mSQL.ExecuteNonQuery(.CreateDelete)
        End With
        With New SqlCreateClass(New SqlModuleSQLite, mSQL)
            .AddTable(TABLE_FILE_LIST_AFTER_EDIT)
            mSQL.ExecuteNonQuery(.CreateDelete)
        End With
        With New SqlCreateClass(New SqlModuleSQLite, mSQL)
            .AddTable(TABLE_FILE_LIST_GROUP)
            mSQL.ExecuteNonQuery(.CreateDelete)
        End With
        With New SqlCreateClass(New SqlModuleSQLite, mSQL)
            .AddTable(TABLE_PROC_NO)
            mSQL.ExecuteNonQuery(.CreateDelete)
        End With
    End Sub
    Public Sub RemoveFile(ByVal vProcName As String, ByVal vPath As String, ByVal vFile As String)
        With New SqlCreateClass(New SqlModuleSQLite, mSQL)
            ' Uses the lookup without registration, so an unknown process name gives -1, matches
            ' no rows and adds nothing to ProcNo.
            Dim lProcNo As Integer = GetProcNoSub(vProcName)
            .AddTable(TABLE_FILE_LIST)
            With .Block("and", "条件")
                .AddOperator(TABLE_PROC_NO, "=", lProcNo, SqlCreateClass.enumDataType.T_NUMERIC)
                .AddOperator("Path", "=", vPath, SqlCreateClass.enumDataType.T_STRING)
                .AddOperator("FileName", "=", vFile, SqlCreateClass.enumDataType.T_STRING)
            End With
            .Where = .Block("条件").CreateWhere
            mSQL.ExecuteNonQuery(.CreateDelete)
        End With
    End Sub
    Public Sub RemoveFileAll(ByVal vProcName As String)
        With New SqlCreateClass(New SqlModuleSQLite, mSQL)
            ' Same lookup as RemoveFile: an unknown name deletes nothing.
            Dim lProcNo As Integer = GetProcNoSub(vProcName)
            .AddTable(TABLE_FILE_LIST)
            With .Block("and", "条件")
                .AddOperator(TABLE_PROC_NO, "=", lProcNo, SqlCreateClass.enumDataType.T_NUMERIC)
            End With
            .Where = .Block("条件").CreateWhere
            mSQL.ExecuteNonQuery(.CreateDelete)
        End With
    End Sub
    Public Sub RemoveFileAfterEditAll(ByVal vProcName As String)
        With New SqlCreateClass(New SqlModuleSQLite, mSQL)
            ' Only rows for this process are removed, across every Level.
            Dim lProcNo As Integer = GetProcNoSub(vProcName)
            .AddTable(TABLE_FILE_LIST_AFTER_EDIT)
            With .Block("and", "条件")
                .AddOperator(TABLE_PROC_NO, "=", lProcNo, SqlCreateClass.enumDataType.T_NUMERIC)
            End With
            .Where = .Block("条件").CreateWhere
            mSQL.ExecuteNonQuery(.CreateDelete)
        End With
    End Sub

    ''' <summary>
    ''' Returns the number for a name, registering it first when it is missing; the second lookup
    ''' reads the key SQLite assigned. Example: the first call for a new name finds -1, inserts it
    ''' and returns the new key, say 4; later calls return 4 without inserting.
    ''' </summary>
    Public Function GetProcNo(ByVal vProcName As String) As Integer
        Dim lProcNo As Integer
        lProcNo = GetProcNoSub(vProcName)
        If lProcNo = -1 Then
            AddProcName(vProcName)
            lProcNo = GetProcNoSub(vProcName)
        End If
        Return lProcNo
    End Function
    ''' <summary>
    ''' Returns -1 when no row matches. Otherwise it returns the first row's ProcNo, which is the
    ''' only one because ProcName is unique. The reader is closed before returning.
    ''' </summary>
    Private Function GetProcNoSub(ByVal vProcName As String) As Integer
        With New SqlCreateClass(New SqlModuleSQLite, mSQL)
            Dim lProcNo As Integer = -1
            .AddTable(TABLE_PROC_NO)
            .PushItem(TABLE_PROC_NO)
            With .Block("and", "条件")
                .AddOperator("ProcName", "=", vProcName, SqlCreateClass.enumDataType.T_STRING)
            End With
            .Where = .Block("条件").CreateWhere
            With mSQL.GetReader(.CreateSelect)
                Do While .Read
                    lProcNo = .GetInt32(TABLE_PROC_NO)
                    Exit Do
                Loop
                .Close()
            End With
            Return lProcNo
        End With
    End Function
    Private Sub AddProcName(ByVal vProcName As String)
        With New SqlCreateClass(New SqlModuleSQLite, mSQL)
            .AddTable(TABLE_PROC_NO)
            .PushItemAndValue("ProcName", vProcName, SqlCreateClass.enumDataType.T_STRING)
            mSQL.ExecuteNonQuery(.CreateInsert)
        End With
    End Sub
    ''' <summary>
    ''' When aCheck is given it runs first, and a False result skips both the registration of the
    ''' process name and the insert; Nothing means always insert.
    ''' </summary>
    Public Sub AddFileList(ByVal vProcName As String, ByVal vPath As String, ByVal vFileName As String, ByVal vNo As String, Optional ByVal aCheck As Func(Of Boolean) = Nothing)
        If aCheck Is Nothing OrElse aCheck.Invoke Then
            Dim lProcNo As Integer = GetProcNo(vProcName)
            With mSQL
                Dim lSqlCreate As New SqlCreateClass(New SqlModuleSQLite, mSQL)
                lSqlCreate.AddTable(TABLE_FILE_LIST)
                lSqlCreate.PushItemAndValue(TABLE_PROC_NO, lProcNo, SqlCreateClass.enumDataType.T_STRING)
                lSqlCreate.PushItemAndValue("Path", vPath, SqlCreateClass.enumDataType.T_STRING)
                lSqlCreate.PushItemAndValue("FileName", vFileName, SqlCreateClass.enumDataType.T_STRING)
                lSqlCreate.PushItemAndValue("No", vNo, SqlCreateClass.enumDataType.T_STRING)
                .ExecuteNonQuery(lSqlCreate.CreateInsert)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Returns the rows of FileListGroup for one level, ordered by No ascending; the returned
    ''' reader is left open and the caller must close it.
    ''' </summary>
    Public Function GetCurrentLoopFileListReader(ByVal vLevel As Integer) As MySQLiteDataReader
        With New SqlCreateClass(New SqlModuleSQLite, mSQL)
            .AddTable(TABLE_FILE_LIST_GROUP)
            .PushItem("*")
            With .Block("and", "条件")
                .AddOperator("Level", "=", vLevel, SqlCreateClass.enumDataType.T_STRING)
            End With
            .Where = .Block("条件").CreateWhere
            .OtherOption = "order by No asc"
            Return mSQL.GetReader(.CreateSelect)
        End With
    End Function
    ''' <summary>
    ''' Counts the same rows GetCurrentLoopFileListReader would return for that level.
    ''' </summary>
    Public Function GetFileListGroupRecordCount(ByVal vLevel As Integer) As Integer
        With New SqlCreateClass(New SqlModuleSQLite, mSQL)
            .AddTable(TABLE_FILE_LIST_GROUP)
            .PushItem("count(*)")
            With .Block("and", "条件")
                .AddOperator("Level", "=", vLevel, SqlCreateClass.enumDataType.T_STRING)
            End With
            .Where = .Block("条件").CreateWhere
            Return mSQL.GetRecordCount(.CreateSelect)
        End With
    End Function
End Class
