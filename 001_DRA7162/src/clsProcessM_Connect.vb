''' <summary>
''' Opens the instrument interface and marks the connection as up. Any failure is stored as the
''' process message instead, and evtEnd is raised in both cases.
''' </summary>
Public Class clsProcessM_Connect
    Inherits clsProcessM


    Friend Event evtEnd(ByVal sender As Object)


    Public Sub New()
        m_sProcessName = m_cLocRM.GetString("clsProcessM_Connect.001", Global_CI)

    End Sub

    Friend Sub Start()
        Try
            m_cDraCtrl.OpenIf()
            m_cDraCtrl.blnConnect = True

        Catch ex As Exception
            m_sProcessMsg = SetText_Error(ex.Message)
        End Try
        RaiseEvent evtEnd(Me)
    End Sub

End Class
