' Combines the sequential channel check with a monitoring loop on one background worker that runs
' until cancelled. Callers set nCheckArray and then blnCheck to request a check pass. Each loop
' pass first runs any requested pass, then optionally polls the device, then sleeps 10 ms. Start
' and BGW_RunWorkerCompleted manage the worker's lifetime and end notification. Device readings
' are passed on as evtSetMoniValue.
Imports System
Imports System.ComponentModel
Imports System.Threading
Imports MyDraLibrary

Public Class clsProcessM_SetCheckAndMoni
    Inherits clsProcessM


    'プロパティ変数
    Private m_blnCheck As Boolean = False
    Private m_nCheckArray() As Integer

    'イベント
    Friend Event evtEnd(ByVal sender As Object)
    Friend Event evtSetCheckData(ByVal sender As Object, ByVal nCheck As Integer)
    Friend Event evtCheckEnd(ByVal sender As Object)
    Friend Event evtSetMoniValue(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short)

#Region "プロパティ"
    ''' <summary>
    ''' Set nCheckArray before setting this True, because the worker may read the array as soon as
    ''' the flag is seen.
    ''' </summary>
    Friend WriteOnly Property blnCheck() As Boolean
        Set(ByVal Value As Boolean)
            m_blnCheck = Value
        End Set
    End Property
    Friend WriteOnly Property nCheckArray() As Integer()
        Set(ByVal Value As Integer())
            m_nCheckArray = Value
        End Set
    End Property
#End Region


#Region "プロセス処理"

    '*********************************************************************************
    '　機能：プロセス開始
    '　引数：なし
    '　戻値：なし
    '*********************************************************************************
    Sub New()

        m_sProcessName = m_cLocRM.GetString("clsProcessM_SetCheckAndMoni.001", Global_CI)

    End Sub

    Friend Sub Start()
        Try
            'キャンセルフラグを初期化
            m_blnCanceled = False

            'デバイスドライバー接続チェック
            If m_cDraCtrl.blnConnect = False Then
                Throw New Exception("NOT_CONNECT_ERROR")
            Else

                'バックグラウンドワーカーオブジェクト生成
                m_BGW = New BackgroundWorker

                'シーケンス実行
                m_BGW.RunWorkerAsync()

            End If

        Catch ex As Exception
            'プロセスメッセージ生成
            m_sProcessMsg = SetText_Error(ex.Message)

            'バックグラウンドワーカーオブジェクト破棄
            m_BGW = Nothing

            RaiseEvent evtEnd(Me)
        End Try
    End Sub

    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) _
    Handles m_BGW.DoWork

        Dim x As Integer

        Try
            ' Polling is suspended while a check pass runs, because that pass is completed inside
            ' one iteration of this loop.
            While True

                'キャンセル
                If m_blnCanceled = True Then
                    Exit While
                End If

                If m_blnCheck = True Then

                    '全チェックOFF
                    m_cDraCtrl.SetCheck(-1, m_cDraCond.cDraChConds)

                    ' Resetting here lets every request walk the array from the first channel.
                    x = 0

                    Do

                        ' Between checks the inner loop re-tests this inherited flag until
                        ' something outside sets it to 0. A cancel request is not seen until the
                        ' whole pass ends.
                        If m_nFlagCheck = 0 Then
                            If m_nCheckArray(x) = 1 Then

                                '状態をチェック中にする
                                m_nFlagCheck = 1

                                m_cDraCtrl.SetCheck(x, m_cDraCond.cDraChConds)

                                '測定終了イベント
                                RaiseEvent evtSetCheckData(Me, x)

                            End If

                            ' With {0,1}, x goes 0 then 1. Check 1 starts, x becomes 2, and the
                            ' pass ends without waiting for check 1 to finish.
                            x = x + 1

                        End If

                    Loop Until (x = m_nCheckArray.Length)

                    '全チェックONに戻す
                    m_cDraCtrl.SetCheck(-2, m_cDraCond.cDraChConds)

                    ' Cleared only after the restoring SetCheck(-2), so one request gives exactly
                    ' one pass and one evtCheckEnd.
                    m_blnCheck = False

                    '測定終了イベント
                    RaiseEvent evtCheckEnd(Me)
                End If

                ' Only 0 polls the device through MDTCommand_WithEvent; other values leave the
                ' loop idle apart from check requests.
                Select Case m_nFlagMoni
                    Case 0
                        m_cDraCtrl.MDTCommand_WithEvent(m_cDraCond)
                    Case 1
                        '処理なし
                End Select

                '少し待つ
                Thread.Sleep(10)

            End While

            'キャンセル
            If m_blnCanceled = True Then
                Throw New Exception("CANCEL")
            End If

            'OKコード
            e.Result = "OK"
        Catch ex As Exception
            'エラーコードをセット
            e.Result = ex.Message
        End Try

    End Sub


    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
    Handles m_BGW.RunWorkerCompleted

        Dim msgApp As String

        'メッセージを判別
        msgApp = e.Result.ToString

        ' Only text other than OK or CANCEL counts as a failure; then the device is closed and
        ' blnConnect cleared before evtEnd fires.
        Select Case msgApp
            Case "OK"
                'プロセスメッセージ生成(OK)の場合、何もしない
            Case "CANCEL"
                'プロセスメッセージ生成(Cancel)の場合、何もしない
            Case Else

                'プロセスメッセージ生成
                m_sProcessMsg = SetText_Error(e.Result.ToString)

                '装置を解放する-
                m_cDraCtrl.CloseIf()
                'デバイスドライバー接続フラグ初期化
                m_cDraCtrl.blnConnect = False
        End Select

        'バックグラウンドワーカーオブジェクト破棄
        m_BGW.Dispose()
        m_BGW = Nothing

        RaiseEvent evtEnd(Me)

    End Sub


    '*********************************************************************************
    ' 機能：ドライバがRaiseするイベントを通す
    '引数：shortMDT()   short型MDTファンクションコードのリターンデータ(0～4096)
    '　　　shortARM()   short型ARMファンクションコードのリターンデータ(0～16)
    '戻値：なし
    '*********************************************************************************
    Private Sub m_cDraCtrl_RetInt16_MDT(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short) _
    Handles m_cDraCtrl.evtRetInt16_MDT

        ' The ByRef arrays from the controller are passed on as they are, not copied.
        RaiseEvent evtSetMoniValue(Me, shortMDT, shortARM)

    End Sub

#End Region

End Class
