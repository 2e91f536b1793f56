Imports System.Text.RegularExpressions

''' <summary>
''' Rules of the data layer the jobs rest on: the settings tree (paths, order, rollback, copy and
''' paste text), the SQL builder, run data keys, file name rules and the password cipher.
''' </summary>
Public Class DataLayerTests
    Private Shared Function TempPath(ByVal vName As String) As String
        Return Path.Combine(Path.GetTempPath(), "DataLayerTests_" & Guid.NewGuid.ToString("N"), vName)
    End Function

    <Fact>
    Public Sub TreePathsOrderAndMissingEntries()
        Dim lFile As String = TempPath("tree.db")
        Dim lRoot As New TreeDBClass(lFile)
        Dim lBatch As TreeDBClass = lRoot.CreateThread("Home").CreateThread("BatchList").CreateThread("Batch")
        lBatch.AddData("バッチ", "Text")
        lBatch.CreateThread("BatchType").AddData("x", "y")
        lBatch.CreateThread("FileMove")
        lBatch.AddData("Node", "ThreadType")
        lBatch.AddData("バッチ2", "Text")

        Assert.Equal("\Home\BatchList\Batch", lBatch.GetPathOfKey)
        Assert.Equal("\Home\BatchList\Batch", lRoot.ThreadOfPath("\Home\BatchList\Batch\").GetPathOfKey)
        Assert.True(lRoot.ExistsOfPath("\Home\BatchList\Batch\BatchType\y"))
        Assert.False(lRoot.ExistsOfPath("\Home\Batch\"))
        Assert.Equal({"Text", "BatchType", "FileMove", "ThreadType"}, lBatch.Keys)
        Assert.Equal(TreeDBClass.eDataType.Thread, lBatch.DataType("FileMove"))
        Assert.Equal(3, lBatch("FileMove"))
        Assert.Equal("FileMove", lBatch.ThreadOfNumber(3).Name)

        lBatch.SwapData("Text", "FileMove")
        Assert.Equal({"FileMove", "BatchType", "Text", "ThreadType"}, lBatch.Keys)
        Dim lList As TreeDBClass = New TreeDBClass(lFile).Thread("Home").Thread("BatchList")
        Assert.Equal("Batch", lList.SearchEx("バッチ2", "Text").Name)
        Assert.Null(lList.SearchEx("バッチ", "Text"))

        Assert.ThrowsAny(Of Exception)(Function() lBatch.Thread("Missing"))
        Assert.ThrowsAny(Of Exception)(Function() lBatch.Thread("Text"))
        Assert.Equal("", lBatch.DataValue("Missing"))
        Assert.Equal("", lBatch.DataValue("BatchType"))
    End Sub

    <Fact>
    Public Sub TreeRollbackBringsBackTheEarlierTree()
        Dim lRoot As New TreeDBClass(TempPath("tree.db"))
        lRoot.CreateThread("Home").AddData("1", "a")
        lRoot.Sqlite.Rollback()
        lRoot.Sqlite.BeginTransaction()
        lRoot.Thread("Home").AddData("2", "a")
        lRoot.CreateThread("temp").CreateThread("x")
        lRoot.Thread("Home").Clear()
        Assert.Equal({"Home", "temp"}, lRoot.Keys)
        lRoot.Sqlite.Rollback()
        lRoot.Sqlite.Rollback()
        Assert.Equal({"Home"}, lRoot.Keys)
        Assert.Equal("1", lRoot.Thread("Home").DataValue("a"))
    End Sub

    <Fact>
    Public Sub BatchCopyPastesADeepCopyUnderAFreeKey()
        Dim lRoot As New TreeDBClass(TempPath("tree.db"))
        Dim lList As TreeDBClass = lRoot.CreateThread("Home").CreateThread("BatchList")
        lList.CreateThread("Batch1").CreateThread("BatchType").CreateThread("txt").AddData("a=b\c" & vbCrLf & "d", "Text")
        lList.CreateThread("Batch2")
        lRoot.CreateThread("temp").Clear()
        lRoot.CopyThread("\Home\BatchList\Batch1\", "\temp\Batch1\")
        Dim lSaveLoad As New DataSaveLoadForTreeDBClass
        Dim lText As String = lSaveLoad.GetSaveString(lRoot.Thread("temp"), "Tag")
        Assert.ThrowsAny(Of Exception)(Sub() lSaveLoad.InsertLoadString(lList, lText, "Other", 1))
        lSaveLoad.InsertLoadString(lList, lText, "Tag", 2)
        Assert.Equal({"Batch1", "Batch3", "Batch2"}, lList.Keys)
        Assert.Equal("a=b\c" & vbCrLf & "d", lList.ThreadOfPath("Batch3\BatchType\txt").DataValue("Text"))
    End Sub

    <Fact>
    Public Sub SqlBuilderWritesQuotedValuesThatTheDatabaseReadsBack()
        Dim lSql As New SQLiteClass(TempPath("list.db"), 3)
        lSql.ExecuteNonQuery("create table FileList (ProcNo integer, Path, FileName, No integer)")
        Dim lCreate As New SqlCreateClass(New SqlModuleSQLite, lSql)
        lCreate.AddTable("FileList")
        lCreate.PushItemAndValue("ProcNo", 5, SqlCreateClass.enumDataType.T_NUMERIC)
        lCreate.PushItemAndValue("FileName", "O'Brien.tif", SqlCreateClass.enumDataType.T_STRING)
        Assert.Equal("insert into FileList (ProcNo, FileName) values (5, 'O''Brien.tif')", lCreate.CreateInsert)
        lSql.ExecuteNonQuery(lCreate.CreateInsert)

        lCreate.AllClear()
        lCreate.AddTable("FileList")
        lCreate.PushItem("*")
        With lCreate.Block("and", "条件", "")
            .AddOperator("ProcNo", "=", 5, SqlCreateClass.enumDataType.T_STRING, "")
            .AddOperator("FileName", "=", "O'Brien.tif", SqlCreateClass.enumDataType.T_STRING, "")
        End With
        lCreate.Where = lCreate.Block("条件", "SqlBlockClassNullString", "").CreateWhere
        lCreate.OtherOption = "order by No asc"
        Assert.Equal("select * from FileList where ProcNo = '5' and FileName = 'O''Brien.tif' order by No asc", lCreate.CreateSelect)
        Dim lReader As MySQLiteDataReader = lSql.GetReader(lCreate.CreateSelect)
        Assert.True(lReader.Read)
        Assert.Equal("O'Brien.tif", lReader.GetString("FileName"))
        Assert.Equal(5, lReader.GetInt32("ProcNo"))
        lReader.Close()
        Assert.Equal("delete from FileList where ProcNo = '5' and FileName = 'O''Brien.tif'", lCreate.CreateDelete)
        lSql.Disconnect()
    End Sub

    <Fact>
    Public Sub DataClassNumbersKeylessValuesWithTheNextFreeNumber()
        Dim lData As New DataClass
        lData.AddData("FileName asc")
        lData.AddData("Path asc", "")
        lData.AddData("x", "Count")
        lData.RemoveData("1")
        lData.AddData("No desc")
        Assert.Equal({"2", "Count", "3"}, lData.Key)
        Assert.Equal("Path asc,x,No desc", lData.GetAllDataValue(","))
        Assert.Equal("No desc", lData.DataValueOfNumber(3))
        Assert.Equal("", lData.DataValueOfNumber(4))
        Assert.ThrowsAny(Of Exception)(Function() lData.Thread("2"))
    End Sub

    <Fact>
    Public Sub PaperSizeFileLoadsIntoThreads()
        Dim lFile As String = TempPath("PaperSize.ini")
        Directory.CreateDirectory(Path.GetDirectoryName(lFile))
        File.WriteAllText(lFile, "PaperSize" & vbCrLf & "A4縦" & vbCrLf & vbTab & "W=21000" & vbCrLf & vbTab & "H=29700" & vbCrLf & "A4横" & vbCrLf & vbTab & "W=29700" & vbCrLf)
        Dim lData As New DataClass
        Call New DataSaveLoadClass().Load(lData, lFile, "PaperSize")
        Assert.Equal({"A4縦", "A4横"}, lData.Key)
        Assert.Equal("29700", lData.Thread("A4縦").DataValue("H"))
    End Sub

    <Fact>
    Public Sub FileNamesAreCleanedAndNumberedWhenTaken()
        Dim lFile As String = TempPath("a.tif")
        Assert.Equal(lFile, FileSystemClass.CreateFileName(lFile))
        Directory.CreateDirectory(Path.GetDirectoryName(lFile))
        File.WriteAllText(lFile, "")
        Dim lSecond As String = FileSystemClass.CreateFileName(lFile)
        File.WriteAllText(lSecond, "")
        Assert.Equal(Path.Combine(Path.GetDirectoryName(lFile), "a(2).tif"), FileSystemClass.CreateFileName(lFile))
        FileSystemClass.MoveFile(lSecond, Path.Combine(Path.GetDirectoryName(lFile), "sub", "b.tif"), 1)
        Assert.True(File.Exists(Path.Combine(Path.GetDirectoryName(lFile), "sub", "b.tif")))
        Assert.Throws(Of IOException)(Sub() FileSystemClass.CopyFile(Path.Combine(Path.GetDirectoryName(lFile), "sub", "b.tif"), lFile, 0))

        Assert.Equal("abcdefghij", FileSystemClass.DeleteCanNotUseFileName("a\b/c:d*e?f""g<h>i|j"))
        Assert.Equal("C:\a/b\cd", FileSystemClass.DeleteCanNotUseFilePath("C:\a/b\c*?""<>|d"))
    End Sub

    <Fact>
    Public Sub PasswordCipherRoundTripsAndTextHelpers()
        Dim lCrypt As String = CryptRc4Class.CryptString("pässword", "key")
        Assert.NotEqual("pässword", lCrypt)
        Assert.Equal("pässword", CryptRc4Class.DecryptString(lCrypt, "key"))
        Assert.Equal("", CryptRc4Class.CryptString("", "key"))
        Assert.Equal("t1", CommonLibClass.GetStringWithRegEx("CREATE TABLE t1 (a)", "create\s+table\s+(.+?)\s*\(", RegexOptions.IgnoreCase))
        Assert.Equal("", CommonLibClass.GetStringWithRegEx("x", "(y)", RegexOptions.None))
    End Sub
End Class
