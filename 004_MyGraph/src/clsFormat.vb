' Builds .NET numeric format strings for axis labels, either from a fixed decimal count or from
' the decimal exponent of a clsScale's step, max and min.
Imports MyData

Public Class clsFormat
  Implements IDisposable

  Protected m_blnDisposed As Boolean = False

  Public Sub Dispose() Implements System.IDisposable.Dispose

    If m_blnDisposed = False Then
      m_blnDisposed = True
      GC.SuppressFinalize(Me)
    End If

  End Sub


  ''' <summary>
  ''' nPoint -1 means choose automatically. Values 0 to 7 give that many decimals, and anything else
  ''' falls back to scientific notation. A step of 0.05 has exponent -2 and gives "0.00".
  ''' </summary>
  Protected Friend Function GetFormat(ByVal nPoint As Integer, cScale As clsScale) As String

    If nPoint = -1 Then

      Dim nExpN As Integer
      nExpN = GetExpN(cScale.sngStep)
      ' An exponent of 7 on the step defers to the larger exponent of max and min.
      If nExpN = 7 Then
        nExpN = Math.Max(GetExpN(cScale.sngMax), GetExpN(cScale.sngMin))
      End If

      Select Case nExpN

        Case 7, 6, 5, 4, 3, 2, 1, 0 : Return "0"
        Case -1 : Return "0.0"
        Case -2 : Return "0.00"
        Case -3 : Return "0.000"
        Case -4 : Return "0.0000"
        Case -5 : Return "0.00000"
        Case -6 : Return "0.000000"
        Case -7 : Return "0.0000000"
        Case Else : Return "0.000E-0" '保険

      End Select
    End If

    Select Case nPoint

      Case 0 : Return "0"
      Case 1 : Return "0.0"
      Case 2 : Return "0.00"
      Case 3 : Return "0.000"
      Case 4 : Return "0.0000"
      Case 5 : Return "0.00000"
      Case 6 : Return "0.000000"
      Case 7 : Return "0.0000000"
      Case Else : Return "0.000E-0" '保険

    End Select

  End Function

  ''' <summary>
  ''' Reads the power of ten from the exponential text of d by parsing what follows the last "E", so
  ''' 0.05 gives -2 and 1234 gives 3.
  ''' </summary>
  Private Function GetExpN(ByVal d As Double) As Integer
    Dim s As String = d.ToString("E000")
    Dim n As Integer = s.LastIndexOf("E"c)
    Return Integer.Parse(s.Substring(n + 1))
  End Function


End Class
