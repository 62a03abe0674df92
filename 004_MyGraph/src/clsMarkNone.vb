' Mark style that draws nothing, taking every member from clsMarkBase.
Option Strict On
Option Explicit On

Public Class clsMarkNone
    Inherits clsMarkBase

    Sub New()
    End Sub

End Class
