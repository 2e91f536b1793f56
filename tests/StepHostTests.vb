Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading.Tasks

Public Class StepHostTests
    Inherits MainWindowTestBase

    Private Shared Function NewFolder() As String
        ' A 32-digit GUID with no hyphens gives each test its own empty folder under the temp
        ' directory, so watch and output folders never share files between runs.
        Dim lFolder As String = Path.Combine(Path.GetTempPath(), "StepHostTests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(lFolder)
        Return lFolder
    End Function

    ' A 3-frame TIFF at 10 dpi: 80×120, 120×80 and 80×120 pixels (20320×30480 1/100 mm for the portrait frames).
    Private Shared Function MakeTiff(ByVal vFolder As String) As String
        Dim lPath As String = Path.Combine(vFolder, "scan.tif")
        ' At 10 dpi an 80-pixel side is 8 inches, which is 8 × 2540 = 20320 hundredths of a
        ' millimetre, and 120 pixels gives 30480, the heights and widths the page assertions are
        ' built on.
        Dim lFrames As Bitmap() = {New Bitmap(80, 120), New Bitmap(120, 80), New Bitmap(80, 120)}
        For Each lFrame As Bitmap In lFrames
            lFrame.SetResolution(10, 10)
        Next
        DocuWorks.SaveTiff(lPath, lFrames)
        Return lPath
    End Function

    Private Shared Function PageLines(ByVal vXdw As String) As String()
        ' The first line of the .xdw is dropped, so the remaining lines are one per page and the
        ' tests can count and index them directly.
        Return File.ReadAllLines(vXdw).Skip(1).ToArray
    End Function

    <Fact>
    Public Sub BatchConvertsTiffToA4DocumentAndMailsItWithLogin()
        Dim lIn As String = NewFolder(), lOut As String = NewFolder()
        MakeTiff(lIn)
        Dim lServer As New TinySmtpServer
        Dim lHome As TreeDBClass = Node(gConfig, "Home", "HomeType", "共通設定", "chkCommonEndQuestion", "Checked", "False")
        ' The server entry is named "tiny", which the mail step selects by that name below, and
        ' its port is the one the in-process server was bound to.
        Node(Node(lHome, "MailServerList", "MailServerListType", "メールサーバー設定"), "MailServer", "MailServerType", "tiny",
             "txtMailServerSmtpServer", "Text", "127.0.0.1", "txtMailServerSmtpPort", "Text", lServer.Port.ToString,
             "cboMailServerSecureType", "SelectedValue", "None", "chkMailServerSmtpAuth", "Checked", "True",
             "cboMailServerSmtpAuthMode", "SelectedValue", "Login", "txtMailServerSmtpAuthUser", "Text", "user",
             "txtMailServerSmtpAuthPassword", "Text", CryptRc4Class.CryptString("secret", AppMacroClass.SMTP_PASS))
        Dim lBatch As TreeDBClass = AddBatch("Batch", "バッチ1")
        ' The watch pattern "*.tif;" matches the scan.tif written above.
        AddWatchFolder(lBatch.Thread("BatchType"), lIn, "*.tif;", "しない")
        ' Auto-rotation is on here, which is what turns the landscape middle frame to rotation=90
        ' in the assertions.
        Node(lBatch, "ConvertXdw", "ConvertXdwType", "DocuWorks文書変換1", "txtConvertXdwToFolder", "Text", lOut,
             "chkConvertXdwRename", "Checked", "False", "chkConvertXdwSizeFile", "Checked", "False", "chkConvertXdwAutoRotation", "Checked", "True",
             "cboConvertXdwSizePattern", "SelectedValue", "DefinitionSize", "cboConvertXdwSizeSelect", "SelectedValue", "A4",
             "cboConvertXdwCompress", "SelectedValue", "NORMAL", "cboConvertXdwOverlap", "SelectedValue", "AddSeqNo")
        ' The target setting names the conversion step "DocuWorks文書変換1", so the attachment is that
        ' step's output, scan.xdw.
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
        ' 29700 / 30480 is 0.9744094, and scaled by 100000 that rounds to the 97441 expected on
        ' every page.
        Assert.All(lLines, Sub(l) Assert.Contains("paper=21000x29700" & vbTab & "zoom=97441" & vbTab & "fit=USERDEF", l))
        ' Each page's rotation is the last tab-separated field of its line.
        Assert.Equal({"rotation=0", "rotation=90", "rotation=0"}, lLines.Select(Function(l) l.Substring(l.LastIndexOf(vbTab) + 1)).ToArray)
        ' Waiting on Done both bounds the test to 10 seconds and ensures Log and Data, written on
        ' the server thread, are complete before they are read.
        Assert.True(lServer.Done.Wait(10000))
        Assert.Contains(lServer.Log, Function(l) l.StartsWith("AUTH LOGIN"))
        ' The captured DATA text is parsed back into a MIME message, so subject, body and
        ' attachment name are checked after decoding.
        Dim lMessage = MimeKit.MimeMessage.Load(New MemoryStream(Encoding.UTF8.GetBytes(lServer.Data)))
        Assert.Equal("件名", lMessage.Subject)
        Assert.Equal("本文です", lMessage.TextBody.TrimEnd())
        Assert.Equal("scan.xdw", lMessage.Attachments.Single().ContentDisposition.FileName)
    End Sub

    <Fact>
    Public Sub FitSizeConvertsATiffWholeWithoutSplittingIt()
        Dim lIn As String = NewFolder(), lOut As String = NewFolder()
        ' The file is renamed to .tiff so that only the "*.tiff;" watch pattern below can pick it
        ' up.
        File.Move(MakeTiff(lIn), Path.Combine(lIn, "scan.tiff"))
        Dim lBatch As TreeDBClass = AddBatch("Batch", "バッチ1")
        AddWatchFolder(lBatch.Thread("BatchType"), lIn, "*.tiff;", "しない")
        Node(lBatch, "ConvertXdw", "ConvertXdwType", "DocuWorks文書変換1", "txtConvertXdwToFolder", "Text", lOut,
             "chkConvertXdwRename", "Checked", "False", "chkConvertXdwSizeFile", "Checked", "False", "chkConvertXdwAutoRotation", "Checked", "False",
             "cboConvertXdwSizePattern", "SelectedValue", "FITDEF", "cboConvertXdwCompress", "SelectedValue", "NORMAL", "cboConvertXdwOverlap", "SelectedValue", "AddSeqNo")

        gFormMain.Show()
        gFormMain.RunBatch("Batch")
        Application.DoEvents()
        gFormMain.Close()

        ' The third tab-separated field carries the frame index, so three pages with frames 0, 1
        ' and 2 show the whole TIFF went into one document.
        Assert.Equal({"frame=0", "frame=1", "frame=2"}, PageLines(Path.Combine(lOut, "scan.xdw")).Select(Function(l) l.Split(vbTab)(2)).ToArray)
    End Sub

    ' A one-client SMTP server on 127.0.0.1 that accepts user/secret through AUTH LOGIN and
    ' records each command line and the DATA.
    Friend Class TinySmtpServer
        Public ReadOnly Log As New List(Of String)
        Public Data As String = ""
        Public ReadOnly Port As Integer
        Public ReadOnly Done As Task
        ''' <summary>
        ''' Port 0 lets the system choose a free port, and the chosen one is read back in the
        ''' constructor.
        ''' </summary>
        Private ReadOnly mListener As New TcpListener(IPAddress.Loopback, 0)

        Public Sub New()
            mListener.Start()
            Port = CType(mListener.LocalEndpoint, IPEndPoint).Port
            ' The listener is already started, so a client connecting before Serve reaches
            ' AcceptTcpClient waits in the backlog instead of being refused.
            Done = Task.Run(AddressOf Serve)
        End Sub

        Private Sub Serve()
            Using lClient As TcpClient = mListener.AcceptTcpClient()
                ' With a 5000 ms timeout, a client that goes quiet makes ReadLine throw instead of
                ' blocking the task forever.
                lClient.ReceiveTimeout = 5000
                Dim lIn As New StreamReader(lClient.GetStream, Encoding.ASCII)
                Dim lOut As New StreamWriter(lClient.GetStream, Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
                ' The AUTH values arrive base64-encoded, and B64 turns them back into UTF-8 text.
                Dim B64 = Function(s As String) Encoding.UTF8.GetString(Convert.FromBase64String(s))
                lOut.WriteLine("220 tiny")
                Do
                    Dim lLine As String = lIn.ReadLine()
                    If lLine Is Nothing Then Exit Do
                    Log.Add(lLine)
                    Dim lWords As String() = lLine.Split(" "c)
                    Select Case lWords(0).ToUpper
                        ' The "250-" line continues the reply and the "250 " line ends it,
                        ' advertising AUTH LOGIN as the only mechanism.
                        Case "EHLO" : lOut.WriteLine("250-tiny" & vbCrLf & "250 AUTH LOGIN")
                        Case "AUTH"
                            ' A bare "AUTH LOGIN" gets a prompt and the username is read from the
                            ' next line, and a third word is taken as the username sent up front.
                            If lWords.Length < 3 Then lOut.WriteLine("334 VXNlcm5hbWU6")
                            Dim lUser As String = B64(If(lWords.Length > 2, lWords(2), lIn.ReadLine()))
                            lOut.WriteLine("334 UGFzc3dvcmQ6")
                            ' Login succeeds only when both the username and the password decode
                            ' to the expected values.
                            Dim lOk As Boolean = lUser = "user" AndAlso B64(lIn.ReadLine()) = "secret"
                            lOut.WriteLine(If(lOk, "235 ok", "535 refused"))
                        Case "DATA"
                            lOut.WriteLine("354 go")
                            Dim lData As New StringBuilder
                            Do
                                lLine = lIn.ReadLine()
                                ' A line holding only "." ends the message, as does a closed
                                ' connection.
                                If lLine Is Nothing OrElse lLine = "." Then Exit Do
                                lData.AppendLine(lLine)
                            Loop
                            Data = lData.ToString
                            lOut.WriteLine("250 queued")
                        Case "QUIT"
                            lOut.WriteLine("221 bye")
                            Exit Do
                        ' MAIL FROM, RCPT TO and any other command are simply acknowledged with
                        ' 250.
                        Case Else : lOut.WriteLine("250 ok")
                    End Select
                Loop
            End Using
            ' The listener is stopped after the first client, so the server handles exactly one
            ' connection.
            mListener.Stop()
        End Sub
    End Class
End Class
