' A small working stand-in for the maker's library: DataSaveLoadClass and DataSaveLoadForTreeDBClass, trees as plain text.
Namespace Global.TechnoStyle
    ''' <summary>
    ''' Text form of a tree: the first line is the tag, then one line per entry, indented by one tab
    ''' per level. "key=value" is a value, a line without an unescaped = a thread whose entries follow
    ''' one level deeper. In keys and values \ = tab CR LF are written \\ \= \t \r \n.
    ''' PaperSize.ini is this form: the line PaperSize, then "A4縦" and below it "	W=21000", "	H=29700".
    ''' </summary>
    Public Class DataSaveLoadClass
        ''' <summary>Reads the file (UTF-8 or with a byte-order mark) into vData.</summary>
        Public Sub Load(ByVal vData As DataClass, ByVal vPathFileName As String, ByVal vTag As String)
            LoadLines(vData, File.ReadAllLines(vPathFileName), vTag)
        End Sub

        Friend Shared Function Escape(ByVal vText As String) As String
            Return vText.Replace("\", "\\").Replace("=", "\=").Replace(vbTab, "\t").Replace(vbCr, "\r").Replace(vbLf, "\n")
        End Function
        Friend Shared Sub LoadLines(ByVal vData As DataClass, ByVal vLines() As String, ByVal vTag As String)
            Dim lLines = vLines.Where(Function(l) l.Trim <> "").ToList
            If lLines.Count = 0 OrElse lLines(0).Trim <> vTag Then Throw New FormatException("「" & vTag & "」のデータではありません。")
            Dim lThreads As New List(Of DataClass) From {vData}
            For Each lLine As String In lLines.Skip(1)
                Dim lDepth As Integer = Math.Min(lLine.Length - lLine.TrimStart(vbTab(0)).Length, lThreads.Count - 1)
                lThreads.RemoveRange(lDepth + 1, lThreads.Count - lDepth - 1)
                Dim lKey As New StringBuilder, lValue As StringBuilder = Nothing
                Dim lText As String = lLine.TrimStart(vbTab(0))
                Dim i As Integer = 0
                Do While i < lText.Length
                    Dim c As Char = lText(i)
                    If c = "\"c AndAlso i + 1 < lText.Length Then
                        i += 1
                        c = lText(i)
                        If c = "t"c Then c = vbTab(0) Else If c = "r"c Then c = vbCr(0) Else If c = "n"c Then c = vbLf(0)
                    ElseIf c = "="c AndAlso lValue Is Nothing Then
                        lValue = New StringBuilder
                        i += 1
                        Continue Do
                    End If
                    If lValue Is Nothing Then lKey.Append(c) Else lValue.Append(c)
                    i += 1
                Loop
                If lValue Is Nothing Then
                    lThreads.Add(lThreads(lDepth).CreateThread(lKey.ToString))
                Else
                    lThreads(lDepth).AddData(lValue.ToString, lKey.ToString)
                End If
            Next
        End Sub
    End Class

    ''' <summary>Writes threads of a TreeDBClass as text and inserts them back.</summary>
    Public Class DataSaveLoadForTreeDBClass
        ''' <summary>The entries of vThread, deep, as text headed by vTag.</summary>
        Public Function GetSaveString(ByVal vThread As TreeDBClass, ByVal vTag As String) As String
            Dim lText As New StringBuilder(vTag & vbCrLf)
            WriteThread(lText, vThread, 0)
            Return lText.ToString
        End Function
        Private Sub WriteThread(ByVal vText As StringBuilder, ByVal vThread As TreeDBClass, ByVal vDepth As Integer)
            For Each lKey As String In vThread.Keys
                vText.Append(New String(vbTab(0), vDepth) & DataSaveLoadClass.Escape(lKey))
                If vThread.DataType(lKey) = TreeDBClass.eDataType.Thread Then
                    vText.Append(vbCrLf)
                    WriteThread(vText, vThread.Thread(lKey), vDepth + 1)
                Else
                    vText.Append("=" & DataSaveLoadClass.Escape(vThread.DataValue(lKey)) & vbCrLf)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Checks the tag and inserts the threads of the text into vParent from the 1-based
        ''' position on; a thread whose key a sibling already has gets the key with a free number.
        ''' </summary>
        Public Sub InsertLoadString(ByVal vParent As TreeDBClass, ByVal vText As String, ByVal vTag As String, ByVal vPosition As Integer)
            Dim lData As New DataClass
            DataSaveLoadClass.LoadLines(lData, vText.Split({vbCrLf, vbLf}, StringSplitOptions.None), vTag)
            For Each lKey As String In lData.Key
                If TypeOf lData.DataReference(lKey) Is DataClass Then
                    Dim lNewKey As String = lKey
                    If vParent.Exists(lKey) Then
                        Dim lBase As String = lKey.TrimEnd("0123456789".ToCharArray)
                        Dim lNo As Integer = 1
                        Do While vParent.Exists(lBase & lNo)
                            lNo += 1
                        Loop
                        lNewKey = lBase & lNo
                    End If
                    CopyThread(lData.Thread(lKey), vParent.InsertThread(lNewKey, vPosition))
                    vPosition += 1
                Else
                    vParent.AddData(lData.DataValue(lKey), lKey)
                End If
            Next
        End Sub
        Private Sub CopyThread(ByVal vFrom As DataClass, ByVal vTo As TreeDBClass)
            For Each lKey As String In vFrom.Key
                If TypeOf vFrom.DataReference(lKey) Is DataClass Then
                    CopyThread(vFrom.Thread(lKey), vTo.CreateThread(lKey))
                Else
                    vTo.AddData(vFrom.DataValue(lKey), lKey)
                End If
            Next
        End Sub
    End Class
End Namespace
