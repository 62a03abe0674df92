' Triangle marks whose vertices come from their own size, set through sizMark, rather than from
' the rectangle's size; only the rectangle's top-left corner is used. The plain style outlines
' with the set width, and the filled style outlines with one pixel and then fills.
Option Strict On
Option Explicit On
Imports System.Drawing

Public Class clsMarkTriangle
    Inherits clsMarkBase

    Private points(2) As Point

    Private sizMarkD As Integer
    Private sizMarkDH As Integer

    Sub New()
    End Sub

    ''' <summary>
    ''' Stores D = size - 1 and DH = D \ 2. Until this is set, both are 0 and all three vertices
    ''' meet at the corner.
    ''' </summary>
    Protected Friend Overrides WriteOnly Property sizMark() As Integer
        Set(ByVal Value As Integer)
            sizMarkD = Value - 1
            sizMarkDH = sizMarkD \ 2
        End Set
    End Property

    Protected Friend Overrides Sub Draw(ByVal gr As Graphics, ByVal Rect As Rectangle)
        ' Apex at the top centre, base along the bottom: size 9 gives (Left+4, Top), (Left+8,
        ' Top+8) and (Left, Top+8).
        points(0) = New Point(Rect.Left + sizMarkDH, Rect.Top)
        points(1) = New Point(Rect.Left + sizMarkD, Rect.Top + sizMarkD)
        points(2) = New Point(Rect.Left, Rect.Top + sizMarkD)

        Dim p1 As Pen
        p1 = New Pen(m_MarkColor, CSng(m_MarkOutlineWidth))
        gr.DrawPolygon(p1, points)
        p1.Dispose()

    End Sub
End Class

Public Class clsMarkTriangleFill
    Inherits clsMarkBase

    Private points(2) As Point

    Private sizMarkD As Integer
    Private sizMarkDH As Integer

    Sub New()
    End Sub

    Protected Friend Overrides WriteOnly Property sizMark() As Integer
        Set(ByVal Value As Integer)
            sizMarkD = Value - 1
            sizMarkDH = sizMarkD \ 2
        End Set
    End Property

    Protected Friend Overrides Sub Draw(ByVal gr As Graphics, ByVal Rect As Rectangle)
        points(0) = New Point(Rect.Left + sizMarkDH, Rect.Top)
        points(1) = New Point(Rect.Left + sizMarkD, Rect.Top + sizMarkD)
        points(2) = New Point(Rect.Left, Rect.Top + sizMarkD)

        Dim p1 As Pen
        Dim b1 As SolidBrush
        p1 = New Pen(m_MarkColor, 1)
        b1 = New SolidBrush(m_MarkColor)
        gr.DrawPolygon(p1, points)
        gr.FillPolygon(b1, points)
        p1.Dispose()
        b1.Dispose()
    End Sub
End Class
