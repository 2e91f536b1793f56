' Moves or copies the current batch file into a configured folder, optionally renaming it,
' resolving name clashes, or binding it into an existing XDW document at the target. Exec reads
' its settings from the mCurrent tree, expands them with ParseMacro, validates them with
' CheckError and builds the target path. It then performs the file operation and records the
' target path and a True result in mData under ProcName. Any failure records a False result and
' leaves as an AppException carrying the source and target paths. Type must be set before Exec,
' since the messages read the word filled in by its setter.
Imports BelvoRo
Imports BelvoRo.DocuWorks
Imports BelvoRo.Control

Public Class AppFileMoveCopyClass
    Inherits AppBaseFunctionClass
    Enum eType  '動作タイプ
        Move '移動
        Copy ' コピー
    End Enum

    Private mType As eType
    Private mTypeJp As String
    ''' <summary>
    ''' Setting Type also sets mTypeJp, which every message and error detail in this class inserts.
    ''' </summary>
    Public Property Type As eType
        Get
            Return mType
        End Get
        Set(value As eType)
            mType = value
            If mType = eType.Move Then
                mTypeJp = "移動"
            Else
                mTypeJp = "コピー"
            End If
        End Set
    End Property

    Public Sub New(ByVal vAppExec As AppExecClass,
                   ByVal vBatchKey As String,
                   ByVal vCurrent As TreeDBClass,
                   ByVal vData As AppDataManagerClass,
                   ByVal vFileList As AppFileListClass,
                   ByVal vMsg As MessageControlClass,
                   ByVal vProcLevel As Integer,
                   ByVal vParent As Object)
        MyBase.New(vAppExec, vBatchKey, vCurrent, vData, vFileList, vMsg, vProcLevel, vParent)
    End Sub

    Public Overrides Sub Exec()
        Dim lFromPath As String = "" '移動元パス
        Dim lToPath As String = "" '移動先パス
        Dim lOverlapType As String = "" ' 重複ファイル処理
        Dim lXdwInsert As Boolean = False 'XDW文書を移動先XDW文書に束ねる処理指定
        Try
            'ファイルパスの取得
            lFromPath = ParseMacro("{%GET(FullPathFileName)}")

            'エラーチェック
            CheckError()

            '移動先パスの作成
            lToPath = ParseMacro(mCurrent.Thread("txtMoveCopyFolderTo").DataValue("Text"))

            ' The folder and the name are cleaned separately and then joined: the name with the
            ' file-name rule after macro expansion, the folder with the path rule. Without
            ' renaming, the source's own file name is kept.
            Dim lFolder As String = lToPath
            Dim lName As String = IO.Path.GetFileName(lFromPath)
            If mCurrent.Thread("chkMoveCopyRename").DataValue("Checked") = "True" Then
                lName = ParseMacro(mCurrent.Thread("txtMoveCopyRename").DataValue("Text"))
                lName = FileSystemClass.DeleteCanNotUseFileName(lName)
            End If

            lToPath = IO.Path.Combine(FileSystemClass.DeleteCanNotUseFilePath(lFolder), lName)


            '重複ファイルの処理
            lOverlapType = mCurrent.Thread("cboMoveCopyOverlap").DataValue("SelectedValue")
            ' An unrecognized or empty setting falls through with no clash handling, leaving the
            ' plain move or copy to meet any existing file.
            Select Case lOverlapType
                Case "AddSeqNo" '連番を付与
                    lToPath = FileSystemClass.CreateFileName(lToPath)
                Case "OverWrite" '上書き
                    If IO.File.Exists(lToPath) Then
                        FileSystemClass.DeleteFile(lToPath, 5)
                    End If
                Case "None" '何もしない
                    ' Leaving here records no ProcResult and no target entries for this step.
                    If IO.File.Exists(lToPath) Then
                        mMsg.MessageOut("文書" & mTypeJp & "[" & ProcName & "] " & mTypeJp & "先に同名のファイルが存在するため" & mTypeJp & "は行いません。" & "Path=""" & lToPath & """", "正常")
                        Exit Sub
                    End If
                ' Binding is only requested here. It happens below only when the target already
                ' exists; otherwise the file is moved or copied to that path as usual.
                Case "XdwInsertFront", "XdwInsertBottom" 'XDWファイルに挿入先頭/最終頁
                    lXdwInsert = True
            End Select


            'ファイル移動の実行
            If lXdwInsert = True AndAlso IO.File.Exists(lToPath) = True Then 'XDW文書に束ねる処理指定 かつ 移動先にファイルが存在する
                ' Compares the last four characters case-insensitively, so ".XDW" passes.
                If Right(lToPath, 4).ToLower <> ".xdw" Then '移動先のファイルがXDW以外の場合
                    Dim lEx2 As New AppException("拡張子が.xdw以外のファイルにXDW文書の束ね処理はできません。")
                    lEx2.TitleMessage = ProcName & "でエラー"
                    lEx2.DetailMessage = mTypeJp & "元=""" & lFromPath & """ " & mTypeJp & "先=""" & lToPath & """"
                    Throw lEx2
                End If
                xdwInsertDocument(lFromPath, lToPath, lOverlapType)
                ' The source is deleted only after the insert and save succeed; a copy leaves it
                ' in place.
                If mType = eType.Move Then FileSystemClass.DeleteFile(lFromPath, 5)
            Else
                If mType = eType.Move Then
                    FileSystemClass.MoveFile(lFromPath, lToPath, 5) '移動
                Else
                    FileSystemClass.CopyFile(lFromPath, lToPath, 5) 'コピー
                End If
            End If

            mMsg.MessageOut("文書" & mTypeJp & "[" & ProcName & "] " & mTypeJp & "元=""" & lFromPath & """ " & mTypeJp & "先=""" & lToPath & """", "正常")
            If mType = eType.Move Then
                mData.AddObjectByName(ProcName, lToPath, AppDataManagerClass.enumObjectTypeByName.MoveFile)
                mData.AddObjectByName(ProcName, lToPath, AppDataManagerClass.enumObjectTypeByName.MoveFiles)
            Else
                mData.AddObjectByName(ProcName, lToPath, AppDataManagerClass.enumObjectTypeByName.CopyFile)
                mData.AddObjectByName(ProcName, lToPath, AppDataManagerClass.enumObjectTypeByName.CopyFiles)
            End If
            mData.AddObjectByName(ProcName, True, AppDataManagerClass.enumObjectTypeByName.ProcResult)
        Catch ex As DocuWorksException
            ' The DocuWorksException case comes before the general Exception case so the API
            ' message is kept. An AppException, including the extension error thrown above, passes
            ' through unchanged after the failure is recorded.
            mData.AddObjectByName(ProcName, False, AppDataManagerClass.enumObjectTypeByName.ProcResult)
            Dim lEx As New AppException(ex.ErrorMessageSituation)
            lEx.TitleMessage = ProcName & "でエラー"
            lEx.DwApi = ex.ErrorMessage
            lEx.DetailMessage = mTypeJp & "元=""" & lFromPath & """ " & mTypeJp & "先=""" & lToPath & """"
            Throw lEx
        Catch ex As AppException
            mData.AddObjectByName(ProcName, False, AppDataManagerClass.enumObjectTypeByName.ProcResult)
            Throw ex
        Catch ex As Exception
            mData.AddObjectByName(ProcName, False, AppDataManagerClass.enumObjectTypeByName.ProcResult)
            Dim lEx2 As New AppException(ex.Message)
            ' Unlike the other branches, the title uses the parent node's Text rather than
            ' ProcName.
            lEx2.TitleMessage = mCurrent.Parent.DataValue("Text") & "でエラー"
            lEx2.DetailMessage = mTypeJp & "元=""" & lFromPath & """ " & mTypeJp & "先=""" & lToPath & """"
            Throw lEx2
        End Try
    End Sub

    'XDW文書の挿入処理
    '指定されたファイルを、移動先のXDW文書への挿入処理を行う。
    '引数：　fromPath　 ：移動元ファイルパス
    '　　　　toPath 　　：移動先ファイルパス
    '　　　　overlapType ：ファイル重複時の処理指定
    Private Sub xdwInsertDocument(ByVal fromPath As String, ByVal toPath As String, ByVal overlapType As String)
        ' Opens the target document and inserts the source at page 1 for front insertion, or after
        ' the last page for bottom insertion, then saves. Example: for a 3-page target and
        ' XdwInsertBottom, the insert position is 4. The Finally closes the document even when the
        ' insert or save throws.
        Dim lDwApp As New DocuWorks
        Dim lInsertPageNo As UInteger = 1 'XDW文書の先頭に挿入
        Dim lPassword As String = "key"

        Dim lToXdwDoc As DocuWorksDocument = lDwApp.OpenDocument(toPath, Nothing, Nothing, lPassword)
        Try
            If overlapType = "XdwInsertBottom" Then lInsertPageNo = lToXdwDoc.Info.Pages.Value + 1 'XDW文書の最後に挿入
            lToXdwDoc.Pages.Insert(lInsertPageNo, fromPath)
            lToXdwDoc.Save()
        Finally
            lToXdwDoc.Close()
        End Try
        lToXdwDoc = Nothing

        mMsg.MessageOut("ファイル" & mTypeJp & "(" & mTypeJp & "先のファイル """ & toPath & """ に束ねました。", "正常")
    End Sub

    '汎用的なエラーのチェック
    Private Sub CheckError()
        ' Checks the raw settings after trimming but before macro expansion, so blank entries
        ' fail. The plain Exception is wrapped by Exec's general handler.
        If Trim(mCurrent.Thread("txtMoveCopyFolderTo").DataValue("Text")) = "" Then
            Throw New Exception("移動先フォルダが入力されていません。")
        End If
        If mCurrent.Thread("chkMoveCopyRename").DataValue("Checked") = "True" Then
            If Trim(mCurrent.Thread("txtMoveCopyRename").DataValue("Text")) = "" Then
                Throw New Exception("ファイル名が入力されていません。")
            End If
        End If
    End Sub
End Class
