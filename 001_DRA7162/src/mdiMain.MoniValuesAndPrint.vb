' Turns raw monitor buffers reported by measurement processes into points in m_cMoniDatas, and
' keeps the monitor graph, explanatory texts and status bar in step. Process callbacks count down
' the shared m_nProcessCount_MoniValue. Only the callback that brings it to zero runs the update,
' on the UI thread through Invoke or a worker thread, and then resets the counter for the next
' round. Single-sample modes decode packed Int16 channel values with GetPhysicData and append one
' point at index m_nNumOfMoniData, restarting the graph when the count or the X-axis maximum is
' passed. Scroll mode instead replaces the whole block on each call, carrying the last scan over
' in m_bytDataBefore and moving between the Top and Repeat time layouts. Status-label helpers and
' printing of the graphed measurement data complete the partial class.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports System.Threading
Imports System

Partial Public Class mdiMain
	Inherits System.Windows.Forms.Form

    '測定モニタ関連

    Private m_bytProcess_Moni_Data()() As Byte

    Friend Delegate Sub evtGetDataEndEventHandler(ByVal sender As Object, ByRef blnCanceled As Boolean)
    Private Delegate Sub evtWriteDataEventHandler(ByVal sender As Object, ByRef blnCanceled As Boolean)

    ''' <summary>
    ''' These delegate types let worker-thread callbacks run the matching Subs on the form's UI
    ''' thread through Invoke.
    ''' </summary>
    Private Delegate Sub m_SetMoniValueDelegate(ByVal objProcess As Object)
    Private Delegate Sub m_SetMoniValueDelegateFDT()
    Private Delegate Sub m_SetMoniValueDelegateQDT()
    Private Delegate Sub m_DispMeasMemoryDelegate(ByVal nData As Integer)
    Private Delegate Sub m_SetStringStatusLabel_Delegate(ByVal s As String)
    Private Delegate Sub m_SetForm_Delegate()
    Private Delegate Sub m_SetForm2_Delegate(ByVal sMsg As String)

    Private Enum eReadDraData_InProcess As Integer
        nNone = 0
        nMeas = 1
        nPresetReadDraData = 2
        nMeasFDT = 3
    End Enum

    Private Enum eImageNum As Integer
        nSoft = 0
        nConnect = 1
        nIFCond = 2
        nFileCond = 3
        nMeasCond = 4
        nPrint = 5
        nFileConv = 6
        nGraphTY = 7
        nGraphTYCond = 8
        nMoni = 9
        nBal = 10
        nManual = 11
        nDataTrg = 12
        nExtTrg = 13
        nFreeRun = 14
        nCheck = 15
        nCal = 16
        nReadCondForFile = 17
        nMeasStop = 18
        nMoniStop = 19
        nData = 20
    End Enum

    ''' <summary>
    ''' Top lays the time axis forward from the last drawn time. ToRepeat marks the first block that
    ''' passes the X maximum. Repeat pins the block's last scan to the X maximum.
    ''' </summary>
    Public Enum eScrollMoniStatus As Integer
        nScrollMoniTop = 0
        nScrollMoniToRepeat = 1
        nScrollMoniRepeat = 2
    End Enum
