' Holds one legend row: n display strings and a parallel array of Short flags, both indexed 0 to n
' - 1. clsExplanatoryTextCollection creates each row with n = 6 and indexes it with its eText
' values.
Imports System.Math
Public Class clsExplanatoryText
  Implements IDisposable
  '****************************************************************************************************
  Protected m_blnDisposed As Boolean = False

  Public Sub Dispose() Implements IDisposable.Dispose
    If (m_blnDisposed = False) Then
      m_blnDisposed = True

      GC.SuppressFinalize(Me)
    End If

  End Sub

  Private m_sText() As String
  Private m_shortFlag() As Short

  Public Sub New(ByVal n As Integer)
    ReDim m_sText(0 To n - 1)
    ' Of these flags, the collection writes only the one at slot eText.nCh.
    ReDim m_shortFlag(0 To n - 1)  'flag arm => text color
  End Sub

  Public Property sText() As String()
    Get
      Return m_sText
    End Get
    Set(ByVal value() As String)
      m_sText = value
    End Set
  End Property

  Public Property shortFlag() As Short()
    Get
      Return m_shortFlag
    End Get
    Set(ByVal value() As Short)
      m_shortFlag = value
    End Set
  End Property

End Class
