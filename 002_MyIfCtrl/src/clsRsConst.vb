' Converts RS-232C and modem settings between stored index numbers, display strings and the
' numeric values a serial port needs. Each setting has an enum of indexes, a String function from
' index to text, and a Number function from text back to index. Baud rate and data length also
' have a Value function that parses the string into a number. GetStopBitNumber and
' GetFlowCtrlNumber compare against their own String function, so changing a label changes what
' they accept. Number functions that find no match return the Integer default 0.
Option Explicit On
Option Strict On

''' <summary>
''' RS-232C, Modem向けの定数を設定するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsRsConst
    Inherits clsIfConst

    ''' <summary>
    '''This constant is related to GetBaudRateString and GetBaudRateNumber.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eBaudRate
        ''' <summary>
        ''' Indexes in ascending speed order, not the rates themselves; GetBaudRateString turns 3
        ''' into "9600".
        ''' </summary>
        n1200 = 0
        n2400 = 1
        n4800 = 2
        n9600 = 3
        n14400 = 4
        n19200 = 5
        n28800 = 6
        ''' <summary>
        ''' nCount is the number of real entries, usable as the loop bound when filling a list.
        ''' </summary>
        nCount = 7
    End Enum
    ''' <summary>
    '''This constant is related to GetParityString and GetPartyNumber.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eParity
        ''' <summary>
        ''' The same 0/1/2 numbers are hard-coded in GetParityString, GetParityNumber and
        ''' clsRsCtrl.SetCond, so all four must change together.
        ''' </summary>
        nNone = 0
        nOdd = 1
        nEven = 2
        nCount = 3
    End Enum
    ''' <summary>
    '''This constant is related to GetLengthString and GetPartyNumber.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eLength
        ''' <summary>
        ''' Index, not bit count: n7 is 0 and maps to "7", n8 is 1 and maps to "8".
        ''' </summary>
        n7 = 0
        n8 = 1
        nCount = 2
    End Enum
    ''' <summary>
    '''This constant is related to GetStopBitString and GetStopBitNumber.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eStopBit
        ''' <summary>
        ''' n1p5 is the 1.5 stop bit setting; clsRsCtrl.SetCond maps 0, 1 and 2 to SerialPort
        ''' StopBits One, OnePointFive and Two.
        ''' </summary>
        n1p0 = 0
        n1p5 = 1
        n2p0 = 2
        nCount = 3
    End Enum
    ''' <summary>
    '''This constant is related to GetFlowCtrlString and GetFlowCtrlNumber.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eFlowCtrl
        ''' <summary>
        ''' clsRsCtrl.SetCond maps these to Handshake.None, XOnXOff, RequestToSend and
        ''' RequestToSendXOnXOff.
        ''' </summary>
        nNone = 0
        nXonXoff = 1
        nRtsCts = 2
        nRtsCts_XonXoff = 3
        nCount = 4
    End Enum

    Public Sub New()

    End Sub

    ''' <summary>
    '''ポート名を取得します。
    ''' </summary>
    ''' <param name="n">ポート番号</param>
    ''' <returns>ポート名</returns>
    ''' <remarks></remarks>
    Public Function GetCommPortString(ByVal n As Integer) As String
        ' No range check, so 3 gives "COM3" and 0 or a negative number still yields a name.
        Return "COM" & n.ToString()
    End Function
    ''' <summary>
    '''ポート名からポート番号を取得します。
    ''' </summary>
    ''' <param name="s0">ポート名</param>
    ''' <returns>ポート番号</returns>
    ''' <remarks></remarks>
    Public Function GetCommPortNumber(ByVal s0 As String) As Integer
        ' Only the prefix test is case-insensitive: "com12" and "COM12" both give 12. The digits
        ' are taken from s0 as given. A name shorter than three characters makes Substring throw
        ' ArgumentOutOfRangeException. "COM" alone passes an empty string to Integer.Parse, which
        ' throws FormatException. Any other prefix returns 1.
        Dim s As String = s0.ToLower()
        If s.Substring(0, 3) = "com" Then
            Dim sSub As String = s0.Substring(3, s.Length - 3)
            Return Integer.Parse(sSub)
        Else
            Return 1
        End If
    End Function
    ''' <summary>
    '''ポート速度を表す文字列を取得します。
    ''' </summary>
    ''' <param name="n">ポート速度を表す番号</param>
    ''' <returns>ポート速度を表す文字列</returns>
    ''' <remarks></remarks>
    Public Function GetBaudRateString(ByVal n As Integer) As String
        Select Case n
            Case eBaudRate.n1200
                Return "1200"
            Case eBaudRate.n2400
                Return "2400"
            Case eBaudRate.n4800
                Return "4800"
            Case eBaudRate.n9600
                Return "9600"
            Case eBaudRate.n14400
                Return "14400"
            Case eBaudRate.n19200
                Return "19200"
            Case eBaudRate.n28800
                Return "28800"
            Case Else
                Return String.Empty
        End Select
    End Function
    ''' <summary>
    '''ポート速度を表す数値を取得します。
    ''' </summary>
    ''' <param name="n">ポート速度を表す番号</param>
    ''' <returns>ポート速度を表す数値</returns>
    ''' <remarks></remarks>
    Public Function GetBaudRateValue(ByVal n As Integer) As Integer
        ' Goes through the display string: 5 gives "19200" and then 19200. An out-of-range index
        ' gives String.Empty, and Integer.Parse throws FormatException.
        Return Integer.Parse(Me.GetBaudRateString(n))
    End Function
    ''' <summary>
    '''ポート速度を表す文字列から番号を取得します。
    ''' </summary>
    ''' <param name="s">ポート速度を表す文字列</param>
    ''' <returns>ポート速度を表す番号</returns>
    ''' <remarks></remarks>
    Public Function GetBaudRateNumber(ByVal s As String) As Integer
        ' Exact, case-sensitive match on the same strings GetBaudRateString produces; an unmatched
        ' string falls out of the Select and returns 0, the same number as n1200.
        Select Case s
            Case "1200"
                Return eBaudRate.n1200
            Case "2400"
                Return eBaudRate.n2400
            Case "4800"
                Return eBaudRate.n4800
            Case "9600"
                Return eBaudRate.n9600
            Case "14400"
                Return eBaudRate.n14400
            Case "19200"
                Return eBaudRate.n19200
            Case "28800"
                Return eBaudRate.n28800
        End Select
    End Function
    ''' <summary>
    '''Paritiを表す文字列を取得します。
    ''' </summary>
    ''' <param name="n">partyを表す番号</param>
    ''' <returns>partyを表す文字列</returns>
    ''' <remarks></remarks>
    Public Function GetParityString(ByVal n As Integer) As String
        ' The literal numbers used here follow eParity (None 0, Odd 1, Even 2), matching
        ' GetParityNumber.
        Select Case n
            Case 2
                Return "Even"
            Case 1
                Return "Odd"
            Case 0
                Return "None"
            Case Else
                Return String.Empty
        End Select
    End Function
    Public Function GetParityHeadString(ByVal n As Integer) As String
        ' Upper-case first letter of the parity name: 1 gives "Odd" and then "O". For an
        ' out-of-range index the name is empty, and Substring(0, 1) throws
        ' ArgumentOutOfRangeException.
        Return Me.GetParityString(n).Substring(0, 1).ToUpper
    End Function
    ''' <summary>
    '''Paritiを表す文字列から番号を取得します。
    ''' </summary>
    ''' <param name="s">partyを表す文字列</param>
    ''' <returns>partyを表す番号</returns>
    ''' <remarks></remarks>
    Public Function GetParityNumber(ByVal s As String) As Integer
        ' Lower-cases first, so both full names and the single letters from GetParityHeadString
        ' match: "O" becomes "o" and returns 1. Unmatched text returns 0, the None index, and
        ' Nothing throws NullReferenceException.
        Select Case s.ToLower()
            Case "e", "even"
                Return 2
            Case "o", "odd"
                Return 1
            Case "n", "none"
                Return 0
        End Select
    End Function
    ''' <summary>
    '''ビット長を表す文字列を取得します。
    ''' </summary>
    ''' <param name="n">ビット長を表す番号</param>
    ''' <returns>ビット長を表す文字列</returns>
    ''' <remarks></remarks>
    Public Function GetLengthString(ByVal n As Integer) As String
        Select Case n
            Case eLength.n7
                Return "7"
            Case eLength.n8
                Return "8"
            Case Else
                Return String.Empty
        End Select
    End Function
    ''' <summary>
    '''ビット長を表す数値を取得します。
    ''' </summary>
    ''' <param name="n">ビット長を表す番号</param>
    ''' <returns>ビット長を表す数値</returns>
    ''' <remarks></remarks>
    Public Function GetLengthValue(ByVal n As Integer) As Integer
        ' 1 gives "8" and then 8; an out-of-range index gives an empty string, and Integer.Parse
        ' throws FormatException.
        Return Integer.Parse(Me.GetLengthString(n))
    End Function
    ''' <summary>
    '''ビット長を表す文字列から番号を取得します。
    ''' </summary>
    ''' <param name="s">ビット長を表す文字列</param>
    ''' <returns>ビット長を表す番号</returns>
    ''' <remarks></remarks>
    Public Function GetLengthNumber(ByVal s As String) As Integer
        ' Unmatched text returns 0, the same number as n7.
        Select Case s
            Case "7"
                Return eLength.n7
            Case "8"
                Return eLength.n8
        End Select
    End Function
    ''' <summary>
    '''ストップビットを表す文字列を取得します。
    ''' </summary>
    ''' <param name="n">ストップビットを表す番号</param>
    ''' <returns>ストップビットを表す文字列</returns>
    ''' <remarks></remarks>
    Public Function GetStopBitString(ByVal n As Integer) As String
        Select Case n
            Case eStopBit.n1p0
                Return "1"
            Case eStopBit.n1p5
                Return "1.5"
            Case eStopBit.n2p0
                Return "2"
            Case Else
                Return String.Empty
        End Select
    End Function
    ''' <summary>
    '''ストップビットを表す文字列から番号を取得します。
    ''' </summary>
    ''' <param name="s">ストップビットを表す文字列</param>
    ''' <returns>ストップビットを表す番号</returns>
    ''' <remarks></remarks>
    Public Function GetStopBitNumber(ByVal s As String) As Integer
        ' Text must equal GetStopBitString output exactly, so "1.5" returns 1 while "1.0" matches
        ' nothing and returns 0.
        If s = Me.GetStopBitString(eStopBit.n1p0) Then
            Return eStopBit.n1p0
        ElseIf s = Me.GetStopBitString(eStopBit.n1p5) Then
            Return eStopBit.n1p5
        ElseIf s = Me.GetStopBitString(eStopBit.n2p0) Then
            Return eStopBit.n2p0
        End If
    End Function
    ''' <summary>
    '''フローコントロールを表す文字列を取得します。
    ''' </summary>
    ''' <param name="n">フローコントロールを表す番号</param>
    ''' <returns>フローコントロールを表す文字列</returns>
    ''' <remarks></remarks>
    Public Function GetFlowCtrlString(ByVal n As Integer) As String
        Select Case n
            Case eFlowCtrl.nNone
                Return "None"
            Case eFlowCtrl.nXonXoff
                Return "XOn/XOff"
            Case eFlowCtrl.nRtsCts
                Return "RTS/CTS"
            Case eFlowCtrl.nRtsCts_XonXoff
                Return "RTS/CTS & XOn/XOff"
            Case Else
                Return String.Empty
        End Select
    End Function
    ''' <summary>
    '''フローコントロールを表す文字列から番号を取得します。
    ''' </summary>
    ''' <param name="s">フローコントロールを表す文字列</param>
    ''' <returns>フローコントロールを表す番号</returns>
    ''' <remarks></remarks>
    Public Function GetFlowCtrlNumber(ByVal s As String) As Integer
        ' Case-sensitive comparison with GetFlowCtrlString output: "RTS/CTS" returns 2, "rts/cts"
        ' returns 0.
        If s = Me.GetFlowCtrlString(eFlowCtrl.nNone) Then
            Return eFlowCtrl.nNone
        ElseIf s = Me.GetFlowCtrlString(eFlowCtrl.nXonXoff) Then
            Return eFlowCtrl.nXonXoff
        ElseIf s = Me.GetFlowCtrlString(eFlowCtrl.nRtsCts) Then
            Return eFlowCtrl.nRtsCts
        ElseIf s = Me.GetFlowCtrlString(eFlowCtrl.nRtsCts_XonXoff) Then
            Return eFlowCtrl.nRtsCts_XonXoff
        End If
    End Function
End Class
