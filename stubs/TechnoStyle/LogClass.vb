' A small working stand-in for the maker's library: a log file written line by line, appended per period or kept to a line limit.
Namespace Global.TechnoStyle

    Public Class LogClass
        Public Enum eLogType
            ''' <summary>Appends to a file named after the period of eFileCycle.</summary>
            Append
            ''' <summary>Keeps only the newest MaxLine lines in its one file.</summary>
            Cyclic
        End Enum
        Public Enum eFileCycle
            Day
            Month
            Year
        End Enum

        ' Runs of several batches may write to the same file at once.
        Private Shared ReadOnly mLock As New Object
        Private ReadOnly mPath As String
        Private ReadOnly mLogType As eLogType
        Private ReadOnly mFileCycle As eFileCycle
        Private ReadOnly mEncoding As Encoding

        ''' <summary>Lines kept by a Cyclic log; 0 or less keeps all.</summary>
        Public Property MaxLine As Integer

        ''' <param name="vEncoding">the file's encoding; Nothing for UTF-8</param>
        Public Sub New(vPath As String, vLogType As eLogType, vFileCycle As eFileCycle, vEncoding As Encoding)
            mPath = vPath
            mLogType = vLogType
            mFileCycle = vFileCycle
            mEncoding = If(vEncoding, Encoding.UTF8)
        End Sub

        ''' <summary>The file written now: for Append the path with the period added, e.g. Log_20261216.txt.</summary>
        Private ReadOnly Property FilePath As String
            Get
                If mLogType = eLogType.Cyclic Then Return mPath
                Dim lPeriod As String = Now.ToString(If(mFileCycle = eFileCycle.Day, "yyyyMMdd", If(mFileCycle = eFileCycle.Month, "yyyyMM", "yyyy")))
                Return Path.Combine(Path.GetDirectoryName(Path.GetFullPath(mPath)),
                                    Path.GetFileNameWithoutExtension(mPath) & "_" & lPeriod & Path.GetExtension(mPath))
            End Get
        End Property

        ''' <summary>Writes one line: the time, the text and the sub text.</summary>
        Public Sub Write(vText As String, vSubText As String)
            Dim lLine As String = Now.ToString("yyyy/MM/dd HH:mm:ss") & vbTab & vText & vbTab & vSubText
            SyncLock mLock
                Dim lFile As String = FilePath
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(lFile)))
                If mLogType = eLogType.Cyclic AndAlso MaxLine > 0 Then
                    Dim lLines As New List(Of String)
                    If File.Exists(lFile) Then lLines.AddRange(File.ReadAllLines(lFile, mEncoding))
                    lLines.AddRange(lLine.Split({vbCrLf, vbLf}, StringSplitOptions.None))
                    File.WriteAllLines(lFile, lLines.Skip(Math.Max(0, lLines.Count - MaxLine)), mEncoding)
                Else
                    File.AppendAllText(lFile, lLine & vbCrLf, mEncoding)
                End If
            End SyncLock
        End Sub

        ''' <summary>Each line opens and closes the file, so nothing stays open to close.</summary>
        Public Sub Close()
        End Sub
    End Class
End Namespace
