' Holds shared state for checking received FDT records: a hole flag that clsSetArray raises when
' data numbers skip, and a file count that keeps its first non-negative assignment.
Option Explicit On
Option Strict On

Public Class clsCheckFDT
    Implements IDisposable
    ' Flag: Has Dispose already been called?
    Protected m_blnDisposed As Boolean = False
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Public Sub New()
        m_blnDetectHole = False
        m_nCount_File = -1
    End Sub

    Property blnDetectHole As Boolean
        Get
            Return m_blnDetectHole
        End Get
        Set(value As Boolean)
            m_blnDetectHole = value
        End Set
    End Property
    Private m_blnDetectHole As Boolean

    Property nCount_File As Integer
        Get
            Return m_nCount_File
        End Get
        Set(value As Integer)
            ' The constructor's -1 leaves the count open, so the first value of zero or more
            ' sticks and later sets are ignored; assigning a negative value keeps it open.
            If m_nCount_File < 0 Then
                m_nCount_File = value
            End If
        End Set
    End Property
    Private m_nCount_File As Integer
End Class
