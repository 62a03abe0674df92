' Streams FDT monitor data on a BackgroundWorker until canceled. The worker resets the
' controller's monitor, then repeatedly reads new data. Each time a read returns a positive count,
' it raises an event carrying the bytes and, in the multi-scan form, the scan count. Completion
' works as in the plain monitor: an error closes the interface only when blnMeas is False, and
' evtEnd is raised afterwards.
Imports System.Threading
Imports System.ComponentModel

Public Class clsProcessM_MoniFDT
    Inherits clsProcessM

    Private Shared m_blnMeas As Boolean

    Friend Event evtEnd(ByVal sender As Object)
    Friend Event evtSetMoniValue1(ByVal sender As Object, ByRef bytData() As Byte)
    Friend Event evtSetMoniValueN(ByVal sender As Object, ByVal nNumOfScan As Integer, ByRef bytData() As Byte)

    Protected Friend Property blnMeas() As Boolean
        Get
            Return m_blnMeas
        End Get
        Set(ByVal value As Boolean)
            m_blnMeas = value
        End Set
    End Property

    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_MoniFDT.001", Global_CI)
        m_blnCanceled = False
    End Sub

    ''' <summary>
    ''' No connection check is made here. The cancel flag is cleared, so an instance that was
    ''' canceled earlier can run again. A failure to start raises evtEnd without setting a process
    ''' message.
    ''' </summary>
    Friend Sub Start()
        Try
            m_blnCanceled = False
            m_BGW = New BackgroundWorker
            m_BGW.RunWorkerAsync()
        Catch ex As Exception
            m_BGW = Nothing
            RaiseEvent evtEnd(Me)
        End Try
    End Sub

    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        ' Dispatches to the multi-scan routine, which reports the number of scans along with each
        ' data block.
        BGW_DoWork_N(sender, e)
    End Sub
    Private Sub BGW_DoWork_1(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim bytData(0) As Byte

        Try
            ' Resetting first means the reads that follow begin from a fresh monitor state.
            m_cDraCtrl.FDT_MoniReset()

            Do While True
                If m_blnCanceled = True Then Exit Do

                Select Case m_nFlagMoni
                    Case 0
                        Dim nRet As Integer
                        nRet = m_cDraCtrl.FDT_GetMoni(bytData)
                        ' Only a positive return from FDT_GetMoni raises the event. Zero or a
                        ' negative value just moves on to the next pass.
                        If nRet > 0 Then
                            RaiseEvent evtSetMoniValue1(Me, bytData)
                        End If
                    Case 1

                    Case Else

                End Select

                Thread.Sleep(10)
            Loop

            If m_blnCanceled = True Then Throw New Exception("CANCEL")

            e.Result = "OK"

        Catch ex As Exception

            e.Result = ex.Message
        End Try
    End Sub

    Private Sub BGW_DoWork_N(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim bytData(0) As Byte
        ' FDT_GetMoni supplies this count together with the data, and it is forwarded so listeners
        ' can split the block by scan.
        Dim nNumOfScan As Integer

        Try
            m_cDraCtrl.FDT_MoniReset()

            Do While True
                If m_blnCanceled = True Then Exit Do

                Select Case m_nFlagMoni
                    Case 0
                        Dim nRet As Integer
                        nRet = m_cDraCtrl.FDT_GetMoni(nNumOfScan, bytData)
                        ' A return of 0 or less skips the event, so listeners only see reads that
                        ' produced data.
                        If nRet > 0 Then
                            RaiseEvent evtSetMoniValueN(Me, nNumOfScan, bytData)
                        End If
                    Case 1

                    Case Else

                End Select

                ' This loop pauses 1 ms per pass, compared with 10 ms in the single form.
                Thread.Sleep(1)
            Loop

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
                ' While blnMeas is True, the error text is not shown, and the connection shared
                ' with the measurement stays open.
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

End Class
