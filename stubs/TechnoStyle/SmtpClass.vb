' Stand-in for the library's SMTP sender (SmtpClass, SmtpMailMessageClass): builds the mail and hands it on to MailKit.
Imports System.Net.Security
Imports MailKit.Net.Smtp
Imports MailKit.Security
Imports MimeKit

Namespace Global.TechnoStyle
    ''' <summary>
    ''' SmtpClass.Send copies a SmtpMailMessageClass into a MimeMessage: each address is parsed with
    ''' MailboxAddress.Parse, the Body becomes a plain-text part, and each attachment path is added
    ''' as a file. It then connects with the chosen SecureType, authenticates only for Login or
    ''' CramMd5, sends, and disconnects cleanly.
    ''' </summary>
    Public Class SmtpMailMessageClass
        Public Property From As String = ""
        Public Property [To] As New List(Of String)
        Public Property CC As New List(Of String)
        Public Property BCC As New List(Of String)
        Public Property Subject As String = ""
        Public Property Body As String = ""
        ''' <summary>Paths of the files to attach.</summary>
        Public Property Attachments As New List(Of String)
    End Class

    Public Class SmtpClass
        Public Enum SmtpSecureType
            None
            ''' <summary>STARTTLS after the greeting.</summary>
            Explicit
            ''' <summary>TLS from the connect.</summary>
            Implicit
        End Enum

        Public Enum SmtpAuthMethod
            None
            Login
            CramMd5
        End Enum

        Public Property SmtpServer As String = ""
        Public Property Port As Integer = 25
        Public Property SecureType As SmtpSecureType = SmtpSecureType.None
        ''' <summary>Accepts a certificate whose host name does not match; other certificate faults are still refused.</summary>
        Public Property NoCheckCertificateHostName As Boolean
        Public Property AuthMethod As SmtpAuthMethod = SmtpAuthMethod.None
        Public Property UserName As String = ""
        Public Property Password As String = ""
        ''' <summary>Milliseconds.</summary>
        Public Property SendTimeout As Integer = 100000
        ''' <summary>Milliseconds.</summary>
        Public Property ReceiveTimeout As Integer = 100000

        Public Sub Send(ByVal vMail As SmtpMailMessageClass)
            Dim lMessage As New MimeMessage
            lMessage.From.Add(MailboxAddress.Parse(vMail.From))
            For Each lAddress As String In vMail.To
                lMessage.To.Add(MailboxAddress.Parse(lAddress))
            Next
            For Each lAddress As String In vMail.CC
                lMessage.Cc.Add(MailboxAddress.Parse(lAddress))
            Next
            For Each lAddress As String In vMail.BCC
                lMessage.Bcc.Add(MailboxAddress.Parse(lAddress))
            Next
            lMessage.Subject = vMail.Subject
            Dim lBody As New BodyBuilder With {.TextBody = vMail.Body}
            For Each lFile As String In vMail.Attachments
                lBody.Attachments.Add(lFile)
            Next
            lMessage.Body = lBody.ToMessageBody()

            Using lClient As New SmtpClient
                ' MailKit has one timeout for reads and writes: the longer of the two is used.
                lClient.Timeout = Math.Max(SendTimeout, ReceiveTimeout)
                If NoCheckCertificateHostName Then
                    lClient.ServerCertificateValidationCallback = Function(s, c, ch, e) (e And Not SslPolicyErrors.RemoteCertificateNameMismatch) = SslPolicyErrors.None
                End If
                Dim lSecure As SecureSocketOptions = SecureSocketOptions.None
                If SecureType = SmtpSecureType.Explicit Then lSecure = SecureSocketOptions.StartTls
                If SecureType = SmtpSecureType.Implicit Then lSecure = SecureSocketOptions.SslOnConnect
                lClient.Connect(SmtpServer, Port, lSecure)
                Select Case AuthMethod
                    Case SmtpAuthMethod.Login
                        lClient.Authenticate(New SaslMechanismLogin(UserName, Password))
                    Case SmtpAuthMethod.CramMd5
                        lClient.Authenticate(New SaslMechanismCramMd5(UserName, Password))
                End Select
                lClient.Send(lMessage)
                lClient.Disconnect(True)
            End Using
        End Sub
    End Class
End Namespace
