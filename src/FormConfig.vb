' Declares part of a Windows Forms form: controls held in WithEvents fields, and private fields
' for context-menu helpers, a tab page manager, mAddProcRefName, and the settings and control-name
' data the form works with. Because the class is Partial, it merges with the form's other parts
' into one class, and all those parts share these fields. Option Explicit makes every variable
' need a declaration.
Option Explicit On

Imports TechnoStyle.DocuWorks

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FormConfig
    Inherits System.Windows.Forms.Form

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' With WithEvents, assigning a new control to one of these fields moves any Handles-clause
    ''' handlers from the old object to the new one.
    ''' </summary>
    Friend WithEvents Panel76 As Panel
    Friend WithEvents btnMailServerTestSend As Button
    Friend WithEvents Panel77 As Panel
    Friend WithEvents btnMoveCopyRefFolderTo As Button
    Friend WithEvents Panel78 As Panel
    Friend WithEvents btnConvertXdwRefToFolder As Button
    Friend WithEvents chkCommonNotifyIcon As CheckBox
    Friend WithEvents chkCommonTimerStart As CheckBox
    Friend WithEvents chkCommonStartMinimize As CheckBox
    Friend WithEvents StatusStrip1 As StatusStrip
    Friend WithEvents ToolStripStatusLabel1 As ToolStripStatusLabel
    Friend WithEvents lblBatchLogCyclicMax2 As Label
    Friend WithEvents lblCommonLogCyclicMax2 As Label
    Friend WithEvents cboMailServerSecureType As ComboBox
    Friend WithEvents chkMailServerNoCheckHost As CheckBox
    Friend WithEvents Label53 As Label
    Friend WithEvents chkCommonEndQuestion As CheckBox
    Friend WithEvents Label54 As Label
    Friend WithEvents btnBatchListAddBatch As Button
    Friend WithEvents Label55 As Label
    Friend WithEvents btnMailServerListAddMailServer As Button

    Private mContextMenu As AppConfigMenuClass '処理で使うコンテクストメニュー（TreeView）
    Private mMacroContextMenu As AppMacroMenuClass 'マクロ（テキストボックス）で使うコンテクストメニュー
    Private mTabPageManager As TabPageManagerClass
    Private mAddProcRefName As String

    Private mSetting As TreeDBClass 'アプリケーション設定とバッチ処理リストを保存するTreeDBデータ（保存ファイル名＝eDocMonitorFactory.settingFileName　）
    Private mControlList As DataClass 'フォーム内のコントロール名と、データーファイル内変数名テーブル

End Class
