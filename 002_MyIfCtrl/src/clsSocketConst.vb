Option Explicit On
Option Strict On

''' <summary>
''' Socket向けの定数を設定するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsSocketConst
    Inherits clsIfConst


    ''' <summary>
    '''IP4アドレスを表す文字列を取得します。
    ''' </summary>
    ''' <param name="IP4">IP4アドレスを表す数値</param>
    ''' <returns>IP4アドレスを表す文字列 (例, "111.222.333.444")</returns>
    ''' <remarks></remarks>
    Public Function GetIP4String(ByVal IP4() As Integer) As String
        Dim sBuf As String = IP4(0).ToString
        For i As Integer = 1 To IP4.Length - 1
            sBuf &= "." & IP4(i).ToString
        Next
        Return sBuf
    End Function
    ''' <summary>
    '''IP4アドレスを表す文字列からIP4アドレスを表す数値を取得します。
    ''' </summary>
    ''' <param name="s">IP4アドレスを表す文字列 (例, "111.222.333.444")</param>
    ''' <param name="IP4">IP4アドレスを表す数値</param>
    ''' <returns>0:正常, -1: 異常</returns>
    ''' <remarks></remarks>
    Public Function GetIP4Number(ByVal s As String, ByRef IP4() As Integer) As Integer
        ' The caller sizes IP4, and only that many parts are read. Too few parts or a non-numeric
        ' part returns -1, with earlier elements already written. Split runs outside the Try, so
        ' null s throws.
        Dim sBuf() As String = s.Split(New Char() {"."c})
        Try
            For i As Integer = 0 To IP4.Length - 1
                IP4(i) = Integer.Parse(sBuf(i))
            Next
            Return 0
        Catch
            Return -1
        End Try
    End Function

    Public Sub New()
    End Sub

End Class
