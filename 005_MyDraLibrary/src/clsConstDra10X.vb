Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Constants table with BV and low-pass choices. Its values match clsConstDra107 entry for
''' entry.
''' </summary>
Public Class clsConstDra10X
    Inherits clsConstDra


    ''' <summary>
    ''' Members 0 to 2 are the real BV indexes. nCount is 3 and serves as the count and the loop
    ''' bound. nEmpty (-1) marks a lookup that found nothing. A member added before nCount widens
    ''' the loops by itself, but every Select Case below needs its own new branch.
    ''' </summary>
    Public Enum eBv
        nVolt
        n0p5
        n2p0
        nCount
        nEmpty = -1
    End Enum

    ''' <summary>
    ''' nPass to n300 are indexes 0 to 4, nCount is 5 and nEmpty is -1, used the same way as in eBv.
    ''' </summary>
    Public Enum eLpf
        nPass
        n10
        n30
        n100
        n300
        nCount
        nEmpty = -1
    End Enum

    Public Overrides Function GetBvCount() As Integer
        ' Returns 3, so callers can walk the indexes 0 to 2.
        GetBvCount = eBv.nCount
    End Function

    ''' <summary>
    ''' Unknown indexes, GetBvNumber misses and GetBvParam misses all resolve to the 2Vrms
    ''' setting.
    ''' </summary>
    Public Overrides Function GetBvString(ByVal n As Integer) As String
        ' Index 3 (nCount) and -1 (nEmpty) both read as "2Vrms", so the text alone cannot tell
        ' them apart from n2p0.
        Select Case n
            Case eBv.nVolt
                GetBvString = "VOLT"
            Case eBv.n0p5
                GetBvString = "0.5Vrms"
            Case eBv.n2p0
                GetBvString = "2Vrms"
            Case Else
                GetBvString = "2Vrms"
        End Select
    End Function

    Public Overrides Function GetBvNumber(ByVal s As String) As Integer
        ' Each case compares against GetBvString's output, so the labels exist only once, and
        ' GetBvNumber(GetBvString(n)) returns n for n = 0 to 2.
        Select Case s
            Case GetBvString(eBv.nVolt)
                GetBvNumber = eBv.nVolt
            Case GetBvString(eBv.n0p5)
                GetBvNumber = eBv.n0p5
            Case GetBvString(eBv.n2p0)
                GetBvNumber = eBv.n2p0
            Case Else
                GetBvNumber = eBv.n2p0
        End Select
    End Function

    Public Overrides Function GetBvParam(ByVal n As Integer) As Integer
        ' For each valid member the parameter equals the index (0, 1, 2).
        Select Case n
            Case eBv.nVolt
                GetBvParam = 0
            Case eBv.n0p5
                GetBvParam = 1
            Case eBv.n2p0
                GetBvParam = 2
            Case Else
                GetBvParam = 2
        End Select
    End Function

    ''' <summary>
    ''' An unknown parameter returns nEmpty here, while the other BV lookups default to n2p0.
    ''' </summary>
    Public Overrides Function GetBvNumber_FromParam(ByVal n As Integer) As Integer
        ' Cases are tried in order and the first match wins, so the parameters must stay distinct.
        ' For example, 1 gives n0p5 and 5 gives -1, which a caller must check before using the
        ' result as an index.
        Select Case n
            Case GetBvParam(eBv.nVolt)
                GetBvNumber_FromParam = eBv.nVolt
            Case GetBvParam(eBv.n0p5)
                GetBvNumber_FromParam = eBv.n0p5
            Case GetBvParam(eBv.n2p0)
                GetBvNumber_FromParam = eBv.n2p0
            Case Else
                GetBvNumber_FromParam = eBv.nEmpty
        End Select
    End Function

    ''' <summary>
    ''' Produces "VOLT, 0.5Vrms, 2Vrms". nVolt must remain the first member.
    ''' </summary>
    Public Overrides Function GetBvString() As String
        ' Starting from the first label and adding ", " before each later one keeps a comma off
        ' the front of the list. The loop runs for n = 1 and 2.
        GetBvString = GetBvString(eBv.nVolt)
        For n As Integer = eBv.n0p5 To eBv.nCount - 1
            GetBvString &= ", " & GetBvString(n)
        Next
    End Function

    ''' <summary>
    ''' nVolt is calibrated as 2, like n2p0. Only n0p5 gives 0.5.
    ''' </summary>
    Public Overrides Function GetBv_ForCal(ByVal n As Integer) As Single
        ' The value is returned as a Single, and an unknown index also gives 2.
        Select Case n
            Case eBv.nVolt
                GetBv_ForCal = 2
            Case eBv.n0p5
                GetBv_ForCal = 0.5F
            Case eBv.n2p0
                GetBv_ForCal = 2
            Case Else
                GetBv_ForCal = 2
        End Select
    End Function

    ''' <summary>
    ''' Same values as GetBv_ForCal for every index.
    ''' </summary>
    Public Overrides Function GetBv_ForTrgLevel(ByVal n As Integer) As Single
        Select Case n
            Case eBv.nVolt
                GetBv_ForTrgLevel = 2
            Case eBv.n0p5
                GetBv_ForTrgLevel = 0.5F
            Case eBv.n2p0
                GetBv_ForTrgLevel = 2
            Case Else
                GetBv_ForTrgLevel = 2
        End Select
    End Function

    'ローパス
    Public Overrides Function GetLpfCount() As Integer
        ' Returns 5, covering indexes 0 to 4.
        GetLpfCount = eLpf.nCount
    End Function

    Public Overrides Function GetLpfString(ByVal n As Integer) As String
        ' An unknown index, including -1 and 5, reads as "PASS", the same as the pass-through
        ' setting.
        Select Case n
            Case eLpf.nPass
                GetLpfString = "PASS"
            Case eLpf.n10
                GetLpfString = "10Hz"
            Case eLpf.n30
                GetLpfString = "30Hz"
            Case eLpf.n100
                GetLpfString = "100Hz"
            Case eLpf.n300
                GetLpfString = "300Hz"
            Case Else
                GetLpfString = "PASS"
        End Select
    End Function

    ''' <summary>
    ''' Text that matches nothing selects nPass.
    ''' </summary>
    Public Overrides Function GetLpfNumber(ByVal s As String) As Integer
        ' The five labels are all different, so each text matches at most one case.
        Select Case s
            Case GetLpfString(eLpf.nPass)
                GetLpfNumber = eLpf.nPass
            Case GetLpfString(eLpf.n10)
                GetLpfNumber = eLpf.n10
            Case GetLpfString(eLpf.n30)
                GetLpfNumber = eLpf.n30
            Case GetLpfString(eLpf.n100)
                GetLpfNumber = eLpf.n100
            Case GetLpfString(eLpf.n300)
                GetLpfNumber = eLpf.n300
            Case Else
                GetLpfNumber = eLpf.nPass
        End Select
    End Function

    Public Overrides Function GetLpfParam(ByVal n As Integer) As Integer
        ' The parameter is the number shown in each label. PASS and unknown indexes give 0.
        Select Case n
            Case eLpf.nPass
                GetLpfParam = 0
            Case eLpf.n10
                GetLpfParam = 10
            Case eLpf.n30
                GetLpfParam = 30
            Case eLpf.n100
                GetLpfParam = 100
            Case eLpf.n300
                GetLpfParam = 300
            Case Else
                GetLpfParam = 0
        End Select
    End Function

    ''' <summary>
    ''' 0 and any unlisted value give nPass.
    ''' </summary>
    Public Overrides Function GetLpfNumber_FromParam(ByVal n As Integer) As Integer
        ' For example, 30 gives n30 and 50 gives nPass, because the match must be exact.
        Select Case n
            Case GetLpfParam(eLpf.nPass)
                GetLpfNumber_FromParam = eLpf.nPass
            Case GetLpfParam(eLpf.n10)
                GetLpfNumber_FromParam = eLpf.n10
            Case GetLpfParam(eLpf.n30)
                GetLpfNumber_FromParam = eLpf.n30
            Case GetLpfParam(eLpf.n100)
                GetLpfNumber_FromParam = eLpf.n100
            Case GetLpfParam(eLpf.n300)
                GetLpfNumber_FromParam = eLpf.n300
            Case Else
                GetLpfNumber_FromParam = eLpf.nPass
        End Select
    End Function

    ''' <summary>
    ''' Produces "PASS, 10Hz, 30Hz, 100Hz, 300Hz" in enum order.
    ''' </summary>
    Public Overrides Function GetLpfString() As String
        ' The loop runs for n = 1 to 4, so each of the four later labels follows a ", ".
        GetLpfString = GetLpfString(eLpf.nPass)
        For n As Integer = eLpf.n10 To eLpf.nCount - 1
            GetLpfString &= ", " & GetLpfString(n)
        Next
    End Function


    ''' <summary>
    ''' CInt rounds halves to even above 0.95, so 1.5 gives "CLK 2" and 2.5 gives "CLK 2". At or
    ''' below 0.04, including NaN, the result is "CLK 1".
    ''' </summary>
    Public Overrides Function GetClkCommand(ByVal sngPara As Single) As String
        ' Select Case checks the thresholds from the top, and the first one exceeded wins. Every
        ' branch between 0.05 and 0.95 formats with one decimal, which rounds, so 0.32 gives "CLK
        ' 0.3" and 0.9 gives "CLK 0.9". ToString uses the current culture, so the decimal
        ' separator follows the machine's settings. A negative input gives "CLK 1".
        Select Case sngPara
            Case Is > 0.95F
                ' CInt rounds to the nearest whole number, so 0.96 gives "CLK 1". A value beyond
                ' the Integer range makes CInt throw OverflowException.
                Dim nPara As Integer = CInt(sngPara)
                GetClkCommand = "CLK " & nPara.ToString
            Case Is > 0.85F
                GetClkCommand = "CLK " & sngPara.ToString("0.0")
            Case Is > 0.75F
                GetClkCommand = "CLK " & sngPara.ToString("0.0")
            Case Is > 0.65F
                GetClkCommand = "CLK " & sngPara.ToString("0.0")
            Case Is > 0.55F
                GetClkCommand = "CLK " & sngPara.ToString("0.0")
            Case Is > 0.45F
                GetClkCommand = "CLK " & sngPara.ToString("0.0")
            Case Is > 0.35F
                GetClkCommand = "CLK " & sngPara.ToString("0.0")
            Case Is > 0.25F
                GetClkCommand = "CLK " & sngPara.ToString("0.0")
            Case Is > 0.15F
                GetClkCommand = "CLK " & sngPara.ToString("0.0")
            Case Is > 0.05F
                GetClkCommand = "CLK " & sngPara.ToString("0.0")
            ' 0.05F is not above 0.05F, so it takes this two-decimal branch and gives "CLK
            ' 0.05".
            Case Is > 0.04F
                ' The range here is just above 0.04 up to 0.05, so 0.042 gives "CLK 0.04".
                GetClkCommand = "CLK " & sngPara.ToString("0.00")
            Case Else
                GetClkCommand = "CLK 1"
        End Select
    End Function

    Public Overrides Function GetMaxMemory() As Integer
        ' A fixed value that takes no input and does not depend on the BV or low-pass setting.
        GetMaxMemory = 507904
    End Function
End Class
