' Sends the DRA upper and lower limit settings to the device on a background worker and reports
' the end through evtEnd. Start checks the connection and launches the worker. DoWork performs the
' send and clears the alarm-cancel state. RunWorkerCompleted turns a failure into an error
' message, closes the interface, marks it disconnected and disposes the worker. evtEnd is raised
' either from Start's catch or after completion.
Option Strict On
''' <summary>
''' 機能   : DRA上下限セットプロセス[MODBUS]
''' 
''' 機能説明   :
''' 
''' 備考   :
''' 
''' </summary>
''' <remarks></remarks>
Public Class clsProcessM_SetDraUpperLower
    Inherits clsProcessM

    '''<summary>処理終了イベントハンドラ宣言</summary>
    Friend Event evtEnd(ByVal sender As Object)

    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_SetDraUpperLower.001", Global_CI)
    End Sub

#Region "開始処理"
    '''<summary>
    ''' 開始処理
    ''' DRA 上下限値データをDRAに送る
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub Start()
        Try
            m_blnCanceled = False
            ' A missing connection goes to the catch, so the caller still gets evtEnd with an
            ' error message instead of an exception.
            If m_cDraCtrl.blnConnect = False Then Throw New System.Exception("NOT_CONNECT_ERROR")

            ' Assigning a new worker to m_BGW hooks the Handles-bound DoWork and
            ' RunWorkerCompleted handlers, so a fresh worker is made for each Start.
            m_BGW = New System.ComponentModel.BackgroundWorker

            m_BGW.RunWorkerAsync()
        Catch ex As Exception
            m_sProcessMsg = SetText_Error(ex.Message)
            m_BGW = Nothing
            RaiseEvent evtEnd(Me)
        End Try
    End Sub

    '''<summary>
    ''' DRA 上下限値データをDRAに送る：同期、キャンセル処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        Try
            ' This runs on the worker thread, and any exception is caught and its message placed
            ' in e.Result.
            m_cDraCtrl.SetDraUpperLower(m_cDraCond.cDraChConds)
            ' The alarm-cancel info is reset only after a successful send, because a throw above
            ' skips this line.
            m_cDraCond.cDraChConds.SetAlarmCancel(0S)              'アラームキャンセル情報初期化
            e.Result = "OK"
        Catch ex As Exception
            e.Result = ex.Message
        End Try
    End Sub

    '''<summary>
    ''' 終了処理
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_BGW.RunWorkerCompleted
        ' Any result other than "OK" or "CANCEL" is a failure. For example, an exception message
        ' leads to CloseIf and blnConnect = False, so the next Start throws NOT_CONNECT_ERROR at
        ' once.
        Select Case e.Result.ToString
            Case "OK", "CANCEL"
            Case Else
                m_sProcessMsg = SetText_Error(e.Result.ToString)
                m_cDraCtrl.CloseIf()
                m_cDraCtrl.blnConnect = False
        End Select

        ' The worker is disposed and cleared on both success and failure before evtEnd, so Start
        ' can run again.
        m_BGW.Dispose()
        m_BGW = Nothing

        RaiseEvent evtEnd(Me)
    End Sub
#End Region

End Class
