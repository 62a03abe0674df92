' Runs a background loop that serves calibration requests and, if monitoring is on, polls the
' device until cancelled. Start checks the connection and launches a fresh BackgroundWorker.
' BGW_DoWork reads flags set through the write-only properties and inherited fields.
' BGW_RunWorkerCompleted turns the string result into an outcome and raises evtEnd. Readings the
' controller reports through evtRetInt16_MDT are passed on as evtSetMoniValue.
Imports System
Imports System.ComponentModel
Imports System.Threading
Imports MyDraLibrary

Public Class clsProcessM_SetCalAndMoni
    Inherits clsProcessM


    'プロパティ変数
    Private m_blnCal As Boolean = False
    Private m_nFlagCal As Integer

    'イベント
    Friend Event evtEnd(ByVal sender As Object)
    Friend Event evtCalEnd(ByVal sender As Object)
    Friend Event evtSetMoniValue(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short)

#Region "プロパティ"
    ''' <summary>
    ''' Setting True asks for one calibration; the worker clears the flag after SetCal, so each
    ''' request yields one SetCal call and one evtCalEnd.
    ''' </summary>
    Friend WriteOnly Property blnCal() As Boolean
        Set(ByVal Value As Boolean)
            m_blnCal = Value
        End Set
    End Property
    Friend WriteOnly Property nFlagCal() As Integer
        Set(ByVal Value As Integer)
            m_nFlagCal = Value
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

        m_sProcessName = m_cLocRM.GetString("clsProcessM_SetCalAndMoni.001", Global_CI)

    End Sub

    ''' <summary>
    ''' A new worker is created on each start because the completed handler disposes the old one;
    ''' assigning it to the WithEvents field attaches both handlers. If the device is not connected,
    ''' no worker runs and evtEnd fires at once on the caller's thread.
    ''' </summary>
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

        Try
            ' The loop is left only through the cancel check, and each pass sleeps 10 ms.
            While True

                'キャンセル
                If m_blnCanceled = True Then
                    Exit While
                End If

                If m_blnCal = True Then
                    m_cDraCtrl.SetCal(m_nFlagCal, m_cDraCond.cDraChConds)
                    m_blnCal = False

                    '測定終了イベント
                    RaiseEvent evtCalEnd(Me)
                End If

                ' Only 0 polls the device; 1 or any other value skips polling, but calibration
                ' requests are still served.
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
                ' Throwing sends cancellation through the Catch, so e.Result becomes CANCEL and
                ' the device stays open.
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

        ' DoWork catches every exception, so e.Result is always a string. Any other text is an
        ' error message: the device is closed and blnConnect cleared, so the next Start fails with
        ' NOT_CONNECT_ERROR.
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

        RaiseEvent evtSetMoniValue(Me, shortMDT, shortARM)

    End Sub

#End Region

End Class
