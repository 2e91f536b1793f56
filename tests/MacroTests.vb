Imports System.Reflection

''' <summary>
''' Each test starts from a new AppExecClass made by CreateExec, so no macro values set in one test
''' reach another.
''' </summary>
Public Class MacroTests

    ' Joins tokenizer, AppMacroClass and parser as AppExecClass's batch constructor does, on an
    ' AppExecClass made without a batch, so that its ParseMacro runs as in a batch run.
    Private Function CreateExec() As AppExecClass
        Dim vExec As New AppExecClass()
        Dim vSt As New StringTokenizerOfeDocArrangementClass
        Dim vMacro As New AppMacroClass(vSt, vExec, vExec.DataManager, vExec.UserData, Nothing, False)
        Dim vFlags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        ' GetField returns Nothing when a private field of that name is missing, so these lines
        ' then fail with a NullReferenceException and no clearer message.
        GetType(AppExecClass).GetField("mSt", vFlags).SetValue(vExec, vSt)
        GetType(AppExecClass).GetField("mAppMacro", vFlags).SetValue(vExec, vMacro)
        ' The parser is made last, over the same tokenizer vSt and the macro object's pMacro, so
        ' ParseMacro and AppMacro work on one shared tokenizer.
        GetType(AppExecClass).GetField("mParse", vFlags).SetValue(vExec, New ParseOfeDocArrangementClass(vSt, vMacro.pMacro))
        Return vExec
    End Function

    <Fact>
    Public Sub NestedMacrosExpandAndOtherTextStays()
        Dim vExec As AppExecClass = CreateExec()
        vExec.AppMacro.ErrorMessage = "abcdef"
        ' Traced inside out: GET gives abcdef, LEFT keeps abc, TO_UPPER gives ABC; the text around
        ' the macro, including the stray _(x,y)} after it, is copied as it stands.
        Assert.Equal("a_ABC_(x,y)}", vExec.ParseMacro("a_{%TO_UPPER({%LEFT({%GET(ErrorMessage)},3)})}_(x,y)}"))
        ' The tokenizer is cleared for each text: nothing of the previous one is left.
        Assert.Equal("plain", vExec.ParseMacro("plain"))
        ' A macro giving "" is still one argument.
        Assert.Equal("0", vExec.ParseMacro("{%LEN({%TRIM( )})}"))
    End Sub

    <Fact>
    Public Sub BaseMacrosOfTheMenu()
        Dim vExec As AppExecClass = CreateExec()
        ' Each row pairs a macro text with its expected result: for example, FORMAT(42,00000) pads
        ' to 00042 and STRING(ab,3) repeats ab three times.
        Dim vCases As String(,) = {
            {"{%DATE(yyyyMMdd,-1)}", Format(Now.AddDays(-1), "yyyyMMdd")},
            {"{%TRIM(  a b  )}", "a b"},
            {"{%LEN(あいう)}", "3"},
            {"{%RIGHT(abcdef,2)}", "ef"},
            {"{%MID(abcdef,2,3)}", "bcd"},
            {"{%TO_LOWER(ABC)}", "abc"},
            {"{%REPLACE(a-b-c,-,/)}", "a/b/c"},
            {"{%REGEX_REPLACE(file123.tif,\d+,#)}", "file#.tif"},
            {"{%REGEX_CAPTURE(^(ab)_,AB_12,i)}", "AB"},
            {"{%FORMAT(42,00000)}", "00042"},
            {"{%STRING(ab,3)}", "ababab"}}
        For i As Integer = 0 To vCases.GetUpperBound(0)
            Assert.Equal(vCases(i, 1), vExec.ParseMacro(vCases(i, 0)))
        Next
    End Sub

    <Fact>
    Public Sub WrongArgumentsGiveMacroErrorNamingTheMacro()
        Dim vExec As AppExecClass = CreateExec()
        ' The error comes from the inner LEFT, which has one argument, so MacroName holds that
        ' inner text and not the outer TRIM.
        Dim vEx As AppException = Assert.Throws(Of AppException)(Function() vExec.ParseMacro("x{%TRIM({%LEFT(abc)})}"))
        Assert.Equal("マクロエラー", vEx.TitleMessage)
        Assert.Equal("{%LEFT(abc)}", vEx.MacroName)
        Assert.Contains("LEFTマクロの引数は2つ", vEx.Message)
        Dim vLog As String = vExec.GetErrorMessage(vEx)
        ' GetErrorMessage gives three lines: the title, the message and the macro text.
        Assert.Equal({"マクロエラー", vEx.Message, "{%LEFT(abc)}"}, vLog.Split({Environment.NewLine}, StringSplitOptions.None))

        For Each vText As String In {"{%STRING(a,x)}", "{%DATE(yyyy,1.5)}", "{%FORMAT(abc,0)}", "{%REGEX_REPLACE(a,(,b)}"}
            vEx = Assert.Throws(Of AppException)(Function() vExec.ParseMacro(vText))
            Assert.Equal("マクロエラー", vEx.TitleMessage)
            ' The name is cut from after {% up to the first parenthesis: for {%STRING(a,x)}
            ' IndexOf gives 8 and Substring(2, 6) gives STRING.
            Assert.StartsWith(vText.Substring(2, vText.IndexOf("(") - 2) & "マクロ", vEx.Message)
        Next
    End Sub

    <Fact>
    Public Sub UnknownNameOrUnclosedMacroIsAnError()
        Dim vExec As AppExecClass = CreateExec()
        Dim vEx As AppException = Assert.Throws(Of AppException)(Function() vExec.ParseMacro("a{%NOPE(1)}"))
        Assert.Contains("NOPE", vEx.Message)
        ' DetailMessage carries the whole text given to ParseMacro, not only the failing macro.
        Assert.Equal("a{%NOPE(1)}", vEx.DetailMessage)
        Assert.Throws(Of AppException)(Function() vExec.ParseMacro("{%TRIM(a"))
        Assert.Throws(Of AppException)(Function() vExec.ParseMacro("{%TRIM"))
        ' A name that reaches Macro without a handler.
        vEx = Assert.Throws(Of AppException)(Function() vExec.AppMacro.Macro("NOPE", New ArrayList))
        Assert.Equal("マクロエラー", vEx.TitleMessage)
        Assert.Contains("NOPE", vEx.Message)
    End Sub

End Class
