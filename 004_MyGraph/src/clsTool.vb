' Measures text size with GDI+ and finds what share of a font's line spacing is ascent; each
' method creates and disposes its own GDI+ objects, so calls are independent.
Imports System.Drawing

Public Class clsTool
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False

    ''' <summary>
    ''' Dispose only sets the flag and suppresses finalization, so a second call does nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' The whole string is one measurable range laid out inside tRect, so wrapping within that
    ''' rectangle shapes the returned width and height.
    ''' </summary>
    Friend Function GetStringSizeF(ByVal Gr As Graphics, ByVal tRect As Rectangle, ByVal cFont As Font, ByVal s As String) As SizeF
        Dim sf As New StringFormat
        Dim r(0) As CharacterRange
        r(0) = New CharacterRange(0, s.Length)
        sf.SetMeasurableCharacterRanges(r)
        Dim rg() As Region = Gr.MeasureCharacterRanges(s, cFont, tRect, sf)
        ' With one range there is exactly one region, whose bounds become the size before the
        ' regions are freed.
        GetStringSizeF = New SizeF(rg(0).GetBounds(Gr).Width, rg(0).GetBounds(Gr).Height)
        For Each reg As Region In rg
            reg.Dispose()
        Next
        sf.Dispose()
    End Function

    Friend Function GetStringSizeF(ByVal Gr As Graphics, ByVal cFont As Font, ByVal s As String) As SizeF
        Dim sf As New StringFormat
        Dim r(0) As CharacterRange
        r(0) = New CharacterRange(0, s.Length)
        sf.SetMeasurableCharacterRanges(r)
        ' The layout area is the graphics object's current clip bounds instead of a given
        ' rectangle.
        Dim rg() As Region = Gr.MeasureCharacterRanges(s, cFont, Gr.ClipBounds, sf)
        GetStringSizeF = New SizeF(rg(0).GetBounds(Gr).Width, rg(0).GetBounds(Gr).Height)
        For Each reg As Region In rg
            reg.Dispose()
        Next
        sf.Dispose()
    End Function

    Friend Function GetAscentRatio(ByVal cFont As Font) As Single
        Dim fmFamily As New FontFamily(cFont.Name)
        Dim fSpacing As Integer = fmFamily.GetLineSpacing(cFont.Style)
        Dim fCellAscent As Integer = fmFamily.GetCellAscent(cFont.Style)
        Dim fCellDescent As Integer = fmFamily.GetCellDescent(cFont.Style)
        ' Both values are in font design units, so the ratio does not depend on font size; ascent
        ' 1800 over spacing 2400 gives 0.75.
        GetAscentRatio = CSng(fCellAscent / fSpacing)
        fmFamily.Dispose()
    End Function
End Class
