' Polls the instrument's live values on a BackgroundWorker until canceled and forwards each
' reading through evtSetMoniValue. Start refuses to run unless connected. Each loop pass polls
' only while m_nFlagMoni is 0, otherwise it just idles, and every pass sleeps 10 ms. blnMeas is
' Shared, so setting it on one instance changes how every instance sets limits and handles errors.
Imports System.Threading
Imports System.ComponentModel

Public Class clsProcessM_Moni
    Inherits clsProcessM

    ''' <summary>
    ''' While True, a measurement is taken to own the limits and the connection. The monitor then
    ''' neither pushes limits at startup nor closes the interface on error.
    ''' </summary>
    Private Shared m_blnMeas As Boolean
    Private m_nFlagAlarmCancel As Integer

    Friend Event evtEnd(ByVal sender As Object)
    Friend Event evtSetMoniValue(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short)

    Protected Friend Property blnMeas() As Boolean
        Get
            Return m_blnMeas
        End Get
        Set(ByVal value As Boolean)
            m_blnMeas = value
        End Set
    End Property

    ''' <summary>
    ''' Any nonzero value makes the loop reapply the upper and lower limits and clear alarm cancel
    ''' on its next polling pass. The loop then resets the value to 0, so each request is served
    ''' once.
    ''' </summary>
    Protected Friend WriteOnly Property nFlagAlarmCancel() As Integer
        Set(ByVal value As Integer)
            m_nFlagAlarmCancel = value
        End Set
    End Property

    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_Moni.001", Global_CI)
        m_blnCanceled = False
    End Sub

    Friend Sub Start()
        Try
            If m_cDraCtrl.blnConnect = False Then Throw New Exception("NOT_CONNECT_ERROR")

            m_BGW = New BackgroundWorker
            m_BGW.RunWorkerAsync()
        Catch ex As Exception
            m_sProcessMsg = SetText_Error(ex.Message)
            m_BGW = Nothing
            RaiseEvent evtEnd(Me)
        End Try
    End Sub

    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        Try
            ' Outside a measurement, the limits are pushed and alarm cancel is cleared once before
            ' polling starts.
            If m_blnMeas = False Then
                m_cDraCtrl.SetDraUpperLower(m_cDraCond.cDraChConds)
                m_cDraCond.cDraChConds.SetAlarmCancel(0)
            End If

            Do While True
                If m_blnCanceled = True Then Exit Do

                Select Case m_nFlagMoni
                    Case 0
                        If m_nFlagAlarmCancel <> 0 Then
                            m_cDraCtrl.SetDraUpperLower(m_cDraCond.cDraChConds)
                            m_cDraCond.cDraChConds.SetAlarmCancel(0)
                            m_nFlagAlarmCancel = 0
                        End If

                        m_cDraCtrl.MDTCommand_WithEvent(m_cDraCond)
                    Case 1

                    Case Else

                End Select

                Thread.Sleep(10)
            Loop

            ' The loop exits only on cancellation, so this converts the exit into a "CANCEL"
            ' result through the Catch.
            If m_blnCanceled = True Then Throw New Exception("CANCEL")

            e.Result = "OK"
        Catch ex As Exception
            e.Result = ex.Message
        End Try
    End Sub

    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_BGW.RunWorkerCompleted
        Select Case e.Result.ToString
            Case "OK"
            Case "CANCEL"
            Case Else
                ' During a measurement, an error is only reported through evtEnd, and the shared
                ' connection is left open.
                If m_blnMeas = False Then
                    m_sProcessMsg = SetText_Error(e.Result.ToString)
                    m_cDraCtrl.CloseIf()
                    m_cDraCtrl.blnConnect = False
                End If
        End Select

        m_BGW.Dispose()
        m_BGW = Nothing
        RaiseEvent evtEnd(Me)
    End Sub

    ''' <summary>
    ''' Relays the controller's MDT and alarm arrays unchanged, with this object as sender.
    ''' </summary>
    Private Sub m_cDraCtrl_evtRetInt16_MDT(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short) Handles m_cDraCtrl.evtRetInt16_MDT
        RaiseEvent evtSetMoniValue(Me, shortMDT, shortARM)
    End Sub

End Class
