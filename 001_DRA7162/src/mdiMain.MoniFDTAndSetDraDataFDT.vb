' Runs three kinds of background jobs for the main form: live FDT monitoring, reading recorded FDT
' data into graphs, and per-controller upper/lower limit setting. Each Start_ routine disables the
' form, creates one worker per controller (keyed 1..m_cDraCtrls.Count) or a single worker,
' attaches its events and starts it. Each End_ handler detaches the worker and stores its message,
' and only the last worker to finish restores the form, through Invoke when called off the UI
' thread. Monitor samples collect in m_shortProcess_Moni_MDT/ARM until every controller has
' reported; they are then converted into m_cMoniDatas and drawn either as a growing trace or as a
' two-row scrolling window.
Option Explicit On
Option Strict On

Imports MyData.clsData
Imports MyData.clsDatas
Imports MyDraLibrary.clsDraData

Imports MyGraph.clsExplanatoryText
Imports MyGraph.clsXAxisCond
Imports MyGraph.clsYAxisCond

Imports MyGrid.clsDspData

Partial Public Class mdiMain
    Inherits System.Windows.Forms.Form

#Region " Moni "

#Region " Moni FDT "

    ''' <summary>
    ''' When blnInitializeData is True, the monitor buffer, start time and scroll state are reset
    ''' and the graph is switched to monitor mode (m_nMoniOrGraph_ForGraphTY = 0); when False, the
    ''' existing monitor data are kept and only the workers are restarted.
    ''' </summary>
    Private Sub Start_MoniFDT(blnInitializeData As Boolean)
        Me.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        Start_Process_SetForm()

        If blnInitializeData = True Then
            CreateAnyDatas(m_cMoniDatas)
            m_cMoniDatas.SetViewPoint(0, -1)

            m_nNumOfMoniData = 0
            m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
            ' SetMoniValue counts this down once per controller in each sample round, so it must
            ' equal the number of reporting workers.
            m_nProcessCount_MoniValue = m_cDraCtrls.Count
            m_dateMoniStartTime = DateTime.Now
            m_nScrollMoniStatus = 0
            m_cMoniDatas.ResetDatasMaxMinDefault()

            SetGraph_Data_MoniDatas()
            m_nMoniOrGraph_ForGraphTY = 0
            SetGraph_MoniOrGraph_Setting()
        End If

        ' Cleared at every start; End_MoniFDT_SetForm_Sub runs End_MeasFDT_Sub only if this has
        ' been set True after monitoring began.
        m_blnEndMeasFDTProcess_AtMoniEnd = False
        m_blnProcess_MoniFDT = True
        m_nProcessCount_MoniFDT = m_cDraCtrls.Count
        ' Both arrays are sized to the controller count, and worker nCh gets nProcessIndex nCh +
        ' 1, so End_MoniFDT writes its message to slot nProcessIndex - 1.
        ReDim m_sProcessMsg(m_nProcessCount_MoniFDT - 1)
        ReDim m_cProcess_MoniFDT(m_nProcessCount_MoniFDT - 1)
        Process_Moni_Data_Setting(m_nProcessCount_MoniFDT)

        For nCh = 0 To m_cProcess_MoniFDT.Length - 1
            m_cProcess_MoniFDT(nCh) = New clsProcessM_MoniFDT
            With m_cProcess_MoniFDT(nCh)
                .nProcessIndex = nCh + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(nCh + 1)
                .cDraCond = m_cSetCond.cDraConds.ItemByKey(nCh + 1)

                ' Handlers are attached before Start so that no sample or end event is raised
                ' unhandled; End_MoniFDT removes both.
                AddHandler .evtSetMoniValueN, AddressOf SetMoniValue
                AddHandler .evtEnd, AddressOf End_MoniFDT

                ' Tells each worker whether an FDT measurement is running alongside the monitor.
                .blnMeas = m_blnProcess_MeasFDT
                .Start()
            End With
        Next

        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Switches Moni to its second caption and image 19, sets a wait cursor, then gives the arrow
    ''' cursor and enables back only the controls allowed during monitoring: only Moni if a running
    ''' measurement's first worker is canceled, Moni and FreeRun if it is not, and the full set of
    ''' buttons and menus when no measurement runs.
    ''' </summary>
    Private Sub Start_MoniFDT_SetForm()
        btnMoni.Text = m_sMoni(1)
        btnMoni.Image = ImageList32.Images.Item(19)
        menuMoni.Text = m_sMoni(1)
        menuMoni.Image = ImageList16.Images.Item(19)
        SetCursor(Cursors.WaitCursor)
        ' Empty starting arrays; every branch below replaces them.
        Dim btn As Button() = {}
        Dim tsmi As ToolStripMenuItem() = {}

        If m_blnProcess_MeasFDT Then
            If m_cProcess_MeasFDT(0).blnCanceled Then
                btn = {btnMoni}
                tsmi = {menuMoni}
            Else
                btn = {btnMoni, btnFreeRun}
                tsmi = {menuMoni, menuFreeRun}
            End If
        Else
            btn = {btnMoni, btnBal, btnManual, btnDataTrg, btnExtTrg, btnFreeRun, btnCheck}
            tsmi = {menuFileCond, menuMeasCond, menuGraphTYCond,
                    menuMoni, menuBal, menuManual, menuDataTrg, menuExtTrg, menuFreeRun, menuCheck,
                    menuCal, menuAlarmCancel}
        End If
        SetCursor(btn, Cursors.Arrow)
        SetEnabled(btn, True)

        SetMenuEnabled(tsmi, True)
        MenuStrip.Cursor = Cursors.Arrow

        btnMoni.Focus()
    End Sub

    ''' <summary>
    ''' Handles each monitor worker's evtEnd. Messages are kept only when no measurement is running.
    ''' The counter falls by one per call and only the call that reaches 0 restores the form, so
    ''' with three controllers the third end event does it.
    ''' </summary>
    Private Sub End_MoniFDT(ByVal sender As Object)
        With CType(sender, clsProcessM_MoniFDT)
            RemoveHandler .evtEnd, AddressOf End_MoniFDT
            RemoveHandler .evtSetMoniValueN, AddressOf SetMoniValue

            If m_blnProcess_MeasFDT = False Then
                m_sProcessMsg(.nProcessIndex - 1) = .sProcessMsg
                m_sProcessName = .sProcessName
            End If
        End With

        m_nProcessCount_MoniFDT -= 1
        If m_nProcessCount_MoniFDT = 0 Then
            End_MoniFDT_SetForm()

        End If
    End Sub

    Private Sub End_MoniFDT_SetForm()
        ' End events can arrive on a worker thread; Invoke runs the form update on the UI thread
        ' and waits for it.
        If Me.InvokeRequired Then
            Me.Invoke(New m_SetForm_Delegate(AddressOf End_MoniFDT_SetForm_Sub))
        Else
            End_MoniFDT_SetForm_Sub()
        End If
    End Sub
    ''' <summary>
    ''' Restores Moni to caption 0 and image 9. Without a measurement the form returns to idle; with
    ''' one it goes back to the process layout and, unless the measurement's first worker was
    ''' canceled, to the measurement layout. m_blnProcess_MoniFDT is cleared before any deferred
    ''' measurement end is handled.
    ''' </summary>
    Private Sub End_MoniFDT_SetForm_Sub()
        btnMoni.Text = m_sMoni(0)
        btnMoni.Image = ImageList32.Images.Item(9)
        menuMoni.Text = m_sMoni(0)
        menuMoni.Image = ImageList16.Images.Item(9)

        If m_blnProcess_MeasFDT = False Then
            End_Process_SetForm()
            SetCursor(Cursors.Default)
        Else
            Start_Process_SetForm()
            If m_cProcess_MeasFDT(0).blnCanceled = False Then
                Start_MeasFDT_SetForm()
            End If

        End If
        btnMoni.Focus()
        m_blnProcess_MoniFDT = False

        If m_blnEndMeasFDTProcess_AtMoniEnd = True Then
            End_MeasFDT_Sub(m_sMsg_EndMeasFDT)
        End If
    End Sub

    ''' <summary>
    ''' Sets blnCanceled on every monitor worker and disables Moni so it cannot be pressed again;
    ''' nothing here waits, and the form is restored later through End_MoniFDT.
    ''' </summary>
    Private Sub Cancel_MoniFDT()
        Me.Enabled = False
        btnMoni.Enabled = False
        menuMoni.Enabled = False
        SetCursor(Cursors.WaitCursor)

        For nCh = 0 To m_cProcess_MoniFDT.Length - 1
            m_cProcess_MoniFDT(nCh).blnCanceled = True
        Next

        Me.Enabled = True
    End Sub

