' Polls monitor values from the connected device on a BackgroundWorker, sending a QDT request
' every 10 ms while m_nFlagMoni is 0 and forwarding each returned byte array through
' evtSetMoniValue. The loop ends only on cancel or an exception. The completion handler then
' decides whether to drop the connection, depending on the shared m_blnMeas flag, and raises
' evtEnd.
Imports MyDraLibrary

Public Class clsProcessM_MoniQDT
    Inherits clsProcessM

    ''' <summary>
    ''' Shared across instances, so setting blnMeas on one instance affects every monitor. When it
    ''' is True, monitor errors leave the connection open.
    ''' </summary>
    Private Shared m_blnMeas As Boolean
    Protected Friend Property blnMeas As Boolean
        Get
            Return m_blnMeas
        End Get
        Set(ByVal value As Boolean)
            m_blnMeas = value
        End Set
    End Property

    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_Moni.001", Global_CI)      'モニタ
    End Sub

    Friend Event evtEnd(sender As Object)
    Friend Event evtSetMoniValue(sender As Object, ByRef bytData() As Byte)

    ''' <summary>
    ''' 処理開始
    ''' </summary>
    ''' <remarks></remarks>
    Friend Overloads Sub Start()
        Try
            m_blnCanceled = False
            '接続がされていない場合はエラーとする
            If m_cDraCtrl.blnConnect = False Then Throw New Exception("NOT_CONNECT_ERROR")

            m_BGW = New System.ComponentModel.BackgroundWorker
            m_BGW.RunWorkerAsync()
        Catch ex As Exception
            m_sProcessMsg = SetText_Error(ex.Message)
            m_BGW = Nothing
            RaiseEvent evtEnd(Me)
        End Try
    End Sub

    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        ' Two units are requested per enabled channel, counted once when the worker starts; for
        ' example, 3 enabled channels give 6. Channel changes made during the run are not picked
        ' up.
        Dim nCount As Integer = m_cDraCond.cDraChConds.GetCount_OnOff() * 2

        Try
            Do
                'キャンセルボタン判定
                If m_blnCanceled = True Then Exit Do

                Select Case m_nFlagMoni
                    Case 0
                        'QDTコマンド発行
                        m_cDraCtrl.QDTCommand_WithEvent(nCount)
                    Case 1
                End Select

                'モニタは24ms間隔で行っているため、ある程度の周期を空ける
                '0.01sec待機
                System.Threading.Thread.Sleep(10)
            Loop

            ' The loop has no other normal exit, so a run that ends without an exception always
            ' reports CANCEL.
            If m_blnCanceled = True Then Throw New Exception("CANCEL")
            e.Result = "OK"
        Catch ex As Exception
            e.Result = ex.Message
        End Try
    End Sub

    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_BGW.RunWorkerCompleted
        Select Case e.Result.ToString()
            Case "OK", "CANCEL"
            Case Else
                ' During a measurement, monitor errors are passed over here: no message is set and
                ' the connection stays open.
                If m_blnMeas = False Then
                    '測定以外のモニタの場合はエラーの場合でも閉じる
                    m_sProcessMsg = SetText_Error(e.Result.ToString())
                    m_cDraCtrl.CloseIf()
                    m_cDraCtrl.blnConnect = False
                End If
        End Select

        m_BGW.Dispose()
        m_BGW = Nothing
        RaiseEvent evtEnd(Me)
    End Sub

    ''' <summary>
    ''' Re-raises the device's QDT bytes as this class's event, passing the same array reference on
    ''' to listeners.
    ''' </summary>
    Private Sub m_cDraCtrl_RetByte_QDT(sender As Object, ByRef bytData() As Byte) Handles m_cDraCtrl.evtRetByte_QDT
        'Windows開発クラスのイベントからWinExecute開発クラスのイベントを呼ぶ
        RaiseEvent evtSetMoniValue(Me, bytData)
    End Sub

End Class
