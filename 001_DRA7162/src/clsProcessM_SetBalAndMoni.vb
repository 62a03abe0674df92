' Keeps a monitoring loop running on a background worker until it is canceled. It does a balance
' whenever blnBal is set, and passes monitor data from m_cDraCtrl on to subscribers. Callers set
' blnStarinOption and blnBal, then call Start. The loop checks m_blnCanceled and m_blnBal about
' every 10 ms, so both flags are shared between the caller's thread and the worker. On completion,
' an error result closes the connection before evtEnd.
Imports System.ComponentModel
Imports MyDraLibrary

Public Class clsProcessM_SetBalAndMoni
    Inherits clsProcessM

    Private m_blnBal As Boolean = False
    ''' <summary>
    ''' Can be set while the loop runs; the next pass does one balance and clears the flag.
    ''' </summary>
    Friend WriteOnly Property blnBal() As Boolean
        Set(ByVal value As Boolean)
            m_blnBal = value
        End Set
    End Property

    Private m_blnStarinOption As Boolean
    Friend WriteOnly Property blnStarinOption() As Boolean
        Set(ByVal value As Boolean)
            m_blnStarinOption = value
        End Set
    End Property


    Friend Event evtEnd(ByVal sender As Object)
    Friend Event evtBalEnd(ByVal sender As Object)
    Friend Event evtSetMoniValue(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short)

    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_SetBalAndMoni.001", Global_CI)
    End Sub


    Friend Overloads Sub Start()
        Try
            m_blnCanceled = False

            If m_cDraCtrl.blnConnect = False Then
                Throw New Exception("NOT_CONNECT_ERROR")
            End If

            m_BGW = New BackgroundWorker
            m_BGW.RunWorkerAsync()
        Catch ex As Exception
            m_sProcessMsg = SetText_Error(ex.Message)
            m_BGW = Nothing
            RaiseEvent evtEnd(Me)
        End Try

    End Sub


#Region "BGW"
    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        Try
            ' Canceling is the only way out of this loop, and it ends with the result "CANCEL",
            ' which does not close the connection.
            While True
                If m_blnCanceled = True Then Exit While
                '***
                If m_blnBal = True Then
                    m_cDraCtrl.SetBalance(m_cDraCond, m_blnStarinOption)
                    m_cDraCond.cDraChConds.SetAlarmCancel(0)
                    m_blnBal = False

                    ' RaiseEvent runs the handlers at once on the worker thread, not on the
                    ' caller's thread.
                    RaiseEvent evtBalEnd(Me)
                End If

                ' A value of 0 sends the monitor command on each pass; 1 and any other value skip
                ' it.
                Select Case m_nFlagMoni
                    Case 0
                        m_cDraCtrl.MDTCommand_WithEvent(m_cDraCond)
                    Case 1
                End Select
                '***
                System.Threading.Thread.Sleep(10)
            End While

            If m_blnCanceled = True Then
                Throw New Exception("CANCEL")
            End If

            e.Result = "OK"
        Catch ex As Exception
            e.Result = ex.Message
        End Try
    End Sub


    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_BGW.RunWorkerCompleted
        Select Case e.Result.ToString
            Case "OK", "CANCEL"
                'Ú×ƒƒbƒZ[ƒW‚ÍÅI‚ÉƒvƒƒOƒŒƒXƒoƒ‹‚ÌÛ‚ğ—p‚¢‚éê‡
                'ƒwƒbƒ_•s—v

            Case Else
                m_sProcessMsg = SetText_Error(e.Result.ToString)

                m_cDraCtrl.CloseIf()
                m_cDraCtrl.blnConnect = False
        End Select


        m_BGW.Dispose()
        m_BGW = Nothing

        RaiseEvent evtEnd(Me)
    End Sub
#End Region

#Region "ŽÀsƒƒ\ƒbƒh"
    ''' <summary>
    ''' The same arrays are passed on ByRef, so subscribers get the arrays the device control
    ''' raised.
    ''' </summary>
    Private Sub m_cDraCtrl_RetInt16_MDT(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short) Handles m_cDraCtrl.evtRetInt16_MDT
        RaiseEvent evtSetMoniValue(Me, shortMDT, shortARM)
    End Sub
#End Region
End Class
