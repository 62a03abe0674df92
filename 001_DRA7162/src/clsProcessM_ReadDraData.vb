' Reads recorded data from the connected device on a BackgroundWorker. The worker subscribes to
' the controller's evtGetDataEnd for one GetData call, re-raises each channel's data through its
' own evtGetDataEnd and hands the cancel flag back to the controller by reference. Completion
' unsubscribes, drops the connection on unexpected errors and raises evtEnd with the result.
Imports MyDraLibrary

Public Class clsProcessM_ReadDraData
    Inherits clsProcessM
    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_ReadDraData.001", Global_CI)        '読込み
    End Sub
    Friend Event evtEnd(sender As Object, sMsg As String)
    Friend Event evtGetDataEnd(sender As Object, nCh As Integer, ByRef shortDataArray() As Short)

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
            RaiseEvent evtEnd(Me, "NG")
        End Try
    End Sub

    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        'clsExecuteM_XXXXクラスのイベントハンドル
        AddHandler m_cDraCtrl.evtGetDataEnd, AddressOf GetDataEnd

        Try
            m_cDraCtrl.GetData(m_cDraCond)
            ' Cancel is checked only after GetData returns, so a cancel makes the result CANCEL
            ' even if all the data was read.
            If m_blnCanceled = True Then Throw New Exception("CANCEL")
            e.Result = "OK"
        Catch ex As Exception
            e.Result = ex.Message
        End Try
    End Sub

    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_BGW.RunWorkerCompleted
        'clsExecuteM_XXXXクラスのイベントハンドルを削除
        RemoveHandler m_cDraCtrl.evtGetDataEnd, AddressOf GetDataEnd

        Select Case e.Result.ToString()
            Case "OK", "CANCEL"
            Case Else
                m_sProcessMsg = SetText_Error(e.Result.ToString())
                m_cDraCtrl.CloseIf()
                m_cDraCtrl.blnConnect = False
        End Select

        m_BGW.Dispose()
        m_BGW = Nothing
        RaiseEvent evtEnd(Me, e.Result.ToString())
    End Sub

    ''' <summary>
    ''' After listeners handle the channel's data, the current cancel flag is written back to the
    ''' controller through the ByRef blnCanceled parameter.
    ''' </summary>
    Private Sub GetDataEnd(sender As Object, nCh As Integer, ByRef shortDataArray() As Short, ByRef blnCanceled As Boolean)
        RaiseEvent evtGetDataEnd(Me, nCh, shortDataArray)
        blnCanceled = m_blnCanceled
    End Sub

End Class
