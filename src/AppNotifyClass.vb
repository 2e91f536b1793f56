' Runs the notification step. It acts only when the file count and the file loop counter from
' AppMacro are equal, for example 3 and 3. It can then play a sound, show the message window for a
' set time and show a balloon, with each text passed through ParseMacro first. PlaySound and
' StopSound share one SoundPlayer field, so a new sound first ends the previous one.
Imports BelvoRo.DocuWorks
Imports System.Runtime.CompilerServices
Imports System.Media

Public Class AppNotifyClass
    Inherits AppBaseFunctionClass

    Private player As SoundPlayer = Nothing

    Public Sub New(vAppExec As AppExecClass, ByVal vBatchKey As String, ByVal vCurrent As TreeDBClass, ByVal vData As AppDataManagerClass, ByVal vFileList As AppFileListClass, ByVal vMsg As MessageControlClass, ByVal vProcLevel As Integer, ByVal vParent As Object)
        MyBase.New(vAppExec, vBatchKey, vCurrent, vData, vFileList, vMsg, vProcLevel, vParent)
    End Sub


    ' 通知処理実行
    Public Overrides Sub Exec()
        Try

            If mAppExec.AppMacro.GetFileCount = mAppExec.AppMacro.GetFileLoopCount Then

                If mCurrent.Thread("chkNotifySound").DataValue("Checked") = "True" Then
                    If mCurrent.Thread("chkNotifySoundAll").DataValue("Checked") = "True" Then
                        ' With the all-files option checked, the sound is skipped while the
                        ' message form is visible.
                        If gFormMessage.Visible = False Then
                            PlaySound(ParseMacro(mCurrent.Thread("txtNotifySound").DataValue("Text")))
                        End If
                    Else
                        PlaySound(ParseMacro(mCurrent.Thread("txtNotifySound").DataValue("Text")))
                    End If
                End If

                If mCurrent.Thread("chkNotifyWindow").DataValue("Checked") = "True" Then
                    Dim DispTime As Integer = 0
                    If mCurrent.Thread("chkNotifyWindowDispTime").DataValue("Checked") = "True" Then
                        ' DispTime stays 0 when the timer option is off; non-numeric text makes
                        ' CInt throw, and that error is rethrown as an AppException below.
                        DispTime = CInt(mCurrent.Thread("txtNotifyWindowDispTime").DataValue("Text"))
                    End If
                    gFormMain.ShowMessageCall(DispTime)
                    mMsg.MessageOut(ParseMacro(mCurrent.Thread("txtNotifyWindowMessage").DataValue("Text")), "正常通知")
                End If

                If mCurrent.Thread("chkNotifyBalloon").DataValue("Checked") = "True" Then
                    gFormMain.ShowBalloonMessageCall(ParseMacro(mCurrent.Thread("txtNotifyBalloonMessage").DataValue("Text")))
                End If

            End If
        Catch ex As AppException
            Throw ex
        Catch ex As Exception
            Throw New AppException(ex.Message) With {
                .TitleMessage = "通知処理でエラー"
            }
        End Try
    End Sub

    Private Sub PlaySound(waveFile As String)
        If player IsNot Nothing Then
            ' Stops and disposes the previous player so that only one sound plays at a time
            ' through this field.
            StopSound()
        End If

        player = New SoundPlayer(waveFile)
        ' Loaded here so that a missing or bad file is this step's error, not one of the thread that plays it.
        player.Load()
        ' Play returns at once, and the sound continues in the background while the step goes on.
        player.Play()
    End Sub

    Private Sub StopSound()
        If player IsNot Nothing Then
            player.Stop()
            player.Dispose()
            player = Nothing
        End If
    End Sub

End Class
