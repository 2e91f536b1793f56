' Fills the form's context menu with a macro submenu grouped into date, current-file, status,
' global-data and string-function items, then inserts the chosen macro into the focused text box.
' AddCustomMenuOfTextBox builds the whole tree once with nested With blocks, and each AddMenu call
' gets the shared click handler, an item name, a caption and the macro text. MacroMenuItem_Click
' later inserts that text at the active control. The global-data group also depends on the setting
' tree passed to the constructor.
Imports BelvoRo.Control

''' <summary>
''' Builds the text-box context menu of macro placeholders. MacroMenuItem_Click pastes the clicked item's
''' Tag, so every item relies on carrying its macro text there.
''' </summary>
Public Class AppMacroMenuClass
    Inherits BaseContextMenuClass

    ''' <summary>
    ''' Setting tree that is searched for the Home node, whose global data names become extra menu
    ''' items.
    ''' </summary>
    Private mSettingData As TreeDBClass

    Public Sub New(ByVal vForm As Form, ByVal vSettingData As TreeDBClass)
        MyBase.New(vForm)
        Me.mSettingData = vSettingData
    End Sub

    Public Sub AddCustomMenuOfTextBox()
        ' One delegate is shared by every item, so the handler can tell items apart only through
        ' the sender.
        Dim procMenuClick As BaseContextMenuClass.dClick = AddressOf MacroMenuItem_Click

        '最初のサブメニューを追加
        With AddSubMenu(mContextMenuStrip.Items, "Sub1", "マクロ")
            With AddSubMenu(.DropDownItems, "Date", "日付")
                AddMenu(procMenuClick, .DropDownItems, "Date1", "日付取得 {%DATE(書式文字列[,オプション])}", "{%DATE(書式文字列[,オプション])}")
                ' The example in each date caption is formatted from Now when the menu is built,
                ' so it shows the build time and never changes afterwards; the inserted macro text
                ' holds only the bare format.
                AddMenu(procMenuClick, .DropDownItems, "Date2", "yyyy/MM/dd   例:" & Format(Now, "yyyy/MM/dd"), "{%DATE(yyyy/MM/dd)}")
                AddMenu(procMenuClick, .DropDownItems, "Date3", "yyyyMMdd   例:" & Format(Now, "yyyyMMdd"), "{%DATE(yyyyMMdd)}")
                AddMenu(procMenuClick, .DropDownItems, "Date4", "yyyy/MM/dd HH:mm:ss   例:" & Format(Now, "yyyy/MM/dd HH:mm:ss"), "{%DATE(yyyy/MM/dd HH:mm:ss)}")
                AddMenu(procMenuClick, .DropDownItems, "Date5", "yyyyMMdd_HHmmss   例:" & Format(Now, "yyyyMMdd_HHmmss"), "{%DATE(yyyyMMdd_HHmmss)}")
                AddMenu(procMenuClick, .DropDownItems, "Date6", "yyyyMMdd_HHmmss_fff  例:" & Format(Now, "yyyyMMdd_HHmmss_fff"), "{%DATE(yyyyMMdd_HHmmss_fff)}")
            End With
            With AddSubMenu(.DropDownItems, "AboutFile", "処理中ファイル関連")
                AddMenu(procMenuClick, .DropDownItems, "FileName", "ファイル名 {%GET(FileName)}", "{%GET(FileName)}")
                AddMenu(procMenuClick, .DropDownItems, "FolderPath", "フォルダパス {%GET(FolderPath)}", "{%GET(FolderPath)}")
                AddMenu(procMenuClick, .DropDownItems, "FolderName", "フォルダ名 {%GET(FolderName)}", "{%GET(FolderName)}")
                AddMenu(procMenuClick, .DropDownItems, "FullPathFileName", "フルパスファイル名 {%GET(FullPathFileName)}", "{%GET(FullPathFileName)}")
                AddMenu(procMenuClick, .DropDownItems, "FullPathFiles", "フルパスファイルリスト {%GET(FullPathFiles)}", "{%GET(FullPathFiles)}")
                AddMenu(procMenuClick, .DropDownItems, "FileNameWithoutExtension", "拡張子を除いたファイル名 {%GET(FileNameWithoutExtension)}", "{%GET(FileNameWithoutExtension)}")
                AddMenu(procMenuClick, .DropDownItems, "LastWriteTime", "更新日時 {%GET(LastWriteTime)}", "{%GET(LastWriteTime)}")

                ' The second argument inside these macros is a step name; the inserted text
                ' carries the name shown, which may need editing to match an existing step.
                AddMenu(procMenuClick, .DropDownItems, "ConvertXdwFile", "DocuWorks文書変換ファイル {%GET(ConvertXdwFile,DocuWorks文書変換1)}", "{%GET(ConvertXdwFile,DocuWorks文書変換1)}")
                AddMenu(procMenuClick, .DropDownItems, "ConvertXdwFiles", "DocuWorks文書変換ファイルリスト {%GET(ConvertXdwFiles,DocuWorks文書変換1)}", "{%GET(ConvertXdwFiles,DocuWorks文書変換1)}")

                AddMenu(procMenuClick, .DropDownItems, "MoveFile", "移動ファイル {%GET(MoveFile,ファイル移動1)}", "{%GET(MoveFile,ファイル移動1)}")
                AddMenu(procMenuClick, .DropDownItems, "MoveFiles", "移動ファイルリスト {%GET(MoveFiles,ファイル移動1)}", "{%GET(MoveFiles,ファイル移動1)}")
                AddMenu(procMenuClick, .DropDownItems, "CopyFile", "コピーファイル {%GET(CopyFile,ファイルコピー1)}", "{%GET(CopyFile,ファイルコピー1)}")
                AddMenu(procMenuClick, .DropDownItems, "CopyFiles", "コピーファイルリスト {%GET(CopyFiles,ファイルコピー1)}", "{%GET(CopyFiles,ファイルコピー1)}")

            End With

            With AddSubMenu(.DropDownItems, "AboutStatus", "状態取得関連")
                AddMenu(procMenuClick, .DropDownItems, "SettingName", "設定名 {%GET(SettingName)}", "{%GET(SettingName)}")
                AddMenu(procMenuClick, .DropDownItems, "ProcName", "処理名 {%GET(ProcName)}", "{%GET(ProcName)}")
                AddMenu(procMenuClick, .DropDownItems, "FileCount", "ファイル数 {%GET(FileCount)}", "{%GET(FileCount)}")
                AddMenu(procMenuClick, .DropDownItems, "FileLoopCount", "ファイルループカウンタ {%GET(FileLoopCount)}", "{%GET(FileLoopCount)}")
            End With

            With AddSubMenu(.DropDownItems, "GlobalData", "グローバルデータ")
                AddMenu(procMenuClick, .DropDownItems, "GetGlobalData", "グローバルデータ取得 {%GET_GLOBAL_DATA(名前)}", "{%GET_GLOBAL_DATA(名前)}")
                ' Without a Home node only the generic global-data item appears; with one, each
                ' key under the global data list view adds a ready-filled item.
                If mSettingData.Exists("Home") Then
                    Dim setting As TreeDBClass = mSettingData.Thread("Home").Thread("HomeType").Thread("livGlobalDataList").Thread("ListViewItem")
                    For Each key As String In setting.Keys
                        ' All these items share the name GetGlobalData, so only the macro text
                        ' differs between them; for a key rate the pasted text is
                        ' {%GET_GLOBAL_DATA(rate)}.
                        AddMenu(procMenuClick, .DropDownItems, "GetGlobalData", "グローバルデータ取得 {%GET_GLOBAL_DATA(" & key & ")}", "{%GET_GLOBAL_DATA(" & key & ")}")
                    Next
                End If
            End With

            With AddSubMenu(.DropDownItems, "String", "文字列操作")
                AddMenu(procMenuClick, .DropDownItems, "Trim", "両端スペース削除 {%TRIM(対象文字列)}", "{%TRIM(対象文字列)}")
                AddMenu(procMenuClick, .DropDownItems, "Len", "文字長 {%LEN(文字列)}", "{%LEN(文字列)}")
                AddMenu(procMenuClick, .DropDownItems, "Left", "左部分取得 {%LEFT(文字列,文字数)}", "{%LEFT(文字列,文字数)}")
                AddMenu(procMenuClick, .DropDownItems, "Right", "右部分取得 {%RIGHT(文字列,文字数)}", "{%RIGHT(文字列,文字数)}")
                AddMenu(procMenuClick, .DropDownItems, "Mid", "部分取得 {%MID(対象文字列,開始位置,文字数)}", "{%MID(対象文字列,開始位置,文字数)}")

                AddMenu(procMenuClick, .DropDownItems, "ToUpper", "大文字変換 {%TO_UPPER(文字列)}", "{%TO_UPPER(文字列)}")
                AddMenu(procMenuClick, .DropDownItems, "ToLower", "小文字変換 {%TO_LOWER(文字列)}", "{%TO_LOWER(文字列)}")

                AddMenu(procMenuClick, .DropDownItems, "Replace", "置換 {%REPLACE(対象文字列,置換対象文字列,置換文字列)}", "{%REPLACE(対象文字列,置換対象文字列,置換文字列)}")
                AddMenu(procMenuClick, .DropDownItems, "RegexReplace", "正規表現置換 {%REGEX_REPLACE(対象文字列,置換対象文字列,置換文字列)}", "{%REGEX_REPLACE(対象文字列,置換対象文字列,置換文字列)}")
                ' Square brackets in the pasted text are literal and are inserted as written.
                AddMenu(procMenuClick, .DropDownItems, "RegexCapture", "正規表現文字取得(簡易) {%REGEX_CAPTURE(正規表現,文字列,[オプション])}", "{%REGEX_CAPTURE(正規表現,文字列,[オプション])}")

                AddMenu(procMenuClick, .DropDownItems, "Format", "フォーマット {%FORMAT(値,書式文字列)}", "{%FORMAT(値,書式文字列)}")
                AddMenu(procMenuClick, .DropDownItems, "String", "文字列複製 {%STRING(文字列,繰り返し回数)}", "{%STRING(文字列,繰り返し回数)}")

            End With
        End With
    End Sub

    Friend Sub MacroMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The form's active control is passed through GetActiveControl, and the type of the result
        ' decides whether anything is pasted.
        Dim ControlObj As Control = GetActiveControl(mForm.ActiveControl)

        ' The comparison is on the exact type name, so a control of a class derived from TextBox,
        ' or a RichTextBox, receives nothing.
        If ControlObj.GetType.Name = "TextBox" Then
            PasteText(ControlObj, sender.tag.ToString)
        End If

    End Sub


End Class
