Imports System.IO
Imports System.Drawing.Printing
Imports System.Reflection
Imports DRA7162
Imports MyDraLibrary

''' <summary>File, view, print and window jobs of the program.</summary>
Public Class FileJobsTests

    ''' <summary>
    ''' Instance members of any visibility, so CallPrivate and the field reads below reach the
    ''' forms' private methods and fields.
    ''' </summary>
    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Private Shared Function CallPrivate(o As Object, sName As String, ParamArray args As Object()) As Object
        ' The lookup is by name only, so it suits methods with one overload; OpenChildForm_GraphTY
        ' is looked up with explicit parameter types instead. Invoke copies ByRef results back
        ' into the args array, which LoadDataInfo relies on.
        Return o.GetType().GetMethod(sName, Flags).Invoke(o, args)
    End Function

    Private Shared Function NewDir() As String
        ' The folder is created at once; every test that calls this deletes it recursively in its
        ' Finally block.
        Dim s As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(s)
        Return s
    End Function

    ''' <summary>Conditions with CH1 "LOAD" (kN) and CH2 on, the other channels off, nMemory samples.</summary>
    Private Shared Function NewConds(nMemory As Integer) As clsDraCondCollection
        modMain.Global_CI = New Globalization.CultureInfo("ja-JP")
        ' A fresh clsSetCond supplies the default conditions; only its condition collection is
        ' kept.
        Dim c As clsDraCondCollection = New clsSetCond().cDraConds
        With c(1)
            ' Channels 3 to 16 are switched off, leaving CH1 and CH2 on to match the two channel
            ' files WriteRecording writes.
            For ch As Integer = 3 To 16
                .cDraChConds(ch).nOnOff = 0
            Next
            .cDraChConds(1).sName = "LOAD" : .cDraChConds(1).sUnit = "kN"
            .cCommonCond.nMeasMemory = nMemory
            ' Runs after all the edits above, so whatever it derives from the channel conditions
            ' sees the final on/off states and names.
            .SetValidChConds()
        End With
        Return c
    End Function

    ''' <summary>
    ''' Writes sDir\rec.hed and rec.dat the way a measurement does: the header by clsDraFileHeader,
    ''' the data merged by clsDraFileData from the channel files 001.bin (CH1) and 002.bin (CH2).
    ''' </summary>
    Private Shared Function WriteRecording(sDir As String, nCh1 As Short(), nCh2 As Short(), Optional cConds As clsDraCondCollection = Nothing) As String
        Dim sTmp As String = Path.Combine(sDir, "tmp")
        Directory.CreateDirectory(sTmp)
        For Each t In {Tuple.Create("002.bin", nCh2), Tuple.Create("001.bin", nCh1)}
            ' The upper bound Length*2-1 gives Length*2 bytes, for example 3 samples make 6 bytes.
            ' BlockCopy copies the Int16 values in machine byte order.
            Dim b(t.Item2.Length * 2 - 1) As Byte
            Buffer.BlockCopy(t.Item2, 0, b, 0, b.Length)
            File.WriteAllBytes(Path.Combine(sTmp, t.Item1), b)
        Next
        Dim sDat As String = Path.Combine(sDir, "rec.dat")
        Dim h As New clsDraFileHeader(".hed", "DRA7162", "1.0.0.0")
        ' Unless conditions are passed in, the header's conditions are built with nMemory equal to
        ' CH1's length, so the header describes exactly the samples written.
        h.SaveHeader(sDat, h.GetHeaderString(sDat, If(cConds, NewConds(nCh1.Length))))
        ' SaveData reads the .bin channel files from sTempPath and writes rec.dat. The temp folder
        ' is then removed, leaving only rec.hed and rec.dat as the recording.
        Dim d As New clsDraFileData With {.sTempPath = sTmp, .sExtnTempInt16 = ".bin", .sExtnData = ".dat"}
        d.SaveData(sDat)
        Directory.Delete(sTmp, True)
        Return sDat
    End Function

    ''' <summary>File > data: mdiData reads a recording (SetDataInfo) as its graph and list show it.</summary>
    Private Shared Function LoadDataInfo(sDat As String) As clsDataInfo
        ' The temp path sits beside the data file, so anything the read writes there is deleted
        ' with the test folder.
        Dim f As New mdiData With {.sTempPath = Path.Combine(Path.GetDirectoryName(sDat), "sng"), .cExtns = New clsExtns()}
        ' SetDataInfo's first argument comes back through args(0) after Invoke. The form is never
        ' shown and is disposed once the data is taken.
        Dim args As Object() = {Nothing, sDat}
        CallPrivate(f, "SetDataInfo", args)
        f.Dispose()
        Return CType(args(0), clsDataInfo)
    End Function

    ''' <summary>While running, presses "Yes" or "OK" on every modal box (message boxes) that opens.</summary>
    Private Shared Function AcceptBoxes() As Timer
        ' Every 200 ms, clicks the first button captioned "Yes" or "OK" on each modal form. The
        ' caller owns the returned timer and must Dispose it to stop the clicking.
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each o As Form In Application.OpenForms.Cast(Of Form).ToArray()
                                   If o.Modal Then
                                       For Each b As Button In o.Controls.OfType(Of Button)()
                                           If b.Text = "Yes" OrElse b.Text = "OK" Then b.PerformClick() : Exit For
                                       Next
                                   End If
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    <Fact>
    Public Sub IfCondRefusesAPortOutsideItsRangeAndTakesOneInside()
        Dim cConds As clsDraCondCollection = NewConds(1)
        ' The first recorder's interface condition is used as a socket condition; CType throws if
        ' it is another kind.
        Dim cSock As MyIfCtrl.clsSocketCond = CType(cConds(1).cIfCond, MyIfCtrl.clsSocketCond)
        Dim cCtrls As New clsDraCtrlCollection()
        Dim cCtrl As New clsDra162BCtrl With {.blnConnect = False, .cConstDra = New clsConstDra162B()}
        cCtrl.SetCond(cSock)
        cCtrls.Add(1, cCtrl)
        Dim nChanged As Integer = 0
        Dim f As New frmIFCond With {.cEnviron = New clsEnviron(), .cDraConds = cConds, .cDraCtrls = cCtrls}
        AddHandler f.evtChange, Sub() nChanged += 1
        Dim t As Timer = AcceptBoxes()
        Try
            f.Show()
            ' 49999 lies outside the accepted range. InputCheckTextBox is called directly, as
            ' leaving the field would, and any box it raises is accepted by the timer. OK must
            ' then raise no evtChange and leave the dialog open.
            f.uSocketCond.txtPort.Text = "49999"
            CallPrivate(f.uSocketCond, "InputCheckTextBox", f.uSocketCond.txtPort)
            f.btnOk.PerformClick()
            Assert.Equal(0, nChanged)
            Assert.True(f.Visible)
            ' With 50717 the same steps succeed. OK raises evtChange exactly once and writes the
            ' port into cSock, the object referenced by cConds(1).cIfCond, so the conditions
            ' change in place.
            f.uSocketCond.txtPort.Text = "50717"
            CallPrivate(f.uSocketCond, "InputCheckTextBox", f.uSocketCond.txtPort)
            f.btnOk.PerformClick()
            Assert.Equal(1, nChanged)
            Assert.Equal(50717, cSock.nPortNumber)
        Finally
            t.Dispose()
            f.Dispose()
        End Try
    End Sub

    ''' <summary>The LAN fields show whole in both dialogs that hold them, though Mono's font scales the dialogs.</summary>
    <Fact>
    Public Sub IfCondAndMeterIPShowEveryLanFieldWhole()
        Dim cConds As clsDraCondCollection = NewConds(1)
        Dim cSock As MyIfCtrl.clsSocketCond = CType(cConds(1).cIfCond, MyIfCtrl.clsSocketCond)
        Dim cCtrls As New clsDraCtrlCollection()
        cCtrls.Add(1, New clsDra162BCtrl With {.blnConnect = False, .cConstDra = New clsConstDra162B()})
        Using f As New frmIFCond With {.cEnviron = New clsEnviron(), .cDraConds = cConds, .cDraCtrls = cCtrls},
              fOwner As New Form(), fMeter As New frmSetMeterIP With {.cSocketCond = cSock}
            f.Show()
            fOwner.Show()
            ' Show(fOwner) opens the meter dialog modelessly, so its layout can be measured
            ' without blocking the test.
            fMeter.Show(fOwner)
            For Each u As uctlSetSocketCond In {f.uSocketCond, fMeter.uSetNetIP_Now, fMeter.uSetNetIP_Next}
                Dim cFields As New List(Of Control) From {u.txtIP1, u.txtIP2, u.txtIP3, u.txtIP4, u.txtPort}
                ' Only the dialog's control is also checked for the delimiter label and the
                ' timeout box.
                If u Is f.uSocketCond Then cFields.AddRange({u.lblDelim, u.nudTimeoutSec})
                For Each c As Control In cFields
                    ' Contains is true only when the whole rectangle lies inside the client area,
                    ' so a field clipped by even one pixel fails. The message names the control
                    ' and its bounds.
                    Assert.True(u.ClientRectangle.Contains(c.Bounds), u.Name & "." & c.Name & " " & c.Bounds.ToString())
                Next
            Next
        End Using
    End Sub

    ''' <summary>The file conversion window on sDir's recordings, writing CSV into sCsvDir, shown.</summary>
    Private Shared Function ShowFileConv(sDir As String, sCsvDir As String) As frmFileConv
        Dim cPer As New clsEnvironPersonal()
        cPer.SetInit(sDir)
        ' SetInit fills the defaults first; the two conversion folders are then overridden, so the
        ' window lists sDir and writes into sCsvDir.
        cPer.sPath_FileConvDat = sDir : cPer.sPath_FileConvCsv = sCsvDir
        Dim f As New frmFileConv With {.cEnvironPersonal = cPer, .cExtns = New clsExtns(), .sAppExeName = "DRA7162", .cSetCond = New clsSetCond()}
        f.Show()
        Return f
    End Function

    ''' <summary>Converts the first recording and runs the messages until the window is enabled again.</summary>
    Private Shared Sub ConvertFirst(f As frmFileConv)
        f.lvSource.Items(0).Checked = True
        ' Conversion is expected to disable the window until it is done. The loop keeps messages
        ' and box timers running, giving up silently after 20 s and leaving the failure to the
        ' caller's assertions.
        f.btnConv.PerformClick()
        Dim tEnd As Date = Date.Now.AddSeconds(20)
        Do Until f.Enabled OrElse Date.Now > tEnd
            Application.DoEvents()
        Loop
    End Sub

    <Fact>
    Public Sub FileConvWritesTheRecordingAsCsv()
        Dim sDir As String = NewDir()
        Try
            WriteRecording(sDir, New Short() {100, -200, 300}, New Short() {7, 8, 9})
            Dim f As frmFileConv = ShowFileConv(sDir, sDir)
            ConvertFirst(f)
            f.Dispose()
            Dim sLines As String() = File.ReadAllLines(Path.Combine(sDir, "rec.csv"))
            ' Only the last five lines are compared, so any lines before the column headings are
            ' ignored. For 3 samples the time column runs 0.000, 0.001, 0.002. CH2 has no name set
            ' and shows as "CH2"; values appear as the raw Int16 samples.
            Assert.Equal({"TIME,CH.1,CH.2", "(Sec.),LOAD,CH2", "0.000,100,7", "0.001,-200,8", "0.002,300,9"}, sLines.Skip(sLines.Length - 5))
        Finally
            Directory.Delete(sDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub FileConvWarnsWhenTheCsvCannotBeWritten()
        Dim sDir As String = NewDir()
        Dim lstBox As New List(Of String)
        Try
            WriteRecording(sDir, New Short() {100}, New Short() {7})
            ' The CSV folder exists when the window is built; it is deleted before converting, so
            ' writing the CSV fails.
            Dim sCsvDir As String = Directory.CreateDirectory(Path.Combine(sDir, "csv")).FullName
            Dim f As frmFileConv = ShowFileConv(sDir, sCsvDir)
            Directory.Delete(sCsvDir)
            Using tBox As New Timer With {.Interval = 200}
                AddHandler tBox.Tick, Sub()
                                          ' Only message boxes of type MessageBoxForm are recorded
                                          ' and closed; other modal forms are left alone.
                                          For Each o As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal AndAlso x.GetType().Name = "MessageBoxForm").ToArray()
                                              lstBox.Add(o.Text) : o.Close()
                                          Next
                                      End Sub
                tBox.Start()
                ConvertFirst(f)
            End Using
            ' Exactly one box is expected, captioned with the conversion window's own title.
            Assert.Equal({f.Text}, lstBox)
            f.Dispose()
        Finally
            Directory.Delete(sDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub DataWindowReadsEachChannelOfTheRecording()
        Dim sDir As String = NewDir()
        Try
            Dim c As clsDataInfo = LoadDataInfo(WriteRecording(sDir, New Short() {100, -200, 300}, New Short() {7, 8, 9}))
            Dim sng1() As Single = Nothing, sng2() As Single = Nothing
            ' GetDataArrayByKey fills the ByRef array for a channel key. Take(3) compares only the
            ' three samples written.
            c.cDatas.GetDataArrayByKey(1, sng1)
            c.cDatas.GetDataArrayByKey(2, sng2)
            Assert.Equal(New Single() {100, -200, 300}, sng1.Take(3))
            Assert.Equal(New Single() {7, 8, 9}, sng2.Take(3))
            Assert.Equal("LOAD", c.cDraConds(1).cDraChConds(1).sName)
        Finally
            Directory.Delete(sDir, True)
        End Try
    End Sub

    ''' <summary>Graph and list windows are titled with the data file's name, its path holding "/" here.</summary>
    <Fact>
    Public Sub DataWindowsAreTitledWithTheDataFileName()
        Dim sDir As String = NewDir()
        ' This instance is shown and hosts the child windows; LoadDataInfo reads the recording
        ' with a throwaway instance of its own.
        Dim f As New mdiData With {.sTempPath = Path.Combine(sDir, "sng"), .cExtns = New clsExtns(), .cEnvironPersonal = New clsEnvironPersonal(), .cEnviron = New clsEnviron()}
        Try
            Dim c As clsDataInfo = LoadDataInfo(WriteRecording(sDir, New Short() {100}, New Short() {7}))
            f.Show()
            ' The overload taking a single clsDataInfo is picked by its parameter types.
            GetType(mdiData).GetMethod("OpenChildForm_GraphTY", Flags, Nothing, {GetType(clsDataInfo)}, Nothing).Invoke(f, {c})
            CallPrivate(f, "OpenChildForm_DataLIst", c)
            ' Both titles end in "rec", the file name without folder or extension, though the path
            ' uses "/" as its separator here.
            Assert.Equal({"グラフ(1) - rec", "データ一覧(1) - rec"}, f.MdiChildren.Select(Function(o) o.Text))
        Finally
            f.Dispose()
            Directory.Delete(sDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub GraphCondRefusesAnEmptyScaleAndHandsOnAValidOne()
        Dim cGraph As New clsGraphTYCond()
        Dim nChanged As Integer = 0
        ' No recorder controls are given, and both monitor flags are False.
        Dim f As New frmGraphTYCond With {.cGraphTYCond = cGraph, .cDraConds = NewConds(1), .cDraCtrls = Nothing, .blnMoni_MainDlg = False, .blnXMoniSet = False}
        AddHandler f.evtChange, Sub() nChanged += 1
        Try
            f.Show()
            Const nScaleMax As Integer = 5
            ' Row 0, column 5 holds the scale maximum. Checking empty text must leave the cell
            ' showing the stored value, as formatted by ToString.
            CallPrivate(f, "InputCheck", 0, nScaleMax, "")
            Assert.Equal(cGraph.cYAxisConds(1).sngScaleMax.ToString(), f.uMyGrid.GetText(0, nScaleMax))
            ' A valid value is accepted into the grid; OK then raises evtChange once and hands
            ' 123.5 to cGraph.
            CallPrivate(f, "InputCheck", 0, nScaleMax, "123.5")
            f.btnOk.PerformClick()
            Assert.Equal(1, nChanged)
            Assert.Equal(123.5F, cGraph.cYAxisConds(1).sngScaleMax)
        Finally
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PrintTestDataRendersOnePagePerShownYAxis()
        Dim sDir As String = NewDir()
        Try
            Dim cGraph As New clsGraphTYCond()
            For i As Integer = 1 To 3
                cGraph.cYAxisConds(i).nOnOff = 1
                ' Three Y axes, all on channel 1, are switched on before SetYAxisValidConds, so
                ' three are shown and three pages are expected.
                cGraph.cYAxisConds(i).nCh = 1
            Next
            cGraph.SetYAxisValidConds()
            Dim cPrint As New clsPrintTestData With {.cDataInfo = LoadDataInfo(WriteRecording(sDir, New Short() {100, -200, 300}, New Short() {7, 8, 9})), .cGraphTYCond = cGraph}
            ' PreviewPrintController renders into memory instead of a printer; GetPreviewPageInfo
            ' then holds one entry per printed page.
            Dim ctl As New PreviewPrintController()
            Using pd As New PrintDocument With {.PrintController = ctl}
                pd.DefaultPageSettings.Landscape = True
                AddHandler pd.PrintPage, AddressOf cPrint.pd_PreviewTestData
                pd.Print()
            End Using
            Assert.Equal(3, ctl.GetPreviewPageInfo().Length)
        Finally
            Directory.Delete(sDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub PrintLaysThePageOutOnTheWholeLandscapePaper()
        Dim sDir As String = NewDir()
        Try
            Dim p As New clsProcess_Print With {.cDataInfo = LoadDataInfo(WriteRecording(sDir, New Short() {100, -200, 300}, New Short() {7, 8, 9})), .cGraphTYCond = New clsGraphTYCond()}
            Dim rect As Rectangle, dpi As SizeF
            ' The last status (EndPrint) comes while the page graphics still lives.
            AddHandler p.evtSetStringStatusLabel, Sub(o, s)
                                                      ' The fields are read by reflection. m_cPrTestData
                                                      ' comes from clsProcess_Print; m_prGraphics and
                                                      ' m_rectVisibleClip are looked up on
                                                      ' clsPrintAssistOrigin, the type that declares them.
                                                      ' Each status while the graphics is set overwrites
                                                      ' rect and dpi, so the last one wins.
                                                      Dim c As Object = GetType(clsProcess_Print).GetField("m_cPrTestData", Flags).GetValue(p)
                                                      Dim g As Graphics = CType(GetType(clsPrintAssistOrigin).GetField("m_prGraphics", Flags).GetValue(c), Graphics)
                                                      If g IsNot Nothing Then rect = CType(GetType(clsPrintAssistOrigin).GetField("m_rectVisibleClip", Flags).GetValue(c), Rectangle) : dpi = New SizeF(g.DpiX, g.DpiY)
                                                  End Sub
            p.PrintTestData(0)
            Dim paper As PaperSize = New PrinterSettings().DefaultPageSettings.PaperSize
            ' The printable area (no hard margins) is the whole landscape paper, in whole mm.
            Assert.Equal({CInt(paper.Height * 0.254), CInt(paper.Width * 0.254)}, {CInt(rect.Width / dpi.Width * 25.4), CInt(rect.Height / dpi.Height * 25.4)})
        Finally
            Directory.Delete(sDir, True)
        End Try
    End Sub

    Private Shared Function NewMainWindow(sDir As String) As mdiMain
        ' Unlike the other NewMainWindow, every settings file and temp folder points into sDir, so
        ' whatever the window saves stays in the test folder.
        Dim cPer As New clsEnvironPersonal With {.sXmlFileName = Path.Combine(sDir, "EnvironPersonal.xml")}
        cPer.SetInit(sDir)
        Dim f As New mdiMain()
        f.sMeText = "DRA7162"
        f.cSetCond = New clsSetCond With {.sXmlFileName = Path.Combine(sDir, "SetCond.xml")}
        f.cEnviron = New clsEnviron With {.sXmlFileName = Path.Combine(sDir, "EnvironCond.xml")}
        f.cEnvironPersonal = cPer
        f.sAppExeName = "DRA7162"
        f.sTempPath = Path.Combine(sDir, "Temp")
        f.cExtns = New clsExtns()
        f.sTempPathFDT = Path.Combine(sDir, "TempFDT")
        Return f
    End Function

    <Fact>
    Public Sub ReadCondForFileRestoresTheConditionsOfADataFile()
        Dim sDir As String = NewDir()
        Dim f As mdiMain = NewMainWindow(sDir)
        Try
            Dim cFile As clsDraCondCollection = NewConds(3)
            ' nMemory 3 differs from the default, so finding it in the saved SetCond.xml shows the
            ' file's conditions were taken over.
            cFile(1).cCommonCond.nMemory = 3
            Dim sHed As String = Path.ChangeExtension(WriteRecording(sDir, New Short() {1, 2, 3}, New Short() {4, 5, 6}, cFile), ".hed")
            f.Show()
            ' 0 means the header was read. The window then saves the restored conditions to its
            ' SetCond.xml in sDir, which is loaded again below.
            Assert.Equal(0, CInt(CallPrivate(f, "ReadCondForFile_Sub", sHed)))
            Dim cSaved As New clsSetCond With {.sXmlFileName = Path.Combine(sDir, "SetCond.xml")}
            cSaved.LoadXml()
            Assert.Equal("LOAD", cSaved.cDraConds(1).cDraChConds(1).sName)
            Assert.Equal(0, cSaved.cDraConds(1).cDraChConds(3).nOnOff)
            Assert.Equal(3, cSaved.cDraConds(1).cCommonCond.nMemory)
        Finally
            f.Dispose()
            Directory.Delete(sDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub ClearFreeRunTempFileDeletesTheMonitorFolder()
        Dim sDir As String = NewDir()
        Dim f As mdiMain = NewMainWindow(sDir)
        Dim t As Timer = AcceptBoxes()
        Try
            Dim sFdt As String = Path.Combine(sDir, "TempFDT")
            Directory.CreateDirectory(sFdt)
            ' Sample files in the monitor folder. The whole folder must be gone afterwards, not
            ' just emptied; any confirmation is answered by AcceptBoxes.
            File.WriteAllText(Path.Combine(sFdt, "1.U01"), "")
            File.WriteAllText(Path.Combine(sFdt, "Temp.hed"), "")
            f.Show()
            CallPrivate(f, "ClearFreeRunTempFile")
            Assert.False(Directory.Exists(sFdt))
        Finally
            t.Dispose()
            f.Dispose()
            Directory.Delete(sDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub QuitSavesTheMainWindowLayout()
        Dim sDir As String = NewDir()
        Dim f As mdiMain = NewMainWindow(sDir)
        Dim t As Timer = AcceptBoxes()
        Try
            f.Show()
            f.Bounds = New Rectangle(12, 34, 900, 600)
            ' Item 13 of the first menu is chosen by position, so inserting menu items moves it.
            ' Confirmations are accepted, and the layout must land in EnvironCond.xml in sDir.
            CType(f.MenuStrip.Items(0), ToolStripMenuItem).DropDownItems(13).PerformClick()
            Dim cEnv As New clsEnviron With {.sXmlFileName = Path.Combine(sDir, "EnvironCond.xml")}
            cEnv.LoadXml()
            Assert.Equal(New Rectangle(12, 34, 900, 600), cEnv.cRect_Main.tRect)
        Finally
            t.Dispose()
            f.Dispose()
            Directory.Delete(sDir, True)
        End Try
    End Sub

End Class
