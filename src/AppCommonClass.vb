''' <summary>
''' Small file helpers shared by the steps and the batch run.
''' </summary>
Public Class AppCommonClass
    ''' <summary>
    ''' Deletes the files in vFolder matching any of the ";"-separated patterns ("*.tif;*.xdw").
    ''' Empty patterns are skipped, and a missing folder deletes nothing.
    ''' </summary>
    Public Shared Sub DeleteFileInFolder(ByVal vFolder As String, ByVal vPatterns As String)
        If Not Directory.Exists(vFolder) Then Exit Sub
        For Each lPattern As String In vPatterns.Split(";"c)
            If lPattern.Trim = "" Then Continue For
            For Each lFile As String In Directory.GetFiles(vFolder, lPattern.Trim)
                FileSystemClass.DeleteFile(lFile, 5)
            Next
        Next
    End Sub
End Class
