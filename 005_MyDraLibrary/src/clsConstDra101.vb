' Holds the DRA-101 lookup tables that convert a setting between an enum ordinal, a display label,
' a numeric parameter and a device command string. Each family (attenuation, low-pass filter,
' output low-pass filter) follows one pattern. Get…Number matches a label by calling Get…String,
' and Get…Number_FromParam matches a parameter by calling Get…Param, so each value is written only
' once. The LPF, clock and memory members override clsConstDra and fall back to pass-through on
' unknown input. The attenuation and output-filter members belong to this class only and return -1
' or an empty string instead.
Option Strict On
Option Explicit On
Option Infer Off

Public Class clsConstDra101
    Inherits clsConstDra

    ''' <summary>
    ''' Members nA0 to nA5 take ordinals 0 to 5, so nCount is 6; nEmpty (-1) is what the lookups
    ''' below return when nothing matches.
    ''' </summary>
    Public Enum eAtt
        nA0
        nA1
        nA2
        nA3
        nA4
        nA5

        nCount
        nEmpty = -1
    End Enum

    ''' <summary>
    ''' Five filter choices give nCount = 5, which bounds GetLpfCount and the loop in
    ''' GetLpfString(). The LPF lookups fall back to nPass rather than nEmpty.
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

    ''' <summary>
    ''' Same as eLpf plus n1000, so nCount is 6. Unlike eLpf, the lookups for this enum do return
    ''' nEmpty for unknown input.
    ''' </summary>
    Public Enum eOutputLpf
        nPass
        n10
        n30
        n100
        n300
        n1000
        nCount
        nEmpty = -1
    End Enum

    ''' <summary>
    ''' Maps an ordinal to its display label. Any value outside nA0 to nA5, including nCount and
    ''' nEmpty, returns String.Empty.
    ''' </summary>
    Public Function GetAttString(ByVal n As Integer) As String
        Select Case n
            Case eAtt.nA0
                GetAttString = "自動"
            Case eAtt.nA1
                GetAttString = "分解能1"
            Case eAtt.nA2
                GetAttString = "分解能2"
            Case eAtt.nA3
                GetAttString = "分解能4"
            Case eAtt.nA4
                GetAttString = "分解能8"
            Case eAtt.nA5
                GetAttString = "分解能16"
            Case Else
                GetAttString = String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Each Case calls GetAttString, so the labels are not repeated here. The Select tests in order
    ''' and the first equal label wins. A label that GetAttString never produces returns nEmpty
    ''' (-1). Example: GetAttNumber(GetAttString(eAtt.nA3)) gives back nA3, which is 3.
    ''' </summary>
    Public Function GetAttNumber(ByVal s As String) As Integer
        Select Case s
            Case GetAttString(eAtt.nA0)
                GetAttNumber = eAtt.nA0
            Case GetAttString(eAtt.nA1)
                GetAttNumber = eAtt.nA1
            Case GetAttString(eAtt.nA2)
                GetAttNumber = eAtt.nA2
            Case GetAttString(eAtt.nA3)
                GetAttNumber = eAtt.nA3
            Case GetAttString(eAtt.nA4)
                GetAttNumber = eAtt.nA4
            Case GetAttString(eAtt.nA5)
                GetAttNumber = eAtt.nA5
            Case Else
                GetAttNumber = eAtt.nEmpty
        End Select
    End Function

    ''' <summary>
    ''' The parameter equals the ordinal, so nA4 gives 4; any other value gives -1.
    ''' </summary>
    Public Function GetAttParam(ByVal n As Integer) As Integer
        Select Case n
            Case eAtt.nA0
                GetAttParam = 0
            Case eAtt.nA1
                GetAttParam = 1
            Case eAtt.nA2
                GetAttParam = 2
            Case eAtt.nA3
                GetAttParam = 3
            Case eAtt.nA4
                GetAttParam = 4
            Case eAtt.nA5
                GetAttParam = 5
            Case Else
                GetAttParam = -1
        End Select
    End Function

    ''' <summary>
    ''' Example: nA3 gives "ATT 3". An out-of-range ordinal gives "ATT -1", because GetAttParam
    ''' returns -1.
    ''' </summary>
    Public Function GetAttCommand(ByVal n As Integer) As String
        GetAttCommand = "ATT " & GetAttParam(n).ToString
    End Function

    ''' <summary>
    ''' Inverse of GetAttParam. A parameter of 2 returns nA2. Any value outside 0 to 5, including
    ''' -1, returns nEmpty.
    ''' </summary>
    Public Function GetAttNumber_FromParam(ByVal n As Integer) As Integer
        Select Case n
            Case GetAttParam(eAtt.nA0)
                GetAttNumber_FromParam = eAtt.nA0
            Case GetAttParam(eAtt.nA1)
                GetAttNumber_FromParam = eAtt.nA1
            Case GetAttParam(eAtt.nA2)
                GetAttNumber_FromParam = eAtt.nA2
            Case GetAttParam(eAtt.nA3)
                GetAttNumber_FromParam = eAtt.nA3
            Case GetAttParam(eAtt.nA4)
                GetAttNumber_FromParam = eAtt.nA4
            Case GetAttParam(eAtt.nA5)
                GetAttNumber_FromParam = eAtt.nA5
            Case Else
                GetAttNumber_FromParam = eAtt.nEmpty
        End Select
    End Function

    'ローパス
    Public Overrides Function GetLpfCount() As Integer
        ' Returns 5, the number of LPF choices this model offers.
        GetLpfCount = eLpf.nCount
    End Function

    ''' <summary>
    ''' Unknown ordinals return "PASS", the same as nPass, so callers never receive an empty label.
    ''' </summary>
    Public Overrides Function GetLpfString(ByVal n As Integer) As String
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
    ''' An unrecognized label maps to nPass, not nEmpty, so the caller cannot tell bad input from a
    ''' genuine PASS choice.
    ''' </summary>
    Public Overrides Function GetLpfNumber(ByVal s As String) As Integer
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

    ''' <summary>
    ''' Returns the cutoff as a plain number. Both nPass and unknown ordinals give 0.
    ''' </summary>
    Public Overrides Function GetLpfParam(ByVal n As Integer) As Integer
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
    ''' Parameter 0 matches nPass first. A value with no table entry, such as 50, also returns
    ''' nPass.
    ''' </summary>
    Public Overrides Function GetLpfNumber_FromParam(ByVal n As Integer) As Integer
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
    ''' Produces "PASS, 10Hz, 30Hz, 100Hz, 300Hz". The first label is added without a separator,
    ''' then the loop appends ", " plus each label from n10 up to nCount - 1.
    ''' </summary>
    Public Overrides Function GetLpfString() As String
        GetLpfString = GetLpfString(eLpf.nPass)
        ' Bounding the loop by nCount means a new member added before nCount is listed with no
        ' further change here.
        For n As Integer = eLpf.n10 To eLpf.nCount - 1
            GetLpfString &= ", " & GetLpfString(n)
        Next
    End Function


    ''' <summary>
    ''' Branches are tested top to bottom and the first match wins. Above 0.95, CInt rounds half to
    ''' even, so 1.0 gives "CLK 1" and 2.5 gives "CLK 2". Values from just above 0.05 up to 0.95
    ''' keep one decimal, so 0.5 gives "CLK 0.5".
    ''' </summary>
    Public Overrides Function GetClkCommand(ByVal sngPara As Single) As String
        Select Case sngPara
            Case Is > 0.95F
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
            ' Only values in (0.04, 0.05] reach this branch and get two decimals; 0.048 gives "CLK
            ' 0.05". The decimal separator follows the current culture.
            Case Is > 0.04F
                GetClkCommand = "CLK " & sngPara.ToString("0.00")
            ' Values of 0.04 or less, zero, negatives and NaN all fall here and send "CLK 1".
            Case Else
                GetClkCommand = "CLK 1"
        End Select
    End Function


    ''' <summary>
    ''' 507904 equals the largest memory size that clsDra101Ctrl probes.
    ''' </summary>
    Public Overrides Function GetMaxMemory() As Integer
        GetMaxMemory = 507904
    End Function

    ''' <summary>
    ''' Labels here carry no "Hz" suffix, unlike GetLpfString. Unknown ordinals give String.Empty.
    ''' </summary>
    Public Function GetOutputLpfString(ByVal n As Integer) As String
        Select Case n
            Case eOutputLpf.nPass
                GetOutputLpfString = "PASS"
            Case eOutputLpf.n10
                GetOutputLpfString = "10"
            Case eOutputLpf.n30
                GetOutputLpfString = "30"
            Case eOutputLpf.n100
                GetOutputLpfString = "100"
            Case eOutputLpf.n300
                GetOutputLpfString = "300"
            Case eOutputLpf.n1000
                GetOutputLpfString = "1000"
            Case Else
                GetOutputLpfString = String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Matches labels through GetOutputLpfString. Anything else, including "10Hz", returns nEmpty.
    ''' </summary>
    Public Function GetOutputLpfNumber(ByVal s As String) As Integer
        Select Case s
            Case GetOutputLpfString(eOutputLpf.nPass)
                GetOutputLpfNumber = eOutputLpf.nPass
            Case GetOutputLpfString(eOutputLpf.n10)
                GetOutputLpfNumber = eOutputLpf.n10
            Case GetOutputLpfString(eOutputLpf.n30)
                GetOutputLpfNumber = eOutputLpf.n30
            Case GetOutputLpfString(eOutputLpf.n100)
                GetOutputLpfNumber = eOutputLpf.n100
            Case GetOutputLpfString(eOutputLpf.n300)
                GetOutputLpfNumber = eOutputLpf.n300
            Case GetOutputLpfString(eOutputLpf.n1000)
                GetOutputLpfNumber = eOutputLpf.n1000
            Case Else
                GetOutputLpfNumber = eOutputLpf.nEmpty
        End Select
    End Function

    ''' <summary>
    ''' Returns the cutoff number, 0 for pass. Unknown ordinals give -1.
    ''' </summary>
    Public Function GetOutputLpfParam(ByVal n As Integer) As Integer
        Select Case n
            Case eOutputLpf.nPass
                GetOutputLpfParam = 0
            Case eOutputLpf.n10
                GetOutputLpfParam = 10
            Case eOutputLpf.n30
                GetOutputLpfParam = 30
            Case eOutputLpf.n100
                GetOutputLpfParam = 100
            Case eOutputLpf.n300
                GetOutputLpfParam = 300
            Case eOutputLpf.n1000
                GetOutputLpfParam = 1000
            Case Else
                GetOutputLpfParam = -1
        End Select
    End Function

    ''' <summary>
    ''' Example: n1000 gives "OPF 1000". An unknown ordinal gives "OPF -1".
    ''' </summary>
    Public Function GetOutputLpfCommand(ByVal n As Integer) As String
        GetOutputLpfCommand = "OPF " & GetOutputLpfParam(n).ToString
    End Function

    ''' <summary>
    ''' Inverse of GetOutputLpfParam. 300 returns n300; an unlisted value such as 50 returns nEmpty.
    ''' </summary>
    Public Function GetOutputLpfNumber_FromParam(ByVal n As Integer) As Integer
        Select Case n
            Case GetOutputLpfParam(eOutputLpf.nPass)
                GetOutputLpfNumber_FromParam = eOutputLpf.nPass
            Case GetOutputLpfParam(eOutputLpf.n10)
                GetOutputLpfNumber_FromParam = eOutputLpf.n10
            Case GetOutputLpfParam(eOutputLpf.n30)
                GetOutputLpfNumber_FromParam = eOutputLpf.n30
            Case GetOutputLpfParam(eOutputLpf.n100)
                GetOutputLpfNumber_FromParam = eOutputLpf.n100
            Case GetOutputLpfParam(eOutputLpf.n300)
                GetOutputLpfNumber_FromParam = eOutputLpf.n300
            Case GetOutputLpfParam(eOutputLpf.n1000)
                GetOutputLpfNumber_FromParam = eOutputLpf.n1000
            Case Else
                GetOutputLpfNumber_FromParam = eOutputLpf.nEmpty
        End Select
    End Function

End Class
