' Runs the same background MDT polling loop as the drawing-settings process, but only pauses it
' for a graph-settings change and sends no settings itself. While the flag is nNone and no
' monitoring flag is set, each pass sends an MDT command and sleeps 10 ms. Each evtRetInt16_MDT
' reply is passed on as evtSetMoniValue. Setting nFlagSet to nChangeReady makes the loop raise
' evtChangeReady repeatedly until the owner resets the flag. Start launches the worker and the
' completion handler raises evtEnd.
Option Strict On
Imports MyDraLibrary
Imports MyIfCtrl

Public Class clsProcessM_SetGraphTYAndMoni
    Inherits clsProcessM

    ''' <summary>
    ''' There are only two states: the loop either polls or keeps signalling that a change may be
    ''' applied.
    ''' </summary>
    Friend Enum eFlagSet
        nNone = 0
        nChangeReady
    End Enum
    Private m_nFlagSet As Integer = eFlagSet.nNone

    Friend WriteOnly Property nFlagSet As Integer
        Set(value As Integer)
            m_nFlagSet = value
        End Set
    End Property

    Friend Event evtEnd(sender As Object)
    Friend Event evtChangeReady(sender As Object)
    Friend Event evtSetMoniValue(sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short)

    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_SetGraphTYAndMoni.001", Global_CI)

        m_nFlagSet = eFlagSet.nNone
    End Sub
    Friend Sub Start()
        Try
            m_blnCanceled = False

            ' Without a connection, no worker is created and evtEnd fires at once from the catch
            ' block, carrying the error text.
            If m_cDraCtrl.blnConnect = False Then Throw New Exception("NOT_CONNECT_ERROR")

            m_BGW = New System.ComponentModel.BackgroundWorker
            m_BGW.RunWorkerAsync()
        Catch ex As Exception
            m_sProcessMsg = SetText_Error(ex.Message)
            m_BGW = Nothing
            RaiseEvent evtEnd(Me)
        End Try
    End Sub

    Private Sub BGW_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        Try
            With m_cDraCond
                Do While True
                    ' The loop can only exit through this check, so a normal stop reports CANCEL.
                    If m_blnCanceled Then Exit Do

                    'コマンド送信
                    Select Case m_nFlagSet
                        Case eFlagSet.nNone
                            Select Case m_nFlagMoni
                                Case eFlagMoni.nNone
                                    m_cDraCtrl.MDTCommand_WithEvent(m_cDraCond)
                                Case Else
                                    'Nothing
                            End Select
                            Threading.Thread.Sleep(10)
                        ' Raised on each pass with no sleep, until the owner sets nFlagSet back to
                        ' nNone; that is the only way back to polling.
                        Case eFlagSet.nChangeReady
                            RaiseEvent evtChangeReady(Me)
                        Case Else
                            'Nothing
                    End Select
                Loop
            End With
            If m_blnCanceled Then Throw New Exception("CANCEL")

            e.Result = "OK"
        Catch ex As Exception
            ' Exceptions are turned into the result string rather than left to the worker's Error
            ' property.
            e.Result = ex.Message
        End Try
    End Sub
    Private Sub BGW_RunWorkerCompleted(ByVal sender As System.Object, _
                                       ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) _
        Handles m_BGW.RunWorkerCompleted

        Select Case e.Result.ToString
            Case "OK", "CANCEL"
                'Nothing
            Case Else
                ' A result other than OK or CANCEL is an exception message from DoWork. The
                ' interface is then closed and marked disconnected.
                m_sProcessMsg = SetText_Error(e.Result.ToString)

                m_cDraCtrl.CloseIf()
                m_cDraCtrl.blnConnect = False
        End Select

        m_BGW.Dispose()
        m_BGW = Nothing

        RaiseEvent evtEnd(Me)
    End Sub
    Private Sub m_cDraCtrl_evtRetInt16_MDT(sender As Object, _
                                           ByRef shortMDT() As Short, ByRef shortARM() As Short) _
        Handles m_cDraCtrl.evtRetInt16_MDT
        RaiseEvent evtSetMoniValue(Me, shortMDT, shortARM)
    End Sub
End Class
