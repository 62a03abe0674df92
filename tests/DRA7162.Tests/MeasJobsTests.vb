Imports System.IO
Imports DRA7162

''' <summary>
''' Measuring jobs run from the main window (or their dialog) through the program's own workers
''' against the recorder stand-in. Message boxes met on the way are closed and listed in m_lstBox.
''' </summary>
Public Class MeasJobsTests
    Implements IDisposable

    ''' <summary>
    ''' xUnit makes a new instance for each test, so every test gets its own folder, created in New
    ''' and deleted in Dispose.
    ''' </summary>
    Private ReadOnly m_sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
    Private ReadOnly m_lstBox As New List(Of String)
    ''' <summary>
    ''' Polled every 200 ms from New until Dispose, to close message boxes as they appear.
    ''' </summary>
    Private ReadOnly m_tBox As New Timer With {.Interval = 200}

    ''' <summary>
    ''' Mono's WinForms context posts every worker's end (BackgroundWorker) to one control made on
    ''' the first thread that used forms, maybe another test's. For this test it is a control of this
    ''' thread, as the program's one UI thread has it.
    ''' </summary>
    Private ReadOnly m_fiInvoke As Reflection.FieldInfo = GetType(WindowsFormsSynchronizationContext).GetField("invoke_control", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
    Private ReadOnly m_cInvokeOld As Object

    Public Sub New()
        Directory.CreateDirectory(m_sDir)
        Dim cContext As New WindowsFormsSynchronizationContext()
        ' The previous control is saved here and put back in Dispose, so later tests see the field
        ' as it was.
        m_cInvokeOld = m_fiInvoke.GetValue(Nothing)
        Dim c As New Control()
        ' CreateControl makes the handle on this thread. Worker ends posted to it then run in this
        ' thread's DoEvents calls in Pump.
        c.CreateControl()
        m_fiInvoke.SetValue(Nothing, c)
        modMain.Global_CI = New Globalization.CultureInfo("ja-JP")
        AddHandler m_tBox.Tick, Sub()
                                    For Each o As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                        ' Only message boxes are recorded and closed; tests that
                                        ' expect none assert that m_lstBox stays empty.
                                        If o.Modal AndAlso o.GetType().Name = "MessageBoxForm" Then m_lstBox.Add(o.Text) : o.Close()
                                    Next
                                End Sub
        m_tBox.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_fiInvoke.SetValue(Nothing, m_cInvokeOld)
        m_tBox.Dispose()
        Directory.Delete(m_sDir, True)
    End Sub

    ''' <summary>Runs the window messages until bDone, at most nSec seconds.</summary>
    Private Shared Function Pump(ByVal bDone As Func(Of Boolean), Optional ByVal nSec As Integer = 30) As Boolean
        Dim tEnd As Date = Date.Now.AddSeconds(nSec)
        ' Returns False at the deadline instead of throwing, so each caller asserts the outcome.
        ' The 10 ms sleep keeps the loop from spinning.
        Do Until bDone()
            If Date.Now > tEnd Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
        Return True
    End Function

    ''' <summary>Settings saved and loaded as at start: channels 1 and 2 on, the stand-in's port.</summary>
    Private Function NewSetCond(ByVal nPort As Integer, ByVal sngClock As Single, ByVal nMemory As Integer, ByVal nFreeRunMemory As Integer, Optional ByVal aCh1 As Action(Of MyDraLibrary.clsDraChCond) = Nothing) As clsSetCond
        Dim cSet As New clsSetCond With {.sXmlFileName = Path.Combine(m_sDir, "SetCond.xml")}
        With cSet.cDraConds.ItemByKey(1)
            CType(.cIfCond, MyIfCtrl.clsSocketCond).sHostIP = "127.0.0.1"
            CType(.cIfCond, MyIfCtrl.clsSocketCond).nPortNumber = nPort
            .cCommonCond.sngSampleClockMilliSec = sngClock
            .cCommonCond.nMemory = nMemory
            .cCommonCond.nFreeRunMemory = nFreeRunMemory
            For Each c As MyDraLibrary.clsDraChCond In .cDraChConds.GetValueList()
                c.nOnOff = If(c.nCh <= 2, 1, 0)
            Next
            If aCh1 IsNot Nothing Then aCh1(.cDraChConds.ItemByKey(1))
        End With
        ' Saved and loaded again, so the returned object carries the values LoadXml works out, as
        ' at program start.
        cSet.SaveXml()
        Dim cLoad As New clsSetCond With {.sXmlFileName = cSet.sXmlFileName}
        cLoad.LoadXml()
        Return cLoad
    End Function

    ''' <summary>Main window as modMain builds it, data and temp folders under m_sDir, connected.</summary>
    Private Function NewConnectedMainWindow(ByVal cSet As clsSetCond, ByVal cPer As clsEnvironPersonal) As mdiMain
        cPer.SetInit(m_sDir)
        Dim f As New mdiMain With {.sMeText = "DRA7162", .cSetCond = cSet, .cEnviron = New clsEnviron(), .cEnvironPersonal = cPer,
                                   .sAppExeName = "DRA7162", .sTempPath = Path.Combine(m_sDir, "Temp"), .cExtns = New clsExtns(),
                                   .sTempPathFDT = Path.Combine(m_sDir, "TempFDT")}
        f.Show()
        f.btnConnect.PerformClick()
        ' Connecting counts as finished once btnManual becomes enabled, waited for up to 30 s.
        Assert.True(Pump(Function() f.btnManual.Enabled))
        Return f
    End Function

    Private Function DataFiles() As String()
        ' Sorted by write time; ties go to the shorter path, then by text, so "x9.dat" comes
        ' before "x10.dat" when their times are equal.
        Return Directory.GetFiles(m_sDir, "*.dat").OrderBy(Function(s) File.GetLastWriteTime(s)).ThenBy(Function(s) s.Length).ThenBy(Function(s) s).ToArray()
    End Function

    <Fact>
    Public Sub ManualTriggerWritesTheRecordedSamplesOfTwoChannels()
        Using r As New RecorderStandIn()
            Dim cPer As New clsEnvironPersonal()
            ' 1 ms clock, 300 samples, and a free-run memory of 50000 so only the manual length
            ' matters.
            Dim f As mdiMain = NewConnectedMainWindow(NewSetCond(r.nPort(0), 1, 300, 50000), cPer)
            Try
                Dim sIdle As String = f.btnManual.Text
                f.btnManual.PerformClick()
                Assert.True(Pump(Function() f.btnManual.Text = sIdle AndAlso f.btnManual.Enabled))
                ' 300 samples of 2 channels, 2 bytes each, under the file condition's name.
                Dim sDat As String = Path.Combine(cPer.sPath_ForWrite, cPer.sFileName & ".dat")
                ' 300 samples x 2 channels x 2 bytes = 1200 bytes.
                Assert.Equal(300 * 2 * 2, New FileInfo(sDat).Length)
                Dim sHed As String = File.ReadAllText(Path.ChangeExtension(sDat, ".hed"))
                Assert.Contains("NUM_SAMPS 300", sHed)
                Assert.Contains("NUM_SERIES 2", sHed)
                Assert.Contains("DRA_TRIGGER_TYPE MANUAL", sHed)
                Assert.Empty(m_lstBox)
            Finally
                f.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub FreeRunWritesOneFileForEachFreeRunMemoryLength()
        Using r As New RecorderStandIn()
            Dim f As mdiMain = NewConnectedMainWindow(NewSetCond(r.nPort(0), 5, 300, 100), New clsEnvironPersonal())
            Try
                Dim sIdle As String = f.btnFreeRun.Text
                f.btnFreeRun.PerformClick()
                ' The monitor temp header is written at start; files follow every 100 samples (0.5 s).
                Assert.True(Pump(Function() File.Exists(Path.Combine(m_sDir, "TempFDT", "Temp.hed")) AndAlso DataFiles().Length >= 2))
                f.btnFreeRun.PerformClick()
                Assert.True(Pump(Function() f.btnFreeRun.Text = sIdle AndAlso f.btnFreeRun.Enabled))
                Dim sDats() As String = DataFiles()
                ' Two full files were seen before stopping, and stopping writes the last one, so
                ' at least three exist.
                Assert.True(sDats.Length >= 3)
                For i As Integer = 0 To sDats.Length - 1
                    Dim nLen As Long = New FileInfo(sDats(i)).Length
                    ' Every file but the last holds exactly 100 samples, 400 bytes. The last may
                    ' be partial: between one sample of both channels (4 bytes) and a full file.
                    If i < sDats.Length - 1 Then Assert.Equal(100 * 2 * 2, nLen) Else Assert.InRange(nLen, 4, 100 * 2 * 2)
                Next
                Assert.Contains("NUM_SAMPS 100", File.ReadAllText(Path.ChangeExtension(sDats(0), ".hed")))
                Assert.Empty(m_lstBox)
            Finally
                f.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DataTriggerNotMetIsCancelledBySecondPress()
        Using r As New RecorderStandIn()
            ' Channel 1 triggers above 30000, which its input never reaches.
            Dim cSet As clsSetCond = NewSetCond(r.nPort(0), 1, 300, 50000, Sub(c)
                                                                                c.nDTrgOnOff = 1
                                                                                c.nDTrgTypeNum = 1
                                                                                c.sngDTrgLevel = 30000
                                                                            End Sub)
            Dim f As mdiMain = NewConnectedMainWindow(cSet, New clsEnvironPersonal())
            Try
                Dim sIdle As String = f.btnDataTrg.Text
                f.btnDataTrg.PerformClick()
                ' The 1 s pump is expected to time out, showing the measurement is still waiting
                ' for its trigger.
                Assert.False(Pump(Function() f.btnDataTrg.Text = sIdle, 1))
                f.btnDataTrg.PerformClick()
                Assert.True(Pump(Function() f.btnDataTrg.Text = sIdle AndAlso f.btnDataTrg.Enabled))
                ' Cancelling before the trigger leaves no data file.
                Assert.Empty(DataFiles())
                Assert.Empty(m_lstBox)
            Finally
                f.Dispose()
            End Try
        End Using
    End Sub

    Private Shared Function IsFreePort(ByVal nPort As Integer) As Boolean
        ' Binding a listener on loopback succeeds only when the port is free; any exception counts
        ' as taken.
        Try
            Dim c As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, nPort)
            c.Start()
            c.Stop()
            Return True
        Catch
            Return False
        End Try
    End Function

    <Fact>
    Public Sub MeterIPSendsTheNewPortToTheRecorder()
        ' The dialog takes ports 50000 to 50999 only; two free ones are looked for at run time.
        Dim nPort As Integer = Enumerable.Range(50000, 999).First(Function(n) IsFreePort(n) AndAlso IsFreePort(n + 1))
        Using r As New RecorderStandIn(1, nPort), fOwner As New Form(), f As New frmSetMeterIP()
            Dim cSocket As New MyIfCtrl.clsSocketCond With {.sHostIP = "127.0.0.1", .nPortNumber = nPort}
            f.cSocketCond = cSocket
            Dim t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   ' The timer stops itself at once, so these steps run only one
                                   ' time, inside the modal loop of ShowDialog. Focus is moved
                                   ' before and after typing, as a user would.
                                   t.Stop()
                                   f.uSetNetIP_Next.txtPort.Focus()
                                   f.uSetNetIP_Next.txtPort.Text = (nPort + 1).ToString()
                                   f.btnSet.Focus()
                                   f.btnSet.PerformClick()
                               End Sub
            fOwner.Show()
            t.Start()
            ' Blocks until the dialog closes; the timer's steps and the message boxes are handled
            ' inside it.
            f.ShowDialog(fOwner)
            t.Dispose()
            ' Asked, then told to restart the recorder; the recorder answers on the new port.
            Assert.Equal(2, m_lstBox.Count)
            Assert.Equal(nPort + 1, cSocket.nPortNumber)
            ' TcpClient's constructor throws if nothing answers on nPort+1, which fails the test.
            Using c As New Net.Sockets.TcpClient("127.0.0.1", nPort + 1)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MeasCondIsKeptInSetCondAndSentToTheRecorder()
        Using r As New RecorderStandIn()
            Dim cSet As clsSetCond = NewSetCond(r.nPort(0), 1, 300, 50000)
            Dim cPer As New clsEnvironPersonal()
            Dim f As mdiMain = NewConnectedMainWindow(cSet, cPer)
            Try
                ' The menu is found by its caption prefix rather than by index.
                Dim menuMeasCond As ToolStripItem = CType(f.MenuStrip.Items(0), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).First(Function(m) m.Text.StartsWith("測定条件"))
                menuMeasCond.PerformClick()
                ' Single throws unless exactly one frmMeasCond is open.
                Dim d As frmMeasCond = Application.OpenForms.OfType(Of frmMeasCond).Single()
                Assert.True(Pump(Function() d.Visible))
                ' Focus moves into and out of the field, so the value is checked as when a user
                ' edits it.
                d.txtMemory.Focus()
                d.txtMemory.Text = "120"
                d.btnOk.Focus()
                d.btnOk.PerformClick()
                Assert.True(Pump(Function() d.IsDisposed))
                Dim cLoad As New clsSetCond With {.sXmlFileName = cSet.sXmlFileName}
                cLoad.LoadXml()
                ' The saved file, not just the in-memory settings, must hold the new length.
                Assert.Equal(120, cLoad.cDraConds.ItemByKey(1).cCommonCond.nMemory)
                ' The recorder records the new length.
                Dim sIdle As String = f.btnManual.Text
                f.btnManual.PerformClick()
                Assert.True(Pump(Function() f.btnManual.Text = sIdle AndAlso f.btnManual.Enabled))
                ' The header is named after the file condition's name in the write folder.
                Assert.Contains("NUM_SAMPS 120", File.ReadAllText(Path.Combine(cPer.sPath_ForWrite, cPer.sFileName & ".hed")))
                Assert.Empty(m_lstBox)
            Finally
                f.Dispose()
            End Try
        End Using
    End Sub

End Class
