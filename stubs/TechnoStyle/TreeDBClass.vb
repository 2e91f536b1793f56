' A small working stand-in for the maker's library: TreeDBClass, a tree of named values and threads kept in an SQLite file.

Namespace Global.TechnoStyle
    ''' <summary>
    ''' A thread of the tree: it holds named values and named child threads, in order. Every entry is
    ''' one row of the table Tree (Id, Parent, Name, Value, Type, Ord); an object of this class is a
    ''' handle on one row (the root has Id 0 and no row). All objects opened on one file share its
    ''' SQLiteClass, so every read sees the changes of an open transaction.
    ''' </summary>
    Public Class TreeDBClass
        Public Enum eDataType
            None = 0
            Data = 1
            Thread = 2
        End Enum
        Private Shared sFiles As New Dictionary(Of String, SQLiteClass)(StringComparer.OrdinalIgnoreCase)
        Private mDb As SQLiteClass
        Private mId As Long
        Private mName As String
        Private mParent As TreeDBClass

        ''' <summary>Opens the tree of a file, creating file and table when missing.</summary>
        Public Sub New(ByVal vPathFileName As String)
            Dim lPath As String = Path.GetFullPath(vPathFileName)
            SyncLock sFiles
                If Not sFiles.TryGetValue(lPath, mDb) Then
                    mDb = New SQLiteClass(lPath, 3)
                    If Not mDb.ExistsTable("Tree") Then
                        mDb.ExecuteNonQuery("create table Tree (Id integer primary key autoincrement, Parent integer not null, Name text not null, Value text, Type integer not null, Ord integer not null)")
                        mDb.ExecuteNonQuery("create index TreeParentName on Tree(Parent, Name)")
                    End If
                    sFiles(lPath) = mDb
                End If
            End SyncLock
            mName = ""
        End Sub
        Private Sub New(ByVal vDb As SQLiteClass, ByVal vId As Long, ByVal vName As String, ByVal vParent As TreeDBClass)
            mDb = vDb
            mId = vId
            mName = vName
            mParent = vParent
        End Sub

        Public ReadOnly Property Sqlite As SQLiteClass
            Get
                Return mDb
            End Get
        End Property
        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property
        ''' <summary>Nothing for the root.</summary>
        Public ReadOnly Property Parent As TreeDBClass
            Get
                Return mParent
            End Get
        End Property
        ''' <summary>Number of entries, values and threads.</summary>
        Public ReadOnly Property Count As Integer
            Get
                Return mDb.GetRecordCount("select count(*) from Tree where Parent = @p0", mId)
            End Get
        End Property
        ''' <summary>1-based number of the entry among all entries, 0 when missing.</summary>
        Default Public ReadOnly Property Item(ByVal vKey As String) As Integer
            Get
                Return mDb.GetRecordCount("select count(*) from Tree where Parent = @p0 and Ord <= (select Ord from Tree where Parent = @p0 and Name = @p1)", mId, vKey)
            End Get
        End Property
        ''' <summary>Names of all entries in order.</summary>
        Public ReadOnly Property Keys As List(Of String)
            Get
                Return mDb.GetRows("select Name from Tree where Parent = @p0 order by Ord", mId).Select(Function(r) CStr(r(0))).ToList
            End Get
        End Property

        Private Function Find(ByVal vKey As String, ByRef rType As eDataType) As Long
            Dim lRows = mDb.GetRows("select Id, Type from Tree where Parent = @p0 and Name = @p1", mId, vKey)
            If lRows.Count = 0 Then
                rType = eDataType.None
                Return -1
            End If
            rType = CType(CInt(lRows(0)(1)), eDataType)
            Return CLng(lRows(0)(0))
        End Function
        Private Function Insert(ByVal vKey As String, ByVal vValue As String, ByVal vType As eDataType, ByVal vOrd As Long) As Long
            SyncLock mDb
                mDb.ExecuteNonQuery("insert into Tree (Parent, Name, Value, Type, Ord) values (@p0, @p1, @p2, @p3, @p4)", mId, vKey, vValue, CInt(vType), vOrd)
                Return CLng(mDb.GetRows("select last_insert_rowid()")(0)(0))
            End SyncLock
        End Function
        Private Function NextOrd() As Long
            Return mDb.GetRecordCount("select coalesce(max(Ord), 0) + 1 from Tree where Parent = @p0", mId)
        End Function
        Private Sub DeleteChildren(ByVal vId As Long)
            mDb.ExecuteNonQuery("with recursive d(Id) as (select Id from Tree where Parent = @p0 union all select t.Id from Tree t join d on t.Parent = d.Id) delete from Tree where Id in (select Id from d)", vId)
        End Sub

        Public Function Exists(ByVal vKey As String) As Boolean
            Return Find(vKey, Nothing) >= 0
        End Function
        Public Function DataType(ByVal vKey As String) As eDataType
            Dim lType As eDataType
            Find(vKey, lType)
            Return lType
        End Function
        ''' <summary>The child thread; throws when there is none.</summary>
        Public Function Thread(ByVal vKey As String) As TreeDBClass
            Dim lType As eDataType
            Dim lId As Long = Find(vKey, lType)
            If lType <> eDataType.Thread Then Throw New ArgumentException("スレッド「" & vKey & "」がありません。(" & GetPathOfKey() & ")")
            Return New TreeDBClass(mDb, lId, vKey, Me)
        End Function
        ''' <summary>The child thread, appended when missing.</summary>
        Public Function CreateThread(ByVal vKey As String) As TreeDBClass
            Dim lType As eDataType
            Dim lId As Long = Find(vKey, lType)
            If lType = eDataType.None Then
                lId = Insert(vKey, Nothing, eDataType.Thread, NextOrd())
            ElseIf lType = eDataType.Data Then
                mDb.ExecuteNonQuery("update Tree set Type = @p1, Value = null where Id = @p0", lId, CInt(eDataType.Thread))
            End If
            Return New TreeDBClass(mDb, lId, vKey, Me)
        End Function
        ''' <summary>A new child thread at the 1-based position (appended past the end); the key must be free.</summary>
        Public Function InsertThread(ByVal vKey As String, ByVal vPosition As Integer) As TreeDBClass
            If Exists(vKey) Then Throw New ArgumentException("「" & vKey & "」は既にあります。")
            Dim lRows = mDb.GetRows("select Ord from Tree where Parent = @p0 order by Ord limit 1 offset @p1", mId, Math.Max(vPosition - 1, 0))
            If lRows.Count = 0 Then Return CreateThread(vKey)
            mDb.ExecuteNonQuery("update Tree set Ord = Ord + 1 where Parent = @p0 and Ord >= @p1", mId, lRows(0)(0))
            Return New TreeDBClass(mDb, Insert(vKey, Nothing, eDataType.Thread, CLng(lRows(0)(0))), vKey, Me)
        End Function
        ''' <summary>Sets the value of the key, adding it at the end when missing.</summary>
        Public Sub AddData(ByVal vValue As Object, ByVal vKey As String)
            Dim lType As eDataType
            Dim lId As Long = Find(vKey, lType)
            Dim lValue As String = Convert.ToString(vValue)
            If lType = eDataType.None Then
                Insert(vKey, lValue, eDataType.Data, NextOrd())
            Else
                If lType = eDataType.Thread Then DeleteChildren(lId)
                mDb.ExecuteNonQuery("update Tree set Value = @p1, Type = @p2 where Id = @p0", lId, lValue, CInt(eDataType.Data))
            End If
        End Sub
        ''' <summary>The value of the key, "" when there is none.</summary>
        Public Function DataValue(ByVal vKey As String) As String
            Dim lRows = mDb.GetRows("select Value from Tree where Parent = @p0 and Name = @p1 and Type = @p2", mId, vKey, CInt(eDataType.Data))
            If lRows.Count = 0 OrElse IsDBNull(lRows(0)(0)) Then Return ""
            Return CStr(lRows(0)(0))
        End Function
        ''' <summary>Removes the entry and everything under it.</summary>
        Public Sub RemoveData(ByVal vKey As String)
            Dim lId As Long = Find(vKey, Nothing)
            If lId < 0 Then Return
            DeleteChildren(lId)
            mDb.ExecuteNonQuery("delete from Tree where Id = @p0", lId)
        End Sub
        ''' <summary>Removes every entry of this thread.</summary>
        Public Sub Clear()
            DeleteChildren(mId)
        End Sub
        ''' <summary>The 1-based entry among all entries, which must be a thread.</summary>
        Public Function ThreadOfNumber(ByVal vNumber As Integer) As TreeDBClass
            Dim lRows = mDb.GetRows("select Id, Name, Type from Tree where Parent = @p0 order by Ord limit 1 offset @p1", mId, vNumber - 1)
            If vNumber < 1 OrElse lRows.Count = 0 OrElse CInt(lRows(0)(2)) <> eDataType.Thread Then
                Throw New ArgumentException("スレッド(" & vNumber & "番目)がありません。(" & GetPathOfKey() & ")")
            End If
            Return New TreeDBClass(mDb, CLng(lRows(0)(0)), CStr(lRows(0)(1)), Me)
        End Function
        Private Shared Function SplitPath(ByVal vPath As String) As String()
            Return vPath.Split(New Char() {"\"c}, StringSplitOptions.RemoveEmptyEntries)
        End Function
        ''' <summary>The thread at a path below this one (\a\b, leading and trailing \ allowed); throws when missing.</summary>
        Public Function ThreadOfPath(ByVal vPath As String) As TreeDBClass
            Dim lThread As TreeDBClass = Me
            For Each lKey As String In SplitPath(vPath)
                lThread = lThread.Thread(lKey)
            Next
            Return lThread
        End Function
        ''' <summary>Whether the path below this one names a thread or, at its end, a value.</summary>
        Public Function ExistsOfPath(ByVal vPath As String) As Boolean
            Dim lKeys() As String = SplitPath(vPath)
            Dim lThread As TreeDBClass = Me
            For i As Integer = 0 To lKeys.Length - 2
                If lThread.DataType(lKeys(i)) <> eDataType.Thread Then Return False
                lThread = lThread.Thread(lKeys(i))
            Next
            Return lKeys.Length = 0 OrElse lThread.Exists(lKeys(lKeys.Length - 1))
        End Function
        ''' <summary>\Home\BatchList\Batch; "" for the root.</summary>
        Public Function GetPathOfKey() As String
            If mParent Is Nothing Then Return ""
            Return mParent.GetPathOfKey() & "\" & mName
        End Function
        ''' <summary>The first child thread whose value vField is vText, else Nothing.</summary>
        Public Function SearchEx(ByVal vText As String, ByVal vField As String) As TreeDBClass
            Dim lRows = mDb.GetRows("select c.Id, c.Name from Tree c join Tree v on v.Parent = c.Id where c.Parent = @p0 and c.Type = @p1 and v.Name = @p2 and v.Type = @p3 and v.Value = @p4 order by c.Ord limit 1",
                                    mId, CInt(eDataType.Thread), vField, CInt(eDataType.Data), vText)
            If lRows.Count = 0 Then Return Nothing
            Return New TreeDBClass(mDb, CLng(lRows(0)(0)), CStr(lRows(0)(1)), Me)
        End Function
        ''' <summary>Copies, deep, the entries of the thread at vFromPath into the thread at vToPath (made when missing).</summary>
        Public Sub CopyThread(ByVal vFromPath As String, ByVal vToPath As String)
            Dim lFrom As TreeDBClass = ThreadOfPath(vFromPath)
            Dim lTo As TreeDBClass = Me
            For Each lKey As String In SplitPath(vToPath)
                lTo = lTo.CreateThread(lKey)
            Next
            CopyEntries(lFrom, lTo)
        End Sub
        Private Shared Sub CopyEntries(ByVal vFrom As TreeDBClass, ByVal vTo As TreeDBClass)
            For Each lRow In vFrom.mDb.GetRows("select Id, Name, Value, Type from Tree where Parent = @p0 order by Ord", vFrom.mId)
                If CInt(lRow(3)) = eDataType.Thread Then
                    CopyEntries(New TreeDBClass(vFrom.mDb, CLng(lRow(0)), CStr(lRow(1)), vFrom), vTo.CreateThread(CStr(lRow(1))))
                Else
                    vTo.AddData(If(IsDBNull(lRow(2)), "", lRow(2)), CStr(lRow(1)))
                End If
            Next
        End Sub
        ''' <summary>Swaps the places of two entries.</summary>
        Public Sub SwapData(ByVal vKey1 As String, ByVal vKey2 As String)
            Dim lRow1 = mDb.GetRows("select Id, Ord from Tree where Parent = @p0 and Name = @p1", mId, vKey1)
            Dim lRow2 = mDb.GetRows("select Id, Ord from Tree where Parent = @p0 and Name = @p1", mId, vKey2)
            If lRow1.Count = 0 OrElse lRow2.Count = 0 Then Return
            mDb.ExecuteNonQuery("update Tree set Ord = @p1 where Id = @p0", lRow1(0)(0), lRow2(0)(1))
            mDb.ExecuteNonQuery("update Tree set Ord = @p1 where Id = @p0", lRow2(0)(0), lRow1(0)(1))
        End Sub
    End Class
End Namespace