#Region "計測モニタをセット"

    ''' <summary>
    ''' Adds one sample per call. The time is the seconds elapsed since m_dateMoniStartTime, and
    ''' each condition's buffer in m_bytProcess_Moni_Data is read from offset 0, two bytes per valid
    ''' channel. Any exception is swallowed, so a bad buffer simply skips the point.
    ''' </summary>
    Friend Sub SetMoniValueQDT()

        Try

            Dim dateNow As DateTime
            dateNow = Date.Now

            Dim sngTimeTemp As Single
            ' The first point of an empty collection is pinned to time 0, so the graph always
            ' starts at the origin.
            If m_cMoniDatas.GetNumOfData = 0 Then
                sngTimeTemp = 0
            Else
                sngTimeTemp = CSng(dateNow.Subtract(m_dateMoniStartTime).TotalSeconds)
            End If
            m_cMoniDatas.SetValueByKey(0, m_nNumOfMoniData, sngTimeTemp)

            Dim nPos As Integer = 0

            For i As Integer = 1 To m_cDraConds.Count

                Dim cDraCond As MyDraLibrary.clsDraCond
                cDraCond = m_cDraConds.ItemByKey(i)

                Dim nData As Short
                nPos = 0
                For Each cDraChCond As MyDraLibrary.clsDraChCond In cDraCond.cDraValidChConds.GetValueList

                    ' Values are packed in valid-channel order; for example, the third valid
                    ' channel is read from bytes 4–5 in the machine's byte order.
                    nData = BitConverter.ToInt16(m_bytProcess_Moni_Data(i - 1), nPos)
                    m_cMoniDatas.SetValueByKey(cDraChCond.nCh, m_nNumOfMoniData, cDraChCond.GetPhysicData(nData))
                    nPos += 2

                Next

            Next

            ' The count is raised to include the new point before the write index moves on.
            m_cMoniDatas.SetNumOfData(m_nNumOfMoniData + 1, True)
            m_nNumOfMoniData += 1

            '説明テキストをセットする
            m_cExpTexts.SetExplanatoryText_Moni(m_cDraConds, m_cMoniDatas, m_sFourHypen)

            'グラフ関連
            SetGraph_Moni_SetLineData()

            'スクロール関連
            If m_nNumOfMoniData > m_nNumOfMoniData_Max Then
                'nNumOfMoniData_Max以上になったらグラフをリセットする
                m_nNumOfMoniData = 0
                ' Hitting the count limit clears the points and restarts m_dateMoniStartTime. Passing
                ' the X maximum, below, also restarts the clock.
                m_dateMoniStartTime = Date.Now
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                SetGraph_Moni_Setting()

            ElseIf sngTimeTemp > m_cXAxisMoniCondInGraphTY.sngScaleMax Then
                'ＸＭａｘ以上になったらグラフをリセットする
                m_dateMoniStartTime = Date.Now
                ' The test uses the time of the point just stored. For example, with an X maximum
                ' of 10 a point at 10.2 s is discarded along with the rest.
                m_nNumOfMoniData = 0
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                SetGraph_Moni_Setting()

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each process stores its buffer in slot nProcessIndex - 1, then decrements the shared counter
    ''' atomically. Only the call that reaches zero goes on. For example, with three controllers the
    ''' first two calls exit and the third draws the point from all three buffers.
    ''' </summary>
    Private Sub SetMoniValue(ByVal sender As Object, ByRef bytData As Byte())
        Dim cProcess As clsProcessM = CType(sender, clsProcessM)
        cProcess.nFlagMoni = 1

        m_bytProcess_Moni_Data(cProcess.nProcessIndex - 1) = bytData

        If Interlocked.Decrement(m_nProcessCount_MoniValue) <> 0 Then
            Exit Sub
        End If

        ' Invoke is synchronous, so the counter reset and flag clearing below run only after the
        ' UI update has finished.
        If Me.InvokeRequired Then
            Dim cDelegate As New m_SetMoniValueDelegateFDT(AddressOf SetMoniValueFDT_1)
            Me.Invoke(cDelegate)
        Else
            SetMoniValueFDT_1()
        End If

        m_nProcessCount_MoniValue = m_cDraCtrls.Count

        For ncntPM_FDT As Integer = 0 To m_cProcess_MoniFDT.Length - 1
            m_cProcess_MoniFDT(ncntPM_FDT).nFlagMoni = 0
        Next


    End Sub

    ''' <summary>
    ''' Works like SetMoniValueQDT, but each buffer holds several scans and only the last scan is
    ''' used for the single plotted point.
    ''' </summary>
    Private Sub SetMoniValueFDT_1()

        Try

            Dim dateNow As DateTime
            dateNow = Date.Now

            Dim sngTimeTemp As Single
            If m_cMoniDatas.GetNumOfData = 0 Then
                sngTimeTemp = 0
            Else
                sngTimeTemp = CSng(dateNow.Subtract(m_dateMoniStartTime).TotalSeconds)
            End If
            m_cMoniDatas.SetValueByKey(0, m_nNumOfMoniData, sngTimeTemp)

            Dim nPos As Integer = 0

            For i As Integer = 1 To m_cDraConds.Count

                Dim cDraCond As MyDraLibrary.clsDraCond
                cDraCond = m_cDraConds.ItemByKey(i)
                ' The offset of the last scan is the buffer length minus the bytes per scan; for
                ' example, a 400-byte buffer with 8 bytes per scan starts reading at 392.
                nPos = m_bytProcess_Moni_Data(i - 1).Length - m_nProcess_MoniFDT_ByteSize_NumOfCh(i - 1)

                Dim nData As Short
                For Each cDraChCond As MyDraLibrary.clsDraChCond In cDraCond.cDraValidChConds.GetValueList

                    nData = BitConverter.ToInt16(m_bytProcess_Moni_Data(i - 1), nPos)
                    m_cMoniDatas.SetValueByKey(cDraChCond.nCh, m_nNumOfMoniData, cDraChCond.GetPhysicData(nData))
                    nPos += 2

                Next

            Next

            m_cMoniDatas.SetNumOfData(m_nNumOfMoniData + 1, True)
            m_nNumOfMoniData += 1

            '説明テキストをセットする
            m_cExpTexts.SetExplanatoryText_Moni(m_cDraConds, m_cMoniDatas, m_sFourHypen)

            'グラフ関連
            SetGraph_Moni_SetLineData()

            'スクロール関連
            If m_nNumOfMoniData > m_nNumOfMoniData_Max Then
                'nNumOfMoniData_Max以上になったらグラフをリセットする
                m_nNumOfMoniData = 0
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                SetGraph_Moni_Setting()
            End If

            'スクロール関連
            If m_nNumOfMoniData > m_nNumOfMoniData_Max Then
                'nNumOfMoniData_Max以上になったらグラフをリセットする
                m_nNumOfMoniData = 0
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                SetGraph_Moni_Setting()

            ElseIf sngTimeTemp > m_cXAxisMoniCondInGraphTY.sngScaleMax Then
                'ＸＭａｘ以上になったらグラフをリセットする
                m_dateMoniStartTime = Date.Now
                ' On this path only the time-based reset restarts m_dateMoniStartTime; after a
                ' count-based reset the clock keeps running.
                m_nNumOfMoniData = 0
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                SetGraph_Moni_Setting()

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Block-mode callback with the same countdown. Only the buffer from the last caller is kept,
    ''' and it is parked in fields because a thread start cannot take these parameters. The counter
    ''' is reset before the worker thread starts.
    ''' </summary>
    Private Sub SetMoniValue(ByVal sender As Object, ByVal nNumOfScan As Integer, ByRef bytData As Byte())
        Dim cProcess As clsProcessM = CType(sender, clsProcessM)
        cProcess.nFlagMoni = 1

        If Interlocked.Decrement(m_nProcessCount_MoniValue) <> 0 Then
            Exit Sub
        End If

        m_nProcessCount_MoniValue = m_cDraCtrls.Count
        m_nNumOfScan_SetMoniValueFDT_N_ScrollMoni = nNumOfScan
        m_bytData_SetMoniValueFDT_N_ScrollMoni = bytData
        Dim cThread_SetMoniValueFDT_N_ScrollMoni As New System.Threading.Thread(AddressOf SetMoniValueFDT_N_ScrollMoni)
        cThread_SetMoniValueFDT_N_ScrollMoni.Start()

    End Sub

    ''' <summary>
    ''' Appends nNumOfScan scans to the end of the collection. The buffer is scan-major: a value
    ''' sits at channelIndex * 2 + scan * bytesPerScan. For example, with 6 bytes per scan, channel
    ''' 1 of scan 2 is at 2 + 12 = 14.
    ''' </summary>
    Private Sub SetMoniValueFDT_N(ByVal nNumOfScan As Integer, ByRef bytData As Byte())

        Try

            Dim cDraCond As MyDraLibrary.clsDraCond
            Dim sngTime As Single
            sngTime = m_cDraConds.ItemByKey(1).cCommonCond.GetSampleClockSec

            Dim sngData(nNumOfScan - 1) As Single
            Dim sngData_Time(0) As Single

            If m_cMoniDatas.GetNumOfData = 0 Then
                m_sngMoniTime_NextTop = 0
            End If

            ' The collection is grown to the new total first, because the copies below write at
            ' offset m_nNumOfMoniData.
            m_cMoniDatas.SetNumOfData(m_nNumOfMoniData + nNumOfScan, True)

            Dim nncntData As Integer = 0
            Dim nPos As Integer = 0

            For i As Integer = 1 To m_cDraConds.Count

                cDraCond = m_cDraConds.ItemByKey(i)

                Dim nData As Short
                For Each cDraChCond As MyDraLibrary.clsDraChCond In cDraCond.cDraValidChConds.GetValueList

                    ' nncntData keeps counting across conditions, so each channel's start offset
                    ' follows every valid channel read before it.
                    nPos = nncntData * 2

                    For ncntScan As Integer = 0 To nNumOfScan - 1

                        nData = BitConverter.ToInt16(bytData, nPos)
                        sngData(ncntScan) = cDraChCond.GetPhysicData(nData)
                        nPos += m_nProcess_MoniFDT_ByteSize_NumOfCh(i - 1)

                    Next
                    m_cMoniDatas.GetDataArrayByKey(cDraChCond.nCh, sngData_Time)
                    Array.Copy(sngData, 0, sngData_Time, m_nNumOfMoniData, nNumOfScan)

                    nncntData += 1
                Next

                ' The time row is rebuilt for each condition with the same values, because
                ' m_sngMoniTime_NextTop only advances after the loop. For example, with NextTop
                ' 1.5, a 0.01 s clock and 4 scans it holds 1.5, 1.51, 1.52 and 1.53, and NextTop
                ' then becomes 1.54.
                sngData(0) = m_sngMoniTime_NextTop
                For ncntScan As Integer = 1 To nNumOfScan - 1
                    sngData(ncntScan) = sngData(ncntScan - 1) + sngTime
                Next
                m_cMoniDatas.GetDataArrayByKey(0, sngData_Time)
                Array.Copy(sngData, 0, sngData_Time, m_nNumOfMoniData, nNumOfScan)
            Next

            m_cMoniDatas.SetBoolean_MaxMin(False)

            m_sngMoniTime_NextTop += nNumOfScan * sngTime
            m_nNumOfMoniData += nNumOfScan

            '説明テキストをセットする
            m_cExpTexts.SetExplanatoryText_Moni(m_cDraConds, m_cMoniDatas, m_sFourHypen)

            'グラフ関連
            SetGraph_Moni_SetLineDataMass()

            'スクロール関連
            If m_nNumOfMoniData > m_nNumOfMoniData_Max Then
                'nNumOfMoniData_Max以上になったらグラフをリセットする
                m_nNumOfMoniData = 0
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                SetGraph_Moni_Setting()

            ElseIf m_sngMoniTime_NextTop > m_cXAxisMoniCondInGraphTY.sngScaleMax Then
                'ＸＭａｘ以上になったらグラフをリセットする
                m_nNumOfMoniData = 0
                ' m_sngMoniTime_NextTop is not cleared here; the check at the top of the next call
                ' zeroes it once the collection reports no data.
                m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
                SetGraph_Moni_Setting()
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Entry point of the worker thread. Invoke blocks it until the UI thread has finished the
    ''' block.
    ''' </summary>
    Private Sub SetMoniValueFDT_N_ScrollMoni()

        If Me.InvokeRequired Then
            Dim cThread As New m_SetMoniValueDelegateFDT(AddressOf SetMoniValueFDT_N_ScrollMoni_Sub)
            Me.Invoke(cThread)
        Else
            SetMoniValueFDT_N_ScrollMoni_Sub()
        End If

    End Sub

    ''' <summary>
    ''' Scroll mode replaces every channel array with the current block rather than appending to it.
    ''' After the first block, the previous block's last scan is prepended and nNumOfScan grows by
    ''' one, so the new line joins the old one. For example, 10 new scans become 11 points, and the
    ''' first point starts at the last stored time.
    ''' </summary>
    Private Sub SetMoniValueFDT_N_ScrollMoni_Sub()

        Dim nNumOfScan As Integer = m_nNumOfScan_SetMoniValueFDT_N_ScrollMoni
        ' The parked fields are copied into locals at once, before any later callback can
        ' overwrite them.
        Dim bytData As Byte() = m_bytData_SetMoniValueFDT_N_ScrollMoni

        Try

            Dim cDraCond As MyDraLibrary.clsDraCond
            Dim sngTime As Single
            sngTime = m_cDraConds.ItemByKey(1).cCommonCond.GetSampleClockSec

            Dim bytDataReal(0) As Byte
            Dim sngDataRead() As Single
            Dim nData As Short
            Dim sngNextTop As Single

            If m_cMoniDatas.GetNumOfData = 0 Then
                ReDim bytDataReal(bytData.Length - 1)
                Array.Copy(bytData, 0, bytDataReal, 0, bytData.Length)
                m_nScrollMoniStatus = 0
                sngNextTop = 0
                SetGraph_Moni_SetLineData_ScrollMoniReset()

            Else
                nNumOfScan += 1
                ReDim bytDataReal(bytData.Length + m_bytDataBefore.Length - 1)
                Array.Copy(m_bytDataBefore, 0, bytDataReal, 0, m_bytDataBefore.Length)
                Array.Copy(bytData, 0, bytDataReal, m_bytDataBefore.Length, bytData.Length)
                m_cMoniDatas.GetLastValueByKey(0, sngNextTop)

            End If
            ReDim sngDataRead(nNumOfScan - 1)

            Dim nncntData As Integer = 0
            Dim nPos As Integer = 0

            For i As Integer = 1 To m_cDraConds.Count

                cDraCond = m_cDraConds.ItemByKey(i)

                For Each cDraChCond As MyDraLibrary.clsDraChCond In cDraCond.cDraValidChConds.GetValueList

                    nPos = nncntData * 2

                    For ncntScan As Integer = 0 To nNumOfScan - 1

                        nData = BitConverter.ToInt16(bytDataReal, nPos)
                        sngDataRead(ncntScan) = cDraChCond.GetPhysicData(nData)
                        nPos += m_nProcess_MoniFDT_ByteSize_NumOfCh(i - 1)

                    Next
                    m_cMoniDatas.SetDataArrayByKey(cDraChCond.nCh, sngDataRead.Clone)

                    nncntData += 1
                Next

                '次回用残りデータ
                ReDim m_bytDataBefore(m_nProcess_MoniFDT_ByteSize_NumOfCh(i - 1) - 1)
                ' The last scan is the final bytesPerScan bytes. For example, with 6 bytes per
                ' scan and a 66-byte buffer, bytes 60–65 are kept. The copy sits inside the
                ' condition loop, so the last condition's size decides what is kept.
                Array.Copy(bytDataReal, bytDataReal.Length - m_bytDataBefore.Length, m_bytDataBefore, 0, m_bytDataBefore.Length)

            Next

            m_cMoniDatas.SetBoolean_MaxMin(False)
            ' In this mode the count equals the block length instead of a running total.
            m_nNumOfMoniData = nNumOfScan
            m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
            m_cMoniDatas.SetDatasMaxMinDefault()

            'スクロール関連
            Select Case SetGraph_Moni_SetLineDataScrollMoni_CheckScale()
                ' When the scale check returns 1, the block is dropped, the layout goes back to
                ' Top and the graph is reset. Exit Sub still runs the Finally that clears the
                ' flags.
                Case 1
                    m_nScrollMoniStatus = 0
                    m_cMoniDatas.SetNumOfData(0, False)
                    SetGraph_Moni_SetLineData_ScrollMoniReset()
                    Exit Sub
            End Select

            Select Case m_nScrollMoniStatus

                Case eScrollMoniStatus.nScrollMoniTop
                    ' The layout switches to Repeat once the block would end past the X maximum.
                    ' For example, with NextTop 9.5, a 0.01 s clock and 60 scans the end is 10.1 >
                    ' 10.
                    If sngTime * nNumOfScan + sngNextTop > m_cXAxisMoniCondInGraphTY.sngScaleMax Then
                        m_nScrollMoniStatus = eScrollMoniStatus.nScrollMoniRepeat
                        SetMoniValueFDT_N_ScrollMoniRepeat(nNumOfScan, eScrollMoniStatus.nScrollMoniToRepeat)
                    Else
                        SetMoniValueFDT_N_ScrollMoniTop(nNumOfScan, sngNextTop)
                    End If

                Case eScrollMoniStatus.nScrollMoniRepeat
                    If m_cMoniDatas.GetNumOfData = 0 Then
                        SetMoniValueFDT_N_ScrollMoniTop(nNumOfScan, sngNextTop)
                        m_nScrollMoniStatus = eScrollMoniStatus.nScrollMoniTop
                    Else
                        SetMoniValueFDT_N_ScrollMoniRepeat(nNumOfScan, m_nScrollMoniStatus)
                    End If

            End Select

            ' A graph-condition change made during monitoring is applied after this block is
            ' drawn. It forces Top and a full graph re-setup for the next block.
            If m_blnChangeGraphCond_OnMoni Then
                m_blnChangeGraphCond_OnMoni = False
                m_nScrollMoniStatus = eScrollMoniStatus.nScrollMoniTop
                m_cMoniDatas.SetNumOfData(0, False)
                SetGraph_Moni_SetLineData_ScrollMoniReset()
                SetGraph_MoniOrGraph_Setting()
            End If

        Catch ex As Exception

        Finally

            ' The flags are cleared for every FDT process even after an exception or an early
            ' exit.
            For ncntPM_FDT As Integer = 0 To m_cProcess_MoniFDT.Length - 1
                m_cProcess_MoniFDT(ncntPM_FDT).nFlagMoni = 0
            Next

        End Try

    End Sub

    ''' <summary>
    ''' The time row ascends from sngStartTime at the sample clock; for example, start 2.0, clock
    ''' 0.5 and 3 scans give 2.0, 2.5 and 3.0.
    ''' </summary>
    Private Sub SetMoniValueFDT_N_ScrollMoniTop(ByVal nNumOfScan As Integer, ByVal sngStartTime As Single)

        Dim sngTime As Single
        sngTime = m_cDraConds.ItemByKey(1).cCommonCond.GetSampleClockSec

        Dim sngData(nNumOfScan - 1) As Single
        sngData(0) = sngStartTime
        If nNumOfScan > 1 Then
            For ncntScan As Integer = 1 To nNumOfScan - 1
                sngData(ncntScan) = sngData(ncntScan - 1) + sngTime
            Next
        End If

        m_cMoniDatas.SetDataArrayByKey(0, sngData.Clone)

        '説明テキストをセットする
        m_cExpTexts.SetExplanatoryText_Moni(m_cDraConds, m_cMoniDatas, m_sFourHypen)

        SetGraph_Moni_SetLineData_ScrollMoniTop()

    End Sub

    ''' <summary>
    ''' The time row is anchored so that the last scan sits on the X maximum and counts back. For
    ''' example, X maximum 10, clock 0.5 and 3 scans give 9.0, 9.5 and 10.0. nStatus chooses between
    ''' the transition drawing and the steady drawing.
    ''' </summary>
    Private Sub SetMoniValueFDT_N_ScrollMoniRepeat(ByVal nNumOfScan As Integer, ByVal nStatus As Integer)

        Dim sngTime As Single
        sngTime = m_cDraConds.ItemByKey(1).cCommonCond.GetSampleClockSec

        Dim sngData(nNumOfScan - 1) As Single
        sngData(nNumOfScan - 1) = m_cXAxisMoniCondInGraphTY.sngScaleMax
        If nNumOfScan > 1 Then
            For ncntScan As Integer = nNumOfScan - 2 To 0 Step -1
                sngData(ncntScan) = sngData(ncntScan + 1) - sngTime
            Next
        End If
        m_cMoniDatas.SetDataArrayByKey(0, sngData.Clone)

        '説明テキストをセットする
        m_cExpTexts.SetExplanatoryText_Moni(m_cDraConds, m_cMoniDatas, m_sFourHypen) 'スクロール中のデータで説明テキストを作成する

        'グラフＬｉｎｅにセットする
        Select Case nStatus
            Case eScrollMoniStatus.nScrollMoniToRepeat
                SetGraph_Moni_SetLineData_ScrollMoniToRepeat()
            Case eScrollMoniStatus.nScrollMoniRepeat
                SetGraph_Moni_SetLineData_ScrollMoniRepeat()
        End Select

    End Sub

    ''' <summary>
    ''' This overload has the event-handler shape, so process events such as the print status event
    ''' can feed the status bar.
    ''' </summary>
    Private Sub SetStringStatusLabel(ByVal sender As Object, ByVal s As String)
        SetStringStatusLabel(s)
    End Sub

    Private Sub SetStringStatusLabel(ByVal s As String)

        If Me.InvokeRequired Then
            Dim cThread As New m_SetStringStatusLabel_Delegate(AddressOf SetStringStatusLabel_Sub)
            Me.Invoke(cThread, New Object() {s})
        Else
            SetStringStatusLabel_Sub(s)
        End If

    End Sub

    Private Sub SetStringStatusLabel_Sub(ByVal s As String)

        Me.ToolStripStatusLabel.Text = s
        ' Refresh repaints the strip at once, so the text shows even while the UI thread stays
        ' busy.
        Me.StatusStrip.Refresh()

    End Sub

#End Region

    ''' <summary>
    ''' Only the process with index 1 updates the remaining-time text. The others clear their flag
    ''' and return, and nFlagMoni is 1 only while the update runs.
    ''' </summary>
    Private Sub DispMeasMemory(ByVal sender As Object, ByVal nData As Integer)
        Dim cProcess As clsProcessM = CType(sender, clsProcessM)
        cProcess.nFlagMoni = 1
        If cProcess.nProcessIndex <> 1 Then
            cProcess.nFlagMoni = 0
            Return
        End If

        If Me.InvokeRequired Then
            Dim cThread As New m_DispMeasMemoryDelegate(AddressOf DispMeasMemory)
            Me.Invoke(cThread, New Object() {nData})
        Else
            DispMeasMemory(nData)
        End If

        cProcess.nFlagMoni = 0

    End Sub

    ''' <summary>
    ''' With trigger type 0 the remaining seconds from GetRestTime_Sec(nData) are always shown to
    ''' one decimal. Other trigger types show the S036 text when nData is 0. The trigger type is
    ''' read from m_cSetCond, while the remaining time is read from m_cDraConds.
    ''' </summary>
    Private Sub DispMeasMemory(ByVal nData As Integer)

        Dim s As String = String.Empty

        If m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType = 0 Then
            s = m_sCurrentTrg & m_cLocRM.GetString("S037", Global_CI) & " " & m_cDraConds.ItemByKey(1).cCommonCond.GetRestTime_Sec(nData).ToString("0.0") & " (" & m_cLocRM.GetString("S038", Global_CI) & ")"
        ElseIf nData = 0 Then
            s = m_sCurrentTrg & m_cLocRM.GetString("S036", Global_CI)
        Else
            s = m_sCurrentTrg & m_cLocRM.GetString("S037", Global_CI) & " " & m_cDraConds.ItemByKey(1).cCommonCond.GetRestTime_Sec(nData).ToString("0.0") & " (" & m_cLocRM.GetString("S038", Global_CI) & ")"
        End If

        Me.SetStringStatusLabel(s)

    End Sub

    Private Sub Meas_Stop(ByVal sender As Object)

        Dim c As clsProcessM_Meas = CType(sender, clsProcessM_Meas)
        If c.nProcessIndex <> 1 Then
            Exit Sub
        End If

        ' Invoke is called without an InvokeRequired check. It sets the S039 text and then runs
        ' Start_Process_SetForm on the UI thread, in that order.
        Me.Invoke(New m_SetStringStatusLabel_Delegate(AddressOf SetStringStatusLabel_Sub), m_cLocRM.GetString("S039", Global_CI))
        Me.Invoke(New m_SetForm_Delegate(AddressOf Start_Process_SetForm))

    End Sub

    Private Sub DispMeasFDT()
        Dim sFDT As String = String.Empty
        For Each cDra162BCtrl As MyDraLibrary.clsDra162BCtrl In m_cDraCtrls.GetValueList
            ' The first controller whose FDT check reports a detected hole adds the bracketed S059
            ' note, and the search stops there.
            If cDra162BCtrl.cCheckFDT.blnDetectHole Then
                sFDT = "(" & m_cLocRM.GetString("S059", Global_CI) & ")"
                Exit For
            End If
        Next
        Me.SetStringStatusLabel(m_sCurrentTrg & m_cLocRM.GetString("S040", Global_CI) & sFDT)
    End Sub

