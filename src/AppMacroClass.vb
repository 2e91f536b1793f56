' Extends the base macro handler with macros for this application. Macro is the single entry
' point: it handles GET and GET_GLOBAL_DATA itself and passes every other name to the base class.
' Values come from three places: the chain of running procedure objects reached through
' AppExecClass, the global configuration tree in ModuleMain.gConfig, and the shared user-data tree
' given to the constructor. The private helpers read and write that tree as named threads of
' key/value entries. Errors are raised as AppException, and Macro stamps each one with a title and
' the macro call text before rethrowing. The helpers start from AppExecClass.CurrentProcObject, so
' a procedure must be running when they are called.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports TechnoStyle
Imports TechnoStyle.DocuWorks

Public Class AppMacroClass
    Inherits AppBaseMacroClass

    ''' <summary>
    ''' Key passed to CryptRc4Class.DecryptString in SendMail to turn the stored SMTP authentication
    ''' password back into plain text.
    ''' </summary>
    Public Const SMTP_PASS As String = "<SMTP_PASSWORD_KEY>"
    ''' <summary>
    ''' 16 is the Win32 WM_CLOSE message code (0x0010), suited to the SendMessage declaration below.
    ''' </summary>
    Public Const WM_CLOSE As Integer = 16

    ''' <summary>
    ''' ANSI SendMessage from user32, declared with an Integer handle and a String lParam so text is
    ''' marshalled directly.
    ''' </summary>
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As String) As Integer

    Private mDataManager As AppDataManagerClass
    Private mAppExec As AppExecClass
    Private mUserData As DataClass
    ''' <summary>
    ''' Delegate bound to this instance's Macro. It is handed out through pMacro so the parser can
    ''' call back into this class to expand macros.
    ''' </summary>
    Private mpMacro As ParseOfeDocArrangementClass.Macro = AddressOf Macro
    Private mError As Object
    Private mErrorMessage As String

    ''' <summary>
    ''' Holds text assigned by callers; GET(ErrorMessage) returns whatever was last stored here.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            Return Me.mErrorMessage
        End Get
        Set(value As String)
            Me.mErrorMessage = value
        End Set
    End Property

    Public ReadOnly Property pMacro() As ParseOfeDocArrangementClass.Macro
        Get
            Return Me.mpMacro
        End Get
    End Property

    Public ReadOnly Property DataManager() As AppDataManagerClass
        Get
            Return Me.mDataManager
        End Get
    End Property

    Public ReadOnly Property AppExec() As AppExecClass
        Get
            Return Me.mAppExec
        End Get
    End Property

    Public ReadOnly Property UserData() As DataClass
        Get
            Return Me.mUserData
        End Get
    End Property

    ''' <summary>
    ''' The base constructor runs first, so mStringTokenizer is ready before the two macro names are
    ''' registered.
    ''' </summary>
    Public Sub New(ByVal vStringToken As StringTokenizerOfeDocArrangementClass, ByVal vAppExec As AppExecClass, ByVal vData As AppDataManagerClass, ByVal vUserData As DataClass, ByVal vMsg As MessageControlClass, ByVal vServiceMode As Boolean)
        MyBase.New(vStringToken, vMsg, vServiceMode)

        Me.mDataManager = vData
        Me.mAppExec = vAppExec
        Me.mUserData = vUserData

        ' Adds GET and GET_GLOBAL_DATA to the tokenizer's 予約語 word list, matching the two names
        ' Macro handles itself.
        With Me.mStringTokenizer.WordData.Thread("予約語")
            .AddData("", "GET")
            .AddData("", "GET_GLOBAL_DATA")
        End With
    End Sub

    ''' <summary>
    ''' Dispatches a macro by name and returns its text result; names not matched here fall through
    ''' to the base class. Any AppException, from here or from the base, gets the title マクロエラー and
    ''' the call text rebuilt from the arguments before it is rethrown, so GET with FileName gives
    ''' {%GET(FileName)}. Other exception types pass through unchanged.
    ''' </summary>
    Public Function Macro(ByVal vMacroName As String, ByVal vArray As ArrayList) As String
        Try
            Select Case vMacroName
                Case "GET"
                    Return Me._Get(vArray)

                Case "GET_GLOBAL_DATA"
                    Return Me.GetGlobalData(vArray)
            End Select
            Return MyBase.Macro(vMacroName, vArray)
        Catch vException As AppException
            vException.TitleMessage = "マクロエラー"
            vException.MacroName = "{%" & vMacroName & "(" & Join(vArray.ToArray, ",") & ")}"
            Throw vException
        End Try
    End Function

    ''' <summary>
    ''' Splits argument 0 on the first character of argument 1 into the thread named by argument 2,
    ''' keyed 1..n plus a Count entry. For "a,b,c", "," and "T", T gets 1=a, 2=b, 3=c and Count=3.
    ''' An empty text still yields one empty item and Count=1.
    ''' </summary>
    Private Function _Split(ByVal vArray As ArrayList) As String
        If vArray.Count <> 3 Then
            Throw New AppException("SPLITマクロの引数は3つ指定してください。")
        End If

        Dim vData As DataClass = Me.mUserData.CreateThread(vArray(2).ToString)
        Dim vCount As Integer = 0
        For Each vItem As String In vArray(0).ToString.Split(CChar(vArray(1).ToString))
            vCount += 1
            vData.AddData(vItem, vCount.ToString)
        Next

        vData.AddData(vCount.ToString, "Count")
        vData = Nothing
        Return ""
    End Function

    ''' <summary>
    ''' Stores one value in the thread named by argument 0, obtained through CreateThread. With
    ''' three arguments, argument 1 is the key and argument 2 the value. With two arguments,
    ''' argument 1 is added without a key.
    ''' </summary>
    Private Function SetUserData(ByVal vArray As ArrayList) As String
        If vArray.Count < 2 Or vArray.Count > 3 Then
            Throw New AppException("SET_USER_DATAマクロの引数は2つ、又は3つを指定してください。")
        End If

        Dim data As DataClass = Me.mUserData.CreateThread(vArray(0).ToString)
        If vArray.Count < 3 Then
            data.AddData(vArray(1).ToString)
        Else
            data.AddData(vArray(2).ToString, vArray(1).ToString)
        End If
        data = Nothing
        Return ""
    End Function

    ''' <summary>
    ''' Returns the value under key argument 1 in thread argument 0, or "" when that thread does not
    ''' exist.
    ''' </summary>
    Private Function GetUserData(ByVal vArray As ArrayList) As String
        If vArray.Count <> 2 Then
            Throw New AppException("GET_USER_DATAマクロの引数は2つ指定してください。")
        End If

        Dim data As DataClass = Me.mUserData
        If data.Exists(vArray(0).ToString) Then
            Return data.Thread(vArray(0).ToString).DataValue(vArray(1).ToString)
        End If

        data = Nothing
        Return ""
    End Function

    ''' <summary>
    ''' Positional lookup: argument 1 must parse as an unsigned integer and is passed to
    ''' DataValueOfNumber on thread argument 0. A missing thread returns "".
    ''' </summary>
    Private Function GetUserDataByNumber(ByVal vArray As ArrayList) As String
        If vArray.Count <> 2 Then
            Throw New AppException("GET_USER_DATA_BY_NUMBERマクロの引数は2つ指定してください。")
        End If

        Dim num As Integer
        If UInteger.TryParse(vArray(1), num) = False Then
            Throw New AppException("GET_USER_DATA_BY_NUMBERマクロの引数(番号)は整数を指定してください。")
        End If

        Dim data As DataClass = Me.mUserData
        If data.Exists(vArray(0).ToString) Then
            Return data.Thread(vArray(0).ToString).DataValueOfNumber(num)
        End If

        data = Nothing
        Return ""
    End Function

    ''' <summary>
    ''' With one argument the whole thread is cleared and then removed from the user data; with two,
    ''' only the key in argument 1 is removed. A missing thread is ignored, and "" is returned
    ''' either way.
    ''' </summary>
    Private Function DeleteUserData(ByVal vArray As ArrayList) As String
        If vArray.Count < 1 Or vArray.Count > 2 Then
            Throw New AppException("DELETE_USER_DATAマクロの引数は1つ、又は2つを指定してください。")
        End If

        Dim data As DataClass = Me.mUserData
        If data.Exists(vArray(0).ToString) Then
            If vArray.Count = 2 Then
                data.Thread(vArray(0).ToString).RemoveData(vArray(1).ToString)
            Else
                data.Thread(vArray(0).ToString).Clear()
                data.RemoveData(vArray(0).ToString)
            End If
        End If
        data = Nothing
        Return ""
    End Function

    ''' <summary>
    ''' Returns the number of entries in thread argument 0 as text, or "0" when the thread is
    ''' absent.
    ''' </summary>
    Private Function GetUserDataCount(ByVal vArray As ArrayList) As String
        If vArray.Count <> 1 Then
            Throw New AppException("GET_USER_DATA_COUNTマクロの引数は1つ指定してください。")
        End If

        Dim data As DataClass = Me.mUserData
        If data.Exists(vArray(0).ToString) Then
            Return data.Thread(vArray(0).ToString).DataCount
        Else
            Return "0"
        End If
    End Function

    ''' <summary>
    ''' Returns "True" only when both thread argument 0 and key argument 1 exist; otherwise "False".
    ''' </summary>
    Private Function ExistsUserData(ByVal vArray As ArrayList) As String
        If vArray.Count <> 2 Then
            Throw New AppException("EXISTS_USER_DATAマクロの引数は2つ指定してください。")
        End If

        Dim data As DataClass = Me.mUserData
        If data.Exists(vArray(0).ToString) Then
            If data.Thread(vArray(0).ToString).Exists(vArray(1).ToString) Then
                Return "True"
            End If
        End If

        Return "False"
    End Function

    ''' <summary>
    ''' Writes thread argument 1 to file argument 0 as one line per key, in the form key TAB encoded
    ''' value, which is the format LoadUserData reads back. StringEncode keeps tabs and line breaks
    ''' inside values from splitting a record. Returns "False" without opening a file when the
    ''' thread is missing. Any failure is rethrown as an AppException carrying the original message.
    ''' </summary>
    Private Function SaveUserData(ByVal vArray As ArrayList) As String
        If vArray.Count <> 2 Then
            Throw New AppException("SAVE_USER_DATAマクロの引数は2つ指定してください。")
        End If

        Try
            Dim data As DataClass = Me.mUserData
            If data.Exists(vArray(1).ToString) Then
                Dim fs As New FileStreamClass(vArray(0).ToString)
                With data.Thread(vArray(1).ToString)
                    For Each key As String In .Key
                        fs.WriteLineNow(key & vbTab & StringEncode(.DataValue(key)))
                    Next
                End With
                fs.CloseWriterHandle()
                Return "True"
            Else
                Return "False"
            End If

        Catch vException As Exception
            Throw New AppException("SAVE_USER_DATAマクロでエラーが発生しました。 " & vException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Reads a file in SaveUserData's format into thread argument 1, decoding each value with
    ''' StringDecode. When argument 2 is DELETE in any letter case, the file is deleted after
    ''' loading. Returns "False" if the file does not exist.
    ''' </summary>
    Private Function LoadUserData(ByVal vArray As ArrayList) As String
        If vArray.Count <> 3 Then
            Throw New AppException("LOAD_USER_DATAマクロの引数は3つ指定してください。")
        End If

        Try
            Dim data As DataClass = Me.mUserData
            If File.Exists(vArray(0).ToString) Then
                Dim vData As DataClass = Me.mUserData.CreateThread(vArray(1).ToString)
                Dim fs As New FileStreamClass
                fs.Read(vArray(0).ToString)
                For Each vItem As String In fs.Data
                    Dim vPart() As String = vItem.Split(vbTab)
                    ' UBound 1 means exactly one tab, so lines with no tab or with extra tabs are
                    ' dropped.
                    If UBound(vPart) = 1 Then
                        vData.AddData(StringDecode(vPart(1)), vPart(0))
                    End If
                Next
                If vArray(2).ToString.ToUpper = "DELETE" Then
                    FileSystemClass.DeleteFile(vArray(0).ToString)
                End If
            Else
                Return "False"
            End If

            Return "True"

        Catch vException As Exception
            Throw New AppException("LOAD_USER_DATAマクロでエラーが発生しました。 " & vException.Message)
        End Try
    End Function

    ''' <summary>
    ''' Looks up a named entry in the configuration's global data list and returns its SubItem
    ''' String value, or "" when no entry has that name.
    ''' </summary>
    Private Function GetGlobalData(ByVal vArray As ArrayList) As String
        If vArray.Count <> 1 Then
            Throw New AppException("GET_GLOBAL_DATAマクロの引数は1つ指定してください。")
        End If

        Dim vName As String = vArray(0).ToString
        With ModuleMain.gConfig.Thread("Home").Thread("HomeType").Thread("livGlobalDataList").Thread("ListViewItem")
            If .Exists(vName) Then
                Return .Thread(vName).Thread("SubItem").DataValue("String")
            End If
        End With
        Return ""
    End Function

    ''' <summary>
    ''' Resolves GET(name[, arg]) against the running procedure; file-based names use the path of
    ''' the nearest enclosing file loop. The converted, moved and copied file names need exactly two
    ''' arguments, and FullPathFiles needs exactly one. With any other count, or when the lookup
    ''' throws, they return "". Multi-file results are joined with CrLf, and an unknown name throws.
    ''' </summary>
    Private Function _Get(ByVal vArray As ArrayList) As String
        Dim vName As String = vArray(0).ToString
        Select Case vName
            Case "FileName"
                Return IO.Path.GetFileName(Me.GetCurrentFileName)
            Case "FullPathFileName"
                Return Me.GetCurrentFileName
            Case "FolderPath"
                Return IO.Path.GetDirectoryName(Me.GetCurrentFileName)
            Case "FolderName"
                ' The folder path is split on backslashes, and the optional argument counts from
                ' the end, 1 being the innermost folder. For C:\a\b\c\x.pdf the tokens are C:, a,
                ' b and c, so 1 gives c, 2 gives b, 4 gives C:, and 0 or 5 gives "". A missing or
                ' non-numeric argument gives the last token.
                Dim token() As String = IO.Path.GetDirectoryName(Me.GetCurrentFileName).Split("\"c)
                If vArray.Count = 2 AndAlso IsNumeric(vArray(1).ToString) Then
                    If 0 < CInt(vArray(1).ToString) And CInt(vArray(1).ToString) <= token.Length Then
                        Return token(token.Length - CInt(vArray(1).ToString))
                    End If
                    Return ""
                Else
                    Return token(token.Length - 1)
                End If
            Case "FileNameWithoutExtension"
                Return IO.Path.GetFileNameWithoutExtension(Me.GetCurrentFileName)
            Case "LastWriteTime"
                ' Formats the current file's local last-write time in the fixed form yyyy/MM/dd
                ' HH:mm:ss.
                Return Format(IO.File.GetLastWriteTime(Me.GetCurrentFileName), "yyyy/MM/dd HH:mm:ss")
            Case "ProcName"
                Return Me.GetProcName
            Case "SettingName"
                Return Me.GetSettingName
            Case "FileCount"
                Return Me.GetFileCount
            Case "FileLoopCount"
                Return Me.GetFileLoopCount
            Case "ErrorMessage"
                Return mErrorMessage
            Case "ConvertXdwFile"
                If vArray.Count = 2 Then
                    Try
                        Return Me.mAppExec.DataManager.GetConvertXdwFileByName(vArray(1).ToString)
                    Catch vException As Exception
                        Return ""
                    End Try
                End If
            Case "ConvertXdwFiles"
                If vArray.Count = 2 Then
                    Try
                        Return String.Join(vbCrLf, Me.mAppExec.DataManager.GetConvertXdwFilesByName(vArray(1).ToString).ToArray)
                    Catch vException As Exception
                        Return ""
                    End Try
                End If
            Case "MoveFile"
                If vArray.Count = 2 Then
                    Try
                        Return Me.mAppExec.DataManager.GetMoveFileByName(vArray(1).ToString)
                    Catch vException As Exception
                        Return ""
                    End Try
                End If
            Case "MoveFiles"
                If vArray.Count = 2 Then
                    Try
                        Return String.Join(vbCrLf, Me.mAppExec.DataManager.GetMoveFilesByName(vArray(1).ToString).ToArray)
                    Catch vException As Exception
                        Return ""
                    End Try
                End If
            Case "CopyFile"
                If vArray.Count = 2 Then
                    Try
                        Return Me.mAppExec.DataManager.GetCopyFileByName(vArray(1).ToString)
                    Catch vException As Exception
                        Return ""
                    End Try
                End If
            Case "CopyFiles"
                If vArray.Count = 2 Then
                    Try
                        Return String.Join(vbCrLf, Me.mAppExec.DataManager.GetCopyFilesByName(vArray(1).ToString).ToArray)
                    Catch vException As Exception
                        Return ""
                    End Try
                End If

            Case "FullPathFiles"
                If vArray.Count = 1 Then
                    Try
                        Return String.Join(vbCrLf, Me.mAppExec.DataManager.GetFullPathFilesByName("Main検索").ToArray)
                    Catch vException As Exception
                        Return ""
                    End Try
                End If
            Case Else
                Throw New AppException("GETマクロの引数で指定された名前が未定義です。名前=""" & vName & """")
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Returns the Text value of the configuration entry the executor is currently running.
    ''' </summary>
    Private Function GetSettingName() As String
        Return Me.mAppExec.CurrentData.DataValue("Text")
    End Function

    ''' <summary>
    ''' Assumes the current procedure object is an AppBaseFunctionClass; any other type makes
    ''' DirectCast throw.
    ''' </summary>
    Private Function GetProcName() As String
        Return DirectCast(mAppExec.CurrentProcObject, AppBaseFunctionClass).ProcName
    End Function

    ''' <summary>
    ''' 現在のファイル総数を返す
    ''' </summary>
    Public Function GetFileCount() As String
        Dim vProcObject As Object = mAppExec.CurrentProcObject
        ' Walks up the Parent chain from the running procedure to the AppExecClass root, so the
        ' nearest enclosing file loop wins. Outside any loop the result is "0". Every object in
        ' the chain before the root must be an AppBaseFunctionClass, or DirectCast throws.
        Do Until TypeOf vProcObject Is AppExecClass
            If TypeOf vProcObject Is AppLoopFileClass Then
                Return DirectCast(vProcObject, AppLoopFileClass).FileCount.ToString
            End If
            vProcObject = DirectCast(vProcObject, AppBaseFunctionClass).Parent
        Loop

        Return "0"
    End Function

    ''' <summary>
    ''' 現在のループカウントを返す
    ''' </summary>
    Public Function GetFileLoopCount() As String
        ' Uses the same upward walk as GetFileCount and returns the nearest file loop's LoopCount,
        ' or "0" outside any loop.
        Dim vProcObject As Object = mAppExec.CurrentProcObject
        Do Until TypeOf vProcObject Is AppExecClass
            If TypeOf vProcObject Is AppLoopFileClass Then
                Return DirectCast(vProcObject, AppLoopFileClass).LoopCount.ToString
            End If
            vProcObject = DirectCast(vProcObject, AppBaseFunctionClass).Parent
        Loop

        Return "0"
    End Function

    ''' <summary>
    ''' 現在のループファイルのフルパスを返す
    ''' </summary>
    Private Function GetCurrentFileName() As String
        ' Uses the same upward walk and returns the nearest loop's current file path, or ""
        ' outside any loop.
        Dim vProcObject As Object = mAppExec.CurrentProcObject
        Do Until TypeOf vProcObject Is AppExecClass
            If TypeOf vProcObject Is AppLoopFileClass Then
                Return DirectCast(vProcObject, AppLoopFileClass).CurrentFilePath
            End If
            vProcObject = DirectCast(vProcObject, AppBaseFunctionClass).Parent
        Loop

        Return ""
    End Function

    ''' <summary>
    ''' 現在のループファイルリストを返す
    ''' </summary>
    Private Function GetCurrentLoopFileList(ByVal vDelimiter As String, ByVal vMode As String, Optional ByVal vStartQuote As String = Nothing, Optional ByVal vEndQuote As String = Nothing) As String
        ' Builds a delimited list of files from the current loop's SQLite reader. If only a start
        ' quote is given, both ends use it; an end quote overrides the closing side. Files mode
        ' uses the FileName column, and FullPathFiles joins Path and FileName with a backslash.
        ' Any other mode adds nothing and yields "".
        Dim vText As String = ""
        Dim vSQ As String = ""
        Dim vEQ As String = ""
        If vStartQuote IsNot Nothing Then
            vSQ = vStartQuote
            vEQ = vStartQuote
        End If
        If vEndQuote IsNot Nothing Then
            vEQ = vEndQuote
        End If
        ' Late-bound call on CurrentProcObject, so the running procedure must expose
        ' GetCurrentLoopFileListReader.
        Dim fr As System.Data.SQLite.SQLiteDataReader = Me.mAppExec.CurrentProcObject.GetCurrentLoopFileListReader
        With fr
            Do While .Read = True
                If vMode = "Files" Then
                    vText &= vSQ & fr.GetString(fr.GetOrdinal("FileName")) & vEQ & vDelimiter
                ElseIf vMode = "FullPathFiles" Then
                    Dim vFilePath As String = fr.GetString(fr.GetOrdinal("Path")) & "\" & fr.GetString(fr.GetOrdinal("FileName"))
                    vText &= vSQ & vFilePath & vEQ & vDelimiter
                End If
            Loop
        End With

        ' Every item is followed by the delimiter, so the trailing one is cut off: items a and b
        ' with ", " give "a, b, ", which becomes "a, b".
        If vText.Length >= vDelimiter.Length Then
            Return Left(vText, vText.Length - vDelimiter.Length)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' メールを送信する
    ''' </summary>
    Private Function SendMail(ByVal vArray As ArrayList) As String
        ' Arguments: 0 mail server setting name, 1 To thread, 2 From, 3 CC thread, 4 BCC thread, 5
        ' subject, 6 body, optional 7 attachment thread, optional 8 name of a thread that receives
        ' send errors. Addresses and attachments are taken from every value in the named threads.
        ' Any exception, including the plain ones from the port checks below, is rewrapped as an
        ' AppException with the macro name prefixed.
        Try
            If vArray.Count < 7 Then
                Throw New AppException("SEND_MAILマクロの引数は7つ以上指定してください。")
            End If

            Dim vMailServer As String = vArray(0).ToString
            ' The server is found by its Text value within MailServerList, and a missing setting
            ' stops the macro before any message is built.
            Dim serverData As TreeDBClass = ModuleMain.gConfig.Thread("Home").Thread("MailServerList").SearchEx(vMailServer, "Text")
            If serverData Is Nothing Then
                Throw New AppException("SEND_MAILマクロのメールサーバー設定名に指定されたメールサーバー設定(" & vMailServer & ")が見つかりません。")
            End If

            Dim mail As New SmtpMailMessageClass

            Dim vUserDataTo As String = vArray(1).ToString
            Dim vUserDataCC As String = vArray(3).ToString
            Dim vUserDataBCC As String = vArray(4).ToString

            With mail
                .From = vArray(2).ToString
                .Subject = vArray(5).ToString
                .Body = vArray(6).ToString

                Dim userData As DataClass = Me.mUserData

                If userData.Exists(vUserDataTo) Then
                    With userData.Thread(vUserDataTo)
                        For Each key As String In .Key
                            mail.To.Add(.DataValue(key))
                        Next
                    End With
                    ' To must exist and hold at least one value. CC and BCC are optional and an
                    ' empty name skips them, but a name that does not exist is an error.
                    If mail.To.Count = 0 Then
                        Throw New AppException("SEND_MAILマクロの宛先に指定されたユーザーデータに1つもメールアドレスが設定されていません。")
                    End If
                Else
                    Throw New AppException("SEND_MAILマクロの宛先に指定されたユーザーデータが存在しません。ユーザーデータ名=""" & vUserDataTo & """")
                End If

                If vUserDataCC <> "" Then
                    If userData.Exists(vUserDataCC) Then
                        With userData.Thread(vUserDataCC)
                            For Each key As String In .Key
                                mail.CC.Add(.DataValue(key))
                            Next
                        End With
                    Else
                        Throw New AppException("SEND_MAILマクロのCCに指定されたユーザーデータが存在しません。ユーザーデータ名=""" & vUserDataCC & """")
                    End If
                End If
                If vUserDataBCC <> "" Then
                    If userData.Exists(vUserDataBCC) Then
                        With userData.Thread(vUserDataBCC)
                            For Each key As String In .Key
                                mail.BCC.Add(.DataValue(key))
                            Next
                        End With
                    Else
                        Throw New AppException("SEND_MAILマクロのBCCに指定されたユーザーデータが存在しません。ユーザーデータ名=""" & vUserDataBCC & """")
                    End If
                End If

                ' Attachments are read when eight or nine arguments are given.
                If vArray.Count >= 8 Then
                    Dim vAttachUserDataTo As String = vArray(7).ToString
                    If userData.Exists(vAttachUserDataTo) Then
                        With userData.Thread(vAttachUserDataTo)
                            For Each key As String In .Key
                                mail.Attachments.Add(.DataValue(key))
                            Next
                        End With
                    Else
                        Throw New AppException("SEND_MAILマクロの添付ファイルに指定されたユーザーデータのキーが存在しません。キー=""" & vAttachUserDataTo & """")
                    End If

                End If

            End With

            Dim smtp As New SmtpClass()
            ' Both timeouts are set to 30000 before any server settings are applied.
            smtp.SendTimeout = 30000
            smtp.ReceiveTimeout = 30000

            With serverData.Thread("MailServerType")
                Dim port As Integer
                ' The port setting must parse as an integer; non-numeric text stops the send.
                If Integer.TryParse(.Thread("txtMailServerSmtpPort").DataValue("Text"), port) Then
                    smtp.Port = port
                Else
                    Throw New AppException("メールサーバー設定(" & vMailServer & ")のポートは数字を入力してください。")
                End If
                ' Only STARTTLS and TLS/SSL set SecureType; any other value leaves SmtpClass's own
                ' default in place.
                Select Case .Thread("cboMailServerSecureType").DataValue("SelectedValue")
                    Case "STARTTLS"
                        smtp.SecureType = SmtpClass.SmtpSecureType.Explicit
                    Case "TLS/SSL"
                        smtp.SecureType = SmtpClass.SmtpSecureType.Implicit
                End Select
                'NoCheckHostはバージョン2.1.3以降
                'バージョン2.1.3より前のシステムデータからバージョン2.1.3で作成したンステムデータ設定時のTreeDB構造には存在しないが
                'その後NoCheckHostのチェックを外した時にTreeDBのデータ上そのデーターは消されるため、実行時に既定の値をセットする必要がない
                Dim vNoCheckHost As String = If(.Exists("chkMailServerNoCheckHost"), .Thread("chkMailServerNoCheckHost").DataValue("Checked"), "False")
                smtp.NoCheckCertificateHostName = vNoCheckHost = "True"
                smtp.SmtpServer = .Thread("txtMailServerSmtpServer").DataValue("Text")
                If .Thread("chkMailServerSmtpAuth").DataValue("Checked") = "True" Then
                    If .Thread("cboMailServerSmtpAuthMode").DataValue("SelectedValue") = "CramMd5" Then
                        smtp.AuthMethod = SmtpClass.SmtpAuthMethod.CramMd5
                    Else
                        smtp.AuthMethod = SmtpClass.SmtpAuthMethod.Login
                    End If
                    smtp.UserName = .Thread("txtMailServerSmtpAuthUser").DataValue("Text")
                    ' The password is stored encrypted in the configuration and is decrypted with
                    ' SMTP_PASS just before use.
                    smtp.Password = CryptRc4Class.DecryptString(.Thread("txtMailServerSmtpAuthPassword").DataValue("Text"), SMTP_PASS)
                Else
                    smtp.AuthMethod = SmtpClass.SmtpAuthMethod.None
                End If
                ' These checks run once both the port and the security type are set. Port 465
                ' rejects STARTTLS, and ports 25 and 587 reject implicit TLS/SSL; for example, 587
                ' with TLS/SSL throws before Send is called.
                If smtp.Port = 465 AndAlso smtp.SecureType = SmtpClass.SmtpSecureType.Explicit Then
                    Throw New Exception("ポート 465 を指定した時は STARTTLS を指定できません。SMTP over TLS/SSL を指定してください。")
                End If
                If smtp.Port = 25 OrElse smtp.Port = 587 Then
                    If smtp.SecureType = SmtpClass.SmtpSecureType.Implicit Then
                        Throw New Exception("ポート 25 または 587 を指定した時は SMTP over TLS/SSL を指定できません。STARTTLS を指定してください。")
                    End If
                End If

                ' With exactly nine arguments, a send failure does not throw. Its message goes
                ' into the thread named by argument 8 under key Message, and the macro returns
                ' "False". With any other argument count, a send failure throws.
                If vArray.Count = 9 Then
                    Dim vError As String = vArray(8)
                    If vError = "" Then
                        Throw New AppException(String.Format("{0}マクロのエラー取得用ユーザーデータが空文字です。", "SEND_MAIL"))
                    End If

                    Try
                        smtp.Send(mail)
                    Catch vException As Exception
                        Me.mUserData.CreateThread(vError).AddData(String.Format("{0}マクロでエラー。" & vException.Message, "SEND_MAIL"), "Message")
                        Return "False"
                    End Try
                Else
                    smtp.Send(mail)
                End If
            End With

            ' Success is reported through the message control before "True" is returned.
            Me.mMsg.MessageOut("SEND_MAILマクロ: メールを送信しました。", "正常")
            Return "True"
        Catch vException As Exception
            Throw New AppException("SEND_MAILマクロでエラーが発生しました。 " & vException.Message)
        End Try
    End Function

    ''' <summary>
    ''' ファイルを読み込む
    ''' </summary>
    Private Function ReadFile(ByVal vArray As ArrayList) As String
        ' Arguments: file, target thread, encoding name and mode. SJIS, UTF-8, UTF-16, UTF-16BE,
        ' EUC and JIS are recognised, and any other name falls back to shift_jis. Mode ALL stores
        ' the text read by ReadToEnd under key 1. Any other mode stores each line under keys 1..n
        ' plus Count. Returns "False" when the file is missing.
        If vArray.Count <> 4 Then
            Throw New AppException("READ_FILEマクロの引数は4つ指定してください。")
        End If

        Dim vFileName As String = vArray(0).ToString
        Dim vUserData As String = vArray(1).ToString
        Dim vEncode As String = vArray(2).ToString
        Dim vMode As String = vArray(3).ToString

        Try
            Dim data As DataClass = Me.mUserData
            If File.Exists(vFileName) Then
                Dim vEnc As System.Text.Encoding = Nothing
                If vEncode = "SJIS" Then
                    vEnc = Encoding.GetEncoding("shift_jis")
                ElseIf vEncode = "UTF-8" Then
                    vEnc = Encoding.GetEncoding("utf-8")
                ElseIf vEncode = "UTF-16" Then
                    vEnc = Encoding.Unicode
                ElseIf vEncode = "UTF-16BE" Then
                    vEnc = Encoding.BigEndianUnicode
                ElseIf vEncode = "EUC" Then
                    vEnc = Encoding.GetEncoding("euc-jp")
                ElseIf vEncode = "JIS" Then
                    vEnc = Encoding.GetEncoding("iso-2022-jp")
                Else
                    vEnc = Encoding.GetEncoding("shift_jis")
                End If
                Dim vData As DataClass = Me.mUserData.CreateThread(vUserData)
                Dim fs As New FileStreamClass
                fs.Encoding = vEnc
                If vMode = "ALL" Then
                    fs.ReadToEnd(vFileName)
                    vData.AddData(fs.Data(0), "1")
                Else
                    fs.Read(vFileName)
                    Dim vCount As Integer = 0
                    For Each vLine As String In fs.Data
                        vCount += 1
                        vData.AddData(vLine, vCount)
                    Next
                    vData.AddData(vCount, "Count")
                End If
            Else
                Return "False"
            End If

            Return "True"

        Catch vException As Exception
            Throw New AppException("READ_FILEマクロでエラーが発生しました。 " & vException.Message)
        End Try

    End Function

    ''' <summary>
    ''' Arguments: 0 pattern, 1 input text, 2 prefix for group threads, 3 thread for whole matches,
    ''' optional 4 flags. Each whole match is added to thread argument 3, and groups 1 and up of
    ''' match n go to the thread named prefix &amp; n. For pattern (\d)-(\d) on "1-2 3-4" with
    ''' prefix G, the matches 1-2 and 3-4 are added to argument 3's thread. G1 receives 1 then 2,
    ''' and G2 receives 3 then 4.
    ''' </summary>
    Private Function RegexMatch(ByVal vArray As ArrayList) As String
        If vArray.Count < 4 Then
            Throw New AppException("REGEX_MATCHマクロの引数は4つ以上指定してください。")
        End If

        Dim vGroupHead As String = vArray(2).ToString
        Dim vMatchCount As String = vArray(3).ToString
        Dim vRegExOptions As RegexOptions = RegexOptions.None
        ' Flags are read only when exactly five arguments are given: i adds IgnoreCase, m adds
        ' Multiline, and other letters are ignored.
        If vArray.Count = 5 Then
            If vArray(4).ToString.IndexOf("i") >= 0 Then
                vRegExOptions = vRegExOptions Or RegexOptions.IgnoreCase
            End If
            If vArray(4).ToString.IndexOf("m") >= 0 Then
                vRegExOptions = vRegExOptions Or RegexOptions.Multiline
            End If

        End If

        Dim vMatchInstance As MatchCollection = Regex.Matches(vArray(1).ToString, vArray(0).ToString, vRegExOptions)
        Dim vNum As Integer = 1
        ' 配列の内容を列挙
        For Each vMatch As Match In vMatchInstance
            Me.mUserData.CreateThread(vMatchCount).AddData(vMatch.Value)
            For i As Integer = 1 To vMatch.Groups.Count - 1
                Me.mUserData.CreateThread(vGroupHead & vNum).AddData(vMatch.Groups(i).Value)
            Next
            vNum += 1
        Next

        Return ""
    End Function

    ''' <summary>
    ''' For a path not ending in MDX (any letter case), returns the file name without its extension.
    ''' Otherwise returns the file's first line, read with the system default encoding; for an empty
    ''' file that line is Nothing.
    ''' </summary>
    Private Function M_GetMdxTitle(ByVal vArray As ArrayList) As String
        If Right(vArray(0).ToString.ToUpper, 3) <> "MDX" Then
            Return IO.Path.GetFileNameWithoutExtension(vArray(0).ToString)
        End If

        Dim objReader As New StreamReader(vArray(0).ToString, Encoding.Default)
        Dim vHead As String = objReader.ReadLine
        objReader.Close()
        Return vHead
    End Function

    'パスより階層位置をカウントする
    Private Function GetTreeLevel(ByVal vPath As String) As Integer
        ' Counts the backslash-separated parts and subtracts 4, so "a\b\c\d\e" has five parts and
        ' gives 1. Paths with fewer than four parts give a negative level.
        Return vPath.Split("\"c).Length - 4
    End Function

    ''' <summary>
    ''' Escapes control characters as bracket tokens so each value fits on one tab-separated line.
    ''' CrLf is matched before lone Cr and Lf, so a Windows line break becomes a single [!CrLf]
    ''' token.
    ''' </summary>
    Private Function StringEncode(ByVal vText As String) As String
        Return Replace(Replace(Replace(Replace(vText, vbTab, "[!Tab]"), vbCrLf, "[!CrLf]"), vbCr, "[!Cr]"), vbLf, "[!Lf]")
    End Function

    ''' <summary>
    ''' Reverses StringEncode token for token, restoring tabs and line breaks for LoadUserData.
    ''' </summary>
    Private Function StringDecode(ByVal vText As String) As String
        Return Replace(Replace(Replace(Replace(vText, "[!Tab]", vbTab), "[!CrLf]", vbCrLf), "[!Cr]", vbCr), "[!Lf]", vbLf)
    End Function

End Class
