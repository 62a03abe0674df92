' Splits a stream of byte chunks into output whose length is always a whole multiple of the
' constructor's size, and holds back the remainder for the front of the next call: with multiple
' 4, 2 bytes held and 7 new, 8 go out and 1 is held.
Option Explicit On
Option Strict On

Public Class clsSetArrayMultiple
    Public Sub New(ByVal nMultipleNum As Integer)
        m_nMultipleNum = nMultipleNum
    End Sub

    Private m_nMultipleNum As Integer
    Private m_bytRest(0) As Byte
    Private m_nCountRest As Integer = 0

    Public Sub SetArrayLength(ByRef bytIn() As Byte, ByVal nCount As Integer, ByRef bytOut() As Byte)
        Dim nNum As Integer
        nNum = m_nCountRest + nCount
        Dim nSize As Integer = (nNum \ m_nMultipleNum) * m_nMultipleNum
        ReDim bytOut(nNum - 1)
        Array.Copy(m_bytRest, 0, bytOut, 0, m_nCountRest)
        Array.Copy(bytIn, 0, bytOut, m_nCountRest, nCount)
        m_nCountRest = nNum - nSize
        If m_nCountRest <> 0 Then
            ReDim m_bytRest(m_nCountRest - 1)
            Array.Copy(bytOut, nSize, m_bytRest, 0, m_nCountRest)
        End If
        Array.Resize(bytOut, nSize)
    End Sub
End Class
