' Square marks drawn on the given rectangle. The plain style outlines it with the set outline
' width, and the filled style outlines with one pixel and then fills. FillRectangle covers one
' pixel less than the outline, so the outline supplies the right and bottom edges.
Option Strict On
Option Explicit On

Public Class clsMarkRectangle
    Inherits clsMarkBase

    Sub New()
    End Sub

    Protected Friend Overrides Sub Draw(ByVal gr As Graphics, ByVal Rect As Rectangle)
        Dim p1 As Pen
        p1 = New Pen(m_MarkColor, CSng(m_MarkOutlineWidth))
        gr.DrawRectangle(p1, Rect)
        p1.Dispose()
    End Sub
End Class

Public Class clsMarkRectangleFill
    Inherits clsMarkBase

    Sub New()
    End Sub

    Protected Friend Overrides Sub Draw(ByVal gr As Graphics, ByVal Rect As Rectangle)
        Dim p1 As Pen
        Dim b1 As SolidBrush

        p1 = New Pen(m_MarkColor, 1)
        b1 = New SolidBrush(m_MarkColor)
        gr.DrawRectangle(p1, Rect)
        gr.FillRectangle(b1, Rect)
        p1.Dispose()
        b1.Dispose()
    End Sub
End Class
