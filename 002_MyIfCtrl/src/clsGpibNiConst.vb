Option Explicit On
Option Strict On

''' <summary>
''' GPIB向けの定数を設定するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsGpibNiConst
    Inherits clsGpibConst

    ''' <summary>
    ''' Codes offered to the user. Through GetTimeOutString they read NONE, 1s, 3s, 10s, 30s and
    ''' 100s.
    ''' </summary>
    Private m_nTimeoutValueArray() As Integer = {0, 11, 12, 13, 14, 15}

    Public Sub New()

    End Sub
    ''' <summary>
    '''ユーザーが選べるタイムアウト値のプロパティです。
    ''' </summary>
    ''' <returns>Integer Array</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property nTimeoutValueArray() As Integer()
        Get
            ' Returns the array itself, so a caller that changes an element changes it for every
            ' later reader.
            Return m_nTimeoutValueArray
        End Get
    End Property
    ''' <summary>
    '''タイムアウト文字列を取得します。
    ''' </summary>
    ''' <param name="n">タイムアウト番号</param>
    ''' <returns>タイムアウト文字列</returns>
    ''' <remarks></remarks>
    Public Function GetTimeOutString(ByVal n As Integer) As String
        ' Codes 0 to 17 follow the NI-488.2 timeout constants, from no timeout through 10us up to
        ' 1000s. Codes outside 0 to 17 return an empty string.
        Select Case n
            Case 0 'NONE
                Return "NONE"
            Case 1  '10us Ver.1.6 fixed
                Return "10us"
            Case 2  '30us Ver.1.6 fixed
                Return "30us"
            Case 3  '100us Ver.1.6 fixed
                Return "100us"
            Case 4  '300us Ver.1.6 fixed
                Return "300us"
            Case 5  '1ms Ver.1.6 fixed
                Return "1ms"
            Case 6  '3ms Ver.1.6 fixed
                Return "3ms"
            Case 7  '10ms Ver.1.6 fixed
                Return "10ms"
            Case 8  '30ms Ver.1.6 fixed
                Return "30ms"
            Case 9  '100ms Ver.1.6 fixed
                Return "100ms"
            Case 10  '300ms Ver.1.6 fixed
                Return "300ms"
            Case 11  '1s Ver.1.6 fixed
                Return "1s"
            Case 12  '3s Ver.1.6 fixed
                Return "3s"
            Case 13  '10s Ver.1.6 fixed
                Return "10s"
            Case 14 '30s Ver.1.6 fixed
                Return "30s"
            Case 15  '100s Ver.1.6 fixed
                Return "100s"
            Case 16  '300s Ver.1.6 fixed
                Return "300s"
            Case 17  '1000s Ver.1.6 fixed
                Return "1000s"
            Case Else 'Default setting
                Return String.Empty
        End Select
    End Function
    ''' <summary>
    '''タイムアウト文字列からタイムアウト番号を取得します。
    ''' </summary>
    ''' <param name="s">タイムアウト文字列</param>
    ''' <returns>タイムアウト番号</returns>
    ''' <remarks></remarks>
    Public Function GetTimeOutNumber(ByVal s As String) As Integer
        ' Labels are looked up through GetTimeOutString so the text lives in one place. Comparison
        ' is case-sensitive; an unmatched string returns Integer's default 0, which reads as NONE.
        If s = GetTimeOutString(0) Then
            Return 0
        ElseIf s = GetTimeOutString(1) Then
            Return 1
        ElseIf s = GetTimeOutString(2) Then
            Return 2
        ElseIf s = GetTimeOutString(3) Then
            Return 3
        ElseIf s = GetTimeOutString(4) Then
            Return 4
        ElseIf s = GetTimeOutString(5) Then
            Return 5
        ElseIf s = GetTimeOutString(6) Then
            Return 6
        ElseIf s = GetTimeOutString(7) Then
            Return 7
        ElseIf s = GetTimeOutString(8) Then
            Return 8
        ElseIf s = GetTimeOutString(9) Then
            Return 9
        ElseIf s = GetTimeOutString(10) Then
            Return 10
        ElseIf s = GetTimeOutString(11) Then
            Return 11
        ElseIf s = GetTimeOutString(12) Then
            Return 12
        ElseIf s = GetTimeOutString(13) Then
            Return 13
        ElseIf s = GetTimeOutString(14) Then
            Return 14
        ElseIf s = GetTimeOutString(15) Then
            Return 15
        ElseIf s = GetTimeOutString(16) Then
            Return 16
        ElseIf s = GetTimeOutString(17) Then
            Return 17
        End If
    End Function
End Class
