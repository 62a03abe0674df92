' Finishes data acquisition from the recorder units and runs the free-run measurement cycle on the
' main form. Each channel's raw samples arrive in GetDataEnd, which writes them to temp files as
' raw Int16 values and as converted values and stores them in m_cMeasDatas.
' End_ReadDraData_And_DrawGraph then writes the header and data, moves them to the output folder
' and redraws the graph. Preset and free-run measurement each start one worker per unit, count a
' shared counter down in their evtEnd handler, and only act once it reaches zero. Form updates
' from worker callbacks go through the *_SetForm methods, which marshal to the form's thread with
' Invoke, and flags such as m_blnProcess_MeasFDT make each action toggle between start and cancel.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Text
Imports MyUtility
Imports DRA7162.modMain
Imports MyDraLibrary

Partial Public Class mdiMain
    Inherits System.Windows.Forms.Form

    '■測定データ取込・グラフ描画（測定データの終了同期時処理）
    Private Sub End_ReadDraData_And_DrawGraph()

        ' sMsg stays "OK" unless the Catch sets "NG"; the Finally passes it on, so the progress
        ' form is closed and the file name display updated on either outcome.
        Dim sMsg As String = "OK"
        ' Header and data are first written under the temp folder and are moved to sPath_ForWrite
        ' only after both have been written, so a partly written file never appears in the output
        ' folder.
        Dim sHedTemp As String = Path.Combine(m_sTempPath, (m_cEnvironPersonal.sFileName & m_cExtns.sHed))
        Dim sDatTemp As String = Path.Combine(m_sTempPath, (m_cEnvironPersonal.sFileName & m_cExtns.sDat))
        Dim sHedDataDir As String = Path.Combine(m_cEnvironPersonal.sPath_ForWrite, (m_cEnvironPersonal.sFileName & m_cExtns.sHed))
        Dim sDatDataDir As String = Path.Combine(m_cEnvironPersonal.sPath_ForWrite, (m_cEnvironPersonal.sFileName & m_cExtns.sDat))
        ' The sample interval in seconds is taken from unit 1's common conditions and is used as
        ' the step of the time axis.
        Dim sngDt As Single = m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.GetSampleClockSec()
        ' These flags record how far the move step got, so the Catch can tell whether a header
        ' already sits in the output folder without its data file.
        Dim blnHedMoved As Boolean = False
        Dim blnDatMoved As Boolean = False

        Try
            '-- 計測経過時間を更新 --'
            ReDim m_sngXGraphTimeSecArray(m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nMeasMemory - 1)
            For i As Integer = 0 To m_sngXGraphTimeSecArray.Length - 1
                m_sngXGraphTimeSecArray(i) = sngDt * i
            Next i
            ' Key 0 of m_cMeasDatas holds the time axis, while channel data is stored under each
            ' channel's nChSeries key (see GetDataEnd_ForSetMeasDatas).
            m_cMeasDatas.SetDataArrayByKey(0, m_sngXGraphTimeSecArray)
            m_cMeasDatas.SetNumOfData(m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nMeasMemory, True)

            '計測・モニタ応答データを文字列に追加
            Dim sHedData As String = String.Empty
            Dim cAssemblyInformation As New clsAssemblyAttribute
            ' The header builder receives the header extension, the exe name and the file version;
            ' the header string is built from m_cSetCond.cDraConds and saved to the temp header
            ' path.
            With New clsDraFileHeader(m_cExtns.sHed, m_sAppExeName, cAssemblyInformation.GetFileVersion)
                cAssemblyInformation = Nothing
                sHedData = .GetHeaderString(sHedTemp, m_cSetCond.cDraConds)
                .SaveHeader(sHedTemp, sHedData)
            End With

            ' The writer is given the temp folder and the Int16 temp extension, the same ones
            ' GetDataEnd_ByInt16 uses to name each channel's raw file.
            Dim clsDraFileData As New clsDraFileData
            With clsDraFileData
                .sTempPath = m_sTempPath
                .sExtnTempInt16 = m_cExtns.sTempInt16
                .sExtnData = m_cExtns.sDat
                ' The progress form's counters are attached only for the duration of SaveData and
                ' detached right after it.
                AddHandler .evtSetCount, AddressOf m_fProgress.SetWriteCount
                AddHandler .evtWriteEnd, AddressOf m_fProgress.SetWriteCountIncrement
                .SaveData(sDatTemp)
                RemoveHandler .evtSetCount, AddressOf m_fProgress.SetWriteCount
                RemoveHandler .evtWriteEnd, AddressOf m_fProgress.SetWriteCountIncrement
            End With
            '-- テンポラリデータ⇒データフォルダに移動 --'

            File.Move(sHedTemp, sHedDataDir)
            blnHedMoved = True
            File.Move(sDatTemp, sDatDataDir)
            blnDatMoved = True
            ' Once both files are moved, the whole temp folder is deleted and recreated empty,
            ' which removes the per-channel temp files written during the read.
            If Directory.Exists(m_sTempPath) Then
                Directory.Delete(m_sTempPath, True)
            End If
            Directory.CreateDirectory(m_sTempPath)

            ' The graph is rebuilt from m_cMeasDatas; m_nMoniOrGraph_ForGraphTY is set to 1 here
            ' for measured data, while Start_PresetReadDraData sets it to 0 for monitor data
            ' before SetGraph_MoniOrGraph_Setting.
            m_fProgress.SetButtonEnabled((Me), False)
            SetGraph_Data_MeasDatas()
            m_nMoniOrGraph_ForGraphTY = 1
            m_cExpTexts.SetExplanatoryText_Graph(m_cDraConds, m_cMeasDatas, m_sFourHypen)
            SetGraph_MoniOrGraph_Setting()

        Catch
            ' On any failure the temporary header/data files are deleted, and a header moved here
            ' without its data file is removed, so no half-written pair is left behind.
            If blnHedMoved AndAlso Not blnDatMoved Then
                If File.Exists(sHedDataDir) Then File.Delete(sHedDataDir)
            End If
            If File.Exists(sDatTemp) Then File.Delete(sDatTemp)
            If File.Exists(sHedTemp) Then File.Delete(sHedTemp)
            sMsg = "NG"
        Finally
            End_ReadDraData_SetForm(sMsg)
        End Try
    End Sub

    '■測定データ取込（測定データの終了同期時処理用SetForm）
    Private Sub End_ReadDraData_SetForm(ByVal sMsg As String)
        ' The caller may be on a worker thread, so the form update is marshalled to the form's
        ' thread through Invoke; on the form's thread the sub is called directly.
        If Me.InvokeRequired Then
            Me.Invoke(New m_SetForm2_Delegate(AddressOf End_ReadDraData_SetForm_Sub), sMsg)
        Else
            End_ReadDraData_SetForm_Sub(sMsg)
        End If
    End Sub

    ' ''' <summary>サブルーチン</summary>
    Private Sub End_ReadDraData_SetForm_Sub(ByVal sMsg As String)
        ' The read-progress handler is detached before the progress form is closed and its
        ' reference cleared.
        RemoveHandler evtGetDataEnd, AddressOf m_fProgress.SetReadCountIncrement
        m_fProgress.Close()
        m_fProgress = Nothing
        ' "OK" shows file name display 0; any other message shows display 1.
        If sMsg = "OK" Then
            DispDataFileName(0)
        Else
            DispDataFileName(1)
        End If
        m_blnProcess_ReadDraData = False
        ' m_nReadDraData_InProcess tells which flow started the read: 1 continues the
        ' measurement-start flow and 2 the preset flow (set in End_PresetReadDraData). It is reset
        ' to 0 afterwards, and other values dispatch nothing.
        Select Case (m_nReadDraData_InProcess)
            Case 1
                '測定開始処理
                End_Meas_SetForm_Sub()
            Case 2
                'プリセット後のデータ取り込みの場合
                End_PresetReadDraData_SetForm_Sub()
        End Select
        m_nReadDraData_InProcess = 0
    End Sub


    ''' <summary>
    ''' The form is disabled while the flags are set; each read process only receives blnCanceled
    ''' and is left to stop by itself.
    ''' </summary>
    Private Sub Cancel_ReadDraData()
        Me.Enabled = False
        For i As Integer = 0 To m_cProcess_ReadDraData.Length - 1
            m_cProcess_ReadDraData(i).blnCanceled = True
        Next i
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Called once per channel when a read process has its raw samples; the sender's 1-based
    ''' nProcessIndex and nCh select the channel's conditions. The samples go to a raw Int16 temp
    ''' file, then a converted temp file, then into m_cMeasDatas, and any exception propagates to
    ''' the caller.
    ''' </summary>
    Private Sub GetDataEnd(ByVal sender As Object, ByVal nCh As Integer, ByRef shortDataArray As Short())
        Dim nProcessIndex As Integer = CType(sender, clsProcessM).nProcessIndex
        Dim cDraChCond As clsDraChCond = m_cDraConds.ItemByKey(nProcessIndex).cDraChConds.ItemByKey(nCh)
        GetDataEnd_ByInt16(cDraChCond.nChSeries, shortDataArray)
        GetDataEnd_BySingle(cDraChCond, shortDataArray)
        GetDataEnd_ForSetMeasDatas(cDraChCond, shortDataArray)
        ' blnCanceled starts False and is read after evtGetDataEnd is raised; if it comes back
        ' True, every read process is told to cancel.
        Dim blnCanceled As Boolean
        RaiseEvent evtGetDataEnd(Me, blnCanceled)
        If blnCanceled Then
            Cancel_ReadDraData()
        End If
    End Sub

    Private Sub GetDataEnd_ByInt16(ByVal nId As Integer, ByRef shortDataArray As Short())
        ' The file name is the channel series number padded to three digits plus the Int16 temp
        ' extension (series 7 gives "007" and the extension); FileMode.Create overwrites a file
        ' left from an earlier read.
        Dim sTempData As String = Path.Combine(m_sTempPath, (nId.ToString("000") & m_cExtns.sTempInt16))      '②
        Dim fsData As FileStream = Nothing
        Dim brData As BinaryWriter = Nothing
        Try
            fsData = New FileStream(sTempData, FileMode.Create, FileAccess.Write)
        Catch ex As Exception
            Throw
        End Try
        Try
            ' The encoding only affects string writes, and only a byte array is written here.
            brData = New BinaryWriter(fsData, Encoding.GetEncoding(0))
        Catch ex As Exception
            fsData.Close()
            fsData = Nothing
            Throw
        End Try
        Try
            'バイナリファイルに書き込み
            Dim bytArray As Byte() = New Byte(shortDataArray.Length * 2 - 1) {}
            System.Buffer.BlockCopy(shortDataArray, 0, bytArray, 0, shortDataArray.Length * 2)
            brData.Write(bytArray)
        Catch ex As Exception
            Throw
        Finally
            '閉じる
            brData.Flush()
            brData.Close()
            fsData.Close()
            brData = Nothing
            fsData = Nothing
        End Try
    End Sub

    Private Sub GetDataEnd_BySingle(ByVal c As clsDraChCond, ByRef shortDataArray As Short())
        ' Named like the Int16 file but with the Single temp extension, so both files of a channel
        ' share the same "000"-padded series prefix.
        Dim sTempData As String = Path.Combine(m_sTempPath, (c.nChSeries.ToString("000") & m_cExtns.sTempSingle))       '②-2
        Dim fsData As FileStream = Nothing
        Dim brData As BinaryWriter = Nothing
        Try
            fsData = New FileStream(sTempData, FileMode.Create, FileAccess.Write)
        Catch ex As Exception
            Throw
        End Try
        Try
            brData = New BinaryWriter(fsData, Encoding.GetEncoding(0))
        Catch ex As Exception
            fsData.Close()
            fsData = Nothing
            Throw
        End Try
        Try
            'バイナリファイルに書き込み
            For j As Integer = 0 To shortDataArray.Length - 1
                brData.Write(c.GetPhysicData(shortDataArray(j)))
            Next j
        Catch ex As Exception
            Throw
        Finally
            '閉じる
            brData.Flush()
            brData.Close()
            fsData.Close()
            brData = Nothing
            fsData = Nothing
        End Try
    End Sub

    Private Sub GetDataEnd_ForSetMeasDatas(ByVal c As clsDraChCond, ByRef shortDataArray As Short())
        Try
            ' The converted array has the same length as the raw one and replaces the channel's
            ' array in m_cMeasDatas under its nChSeries key.
            Dim sngDataArray As Single() = New Single(shortDataArray.Length - 1) {}
            For i As Integer = 0 To shortDataArray.Length - 1
                sngDataArray(i) = c.GetPhysicData(shortDataArray(i))
            Next i
            m_cMeasDatas.SetDataArrayByKey(c.nChSeries, sngDataArray)
            Dim nNumOfData_Max As Integer = 0
            Dim sngValue_Max As Single = 0.0F
            m_cMeasDatas.GetMaxValueByKey(c.nChSeries, nNumOfData_Max, sngValue_Max)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    '■測定データプリセット
    Private Sub PresetReadDraData()
        ' Toggle: when no preset is running, the call starts one; when the flag is already set,
        ' the same action cancels it.
        If Not m_blnProcess_PresetReadDraData Then
            Start_PresetReadDraData()
            ' Start_PresetReadDraData sets the flag only when the user confirms, so declining
            ' leaves the form unchanged.
            If m_blnProcess_PresetReadDraData Then
                'プロセスの中で、どれか一つでも条件を満たさなかったら、プリセットは行わない
                Start_PresetReadDraData_SetForm()
                'ここでは、一旦データ取込終了を契機とした処理はなし
                '最後に、プロセス内で、データ取込の開始処理を行うようにしている
                'FORMに対するプロセス処理は、そちらで実施
            End If
        Else
            Cancel_PresetReadDraData()
        End If
    End Sub

    Private Sub Start_PresetReadDraData()
        ' Any answer other than No continues, which with YesNo buttons means Yes.
        If MessageBox.Show(m_cLocRM.GetString("S034", Global_CI), m_sMeText, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.No Then
            Me.Enabled = False
            Cursor.Current = Cursors.WaitCursor
            Start_Process_SetForm()

            '計測用データを削除
            CreateAnyDatas(m_cMoniDatas)
            m_cMoniDatas.SetViewPoint(0, -1)
            m_nNumOfMoniData = 0
            m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)

            m_nProcessCount_MoniValue = m_cDraCtrls.Count()         ' m_nNumOfDra
            m_dateMoniStartTime = Date.Now
            SetFileName_OnStart()
            DispDataFileName(1)
            SetGraph_Data_MoniDatas()
            m_nMoniOrGraph_ForGraphTY = 0
            SetGraph_MoniOrGraph_Setting()
            '■プリセット処理は、DRA162B以降にのみ有効
            '　DRA101のモデムCTLに対応するトリガーコマンドは、
            '　DRA101Cでも使用するので、DRA101Cでも、DRA101のトリガーコマンドを送る
            Dim sComm(m_cDraCtrls.Count - 1) As String
            ' The trigger command is chosen from unit 1's type. "DRA-162B" puts "TRG" in each
            ' slot, "DRA-101C" fills the array through SetTriggerCommand, and any other type
            ' leaves every slot Nothing.
            Select Case (m_cDraConds.ItemByKey(1).cInfoCond.sType)
                Case "DRA-162B"
                    For i As Integer = 0 To m_cDraConds.Count - 1
                        sComm(i) = "TRG"
                    Next i
                Case "DRA-101C"
                    SetTriggerCommand(sComm)
                Case Else
                    '処理なし
            End Select

            ' The flag, counter and result arrays are set before any process starts, because
            ' End_PresetReadDraData writes m_sProcessMsg and m_nProcess_MeasMemory at
            ' nProcessIndex-1 and counts the counter down to zero.
            m_blnProcess_PresetReadDraData = True
            m_nProcessCount_PresetReadDraData = m_cDraCtrls.Count
            ReDim m_sProcessMsg(m_nProcessCount_PresetReadDraData - 1)
            ReDim m_nProcess_MeasMemory(m_nProcessCount_PresetReadDraData - 1)
            'プロセス処理起動
            ReDim m_cProcess_PresetReadDraData(m_nProcessCount_PresetReadDraData - 1)
            ' Processes are created and started from the last unit down to the first.
            ' nProcessIndex and the collection keys are 1-based, so slot i serves unit i+1 and
            ' receives sComm(i).
            For i As Integer = (m_cProcess_PresetReadDraData.Length - 1) To 0 Step -1
                m_cProcess_PresetReadDraData(i) = New clsProcessM_PresetReadDraData
                With m_cProcess_PresetReadDraData(i)
                    .nProcessIndex = i + 1
                    .cDraCtrl = m_cDraCtrls.ItemByKey(i + 1)
                    .cDraCond = m_cSetCond.cDraConds.ItemByKey(i + 1)
                    AddHandler .evtEnd, AddressOf End_PresetReadDraData
                    .Start(sComm(i))
                End With
            Next i
            Me.Enabled = True
        End If
    End Sub

    '■測定データプリセット（終了同期時処理用SetForm）
    Private Sub Start_PresetReadDraData_SetForm()

        ' The form shows the wait cursor while the menu strip keeps the arrow, and the status
        ' label reports that data is being read.
        SetCursor(Cursors.WaitCursor)
        MenuStrip.Cursor = Cursors.Arrow
        SetStringStatusLabel(m_cLocRM.GetString("S035", Global_CI))    'データ取込中です。
    End Sub

    Private Sub End_PresetReadDraData(ByVal sender As Object, ByVal sMsg As String, ByVal nMeasMemory As Integer)
        ' Handles evtEnd of one preset process: it detaches the handler, stores the message and
        ' memory count at the process's 0-based slot, and counts down. Only the last process to
        ' finish goes further, and its sMsg decides the outcome for all units.
        Dim cProcess As clsProcessM_PresetReadDraData = CType(sender, clsProcessM_PresetReadDraData)
        RemoveHandler cProcess.evtEnd, AddressOf End_PresetReadDraData
        m_sProcessMsg(cProcess.nProcessIndex - 1) = cProcess.sProcessMsg
        m_sProcessName = cProcess.sProcessName
        m_nProcess_MeasMemory(cProcess.nProcessIndex - 1) = nMeasMemory
        'sMsg未設定
        cProcess = Nothing
        m_nProcessCount_PresetReadDraData -= 1
        If m_nProcessCount_PresetReadDraData = 0 Then
            '全てのDRA処理の終了時(sMsg未設定の場合であっても)、データ取込開始と成るのでここに記述
            Select Case sMsg
                Case "OK", "CANCEL"
                    Try
                        'データ取込開始処理
                        If m_nProcess_MeasMemory.Length > 1 Then
                            nMeasMemory = m_nProcess_MeasMemory(0)
                            For i As Integer = 0 To m_nProcess_MeasMemory.Length - 1
                                nMeasMemory = Math.Min(m_nProcess_MeasMemory(i), nMeasMemory)
                            Next i
                        End If
                        ' A positive count becomes the common nMeasMemory and sets
                        ' m_nReadDraData_InProcess to 2, so End_ReadDraData_SetForm_Sub later
                        ' calls End_PresetReadDraData_SetForm_Sub; a count of zero or less ends
                        ' the preset here.
                        If nMeasMemory > 0 Then
                            m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nMeasMemory = nMeasMemory
                            CreateAnyDatas(m_cMeasDatas)
                            '測定データ取込スタート
                            m_nReadDraData_InProcess = 2
                            ReadDraData()
                            'ここでは、一旦データ取込終了を契機とした処理はなし
                            'm_nReadDraData_InProcess = 2のときの、End_ReadDraData_SetFormの中で呼ばれている、
                            'End_PresetReadDraData_SetForm_Subに記述している
                        Else
                            End_PresetReadDraData_SetForm()
                        End If
                    Catch ex As Exception
                        ' On an exception the error message is shown and the form is reset, which
                        ' also clears m_blnProcess_PresetReadDraData.
                        MessageBox.Show(m_cLocRM.GetString("S028", Global_CI), m_sMeText, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End_PresetReadDraData_SetForm()
                    End Try
                Case Else
                    End_PresetReadDraData_SetForm()
            End Select
        End If
    End Sub

    Private Sub End_PresetReadDraData_SetForm()
        ' May be reached from a worker callback, so the reset runs on the form's thread through
        ' Invoke.
        If Me.InvokeRequired Then
            Me.Invoke(New m_SetForm_Delegate(AddressOf End_PresetReadDraData_SetForm_Sub))
        Else
            End_PresetReadDraData_SetForm_Sub()
        End If
    End Sub

    ' ''' <summary>サブルーチン</summary>
    Private Sub End_PresetReadDraData_SetForm_Sub()
        'メッセージボックスの表示(DRA→MAIN)
        If DispMessageBox(m_sProcessName) <> 0 Then
            m_cDraCtrls.CloseIf()
        End If
        End_Process_SetForm()
        SetCursor(Cursors.Default)
        SetStringStatusLabel(String.Empty)
        m_blnProcess_PresetReadDraData = False
    End Sub

    Private Sub Cancel_PresetReadDraData()
        Me.Enabled = False
        SetCursor(Cursors.WaitCursor)
        ' Each preset process only receives blnCanceled; its own evtEnd still arrives and finishes
        ' the countdown.
        For i As Integer = 0 To m_cProcess_PresetReadDraData.Length - 1
            m_cProcess_PresetReadDraData(i).blnCanceled = True
        Next i
        Me.Enabled = True
    End Sub

    Private Sub MeasFDT_Top()
        If m_blnProcess_MeasFDT Then
            '測定中の場合、測定を終了する
            MeasFDT()
            Return
        End If
        ' Sample clocks below 5 ms are refused before anything starts: 4.9 is rejected and 5.0
        ' accepted.
        If m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.sngSampleClockMilliSec < 5.0F Then
            MessageBox.Show(m_cLocRM.GetString("S060", Global_CI), m_sMeText, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        SetStringStatusLabel(m_sCurrentTrg & m_cLocRM.GetString("S026", Global_CI)) '測定準備中です。

        ' Remembers whether monitoring was running when free-run was requested; if it was,
        ' monitoring is stopped and this call returns without starting the measurement.
        m_blnMoni_AtMeasFDT = m_blnProcess_Moni
        If m_blnProcess_Moni Then
            'フリーラン開始時に表示がモニタしていれば、モニタを無効にする
            Moni(False)
            Return
        Else
            'フリーラン終了時には、この後、モニタを開始すべき
            'モニタ終了処理は、CLOSEのあと、再度OPENと設定終了を行っているので、必ず行う
            'データクリアはデータ取込中ではないため、実施しない
        End If
        MeasFDT()

    End Sub

    Private Sub MeasFDT()
        ' Same toggle pattern as PresetReadDraData: start when idle, cancel when
        ' m_blnProcess_MeasFDT is already set.
        If Not m_blnProcess_MeasFDT Then
            Start_MeasFDT()
            If m_blnProcess_MeasFDT Then
                'プロセスの中で、どれか一つでも条件を満たさなかったら、プリセットは行わない
                Start_MeasFDT_SetForm()
                ' Once the measurement has started, FDT monitoring is started from here when it is
                ' not already running, and focus moves to the free-run button.
                If Not m_blnProcess_MoniFDT Then
                    'モニタを行う場合(測定後に行うモニタは、必ず此処から起床する)
                    '起動したあとでモニタ処理を起動すると、同期してしまうことがあり得る為
                    MoniFDT(True)
                    btnFreeRun.Focus()
                End If
            End If
        Else
            Cancel_MeasFDT()
        End If
    End Sub

    Private Sub Start_MeasFDT()
        Me.Enabled = False

        ' データ画面のファイル名表示欄が全クリアになるのを防ぐ
        SetFileName_OnStart()
        DispDataFileName(1)

        '計測条件には、異なる内容が含まれない筈だが、サンプルクロックの値のみ１Ｃｈで代表していたものをコピー
        For Each cDraCond As clsDraCond In m_cDraConds.GetValueList()
            cDraCond.cCommonCond.CopyProperties(m_cDraConds.ItemByKey(1).cCommonCond)
        Next cDraCond

        Cursor.Current = Cursors.WaitCursor
        Start_Process_SetForm()
        MenuStrip.Cursor = Cursors.Arrow

        '計測時、前回の結果を保持しなければならなくなった時
        If Directory.Exists(m_sTempPathFDT) Then Directory.Delete(m_sTempPathFDT, True)
        Directory.CreateDirectory(m_sTempPathFDT)
        '計測・モニタ応答データを文字列に追加
        Dim sHedData As String = String.Empty
        Dim cAssemblyInformation As New clsAssemblyAttribute
        With New clsDraFileHeader(m_cExtns.sHed, m_sAppExeName, cAssemblyInformation.GetFileVersion)
            cAssemblyInformation = Nothing
            sHedData = .GetHeaderString(m_sTempHedFDT, m_cDraConds)
            .SaveHeader(m_sTempHedFDT, sHedData)

        End With

        ' The flag, counter and message array are set before the processes start, because
        ' End_MeasFDT counts m_nProcessCount_MeasFDT down and writes m_sProcessMsg at
        ' nProcessIndex-1.
        m_blnProcess_MeasFDT = True
        m_nProcessCount_MeasFDT = m_cDraCtrls.Count
        ReDim m_sProcessMsg(m_nProcessCount_MeasFDT - 1)
        m_sMsg_EndMeasFDT = String.Empty
        'プロセス処理起動
        ReDim m_cProcess_MeasFDT(m_nProcessCount_MeasFDT - 1)

        ' Started from the last unit down to the first; each process gets the 1-based index, its
        ' unit's control and conditions, the FDT temp folder and the extensions.
        For i As Integer = (m_cProcess_MeasFDT.Length - 1) To 0 Step -1
            m_cProcess_MeasFDT(i) = New clsProcessM_MeasFDT
            With m_cProcess_MeasFDT(i)
                .nProcessIndex = i + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(i + 1)
                .cDraCond = m_cSetCond.cDraConds.ItemByKey(i + 1)
                AddHandler .evtEnd, AddressOf End_MeasFDT
                .sP_Temp = m_sTempPathFDT
                .cExtns = m_cExtns

                .Start()
            End With
        Next i

        'モニタフラグが立っている場合、モニタ処理用Classを起動する
        If m_blnProcess_MoniFDT Then
            m_cProcess_Moni(0).blnMeas = True
        End If

        ' A single data-setting process runs alongside the unit processes and is counted
        ' separately starting at 1; End_MeasFDT waits for both counters to reach zero, and this
        ' process's evtFileCreated goes to FileCreated_MeasFDT.
        m_nProcessCount_SetDraDataFDT_OnMeasFDT = 1
        With New clsProcessM_SetDraDataFDT_OnMeasFDT
            .cDraCtrls = m_cDraCtrls
            .cDraConds = m_cSetCond.cDraConds
            .cEnvironPersonal = m_cEnvironPersonal
            .sAppExeName = m_sAppExeName
            .sTempPathFDT = m_sTempPathFDT
            .sTempHedFDT = m_sTempHedFDT
            .cExtns = m_cExtns
            AddHandler .evtEnd, AddressOf End_MeasFDT
            AddHandler .evtFileCreated, AddressOf FileCreated_MeasFDT
            .Start()
        End With

        Me.Enabled = True
    End Sub

    Private Sub Start_MeasFDT_SetForm()
        ' Index 1 of the free-run texts and image 18 mark the running state;
        ' End_MeasFDT_SetForm_Sub restores index 0 and image 14.
        btnFreeRun.Text = m_sFreeRun(1)
        btnFreeRun.Image = ImageList32.Images(18)
        menuFreeRun.Text = m_sFreeRun_Menu(1)
        menuFreeRun.Image = ImageList16.Images(18)
        SetCursor(Cursors.WaitCursor)
        Dim btn(-1) As Button
        Dim mnu(-1) As ToolStripMenuItem
        ' Only the monitor and free-run buttons and menu items are enabled with an arrow cursor,
        ' while the rest of the form shows the wait cursor.
        btn = New Button() {btnMoni, btnFreeRun}
        mnu = New ToolStripMenuItem() {menuMoni, menuFreeRun}
        SetCursor(btn, Cursors.Arrow)
        SetEnabled(btn, True)
        SetMenuEnabled(mnu, True)
        MenuStrip.Cursor = Cursors.Arrow
        SetStringStatusLabel(m_sCurrentTrg & m_cLocRM.GetString("S040", Global_CI)) '現在測定中です。
    End Sub

    ''' <summary>
    ''' Receives evtEnd from both process kinds. Each unit process stores its message, counts
    ''' m_nProcessCount_MeasFDT down and overwrites m_sMsg_EndMeasFDT, so the last one to end
    ''' decides the result; the data-setting process only counts its own counter down.
    ''' </summary>
    Private Sub End_MeasFDT(ByVal sender As Object, ByVal sMsg As String)

        If TypeOf sender Is clsProcessM_MeasFDT Then
            Dim cProcess As clsProcessM_MeasFDT = CType(sender, clsProcessM_MeasFDT)
            RemoveHandler cProcess.evtEnd, AddressOf End_MeasFDT
            m_sProcessMsg(cProcess.nProcessIndex - 1) = cProcess.sProcessMsg
            m_sProcessName = cProcess.sProcessName
            'sMsg未設定
            cProcess = Nothing
            m_nProcessCount_MeasFDT -= 1
            ' The status label changes once all unit processes are done, even if the data-setting
            ' process is still running.
            If m_nProcessCount_MeasFDT = 0 Then
                SetStringStatusLabel(m_sCurrentTrg & m_cLocRM.GetString("S058", Global_CI)) 'データファイルを作成中です。
            End If
            m_sMsg_EndMeasFDT = sMsg
        ElseIf TypeOf sender Is clsProcessM_SetDraDataFDT_OnMeasFDT Then
            Dim cProcess As clsProcessM_SetDraDataFDT_OnMeasFDT = CType(sender, clsProcessM_SetDraDataFDT_OnMeasFDT)
            RemoveHandler cProcess.evtEnd, AddressOf End_MeasFDT
            m_nProcessCount_SetDraDataFDT_OnMeasFDT -= 1
        End If
        ' When both counters are zero and FDT monitoring is still running,
        ' m_blnEndMeasFDTProcess_AtMoniEnd is set and monitoring is cancelled, and End_MeasFDT_Sub
        ' is not called here; otherwise the stored message finishes the measurement.
        If m_nProcessCount_MeasFDT = 0 AndAlso m_nProcessCount_SetDraDataFDT_OnMeasFDT = 0 Then
            If m_blnProcess_MoniFDT Then
                m_blnEndMeasFDTProcess_AtMoniEnd = True
                Cancel_MoniFDT()
            Else
                End_MeasFDT_Sub(m_sMsg_EndMeasFDT)
            End If
        End If
    End Sub

    Private Sub End_MeasFDT_Sub(ByVal sMsg As String)
        ' "OK", "CANCEL" and "COMMUNICATION_ERROR" all go on to load and graph the data, and any
        ' other value except "ERR16" resets the form as "NG". "ERR16" takes no action in this
        ' method, so the button state and m_blnProcess_MeasFDT are left as they are.
        Select Case sMsg
            Case "ERR16"
            Case "OK", "CANCEL", "COMMUNICATION_ERROR"
                Try
                    CreateAnyDatas(m_cMeasDatas)
                    'ファイル保存以外の計測（非同期：データ取込～）処理を行う
                    'ReadDraDataにより、データを取り込んで、データ⇒テンポラリフォルダに保存
                    '保存終了後、フラグをリセットする形で、End_ReadDraData_SetFormが呼ばれる
                    'GRAPHデータを含む計測（非同期）処理
                    End_MeasFDT_And_DrawGraph()
                Catch ex As Exception
                    MessageBox.Show(m_cLocRM.GetString("S028", Global_CI), m_sMeText, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End_MeasFDT_SetForm("NG")
                End Try
            Case Else
                End_MeasFDT_SetForm("NG")
        End Select
        SetStringStatusLabel(String.Empty)

    End Sub

    Private Sub End_MeasFDT_SetForm(ByVal sMsg As String)
        If Me.InvokeRequired Then
            Me.Invoke(New m_SetForm2_Delegate(AddressOf End_MeasFDT_SetForm_Sub), sMsg)
        Else
            End_MeasFDT_SetForm_Sub(sMsg)
        End If
    End Sub

    ' ''' <summary>サブルーチン</summary>
    Private Sub End_MeasFDT_SetForm_Sub(ByVal sMsg As String)

        ' Restores the idle free-run text and images set in Start_MeasFDT_SetForm.
        btnFreeRun.Text = m_sFreeRun(0)
        btnFreeRun.Image = ImageList32.Images(14)
        menuFreeRun.Text = m_sFreeRun_Menu(0)
        menuFreeRun.Image = ImageList16.Images(14)
        'メッセージボックスの表示(DRA→MAIN)
        If DispMessageBox(m_sProcessName) <> 0 Then
            m_cDraCtrls.CloseIf()
        Else
            m_cDraCtrls.CloseIf()
            m_cDraCtrls.OpenIf()
        End If
        'メッセージボックスの表示(穴検知 DH DRA→MAIN)
        DispMessageBox_DetectHole(m_sProcessName)
        If sMsg = "OK" Then
            DispDataFileName(0)
        Else
            DispDataFileName(1)
        End If
        End_Process_SetForm()
        SetCursor(Cursors.Default)
        SetStringStatusLabel(String.Empty)
        btnFreeRun.Focus()
        ' The flag is cleared last, so the next free-run action starts a new measurement instead
        ' of cancelling.
        m_blnProcess_MeasFDT = False
    End Sub

    Private Sub Cancel_MeasFDT()
        ' The free-run and monitor controls are disabled so the same action cannot toggle again
        ' while the cancel flags are being set.
        Me.Enabled = False
        btnFreeRun.Enabled = False
        menuFreeRun.Enabled = False
        btnMoni.Enabled = False
        menuMoni.Enabled = False
        SetCursor(Cursors.WaitCursor)

        For i As Integer = 0 To m_cProcess_MeasFDT.Length - 1
            m_cProcess_MeasFDT(i).blnCanceled = True
        Next i
        SetStringStatusLabel(m_cLocRM.GetString("S029", Global_CI))
        Me.Enabled = True
    End Sub

    '■GRAPHデータを含む計測（非同期）処理
    '　ReadDraDataにより、データを取り込んで、データ⇒テンポラリフォルダに保存
    '　保存終了後、フラグをリセットする形で、End_ReadDraData_SetFormが呼ばれる
    Private Sub End_MeasFDT_And_DrawGraph()
        Dim sMsg As String = "OK"
        Try
            'テンポラリー内、測定用データ削除
            m_cMeasDatas.Clear()
            If Directory.Exists(m_sTempPathFDT) Then
                Directory.Delete(m_sTempPathFDT, True)
            End If
            Directory.CreateDirectory(m_sTempPathFDT)
            'テンポラリー内をすべて削除
            If Directory.Exists(m_sTempPath) Then Directory.Delete(m_sTempPath, True)
            Directory.CreateDirectory(m_sTempPath)
            SetLastFileName()
            ' The data file path uses the file name current after SetLastFileName. The file is
            ' expanded into Single temp files per channel, which are then loaded into
            ' m_cMeasDatas.
            Dim sDatDir As String = Path.Combine(m_cEnvironPersonal.sPath_ForWrite, (m_cEnvironPersonal.sFileName & m_cExtns.sDat))

            'データファイルの内容をテンポラリフォルダへコピー
            Dim cDraFileData As New clsDraFileData
            With cDraFileData
                .sTempPath = m_sTempPath
                .sExtnTempSingle = m_cExtns.sTempSingle
                .LoadData_ToTempSingleFile(sDatDir, m_cDraConds)
            End With
            'テンポラリのファイルから、計測データ作成
            'テンポラリフォルダに作成されたファイルを読み込んで、計測データを作成する
            Dim clsDataTool As New clsDataTool
            Call clsDataTool.MakeDatas_FromTempSingleFile(m_cMeasDatas, m_cDraConds, m_sTempPath, m_cExtns, True)

            '計測経過時間を更新
            Dim sngDt As Single = m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.GetSampleClockSec()
            ' Here the time axis length comes from the number of points actually loaded, not from
            ' nMeasMemory; 500 points with sngDt 0.005 end at 2.495 s.
            ReDim m_sngXGraphTimeSecArray(m_cMeasDatas.GetNumOfData() - 1)
            For i As Integer = 0 To m_sngXGraphTimeSecArray.Length - 1
                m_sngXGraphTimeSecArray(i) = sngDt * i
            Next i
            m_cMeasDatas.SetDataArrayByKey(0, m_sngXGraphTimeSecArray)

            'グラフ関連
            SetGraph_Data_MeasDatas()
            m_nMoniOrGraph_ForGraphTY = 1
            m_cExpTexts.SetExplanatoryText_Graph(m_cDraConds, m_cMeasDatas, m_sFourHypen)

            SetGraph_MoniOrGraph_Setting()
        Catch
            sMsg = "NG"
        Finally
            ' The result is always passed on, so the free-run controls and flag are reset on
            ' success and on failure.
            End_MeasFDT_SetForm(sMsg)
        End Try
    End Sub

    '■データが書き込まれた時（非同期）の処理
    Private Sub FileCreated_MeasFDT(ByVal sender As Object)
        ' After a data file is written, sFileName is advanced to the next name derived from the
        ' current header path and unit 1's type, so the following file does not reuse it.
        Dim sHedPath As String = Path.Combine(m_cEnvironPersonal.sPath_ForWrite, (m_cEnvironPersonal.sFileName & m_cExtns.sHed))
        Dim cFileInfo As New clsFileInfo(m_sAppExeName, m_cExtns.sHed, m_cDraConds.ItemByKey(1).cInfoCond.sType)
        'データを書き込み後、次の書き込み形式を現在のセットアップの次に設定
        Dim sHedNextPath As String = cFileInfo.GetNextFile_WithoutDirectoryInfoGetFiles(sHedPath)
        m_cEnvironPersonal.sFileName = Path.GetFileNameWithoutExtension(sHedNextPath)
        If Me.InvokeRequired Then
            ' Marshals to the parameterless overload below, which updates the file name display
            ' and the measurement display on the form's thread.
            Me.Invoke(New m_SetForm_Delegate(AddressOf FileCreated_MeasFDT))
        Else
            FileCreated_MeasFDT()
        End If
    End Sub

    ' ''' <summary>サブルーチン</summary>
    Private Sub FileCreated_MeasFDT()
        DispDataFileName(1)
        DispMeasFDT()
    End Sub

    Private Sub MoniFDT(ByVal blnInitializeData As Boolean)
        ' Toggle: starts FDT monitoring when it is not running, otherwise cancels it.
        If Not m_blnProcess_MoniFDT Then
            Start_MoniFDT(blnInitializeData)
            If m_blnProcess_MoniFDT Then
                Start_MoniFDT_SetForm()
            End If
        Else
            Cancel_MoniFDT()
        End If
    End Sub

End Class
