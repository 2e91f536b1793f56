''' <summary>
''' Program start and the objects every part of the program shares.
''' </summary>
Public Module ModuleMain
    ''' <summary>
    ''' Main fills this from the per-user Proc.ini, and gConfigInfo from Info.ini in the same
    ''' folder.
    ''' </summary>
    Public gConfig As TreeDBClass       'アプリケーション設定とバッチ処理リスト
    Public gConfigInfo As TreeDBClass   '画面サイズなど個人の設定
    Public gIni As AppIniFileClass
    Public gFormMain As FormMain
    Public gFormMessage As FormMessage
    Public gFormConfig As FormConfig

    ''' <summary>
    ''' このプログラムの名前（設定フォルダ、一時フォルダ、画面タイトルに使う）
    ''' </summary>
    Public ReadOnly Property AppName As String
        Get
            ' The name comes from the assembly name. Renaming the assembly therefore changes the
            ' settings folder, the temp folder and every message box title.
            Return GetType(ModuleMain).Assembly.GetName().Name
        End Get
    End Property

    Public Sub Main()
        Try
            Application.EnableVisualStyles()
            Application.SetCompatibleTextRenderingDefault(False)
            '設定ファイル名（ユーザーごと、全ユーザー共通）
            Dim lUser As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), AppName)
            Dim lAll As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), AppName)
            ' Only the per-user folder is created. The all-users Proc.ini and Info.ini paths are
            ' only named, so their folder may not exist.
            IO.Directory.CreateDirectory(lUser)
            gIni = New AppIniFileClass With {
                .ProcIniFileName = Path.Combine(lUser, "Proc.ini"),
                .InfoIniFileName = Path.Combine(lUser, "Info.ini"),
                .ProcIniFileNameInAllUsers = Path.Combine(lAll, "Proc.ini"),
                .InfoIniFileNameInAllUsers = Path.Combine(lAll, "Info.ini"),
                .ScheduleIniFileName = ""
            }
            ' The settings trees and gFormMessage are built before FormMain, so FormMain's
            ' constructor can already use them.
            gConfig = New TreeDBClass(gIni.ProcIniFileName)
            gConfigInfo = New TreeDBClass(gIni.InfoIniFileName)
            gFormMessage = New FormMessage
            gFormMain = New FormMain
            Application.Run(gFormMain)
        Catch ex As Exception
            ' A failure during startup, such as a settings folder that cannot be created, ends in
            ' this message box rather than an unhandled exception.
            ErrorMessage(ex)
        End Try
    End Sub

    ''' <summary>
    ''' エラーメッセージ表示
    ''' </summary>
    Public Sub ErrorMessage(ex As Exception)
        Dim lMessage As String = ex.Message
        ' An AppException supplies its own composed text through CreateMessage. Any other
        ' exception shows only its Message, without type or stack.
        If TypeOf ex Is AppException Then
            lMessage = CType(ex, AppException).CreateMessage
        End If
        MessageBox.Show(lMessage, AppName, MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>
    ''' このプログラムの一時フォルダの下に、指定の名前のフォルダを作成してそのパスを返す
    ''' </summary>
    Public Function CreateTempFolder(vName As String) As String
        ' For example, vName "Work" gives a Work folder under an AppName folder in the user's temp
        ' folder. CreateDirectory makes any missing parent and does nothing when the folder
        ' exists, so repeated calls return the same path and keep its files.
        Dim lPath As String = Path.Combine(Path.GetTempPath(), AppName, vName)
        IO.Directory.CreateDirectory(lPath)
        Return lPath
    End Function
End Module
