' Runs an FDT measurement as a background job. Start checks that the controller is connected,
' prepares it, and launches a BackgroundWorker whose DoWork picks a normal or a high-speed
' routine. The completion handler uses the result string to decide whether the connection stays
' open, then passes that string on through evtEnd. Set sP_Temp and cExtns before calling Start.
Imports System.ComponentModel

Partial Public Class clsProcessM_MeasFDT
    Inherits clsProcessM


    Friend Event evtEnd(ByVal sender As Object, ByVal sMsg As String)

    Private m_sP_Temp As String
    Private m_cExtns As clsExtns
    Private m_blnFDT_DataEnd As Boolean


    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_MeasFDT.001")
        m_blnFDT_DataEnd = False
    End Sub

    Protected Friend WriteOnly Property sP_Temp() As String
        Set(ByVal value As String)
            m_sP_Temp = value
        End Set
    End Property

    Friend WriteOnly Property cExtns() As clsExtns
        Set(ByVal Value As clsExtns)
            m_cExtns = Value
        End Set
    End Property

    Friend Sub Start()
        Try
            m_blnCanceled = False

            ' Throwing here routes through the Catch, so listeners get evtEnd with "NG" and no
            ' worker is created.
            If m_cDraCtrl.blnConnect = False Then Throw New Exception("NOT_CONNECT_ERROR")

            ' The process index is padded to two digits, so index 3 appends "03" to both the FDT
            ' name and the mark name.
            m_cDraCtrl.PreFDT(m_cDraCond, m_sP_Temp, m_cExtns.sFdt & m_nProcessIndex.ToString("00"), m_cExtns.sMarkFdt & m_nProcessIndex.ToString("00"))
            m_BGW = New BackgroundWorker
            m_BGW.RunWorkerAsync()
        Catch ex As Exception
            m_sProcessMsg = SetText_Error(ex.Message)
            m_BGW = Nothing
            RaiseEvent evtEnd(Me, "NG")
        End Try
    End Sub

    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        ' A sample clock above 1000 ms takes the normal path, so 1500 goes there, while exactly
        ' 1000 or less runs high-speed.
        If m_cDraCond.cCommonCond.sngSampleClockMilliSec > 1000 Then
            BGW_DoWork_Normal(sender, e)
        Else
            BGW_DoWork_HighSpeed(sender, e)
        End If

    End Sub

    Private Sub FDT_DataEnd(ByVal sender As Object)
        m_blnFDT_DataEnd = True
    End Sub

    Private Sub CheckIF_Cancel(ByVal sender As Object, ByRef blnCancel As Boolean)
        blnCancel = m_blnCanceled
    End Sub


    Private Sub FDT_Cancel(ByVal sender As Object, ByRef blnCancel As Boolean)
        blnCancel = m_blnCanceled
    End Sub


    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_BGW.RunWorkerCompleted
        ' OK, CANCEL and ERR16 keep the connection. Any other result is treated as error text: it
        ' is shown and the interface is closed, so later processes see blnConnect False.
        Select Case e.Result.ToString
            Case "OK"
            Case "CANCEL"
            Case "ERR16"
            Case Else
                m_sProcessMsg = SetText_Error(e.Result.ToString)
                m_cDraCtrl.CloseIf()
                m_cDraCtrl.blnConnect = False
        End Select

        m_BGW.Dispose()
        m_BGW = Nothing
        RaiseEvent evtEnd(Me, e.Result.ToString)
    End Sub


End Class
