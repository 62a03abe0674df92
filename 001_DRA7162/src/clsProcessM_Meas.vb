' Runs one measurement on the connected device on a BackgroundWorker. Start checks the connection
' and launches the worker. BGW_DoWork clears limits and alarms, sends the trigger command, then
' polls end-of-measurement until the reported memory count reaches the configured count or the
' device is halted. EOC replies arrive through evtRetInt32_EOC, which updates m_nMeasMemory and
' raises evtMeasMemory. BGW_RunWorkerCompleted maps the result string, drops the connection on
' unexpected errors and raises evtEnd with the result and the last memory count.
Imports MyDraLibrary

Public Class clsProcessM_Meas
    Inherits clsProcessM

    Private m_sCommand As String
    Private m_nMeasMemory As Integer

    ''' <summary>
    ''' Shared by all instances, so an error-16 state seen by one measurement is visible to any
    ''' other; it is passed to TRGCommand and checked on each loop pass.
    ''' </summary>
    Private Shared m_blnErr16 As Boolean = False

    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_Meas.001")     '測定
        m_nMeasMemory = 0
        m_blnCanceled = False
    End Sub

    Friend Event evtEnd(sender As Object, sMsg As String, nMeasMemory As Integer)
    Friend Event evtMeasMemory(sender As Object, nData As Integer)
    Friend Event evtMeasStop(sender As Object)

    ''' <summary>
    ''' 処理開始
    ''' </summary>
    ''' <remarks></remarks>
    Friend Overloads Sub Start(sTrgCommand As String)
        m_sCommand = sTrgCommand

        ' Any failure before the worker starts, including the not-connected check, is reported at
        ' once through evtEnd with "NG" and the current memory count.
        Try
            '接続がされていない場合はエラーとする
            If m_cDraCtrl.blnConnect = False Then Throw New Exception("NOT_CONNECT_ERROR")

            m_BGW = New System.ComponentModel.BackgroundWorker
            m_BGW.RunWorkerAsync()
        Catch ex As Exception
            m_sProcessMsg = SetText_Error(ex.Message)
            m_BGW = Nothing
            RaiseEvent evtEnd(Me, "NG", m_nMeasMemory)
        End Try
    End Sub

    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        Try
            '測定スタート

            '上下限値のクリア
            m_cDraCtrl.SetDraUpperLower(m_cDraCond.cDraChConds)
            m_cDraCond.cDraChConds.SetAlarmCancel(0)

            'STARTコマンド送信
            m_cDraCtrl.TRGCommand(m_sCommand, m_cDraCond.cDraChConds.nOnOffArray, m_blnErr16)
            ' Exit checks run in order, error 16 first and then cancel, and both send HLT to halt
            ' the device. m_nMeasMemory changes only in the EOC handler, so the completion test
            ' sees whatever that event last reported.
            Do
                If m_blnErr16 Then
                    '測定スタート例外
                    m_cDraCtrl.HLTCommand()
                    Exit Do
                End If

                'キャンセルボタン判定
                If m_blnCanceled Then
                    m_cDraCtrl.HLTCommand()
                    Exit Do
                End If

                ' When m_nFlagMoni is 1, no command is sent and the loop only sleeps, waiting for
                ' a cancel or error 16.
                Select Case m_nFlagMoni
                    Case 0
                        'EOC(後)測定終了チェック
                        m_cDraCtrl.EOCCommand_WithEvent()
                        If m_nMeasMemory = m_cDraCond.cCommonCond.nMemory Then
                            '測定終了
                            Exit Do
                        End If
                    Case 1
                End Select

                '0.02sec待機
                System.Threading.Thread.Sleep(20)

            Loop
            ' Raised on every loop exit, before the result is decided, so listeners learn that the
            ' device stopped even on cancel or error.
            RaiseEvent evtMeasStop(Me)

            'TTMコマンドにて測定時間取得
            m_cDraCond.cCommonCond.dateDT = m_cDraCtrl.GetTTM()

            ' Cancel is checked before error 16, so when both are set the result is "CANCEL".
            If m_blnCanceled Then Throw New Exception("CANCEL")

            If m_blnErr16 Then Throw New Exception("ERR16")

            e.Result = "OK"
        Catch ex As Exception
            e.Result = ex.Message
        End Try
    End Sub

    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_BGW.RunWorkerCompleted
        ' OK, CANCEL and ERR16 are normal endings. Any other string is an exception message, which
        ' closes the interface and marks the device disconnected.
        Select Case e.Result.ToString()
            Case "OK", "CANCEL", "ERR16"
            Case Else
                m_sProcessMsg = SetText_Error(e.Result.ToString())
                m_cDraCtrl.CloseIf()
                m_cDraCtrl.blnConnect = False
        End Select

        m_BGW.Dispose()
        m_BGW = Nothing
        RaiseEvent evtEnd(Me, e.Result.ToString(), m_nMeasMemory)
    End Sub

    ''' <summary>
    ''' Takes the smallest EOC value over the enabled channels. nEOC is indexed by position among
    ''' channels with nOnOff = 1, not by channel number. Example: on/off 1,0,1 with nEOC {500, 480}
    ''' gives 480. With no enabled channel the result stays Integer.MaxValue.
    ''' </summary>
    Private Sub SetMeasMemory(ByRef nEOC() As Integer)
        Dim n As Integer = 0

        '測定メモリの取得
        m_nMeasMemory = Integer.MaxValue
        For Each ch As clsDraChCond In m_cDraCond.cDraChConds.GetValueList()
            If ch.nOnOff = 1 Then
                '測定メモリは最もメモリの小さいものを採用する
                m_nMeasMemory = Math.Min(nEOC(n), m_nMeasMemory)
                n += 1
            End If
        Next
    End Sub

    Private Sub m_cDraCtrl_evtRetInt32_EOC(sender As Object, ByRef nEOC() As Integer) Handles m_cDraCtrl.evtRetInt32_EOC
        '複数メモリの場合は、メモリ数の小さいものを取得するようする
        SetMeasMemory(nEOC)

        RaiseEvent evtMeasMemory(Me, m_nMeasMemory)
    End Sub

End Class
