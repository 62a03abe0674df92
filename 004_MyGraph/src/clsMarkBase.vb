' Base for the mark drawers. It stores the color and outline width, but its size setter ignores
' the value and its Draw draws nothing, so a subclass that overrides neither, such as clsMarkNone,
' draws no mark.
Option Strict On
Option Explicit On

Public Class clsMarkBase

    Protected m_MarkColor As Color
    Protected m_MarkOutlineWidth As Integer

    Sub New()
    End Sub
    Protected Friend Overridable WriteOnly Property sizMark() As Integer
        Set(ByVal Value As Integer)

        End Set
    End Property

    Protected Friend Overridable WriteOnly Property MarkColor() As Color
        Set(ByVal Value As Color)
            m_MarkColor = Value
        End Set
    End Property

    Protected Friend Overridable WriteOnly Property MarkOutlineWidth() As Integer
        Set(ByVal Value As Integer)
            m_MarkOutlineWidth = Value
        End Set
    End Property

    Protected Friend Overridable Sub Draw(ByVal gr As Graphics, ByVal Rect As Rectangle)

    End Sub
End Class
