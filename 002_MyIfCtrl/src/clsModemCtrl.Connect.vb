Imports System.Threading

Partial Public Class clsModemCtrl

    ''' <summary>
    ''' Dials sTelNo with ATD and reads the modem's result lines until CONNECT, NO CARRIER, OK or
    ''' NG. Returns 0 on CONNECT, -1 otherwise; sOut gets the last result line.
    ''' </summary>
    ''' <param name="nRetConnect">ダイアル回数(1から)</param>
    ''' <param name="sOut">モデムの応答</param>
    Private Function ConnectModem(ByVal nRetConnect As Integer, ByRef sOut As String) As Integer
        RaiseEvent evtMessageWithCount(Me, "ダイアル中", "Tel:" & m_cModemCond.sTelNo, nRetConnect)

        m_sResponse = String.Empty
        m_nResponseArrayIndex = 0
        ReDim m_sResponseArray(99)
        m_cCommCtrl.DiscardInBuffer()
        m_cCommCtrl.Write("ATD" & m_cModemCond.sTelNo & m_sCR)
        ReadAscii_ForModem()

        sOut = m_sResponseArray(m_nResponseArrayIndex - 1)
        If sOut.IndexOf("CONNECT") <> -1 Then
            Return 0
        End If
        Return -1
    End Function

    ''' <summary>
    ''' Escapes to command mode (guard time, "+++", guard time) and hangs up with ATH0.
    ''' </summary>
    Private Sub DisconnectModem()
        Thread.Sleep(1000)
        m_cCommCtrl.Write("+++")
        Thread.Sleep(1000)
        m_cCommCtrl.Write("ATH0" & m_sCR)
        m_blnConnectModem = False
    End Sub

End Class
