Imports System.Text.RegularExpressions

''' <summary>
''' The macros every text setting can use, the ones AppMacroMenuClass offers. Their names are
''' registered in the tokenizer's 予約語 so that the parser passes them to Macro; a derived class
''' registers its own names and hands every other name on to this Macro.
''' </summary>
Public Class AppBaseMacroClass

    Private Shared ReadOnly mMacroNames() As String = {"DATE", "TRIM", "LEN", "LEFT", "RIGHT", "MID", "TO_UPPER", "TO_LOWER", "REPLACE", "REGEX_REPLACE", "REGEX_CAPTURE", "FORMAT", "STRING"}

    Protected mStringTokenizer As StringTokenizerOfeDocArrangementClass
    Protected mMsg As MessageControlClass

    ''' <summary>
    ''' vServiceMode is taken for the derived classes' call; no base macro depends on it.
    ''' </summary>
    Public Sub New(ByVal vStringToken As StringTokenizerOfeDocArrangementClass, ByVal vMsg As MessageControlClass, ByVal vServiceMode As Boolean)
        Me.mStringTokenizer = vStringToken
        Me.mMsg = vMsg
        With Me.mStringTokenizer.WordData.Thread("予約語")
            For Each vName As String In mMacroNames
                .AddData("", vName)
            Next
        End With
    End Sub

    ''' <summary>
    ''' Positions are 1-based as in MID. Any error other than an AppException is raised again as
    ''' an AppException naming the macro.
    ''' </summary>
    Public Function Macro(ByVal vMacroName As String, ByVal vArray As ArrayList) As String
        Try
            Select Case vMacroName
                Case "DATE"
                    ' The option is a whole number of days added to today, negative for past days.
                    CheckCount(vMacroName, vArray, 1, 2)
                    Dim vDays As Integer = 0
                    If vArray.Count = 2 Then vDays = GetNumber(vMacroName, vArray(1), "オプション", Integer.MinValue)
                    Return Format(Now.AddDays(vDays), vArray(0).ToString)
                Case "TRIM"
                    CheckCount(vMacroName, vArray, 1, 1)
                    Return vArray(0).ToString.Trim
                Case "LEN"
                    CheckCount(vMacroName, vArray, 1, 1)
                    Return Len(vArray(0).ToString).ToString
                Case "LEFT"
                    CheckCount(vMacroName, vArray, 2, 2)
                    Return Left(vArray(0).ToString, GetNumber(vMacroName, vArray(1), "文字数", 0))
                Case "RIGHT"
                    CheckCount(vMacroName, vArray, 2, 2)
                    Return Right(vArray(0).ToString, GetNumber(vMacroName, vArray(1), "文字数", 0))
                Case "MID"
                    CheckCount(vMacroName, vArray, 3, 3)
                    Return Mid(vArray(0).ToString, GetNumber(vMacroName, vArray(1), "開始位置", 1), GetNumber(vMacroName, vArray(2), "文字数", 0))
                Case "TO_UPPER"
                    CheckCount(vMacroName, vArray, 1, 1)
                    Return vArray(0).ToString.ToUpper
                Case "TO_LOWER"
                    CheckCount(vMacroName, vArray, 1, 1)
                    Return vArray(0).ToString.ToLower
                Case "REPLACE"
                    CheckCount(vMacroName, vArray, 3, 3)
                    Return Replace(vArray(0).ToString, vArray(1).ToString, vArray(2).ToString)
                Case "REGEX_REPLACE"
                    CheckCount(vMacroName, vArray, 3, 3)
                    Return Regex.Replace(vArray(0).ToString, vArray(1).ToString, vArray(2).ToString)
                Case "REGEX_CAPTURE"
                    ' The first group of the first match, "" when nothing matches. Options as in
                    ' REGEX_MATCH: "i" ignore case, "m" multiline.
                    CheckCount(vMacroName, vArray, 2, 3)
                    Dim vRegExOptions As RegexOptions = RegexOptions.None
                    If vArray.Count = 3 Then
                        If vArray(2).ToString.IndexOf("i") >= 0 Then vRegExOptions = vRegExOptions Or RegexOptions.IgnoreCase
                        If vArray(2).ToString.IndexOf("m") >= 0 Then vRegExOptions = vRegExOptions Or RegexOptions.Multiline
                    End If
                    Return Regex.Match(vArray(1).ToString, vArray(0).ToString, vRegExOptions).Groups(1).Value
                Case "FORMAT"
                    CheckCount(vMacroName, vArray, 2, 2)
                    Dim vNumber As Decimal
                    Dim vDate As Date
                    If Decimal.TryParse(vArray(0).ToString, vNumber) Then
                        Return Format(vNumber, vArray(1).ToString)
                    ElseIf Date.TryParse(vArray(0).ToString, vDate) Then
                        Return Format(vDate, vArray(1).ToString)
                    End If
                    Throw New AppException("FORMATマクロの引数(値)は数値、又は日付を指定してください。")
                Case "STRING"
                    CheckCount(vMacroName, vArray, 2, 2)
                    Return New StringBuilder().Insert(0, vArray(0).ToString, GetNumber(vMacroName, vArray(1), "繰り返し回数", 0)).ToString
                Case Else
                    Throw New AppException("マクロ名が未定義です。マクロ名=""" & vMacroName & """")
            End Select
        Catch vAppException As AppException
            Throw
        Catch vException As Exception
            Throw New AppException(vMacroName & "マクロでエラーが発生しました。 " & vException.Message)
        End Try
    End Function

    Private Sub CheckCount(ByVal vMacroName As String, ByVal vArray As ArrayList, ByVal vMin As Integer, ByVal vMax As Integer)
        If vArray.Count < vMin Or vArray.Count > vMax Then
            If vMin = vMax Then
                Throw New AppException(vMacroName & "マクロの引数は" & vMin & "つ指定してください。")
            End If
            Throw New AppException(vMacroName & "マクロの引数は" & vMin & "つ、又は" & vMax & "つを指定してください。")
        End If
    End Sub

    Private Function GetNumber(ByVal vMacroName As String, ByVal vValue As Object, ByVal vArgName As String, ByVal vMin As Integer) As Integer
        Dim vNumber As Integer
        If Integer.TryParse(vValue.ToString, vNumber) AndAlso vNumber >= vMin Then
            Return vNumber
        End If
        If vMin = Integer.MinValue Then
            Throw New AppException(vMacroName & "マクロの引数(" & vArgName & ")は整数を指定してください。")
        End If
        Throw New AppException(vMacroName & "マクロの引数(" & vArgName & ")は" & vMin & "以上の整数を指定してください。")
    End Function

End Class
