' Runs one device read on a background worker, picking the read by the first three characters of
' the command given to Start, and reports a result string and a memory count through evtEnd. Start
' stores the command, checks the connection and launches the worker. BGW_DoWork sends the work to
' NormalTrigger or MemoryDiviedTrigger, and each sets e.Result to "OK" or to an exception message.
' BGW_RunWorkerCompleted treats any other result as an error and closes the connection.
' m_nMeasMemory is written on the worker and read by the completion handler when it raises evtEnd.
Imports System.ComponentModel
Imports MyDraLibrary

Public Class clsProcessM_PresetReadDraData
    Inherits clsProcessM

    Private m_sCommand As String
    Friend Event evtEnd(ByVal sender As Object, ByVal sMsg As String, ByVal nMeasMemory As Integer)
    ''' <summary>
    ''' Memory count sent with evtEnd; Start does not reset it, so an early failure reports whatever
    ''' the last run left here.
    ''' </summary>
    Private m_nMeasMemory As Integer = 0
    Private Shared m_blnErr16 As Boolean = False


    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_PresetReadDraData.001", Global_CI)
    End Sub

    Friend Overloads Sub Start(ByVal sTriggerCommand As String)
        m_sCommand = sTriggerCommand

        Try
            m_blnCanceled = False

            ' When not connected, no worker is created and evtEnd fires at once on the caller's
            ' thread with "NG".
            If m_cDraCtrl.blnConnect = False Then
                Throw New Exception("NOT_CONNECT_ERROR")
            End If

            m_BGW = New BackgroundWorker
            m_BGW.RunWorkerAsync()
        Catch ex As Exception
            m_sProcessMsg = SetText_Error(ex.Message)
            m_BGW = Nothing
            RaiseEvent evtEnd(Me, "NG", m_nMeasMemory)
        End Try

    End Sub

#Region "BGW"
    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        Try
        ' A command shorter than three characters, or Nothing, throws here; the catch turns that
        ' into an error result, which closes the connection.
        Select Case m_sCommand.Substring(0, 3)     'TRGˆ—

            ' "TRG", "DTG" and "ETG" all take the same path.
            Case "TRG", "DTG"
                NormalTrigger(e)

            Case "ETG"
                NormalTrigger(e)

            Case "DIV"
                m_cDraCond.cCommonCond.SetMaxMemory_MemoryDiviedTrigger()

                MemoryDiviedTrigger(e)

            ' An unknown prefix gives "CANCEL", which the completion handler treats as normal, so
            ' the connection stays open.
            Case Else   'ˆ—‚Èƒyƒ
                e.Result = "CANCEL"

        End Select
        Catch ex As Exception
            e.Result = ex.Message
        End Try
    End Sub

    Private Sub NormalTrigger(ByVal e As System.ComponentModel.DoWorkEventArgs)
        Try
            ' SetMeasMemory reads m_cDraCtrl.nRet, so it runs after this command and before
            ' GetTTM.
            m_cDraCtrl.MRYCommand_RetInt32(m_cDraCond.cDraChConds.nOnOffArray)
            SetMeasMemory()

            m_cDraCond.cCommonCond.dateDT = m_cDraCtrl.GetTTM

            e.Result = "OK"
        Catch ex As Exception
            e.Result = ex.Message
        End Try
    End Sub

    Private Sub MemoryDiviedTrigger(ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim nFLN As Integer = 0
        Try
            nFLN = m_cDraCtrl.GetFLN
            ' When GetFLN returns zero or less, the count is 0, dateDT stays unchanged and the
            ' result is still "OK".
            If nFLN > 0 Then
                m_cDraCond.cCommonCond.dateDT = m_cDraCtrl.GetTTM(1)
                m_nMeasMemory = m_cDraCtrl.GetMeasMemory_DataMemoryDiviedTrigger(1, nFLN)
            Else
                m_nMeasMemory = 0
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

                ' Marking the link as disconnected makes later Start calls fail at once with
                ' NOT_CONNECT_ERROR.
                m_cDraCtrl.CloseIf()
                m_cDraCtrl.blnConnect = False
        End Select


        m_BGW.Dispose()
        m_BGW = Nothing

        RaiseEvent evtEnd(Me, e.Result.ToString, m_nMeasMemory)
    End Sub

#End Region

#Region "ŽQÆƒƒ\ƒbƒh"
    ''' <summary>
    ''' Takes the smallest nRet value over the enabled channels; nCh is 1-based, so channel 3 reads
    ''' nRet(2). For example, channels 1 and 3 enabled with 5000 and 3200 give 3200. With no channel
    ''' enabled, the count stays at Int32.MaxValue.
    ''' </summary>
    Private Sub SetMeasMemory()
        m_nMeasMemory = &H7FFFFFFFI '32bit
        With m_cDraCond.cDraChConds

            For Each cCh As clsDraChCond In .GetValueList
                With cCh
                    If .nOnOff = 1 Then
                        m_nMeasMemory = Math.Min(m_cDraCtrl.nRet(.nCh - 1), m_nMeasMemory)
                    End If
                End With
            Next

        End With
    End Sub
#End Region
End Class
