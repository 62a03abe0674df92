' Runs the per-device background jobs for monitoring, measuring, device setup (SetDra) and data
' readout, with one process object for each entry in m_cDraCtrls, keyed 1 to Count. Each Start_
' method disables the form and sizes the shared m_sProcessMsg and result arrays to the device
' count. It then creates one process per device, attaches its events here and starts it. Each End_
' handler detaches the events, stores the process's message at nProcessIndex - 1 and counts down a
' pending counter; only the last finisher runs the closing form update, which Invoke moves onto
' the UI thread when needed. A measurement that ends while the monitor runs cancels the monitor
' and defers its own finish, and a good measurement chains into ReadDraData.
Imports System.Resources
Partial Public Class mdiMain
    Inherits System.Windows.Forms.Form

#Region "MoniメソッドPrivate"

    ''' <summary>
    '''  モニタ用プロセスを開始する
    ''' </summary>
    ''' <param name="blnInitializeData">True:モニタデータを初期化する,False:モニタデータを初期化しない</param>
    ''' <remarks></remarks>
    Private Sub Start_Moni(ByVal blnInitializeData As Boolean)
        ' The form stays disabled while process objects are created and wired, so no other action
        ' can start halfway through setup; the last line turns it back on.
        Me.Enabled = False
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Start_Process_SetForm()
        ' Only when asked are the monitor buffers, counters, start time and graph state reset;
        ' otherwise the existing monitor data is kept and monitoring resumes onto it.
        If blnInitializeData = True Then
            CreateAnyDatas(m_cMoniDatas)
            m_cMoniDatas.SetViewPoint(0, -1)
            m_nNumOfMoniData = 0
            m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)      'MyDataのクリア
            ' This count is set to the device count here and is separate from
            ' m_nProcessCount_Moni, which End_Moni counts down.
            m_nProcessCount_MoniValue = m_cDraCtrls.Count
            m_dateMoniStartTime = System.DateTime.Now
            m_nScrollMoniStatus = 0
            m_cMoniDatas.ResetDatasMaxMinDefault()
            SetGraph_Data_MoniDatas()
            m_nMoniOrGraph_ForGraphTY = 0
            SetGraph_MoniOrGraph_Setting()
        End If
        SetFileName_OnStart()
        DispDataFileName(1)
        ' Cleared so that End_Meas decides afresh, for this monitor run, whether a measurement
        ' finish has to wait for the monitor to stop.
        m_blnEndMeasProcess_AtMoniEnd = False
        ' Set before any process starts, so Meas and Start_Meas already see the monitor as running
        ' if a process event arrives at once.
        m_blnProcess_Moni = True
        ' Pending counter that End_Moni lowers once per finished process; it must equal the number
        ' of processes started so that End_Moni_SetForm runs exactly at zero.
        m_nProcessCount_Moni = m_cDraCtrls.Count
        ' m_sProcessMsg is shared by every process kind, so this resize drops messages from any
        ' earlier run. With zero devices the arrays are empty and no process is created.
        ReDim m_sProcessMsg(m_nProcessCount_Moni - 1)
        ReDim m_cProcess_Moni(m_nProcessCount_Moni - 1)
        Process_Moni_Data_Setting(m_nProcessCount_Moni)
        For i As Integer = 0 To m_cProcess_Moni.Length - 1
            m_cProcess_Moni(i) = New clsProcessM_Moni
            With m_cProcess_Moni(i)
                ' The index is 1-based to match the ItemByKey keys; the End_ handlers subtract one
                ' to reach the array slot.
                .nProcessIndex = i + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(i + 1)
                .cDraCond = m_cSetCond.cDraConds.ItemByKey(i + 1)
                ' Handlers are attached before Start, so an event raised right after starting is
                ' not lost.
                AddHandler .evtSetMoniValue, AddressOf SetMoniValue
                AddHandler .evtEnd, AddressOf End_Moni
                ' Passes on whether a measurement is already running; if one starts later,
                ' Start_Meas sets this on process 0 instead.
                .blnMeas = m_blnProcess_Meas
                .Start()
            End With
        Next
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' モニタ用プロセス開始のForm制御
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Start_Moni_SetForm()
        ' Caption and image index 1 mark the monitor as running; End_Moni_SetForm_Sub restores
        ' index 0.
        btnMoni.Text = m_sMoni(1)
        btnMoni.Image = Me.ImageList32.Images(19)
        menuMoni.Text = m_sMoni(1)
        menuMoni.Image = Me.ImageList16.Images(19)
        ' The wait cursor covers the whole form first; only the controls gathered below get the
        ' arrow back and are re-enabled.
        SetCursor(Cursors.WaitCursor)
        Dim BtnArray() As System.Windows.Forms.Button = {}
        Dim menuArray() As ToolStripMenuItem = {}
        ' During a measurement only the monitor control and the active trigger's control stay
        ' usable; if that measurement is already canceled, only the monitor control does.
        If m_blnProcess_Meas = True Then
            If m_cProcess_Meas(0).blnCanceled = True Then
                '12.05.31 メニュー/ボタン無効時は有効なボタン以外を変更する修正
                BtnArray = {btnMoni}
                menuArray = {menuMoni}
            Else
                ' Trigger type 0, 1 or 2 pairs with the manual, data-trigger and external-trigger
                ' controls; any other value leaves both arrays empty, so nothing is re-enabled.
                Select Case m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType
                    Case 0
                        BtnArray = {btnMoni, btnManual}
                        menuArray = {menuMoni, menuManual}
                    Case 1
                        BtnArray = {btnMoni, btnDataTrg}
                        menuArray = {menuMoni, menuDataTrg}
                    Case 2
                        BtnArray = {btnMoni, btnExtTrg}
                        menuArray = {menuMoni, menuExtTrg}
                End Select
            End If
        Else
            ' With no measurement running, every start control and the condition, calibration and
            ' alarm menus are re-enabled.
            BtnArray = {btnMoni, btnBal, btnManual, btnDataTrg, _
                        btnExtTrg, btnFreeRun, btnCheck}
            menuArray = {menuFileCond, menuMeasCond, menuGraphTYCond, menuMoni, menuBal, menuManual, menuDataTrg, _
                        menuExtTrg, menuFreeRun, menuCheck, menuCal, menuAlarmCancel}
        End If

        SetCursor(BtnArray, Cursors.Arrow)
        SetEnabled(BtnArray, True)
        SetMenuEnabled(menuArray, True)
        MenuStrip.Cursor = Cursors.Arrow
        btnMoni.Focus()
    End Sub
    ''' <summary>
    ''' モニタ用プロセス終了
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <remarks></remarks>
    Private Sub End_Moni(ByVal sender As Object)
        ' Called once per monitor process, possibly on that process's thread, as each one ends.
        Dim cProcess As clsProcessM_Moni
        cProcess = CType(sender, clsProcessM_Moni)
        ' Detaching both handlers means the finished process can raise nothing more into the form.
        RemoveHandler cProcess.evtEnd, AddressOf End_Moni
        RemoveHandler cProcess.evtSetMoniValue, AddressOf SetMoniValue
        ' While a measurement runs, monitor results are not recorded, so the message array and
        ' process name keep what the measurement writes.
        If m_blnProcess_Meas = False Then
            m_sProcessMsg(cProcess.nProcessIndex - 1) = cProcess.sProcessMsg
            m_sProcessName = cProcess.sProcessName
        End If
        cProcess = Nothing
        m_nProcessCount_Moni -= 1
        ' Only the last process to end updates the form; with three devices, the third call takes
        ' the counter from 1 to 0.
        If m_nProcessCount_Moni = 0 Then
            End_Moni_SetForm()
        End If
    End Sub
    ''' <summary>
    ''' モニタ用プロセス終了のForm制御
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub End_Moni_SetForm()
        ' End events can come from a worker thread; Invoke runs the update on the UI thread and
        ' waits for it, and Exit Sub stops it from running a second time here.
        If Me.InvokeRequired = True Then
            Dim cDelegate As New m_SetForm_Delegate(AddressOf End_Moni_SetForm_Sub)
            Me.Invoke(cDelegate)
            Exit Sub
        End If
        End_Moni_SetForm_Sub()
    End Sub
    Private Sub End_Moni_SetForm_Sub()
        btnMoni.Text = m_sMoni(0)
        btnMoni.Image = Me.ImageList32.Images(9)    '' 12.11.09
        menuMoni.Text = m_sMoni(0)
        menuMoni.Image = Me.ImageList16.Images(9)    '' 12.11.09
        ' If a measurement is still running, the form returns to its measuring layout, unless that
        ' measurement was canceled.
        If m_blnProcess_Meas = True Then
            Start_Process_SetForm()
            If m_cProcess_Meas(0).blnCanceled = False Then
                Start_Meas_SetForm()
            End If
        Else
            ' A nonzero result from DispMessageBox causes CloseIf on the device controls before
            ' the form is restored.
            Dim blnOnError As Integer
            blnOnError = DispMessageBox(m_sProcessName)
            If blnOnError <> 0 Then
                m_cDraCtrls.CloseIf()
            End If
            End_Process_SetForm()
            SetCursor(Cursors.Default)
        End If
        btnMoni.Focus()
        ' Each of these flags, set elsewhere, queues an action that runs once the monitor has
        ' stopped; the monitor caption is set back to index 1 before the action starts.
        If m_blnMoni_AtOpenBalance = True Then
            btnMoni.Text = m_sMoni(1)
            menuMoni.Text = m_sMoni(1)
            Open_BalanceSub()
        End If
        If m_blnMoni_AtOpenCheck = True Then
            btnMoni.Text = m_sMoni(1)
            menuMoni.Text = m_sMoni(1)
            Open_CheckSub()
        End If
        If m_blnMoni_AtOpenCal = True Then
            btnMoni.Text = m_sMoni(1)
            menuMoni.Text = m_sMoni(1)
            Open_CalSub()
        End If
        If m_blnMoni_AtOpenMeasCond = True Then
            btnMoni.Text = m_sMoni(1)
            menuMoni.Text = m_sMoni(1)
            Open_MeasCondSub()
        End If
        If m_blnMoni_AtOpenGraphTYCond = True Then
            btnMoni.Text = m_sMoni(1)
            menuMoni.Text = m_sMoni(1)
            Open_GraphTYCondSub()
        End If
        ' Only this flag is cleared here, so MeasFDT runs once per request.
        If m_blnMoni_AtMeasFDT = True Then
            m_blnMoni_AtMeasFDT = False
            btnMoni.Text = m_sMoni(1)
            menuMoni.Text = m_sMoni(1)
            MeasFDT()
        End If
        ' End_Meas set this when a measurement ended during monitoring; the deferred finish now
        ' runs with the message it saved.
        If m_blnEndMeasProcess_AtMoniEnd = True Then
            End_Meas_Sub(m_sMsg_EndMeas)
        End If
        ' Cleared last, so the queued actions and End_Meas_Sub above still see the monitor as
        ' running.
        m_blnProcess_Moni = False
    End Sub
    ''' <summary>
    ''' モニタ用プロセス中断する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Cancel_Moni()
        Me.Enabled = False
        btnMoni.Enabled = False
        menuMoni.Enabled = False
        SetCursor(Cursors.WaitCursor)
        ' Only raises each process's cancel flag; each process ends on its own later, and End_Moni
        ' then handles it. m_cProcess_Moni must already be filled by Start_Moni.
        For i As Integer = 0 To m_cProcess_Moni.Length - 1
            m_cProcess_Moni(i).blnCanceled = True
        Next
        Me.Enabled = True
    End Sub

#End Region

#Region "MeasメソッドPrivate"

    ''' <summary>
    ''' 測定の場合は測定プロセスを開始する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Meas()
        ' Acts as a toggle: with no measurement running it starts one, and otherwise it cancels
        ' the running one.
        If m_blnProcess_Meas = False Then
            ' Data-trigger mode refuses to start while m_nDataTrgOnOff is -1; an error box is
            ' shown and nothing starts.
            If m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType = 1 AndAlso m_nDataTrgOnOff = -1 Then
                System.Windows.Forms.MessageBox.Show(m_cLocRM.GetString("S052", Global_CI), m_sMeText, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                Exit Sub
            End If
            SetStringStatusLabel(m_sCurrentTrg + m_cLocRM.GetString("S026", Global_CI)) '' 12.11.09
            Start_Meas()
            If m_blnProcess_Meas = False Then Exit Sub
            Start_Meas_SetForm()
            ' A monitor that is already running keeps going (Start_Meas has told it of the
            ' measurement); otherwise the monitor is started with fresh data.
            If m_blnProcess_Moni = True Then Exit Sub
            Moni(True)
            ' Focus moves to the button of the active trigger type.
            Select Case m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType
                Case 0
                    btnManual.Focus()
                Case 1
                    btnDataTrg.Focus()
                Case 2
                    btnExtTrg.Focus()
            End Select
        Else
            Cancel_Meas()
        End If
    End Sub
    ''' <summary>
    ''' 測定プロセスを開始する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Start_Meas()
        Me.Enabled = False
        SetFileName_OnStart()
        DispDataFileName(1)
        Dim sTrgCommand() As String
        ' One trigger command per device, filled by SetTriggerCommand from the first condition's
        ' trigger type.
        ReDim sTrgCommand(m_cDraCtrls.Count - 1)
        SetTriggerCommand(sTrgCommand)
        Dim cDraCondsSub As MyDraLibrary.clsDraCond
        ' Copies the first condition's common settings onto every condition in m_cDraConds,
        ' including the first itself, so all devices share them.
        For Each cDraCondsSub In m_cDraConds.GetValueList
            cDraCondsSub.cCommonCond.CopyProperties(m_cDraConds.ItemByKey(1).cCommonCond)
        Next
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Start_Process_SetForm()
        m_blnProcess_Meas = True
        m_nProcessCount_Meas = m_cDraCtrls.Count
        ReDim m_sProcessMsg(m_nProcessCount_Meas - 1)
        ReDim m_nProcess_MeasMemory(m_nProcessCount_Meas - 1)
        ReDim m_cProcess_Meas(m_nProcessCount_Meas - 1)
        ' Processes are built and started from the last index down to 0, so device 1 starts last;
        ' in manual mode it is the one given "TRG", while the others get "ETG".
        For i As Integer = m_cProcess_Meas.Length - 1 To 0 Step -1
            m_cProcess_Meas(i) = New clsProcessM_Meas
            With m_cProcess_Meas(i)
                .nProcessIndex = i + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(i + 1)
                .cDraCond = m_cSetCond.cDraConds.ItemByKey(i + 1)
                ' Three events are wired here; evtMeasStop goes to Meas_Stop.
                AddHandler .evtEnd, AddressOf End_Meas
                AddHandler .evtMeasMemory, AddressOf DispMeasMemory
                AddHandler .evtMeasStop, AddressOf Meas_Stop
                .Start(sTrgCommand(i))
            End With
        Next
        ' An already running monitor learns through process 0 that a measurement has begun.
        If m_blnProcess_Moni = True Then
            m_cProcess_Moni(0).blnMeas = True
        End If
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' 測定プロセス開始のForm制御
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Start_Meas_SetForm()
        ' Only the active trigger's button and menu switch to their running caption, index 1;
        ' End_Meas_SetForm_Sub restores index 0.
        Select Case m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType
            Case 0
                btnManual.Text = m_sManual(1)
                btnManual.Image = Me.ImageList32.Images(18)     '' 12.11.09
                menuManual.Text = m_sManual_Menu(1)
                menuManual.Image = Me.ImageList16.Images(18)     '' 12.11.09
            Case 1
                btnDataTrg.Text = m_sDataTrg(1)
                btnDataTrg.Image = Me.ImageList32.Images(18)     '' 12.11.09
                menuDataTrg.Text = m_sDataTrg_Menu(1)
                menuDataTrg.Image = Me.ImageList16.Images(18)     '' 12.11.09
            Case 2
                btnExtTrg.Text = m_sExtTrg(1)
                btnExtTrg.Image = Me.ImageList32.Images(18)     '' 12.11.09
                menuExtTrg.Text = m_sExtTrg_Menu(1)
                menuExtTrg.Image = Me.ImageList16.Images(18)     '' 12.11.09
        End Select
        SetCursor(Cursors.WaitCursor)
        Dim BtnArray() As System.Windows.Forms.Button = {}
        Dim menuArray() As ToolStripMenuItem = {}
        ' Same control set as the measuring branch of Start_Moni_SetForm: the monitor control plus
        ' the active trigger's control.
        Select Case m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType
            Case 0
                BtnArray = {btnMoni, btnManual}
                menuArray = {menuMoni, menuManual}
            Case 1
                BtnArray = {btnMoni, btnDataTrg}
                menuArray = {menuMoni, menuDataTrg}
            Case 2
                BtnArray = {btnMoni, btnExtTrg}
                menuArray = {menuMoni, menuExtTrg}
        End Select
        '12.05.25
        SetCursor(BtnArray, Cursors.Arrow)
        SetEnabled(BtnArray, True)
        SetMenuEnabled(menuArray, True)
        MenuStrip.Cursor = Cursors.Arrow
    End Sub
    ''' <summary>
    ''' 測定プロセスの終了を集計してから各処理を行う
    ''' </summary>
    ''' <param name="sender">終了したプロセスオブジェクト</param>
    ''' <param name="sMsg">メッセージ(OK,CANCEL,ERR16(ドライブ間メモリ不足))</param>
    ''' <param name="nMeasMemory">測定メモリサイズ</param>
    ''' <remarks></remarks>
    Private Sub End_Meas(ByVal sender As Object, ByVal sMsg As String, ByVal nMeasMemory As Integer)
        ' Works like End_Moni, and also records the measurement memory size that each device
        ' reports, at nProcessIndex - 1.
        Dim cProcess As clsProcessM_Meas
        cProcess = CType(sender, clsProcessM_Meas)
        RemoveHandler cProcess.evtEnd, AddressOf End_Meas
        RemoveHandler cProcess.evtMeasMemory, AddressOf DispMeasMemory
        m_sProcessMsg(cProcess.nProcessIndex - 1) = cProcess.sProcessMsg
        m_sProcessName = cProcess.sProcessName
        m_nProcess_MeasMemory(cProcess.nProcessIndex - 1) = nMeasMemory
        cProcess = Nothing
        m_nProcessCount_Meas -= 1
        ' The sMsg passed on is the one from the last process to finish.
        If m_nProcessCount_Meas = 0 Then
            ' While monitoring, the finish is deferred: the message is kept, the flag is set and
            ' the monitor is canceled, and End_Moni_SetForm_Sub later calls End_Meas_Sub.
            If m_blnProcess_Moni = True Then
                m_sMsg_EndMeas = sMsg
                m_blnEndMeasProcess_AtMoniEnd = True
                Cancel_Moni()
            Else
                m_blnEndMeasProcess_AtMoniEnd = False
                End_Meas_Sub(sMsg)
            End If
        End If
    End Sub
    ''' <summary>
    ''' 測定プロセス終了の各処理を行う。
    ''' </summary>
    ''' <param name="sMsg">メッセージ(OK,CANCEL,ERR16(ドライブ間メモリ不足))</param>
    ''' <remarks></remarks>
    Private Sub End_Meas_Sub(ByVal sMsg As String)
        Dim nReadDataMemory As Integer
        ' "OK" and "CANCEL" both go on to read data; "ERR16" shows an error first; any other
        ' message just restores the form.
        Select Case sMsg
            Case "ERR16"
                System.Windows.Forms.MessageBox.Show(m_cLocRM.GetString("S027", Global_CI), m_sMeText, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                End_Meas_SetForm()
            Case "OK", "CANCEL"
                '新規測定処理枠　追加
                Try
                    ' The smallest memory size over all devices is read, so only records every
                    ' device holds are fetched; sizes 1000, 800 and 900 give 800. An empty array
                    ' throws here and lands in the Catch.
                    nReadDataMemory = m_nProcess_MeasMemory(0)
                    If m_nProcess_MeasMemory.Length > 1 Then
                        For i As Integer = 0 To m_nProcess_MeasMemory.Length - 1
                            nReadDataMemory = System.Math.Min(m_nProcess_MeasMemory(i), nReadDataMemory)
                        Next
                    End If
                    ' Zero or less means nothing to read, so the form is restored straight away.
                    If nReadDataMemory > 0 Then
                        ' 00.06.29 下記コードを復活した。
                        m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nMeasMemory = nReadDataMemory
                        CreateAnyDatas(m_cMeasDatas)
                        m_nReadDraData_InProcess = 1
                        ' Readout continues in ReadDraData, and the measurement form is not
                        ' restored here.
                        ReadDraData()
                    Else
                        End_Meas_SetForm()
                    End If
                Catch ex As Exception
                    ' Any exception while preparing the read shows message S028 and restores the
                    ' form.
                    System.Windows.Forms.MessageBox.Show(m_cLocRM.GetString("S028", Global_CI), m_sMeText, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                    '' 00.06.28
                    End_Meas_SetForm()
                End Try
                '新規測定処理枠　追加 ここまで
            Case Else
                End_Meas_SetForm()
        End Select
        ' The status label is cleared on every path.
        SetStringStatusLabel(String.Empty) ''''12.10.20
    End Sub

    Private Sub End_Meas_SetForm()
        ' Same UI-thread marshalling as End_Moni_SetForm.
        If Me.InvokeRequired = True Then
            Dim cDelegate As New m_SetForm_Delegate(AddressOf End_Meas_SetForm_Sub)
            Me.Invoke(cDelegate)
            Exit Sub
        End If
        End_Meas_SetForm_Sub()
    End Sub
    Private Sub End_Meas_SetForm_Sub()
        ' The active trigger's button and menu return to their idle caption, index 0, with their
        ' own image.
        Select Case m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType
            Case 0
                btnManual.Text = m_sManual(0)
                btnManual.Image = Me.ImageList32.Images(11)     '' 12.11.09
                menuManual.Text = m_sManual_Menu(0)
                menuManual.Image = Me.ImageList16.Images(11)     '' 12.11.09
            Case 1
                btnDataTrg.Text = m_sDataTrg(0)
                btnDataTrg.Image = Me.ImageList32.Images(12)     '' 12.11.09
                menuDataTrg.Text = m_sDataTrg_Menu(0)
                menuDataTrg.Image = Me.ImageList16.Images(12)     '' 12.11.09
            Case 2
                btnExtTrg.Text = m_sExtTrg(0)
                btnExtTrg.Image = Me.ImageList32.Images(13)     '' 12.11.09
                menuExtTrg.Text = m_sExtTrg_Menu(0)
                menuExtTrg.Image = Me.ImageList16.Images(13)     '' 12.11.09
        End Select
        Dim blnOnError As Integer
        ' As in End_Moni_SetForm_Sub, a nonzero result from DispMessageBox leads to CloseIf on the
        ' device controls.
        blnOnError = DispMessageBox(m_sProcessName)
        If blnOnError <> 0 Then
            m_cDraCtrls.CloseIf()
        End If
        End_Process_SetForm()
        SetCursor(Cursors.Default)
        SetStringStatusLabel(String.Empty)  ''''12.10.15
        Select Case m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType
            Case 0
                btnManual.Focus()
            Case 1
                btnDataTrg.Focus()
            Case 2
                btnExtTrg.Focus()
        End Select
        ' Cleared last, so Meas will start a new measurement rather than cancel.
        m_blnProcess_Meas = False
    End Sub
    ''' <summary>
    ''' 測定プロセスを中断する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Cancel_Meas()
        Me.Enabled = False
        ' Disables the active trigger and monitor controls so a second cancel or toggle can't be
        ' sent while the processes stop.
        Select Case m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType
            Case 0
                btnManual.Enabled = False
                menuManual.Enabled = False
            Case 1
                btnDataTrg.Enabled = False
                menuDataTrg.Enabled = False
            Case 2
                btnExtTrg.Enabled = False
                menuExtTrg.Enabled = False
        End Select
        btnMoni.Enabled = False
        menuMoni.Enabled = False
        SetCursor(Cursors.WaitCursor)
        For i As Integer = 0 To m_cProcess_Meas.Length - 1
            ' Memory updates are detached at cancel, but evtEnd stays attached, so End_Meas still
            ' counts each process down.
            RemoveHandler m_cProcess_Meas(i).evtMeasMemory, AddressOf DispMeasMemory
            m_cProcess_Meas(i).blnCanceled = True
        Next
        SetStringStatusLabel(m_cLocRM.GetString("S029", Global_CI))
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' 測定モード毎のトリガコマンドをセット
    ''' </summary>
    ''' <param name="sTrgCommand">トリガコマンド</param>
    ''' <remarks></remarks>
    Private Sub SetTriggerCommand(ByRef sTrgCommand() As String)
        ' All commands come from the first condition. Types or partition values other than those
        ' listed leave the entries as Nothing.
        With m_cSetCond.cDraConds.ItemByKey(1).cCommonCond
            Select Case .nTriggerType
                Case 0
                    ' Manual mode gives "TRG" to device 1 only and "ETG" to all the others.
                    sTrgCommand(0) = "TRG"
                    For i As Integer = 1 To sTrgCommand.Length - 1
                        sTrgCommand(i) = "ETG"
                    Next
                Case 1
                    Select Case .nOnOffMemoryPartitionTrigger
                        Case 0
                            For i As Integer = 0 To sTrgCommand.Length - 1
                                sTrgCommand(i) = "DTG"
                            Next
                        Case 1
                            For i As Integer = 0 To sTrgCommand.Length - 1
                                ' Memory, pre-memory and continuous-trigger scope are joined with
                                ' ";", so 1000, 100 and 5 give "DIV1000;100;5" for every device.
                                sTrgCommand(i) = "DIV" & .nMemory.ToString & ";" & .nPreMemory.ToString & ";" & .nContinuousTriggerScope.ToString
                            Next
                    End Select
                Case 2
                    For i As Integer = 0 To sTrgCommand.Length - 1
                        sTrgCommand(i) = "ETG"
                    Next
            End Select
        End With
    End Sub

