Partial Public Class clsProcessM_MeasFDT

    ''' <summary>
    ''' 低速(1秒より遅い)サンプリング: 非同期受信でバッファに溜まったデータを一時ファイルに書き続ける。
    ''' 取消でFDT_DataStopを送り、残りを受けきって受信が終わる(evtFDT_DataEnd)まで書く。
    ''' </summary>
    Private Sub BGW_DoWork_Normal(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' The cast runs before the Try, so a controller of another type makes DoWork throw instead
        ' of setting e.Result.
        Dim cDra162BCtrl As MyDraLibrary.clsDra162BCtrl = CType(m_cDraCtrl, MyDraLibrary.clsDra162BCtrl)
        Dim blnStop As Boolean = False

        ' The handler is attached before FDT_DataStart so the end event cannot be missed, and the
        ' Finally removes it so repeated runs do not add handlers.
        AddHandler cDra162BCtrl.evtFDT_DataEnd, AddressOf FDT_DataEnd
        Try
            ' Cleared before starting so a True left from an earlier run does not end the loop at
            ' once.
            m_blnFDT_DataEnd = False
            m_cDraCtrl.FDT_DataStart()
            Do Until m_blnFDT_DataEnd
                m_cDraCtrl.FDT_GetData()
                ' blnStop makes FDT_DataStop go out once, while the loop keeps reading until the
                ' end event arrives.
                If m_blnCanceled AndAlso Not blnStop Then
                    m_cDraCtrl.FDT_DataStop()
                    blnStop = True
                End If
                System.Threading.Thread.Sleep(10)
            Loop
            ' 取消していないのに受信が終わったのは無応答のため
            If Not blnStop Then Throw New Exception("COMMUNICATION_ERROR")
            EndFDT(e)
        Catch ex As Exception
            e.Result = ex.Message
        Finally
            RemoveHandler cDra162BCtrl.evtFDT_DataEnd, AddressOf FDT_DataEnd
        End Try
    End Sub

    ''' <summary>
    ''' 高速(1秒以下)サンプリング: 受信(FDT_DataStart_HighSpeed)は取消まで別スレッドで続け、
    ''' このスレッドは受信したデータを一時ファイルに書き続ける。
    ''' </summary>
    Private Sub BGW_DoWork_HighSpeed(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim cDra162BCtrl As MyDraLibrary.clsDra162BCtrl = CType(m_cDraCtrl, MyDraLibrary.clsDra162BCtrl)
        ' The loop below runs until this thread's FDT_DataStart_HighSpeed returns.
        Dim tRecv As New System.Threading.Thread(AddressOf m_cDraCtrl.FDT_DataStart_HighSpeed)

        AddHandler cDra162BCtrl.evtFDT_Cancel, AddressOf FDT_Cancel
        Try
            tRecv.Start()
            Do While tRecv.IsAlive
                m_cDraCtrl.FDT_GetData()
                System.Threading.Thread.Sleep(10)
            Loop
            ' A non-empty error text from the receive thread becomes e.Result through the Catch
            ' below.
            If m_cDraCtrl.sError_FDT_DataStart <> String.Empty Then Throw New Exception(m_cDraCtrl.sError_FDT_DataStart)
            EndFDT(e)
        Catch ex As Exception
            e.Result = ex.Message
        Finally
            RemoveHandler cDra162BCtrl.evtFDT_Cancel, AddressOf FDT_Cancel
        End Try
    End Sub

    ''' <summary>残りを書いて一時ファイルを閉じる。取消で終わったときは"CANCEL"</summary>
    Private Sub EndFDT(ByVal e As System.ComponentModel.DoWorkEventArgs)
        ' This read picks up data that arrived after the loop's last pass.
        m_cDraCtrl.FDT_GetData()
        Try
            m_cDraCtrl.PostFDT()
        Catch
            ' The Catch in the caller turns this into e.Result "FDT_SAVE_ERROR".
            Throw New Exception("FDT_SAVE_ERROR")
        End Try
        e.Result = If(m_blnCanceled, "CANCEL", "OK")
    End Sub

End Class
