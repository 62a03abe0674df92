Imports MyDraLibrary

''' <summary>
''' Sends the stored conditions to the connected device on a background worker and signals
''' completion through evtEnd. Start stores the mode flag, resets m_nMaxMemory and refuses to run
''' without a connection. DoWork then either sends with the hardware on/off check, which can fill
''' m_nMaxMemory, or sends plainly, and afterwards calls the alarm cancel. RunWorkerCompleted turns
''' any result other than "OK" or "CANCEL" into an error and disconnects, then releases the worker
''' and raises evtEnd.
''' </summary>
Public Class clsProcessM_SetDra
    Inherits clsProcessM

    ''' <summary>
    ''' Written by Start before the worker starts, then read on the worker thread to pick the send
    ''' path.
    ''' </summary>
    Private m_blnCheckHardOnOff As Boolean = False
    ''' <summary>
    ''' Stays -1 unless SetDraWithCheckHardOnOff sets it, so the plain SetDra path and a failed
    ''' start report -1.
    ''' </summary>
    Private m_nMaxMemory As Integer = -1

    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_SetDra.001", Global_CI)       '条件設定
    End Sub

    Friend Event evtEnd(sender As Object, ByRef nMaxMemory As Integer)

    ''' <summary>
    ''' 処理開始
    ''' </summary>
    ''' <remarks></remarks>
    Friend Overloads Sub Start(blnCheckHardOnOff As Boolean)
        m_blnCheckHardOnOff = blnCheckHardOnOff
        m_nMaxMemory = -1

        Try
            m_blnCanceled = False
            '接続がされていない場合はエラーとする
            If m_cDraCtrl.blnConnect = False Then Throw New Exception("NOT CONNECT")

            m_BGW = New System.ComponentModel.BackgroundWorker
            m_BGW.RunWorkerAsync()
        Catch ex As Exception
            m_sProcessMsg = SetText_Error(ex.Message)

            m_BGW = Nothing
            ' A failed start still raises evtEnd, synchronously and with -1, so listeners get an
            ' end event in this case too.
            RaiseEvent evtEnd(Me, m_nMaxMemory)
        End Try
    End Sub

    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        Try
            If m_blnCheckHardOnOff = True Then
                '各チャンネルのOnOff状況に応じてコマンドを選択
                m_cDraCtrl.SetDraWithCheckHardOnOff(m_cDraCond, m_nMaxMemory)
            Else
                '設定条件送信
                m_cDraCtrl.SetDra(m_cDraCond)
            End If

            'アラームキャンセル
            m_cDraCond.cDraChConds.SetAlarmCancel(0)

            e.Result = "OK"
        Catch ex As Exception
            ' The exception message becomes the result, and the completion handler treats any such
            ' message as an error.
            e.Result = ex.Message
        End Try
    End Sub

    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_BGW.RunWorkerCompleted
        ' Any error result closes the interface and clears blnConnect, so later jobs fail the
        ' connection check in Start.
        Select Case e.Result.ToString()
            Case "OK", "CANCEL"
            Case Else
                m_sProcessMsg = SetText_Error(e.Result.ToString())
                m_cDraCtrl.CloseIf()
                m_cDraCtrl.blnConnect = False
        End Select

        m_BGW.Dispose()
        m_BGW = Nothing

        RaiseEvent evtEnd(Me, m_nMaxMemory)
    End Sub

End Class