#End Region

#Region "SetDraメソッドPrivate"

    ''' <summary>
    ''' SetDraプロセスを開始する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetDra()
        ' Starts only when no SetDra run is active; unlike Meas, a second call does nothing.
        If m_blnProcess_SetDra = False Then
            Start_SetDra()
            If m_blnProcess_SetDra = False Then Exit Sub
            Start_SetDra_SetForm()
        End If
    End Sub
    ''' <summary>
    ''' SetDraプロセスを開始する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Start_SetDra()
        Me.Enabled = False
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Start_Process_SetForm()
        m_blnProcess_SetDra = True
        m_nProcessCount_SetDra = m_cDraCtrls.Count
        ReDim m_sProcessMsg(m_nProcessCount_SetDra - 1)
        ' Holds each device's maximum memory length, which End_SetDra fills and reduces to one
        ' value.
        ReDim m_nProcess_MaxMemory(m_nProcessCount_SetDra - 1)
        ReDim m_cProcess_SetDra(m_nProcessCount_SetDra - 1)
        For i As Integer = 0 To m_cProcess_SetDra.Length - 1
            m_cProcess_SetDra(i) = New clsProcessM_SetDra
            With m_cProcess_SetDra(i)
                ' Each process is given m_sMeText as its name; End_SetDra copies the process's
                ' name back into m_sProcessName.
                .sProcessName = m_sMeText
                .nProcessIndex = i + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(i + 1)
                .cDraCond = m_cSetCond.cDraConds.ItemByKey(i + 1)
                AddHandler .evtEnd, AddressOf End_SetDra
                .Start(True)
            End With
        Next
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' SetDraプロセス開始のForm制御
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Start_SetDra_SetForm()
        '' 待機カーソルを表示
        SetCursor(Cursors.WaitCursor)
        ' The status text S030 stays until End_SetDra_SetForm_Sub clears it.
        SetStringStatusLabel(m_cLocRM.GetString("S030", Global_CI))
    End Sub
    ''' <summary>
    ''' SetDraプロセスの終了を集計してから各処理を行う
    ''' </summary>
    ''' <param name="sender">終了したプロセスオブジェクト</param>
    ''' <param name="nMaxMemory">DRAの測定メモリ長</param>
    ''' <remarks></remarks>
    Private Sub End_SetDra(ByVal sender As Object, ByRef nMaxMemory As Integer)
        ' nMaxMemory is ByRef and is overwritten below with the minimum over all devices.
        Dim cProcess As clsProcessM_SetDra
        cProcess = CType(sender, clsProcessM_SetDra)
        RemoveHandler cProcess.evtEnd, AddressOf End_SetDra
        m_sProcessMsg(cProcess.nProcessIndex - 1) = cProcess.sProcessMsg
        m_sProcessName = cProcess.sProcessName
        m_nProcess_MaxMemory(cProcess.nProcessIndex - 1) = nMaxMemory
        cProcess = Nothing
        m_nProcessCount_SetDra -= 1
        ' The last finisher takes the minimum over all devices, so 4000 and 2000 give 2000; with
        ' one device, its own reported value is used as is.
        If m_nProcessCount_SetDra = 0 Then
            If m_nProcess_MaxMemory.Length > 1 Then
                nMaxMemory = m_nProcess_MaxMemory(0)
                For i As Integer = 0 To m_nProcess_MaxMemory.Length - 1
                    nMaxMemory = System.Math.Min(m_nProcess_MaxMemory(i), nMaxMemory)
                Next
            End If
            ' The result is stored only in the first condition's common settings.
            m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nMaxMemory = nMaxMemory
            End_SetDra_SetForm()
        End If
    End Sub
    ''' <summary>
    ''' SetDraプロセス終了のForm制御
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub End_SetDra_SetForm()
        ' Same UI-thread marshalling as the other end handlers.
        If Me.InvokeRequired = True Then
            Dim cDelegate As New m_SetForm_Delegate(AddressOf End_SetDra_SetForm_Sub)
            Me.Invoke(cDelegate)
            Exit Sub
        End If
        End_SetDra_SetForm_Sub()
    End Sub
    Private Sub End_SetDra_SetForm_Sub()
        ' Here the form is restored before the message box, the reverse of the monitor and
        ' measurement endings.
        End_Process_SetForm()
        Dim blnOnError As Integer
        blnOnError = DispMessageBox(m_sProcessName)
        If blnOnError <> 0 Then
            m_cDraCtrls.CloseIf()
        End If
        SetCursor(Cursors.Default)
        '待機中を消す
        SetStringStatusLabel("")
        ' Cleared last, so SetDra can start again only after the form is restored.
        m_blnProcess_SetDra = False
    End Sub

