' Event handlers for a settings form that keep dependent controls enabled or disabled to match the
' checkbox and combo box that govern them, manage the list of watched folders, open folder and
' file pickers, and send a test mail. The controls themselves are the only shared state. Several
' handlers call other handlers directly with Nothing arguments so that dependent controls match
' the current state at once. Each handler catches its own exceptions and passes them to
' ErrorMessage, so a failure is reported instead of escaping the UI event.
Imports BelvoRo.Control

Partial Public Class FormConfig
    Inherits System.Windows.Forms.Form

#Region "フォーム全体のイベント"
    ''' <summary>
    ''' 出力終了時間テキストボックスがフォーカスを得た時に
    ''' テキストを選択する
    ''' </summary>
    Private Sub txtOutEndTime_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtOutEndTime.Enter
        Try
            ' Selecting all the text when the box gets focus means typing replaces the whole end
            ' time instead of being inserted into it.
            txtOutEndTime.SelectAll()                           ' テキスト選択
        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub
#End Region

#Region "各フォームのイベント"
    ''' <summary>
    ''' ファイル検索で追加ボタンをクリックされた時に
    ''' 検索対象にフォルダを追加する
    ''' </summary>
    Private Sub btnWatchFolderAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWatchFolderAdd.Click
        ' Builds one row for livWatchFolder: the folder path is the message text, and it is
        ' appended at the tail of the list (index -1). The row is registered with the controller
        ' under the tab caption and the list's name, and the sub-items are set before MessageOut
        ' is called with the folder path.
        Try
            'メッセージコントローラー作成
            Dim mes_ctrl As New MessageControlClass With {
                .Form = Me
            }

            '新メッセージ作成
            Dim msg = New ListViewMessage(livWatchFolder, "", ListViewMessage.eListSequence.Tail, -1) With {
                .NameOfMessage = "Folder"
            }
            'メッセージコントローラー登録
            mes_ctrl.RegisterObject("ファイル検索", livWatchFolder.Name, msg)
            ' The sub-item keys "File" and "UnderFolder" must match the keys that
            ' livWatchFolder_SelectedIndexChanged reads back, or selecting the row will not
            ' restore the inputs.
            msg.SetSubItemMessage("File", txtWatchFolderSearchFile.Text)
            ' The checkbox is stored as text. Only "する" is turned back into a checked state when
            ' the row is selected, so both strings written here must stay in step with that
            ' comparison.
            If chkWatchUnderFolder.Checked Then
                msg.SetSubItemMessage("UnderFolder", "する")
            Else
                msg.SetSubItemMessage("UnderFolder", "しない")
            End If
            ' This only clears the local variable; the object already passed to RegisterObject is
            ' not touched by this line.
            msg = Nothing

            '出力
            mes_ctrl.MessageOut(txtWatchFolder.Text, "ファイル検索", txtWatchFolder.Text)

        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    ''' <summary>
    ''' ファイル検索で削除ボタンをクリックされた時に
    ''' 検索対象にフォルダを削除する
    ''' </summary>
    Private Sub btnWatchFolderDel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWatchFolderDel.Click
        Try
            'ファイル検索タブのフォルダ検索対象一覧からフォルダを消す
            With livWatchFolder
                ' Removes every selected row. With nothing selected the list is left unchanged.
                For Each itmItem As System.Windows.Forms.ListViewItem In .SelectedItems
                    .Items.Remove(itmItem)
                Next

            End With

        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    ''' <summary>
    ''' ファイル検索で参照ボタンをクリックされた時に
    ''' フォルダブラウザを表示し、選択したフォルダを
    ''' テキストボックスにセットする
    ''' </summary>
    Private Sub btnWatchFolderRef_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnWatchFolderRef.Click
        Try
            'フォルダブラウザでフォルダを選択させる
            Dim fbd As New FolderBrowserDialog

            'フォルダ参照タイトル
            fbd.Description = "フォルダを指定してください。"
            'ルートの場所
            fbd.RootFolder = Environment.SpecialFolder.Desktop
            '新しいフォルダの作成
            fbd.ShowNewFolderButton = True

            ' Only OK copies the chosen path; Cancel leaves the previous text in the box.
            If fbd.ShowDialog(Me) = DialogResult.OK Then
                txtWatchFolder.Text = fbd.SelectedPath
            End If

        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    ''' <summary>
    ''' ファイル検索で追加一覧が選択された時に
    ''' フォルダ名をテキストに設定する
    ''' </summary>
    Private Sub livWatchFolder_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles livWatchFolder.SelectedIndexChanged
        Try
            With livWatchFolder
                ' When several rows are selected, each one overwrites the same three inputs, so
                ' the last row enumerated is what stays shown.
                For Each itmItem As ListViewItem In .SelectedItems
                    txtWatchFolder.Text = itmItem.Text
                    txtWatchFolderSearchFile.Text = itmItem.SubItems("File").Text
                    ' Any text other than exactly "する", including an empty sub-item, unchecks the
                    ' box.
                    If itmItem.SubItems("UnderFolder").Text = "する" Then
                        chkWatchUnderFolder.Checked = True
                    Else
                        chkWatchUnderFolder.Checked = False
                    End If
                Next
            End With

        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    Private Sub cboConvertXdwSizePattern_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboConvertXdwSizePattern.SelectedIndexChanged
        Try
            'サイズパターンの選択が「範囲選択」の時に範囲選択のコンボボックスを有効にする
            Dim strValue As String
            ' SelectedValue can arrive as a KeyValuePair or as a plain string, so the key is taken
            ' in the first case to compare both forms the same way.
            If TypeOf cboConvertXdwSizePattern.SelectedValue Is KeyValuePair(Of String, String) Then
                strValue = CType(cboConvertXdwSizePattern.SelectedValue, KeyValuePair(Of String, String)).Key
            Else
                strValue = CType(cboConvertXdwSizePattern.SelectedValue, String)
            End If
            ' Only "DefinitionSize" enables the range-selection label and combo.
            If strValue = "DefinitionSize" Then
                lblConvertXdwSizeSelect.Enabled = True
                cboConvertXdwSizeSelect.Enabled = True
            Else
                lblConvertXdwSizeSelect.Enabled = False
                cboConvertXdwSizeSelect.Enabled = False
            End If

            'サイズパターンが「範囲選択」「近似用紙」の時のみ指定ファイルを設定する
            If strValue = "DefinitionSize" _
                Or strValue = "NearSize" Then
                ' Enabling the checkbox alone does not change the label and textbox it governs.
                ' Calling its handler syncs them to its current Checked state; for example,
                ' NearSize with the box checked enables both, and with it unchecked keeps both
                ' disabled.
                chkConvertXdwSizeFile.Enabled = True
                chkConvertXdwSizeFile_CheckedChanged(chkConvertXdwSizeFile, Nothing)
            Else
                ' For any other pattern all three file controls are disabled, while the checkbox's
                ' Checked value is kept for when a qualifying pattern is chosen again.
                chkConvertXdwSizeFile.Enabled = False
                txtConvertXdwSizeFile.Enabled = False
                lblConvertXdwSizeFile.Enabled = False
            End If

        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    Private Sub chkConvertXdwRename_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkConvertXdwRename.CheckedChanged
        Try
            If chkConvertXdwRename.Checked Then
                'チェックされた時に有効
                txtConvertXdwRename.Enabled = True
            Else
                txtConvertXdwRename.Enabled = False
            End If

        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    ''' <summary>
    ''' Also called directly from the size-pattern handler with e as Nothing, which works because
    ''' neither sender nor e is read.
    ''' </summary>
    Private Sub chkConvertXdwSizeFile_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkConvertXdwSizeFile.CheckedChanged
        Try
            If chkConvertXdwSizeFile.Checked Then
                lblConvertXdwSizeFile.Enabled = True
                txtConvertXdwSizeFile.Enabled = True
            Else
                lblConvertXdwSizeFile.Enabled = False
                txtConvertXdwSizeFile.Enabled = False
            End If

        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    Private Sub cboSendMailTarget_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSendMailTarget.SelectedIndexChanged
        Try
            ' A KeyValuePair value is skipped outright, so the enable logic below only runs once
            ' SelectedValue is a plain string.
            If TypeOf cboSendMailTarget.SelectedValue Is KeyValuePair(Of String, String) Then
                Exit Sub
            End If

            ' While the attach combo is "None", the target combo is left as it is.
            If cboSendMailAttachFile.SelectedValue = "None" Then
                Exit Sub
            End If

            '変換後ファイルの添付が選択された時に
            If cboSendMailTarget.SelectedValue = "XdwFile" Then
                '変換設定が作成されていなかったら作成するよう促す
                If cboSendMailTargetSetting.Items.Count = 0 Then
                    ' The TreeView node tag decides which message is shown. Outside the
                    ' "SendMailType" node, the attach choice is also reset to "None".
                    If TreeView1.SelectedNode.Tag = "SendMailType" Then
                        MsgBox("変換後ファイルの添付はDocuWorks文書変換が存在する場合に選択できます。")
                        ' Changing SelectedValue here raises this handler again with "TargetFile",
                        ' which skips the XdwFile block and disables cboSendMailTargetSetting.
                        cboSendMailTarget.SelectedValue = "TargetFile"
                    Else
                        MsgBox("スケジュール毎のメール送信の添付はDocuWorks文書変換が存在する場合に選択できます。")
                        cboSendMailTarget.SelectedValue = "TargetFile"
                        ' Setting "None" raises cboSendMailAttachFile_SelectedIndexChanged, whose
                        ' Else branch disables both target combos.
                        cboSendMailAttachFile.SelectedValue = "None"
                    End If
                Else
                    '1件目を選択する
                    cboSendMailTargetSetting.SelectedIndex = 0
                End If
            End If

            'コンボボックスの有効/無効を変更
            If cboSendMailTarget.SelectedValue = "XdwFile" Then
                ' This check reads the value after any reset above. For example, a rejected
                ' XdwFile has already become "TargetFile" here, so the setting combo ends up
                ' disabled.
                cboSendMailTargetSetting.Enabled = True
            Else
                cboSendMailTargetSetting.Enabled = False
            End If


        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    Private Sub cboSendMailAttachFile_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboSendMailAttachFile.SelectedIndexChanged
        Try
            If TypeOf cboSendMailAttachFile.SelectedValue Is KeyValuePair(Of String, String) Then
                Exit Sub
            End If

            ' Only "Attach" enables the target combos; every other value falls to the Else branch,
            ' which disables both.
            If cboSendMailAttachFile.SelectedValue = "Attach" Then
                'メール送信画面からの場合
                If TreeView1.SelectedNode.Tag = "SendMailType" Then
                    cboSendMailTarget.Enabled = True
                    ' On the "SendMailType" node the target combo is enabled and the target
                    ' handler is run directly, so its XdwFile checks apply to whatever target is
                    ' already selected.
                    cboSendMailTarget_SelectedIndexChanged(Nothing, Nothing)
                    Exit Sub
                End If

                '変換文書添付が選択された時に
                If cboSendMailTargetSetting.Items.Count = 0 Then
                    '変換設定が作成されていなかったら作成するよう促す
                    MsgBox("スケジュール毎のメール送信の添付はDocuWorks文書変換が存在する場合に選択できます。")
                    cboSendMailAttachFile.SelectedValue = "None"
                    ' Index -1 clears both combos so nothing stale stays selected once attaching
                    ' is refused.
                    cboSendMailTarget.SelectedIndex = -1
                    cboSendMailTargetSetting.SelectedIndex = -1
                    cboSendMailTarget.Enabled = False
                Else
                    cboSendMailTarget.Enabled = True
                    cboSendMailTarget.SelectedValue = "XdwFile"
                    ' Setting SelectedValue only raises the target handler when the value actually
                    ' changes. The direct call makes the XdwFile checks and enabling run even when
                    ' XdwFile was already selected.
                    cboSendMailTarget_SelectedIndexChanged(Nothing, Nothing)
                End If
            Else
                '無効にする
                cboSendMailTarget.Enabled = False
                cboSendMailTargetSetting.Enabled = False
            End If

        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    Private Sub chkNotifySound_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNotifySound.CheckedChanged
        Try
            ' The file path, its browse button and the apply-to-all option are usable only while
            ' sound playback is checked.
            If chkNotifySound.Checked Then
                'チェックされた時に有効
                txtNotifySound.Enabled = True
                btnNotifySoundRef.Enabled = True
                chkNotifySoundAll.Enabled = True
            Else
                txtNotifySound.Enabled = False
                btnNotifySoundRef.Enabled = False
                chkNotifySoundAll.Enabled = False
            End If
        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    Private Sub chkNotifyBalloon_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNotifyBalloon.CheckedChanged
        Try
            If chkNotifyBalloon.Checked Then
                'チェックされた時に有効
                lblNotifyBalloonMessage.Enabled = True
                txtNotifyBalloonMessage.Enabled = True
            Else
                lblNotifyBalloonMessage.Enabled = False
                txtNotifyBalloonMessage.Enabled = False
            End If
        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    Private Sub chkNotifyWindowDispTime_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNotifyWindowDispTime.CheckedChanged
        Try
            If chkNotifyWindowDispTime.Checked Then
                'チェックされた時に有効
                txtNotifyWindowDispTime.Enabled = True
                lblNotifyWindowDispTime.Enabled = True
            Else
                txtNotifyWindowDispTime.Enabled = False
                lblNotifyWindowDispTime.Enabled = False
            End If
        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    Private Sub chkNotifyWindow_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkNotifyWindow.CheckedChanged
        Try
            If chkNotifyWindow.Checked Then
                'チェックされた時に有効
                chkNotifyWindowDispTime.Enabled = True
                lblNotifyWindowMessage.Enabled = True
                txtNotifyWindowMessage.Enabled = True
                ' Calling the display-time handler restores the time textbox and label to the
                ' display-time checkbox's own state. Without it they would stay disabled after the
                ' window option is turned back on.
                chkNotifyWindowDispTime_CheckedChanged(Nothing, Nothing)
            Else
                ' Turning the window option off disables the display-time controls whatever the
                ' display-time checkbox holds, and that checkbox keeps its Checked value.
                lblNotifyWindowDispTime.Enabled = False
                chkNotifyWindowDispTime.Enabled = False
                txtNotifyWindowDispTime.Enabled = False
                lblNotifyWindowMessage.Enabled = False
                txtNotifyWindowMessage.Enabled = False
            End If
        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    ''' <summary>
    ''' サウンド再生の参照ボタンが押された時に
    ''' サウンドファイルを選択する
    ''' </summary>
    Private Sub btnNotifySoundRef_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnNotifySoundRef.Click
        Try
            ' The picker starts in the folder that holds the running assembly and suggests
            ' "Sound01.wav", with a filter for .wav files plus an all-files choice.
            Dim strInitDir As String = IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location)
            SelectFile(txtNotifySound, strInitDir, "Sound01.wav", "WAVファイル(*.wav;)|*.wav;|すべてのファイル(*.*)|*.*")
        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    ''' <summary>
    ''' テスト送信がクリックされた時に
    ''' 入力された設定でテストメールを送信する
    ''' </summary>
    Private Sub btnMailServerTestSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMailServerTestSend.Click
        Try
            ' The default button is Button2 (No), so pressing Enter on the prompt cancels the
            ' send.
            If MessageBoxEx.Show(Me, "テストメールを送信します。よろしいですか？", "eDocMonitor2", _
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                            MessageBoxDefaultButton.Button2) = DialogResult.No Then
                Exit Sub
            End If

            'メールメッセージ作成
            Dim Message As New SmtpMailMessageClass With {
                .From = txtMailServerTestFrom.Text,
                .Subject = txtMailServerTestSubject.Text,
                .Body = txtMailServerTestBody.Text
            }
            ' Recipients are split on commas and empty entries are skipped. For example,
            ' "a@x,,b@y," gives two recipients; spaces are not trimmed, so "a@x, b@y" adds " b@y"
            ' with its leading space.
            For Each item As String In txtMailServerTestTo.Text.Split(","c)
                If item = "" Then
                    Continue For
                End If

                Message.To.Add(item)
            Next

            'SMTPの設定
            Dim SMTP As New SmtpClass With {
                .SendTimeout = 30000,
                .ReceiveTimeout = 30000
            }

            Dim lPort As Integer
            ' A port that does not parse as an integer throws before anything is sent, and
            ' ErrorMessage reports the text shown here.
            If Integer.TryParse(txtMailServerSmtpPort.Text, lPort) Then
                SMTP.Port = lPort
            Else
                Throw New Exception("ポートは数字を入力してください。")
            End If
            ' Values other than "STARTTLS" and "TLS/SSL" leave SecureType at whatever SmtpClass
            ' starts with.
            If cboMailServerSecureType.SelectedValue = "STARTTLS" Then
                SMTP.SecureType = SmtpClass.SmtpSecureType.Explicit
            ElseIf cboMailServerSecureType.SelectedValue = "TLS/SSL" Then
                SMTP.SecureType = SmtpClass.SmtpSecureType.Implicit
            End If
            SMTP.NoCheckCertificateHostName = chkMailServerNoCheckHost.Checked
            SMTP.SmtpServer = txtMailServerSmtpServer.Text
            If chkMailServerSmtpAuth.Checked Then
                ' Any auth mode other than "CramMd5" falls back to Login. The user name and
                ' password are only set when SMTP authentication is checked.
                If cboMailServerSmtpAuthMode.SelectedValue = "CramMd5" Then
                    'CRAM－MD5
                    SMTP.AuthMethod = SmtpClass.SmtpAuthMethod.CramMd5
                Else
                    'Login認証
                    SMTP.AuthMethod = SmtpClass.SmtpAuthMethod.Login
                End If
                SMTP.UserName = txtMailServerSmtpAuthUser.Text
                SMTP.Password = txtMailServerSmtpAuthPassword.Text
            Else
                SMTP.AuthMethod = SmtpClass.SmtpAuthMethod.None
            End If

            '通信方式チェック
            If SMTP.Port = 465 AndAlso SMTP.SecureType = SmtpClass.SmtpSecureType.Explicit Then
                Throw New Exception("ポート 465 を指定した時は STARTTLS を指定できません。SMTP over TLS/SSL を指定してください。")
            End If
            If SMTP.Port = 25 OrElse SMTP.Port = 587 Then
                If SMTP.SecureType = SmtpClass.SmtpSecureType.Implicit Then
                    Throw New Exception("ポート 25 または 587 を指定した時は SMTP over TLS/SSL を指定できません。STARTTLS を指定してください。")
                End If
            End If

            ' If the send throws, the catch reports the error and the success box below is not
            ' shown.
            SMTP.Send(Message)

            MessageBoxEx.Show(Me, "テストメールを送信しました。", "eDocMonitor2", _
                            MessageBoxButtons.OK, MessageBoxIcon.None, _
                            MessageBoxDefaultButton.Button1)
        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    ''' <summary>
    ''' フォルダ選択ボタンがクリックされた時に
    ''' フォルダブラウザを表示し、選択されたフォルダを取得する
    ''' </summary>
    Private Sub btnMoveCopyRefFolderTo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveCopyRefFolderTo.Click
        Try
            ' The target textbox is passed to the shared SelectFolder helper, the same one used
            ' for the conversion output folder.
            SelectFolder(txtMoveCopyFolderTo)

        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub

    Private Sub btnConvertXdwRefToFolder_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConvertXdwRefToFolder.Click
        Try
            'フォルダを選択する。
            SelectFolder(txtConvertXdwToFolder)

        Catch ex As Exception
            ErrorMessage(ex)                                    ' エラーメッセージ
        End Try
    End Sub
#End Region

    Private Sub btnBatchListAddBatch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBatchListAddBatch.Click
        ' Delegates straight to AddBatch; this handler has no Try block of its own.
        AddBatch()
    End Sub

    Private Sub btnMailServerListAddMailServer_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMailServerListAddMailServer.Click
        ' Delegates straight to AddMailServer, in the same way as the batch add button.
        AddMailServer()
    End Sub

End Class