#Region "印刷"
    Private Sub PrintTestData(ByVal nPrintType As Integer) 'nPrintType - 0: データグラフのデータ印刷、1: 外部モジュールのデータ印刷

        ' Printing needs an active graph window that is showing real measurement data
        ' (m_nMoniOrGraph_ForGraphTY not 0); otherwise an error box is shown and nothing is
        ' printed.
        If GetActiveMdiChild(m_sMark_GraphTY) Is Nothing Then
            MessageBox.Show(m_cLocRM.GetString("S048", Global_CI), m_sMeText, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        '印刷
        Dim cGraphTY As frmGraphTY = CType(GetActiveMdiChild(m_sMark_GraphTY), frmGraphTY)

        'グラフＴＹが実データのグラフ中でない場合
        If m_nMoniOrGraph_ForGraphTY = 0 Then
            MessageBox.Show(m_cLocRM.GetString("S049", Global_CI), m_sMeText, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        '名称, 単位をm_cSetCond.cDraCondsから Get するものに変更したための処理.
        For Each cAxisCond As clsAxisCond In cGraphTY.cGraphTYCond.cYAxisConds.GetValueList
            ' Axis names and units are refreshed from m_cSetCond by channel series, so the
            ' printout matches the current settings.
            cAxisCond.sName = m_cSetCond.cDraConds.GetName_FromSeries(cAxisCond.nCh)
            cAxisCond.sUnit = m_cSetCond.cDraConds.GetUnit_FromSeries(cAxisCond.nCh)
        Next

        'プリントに必要な情報をまとめる
        Dim cDataInfo As New clsDataInfo
        ' The key is the write folder combined with the personal file name.
        cDataInfo.sKey = System.IO.Path.Combine(m_cEnvironPersonal.sPath_ForWrite, m_cEnvironPersonal.sFileName)
        cDataInfo.cDatas = m_cMeasDatas   ' MemorizedData or m_cMoniDatas 計測パラメータ(各種時, グラフの X, Y軸 min, max など) は Dra 用の物を使用する.
        cDataInfo.cDraConds = m_cSetCond.cDraConds
        cDataInfo.cExpTexts = m_cExpTexts

        Dim cProcess As New clsProcess_Print
        cProcess.cDataInfo = cDataInfo                      'データ情報
        cProcess.cGraphTYCond = cGraphTY.cGraphTYCond       'グラフＴＹ設定情報
        cProcess.fOwner = Me    'Owner Form 情報

        ' The print process reports its progress through this handler, so the status bar follows
        ' the print.
        AddHandler cProcess.evtSetStringStatusLabel, AddressOf SetStringStatusLabel

        cProcess.PrintTestData(nPrintType)  'データグラフのデータ印刷

        cDataInfo = Nothing

    End Sub
#End Region

    Private Sub MenuStrip_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles MenuStrip.HelpRequested

    End Sub

End Class
