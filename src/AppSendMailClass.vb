' Sends an email for the current step. It looks up the named mail server in gConfig, checks the
' required fields, builds an SmtpMailMessageClass from macro-expanded fields, adds attachments,
' configures an SmtpClass from the server settings and sends. The outcome is stored under the
' step's name in mData as a ProcResult: true on success, false on any exception. This is the same
' by-name lookup this step itself uses to read a conversion step's result. Every error leaves as
' an AppException whose title carries the step's name.
Imports BelvoRo.DocuWorks
Imports System.Runtime.CompilerServices
Imports System.IO

Public Class AppSendMailClass
    Inherits AppBaseFunctionClass

    Public Sub New(vAppExec As AppExecClass, ByVal vBatchKey As String, ByVal vCurrent As TreeDBClass, ByVal vData As AppDataManagerClass, ByVal vFileList As AppFileListClass, ByVal vMsg As MessageControlClass, ByVal vProcLevel As Integer, ByVal vParent As Object)
        MyBase.New(vAppExec, vBatchKey, vCurrent, vData, vFileList, vMsg, vProcLevel, vParent)
    End Sub


    ' メール送信処理実行
    Public Overrides Sub Exec()
        Try
            ' Expanded up front; it is used only when the target is not XdwFile and the timing is
            ' not Schedule.
            Dim filePath As String = ParseMacro("{%GET(FullPathFileName)}")

            Dim serverSettingName As String = mCurrent.Thread("cboSendMailSmtpServer").DataValue("SelectedValue")
            ' The server is found by matching the selected setting name against each server
            ' entry's Text.
            Dim setting As TreeDBClass = gConfig.Thread("Home").Thread("MailServerList").SearchEx(serverSettingName, "Text")
            If setting Is Nothing Then
                Throw New Exception("メール送信処理のメールサーバー設定名に指定されたメールサーバー設定(" & serverSettingName & ")が見つかりません。")
            End If

            ' Checks the raw, unexpanded To and From texts, so a field holding only a macro passes
            ' even if it expands to nothing.
            CheckError()

            Dim msg As New SmtpMailMessageClass
            msg.From = ParseMacro(mCurrent.Thread("txtSendMailFrom").DataValue("Text"))
            msg.Subject = ParseMacro(mCurrent.Thread("txtSendMailSubject").DataValue("Text"))
            msg.Body = ParseMacro(mCurrent.Thread("txtSendMailBody").DataValue("Text"))

            ' These are comma-separated lists and empty parts are skipped, so "A,,B" adds two
            ' recipients and an empty field adds none.
            Dim toAddresses As String() = ParseMacro(mCurrent.Thread("txtSendMailTo").DataValue("Text")).Split(",")      'TO
            Dim ccAddresses As String() = ParseMacro(mCurrent.Thread("txtSendMailCc").DataValue("Text")).Split(",")      'CC
            Dim bccAddresses As String() = ParseMacro(mCurrent.Thread("txtSendMailBcc").DataValue("Text")).Split(",")      'BCC

            For Each address In toAddresses
                If address <> "" Then
                    msg.To.Add(address)
                End If
            Next

            For Each address In ccAddresses
                If address <> "" Then
                    msg.CC.Add(address)
                End If
            Next

            For Each address In bccAddresses
                If address <> "" Then
                    msg.BCC.Add(address)
                End If
            Next

            ' Under Schedule timing with a target other than XdwFile, nothing is attached.
            If mCurrent.Thread("cboSendMailAttachFile").DataValue("SelectedValue") = "Attach" Then
                If mCurrent.Thread("cboSendMailTarget").DataValue("SelectedValue") = "XdwFile" Then
                    Dim settingName As String = mCurrent.Thread("cboSendMailTargetSetting").DataValue("SelectedValue")
                    ' Converted files can be attached only if the named conversion step recorded
                    ' success.
                    If mData.GetProcResultByName(settingName) = False Then
                        Throw New Exception("DoucuWorks文書変換でエラーが発生したためファイル添付できません。メール送信を中止します。")
                    End If
                    Dim files As ArrayList = mData.GetConvertXdwTempFilesByName(settingName)
                    If mCurrent.Thread("cboSendMailTiming").DataValue("SelectedValue") = "Schedule" Then
                        ' Schedule timing attaches every file the conversion produced; otherwise
                        ' only the last one in the list is attached, for example the third of
                        ' three.
                        For Each str As String In files
                            msg.Attachments.Add(str)
                        Next
                    Else
                        msg.Attachments.Add(files(files.Count - 1))
                    End If

                ElseIf mCurrent.Thread("cboSendMailTiming").DataValue("SelectedValue") <> "Schedule" Then
                    If File.Exists(filePath) = False Then
                        Throw New Exception("ファイル添付に指定された対象ファイルが存在しません。メール送信設定は、ファイル移動や削除の前に行うよう設定してください。")
                    End If
                    msg.Attachments.Add(filePath)
                End If

            End If


            Dim smtp As New SmtpClass
            smtp.SendTimeout = 30000
            smtp.ReceiveTimeout = 30000

            With setting.Thread("MailServerType")

                ' TryParse writes straight into smtp.Port; text such as "25a" fails and stops the
                ' send.
                If Integer.TryParse(.Thread("txtMailServerSmtpPort").DataValue("Text"), smtp.Port) = False Then
                    Throw New Exception("メールサーバー設定(" & serverSettingName & ")のポートは数字を入力してください。")
                End If

                ' STARTTLS maps to Explicit and TLS/SSL to Implicit; any other value leaves
                ' SecureType as SmtpClass set it.
                If .Thread("cboMailServerSecureType").DataValue("SelectedValue") = "STARTTLS" Then
                    smtp.SecureType = SmtpClass.SmtpSecureType.Explicit
                ElseIf .Thread("cboMailServerSecureType").DataValue("SelectedValue") = "TLS/SSL" Then
                    smtp.SecureType = SmtpClass.SmtpSecureType.Implicit
                End If

                ' A server setting without this check-box node counts as False.
                Dim check As String = If(.Exists("chkMailServerNoCheckHost"), .Thread("chkMailServerNoCheckHost").DataValue("Checked"), "False")
                smtp.NoCheckCertificateHostName = check = "True"

                smtp.SmtpServer = ParseMacro(.Thread("txtMailServerSmtpServer").DataValue("Text"))

                If .Thread("chkMailServerSmtpAuth").DataValue("Checked") = "True" Then
                    If .Thread("cboMailServerSmtpAuthMode").DataValue("SelectedValue") = "CramMd5" Then
                        smtp.AuthMethod = SmtpClass.SmtpAuthMethod.CramMd5
                    Else
                        smtp.AuthMethod = SmtpClass.SmtpAuthMethod.Login
                    End If
                    smtp.UserName = .Thread("txtMailServerSmtpAuthUser").DataValue("Text")
                    ' The password is stored encrypted in the setting and is decrypted here with
                    ' the key constant from AppMacroClass.
                    smtp.Password = CryptRc4Class.DecryptString(.Thread("txtMailServerSmtpAuthPassword").DataValue("Text"), AppMacroClass.SMTP_PASS)
                Else
                    smtp.AuthMethod = SmtpClass.SmtpAuthMethod.None
                End If
            End With

            ' Port and security mode must agree: 465 rejects Explicit, and 25 or 587 reject
            ' Implicit; other ports accept either.
            If smtp.Port = 465 AndAlso smtp.SecureType = SmtpClass.SmtpSecureType.Explicit Then
                Throw New Exception("ポート 465 を指定した時は STARTTLS を指定できません。SMTP over TLS/SSL を指定してください。")
            End If
            If smtp.Port = 25 OrElse smtp.Port = 587 Then
                If smtp.SecureType = SmtpClass.SmtpSecureType.Implicit Then
                    Throw New Exception("ポート 25 または 587 を指定した時は SMTP over TLS/SSL を指定できません。STARTTLS を指定してください。")
                End If
            End If

            smtp.Send(msg)

            mMsg.MessageOut("メール送信[" & ProcName & "] メールを送信しました。", "正常")
            ' Recorded only after Send returns, so a failed send records False in the handlers
            ' below instead.
            mData.AddObjectByName(ProcName, True, AppDataManagerClass.enumObjectTypeByName.ProcResult)

        Catch ex As AppException
            mData.AddObjectByName(ProcName, False, AppDataManagerClass.enumObjectTypeByName.ProcResult)
            ' Puts the step name in front of the existing title, so the original title text is
            ' kept after it.
            ex.TitleMessage = ProcName & "でエラー発生。" & ex.TitleMessage
            Throw ex
        Catch ex As Exception
            mData.AddObjectByName(ProcName, False, AppDataManagerClass.enumObjectTypeByName.ProcResult)
            Throw New AppException(ex.Message) With {
            .TitleMessage = ProcName & "でエラー発生。"
        }
        End Try

    End Sub


    Private Sub CheckError()

        ' Trim makes fields that hold only whitespace count as empty.
        If Trim(mCurrent.Thread("txtSendMailTo").DataValue("Text")) = "" Then
            Throw New Exception("宛先が入力されていません。")
        End If

        If Trim(mCurrent.Thread("txtSendMailFrom").DataValue("Text")) = "" Then
            Throw New Exception("送信元が入力されていません。")
        End If

    End Sub

End Class
