Option Explicit On
Option Strict On


''' <summary>
'''被測定装置類を一元管理するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsUsbCond
    Inherits clsIfCond

    ''' <summary>
    '''コンストラクタ．
    ''' </summary>
    Public Sub New()
        ' USB settings add nothing beyond the name and delimiter, so CopyProperties does nothing
        ' and EqualProperties always returns True.
        m_sInstrumentName = String.Empty
        ' 0 is eDelim.nCrLf.
        m_nDelim = 0 'CRLF: clsSocket.Delimと同じ並び
    End Sub
    ''' <summary>
    '''対象機器のプロパティをすべてコピーします．
    ''' </summary>
    ''' <param name="c">clsUsbCond</param>
    ''' <remarks></remarks>
    Public Sub CopyProperties(ByVal c As clsUsbCond)
    End Sub
    ''' <summary>
    '''対象機器のプロパティをすべて比較します．
    ''' </summary>
    ''' <param name="c">clsUsbCond</param>
    ''' <returns>True: 同じ, False:異なる　</returns>
    ''' <remarks></remarks>
    Public Function EqualProperties(ByVal c As clsUsbCond) As Boolean
        Return True
    End Function
    ''' <summary>
    '''対象機器のプロパティをtoolTip向け文字列に変換して返します．
    ''' </summary>
    ''' <returns>toolTip向け文字列</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetToolTipText() As String
        ' There are no settings to show, so the tooltip is always empty.
        Dim sBuf As String = String.Empty
        Return sBuf
    End Function
End Class
