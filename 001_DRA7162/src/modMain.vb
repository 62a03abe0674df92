' Acts as the application entry point. It fixes the resource culture, then builds and creates the
' per-machine, roaming and Documents folders named after the executable. Next it loads three XML
' settings files, or writes defaults when a file is missing. If no other instance is running, it
' hands all of this to the MDI main form and runs it modally; otherwise it shows a localized
' warning. Global_CI must be set before any form looks up resources, and the folders must exist
' before the XML files are written.
Imports System.IO
Imports System.Globalization
Imports MyData
Imports MyDraLibrary
Imports MyUtility
Imports System.Reflection

Module modMain
    ''' <summary>アプリのユーザーフォルダ名</summary>
    Private m_sAppExeName As String
    ''' <summary>オールユーザーズフォルダのパス</summary>
    Private m_sAllUsersAppDataPath As String
    ''' <summary>アプリケーションフォルダパス(ローミング)</summary>
    Private m_sAppDataPath As String
    ''' <summary>アプリケーションフォルダパス(パーソナル)</summary>
    Private m_sAppPersonalPath As String
    ''' <summary>アプリケーションフォルダパス(プログラム)</summary>
    Private m_sAppExePath As String
    ''' <summary>設定情報</summary>
    Private m_cSetCond As clsSetCond
    ''' <summary>画面情報</summary>
    Private m_cEnviron As clsEnviron
    ''' <summary>画面情報(パーソナル)</summary>
    Private m_cEnvironPersonal As clsEnvironPersonal
    ''' <summary>
    ''' Unlike the other fields, this one is created at declaration and passed to the main form
    ''' unchanged.
    ''' </summary>
    Private m_cExtns As New clsExtns
    ''' <summary>一時パス名(読)※アプリケーション起動時に１度パスを生成する</summary>
    Private m_sTempPath As String
    ''' <summary>一時パス名(FDT)※アプリケーション起動時に１度パスを生成する</summary>
    Private m_sTempPathFDT As String
    ''' <summary>日本語カルチャー</summary>
    Public Global_CI As System.Globalization.CultureInfo
    ''' <summary>測定器の並び(条件コレクションの位置)</summary>
    Friend Enum eLibID
        ''' <summary>
        ''' Used as an index into the condition collection; frmVersion reads element 0 through this
        ''' value.
        ''' </summary>
        DRA01 = 0
    End Enum

    <STAThread()> _
    Sub Main()
        ' Set before anything else so that later ResourceManager lookups get a culture.
        Global_CI = New System.Globalization.CultureInfo("ja-JP")
        Dim cAssemblyAtt As New clsAssemblyAttribute()
        ''タイトル
        Dim sTitle As String = cAssemblyAtt.GetTitle()

        '現在のスタイルを適用(アプリケーションを起動直後に１度だけ実行)
        Application.EnableVisualStyles()

        ' Gives, for example, "Foo" for "Foo.exe". The name is used as the folder name under each
        ' root and as the warning caption.
        m_sAppExeName = Path.GetFileNameWithoutExtension(Application.ExecutablePath)

        'オールユーザーズフォルダパスセット(書)「C:\ProgramData\(CompanyName)\(アプリ名)」
        m_sAllUsersAppDataPath = Path.Combine( _
                                    Path.Combine( _
                                        Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RENRENIA"), _
                                 m_sAppExeName)
        ' CreateDirectory also creates the missing intermediate company folder.
        If Not Directory.Exists(m_sAllUsersAppDataPath) Then
            Directory.CreateDirectory(m_sAllUsersAppDataPath)
        End If
        'ユーザーパスセット(書「C:\Users\(ユーザー名)\AppData\Roaming\RENRENIA」
        m_sAppDataPath = Path.Combine( _
                                    Path.Combine( _
                                            Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "RENRENIA"), _
                                 m_sAppExeName)
        If Not Directory.Exists(m_sAppDataPath) Then
            Directory.CreateDirectory(m_sAppDataPath)
        End If

        'マイドキュメントセット(読書「C:\Users\(ユーザー名)\Documents\(アプリ名)」
        m_sAppPersonalPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), _
                                          m_sAppExeName)
        If Not Directory.Exists(m_sAppPersonalPath) Then
            Directory.CreateDirectory(m_sAppPersonalPath)
        End If

        'プログラムパスセット(読)
        m_sAppExePath = Path.GetDirectoryName(Application.ExecutablePath) 'Applicationオブジェクトがプロセス終了時に解放される為、ローカル変数に格納(.ExecutablePath はインストール先=パーソナルフォルダ内と同じパスが返ってくる)
        '一時パス名(読書)※アプリケーション起動時に１度パスを生成する
        m_sTempPath = Path.Combine(m_sAllUsersAppDataPath, "Temp")
        ' Both temp paths are only composed here; neither folder is created in this method.
        m_sTempPathFDT = Path.Combine(m_sAllUsersAppDataPath, "TempFDT")

        '設定情報セット(読書)
        m_cSetCond = New clsSetCond()
        With m_cSetCond
            .sXmlFileName = Path.Combine(m_sAllUsersAppDataPath, "SetCond.xml")
            ' When the file exists, its settings are loaded. Otherwise the defaults are saved, so
            ' the file exists on the next start.
            If System.IO.File.Exists(.sXmlFileName) = True Then
                '読込
                .LoadXml()
            Else
                '書込
                .SaveXml()
            End If
        End With

        '環境情報設定情報セット(読書)
        m_cEnviron = New clsEnviron()
        With m_cEnviron
            ' Same file name as the personal settings below, but kept apart by living in the
            ' all-users folder rather than the roaming one.
            .sXmlFileName = Path.Combine(m_sAllUsersAppDataPath, "EnvironCond.xml")
            If System.IO.File.Exists(.sXmlFileName) = True Then
                '読込
                .LoadXml()
            Else
                '書込
                .SaveXml()
            End If
        End With

        '環境情報設定情報(パーソナル)セット(読書)
        m_cEnvironPersonal = New clsEnvironPersonal()
        With m_cEnvironPersonal
            .sXmlFileName = Path.Combine(m_sAppDataPath, "EnvironCond.xml")
            If System.IO.File.Exists(.sXmlFileName) = True Then
                '読込
                .LoadXml()
            Else
                ' On first run, the personal settings are seeded with the Documents folder path
                ' before being saved.
                .SetInit(m_sAppPersonalPath)
                '書込
                .SaveXml()
            End If
        End With

        '******************部品配置*********************************************************************************
        Dim frmMDIMain As New mdiMain()
        Dim clsUtility As New clsUtility

        '二重起動チェック
        If clsUtility.PrevInstance() = False Then
            With m_cEnviron
                ' Applies the window rectangle stored in the environment settings to the form
                ' before it is shown.
                .cRect_Main.SetForm_FromProperties(frmMDIMain)
            End With
            frmMDIMain.sMeText = sTitle
            frmMDIMain.cSetCond = m_cSetCond
            frmMDIMain.cEnviron = m_cEnviron
            frmMDIMain.cEnvironPersonal = m_cEnvironPersonal
            frmMDIMain.sAppPersonalPath = m_sAppPersonalPath
            frmMDIMain.sAppExeName = m_sAppExeName
            frmMDIMain.sTempPath = m_sTempPath
            frmMDIMain.sTempPathFDT = m_sTempPathFDT
            frmMDIMain.cExtns = m_cExtns

            ''アプリケーションを実行
            With frmMDIMain
                ' There is no Application.Run, so ShowDialog's modal loop serves as the message
                ' loop. Main continues, and disposes the form, only after the user closes it.
                .ShowDialog()
                .Dispose()
            End With
        Else
            ' Message M001 comes from the resMain resources of the main form's assembly.
            Dim lsMessage As System.Resources.ResourceManager = _
                New System.Resources.ResourceManager(frmMDIMain.GetType().Assembly.GetName().Name & ".resMain", frmMDIMain.GetType().Assembly)
            MessageBox.Show(lsMessage.GetString("M001", Global_CI), m_sAppExeName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ' In this branch the form is never shown, and its reference is simply dropped without
            ' Dispose.
            frmMDIMain = Nothing
        End If

        '**********利用が終了したオブジェクト変数の解放(dispose)****************************************************
        m_cSetCond = Nothing
        m_cEnviron = Nothing
        m_cEnvironPersonal = Nothing
        m_cExtns = Nothing
    End Sub
End Module
