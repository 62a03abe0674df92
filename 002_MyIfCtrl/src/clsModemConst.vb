Option Explicit On
Option Strict On

''' <summary>
''' Modem向けの定数を設定するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsModemConst
    Inherits clsRsConst

    ''' <summary>
    ''' Adds nothing to clsRsConst; modem links reuse the serial codes and labels.
    ''' </summary>
    Public Sub New()

    End Sub

End Class