#End Region

#Region "GetDataメソッドPrivate"

    ''' <summary>
    ''' ReadDraDataプロセスを開始する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ReadDraData()
        ' Starts only when no readout is active.
        If m_blnProcess_ReadDraData = False Then
            Start_ReadDraData()
            If m_blnProcess_ReadDraData = False Then Exit Sub
            Start_ReadDraData_SetForm()
        End If
    End Sub
    ''' <summary>
    ''' ReadDraDataプロセスを開始する
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Start_ReadDraData()
        Me.Enabled = False
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Start_Process_SetForm()
        ' The temp folder is deleted with its contents and made again, so no files from an earlier
        ' read remain.
        If System.IO.Directory.Exists(m_sTempPath) Then
            System.IO.Directory.Delete(m_sTempPath, True)
        End If
        System.IO.Directory.CreateDirectory(m_sTempPath)
        ' The progress window counts reads against valid channels and writes against the first
        ' condition's nMemory.
        m_fProgress = New frmProgress

        With m_fProgress
            .Text = m_cLocRM.GetString("S031", Global_CI)
            .lblRead.Text = m_cLocRM.GetString("S032", Global_CI)
            .lblWrite.Text = m_cLocRM.GetString("S033", Global_CI)
            .nReadCount = m_cDraConds.GetValidNumOfCh
            .nWriteCount = m_cDraConds.ItemByKey(1).cCommonCond.nMemory
            ' The form's own evtGetDataEnd is routed to the progress window's read counter.
            AddHandler evtGetDataEnd, AddressOf .SetReadCountIncrement
            ' Shown modeless with this form as owner, so the code goes on to start the processes.
            .Show(Me)
        End With
        m_blnProcess_ReadDraData = True
        m_nProcessCount_ReadDraData = m_cDraCtrls.Count
        ReDim m_sProcessMsg(m_nProcessCount_ReadDraData - 1)
        ReDim m_cProcess_ReadDraData(m_nProcessCount_ReadDraData - 1)
        For i As Integer = 0 To m_cProcess_ReadDraData.Length - 1
            m_cProcess_ReadDraData(i) = New clsProcessM_ReadDraData
            With m_cProcess_ReadDraData(i)
                .nProcessIndex = i + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(i + 1)
                .cDraCond = m_cSetCond.cDraConds.ItemByKey(i + 1)
                AddHandler .evtEnd, AddressOf End_ReadDraData
                ' Each process's evtGetDataEnd goes to GetDataEnd while it runs and is detached in
                ' End_ReadDraData.
                AddHandler .evtGetDataEnd, AddressOf GetDataEnd
                .Start()
            End With
        Next
        Me.Enabled = True
    End Sub
    ''' <summary>
    ''' ReadDraDataプロセス開始のForm制御
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Start_ReadDraData_SetForm()
        '' 待機カーソルを表示
        SetCursor(Cursors.WaitCursor)
    End Sub
    ''' <summary>
    ''' 各データファイルの読み込み終了後の処理を行う
    ''' </summary>
    ''' <param name="sender">終了したプロセスオブジェクト</param>
    ''' <param name="sMsg">メッセージ(OK,ERR17(ファイルが見つからない))</param>
    ''' <remarks></remarks>
    Private Sub End_ReadDraData(ByVal sender As Object, ByVal sMsg As String)
        Dim cProcess As clsProcessM_ReadDraData
        cProcess = CType(sender, clsProcessM_ReadDraData)
        RemoveHandler cProcess.evtEnd, AddressOf End_ReadDraData
        RemoveHandler cProcess.evtGetDataEnd, AddressOf GetDataEnd
        m_sProcessMsg(cProcess.nProcessIndex - 1) = cProcess.sProcessMsg
        m_sProcessName = cProcess.sProcessName
        cProcess = Nothing
        m_nProcessCount_ReadDraData -= 1
        If m_nProcessCount_ReadDraData = 0 Then
            ' Only the last finisher's message decides the outcome.
            Select Case sMsg
                Case "OK"
                    ' On "OK", End_ReadDraData_And_DrawGraph runs on a new thread, so the thread
                    ' that raised this event is not held while it works.
                    Dim thrdEndReadDraData As New Threading.Thread(AddressOf End_ReadDraData_And_DrawGraph)
                    thrdEndReadDraData.Start()
                Case Else
                    ' Any other message, such as ERR17, goes to End_ReadDraData_SetForm.
                    End_ReadDraData_SetForm(sMsg)
            End Select
        End If
    End Sub
#End Region

#Region "イベント"
    '' データ読み込み回数
#End Region

End Class
