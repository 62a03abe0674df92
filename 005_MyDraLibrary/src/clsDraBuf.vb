' Keeps a circular byte buffer, 36,000,000 bytes unless SetBuf picks another size, pinned by a
' GCHandle so the garbage collector cannot move it. SetData writes incoming bytes at nIndexData
' and wraps to the start. Callers read spans back with GetData, given start and end indexes, or
' with GetData_Length, given an end index and a length; both handle spans that cross the end.
' Dispose releases the pin.
Option Explicit On
Option Strict On

Public Class clsDraBuf
    Implements IDisposable
    ' Flag: Has Dispose already been called?
    Protected m_blnDisposed As Boolean = False
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            m_blnDisposed = True
            ResetBuf()
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Public Sub New()
        m_nBufSize = DEF_BUFSIZE_DEFAULT
        m_nIndexData = 0
        SetBuf(m_nBufSize)
    End Sub
    Private Const DEF_BUFSIZE_DEFAULT As Integer = 36000000
    Private m_tGCHandle As Runtime.InteropServices.GCHandle

    ''' <summary>
    ''' Any existing pin is freed before the array is replaced, because a GCHandle stays bound to
    ''' the array it was allocated for; the write index is not reset here.
    ''' </summary>
    Friend Sub SetBuf(ByVal nBufSize As Integer)
        m_nBufSize = nBufSize
        ResetBuf()
        ReDim m_bytData(m_nBufSize - 1)
        If Not m_tGCHandle.IsAllocated Then
            m_tGCHandle = Runtime.InteropServices.GCHandle.Alloc(m_bytData, Runtime.InteropServices.GCHandleType.Pinned)
        End If
    End Sub
    Friend Sub ResetBuf()
        If m_tGCHandle.IsAllocated Then m_tGCHandle.Free()
    End Sub

    Friend ReadOnly Property nIndexData() As Integer
        Get
            Return m_nIndexData
        End Get
    End Property
    Private m_nBufSize As Integer = 36000000
    Private m_nIndexData As Integer = 0
    Private m_bytData() As Byte

    Friend Sub SetData(ByRef bytInput() As Byte)
        Dim nBytSize As Integer = bytInput.Length
        Dim nSize As Integer = m_nBufSize - m_nIndexData
        ' With a 10-byte buffer and index 7, 2 bytes leave the index at 9, 3 bytes fill to the end
        ' and return it to 0, and 5 bytes put 3 at 7..9 and 2 at 0..1, leaving 2. Input longer
        ' than the whole buffer makes the second copy throw.
        Select Case nBytSize
            Case Is < nSize
                Array.Copy(bytInput, 0, m_bytData, m_nIndexData, nBytSize)
                m_nIndexData += bytInput.Length
            Case Is = nSize
                Array.Copy(bytInput, 0, m_bytData, m_nIndexData, nBytSize)
                m_nIndexData = 0
            Case Is > nSize
                Array.Copy(bytInput, 0, m_bytData, m_nIndexData, nSize)
                Array.Copy(bytInput, nSize, m_bytData, 0, nBytSize - nSize)
                m_nIndexData = nBytSize - nSize
        End Select
    End Sub

    ''' <summary>
    ''' Copies from nIndex1 up to but not including nIndex2, wrapping when nIndex1 is larger: with
    ''' 10 bytes, 8 and 3 give bytes 8, 9, 0, 1, 2. Equal indexes return 0 and leave bytOutput
    ''' untouched.
    ''' </summary>
    Friend Function GetData(ByRef bytOutput() As Byte, ByVal nIndex1 As Integer, ByVal nIndex2 As Integer) As Integer
        Dim nSize, nSize2 As Integer
        Select Case nIndex1
            Case Is < nIndex2
                nSize = nIndex2 - nIndex1
                ReDim bytOutput(nSize - 1)
                Array.Copy(m_bytData, nIndex1, bytOutput, 0, nSize)
            Case Is > nIndex2
                nSize = m_nBufSize - nIndex1
                nSize2 = nIndex2
                ReDim bytOutput(nSize + nSize2 - 1)
                Array.Copy(m_bytData, nIndex1, bytOutput, 0, nSize)
                Array.Copy(m_bytData, 0, bytOutput, nSize, nSize2)
            Case Else
        End Select
        Return nSize + nSize2
    End Function

    Friend Function GetData_Length(ByRef bytOutput() As Byte, ByVal nIndex2 As Integer, ByVal nLength As Integer) As Integer
        Dim nSize, nSize2, nIndex1 As Integer
        ' Steps back nLength bytes from the end index, wrapping below zero: with 10 bytes, end 2
        ' and length 5 start at 7. A length of 0, or of the full buffer, makes both indexes equal,
        ' so 0 is returned.
        nIndex1 = nIndex2 - nLength
        If nIndex1 < 0 Then
            nIndex1 = m_nBufSize + nIndex1
        End If
        Select Case nIndex1
            Case Is < nIndex2
                nSize = nIndex2 - nIndex1
                ReDim bytOutput(nSize - 1)
                Array.Copy(m_bytData, nIndex1, bytOutput, 0, nSize)
            Case Is > nIndex2
                nSize = m_nBufSize - nIndex1
                nSize2 = nIndex2
                ReDim bytOutput(nSize + nSize2 - 1)
                Array.Copy(m_bytData, nIndex1, bytOutput, 0, nSize)
                Array.Copy(m_bytData, 0, bytOutput, nSize, nSize2)
            Case Else
        End Select
        Return nSize + nSize2
    End Function
End Class
