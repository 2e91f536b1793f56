Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading.Tasks
Imports TechnoStyle.DocuWorksAPI

Public Class StepHostTests
    Inherits MainWindowTestBase

    Private Shared Function NewFolder() As String
        Dim lFolder As String = Path.Combine(Path.GetTempPath(), "StepHostTests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(lFolder)
        Return lFolder
    End Function

    ' A 3-frame TIFF at 10 dpi: 80×120, 120×80 and 80×120 pixels (20320×30480 1/100 mm for the portrait frames).
    Private Shared Function MakeTiff(ByVal vFolder As String) As String
        Dim lPath As String = Path.Combine(vFolder, "scan.tif")
        Dim lFrames As Bitmap() = {New Bitmap(80, 120), New Bitmap(120, 80), New Bitmap(80, 120)}
        For Each lFrame As Bitmap In lFrames
            lFrame.SetResolution(10, 10)
        Next
        DocuWorks.SaveTiff(lPath, lFrames)
        Return lPath
    End Function

    Private Shared Function PageLines(ByVal vXdw As String) As String()
        Return File.ReadAllLines(vXdw).Skip(1).ToArray
    End Function

    <Fact>
    Public Sub BatchConvertsTiffToA4DocumentAndMailsItWithLogin()
        Dim lIn As String = NewFolder(), lOut As String = NewFolder()
        MakeTiff(lIn)
        Dim lServer As New TinySmtpServer
        Dim lHome As TreeDBClass = Node(gConfig, "Home", "HomeType", "共通設定", "chkCommonEndQuestion", "Checked", "False")
        Node(Node(lHome, "MailServerList", "MailServerListType", "メールサーバー設定"), "MailServer", "MailServerType", "tiny",
             "txtMailServerSmtpServer", "Text", "127.0.0.1", "txtMailServerSmtpPort", "Text", lServer.Port.ToString,
             "cboMailServerSecureType", "SelectedValue", "None", "chkMailServerSmtpAuth", "Checked", "True",
             "cboMailServerSmtpAuthMode", "SelectedValue", "Login", "txtMailServerSmtpAuthUser", "Text", "user",
             "txtMailServerSmtpAuthPassword", "Text", CryptRc4Class.CryptString("secret", AppMacroClass.SMTP_PASS))
        Dim lBatch As TreeDBClass = AddBatch("Batch", "バッチ1")
        AddWatchFolder(lBatch.Thread("BatchType"), lIn, "*.tif;", "しない")
        Node(lBatch, "ConvertXdw", "ConvertXdwType", "DocuWorks文書変換1", "txtConvertXdwToFolder", "Text", lOut,
             "chkConvertXdwRename", "Checked", "False", "chkConvertXdwSizeFile", "Checked", "False", "chkConvertXdwAutoRotation", "Checked", "True",
             "cboConvertXdwSizePattern", "SelectedValue", "DefinitionSize", "cboConvertXdwSizeSelect", "SelectedValue", "A4",
             "cboConvertXdwCompress", "SelectedValue", "NORMAL", "cboConvertXdwOverlap", "SelectedValue", "AddSeqNo")
        Node(lBatch, "SendMail", "SendMailType", "メール送信1", "cboSendMailSmtpServer", "SelectedValue", "tiny",
             "txtSendMailFrom", "Text", "from@example.com", "txtSendMailTo", "Text", "to@example.com", "txtSendMailCc", "Text", "",
             "txtSendMailBcc", "Text", "", "txtSendMailSubject", "Text", "件名", "txtSendMailBody", "Text", "本文です",
             "cboSendMailAttachFile", "SelectedValue", "Attach", "cboSendMailTarget", "SelectedValue", "XdwFile",
             "cboSendMailTargetSetting", "SelectedValue", "DocuWorks文書変換1", "cboSendMailTiming", "SelectedValue", "File")

        gFormMain.Show()
        gFormMain.RunBatch("Batch")
        Application.DoEvents()
        gFormMain.Close()

        ' Split into frames, each on A4縦 of PaperSize.ini zoomed by the first frame's height (29700 / 30480), merged, the landscape frame turned upright.
        Dim lLines As String() = PageLines(Path.Combine(lOut, "scan.xdw"))
        Assert.Equal(3, lLines.Length)
        Assert.All(lLines, Sub(l) Assert.Contains("paper=21000x29700" & vbTab & "zoom=97441" & vbTab & "fit=USERDEF", l))
        Assert.Equal({"rotation=0", "rotation=90", "rotation=0"}, lLines.Select(Function(l) l.Substring(l.LastIndexOf(vbTab) + 1)).ToArray)
        Assert.True(lServer.Done.Wait(10000))
        Assert.Contains(lServer.Log, Function(l) l.StartsWith("AUTH LOGIN"))
        Dim lMessage = MimeKit.MimeMessage.Load(New MemoryStream(Encoding.UTF8.GetBytes(lServer.Data)))
        Assert.Equal("件名", lMessage.Subject)
        Assert.Equal("本文です", lMessage.TextBody.TrimEnd())
        Assert.Equal("scan.xdw", lMessage.Attachments.Single().ContentDisposition.FileName)
    End Sub

    <Fact>
    Public Sub DocuWorksInsertsFrontAndBottomAndRefusesOtherFiles()
        Dim lFolder As String = NewFolder()
        Dim lTiff As String = MakeTiff(lFolder)
        Dim lTo As String = Path.Combine(lFolder, "to.xdw"), lFrom As String = Path.Combine(lFolder, "from.xdw")
        DocuWorks.CreateDocumentFromImageFile(lTiff, lTo, New XDW_CREATE_OPTION_EX2)
        Dim lOption As New XDW_CREATE_OPTION_EX2
        lOption.FitImage.En = "FIT"
        DocuWorks.CreateDocumentFromImageFile(DocuWorks.SplitImage(lTiff, lFolder)(1), lFrom, lOption)
        For Each lPageNo As Integer In {1, 5}
            Dim lDoc As DocuWorksDocument = New DocuWorks().OpenDocument(lTo, Nothing, Nothing, "key")
            lDoc.Pages.Insert(lPageNo, lFrom)
            lDoc.Save()
            lDoc.Close()
        Next
        ' FITDEF: portrait frames (20320×30480) do not fit A4, so B4; FIT keeps the landscape frame's own size.
        Dim lLines As String() = PageLines(lTo)
        Assert.Equal(5, lLines.Length)
        Assert.Contains("paper=25700x36400", lLines(1))
        Assert.Contains("paper=36400x25700", lLines(2))
        Assert.All({lLines(0), lLines(4)}, Sub(l) Assert.Contains("paper=30480x20320" & vbTab & "zoom=100000" & vbTab & "fit=FIT", l))
        Dim lEx = Assert.Throws(Of DocuWorksException)(Sub() Call New DocuWorks().OpenDocument(lTiff, Nothing, Nothing, "key"))
        Assert.Equal("OpenDocument", lEx.MethodName)
    End Sub

    ' A one-client SMTP server on 127.0.0.1 that accepts user/secret through AUTH LOGIN or CRAM-MD5 and
    ' records each command line and the DATA.
    Friend Class TinySmtpServer
        Public ReadOnly Log As New List(Of String)
        Public Data As String = ""
        Public ReadOnly Port As Integer
        Public ReadOnly Done As Task
        Private ReadOnly mListener As New TcpListener(IPAddress.Loopback, 0)

        Public Sub New()
            mListener.Start()
            Port = CType(mListener.LocalEndpoint, IPEndPoint).Port
            Done = Task.Run(AddressOf Serve)
        End Sub

        Private Sub Serve()
            Using lClient As TcpClient = mListener.AcceptTcpClient()
                lClient.ReceiveTimeout = 5000
                Dim lIn As New StreamReader(lClient.GetStream, Encoding.ASCII)
                Dim lOut As New StreamWriter(lClient.GetStream, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
                Dim B64 = Function(s As String) Encoding.UTF8.GetString(Convert.FromBase64String(s))
                lOut.WriteLine("220 tiny")
                Do
                    Dim lLine As String = lIn.ReadLine()
                    If lLine Is Nothing Then Exit Do
                    Log.Add(lLine)
                    Dim lWords As String() = lLine.Split(" "c)
                    Select Case lWords(0).ToUpper
                        Case "EHLO" : lOut.WriteLine("250-tiny" & vbCrLf & "250 AUTH LOGIN CRAM-MD5")
                        Case "AUTH"
                            Dim lOk As Boolean
                            If lWords(1).ToUpper = "LOGIN" Then
                                If lWords.Length < 3 Then lOut.WriteLine("334 VXNlcm5hbWU6")
                                Dim lUser As String = B64(If(lWords.Length > 2, lWords(2), lIn.ReadLine()))
                                lOut.WriteLine("334 UGFzc3dvcmQ6")
                                lOk = lUser = "user" AndAlso B64(lIn.ReadLine()) = "secret"
                            Else
                                Dim lChallenge As String = "<1.2@tiny>"
                                lOut.WriteLine("334 " & Convert.ToBase64String(Encoding.ASCII.GetBytes(lChallenge)))
                                Dim lDigest = New HMACMD5(Encoding.ASCII.GetBytes("secret")).ComputeHash(Encoding.ASCII.GetBytes(lChallenge))
                                lOk = B64(lIn.ReadLine()) = "user " & String.Concat(lDigest.Select(Function(b) b.ToString("x2")))
                            End If
                            lOut.WriteLine(If(lOk, "235 ok", "535 refused"))
                        Case "DATA"
                            lOut.WriteLine("354 go")
                            Dim lData As New StringBuilder
                            Do
                                lLine = lIn.ReadLine()
                                If lLine Is Nothing OrElse lLine = "." Then Exit Do
                                lData.AppendLine(lLine)
                            Loop
                            Data = lData.ToString
                            lOut.WriteLine("250 queued")
                        Case "QUIT"
                            lOut.WriteLine("221 bye")
                            Exit Do
                        Case Else : lOut.WriteLine("250 ok")
                    End Select
                Loop
            End Using
            mListener.Stop()
        End Sub
    End Class

    Private Shared Function NewSmtp(ByVal vServer As TinySmtpServer, ByVal vAuth As SmtpClass.SmtpAuthMethod, ByVal vPassword As String) As SmtpClass
        Return New SmtpClass With {.SmtpServer = "127.0.0.1", .Port = vServer.Port, .AuthMethod = vAuth, .UserName = "user",
                                   .Password = vPassword, .SendTimeout = 5000, .ReceiveTimeout = 5000}
    End Function

    <Fact>
    Public Sub CramMd5UsesOnlyThatMechanismAndWrongPasswordFails()
        Dim lMail As New SmtpMailMessageClass With {.From = "from@example.com", .Body = "x"}
        lMail.To.Add("to@example.com")
        Dim lServer As New TinySmtpServer
        NewSmtp(lServer, SmtpClass.SmtpAuthMethod.CramMd5, "secret").Send(lMail)
        Assert.True(lServer.Done.Wait(10000))
        Assert.Equal("AUTH CRAM-MD5", lServer.Log.Single(Function(l) l.StartsWith("AUTH")))

        lServer = New TinySmtpServer
        Assert.ThrowsAny(Of Exception)(Sub() NewSmtp(lServer, SmtpClass.SmtpAuthMethod.CramMd5, "wrong").Send(lMail))
        Assert.True(lServer.Done.Wait(10000))
        Assert.DoesNotContain(lServer.Log, Function(l) l.StartsWith("MAIL"))
    End Sub
End Class
