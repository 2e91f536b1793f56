' Converts one image file or image PDF into a DocuWorks document and copies it into a configured
' folder, reading every option from the mCurrent settings tree. Exec drives the sequence.
' CheckError validates the settings and the extension is tested. SetPaperSize then loads the paper
' size file through LoadPaperSetting and fills the page size and zoom through
' SetCreateImageOption. The document is written in a temp folder, optionally auto-rotated, and
' copied out. On the two image-sized paper modes, multi-page TIFFs are split, converted file by
' file and merged. Outcomes and created paths are recorded in mData under ProcName, where later
' steps and AfterProc read them.
Imports System.IO
Imports TechnoStyle
Imports TechnoStyle.DocuWorksAPI
Public Class AppConvertXdwClass
    Inherits AppBaseFunctionClass
    Public Sub New(ByVal vAppExec As AppExecClass, ByVal vBatchKey As String, ByVal vCurrent As TreeDBClass, _
                   ByVal vData As AppDataManagerClass, ByVal vFileList As AppFileListClass, ByVal vMsg As MessageControlClass, ByVal vProcLevel As Integer, ByVal vParent As Object)
        MyBase.New(vAppExec, vBatchKey, vCurrent, vData, vFileList, vMsg, vProcLevel, vParent)
    End Sub
    ''' <summary>
    ''' The temp folders are created before the Try, so a failure there records no ProcResult.
    ''' wProcessName is reassigned before each stage because the Catch blocks put its current value
    ''' in the error title.
    ''' </summary>
    Public Overrides Sub Exec()
        Dim wTargetPathFileName As String = ""
        Dim wDestinationPathFileName As String = ""
        Dim wCreateImageTempFolder As String = CreateTempFolder("tiff_split")
        Dim wMergeTempFolder As String = CreateTempFolder("marge_xdw")
        Dim wCreateImageTempPathFileName As String
        Dim wMovePathFileName As String = ""
        Dim wOverwrite As String
        Dim wProcessName As String = "DocuWorks文書変換 前処理"
        Try
            'パラメータチェック
            wTargetPathFileName = ParseMacro("{%GET(FullPathFileName)}")
            ' Validation runs after the source path is resolved but before any other setting is
            ' read. An empty destination, rename or size-file entry therefore stops the run before
            ' any file is touched.
            CheckError()

            '一時フォルダをクリア
            AppCommonClass.DeleteFileInFolder(wCreateImageTempFolder, "*.tif;*.xdw")

            '画像ファイルパス取得
            wDestinationPathFileName = ParseMacro(mCurrent.Thread("txtConvertXdwToFolder").DataValue("Text"))
            ' The destination folder text is macro-expanded first and then passed to
            ' DeleteCanNotUseFilePath, so macros may produce characters that path step then
            ' handles.
            wDestinationPathFileName = FileSystemClass.DeleteCanNotUseFilePath(wDestinationPathFileName)

            'XDWファイル名取得 
            Dim wWkString As String = Path.GetExtension(wTargetPathFileName).ToUpper
            ' The test uses the upper-cased extension, so "photo.Jpeg" passes as ".JPEG".
            ' wWkString is reused later to choose the PDF rule, the TIFF split path and the
            ' JPG/BMP resolution override.
            If wWkString <> ".TIF" AndAlso _
                wWkString <> ".JPG" AndAlso _
                wWkString <> ".BMP" AndAlso _
                wWkString <> ".TIFF" AndAlso _
                wWkString <> ".JPEG" AndAlso _
                wWkString <> ".PDF" Then
                Throw New System.Exception("DocuWork文書変換の入力画像ファイルはTIFF,JPEG,BITMAP,イメージPDFのいずれかを指定してください。")
            End If
            ' The default name keeps the source base name, e.g. "scan01.tif" gives "scan01.xdw". A
            ' rename replaces the whole name and no ".xdw" is appended, so the rename text must
            ' carry its own extension.
            Dim wXdwFileName As String = Path.GetFileNameWithoutExtension(wTargetPathFileName) & ".xdw"

            If mCurrent.Thread("chkConvertXdwRename").DataValue("Checked") = "True" Then
                wXdwFileName = ParseMacro(mCurrent.Thread("txtConvertXdwRename").DataValue("Text"))
                wXdwFileName = FileSystemClass.DeleteCanNotUseFileName(wXdwFileName)
            End If

            '一時出力ファイル作成
            wCreateImageTempPathFileName = FileSystemClass.CreateFileName(Path.Combine(wMergeTempFolder, wXdwFileName))

            'ドキュワークス文書基本設定を作成
            Dim wPageSelectDetail As XDW_CREATE_OPTION_EX2 = New XDW_CREATE_OPTION_EX2
            Dim wImagePageSize As String = mCurrent.Thread("cboConvertXdwSizePattern").DataValue("SelectedValue")
            With wPageSelectDetail
                .Compress.En = mCurrent.Thread("cboConvertXdwCompress").DataValue("SelectedValue")

                '画像ファイルがイメージPDFの時は、「イメージと同じ大きさにする」又は「イメージが収まる定型サイズにする」を選択。
                If (wImagePageSize = "NearSize" Or wImagePageSize = "DefinitionSize") And wWkString = ".PDF" Then
                    Throw New System.Exception("DocuWork文書変換の入力画像ファイルがイメージPDFの場合は、変換後の用紙サイズの指定を" & _
                        "「イメージと同じ大きさにする」又は「イメージが収まる定型サイズにする」にしてください。")
                End If

                ' Any other value leaves FitImage as a new XDW_CREATE_OPTION_EX2 has it and sets
                ' no paper size or zoom.
                Select Case wImagePageSize
                    Case "FIT", "FITDEF"
                        .FitImage.En = wImagePageSize
                    Case "NearSize"
                        'イメージファイルサイズに近いフォーマットサイズに設定
                        .FitImage.Value = XDW_CREATE.XDW_CREATE_USERDEF_FIT
                        '用紙サイズ取得
                        Call SetPaperSize("最も近い定型サイズ", "", wTargetPathFileName, wWkString, wPageSelectDetail)
                    Case "DefinitionSize"
                        'イメージファイルサイズが収まる定型サイズに設定
                        .FitImage.Value = XDW_CREATE.XDW_CREATE_USERDEF
                        '用紙サイズ取得
                        Dim wPageSize As String = mCurrent.Thread("cboConvertXdwSizeSelect").DataValue("SelectedValue")
                        Call SetPaperSize("指定サイズ", wPageSize, wTargetPathFileName, wWkString, wPageSelectDetail)
                End Select
            End With

            ' The destination path is built before conversion so that the Catch blocks can show it
            ' in their detail message.
            wMovePathFileName = Path.Combine(wDestinationPathFileName, wXdwFileName)
            '拡張子がTIFFの場合は、分割して再結合
            If (wImagePageSize = "NearSize" _
                    Or wImagePageSize = "DefinitionSize") AndAlso (wWkString = ".TIF" Or wWkString = ".TIFF") Then
                Dim wListFiles As New List(Of String)
                wProcessName = "DocuWorks文書変換 Tiffファイル分割"
                Dim wPathFiles As String() = DocuWorks.SplitImage(wTargetPathFileName, wCreateImageTempFolder)
                For Each wPathFileName As String In wPathFiles
                    '独立ドキュメント作成処理
                    Dim wTempOutputSpecificPathFileName = Path.Combine(wCreateImageTempFolder, Path.GetFileNameWithoutExtension(wPathFileName) & ".xdw")
                    wProcessName = "DocuWorks文書変換 分割Tiffファイル変換処理"
                    DocuWorks.CreateDocumentFromImageFile(wPathFileName, wTempOutputSpecificPathFileName, wPageSelectDetail)
                    wListFiles.Add(wTempOutputSpecificPathFileName)
                    wProcessName = "DocuWorks文書変換 分割Tiffファイル削除"
                    FileSystemClass.DeleteFile(wPathFileName, 5)
                Next
                wProcessName = "DocuWorks文書変換 マージ処理"
                ' Two or more page documents are merged; exactly one is copied instead. An empty
                ' split result reaches wListFiles(0), which throws, and the general Catch handles
                ' it.
                If wListFiles.Count > 1 Then
                    DocuWorks.MergeDocumentFiles(wListFiles.ToArray, wCreateImageTempPathFileName)
                Else
                    FileSystemClass.CopyFile(wListFiles(0), wCreateImageTempPathFileName, 5)
                End If

                ' The per-page documents are deleted only after the merge or copy has produced the
                ' temp output.
                For Each wFile In wListFiles
                    wProcessName = "DocuWorks文書変換 マージ後ファイル削除"
                    FileSystemClass.DeleteFile(wFile, 5)
                Next
            Else
                wProcessName = "DocuWorks文書変換 変換処理"
                DocuWorks.CreateDocumentFromImageFile(wTargetPathFileName, wCreateImageTempPathFileName, wPageSelectDetail)
            End If

            'ページを回転
            wProcessName = "DocuWorks文書変換 自動正立処理"
            ' Rotation works on the temp file before the copy, so the destination receives the
            ' rotated pages.
            If mCurrent.Thread("chkConvertXdwAutoRotation").DataValue("Checked") = "True" Then
                RotatePageAuto(wCreateImageTempPathFileName)
            End If

            '移動
            wProcessName = "DocuWorks文書変換 移動前処理"
            wOverwrite = mCurrent.Thread("cboConvertXdwOverlap").DataValue("SelectedValue")
            ' "AddSeqNo" passes the target through CreateFileName and "OverWrite" deletes an
            ' existing target first. Any other value goes straight to CopyFile with the path
            ' unchanged.
            Select Case wOverwrite
                Case "AddSeqNo"
                    wMovePathFileName = FileSystemClass.CreateFileName(wMovePathFileName)
                Case "OverWrite"
                    If File.Exists(wMovePathFileName) Then
                        FileSystemClass.DeleteFile(wMovePathFileName, 5)
                    End If
            End Select
            wProcessName = "DocuWorks文書変換 移動処理"
            FileSystemClass.CopyFile(wCreateImageTempPathFileName, wMovePathFileName, 5)

            ' The temp output is registered as ConvertXdwTempFiles, which AfterProc deletes later.
            ' The destination is stored both as a list entry and as the single ConvertXdwFile
            ' value.
            mData.AddObjectByName(ProcName, wCreateImageTempPathFileName, AppDataManagerClass.enumObjectTypeByName.ConvertXdwTempFiles)
            mData.AddObjectByName(ProcName, wMovePathFileName, AppDataManagerClass.enumObjectTypeByName.ConvertXdwFiles)
            mData.AddObjectByName(ProcName, wMovePathFileName, AppDataManagerClass.enumObjectTypeByName.ConvertXdwFile)

            ' The result is set to True only after the copy and the path records succeed. Every
            ' Catch below stores False under the same name.
            mData.AddObjectByName(ProcName, True, AppDataManagerClass.enumObjectTypeByName.ProcResult)
            mMsg.MessageOut("DocuWorks文書変換[" & ProcName & "]" & " 変換元=""" & wTargetPathFileName & """ 変換先=""" & wMovePathFileName & """", "正常", "")

        Catch ex As TechnoStyle.DocuWorksException
            ' The DocuWorks error is rewrapped: its situation text becomes the main message, its
            ' API text goes into DwApi, and the title names the stage that failed.
            mData.AddObjectByName(ProcName, False, AppDataManagerClass.enumObjectTypeByName.ProcResult)
            Dim wAppException As New AppException(ex.ErrorMessageSituation)
            wAppException.TitleMessage = wProcessName & "でエラー"
            wAppException.DwApi = ex.ErrorMessage
            wAppException.DetailMessage = "元=""" & wTargetPathFileName & """ 先=""" & wMovePathFileName & """"
            Throw wAppException

        Catch ex As AppException
            ' An AppException raised deeper is passed on unchanged, so its own title and details
            ' are kept.
            mData.AddObjectByName(ProcName, False, AppDataManagerClass.enumObjectTypeByName.ProcResult)
            Throw ex

        Catch ex As System.Exception
            mData.AddObjectByName(ProcName, False, AppDataManagerClass.enumObjectTypeByName.ProcResult)
            Dim wAppException As New AppException(ex.Message)
            wAppException.TitleMessage = wProcessName & "でエラー"
            wAppException.DetailMessage = "元=""" & wTargetPathFileName & """ 先=""" & wMovePathFileName & """"
            Throw wAppException
        End Try
    End Sub

    ''' <summary>
    ''' Sets ZoomDetail, Width and Height in createOption from a paper size file entry. The entry
    ''' is either the named size or the size nearest the image.
    ''' </summary>
    Private Sub SetPaperSize(ByVal aPaperSizeOption As String, ByVal aPaperSize As String, ByVal aImagePathFileName As String _
                            , ByVal aExtension As String, ByRef createOption As XDW_CREATE_OPTION_EX2)
        Dim wDataClass As New DataClass()
        Call LoadPaperSetting(wDataClass) '用紙サイズ設定ファイル読み込み

        ' The image size is read from the source file even for PDF input, and it decides both the
        ' orientation and the zoom.
        Dim wImageInfo As TechnoStyle.DocuWorks.ImageInfo = TechnoStyle.DocuWorks.ImageInformation(aImagePathFileName)
        'JPG/BMPのイメージ解像度取得不具合のため解像度をセット
        If aExtension = ".JPG" OrElse aExtension = ".JPEG" OrElse aExtension = ".BMP" Then
            ' JPG and BMP inputs get both resolutions forced to 200 on the returned info object
            ' before the size is used.
            wImageInfo.HorizontalResolution = 200
            wImageInfo.VerticalResolution = 200

        End If

        'イメージ縦横サイズ
        Dim wImageWidth As Integer = wImageInfo.Width.Value
        Dim wImageHeight As Integer = wImageInfo.Height.Value
        Dim wImageHeightWidth As String '縦横サイズ 

        ' An image whose width is not greater than its height, including a square one, counts as
        ' portrait "縦".
        If wImageWidth > wImageHeight Then
            wImageHeightWidth = "横"
        Else
            wImageHeightWidth = "縦"
        End If

        Select Case aPaperSizeOption
            Case "指定サイズ"
                '指定サイズ
                Dim wPaperSizeType As String
                ' An explicit orientation suffix is used as given. Otherwise the image orientation
                ' is appended, e.g. "A4" with a 3000x2000 image looks up "A4横".
                If Right(aPaperSize, 1) = "横" Or Right(aPaperSize, 1) = "縦" Then
                    wPaperSizeType = aPaperSize
                Else
                    wPaperSizeType = aPaperSize & wImageHeightWidth
                End If
                If Not wDataClass.Exists(wPaperSizeType) Then
                    Throw New System.Exception("PaperSize.iniに指定のサイズ(" & wPaperSizeType & ")が存在しません。")
                Else
                    Dim wWork As DataClass = wDataClass.Thread(wPaperSizeType)
                    Dim wPaperWidth As Integer = CInt(wWork.DataValue("W"))
                    Dim wPaperHeight As Integer = CInt(wWork.DataValue("H"))
                    Call SetCreateImageOption(wPaperWidth, wPaperHeight, wImageWidth, wImageHeight, createOption)

                End If
            Case Else
                Dim wPaperSizeType As String = ""
                ' The large start value lets the first matching entry always win the first
                ' comparison.
                Dim wMinPaperSizeWork As Integer = 9999999
                Dim wWkWidth As Integer
                Dim wWkHeight As Integer
                Dim wMinPaperSize As Integer
                'イメージファイルサイズに近いフォーマットサイズ検索
                Dim wBreak As Boolean
                With wDataClass
                    For Each wKey In .Key
                        With .Thread(wKey)
                            wBreak = True
                            wWkWidth = CInt(.DataValue("W"))
                            wWkHeight = CInt(.DataValue("H"))
                            ' A paper entry is tried only when its orientation matches the image.
                            ' A square entry counts as portrait, the same as a square image.
                            If wWkWidth > wWkHeight Then
                                If wImageWidth > wImageHeight Then
                                    wBreak = False
                                End If
                            Else
                                If wImageWidth <= wImageHeight Then
                                    wBreak = False
                                End If
                            End If
                            If wBreak = False Then
                                ' Each trial overwrites createOption, so the chosen size is
                                ' applied again after the loop.
                                Call SetCreateImageOption(wWkWidth, wWkHeight, wImageWidth, wImageHeight, createOption)
                                ' ZoomDetail is percent times 1000, so 100000 means 100% and the
                                ' distance measures how far from unscaled the image would be.
                                ' Because of the 400000 cap, every entry that would need 400% or
                                ' more ties at 300000.
                                wMinPaperSize = Math.Abs(createOption.ZoomDetail.Value - 100000)
                                ' The strict comparison keeps the earliest entry on a tie, so the
                                ' order of keys in the paper file decides between equal fits.
                                If wMinPaperSizeWork > wMinPaperSize Then
                                    wMinPaperSizeWork = wMinPaperSize
                                    wPaperSizeType = wKey
                                End If

                            End If
                        End With

                    Next
                End With
                Dim wPaperWidth As Integer
                Dim wPaperHeight As Integer
                ' When no entry matched the image orientation, or the file had no entries, this
                ' built-in size is used.
                If wPaperSizeType = "" Then
                    wPaperWidth = 21000
                    wPaperHeight = 29700
                Else
                    Dim wWork As DataClass = wDataClass.Thread(wPaperSizeType)
                    wPaperWidth = CInt(wWork.DataValue("W"))
                    wPaperHeight = CInt(wWork.DataValue("H"))
                End If
                Call SetCreateImageOption(wPaperWidth, wPaperHeight, wImageWidth, wImageHeight, createOption)

        End Select

    End Sub
    ''' <summary>
    ''' Only one side sets the scale: the width for a landscape image, the height otherwise. The
    ''' other side may overflow or underfill the paper. Width and Height are always set to the paper
    ''' size.
    ''' </summary>
    Private Sub SetCreateImageOption(ByVal aPaperWidth As Integer, ByVal aPaperHeight As Integer _
                                     , ByVal originalImageWidth As Long, ByVal originalImageHeight As Long _
                                     , ByRef createOption As XDW_CREATE_OPTION_EX2)

        '横・縦新サイズ計算
        Dim actualMagnification As Double
        If originalImageWidth > originalImageHeight Then
            ' Example: paper 21000x29700 with a portrait image of height 9900 gives 29700 / 9900 *
            ' 100 = 300, which is stored as ZoomDetail 300000.
            actualMagnification = aPaperWidth / originalImageWidth * 100
        Else
            actualMagnification = aPaperHeight / originalImageHeight * 100
        End If

        '新イメージサイズ設定
        With createOption
            ' The zoom is capped at 400000, i.e. 400%. A very small or zero image side makes the
            ' product exceed the Integer range, and CInt then throws OverflowException before the
            ' cap is applied.
            If CInt(actualMagnification * 1000) > 40 * 10000 Then
                .ZoomDetail.Value = 40 * 10000
            Else
                .ZoomDetail.Value = CInt(actualMagnification * 1000)
            End If
            .Width.Value = aPaperWidth
            .Height.Value = aPaperHeight
        End With

    End Sub


    ''' <summary>
    ''' A user-chosen size file replaces PaperSize.ini, which otherwise is read from the folder of
    ''' the running assembly.
    ''' </summary>
    Private Sub LoadPaperSetting(ByRef aPaperSize As DataClass)
        Dim wDataSaveLoad As New DataSaveLoadClass
        Dim wInitPathFileName As String

        With mCurrent
            If .Thread("chkConvertXdwSizeFile").DataValue("Checked") = "True" Then
                wInitPathFileName = .Thread("txtConvertXdwSizeFile").DataValue("Text")
            Else
                wInitPathFileName = Path.Combine _
                    (Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly.Location), "PaperSize.ini")
            End If
        End With
        ' A missing file stops the conversion here, before any image is read.
        If Not File.Exists(wInitPathFileName) Then Throw New System.Exception(wInitPathFileName & "が見つかりません。")
        wDataSaveLoad.Load(aPaperSize, wInitPathFileName, "PaperSize")
    End Sub

    Private Sub RotatePageAuto(ByVal aXdwFileName As String)
        ' Rotates every page, then saves over the same file; the document is closed even when that fails.
        Dim wDwDoc As DocuWorksDocument = New DocuWorks().OpenDocument(aXdwFileName, Nothing, Nothing, Nothing)
        Try
            For Each wPage As DocuWorksPage In wDwDoc.Pages
                wPage.RotateAuto()
            Next
            wDwDoc.Save()
        Finally
            wDwDoc.Close()
        End Try
        wDwDoc = Nothing
        ' The message is written only after the save and close, so it confirms that the pages were
        ' saved rotated.
        mMsg.MessageOut("DocuWork文書変換 自動正立しました。", "正常", "")
    End Sub

    ''' <summary>
    ''' Each check raises a plain exception, which Exec records as a False result and rewraps with
    ''' the current stage title.
    ''' </summary>
    Private Sub CheckError()
        ' The installed DocuWorks must be version 7.1.0 or later; the message reports the version
        ' actually found.
        If DocuWorks.CheckVersion(7, 1, 0) = False Then
            Throw New System.Exception("DocuWork文書変換はDocuWorks7.1以降で動作します。インストールされているバージョン[" & DocuWorks.Version() & "]")
        End If

        ' These checks look at the raw setting text before macro expansion, so a value that
        ' expands to an empty string still passes.
        If Trim(mCurrent.Thread("txtConvertXdwToFolder").DataValue("Text")) = "" Then
            Throw New System.Exception("変換先フォルダパスが入力されていません。")
        End If

        If mCurrent.Thread("chkConvertXdwRename").DataValue("Checked") = "True" Then
            If Trim(mCurrent.Thread("txtConvertXdwRename").DataValue("Text")) = "" Then
                Throw New System.Exception("ファイル名が入力されていません。")
            End If
        End If

        If mCurrent.Thread("chkConvertXdwSizeFile").DataValue("Checked") = "True" Then
            If Trim(mCurrent.Thread("txtConvertXdwSizeFile").DataValue("Text")) = "" Then
                Throw New System.Exception("用紙サイズ定義ファイルが入力されていません。")
            End If
        End If
    End Sub

End Class
