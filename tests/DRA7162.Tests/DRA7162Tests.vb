Imports System.IO
Imports DRA7162

Public Class DRA7162Tests

    ''' <summary>
    ''' Combines the temp folder with a GUID in "N" form (32 hex digits, no dashes), so repeated or
    ''' parallel runs never share a settings file. Only the path is made here; the file appears when
    ''' SaveXml writes it.
    ''' </summary>
    Private Shared Function TempXml() As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".xml")
    End Function

    <Fact>
    Public Sub SettingsSurviveSaveAndLoad()
        ' Each settings class gets its own file, so one class's save can never satisfy another
        ' class's load. The Finally block deletes all three even when an assertion fails part way.
        Dim sSet As String = TempXml(), sEnv As String = TempXml(), sPer As String = TempXml()
        Try
            Dim cSet As New clsSetCond With {.sXmlFileName = sSet}
            ' 1234 is an arbitrary non-default value for recorder key 1, so a load that silently
            ' kept defaults would fail the check on cSetReload.
            cSet.cDraConds.ItemByKey(1).cCommonCond.nMemory = 1234
            ' Success is reported as 0, the same code the LoadXml calls below are checked against.
            Assert.Equal(0, cSet.SaveXml())
            ' Loading works out the recorder register values, so the loaded copy is saved and loaded again.
            Dim cSetLoad As New clsSetCond With {.sXmlFileName = sSet}
            Assert.Equal(0, cSetLoad.LoadXml())
            cSetLoad.SaveXml()
            Dim cSetReload As New clsSetCond With {.sXmlFileName = sSet}
            Assert.Equal(0, cSetReload.LoadXml())
            Assert.Equal(1234, cSetReload.cDraConds.ItemByKey(1).cCommonCond.nMemory)
            ' The comparison is against cSetLoad, not cSet: cSet never went through a load, so it
            ' lacks the values a load works out, while both loaded objects have them.
            Assert.True(cSetReload.EqualProperties(cSetLoad))

            ' A flag, a panel width and the rectangle on the next line are all set away from their
            ' defaults. A load that read nothing would therefore not compare equal.
            Dim cEnv As New clsEnviron With {.sXmlFileName = sEnv, .blnConnectOnStart = True, .nPanelWidth_Main = 321}
            cEnv.cRect_Main.tRect = New Rectangle(10, 20, 640, 480)
            cEnv.SaveXml()
            Dim cEnvLoad As New clsEnviron With {.sXmlFileName = sEnv}
            cEnvLoad.LoadXml()
            Assert.True(cEnvLoad.EqualProperties(cEnv))
            ' The rectangle is checked once more as a plain value: position 10,20, size 640x480.
            Assert.Equal(New Rectangle(10, 20, 640, 480), cEnvLoad.cRect_Main.tRect)

            Dim cPer As New clsEnvironPersonal With {.sXmlFileName = sPer}
            ' SetInit builds the personal paths from the temp folder. sFileName is set afterwards
            ' so that SetInit cannot overwrite it.
            cPer.SetInit(Path.GetTempPath())
            cPer.sFileName = "Test01"
            cPer.SaveXml()
            Dim cPerLoad As New clsEnvironPersonal With {.sXmlFileName = sPer}
            cPerLoad.LoadXml()
            Assert.True(cPerLoad.EqualProperties(cPer))
            Assert.Equal("Test01", cPerLoad.sFileName)
        Finally
            ' File.Delete does not throw for a missing file in an existing folder. Cleanup
            ' therefore also runs when a save failed before writing anything.
            For Each s As String In New String() {sSet, sEnv, sPer}
                File.Delete(s)
            Next
        End Try
    End Sub

    ''' <summary>
    ''' Hand-wires mdiMain with the fields the tests need, using the temp folder for both temp paths
    ''' and fresh settings objects.
    ''' </summary>
    Friend Shared Function NewMainWindow() As mdiMain
        ' Fixes the culture to ja-JP, so the captions the window reads for itself are the Japanese
        ' ones the next test compares against.
        modMain.Global_CI = New Globalization.CultureInfo("ja-JP")
        Dim cPer As New clsEnvironPersonal()
        cPer.SetInit(Path.GetTempPath())
        Dim f As New mdiMain()
        f.sMeText = "DRA7162"
        f.cSetCond = New clsSetCond()
        f.cEnviron = New clsEnviron()
        f.cEnvironPersonal = cPer
        f.sAppExeName = "DRA7162"
        f.sTempPath = Path.GetTempPath()
        f.sTempPathFDT = Path.GetTempPath()
        f.cExtns = New clsExtns()
        Return f
    End Function

    <Fact>
    Public Sub MainWindowBuildsItsMenusFromResMain()
        Dim f As mdiMain = NewMainWindow()
        Try
            f.Show()
            Dim sMenus As New List(Of String)
            For Each t As ToolStripItem In f.MenuStrip.Items
                sMenus.Add(t.Text)
            Next
            ' Six top-level captions in this order. The sixth, at index 5, is the menu the version
            ' dialog test clicks into.
            Assert.Equal(New String() {"ファイル(&F)", "表示(&V)", "測定(&M)", "その他(&O)", "ウィンドウ(&W)", "ヘルプ(&H)"}, sMenus.ToArray())
            Assert.Equal("接続", f.btnConnect.Text)
            Assert.Equal("チェック", f.btnCheck.Text)
        Finally
            f.Dispose()
        End Try
    End Sub

    ''' <summary>Closing a dialog releases its icon (DestroyIcon); the main window's image lists must survive it.</summary>
    <Fact>
    Public Sub VersionDialogOpensAgainAfterClosing()
        Dim f As mdiMain = NewMainWindow()
        Dim sTitles As New List(Of String)
        ' The timer ticks on the message loop, which keeps running inside each modal dialog. Each
        ' tick records and closes every modal form, which is what lets PerformClick return.
        ' OpenForms is copied with ToArray first, because closing a form changes that collection.
        Dim t As New Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               For Each o As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If o.Modal Then sTitles.Add(o.Text) : o.Close()
                               Next
                           End Sub
        Try
            f.Show()
            ' Item 5 is the last top-level menu from the previous test; the first entry of its
            ' drop-down opens the version dialog.
            Dim menuVersion As ToolStripItem = CType(f.MenuStrip.Items(5), ToolStripMenuItem).DropDownItems(0)
            t.Start()
            menuVersion.PerformClick()
            ' The second click is the case under test: the dialog must open again after its first
            ' instance has been closed.
            menuVersion.PerformClick()
            ' Two identical titles show that both clicks opened a modal dialog and that the timer
            ' closed each one.
            Assert.Equal(New String() {"バージョン情報", "バージョン情報"}, sTitles.ToArray())
        Finally
            t.Dispose()
            f.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The program started (under a name of its own, so its folders are new) with only the shared
    ''' EnvironCond.xml there: that file is read and left as it is, SetCond.xml and the personal
    ''' EnvironCond.xml are written.
    ''' </summary>
    <Fact>
    Public Sub StartReadsTheSettingsThereAndWritesTheMissingOnes()
        ' A name with 8 random hex characters gives fresh shared and per-user folders. The program
        ' then finds nothing there but the EnvironCond.xml written below.
        Dim sName As String = "DRA7162T" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' CodeBase is a file URI; LocalPath turns it into a file path, whose folder holds the
        ' built program to copy.
        Dim sBin As String = Path.GetDirectoryName(New Uri(GetType(mdiMain).Assembly.CodeBase).LocalPath)
        Dim sRun As String = Path.Combine(Path.GetTempPath(), sName)
        Dim sShared As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "RENRENIA", sName)
        Dim sEnv As String = Path.Combine(sShared, "EnvironCond.xml")
        Dim sUserEnv As String = Path.Combine(sRun, ".config", "RENRENIA", sName, "EnvironCond.xml")
        Directory.CreateDirectory(sRun)
        For Each s As String In Directory.GetFiles(sBin)
            ' Only the executable is renamed, so the started program carries the unique name that
            ' the shared and per-user paths above are built from.
            File.Copy(s, Path.Combine(sRun, Path.GetFileName(s).Replace("DRA7162.exe", sName & ".exe")))
        Next
        Directory.CreateDirectory(sShared)
        Dim cEnv As New clsEnviron With {.sXmlFileName = sEnv}
        cEnv.cRect_Main.tRect = New Rectangle(10, 20, 700, 500)
        cEnv.SaveXml()
        ' The text is kept so the end of the test can prove the shared file was read but not
        ' rewritten.
        Dim sEnvText As String = File.ReadAllText(sEnv)

        ' The program runs under mono. UseShellExecute must be False for EnvironmentVariables to
        ' apply to the child process.
        Dim psi As New ProcessStartInfo("mono", Path.Combine(sRun, sName & ".exe")) With {.UseShellExecute = False}
        psi.EnvironmentVariables("HOME") = sRun
        Dim p As Process = Process.Start(psi)
        Try
            Dim tEnd As Date = Date.Now.AddSeconds(30)
            ' Waits up to 30 s in 100 ms steps for the per-user file, and stops early if the
            ' process exits. The per-user file is taken as the sign that start-up has written its
            ' settings.
            Do Until File.Exists(sUserEnv) OrElse Date.Now > tEnd OrElse p.HasExited
                Threading.Thread.Sleep(100)
            Loop
            ' A further 500 ms lets any write still under way finish before the files are checked.
            Threading.Thread.Sleep(500)
            Assert.True(File.Exists(Path.Combine(sShared, "SetCond.xml")))
            Assert.True(File.Exists(sUserEnv))
            Assert.Equal(sEnvText, File.ReadAllText(sEnv))
        Finally
            ' The process is killed only if still running. WaitForExit gives it up to 5 s to let
            ' go of the copied files before both folders are deleted.
            If Not p.HasExited Then p.Kill()
            p.WaitForExit(5000)
            Directory.Delete(sShared, True)
            Directory.Delete(sRun, True)
        End Try
    End Sub

End Class
