' Wraps a ReaderWriterLock's writer lock as an exclusive lock, which is taken with Lock or
' Lock_Once and released with UnLock by the same thread.
Imports System.Threading

Public Class clsThreadLock
    Implements IDisposable
#Region " IDisposable Support "
    ' 重複する呼び出しを検出するには
    Protected m_blnDisposed As Boolean = False

    Public Sub Dispose() Implements IDisposable.Dispose

        If Me.m_blnDisposed = False Then
            'ここに解放処理を記述
            Me.m_blnDisposed = True

            GC.SuppressFinalize(Me)
        End If

    End Sub
#End Region

    Private m_rwLock As New ReaderWriterLock()

    Friend Sub Lock()
        Dim blnLocked As Boolean = False
        Do While Not blnLocked
            blnLocked = Lock_Once()
            ' The sleep follows every attempt, including a successful one. With a timeout of -1
            ' (wait forever), an attempt fails only by throwing.
            Thread.Sleep(5)
        Loop
    End Sub

    Friend Function Lock_Once() As Boolean
        Try
            m_rwLock.AcquireWriterLock(-1)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each successful Lock needs one matching UnLock, and releasing from a thread that does not
    ''' hold the writer lock throws.
    ''' </summary>
    Friend Sub UnLock()
        m_rwLock.ReleaseWriterLock()
    End Sub

End Class