#End Region

#End Region

#Region " DataRead "

#Region " SetDraDataFDT "

    ''' <summary>
    ''' The flag blocks a second read while one is running; the read layout is applied only if the
    ''' flag is still True after starting, i.e. the job has not already finished.
    ''' </summary>
    Private Sub SetDraDataFDT()
        If m_blnProcess_SetDraDataFDT = True Then Exit Sub

        Start_SetDraDataFDT()

        If m_blnProcess_SetDraDataFDT = True Then
            Start_ReadDraData_SetForm()
        End If
    End Sub

    ''' <summary>
    ''' Sets the file name display, opens a progress window, then hands controllers, conditions,
    ''' temp paths and extensions to a single read worker.
    ''' </summary>
    Private Sub Start_SetDraDataFDT()
        Me.Enabled = False
        SetFileName_OnStart()
        DispDataFileName(1)

        Cursor.Current = Cursors.WaitCursor
        Start_Process_SetForm()

        m_fProgress = New frmProgress()
        With m_fProgress
            .Text = m_cLocRM.GetString("S031", Global_CI)
            .lblRead.Text = m_cLocRM.GetString("S043", Global_CI)
            .lblWrite.Text = m_cLocRM.GetString("S033", Global_CI)
            .nReadCount = 1
            .nWriteCount = 100

            ' With one controller the form's evtWriteData goes to the progress window's SetCancel,
            ' otherwise to SetWriteCountIncrement; End_SetDraDataFDT_SetForm_Sub removes the
            ' handler by the same count test, so the controller count must not change while
            ' reading.
            If m_cDraCtrls.Count = 1 Then
                AddHandler Me.evtWriteData, AddressOf .SetCancel
            Else
                AddHandler Me.evtWriteData, AddressOf .SetWriteCountIncrement
            End If

            .Show(Me)

        End With

        m_blnProcess_SetDraDataFDT = True
        ' One message slot, since there is a single worker.
        ReDim m_sProcessMsg(0)
        m_cProcess_SetDraDataFDT = New clsProcessM_SetDraDataFDT
        With m_cProcess_SetDraDataFDT
            .cDraCtrls = m_cDraCtrls
            .cDraConds = m_cSetCond.cDraConds

            .cEnvironPersonal = m_cEnvironPersonal
            .sAppExeName = m_sAppExeName
            .sTempPathFDT = m_sTempPathFDT
            .sTempHedFDT = m_sTempHedFDT

            .cExtns = m_cExtns

            AddHandler .evtEnd, AddressOf End_SetDraDataFDT
            AddHandler .evtSetCount, AddressOf SetCount_SetDraDataFDT
            ' WriteDara_SetDataFDT re-raises this as the form's own evtWriteData with blnCanceled
            ' passed ByRef, so a progress-window handler can set it and the worker sees the
            ' change.
            AddHandler .evtWriteData, AddressOf WriteDara_SetDataFDT

            .Start()

        End With
        Me.Enabled = True
    End Sub

    Private Sub Start_SetDraDataFDT_SetForm()
        SetCursor(Cursors.WaitCursor)
    End Sub

    ''' <summary>
    ''' "OK" and "CANCEL" both go on to load and graph the data on a new thread; any other message
    ''' skips loading and closes the progress window directly.
    ''' </summary>
    Private Sub End_SetDraDataFDT(ByVal sender As Object, ByVal sMsg As String)
        With CType(sender, clsProcessM_SetDraDataFDT)
            RemoveHandler .evtEnd, AddressOf End_SetDraDataFDT
            RemoveHandler .evtSetCount, AddressOf SetCount_SetDraDataFDT
            RemoveHandler .evtWriteData, AddressOf WriteDara_SetDataFDT
            m_sProcessMsg(0) = .sProcessMsg
            m_sProcessName = .sProcessName
        End With

        Select Case sMsg
            Case "OK", "CANCEL"
                Dim thread_Start_ReadDraData As System.Threading.Thread
                thread_Start_ReadDraData = New System.Threading.Thread(AddressOf End_SetDraDataFDT_And_DrawGraph)
                thread_Start_ReadDraData.Start()
            Case Else
                End_SetDraDataFDT_SetForm(sMsg)
        End Select
    End Sub
    ''' <summary>
    ''' Rebuilds both temp directories, converts the .dat file into temp single files, builds
    ''' m_cMeasDatas from them, sets a time axis on key 0 and switches the graph to graph mode. Any
    ''' exception turns the result into "NG", and Finally always calls End_SetDraDataFDT_SetForm, so
    ''' the progress window closes on success or failure.
    ''' </summary>
    Private Sub End_SetDraDataFDT_And_DrawGraph()
        Dim sMsg As String = "OK"
        Try
            '<Setting FrmProgress
            m_fProgress.SetButtonEnabled(Me, False)

            'Clear m_cMeasDatas
            m_cMeasDatas.Clear()
            '<Make TempHedFDT Directory
            If IO.Directory.Exists(m_sTempPathFDT) = True Then IO.Directory.Delete(m_sTempPathFDT, True)
            ' Recursive delete first, so no files from an earlier read remain in the new
            ' directory.
            IO.Directory.CreateDirectory(m_sTempPathFDT)
            '>

            '<Make TempHed Directory
            If IO.Directory.Exists(m_sTempPath) = True Then IO.Directory.Delete(m_sTempPath, True)
            ' Same rebuild for the general temp path that LoadData_ToTempSingleFile writes into.
            IO.Directory.CreateDirectory(m_sTempPath)
            '>

            SetLastFileName()

            ' Read path = personal write folder + file name + the .dat extension from m_cExtns.
            Dim sPathRead_Dat As String = IO.Path.Combine(m_cEnvironPersonal.sPath_ForWrite, m_cEnvironPersonal.sFileName & m_cExtns.sDat)
            Dim cDraFile As New MyDraLibrary.clsDraFileData
            With cDraFile
                .sTempPath = m_sTempPath
                .sExtnTempSingle = m_cExtns.sTempSingle
            End With
            cDraFile.LoadData_ToTempSingleFile(sPathRead_Dat, m_cDraConds)

            Dim cDataTool As New clsDataTool
            cDataTool.MakeDatas_FromTempSingleFile(m_cMeasDatas, m_cDraConds, m_sTempPath, m_cExtns, True)

            'Make m_sngXGraphTimeSecArray
            Dim sngClockTime As Single = m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.GetSampleClockSec
            ' Sample n is placed at n times controller 1's sample clock; e.g. a 0.01 s clock and
            ' 500 samples gives 0, 0.01 … 4.99 s. The other controllers' clocks are not consulted.
            ReDim m_sngXGraphTimeSecArray(m_cMeasDatas.GetNumOfData - 1)
            For nData As Integer = 0 To m_sngXGraphTimeSecArray.Length - 1
                m_sngXGraphTimeSecArray(nData) = sngClockTime * nData
            Next
            ' Key 0 carries the X axis; channel data use the channel numbers as keys.
            m_cMeasDatas.SetDataArrayByKey(0, m_sngXGraphTimeSecArray)

            SetGraph_Data_MeasDatas()

            ' 1 selects graph mode, where Start_MoniFDT uses 0 for monitor mode.
            m_nMoniOrGraph_ForGraphTY = 1
            m_cExpTexts.SetExplanatoryText_Graph(m_cDraConds, m_cMeasDatas, m_sFourHypen)
            SetGraph_MoniOrGraph_Setting()
        Catch ex As Exception
            sMsg = "NG"
        Finally
            End_SetDraDataFDT_SetForm(sMsg)
        End Try


    End Sub


    ''' <summary>
    ''' Same marshalling as End_MoniFDT_SetForm, passing the result string along.
    ''' </summary>
    Private Sub End_SetDraDataFDT_SetForm(ByVal sMsg As String)
        If Me.InvokeRequired Then
            Me.Invoke(New m_SetForm2_Delegate(AddressOf End_SetDraDataFDT_SetForm_Sub), sMsg)
        Else
            End_SetDraDataFDT_SetForm_Sub(sMsg)
        End If
    End Sub
    ''' <summary>
    ''' Removes the progress handler chosen in Start_SetDraDataFDT, closes the window and shows
    ''' messages. Only "OK" switches the file name display to 0; "CANCEL" and "NG" keep display 1 as
    ''' set at start. The busy flag is cleared last so SetDraDataFDT can run again.
    ''' </summary>
    Private Sub End_SetDraDataFDT_SetForm_Sub(ByVal sMsg As String)

        If m_cDraCtrls.Count = 1 Then
            RemoveHandler Me.evtWriteData, AddressOf m_fProgress.SetCancel
        Else
            RemoveHandler Me.evtWriteData, AddressOf m_fProgress.SetWriteCountIncrement
        End If
        m_fProgress.Close()
        m_fProgress = Nothing

        DispMessageBox(m_sProcessName)

        Select Case sMsg
            Case "OK"
                DispDataFileName(0)
            Case Else
                DispDataFileName(1)
        End Select

        End_Process_SetForm()
        SetCursor(Cursors.Default)
        SetStringStatusLabel(String.Empty)
        m_blnProcess_SetDraDataFDT = False
    End Sub

    ''' <summary>
    ''' Only flags the worker; the end path runs when it raises evtEnd.
    ''' </summary>
    Private Sub Cancel_SetDraDataFDT()
        Me.Enabled = False
        m_cProcess_SetDraDataFDT.blnCanceled = True
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Label reads the S043 text plus "count/max", e.g. "… 2/5"; the read bar follows the file
    ''' count and the write count is set to the sample count.
    ''' </summary>
    Private Sub SetCount_SetDraDataFDT(ByVal sender As Object, ByVal nCount_File As Integer, ByVal nMax_File As Integer, ByVal nNumOfSamp As Integer)
        With m_fProgress
            .SetLabelRead(Me, m_cLocRM.GetString("S043", Global_CI) & " " & nCount_File.ToString & "/" & nMax_File.ToString)
            .SetReadCount(Me, nCount_File, nMax_File)
            .SetWriteCount(Me, nNumOfSamp)
        End With

    End Sub

    Private Sub WriteDara_SetDataFDT(ByVal sender As Object, ByRef blnCanceled As Boolean)
        RaiseEvent evtWriteData(Me, blnCanceled)

    End Sub

#End Region

#End Region

#Region " Read"
    ''' <summary>
    ''' While monitoring runs no job is started; each monitor worker instead gets nFlagAlarmCancel =
    ''' 1. Otherwise a limit-setting job starts unless one is already running.
    ''' </summary>
    Private Sub SetDraUpperLower()

        If m_blnProcess_Moni = True Then
            For nIndex As Integer = 0 To m_cProcess_Moni.Length - 1
                m_cProcess_Moni(nIndex).nFlagAlarmCancel = 1
            Next
        Else
            If m_blnProcess_SetDraUpperLower = False Then
                Start_SetDraUpperLower()

                If m_blnProcess_SetDraUpperLower = True Then
                    Start_SetDraUpperLower_SetForm()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same pattern as monitoring: one worker per controller with index nCh + 1 and a shared end
    ''' counter sized to the controller count.
    ''' </summary>
    Private Sub Start_SetDraUpperLower()
        Me.Enabled = False
        Cursor.Current = Cursors.WaitCursor
        Start_Process_SetForm()

        m_blnProcess_SetDraUpperLower = True
        m_nProcessCount_SetDraUpperLower = m_cDraCtrls.Count
        ReDim m_sProcessMsg(m_nProcessCount_SetDraUpperLower - 1)
        ReDim m_cProcess_SetDraUpperLower(m_nProcessCount_SetDraUpperLower - 1)
        For nCh As Integer = 0 To m_cProcess_SetDraUpperLower.Length - 1
            m_cProcess_SetDraUpperLower(nCh) = New clsProcessM_SetDraUpperLower
            With m_cProcess_SetDraUpperLower(nCh)
                .sProcessName = m_sMeText
                .nProcessIndex = nCh + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(nCh + 1)
                .cDraCond = m_cSetCond.cDraConds.ItemByKey(nCh + 1)

                AddHandler .evtEnd, AddressOf End_SetDraUpperLower

                .Start()
            End With
        Next
        Me.Enabled = True
    End Sub

    Private Sub Start_SetDraUpperLower_SetForm()
        SetCursor(Cursors.WaitCursor)
        SetStringStatusLabel(m_cLocRM.GetString("S047", Global_CI))
    End Sub

    ''' <summary>
    ''' Each worker end decrements the counter; the call that reaches 0 restores the form.
    ''' </summary>
    Private Sub End_SetDraUpperLower(ByVal sender As Object)
        With CType(sender, clsProcessM_SetDraUpperLower)
            RemoveHandler .evtEnd, AddressOf End_SetDraUpperLower
            m_sProcessMsg(.nProcessIndex - 1) = .sProcessMsg
            m_sProcessName = .sProcessName

        End With
        m_nProcessCount_SetDraUpperLower -= 1
        If m_nProcessCount_SetDraUpperLower = 0 Then
            End_SetDraUpperLower_SetForm()

        End If
    End Sub

    Private Sub End_SetDraUpperLower_SetForm()
        If Me.InvokeRequired Then
            Me.Invoke(New m_SetForm_Delegate(AddressOf End_SetDraUpperLower_SetForm_Sub))
        Else
            End_SetDraUpperLower_SetForm_Sub()
        End If

    End Sub
    ''' <summary>
    ''' A nonzero DispMessageBox result closes the controllers through CloseIf; the explanatory text
    ''' is then reset from m_cDraConds and the busy flag cleared.
    ''' </summary>
    Private Sub End_SetDraUpperLower_SetForm_Sub()
        End_Process_SetForm()

        If DispMessageBox(m_sProcessName) <> 0 Then
            m_cDraCtrls.CloseIf()
        End If

        m_cExpTexts.SetInitExplanatoryText(m_cDraConds, m_sFourHypen)
        SetGraph_SetExplanatory(True)
        SetCursor(Cursors.Default)
        SetStringStatusLabel(String.Empty)
        m_blnProcess_SetDraUpperLower = False
    End Sub

