' Runs a check on each channel marked 1 in the supplied array, one at a time, on a background
' worker, then restores the all-on state. Start checks the connection and launches a fresh worker.
' BGW_DoWork walks the array, waiting on the inherited m_nFlagCheck between checks.
' BGW_RunWorkerCompleted reports the outcome through evtEnd and closes the device on error.
Imports System
Imports System.ComponentModel
Imports MyDraLibrary

Public Class clsProcessM_SetCheck
    Inherits clsProcessM

#Region "プロセス処理"

    '*********************************************************************************
    '　機能：プロセス開始
    '　引数：なし
    '　戻値：なし
    '*********************************************************************************
    Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_SetCheck.001", Global_CI)
    End Sub


    'プロパティ変数
    Private m_nCheckArray() As Integer

    'イベント
    Friend Event evtEnd(ByVal sender As Object)
    Friend Event evtSetCheckData(ByVal sender As Object, ByVal nCheck As Integer)

#Region "プロパティ"
    ''' <summary>
    ''' Must be set before Start; the index of each element is passed to SetCheck as the channel
    ''' number, and a value of 1 selects that channel.
    ''' </summary>
    Friend WriteOnly Property nCheckArray() As Integer()
        Set(ByVal Value As Integer())
            m_nCheckArray = Value
        End Set
    End Property
#End Region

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

        ' Starts at 0 on every DoWork call, because it is a fresh local.
        Dim x As Integer

        ' There is no cancel test here, so the walk runs to the end of the array. If a call
        ' throws, the restoring SetCheck(-2) is skipped and the completed handler closes the
        ' device.
        Try
            '全チェックOFF
            m_cDraCtrl.SetCheck(-1, m_cDraCond.cDraChConds)

            Do

                ' The index moves only while the flag is 0. After a check starts, the flag is 1,
                ' so the loop re-tests without sleeping until something outside this method sets
                ' it back to 0.
                If m_nFlagCheck = 0 Then
                    If m_nCheckArray(x) = 1 Then

                        '状態をチェック中にする
                        m_nFlagCheck = 1

                        m_cDraCtrl.SetCheck(x, m_cDraCond.cDraChConds)

                        '測定終了イベント
                        RaiseEvent evtSetCheckData(Me, x)

                    End If

                    ' Example with {1,0,1}: check 0 starts, wait, index 1 skipped, check 2 starts,
                    ' x reaches 3 and the loop ends without waiting for the last check to finish.
                    x = x + 1

                End If

            Loop Until (x = m_nCheckArray.Length)

            '全チェックONに戻す
            m_cDraCtrl.SetCheck(-2, m_cDraCond.cDraChConds)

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


#End Region
End Class
