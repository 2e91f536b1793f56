Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading.Tasks
Imports TechnoStyle.DocuWorksAPI

Public Class StepHostTests
    Private Shared Function NewFolder() As String
        Dim lFolder As String = Path.Combine(Path.GetTempPath(), "StepHostTests", Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(lFolder)
        Return lFolder
    End Function

    ' A 3-frame grey TIFF at 10 dpi, written by hand (libgdiplus cannot SaveAdd): 80×120, 120×80 and 80×120
    ' pixels, so 20320×30480 1/100 mm for the portrait frames.
    Private Shared Function MakeTiff(ByVal vFolder As String) As String
        Dim lPath As String = Path.Combine(vFolder, "scan.tif")
        Dim lSizes As Size() = {New Size(80, 120), New Size(120, 80), New Size(80, 120)}
        Dim lIfd As Integer = 8 + lSizes.Sum(Function(z) z.Width * z.Height)
        Using lOut As New BinaryWriter(File.Create(lPath))
            lOut.Write(New Byte() {&H49, &H49, 42, 0})
            lOut.Write(lIfd)
            Dim lData As Integer = 8
            For Each lSize As Size In lSizes
                lOut.Write(New Byte(lSize.Width * lSize.Height - 1) {})
            Next
            For lFrame As Integer = 0 To 2
                Dim lW As Integer = lSizes(lFrame).Width, lH As Integer = lSizes(lFrame).Height
                Dim lRational As Integer = lIfd + lFrame * 166 + 150
                Dim lEntries As Integer()() = {({256, 3, lW}), ({257, 3, lH}), ({258, 3, 8}), ({259, 3, 1}), ({262, 3, 1}), ({273, 4, lData}),
                    ({277, 3, 1}), ({278, 3, lH}), ({279, 4, lW * lH}), ({282, 5, lRational}), ({283, 5, lRational + 8}), ({296, 3, 2})}
                lOut.Write(CShort(lEntries.Length))
                For Each lEntry As Integer() In lEntries
                    lOut.Write(CShort(lEntry(0))) : lOut.Write(CShort(lEntry(1))) : lOut.Write(1)
                    If lEntry(1) = 3 Then lOut.Write(CShort(lEntry(2))) : lOut.Write(CShort(0)) Else lOut.Write(lEntry(2))
                Next
                lOut.Write(If(lFrame < 2, lIfd + (lFrame + 1) * 166, 0))
                lOut.Write(10) : lOut.Write(1) : lOut.Write(10) : lOut.Write(1)
                lData += lW * lH
            Next
        End Using
        Return lPath
    End Function

    Private Shared Function PageLines(ByVal vXdw As String) As String()
        Return File.ReadAllLines(vXdw).Skip(1).ToArray
    End Function

    <Fact>
    Public Sub DocuWorksSplitCreateMergeInsert()
        Dim lFolder As String = NewFolder()
        Dim lTiff As String = MakeTiff(lFolder)
        Dim lSplit As String() = DocuWorks.SplitImage(lTiff, lFolder)
        Assert.Equal(3, lSplit.Length)
        Assert.Equal(120, DocuWorks.ImageInformation(lSplit(1)).Width.Value)

        ' FITDEF: the portrait frames do not fit A4 (21000×29700), so B4 portrait; the landscape one B4 landscape.
        Dim lWhole As String = Path.Combine(lFolder, "whole.xdw")
        DocuWorks.CreateDocumentFromImageFile(lTiff, lWhole, New XDW_CREATE_OPTION_EX2)
        Dim lLines As String() = PageLines(lWhole)
        Assert.Equal(3, lLines.Length)
        Assert.Contains("paper=25700x36400", lLines(0))
        Assert.Contains("pixels=120x80", lLines(1))
        Assert.Contains("paper=36400x25700", lLines(1))

        ' USERDEF_FIT on A4 portrait: the landscape page is shrunk to the paper and turned by RotateAuto.
        Dim lOption As New XDW_CREATE_OPTION_EX2
        lOption.FitImage.Value = XDW_CREATE.XDW_CREATE_USERDEF_FIT
        lOption.Width.Value = 21000
        lOption.Height.Value = 29700
        lOption.Compress.En = "LOSSLESS"
        Dim lPage2 As String = Path.Combine(lFolder, "page2.xdw")
        DocuWorks.CreateDocumentFromImageFile(lSplit(1), lPage2, lOption)
        Dim lMerged As String = Path.Combine(lFolder, "merged.xdw")
        DocuWorks.MergeDocumentFiles({lPage2, lWhole}, lMerged)
        Dim lDoc As DocuWorksDocument = New DocuWorks().OpenDocument(lMerged, Nothing, Nothing, Nothing)
        Assert.Equal(4, lDoc.Info.Pages.Value)
        For Each lPage As DocuWorksPage In lDoc.Pages
            lPage.RotateAuto()
        Next
        lDoc.Pages.Insert(lDoc.Info.Pages.Value + 1, lPage2)
        lDoc.Save()
        lDoc.Close()
        lLines = PageLines(lMerged)
        Assert.Equal(5, lLines.Length)
        Assert.Contains("paper=21000x29700" & vbTab & "zoom=68898" & vbTab & "fit=USERDEF_FIT" & vbTab & "compress=LOSSLESS" & vbTab & "rotation=90", lLines(0))
        Assert.EndsWith("rotation=0", lLines(2))
        Assert.Contains("rotation=0", lLines(4))
        Assert.Contains("paper=21000x29700", lLines(4))

        Dim lEx = Assert.Throws(Of DocuWorksException)(Sub() Call New DocuWorks().OpenDocument(lTiff, Nothing, Nothing, "key"))
        Assert.Equal("OpenDocument", lEx.MethodName)
        Directory.Delete(lFolder, True)
    End Sub

    ' A one-client SMTP server on 127.0.0.1 that accepts user/secret through AUTH LOGIN or CRAM-MD5 and
    ' records each command line and the DATA.
    Private Class TinySmtpServer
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
    Public Sub SendWithLoginReachesServer()
        Dim lServer As New TinySmtpServer
        Dim lFile As String = Path.Combine(NewFolder(), "添付.txt")
        File.WriteAllText(lFile, "attached")
        Dim lMail As New SmtpMailMessageClass With {.From = "from@example.com", .Subject = "件名", .Body = "本文です"}
        lMail.To.Add("to@example.com")
        lMail.BCC.Add("bcc@example.com")
        lMail.Attachments.Add(lFile)
        NewSmtp(lServer, SmtpClass.SmtpAuthMethod.Login, "secret").Send(lMail)
        Assert.True(lServer.Done.Wait(10000))
        Assert.Contains(lServer.Log, Function(l) l.StartsWith("AUTH LOGIN"))
        Assert.Contains(lServer.Log, Function(l) l.Contains("<bcc@example.com>"))
        Dim lMessage = MimeKit.MimeMessage.Load(New MemoryStream(Encoding.UTF8.GetBytes(lServer.Data)))
        Assert.Equal("件名", lMessage.Subject)
        Assert.Equal("本文です", lMessage.TextBody.TrimEnd())
        Assert.Equal("添付.txt", lMessage.Attachments.Single().ContentDisposition.FileName)
    End Sub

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
