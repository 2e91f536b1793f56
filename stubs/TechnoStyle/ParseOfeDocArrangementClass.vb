' Small working stand-in for the maker's library: the macro parser. Entry gives the tokenizer's text
' with each {%NAME(arg,...)} replaced by what the Macro delegate returns; arguments are expanded first.

Namespace Global.TechnoStyle
    Public Class ParseOfeDocArrangementClass
        Public Delegate Function Macro(ByVal vMacroName As String, ByVal vArray As ArrayList) As String

        Private mTokenizer As StringTokenizerOfeDocArrangementClass
        Private mMacro As Macro
        Private mTokens As List(Of StringTokenizerOfeDocArrangementClass.Token)
        Private mPos As Integer

        Public Sub New(ByVal vTokenizer As StringTokenizerOfeDocArrangementClass, ByVal vMacro As Macro)
            mTokenizer = vTokenizer
            mMacro = vMacro
        End Sub

        Public Function Entry() As String
            mTokens = mTokenizer.Tokenize
            mPos = 0
            Dim vText As New StringBuilder
            Do While mPos < mTokens.Count
                vText.Append(Expand())
            Loop
            Return vText.ToString
        End Function

        ''' <summary>
        ''' The text of the token at mPos, or the result of the macro that opens there. "()" gives no
        ''' argument; anything between the brackets, even a macro giving "", gives at least one.
        ''' </summary>
        Private Function Expand() As String
            Dim vToken As StringTokenizerOfeDocArrangementClass.Token = mTokens(mPos)
            mPos += 1
            If vToken.Type <> StringTokenizerOfeDocArrangementClass.eTokenType.MacroStart Then
                Return vToken.Value
            End If

            Dim vArray As New ArrayList
            Dim vArg As New StringBuilder
            Dim vEmpty As Boolean = True
            Do
                Select Case mTokens(mPos).Type
                    Case StringTokenizerOfeDocArrangementClass.eTokenType.MacroEnd
                        mPos += 1
                        Exit Do
                    Case StringTokenizerOfeDocArrangementClass.eTokenType.Comma
                        vArray.Add(vArg.ToString)
                        vArg.Clear()
                        mPos += 1
                    Case Else
                        vArg.Append(Expand())
                End Select
                vEmpty = False
            Loop
            If Not vEmpty Then vArray.Add(vArg.ToString)
            Return mMacro(vToken.Value, vArray)
        End Function
    End Class
End Namespace
