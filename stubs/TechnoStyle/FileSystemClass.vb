' A small working stand-in for the maker's library: FileSystemClass, file operations retried while a file is locked.
Namespace Global.TechnoStyle
    Public Class FileSystemClass
        ''' <summary>Runs the action, retrying an IOException until the seconds have passed.</summary>
        Private Shared Sub Retry(ByVal vAction As Action, ByVal vSeconds As Double)
            Dim lLimit As DateTime = DateTime.Now.AddSeconds(vSeconds)
            Do
                Try
                    vAction()
                    Return
                Catch ex As IOException When DateTime.Now < lLimit
                    Threading.Thread.Sleep(200)
                End Try
            Loop
        End Sub
        Private Shared Sub PrepareTarget(ByVal vTo As String)
            If File.Exists(vTo) Then Throw New IOException("""" & vTo & """は既に存在します。")
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(vTo)))
        End Sub
        ''' <summary>Deletes the file when it exists.</summary>
        Public Shared Sub DeleteFile(ByVal vPathFileName As String, Optional ByVal vRetrySeconds As Double = 0)
            If Not File.Exists(vPathFileName) Then Return
            Retry(Sub() File.Delete(vPathFileName), vRetrySeconds)
        End Sub
        ''' <summary>Copies to a target that must not exist; its folder is created when missing.</summary>
        Public Shared Sub CopyFile(ByVal vFrom As String, ByVal vTo As String, ByVal vRetrySeconds As Double)
            PrepareTarget(vTo)
            Retry(Sub() File.Copy(vFrom, vTo), vRetrySeconds)
        End Sub
        ''' <summary>Moves to a target that must not exist; its folder is created when missing.</summary>
        Public Shared Sub MoveFile(ByVal vFrom As String, ByVal vTo As String, ByVal vRetrySeconds As Double)
            PrepareTarget(vTo)
            Retry(Sub() File.Move(vFrom, vTo), vRetrySeconds)
        End Sub
        ''' <summary>The path itself when no file has it, else name(1).ext, name(2).ext, ... the first free.</summary>
        Public Shared Function CreateFileName(ByVal vPathFileName As String) As String
            If Not File.Exists(vPathFileName) Then Return vPathFileName
            Dim lFolder As String = Path.GetDirectoryName(vPathFileName)
            Dim lName As String = Path.GetFileNameWithoutExtension(vPathFileName)
            Dim lExtension As String = Path.GetExtension(vPathFileName)
            Dim lNo As Integer = 1
            Do While File.Exists(Path.Combine(lFolder, lName & "(" & lNo & ")" & lExtension))
                lNo += 1
            Loop
            Return Path.Combine(lFolder, lName & "(" & lNo & ")" & lExtension)
        End Function
        ''' <summary>Drops \ / : * ? " &lt; &gt; | from a file name.</summary>
        Public Shared Function DeleteCanNotUseFileName(ByVal vFileName As String) As String
            Return String.Concat(vFileName.Where(Function(c) "\/:*?""<>|".IndexOf(c) < 0))
        End Function
        ''' <summary>Drops * ? " &lt; &gt; | from a path (folder separators and the drive colon stay).</summary>
        Public Shared Function DeleteCanNotUseFilePath(ByVal vPath As String) As String
            Return String.Concat(vPath.Where(Function(c) "*?""<>|".IndexOf(c) < 0))
        End Function
    End Class
End Namespace
