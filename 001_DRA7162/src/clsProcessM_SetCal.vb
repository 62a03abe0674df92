' Runs one calibration call on a background worker, using the flag set through nFlagCal and the
' channel conditions, then reports through evtEnd. It follows the same Start, DoWork and
' completion steps as the other processes. Any result other than "OK" or "CANCEL" closes the
' connection.
Imports System.ComponentModel
Imports MyDraLibrary

Public Class clsProcessM_SetCal
    Inherits clsProcessM

    Private m_nFlagCal As Integer
    ''' <summary>
    ''' Read by the worker when it runs, so set it before Start; if it is never set, it stays 0.
    ''' </summary>
    Friend WriteOnly Property nFlagCal() As Integer
        Set(ByVal value As Integer)
            m_nFlagCal = value
        End Set
    End Property

    Friend Event evtEnd(ByVal sender As Object)

    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_SetCal.001", Global_CI)
    End Sub

    Friend Overloads Sub Start()
        Try
            m_blnCanceled = False

            ' When not connected, no worker is created and evtEnd is raised at once on the
            ' caller's thread.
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
            m_cDraCtrl.SetCal(m_nFlagCal, m_cDraCond.cDraChConds)

            e.Result = "OK"
        Catch ex As Exception
            ' The exception message becomes the result, which the completion handler treats as an
            ' error.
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

                ' After this, Start fails at once until the link is connected again.
                m_cDraCtrl.CloseIf()
                m_cDraCtrl.blnConnect = False
        End Select


        m_BGW.Dispose()
        m_BGW = Nothing

        RaiseEvent evtEnd(Me)
    End Sub


#End Region


End Class