#End Region

#Region " Moni Sub "
    ''' <summary>
    ''' Stores each worker's raw arrays at nProcessIndex - 1 and sets its nFlagMoni.
    ''' Interlocked.Decrement lets exactly one caller see 0 per round, the last controller to
    ''' report; it resets the count and draws on a new thread with m_cProcess_Moni, whose nFlagMoni
    ''' flags are cleared when drawing ends.
    ''' </summary>
    Private Sub SetMoniValue(ByVal sender As Object, ByRef shortMDT As Short(), ByRef shortARM As Short())
        With CType(sender, clsProcessM)
            .nFlagMoni = 1
            m_shortProcess_Moni_MDT(.nProcessIndex - 1) = shortMDT
            m_shortProcess_Moni_ARM(.nProcessIndex - 1) = shortARM

        End With

        If System.Threading.Interlocked.Decrement(m_nProcessCount_MoniValue) = 0 Then
            m_nProcessCount_MoniValue = m_cDraCtrls.Count
            Dim thread_SetMoniValue_ScrollMoni As System.Threading.Thread
            thread_SetMoniValue_ScrollMoni = New System.Threading.Thread(AddressOf SetMoniValue_ScrollMoni)
            thread_SetMoniValue_ScrollMoni.Start(m_cProcess_Moni)
        End If
    End Sub
    ''' <summary>
    ''' Appends one row at m_nNumOfMoniData: key 0 gets seconds since m_dateMoniStartTime (0 for the
    ''' first row) and each valid channel its physical value. Element k of a controller's raw array
    ''' belongs to the k-th entry of cDraValidChConds. Exceptions are swallowed, so a failed row is
    ''' silently skipped.
    ''' </summary>
    Friend Sub SetMoniValue()
        Try
            Dim dateNowTime As DateTime = DateTime.Now
            Dim sngMoniTime As Single
            If m_cMoniDatas.GetNumOfData = 0 Then
                sngMoniTime = 0.0!
            Else
                sngMoniTime = CSng(dateNowTime.Subtract(m_dateMoniStartTime).TotalSeconds)
            End If

            m_cMoniDatas.SetValueByKey(0, m_nNumOfMoniData, sngMoniTime)

            Dim cDraCond As MyDraLibrary.clsDraCond
            Dim nValueIndex As Integer
            For nCh As Integer = 1 To m_cDraConds.Count
                cDraCond = m_cDraConds.ItemByKey(nCh)
                nValueIndex = 0

                For Each cDraChCond As MyDraLibrary.clsDraChCond In cDraCond.cDraValidChConds.GetValueList
                    ' GetPhysicData converts the raw short; the matching alarm value is stored on
                    ' the channel condition.
                    m_cMoniDatas.SetValueByKey(cDraChCond.nCh, m_nNumOfMoniData, cDraChCond.GetPhysicData(m_shortProcess_Moni_MDT(nCh - 1)(nValueIndex)))
                    cDraChCond.shortARM = m_shortProcess_Moni_ARM(nCh - 1)(nValueIndex)
                    nValueIndex += 1
                Next


            Next

            m_cMoniDatas.SetNumOfData(m_nNumOfMoniData + 1, True)
            m_nNumOfMoniData += 1
            ' The test is >, so indices 0..m_nNumOfMoniData_Max are filled (max + 1 rows) before
            ' the buffer empties and the graph is reset.
            If m_nNumOfMoniData > m_nNumOfMoniData_Max Then
                m_nNumOfMoniData = 0
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                SetGraph_Moni_Setting()
            End If

            m_cExpTexts.SetExplanatoryText_Moni(m_cDraConds, m_cMoniDatas, m_sFourHypen)

            ' E.g. with a 60 s scale and a sample at 60.5 s, the start time restarts and the
            ' buffer empties; otherwise only the line data are redrawn.
            If sngMoniTime > m_cXAxisMoniCondInGraphTY.sngScaleMax Then
                m_dateMoniStartTime = DateTime.Now
                m_nNumOfMoniData = 0
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                SetGraph_Moni_Setting()



            Else
                SetGraph_Moni_SetLineData()
            End If

        Catch ex As Exception
        End Try
    End Sub
    Friend Sub SetMoniValue_ScrollMoni(objProcess As Object)
        If Me.InvokeRequired Then
            Me.Invoke(New m_SetMoniValueDelegate(AddressOf SetMoniValue_ScrollMoni_Sub), New Object() {objProcess})
        Else
            SetMoniValue_ScrollMoni_Sub(objProcess)
        End If
    End Sub
    ''' <summary>
    ''' Keeps at most two rows. From 0 rows it starts one row and resets the graph and start time;
    ''' from 1 it grows to 2 with row 1 at time 0; otherwise each channel's last value is copied to
    ''' row 0 so the new sample in row 1 draws one segment from the previous point.
    ''' </summary>
    Private Sub SetMoniValue_ScrollMoni_Sub(objProcess As Object)
        Try
            Dim dateNowTime As DateTime = DateTime.Now

            Dim sngMoniTime As Single
            Dim cDraCond As MyDraLibrary.clsDraCond
            If m_cMoniDatas.GetNumOfData = 0 Then
                m_nNumOfMoniData = 1
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                m_dateMoniStartTime = dateNowTime
                m_nScrollMoniStatus = 0
                SetGraph_Moni_SetLineData_ScrollMoniReset()

            ElseIf m_cMoniDatas.GetNumOfData = 1 Then
                m_nNumOfMoniData = 2
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                m_cMoniDatas.SetValueByKey(0, 1, 0.0!)
            Else
                m_nNumOfMoniData = 2
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                Dim sngMoni As Single
                For nCh As Integer = 1 To m_cDraConds.Count
                    cDraCond = m_cDraConds.ItemByKey(nCh)
                    For Each cDraChCond As MyDraLibrary.clsDraChCond In cDraCond.cDraValidChConds.GetValueList
                        m_cMoniDatas.GetLastValueByKey(cDraChCond.nCh, sngMoni)
                        m_cMoniDatas.SetValueByKey(cDraChCond.nCh, 0, sngMoni)
                    Next
                Next
            End If

            Dim nValueIndex As Integer
            For nCh As Integer = 1 To m_cDraConds.Count
                cDraCond = m_cDraConds.ItemByKey(nCh)
                nValueIndex = 0
                For Each cDraChCond As MyDraLibrary.clsDraChCond In cDraCond.cDraValidChConds.GetValueList
                    ' New values always go to the last row, m_nNumOfMoniData - 1.
                    m_cMoniDatas.SetValueByKey(cDraChCond.nCh, m_nNumOfMoniData - 1, cDraChCond.GetPhysicData(m_shortProcess_Moni_MDT(nCh - 1)(nValueIndex)))
                    cDraChCond.shortARM = m_shortProcess_Moni_ARM(nCh - 1)(nValueIndex)
                    nValueIndex += 1
                Next
            Next

            m_cMoniDatas.SetDatasMaxMinDefault()

            ' When the scale check reports a change, the buffer empties, the graph resets and the
            ' sub exits; Finally still clears the workers' flags.
            If SetGraph_Moni_SetLineDataScrollMoni_CheckScale() > 0 Then
                m_nScrollMoniStatus = 0
                m_cMoniDatas.SetNumOfData(0, False)
                SetGraph_Moni_SetLineData_ScrollMoniReset()
                Exit Sub

            Else
                ' Status 0 fills from the left edge until elapsed time passes the scale maximum,
                ' then switches to 2 and draws the transition with status 1; status 2 keeps the
                ' trace pinned to the right edge, falling back to 0 if the buffer is empty.
                Select Case m_nScrollMoniStatus
                    Case 0
                        sngMoniTime = CSng(dateNowTime.Subtract(m_dateMoniStartTime).TotalSeconds)
                        If sngMoniTime > m_cXAxisMoniCondInGraphTY.sngScaleMax Then
                            m_nScrollMoniStatus = 2
                            SetMoniValue_ScrollMoniRepeat(dateNowTime, 1)

                        Else
                            SetMoniValue_ScrollMoniTop(dateNowTime)
                        End If

                    Case 2
                        If m_cMoniDatas.GetNumOfData = 0 Then
                            SetMoniValue_ScrollMoniTop(dateNowTime)
                            m_nScrollMoniStatus = 0
                        Else
                            SetMoniValue_ScrollMoniRepeat(dateNowTime, m_nScrollMoniStatus)
                        End If

                End Select
            End If

            ' A graph-condition change made during monitoring takes effect here, resetting scroll
            ' state, buffer and graph.
            If m_blnChangeGraphCond_OnMoni = True Then
                m_blnChangeGraphCond_OnMoni = False
                m_nScrollMoniStatus = 0
                m_cMoniDatas.SetNumOfData(0, False)
                SetGraph_Moni_SetLineData_ScrollMoniReset()
                SetGraph_MoniOrGraph_Setting()
            End If

        Catch ex As Exception
        Finally
            ' Runs after success, exception or early exit, so workers always get nFlagMoni = 0 for
            ' the next round.
            Dim cProcess() As clsProcessM = CType(objProcess, clsProcessM())

            For nProcessIndex As Integer = 0 To cProcess.Length - 1
                cProcess(nProcessIndex).nFlagMoni = 0
            Next

        End Try
    End Sub
    ''' <summary>
    ''' With one row its time is 0. Otherwise row 0 takes the time currently in the last row and row
    ''' 1 the new elapsed time, e.g. 3.2 s → 3.7 s; the elapsed time is kept in m_sngMoniBeforeTime
    ''' for the repeat mode.
    ''' </summary>
    Private Sub SetMoniValue_ScrollMoniTop(dateMoniTime As DateTime)
        Dim sngMoniTime As Single
        If m_cMoniDatas.GetNumOfData = 1 Then
            m_cMoniDatas.SetValueByKey(0, 0, 0.0!)
        Else
            sngMoniTime = CSng(dateMoniTime.Subtract(m_dateMoniStartTime).TotalSeconds)
            m_sngMoniBeforeTime = sngMoniTime
            Dim sngMoniTimeNowAxisMax As Single
            m_cMoniDatas.GetLastValueByKey(0, sngMoniTimeNowAxisMax)

            m_cMoniDatas.SetValueByKey(0, 0, sngMoniTimeNowAxisMax)
            m_cMoniDatas.SetValueByKey(0, 1, sngMoniTime)
        End If
        m_cExpTexts.SetExplanatoryText_Moni(m_cDraConds, m_cMoniDatas, m_sFourHypen)

        SetGraph_Moni_SetLineData_ScrollMoniTop()
    End Sub
    ''' <summary>
    ''' Pins row 1 at the scale maximum and places row 0 one sample interval to its left; e.g. scale
    ''' 60, previous 61.0 s, now 61.5 s gives rows at 59.5 and 60. nStatus 1 draws the switch into
    ''' this mode, 2 draws its ongoing form.
    ''' </summary>
    Private Sub SetMoniValue_ScrollMoniRepeat(dateMoniTime As DateTime, nStatus As Integer)
        Dim sngMoniTime As Single

        sngMoniTime = CSng(dateMoniTime.Subtract(m_dateMoniStartTime).TotalSeconds)

        Dim sngMoniTimeNowAxisMax As Single = m_cXAxisMoniCondInGraphTY.sngScaleMax - (sngMoniTime - m_sngMoniBeforeTime)
        m_sngMoniBeforeTime = sngMoniTime

        m_cMoniDatas.SetValueByKey(0, 0, sngMoniTimeNowAxisMax)
        m_cMoniDatas.SetValueByKey(0, 1, m_cXAxisMoniCondInGraphTY.sngScaleMax)

        m_cExpTexts.SetExplanatoryText_Moni(m_cDraConds, m_cMoniDatas, m_sFourHypen)

        Select Case nStatus
            Case 1
                SetGraph_Moni_SetLineData_ScrollMoniToRepeat()
            Case 2
                SetGraph_Moni_SetLineData_ScrollMoniRepeat()
        End Select
    End Sub
    ''' <summary>
    ''' Byte-data variant: stores each worker's bytes and, when the last controller reports, runs
    ''' the parameterless SetMoniValueQDT on the UI thread and waits for it, then resets the count
    ''' and clears all nFlagMoni flags.
    ''' </summary>
    Private Sub SetMoniValueQDT(ByVal sender As Object, ByRef bytData As Byte())
        With CType(sender, clsProcessM)
            .nFlagMoni = 1
            m_bytProcess_Moni_Data(.nProcessIndex - 1) = bytData

        End With
        m_nProcessCount_MoniValue -= 1
        If m_nProcessCount_MoniValue = 0 Then
            If Me.InvokeRequired Then
                Me.Invoke(New m_SetMoniValueDelegateQDT(AddressOf SetMoniValueQDT))
            Else
                SetMoniValueQDT()
            End If
            m_nProcessCount_MoniValue = m_cDraCtrls.Count

            For nIndex As Integer = 0 To m_cProcess_Moni.Length - 1
                m_cProcess_Moni(nIndex).nFlagMoni = 0
            Next
        End If


    End Sub

#End Region

End Class
