' A small working stand-in for the maker's library: FileStreamClass, writing and reading text files by lines.
Namespace Global.TechnoStyle
    ''' <summary>
    ''' New(path) writes that file anew (WriteLineNow, CloseWriterHandle); New() with Read gives the
    ''' lines in Data, with ReadToEnd the whole text in Data(0). Encoding is UTF-8 unless set.
    ''' </summary>
    Public Class FileStreamClass
        Private mPathFileName As String
        Private mWriter As StreamWriter
        Public Property Encoding As Encoding = New UTF8Encoding(False)
        Public ReadOnly Property Data As New List(Of String)

        Public Sub New()
        End Sub
        Public Sub New(ByVal vPathFileName As String)
            mPathFileName = vPathFileName
        End Sub
        ''' <summary>Writes one line and flushes it to the file.</summary>
        Public Sub WriteLineNow(ByVal vLine As String)
            If mWriter Is Nothing Then mWriter = New StreamWriter(mPathFileName, False, Encoding)
            mWriter.WriteLine(vLine)
            mWriter.Flush()
        End Sub
        Public Sub CloseWriterHandle()
            If mWriter IsNot Nothing Then mWriter.Close()
            mWriter = Nothing
        End Sub
        Public Sub Read(ByVal vPathFileName As String)
            Data.Clear()
            Data.AddRange(File.ReadAllLines(vPathFileName, Encoding))
        End Sub
        Public Sub ReadToEnd(ByVal vPathFileName As String)
            Data.Clear()
            Data.Add(File.ReadAllText(vPathFileName, Encoding))
        End Sub
    End Class
End Namespace
