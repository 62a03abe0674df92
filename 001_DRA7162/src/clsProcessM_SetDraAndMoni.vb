' Runs a background polling loop against the connected device controller, sending an MDT command
' on each pass while no settings change or monitoring flag is active, and passing each
' evtRetInt16_MDT reply on to listeners as evtSetMoniValue. A settings change is a handshake. The
' owner sets nFlagSetDra to nChangeReady and receives evtSetDraBegin. It then sets nChange, so the
' loop sends m_cDraCond with SetDra and raises evtSetDraEnd. Start launches the worker, and the
' completion handler reports the outcome and raises evtEnd.
Option Strict On
Imports MyDraLibrary
Imports MyIfCtrl

Public Class clsProcessM_SetDraAndMoni
    Inherits clsProcessM

    ''' <summary>
    ''' Steps of the settings-change handshake that the worker loop reads; the owner moves it
    ''' forward through nFlagSetDra.
    ''' </summary>
    Friend Enum eFlagSetDra
        nNone = 0
        nChangeReady
        nChange
    End Enum
    Private m_nFlagSetDra As Integer = eFlagSetDra.nNone

    Friend WriteOnly Property nFlagSetDra As Integer
        Set(value As Integer)
            m_nFlagSetDra = value
        End Set
    End Property

    Friend Event evtEnd(sender As Object)
    Friend Event evtSetDraBegin(sender As Object)
    Friend Event evtSetDraEnd(sender As Object)
    Friend Event evtSetMoniValue(sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short)

    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_SetDraAndMoni.001", Global_CI)

        m_nFlagSetDra = eFlagSetDra.nNone
    End Sub
    Friend Sub Start()
        Try
            m_blnCanceled = False

            ' Fails fast without creating a worker; the catch below then raises evtEnd at once, on
            ' the caller's thread.
            If m_cDraCtrl.blnConnect = False Then Throw New Exception("NOT CONNECT")

            ' Assigning a new worker to this WithEvents field attaches the DoWork and
            ' RunWorkerCompleted handlers, so it must happen before RunWorkerAsync.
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
                    ' The loop can only exit through this check, so a normal stop ends with the
                    ' CANCEL result.
                    If m_blnCanceled Then Exit Do

                    'コマンド送信
                    Select Case m_nFlagSetDra
                        Case eFlagSetDra.nNone
                            Select Case m_nFlagMoni
                                Case eFlagMoni.nNone
                                    m_cDraCtrl.MDTCommand_WithEvent(m_cDraCond)
                                Case Else
                                    'Nothing
                            End Select
                            ' The 10 ms sleep still runs while a monitoring flag suppresses the
                            ' command, so the loop keeps a steady pace.
                            Threading.Thread.Sleep(10)
                        Case eFlagSetDra.nChangeReady
                            ' Raised again on every pass, with no sleep, until the listener sets
                            ' nFlagSetDra to nChange or back to nNone.
                            RaiseEvent evtSetDraBegin(Me)
                        Case eFlagSetDra.nChange
                            'コマンド送信
                            m_cDraCtrl.SetDra(m_cDraCond)

                            .cDraChConds.SetAlarmCancel(0)

                            ' The flag is reset before evtSetDraEnd is raised, so polling resumes
                            ' on the next pass whatever the listener does.
                            m_nFlagSetDra = eFlagSetDra.nNone

                            RaiseEvent evtSetDraEnd(Me)

                        Case Else
                            'Nothing
                    End Select
                Loop
            End With
            If m_blnCanceled Then Throw New Exception("CANCEL")

            e.Result = "OK"
        Catch ex As Exception
            ' Each exception becomes the result string, so the completion handler can tell a
            ' failure from OK or CANCEL.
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
                ' Any other result counts as a device failure: the interface is closed and marked
                ' disconnected, so a later Start fails fast.
                m_sProcessMsg = SetText_Error(e.Result.ToString)

                m_cDraCtrl.CloseIf()
                m_cDraCtrl.blnConnect = False
        End Select

        m_BGW.Dispose()
        m_BGW = Nothing

        RaiseEvent evtEnd(Me)
    End Sub
    Private Sub m_cDraCtrl_RetInt16_MDT(sender As Object, _
                                        ByRef shortMDT() As Short, ByRef shortARM() As Short) _
        Handles m_cDraCtrl.evtRetInt16_MDT
        RaiseEvent evtSetMoniValue(Me, shortMDT, shortARM)
    End Sub
End Class
