''' <summary>
''' 機種に依らない定数集（clsConstDraの基底）。ON/OFF、小数点位置、DRAバージョンの文字列変換。
''' </summary>
Public Class clsConst

#Region " 定数 "

    Public Enum eOnOff
        OFF = 0
        [ON] = 1
        nEmpty = -1
    End Enum

#End Region

#Region " メソッド "
    ' ****************************************************************************************
    ' *** ON/OFF
    ' ****************************************************************************************
    Public Function GetOnOffString(ByVal n As Integer) As String
        Select Case n
            Case eOnOff.OFF : GetOnOffString = "OFF"
            Case eOnOff.ON : GetOnOffString = "ON"
            Case Else : GetOnOffString = String.Empty
        End Select
    End Function

    ''' <summary>
    ''' "OFF" gives 0 and "ON" gives 1; any other text gives nEmpty (-1).
    ''' </summary>
    Public Function GetOnOffNumber(ByVal s As String) As Integer
        Select Case s
            Case GetOnOffString(eOnOff.OFF) : GetOnOffNumber = eOnOff.OFF
            Case GetOnOffString(eOnOff.ON) : GetOnOffNumber = eOnOff.ON
            Case Else : GetOnOffNumber = eOnOff.nEmpty
        End Select
    End Function

    ' ****************************************************************************************
    ' *** 小数点位置（0～5）
    ' ****************************************************************************************
    ''' <summary>
    ''' Seven characters with n # marks after the point: 0 gives "#######", 2 gives "####.##".
    ''' </summary>
    Public Function GetDPointString(ByVal n As Integer) As String
        Select Case n
            Case 0 : GetDPointString = "#######"
            Case 1 To 5 : GetDPointString = New String("#"c, 6 - n) & "." & New String("#"c, n)
            Case Else : GetDPointString = String.Empty
        End Select
    End Function

    Public Function GetDPointNumber(ByVal s As String) As Integer
        GetDPointNumber = -1
        For n As Integer = 0 To 5
            If s = GetDPointString(n) Then Return n
        Next
    End Function

    ''' <summary>
    ''' For example, "#######, #####.#, ####.##, ###.###, ##.####, #.#####".
    ''' </summary>
    Public Function GetDPointString() As String
        GetDPointString = GetDPointString(0) ' *** 最初の要素
        For n As Integer = 1 To 5
            GetDPointString &= ", " & GetDPointString(n)
        Next
    End Function

    ''' <summary>
    ''' Numeric format for monitor values: "0" followed by n zeros after the point, so 3 gives "0.000".
    ''' </summary>
    Public Function GetDPointStringForMoni(ByVal n As Integer) As String
        Select Case n
            Case 0 : GetDPointStringForMoni = "0"
            Case 1 To 5 : GetDPointStringForMoni = "0." & New String("0"c, n)
            Case Else : GetDPointStringForMoni = String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Decimal places needed to show a time of the given step in seconds (0 to 5). For example,
    ''' 1 gives 0, 0.5 gives 1 and 0.0001 gives 4.
    ''' </summary>
    Public Function GetDPoint(ByVal sngSec As Single) As Integer
        Dim dbl As Double = CDbl(CDec(sngSec))
        For n As Integer = 0 To 4
            If Math.Abs(dbl * 10 ^ n - Math.Round(dbl * 10 ^ n)) < 0.000001 Then Return n
        Next
        Return 5
    End Function

    ' ****************************************************************************************
    ' *** DRAバージョン
    ' ****************************************************************************************
    ''' <summary>
    ''' The VER reply is the version text; only its first comma field is kept, trimmed, because the
    ''' versions are stored as a comma list (DRA_VER).
    ''' </summary>
    Public Function GetDraVersionString(ByVal s As String) As String
        If String.IsNullOrEmpty(s) Then Return String.Empty
        Return s.Split(","c)(0).Trim()
    End Function
#End Region

End Class
