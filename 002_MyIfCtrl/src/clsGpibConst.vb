Option Explicit On
Option Strict On

''' <summary>
''' GPIB向けの定数を設定するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsGpibConst
    Inherits clsIfConst

    ''' <summary>
    '''This constant is related to GetAddressString and GetAddressNumber.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eAddress
        ''' <summary>
        ''' Lower and upper GPIB address bounds offered to callers of this class.
        ''' </summary>
        Lower = 1
        Upper = 31
    End Enum

    Public Sub New()
    End Sub

End Class
