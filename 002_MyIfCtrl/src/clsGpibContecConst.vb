' Empty subclass of clsGpibConst that inherits all its constants and conversions unchanged.
Option Explicit On
Option Strict On

''' <summary>
''' GPIB向けの定数を設定するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsGpibContecConst
    Inherits clsGpibConst

    Public Sub New()

    End Sub


End Class
