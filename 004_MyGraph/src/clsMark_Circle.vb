' Circle marks drawn inside the given rectangle. The plain style outlines it with the set outline
' width. The filled style outlines with a fixed one-pixel pen and then fills with the same color.
Option Strict On
Option Explicit On

Public Class clsMarkCircle
    Inherits clsMarkBase

    Sub New()
    End Sub

    Protected Friend Overrides Sub Draw(ByVal gr As Graphics, ByVal Rect As Rectangle)
        Dim p1 As Pen
        p1 = New Pen(m_MarkColor, CSng(m_MarkOutlineWidth))
        gr.DrawEllipse(p1, Rect)
        p1.Dispose()
    End Sub
End Class

Public Class clsMarkCircleFill
    Inherits clsMarkBase

    Sub New()
    End Sub

    Protected Friend Overrides Sub Draw(ByVal gr As Graphics, ByVal Rect As Rectangle)
        Dim p1 As Pen
        Dim b1 As SolidBrush

        p1 = New Pen(m_MarkColor, 1) 'OutlineWidth=1
        b1 = New SolidBrush(m_MarkColor)
        gr.DrawEllipse(p1, Rect)
        gr.FillEllipse(b1, Rect)
        p1.Dispose()
        b1.Dispose()
    End Sub
End Class
