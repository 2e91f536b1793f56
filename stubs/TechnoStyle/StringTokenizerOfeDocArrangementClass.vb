' Small working stand-in for the maker's library: the macro tokenizer. It holds the text and the
' reserved macro names (WordData thread "予約語") and cuts the text into plain text and macro marks.

Namespace Global.TechnoStyle
    Public Class StringTokenizerOfeDocArrangementClass
        Public Enum eTokenType
            Text
            MacroStart
            Comma
            MacroEnd
        End Enum

        Public Class Token
            Public ReadOnly Type As eTokenType
            Public ReadOnly Value As String
            Public Sub New(ByVal vType As eTokenType, ByVal vValue As String)
                Type = vType
                Value = vValue
            End Sub
        End Class

        Private mWordData As New DataClass
        Private mText As String = ""

        Public Sub New()
            mWordData.CreateThread("予約語")
        End Sub

        Public ReadOnly Property WordData As DataClass
            Get
                Return mWordData
            End Get
        End Property

        Public Property Text As String
            Get
                Return mText
            End Get
            Set(value As String)
                mText = If(value, "")
            End Set
        End Property

        ''' <summary>Starts over with an empty text. The reserved names stay.</summary>
        Public Sub Clear()
            mText = ""
        End Sub

        ''' <summary>
        ''' "{%NAME(" always opens a macro and NAME must be reserved; "," and ")}" are marks only
        ''' inside a macro, elsewhere they are plain text.
        ''' </summary>
        Public Function Tokenize() As List(Of Token)
            Dim vTokens As New List(Of Token)
            Dim vBuff As New StringBuilder
            Dim vDepth As Integer = 0
            Dim i As Integer = 0
            Do While i < mText.Length
                Dim vType As eTokenType = eTokenType.Text
                Dim vValue As String = ""
                Dim vNext As Integer = i + 1
                If String.CompareOrdinal(mText, i, "{%", 0, 2) = 0 Then
                    Dim vParen As Integer = mText.IndexOf("("c, i + 2)
                    If vParen < 0 Then
                        Throw New Exception("マクロ名の後に""(""がありません。")
                    End If
                    vValue = mText.Substring(i + 2, vParen - i - 2)
                    If Not mWordData.Thread("予約語").Exists(vValue) Then
                        Throw New Exception("未定義のマクロです。マクロ名=""" & vValue & """")
                    End If
                    vType = eTokenType.MacroStart
                    vNext = vParen + 1
                    vDepth += 1
                ElseIf vDepth > 0 AndAlso mText(i) = ","c Then
                    vType = eTokenType.Comma
                ElseIf vDepth > 0 AndAlso String.CompareOrdinal(mText, i, ")}", 0, 2) = 0 Then
                    vType = eTokenType.MacroEnd
                    vNext = i + 2
                    vDepth -= 1
                End If

                If vType = eTokenType.Text Then
                    vBuff.Append(mText(i))
                Else
                    If vBuff.Length > 0 Then vTokens.Add(New Token(eTokenType.Text, vBuff.ToString))
                    vBuff.Clear()
                    vTokens.Add(New Token(vType, vValue))
                End If
                i = vNext
            Loop
            If vDepth > 0 Then
                Throw New Exception("マクロ文が閉じられていません。"")}""が足りません。")
            End If
            If vBuff.Length > 0 Then vTokens.Add(New Token(eTokenType.Text, vBuff.ToString))
            Return vTokens
        End Function
    End Class
End Namespace
