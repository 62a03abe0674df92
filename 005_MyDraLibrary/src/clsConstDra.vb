''' <summary>
''' Maps each instrument setting (bridge voltage, low-pass filter, range, data-trigger direction,
''' averaging, self-check, trigger type, sense limits, clock source) between an enum index, the
''' label shown to the user, and the parameter or command text sent to the device. Each group
''' follows one pattern: String(n) gives the label, Number(s) finds the index by comparing s with
''' those labels, Param(n) gives the device value, Number_FromParam(n) inverts Param, and a
''' parameterless String() joins the labels with ", " for listing. The inverse methods call the
''' forward ones, so changing a label or value in the forward method changes both directions.
''' Unknown input mostly yields the group's nEmpty (-1) or an empty string, with exceptions noted on
''' each method. The Overridable members let a model-specific subclass replace a group's table.
''' </summary>
Public Class clsConstDra
   Inherits clsConst

   ' 表示文字列用リソース（resError）
   Private m_cLocRM As New System.Resources.ResourceManager(GetType(clsConstDra).Assembly.GetName().Name + ".resError", GetType(clsConstDra).Assembly)
   ''' <summary>
   ''' Culture passed with the resource lookup, so the nNone digital-trigger label is read for ja-JP
   ''' rather than for the thread's current UI culture.
   ''' </summary>
   Private m_CI As New System.Globalization.CultureInfo("ja-JP")

#Region " 定数 "

   ''' <summary>
   ''' Averaging choices; the member order is also the device parameter, since GetAveParam returns 0
   ''' for nOff up to 10 for n1024. Every enum here ends with nCount, used as the loop bound when
   ''' listing labels, and nEmpty = -1 as the "not found" result.
   ''' </summary>
   Public Enum eAve
      nOff
      n2
      n4
      n8
      n16
      n32
      n64
      n128
      n256
      n512
      n1024
      nCount
      nEmpty = -1
   End Enum

   ''' <summary>
   ''' Bridge voltage choices; nCount (4) agrees with GetBvCount, which returns a hard-coded 4.
   ''' </summary>
   Public Enum eBv
      nVolt
      n0p5
      n2p0
      n5p0
      nCount
      nEmpty = -1
   End Enum

   ''' <summary>
   ''' Self-check kinds; their values 0 to 5 equal the parameters from GetCheckParam that go into
   ''' the "CHK n" command.
   ''' </summary>
   Public Enum eCheck
      nRom
      nRam
      nInsulate
      nDirect
      nInitial
      nStrainSense
      nCount
      nEmpty = -1
   End Enum

   ''' <summary>
   ''' Clock source, labelled "INT" or "EXT" by GetClockKindString.
   ''' </summary>
   Public Enum eClockKind
      nInternal
      nExternal
      nCount
      nEmpty = -1
   End Enum

   ''' <summary>
   ''' Digital trigger direction; nNone has no device parameter (empty string), while nUpper and
   ''' nLower send "U" and "L".
   ''' </summary>
   Public Enum eDTrgType
      nNone
      nUpper
      nLower
      nCount
      nEmpty = -1
   End Enum

   ''' <summary>
   ''' Low-pass filter choices; nCount (6) matches GetLpfCount.
   ''' </summary>
   Public Enum eLpf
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
   ''' Range choices; the label, the parameter and GetRange's Single carry the same number, with
   ''' nOff giving "OFF", 0 and 0.0.
   ''' </summary>
   Public Enum eRange
      nOff
      n100
      n200
      n500
      n1000
      n2000
      n5000
      nCount
      nEmpty = -1
   End Enum

   ''' <summary>
   ''' Indices into GetSenceLimit for the lower and upper bounds of the sense input.
   ''' </summary>
   Public Enum eSense
      nInputLower
      nInputUpper
      nCount
      nEmpty = -1
   End Enum

   ''' <summary>
   ''' Trigger sources for this class; clsConstDra162B shadows this enum with an extra nFreeRun
   ''' member.
   ''' </summary>
   Public Enum eTriggerType
      nManual
      nDataTrg
      nExtTrg
      nCount
      nEmpty = -1
   End Enum

#End Region

#Region " メソッド "
   ' ****************************************************************************************
   ' *** ブリッジ電圧
   ' ****************************************************************************************
   Public Overridable Function GetBvCount() As Integer
      ' Hard-coded count of bridge-voltage choices; clsConstDra162B overrides it with 3, where its
      ' eBv has one member fewer.
      GetBvCount = 4
   End Function

   ''' <summary>
   ''' Returns the label for a bridge-voltage index, or an empty string for anything outside 0 to 3,
   ''' including nEmpty.
   ''' </summary>
   Public Overridable Function GetBvString(ByVal n As Integer) As String
      ' ***** メソッドの実装
      Select Case n
         Case eBv.nVolt : GetBvString = "VOLT"
         Case eBv.n0p5 : GetBvString = "0.5Vrms"
         Case eBv.n2p0 : GetBvString = "2Vrms"
         Case eBv.n5p0 : GetBvString = "5Vrms"
         Case Else : GetBvString = String.Empty

      End Select
   End Function

   ''' <summary>
   ''' Reverse of GetBvString: the Case expressions are evaluated at run time and tested in order,
   ''' so the first label equal to s wins; unmatched or empty text gives nEmpty (-1). Example:
   ''' "2Vrms" returns 2 (n2p0).
   ''' </summary>
   Public Overridable Function GetBvNumber(ByVal s As String) As Integer
      Select Case s
         Case GetBvString(eBv.nVolt) : GetBvNumber = eBv.nVolt
         Case GetBvString(eBv.n0p5) : GetBvNumber = eBv.n0p5
         Case GetBvString(eBv.n2p0) : GetBvNumber = eBv.n2p0
         Case GetBvString(eBv.n5p0) : GetBvNumber = eBv.n5p0
         Case Else : GetBvNumber = eBv.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' The device parameter equals the enum value here (nVolt 0 to n5p0 3); an unknown index returns
   ''' -1, the same number as nEmpty.
   ''' </summary>
   Public Overridable Function GetBvParam(ByVal n As Integer) As Integer
      Select Case n
         Case eBv.nVolt : GetBvParam = 0
         Case eBv.n0p5 : GetBvParam = 1
         Case eBv.n2p0 : GetBvParam = 2
         Case eBv.n5p0 : GetBvParam = 3
         Case Else : GetBvParam = eBv.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' Inverse of GetBvParam; because the cases are built from GetBvParam calls, an override of
   ''' GetBvParam changes what this matches. A parameter no valid member produces, such as -1 or 4,
   ''' gives nEmpty.
   ''' </summary>
   Public Overridable Function GetBvNumber_FromParam(ByVal n As Integer) As Integer
      Select Case n
         Case GetBvParam(eBv.nVolt) : GetBvNumber_FromParam = eBv.nVolt
         Case GetBvParam(eBv.n0p5) : GetBvNumber_FromParam = eBv.n0p5
         Case GetBvParam(eBv.n2p0) : GetBvNumber_FromParam = eBv.n2p0
         Case GetBvParam(eBv.n5p0) : GetBvNumber_FromParam = eBv.n5p0
         Case Else : GetBvNumber_FromParam = eBv.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' Starts from the first member and appends each later one up to nCount - 1, yielding "VOLT,
   ''' 0.5Vrms, 2Vrms, 5Vrms". Each label comes through the Overridable GetBvString(n), so an
   ''' override of that method changes this list as well.
   ''' </summary>
   Public Overridable Function GetBvString() As String
      GetBvString = GetBvString(eBv.nVolt) ' *** 最初の要素
      For n As Integer = eBv.n0p5 To eBv.nCount - 1
         GetBvString &= ", " & GetBvString(n)
      Next
   End Function

   ''' <summary>
   ''' Voltage in volts used for calibration; nVolt uses 2.0, the same as n2p0, and an unknown index
   ''' returns -1.
   ''' </summary>
   Public Overridable Function GetBv_ForCal(ByVal n As Integer) As Single
      Select Case n
         Case eBv.nVolt : GetBv_ForCal = 2.0!
         Case eBv.n0p5 : GetBv_ForCal = 0.5!
         Case eBv.n2p0 : GetBv_ForCal = 2.0!
         Case eBv.n5p0 : GetBv_ForCal = 5.0!
         Case Else : GetBv_ForCal = -1
      End Select
   End Function

   ''' <summary>
   ''' Same figures as GetBv_ForCal, but a separate Overridable method, so an override of one does
   ''' not change the other.
   ''' </summary>
   Public Overridable Function GetBv_ForTrgLevel(ByVal n As Integer) As Single
      Select Case n
         Case eBv.nVolt : GetBv_ForTrgLevel = 2.0!
         Case eBv.n0p5 : GetBv_ForTrgLevel = 0.5!
         Case eBv.n2p0 : GetBv_ForTrgLevel = 2.0!
         Case eBv.n5p0 : GetBv_ForTrgLevel = 5.0!
         Case Else : GetBv_ForTrgLevel = -1
      End Select
   End Function

   ' ****************************************************************************************
   ' *** LPF
   ' ****************************************************************************************
   Public Overridable Function GetLpfCount() As Integer
      ' Matches eLpf.nCount; the list method loops on nCount, not on this value.
      GetLpfCount = 6
   End Function

   Public Overridable Function GetLpfString(ByVal n As Integer) As String
      Select Case n
         Case eLpf.nPass : GetLpfString = "PASS"
         Case eLpf.n10 : GetLpfString = "10Hz"
         Case eLpf.n30 : GetLpfString = "30Hz"
         Case eLpf.n100 : GetLpfString = "100Hz"
         Case eLpf.n300 : GetLpfString = "300Hz"
         Case eLpf.n1000 : GetLpfString = "1000Hz"
         Case Else : GetLpfString = String.Empty
      End Select
   End Function

   ''' <summary>
   ''' Finds the filter index whose label equals s, e.g. "300Hz" gives 4 (n300); no match gives
   ''' nEmpty.
   ''' </summary>
   Public Overridable Function GetLpfNumber(ByVal s As String) As Integer
      Select Case s
         Case GetLpfString(eLpf.nPass) : GetLpfNumber = eLpf.nPass
         Case GetLpfString(eLpf.n10) : GetLpfNumber = eLpf.n10
         Case GetLpfString(eLpf.n30) : GetLpfNumber = eLpf.n30
         Case GetLpfString(eLpf.n100) : GetLpfNumber = eLpf.n100
         Case GetLpfString(eLpf.n300) : GetLpfNumber = eLpf.n300
         Case GetLpfString(eLpf.n1000) : GetLpfNumber = eLpf.n1000
         Case Else : GetLpfNumber = eLpf.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' The parameter is the cut-off in hertz, with 0 for PASS; an unknown index returns -1.
   ''' </summary>
   Public Overridable Function GetLpfParam(ByVal n As Integer) As Integer
      Select Case n
         Case eLpf.nPass : GetLpfParam = 0
         Case eLpf.n10 : GetLpfParam = 10
         Case eLpf.n30 : GetLpfParam = 30
         Case eLpf.n100 : GetLpfParam = 100
         Case eLpf.n300 : GetLpfParam = 300
         Case eLpf.n1000 : GetLpfParam = 1000
         Case Else : GetLpfParam = eLpf.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' Inverse of GetLpfParam: 100 gives n100 (3), 0 gives nPass, and a value not in the table such
   ''' as 50 gives nEmpty.
   ''' </summary>
   Public Overridable Function GetLpfNumber_FromParam(ByVal n As Integer) As Integer
      Select Case n
         Case GetLpfParam(eLpf.nPass) : GetLpfNumber_FromParam = eLpf.nPass
         Case GetLpfParam(eLpf.n10) : GetLpfNumber_FromParam = eLpf.n10
         Case GetLpfParam(eLpf.n30) : GetLpfNumber_FromParam = eLpf.n30
         Case GetLpfParam(eLpf.n100) : GetLpfNumber_FromParam = eLpf.n100
         Case GetLpfParam(eLpf.n300) : GetLpfNumber_FromParam = eLpf.n300
         Case GetLpfParam(eLpf.n1000) : GetLpfNumber_FromParam = eLpf.n1000
         Case Else : GetLpfNumber_FromParam = eLpf.nEmpty
      End Select
   End Function

   Public Overridable Function GetLpfString() As String
      GetLpfString = GetLpfString(eLpf.nPass) ' *** 最初の要素
      ' Appends the rest after "PASS", yielding "PASS, 10Hz, 30Hz, 100Hz, 300Hz, 1000Hz".
      For n As Integer = eLpf.n10 To eLpf.nCount - 1
         GetLpfString &= ", " & GetLpfString(n)
      Next
   End Function

   ' ****************************************************************************************
   ' *** 感度数量
   ' ****************************************************************************************
   Public Function GetRangeString(ByVal n As Integer) As String
      ' Range labels are the bare number text, with "OFF" for nOff; unknown indices give an empty
      ' string. The range methods are not Overridable, so a subclass cannot replace this table.
      Select Case n
         Case eRange.nOff : GetRangeString = "OFF"
         Case eRange.n100 : GetRangeString = "100"
         Case eRange.n200 : GetRangeString = "200"
         Case eRange.n500 : GetRangeString = "500"
         Case eRange.n1000 : GetRangeString = "1000"
         Case eRange.n2000 : GetRangeString = "2000"
         Case eRange.n5000 : GetRangeString = "5000"
         Case Else : GetRangeString = String.Empty
      End Select
   End Function

   ''' <summary>
   ''' Matches s against each label in order; "500" gives 3, while "0" gives nEmpty because nOff's
   ''' label is "OFF", not "0".
   ''' </summary>
   Public Function GetRangeNumber(ByVal s As String) As Integer
      Select Case s
         Case GetRangeString(eRange.nOff) : GetRangeNumber = eRange.nOff
         Case GetRangeString(eRange.n100) : GetRangeNumber = eRange.n100
         Case GetRangeString(eRange.n200) : GetRangeNumber = eRange.n200
         Case GetRangeString(eRange.n500) : GetRangeNumber = eRange.n500
         Case GetRangeString(eRange.n1000) : GetRangeNumber = eRange.n1000
         Case GetRangeString(eRange.n2000) : GetRangeNumber = eRange.n2000
         Case GetRangeString(eRange.n5000) : GetRangeNumber = eRange.n5000
         Case Else : GetRangeNumber = eRange.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' The parameter is the same figure as the label, 0 for OFF; an unknown index gives -1, which
   ''' GetRangeNumber_FromParam in turn maps to nEmpty.
   ''' </summary>
   Public Function GetRangeParam(ByVal n As Integer) As Integer
      Select Case n
         Case eRange.nOff : GetRangeParam = 0
         Case eRange.n100 : GetRangeParam = 100
         Case eRange.n200 : GetRangeParam = 200
         Case eRange.n500 : GetRangeParam = 500
         Case eRange.n1000 : GetRangeParam = 1000
         Case eRange.n2000 : GetRangeParam = 2000
         Case eRange.n5000 : GetRangeParam = 5000
         Case Else : GetRangeParam = eRange.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' Inverse of GetRangeParam: 2000 gives n2000 (5), 0 gives nOff, 300 gives nEmpty.
   ''' </summary>
   Public Function GetRangeNumber_FromParam(ByVal n As Integer) As Integer
      Select Case n
         Case GetRangeParam(eRange.nOff) : GetRangeNumber_FromParam = eRange.nOff
         Case GetRangeParam(eRange.n100) : GetRangeNumber_FromParam = eRange.n100
         Case GetRangeParam(eRange.n200) : GetRangeNumber_FromParam = eRange.n200
         Case GetRangeParam(eRange.n500) : GetRangeNumber_FromParam = eRange.n500
         Case GetRangeParam(eRange.n1000) : GetRangeNumber_FromParam = eRange.n1000
         Case GetRangeParam(eRange.n2000) : GetRangeNumber_FromParam = eRange.n2000
         Case GetRangeParam(eRange.n5000) : GetRangeNumber_FromParam = eRange.n5000
         Case Else : GetRangeNumber_FromParam = eRange.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' Yields "OFF, 100, 200, 500, 1000, 2000, 5000".
   ''' </summary>
   Public Function GetRangeString() As String
      GetRangeString = GetRangeString(eRange.nOff) ' *** 最初の要素
      For n As Integer = eRange.n100 To eRange.nCount - 1
         GetRangeString &= ", " & GetRangeString(n)
      Next
   End Function

   ''' <summary>
   ''' Numeric range as Single for calculations, with the same figures as GetRangeParam.
   ''' </summary>
   Public Function GetRange(ByVal n As Integer) As Single
      Select Case n
         Case eRange.nOff : GetRange = 0.0
         Case eRange.n100 : GetRange = 100.0
         Case eRange.n200 : GetRange = 200.0
         Case eRange.n500 : GetRange = 500.0
         Case eRange.n1000 : GetRange = 1000.0
         Case eRange.n2000 : GetRange = 2000.0
         Case eRange.n5000 : GetRange = 5000.0
         ' nEmpty is converted to Single here, so an unknown index returns -1.0.
         Case Else : GetRange = eRange.nEmpty
      End Select
   End Function

   ' ****************************************************************************************
   ' *** デジタルトリガ
   ' ****************************************************************************************
   Public Function GetDTrgTypeString(ByVal n As Integer) As String
      ' Only the nNone label comes from the resource set through m_cLocRM and m_CI; the two
      ' direction labels are fixed text.
      Select Case n
         Case eDTrgType.nNone : GetDTrgTypeString = m_cLocRM.GetString("eDTrgType.nNone", m_CI)
         Case eDTrgType.nUpper : GetDTrgTypeString = "UP"
         Case eDTrgType.nLower : GetDTrgTypeString = "LOW"
         Case Else : GetDTrgTypeString = String.Empty
      End Select
   End Function

   ''' <summary>
   ''' The nNone case calls the resource lookup again on each comparison, so it matches whatever
   ''' text that resource holds; "UP" gives 1 and "LOW" gives 2.
   ''' </summary>
   Public Function GetDTrgTypeNumber(ByVal s As String) As Integer
      Select Case s
         Case GetDTrgTypeString(eDTrgType.nNone) : GetDTrgTypeNumber = eDTrgType.nNone
         Case GetDTrgTypeString(eDTrgType.nUpper) : GetDTrgTypeNumber = eDTrgType.nUpper
         Case GetDTrgTypeString(eDTrgType.nLower) : GetDTrgTypeNumber = eDTrgType.nLower
         Case Else : GetDTrgTypeNumber = eDTrgType.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' Returns a String rather than an Integer: the device letter for the direction, and an empty
   ''' string both for nNone and for unknown indices.
   ''' </summary>
   Public Function GetDTrgTypeParam(ByVal n As Integer) As String
      Select Case n
         Case eDTrgType.nNone : GetDTrgTypeParam = String.Empty
         Case eDTrgType.nUpper : GetDTrgTypeParam = "U"
         Case eDTrgType.nLower : GetDTrgTypeParam = "L"
         Case Else : GetDTrgTypeParam = String.Empty
      End Select
   End Function

   ''' <summary>
   ''' Unlike the other inverse lookups, anything other than "U" or "L", including an empty string,
   ''' falls back to nNone instead of nEmpty, so this never returns -1.
   ''' </summary>
   Public Function GetDTrgTypeNumber_FromParam(ByVal s As String) As Integer
      Select Case s
         Case GetDTrgTypeParam(eDTrgType.nUpper) : GetDTrgTypeNumber_FromParam = eDTrgType.nUpper
         Case GetDTrgTypeParam(eDTrgType.nLower) : GetDTrgTypeNumber_FromParam = eDTrgType.nLower
         Case Else : GetDTrgTypeNumber_FromParam = eDTrgType.nNone
      End Select
   End Function

   ''' <summary>
   ''' Lists the resource label for nNone first, followed by ", UP, LOW".
   ''' </summary>
   Public Function GetDTrgTypeString() As String
      GetDTrgTypeString = GetDTrgTypeString(eDTrgType.nNone) ' *** 最初の要素
      For n As Integer = eDTrgType.nUpper To eDTrgType.nCount - 1
         GetDTrgTypeString &= ", " & GetDTrgTypeString(n)
      Next
   End Function

   ' ****************************************************************************************
   ' *** アベレージ
   ' ****************************************************************************************
   Public Function GetAveString(ByVal n As Integer) As String
      ' Labels are the averaging counts as text, with "OFF" for nOff.
      Select Case n
         Case eAve.nOff : GetAveString = "OFF"
         Case eAve.n2 : GetAveString = "2"
         Case eAve.n4 : GetAveString = "4"
         Case eAve.n8 : GetAveString = "8"
         Case eAve.n16 : GetAveString = "16"
         Case eAve.n32 : GetAveString = "32"
         Case eAve.n64 : GetAveString = "64"
         Case eAve.n128 : GetAveString = "128"
         Case eAve.n256 : GetAveString = "256"
         Case eAve.n512 : GetAveString = "512"
         Case eAve.n1024 : GetAveString = "1024"
         Case Else : GetAveString = String.Empty
      End Select
   End Function

   ''' <summary>
   ''' Reverse label lookup; "64" gives 6 (n64), while "1" or "0" give nEmpty because neither is a
   ''' label.
   ''' </summary>
   Public Function GetAveNumber(ByVal s As String) As Integer
      Select Case s
         Case GetAveString(eAve.nOff) : GetAveNumber = eAve.nOff
         Case GetAveString(eAve.n2) : GetAveNumber = eAve.n2
         Case GetAveString(eAve.n4) : GetAveNumber = eAve.n4
         Case GetAveString(eAve.n8) : GetAveNumber = eAve.n8
         Case GetAveString(eAve.n16) : GetAveNumber = eAve.n16
         Case GetAveString(eAve.n32) : GetAveNumber = eAve.n32
         Case GetAveString(eAve.n64) : GetAveNumber = eAve.n64
         Case GetAveString(eAve.n128) : GetAveNumber = eAve.n128
         Case GetAveString(eAve.n256) : GetAveNumber = eAve.n256
         Case GetAveString(eAve.n512) : GetAveNumber = eAve.n512
         Case GetAveString(eAve.n1024) : GetAveNumber = eAve.n1024
         Case Else : GetAveNumber = eAve.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' The parameter is the power of two for the count: n2 sends 1, n16 sends 4, n1024 sends 10
   ''' (2^10 = 1024), and nOff sends 0. An unknown index gives -1.
   ''' </summary>
   Public Function GetAveParam(ByVal n As Integer) As Integer
      Select Case n
         Case eAve.nOff : GetAveParam = 0
         Case eAve.n2 : GetAveParam = 1
         Case eAve.n4 : GetAveParam = 2
         Case eAve.n8 : GetAveParam = 3
         Case eAve.n16 : GetAveParam = 4
         Case eAve.n32 : GetAveParam = 5
         Case eAve.n64 : GetAveParam = 6
         Case eAve.n128 : GetAveParam = 7
         Case eAve.n256 : GetAveParam = 8
         Case eAve.n512 : GetAveParam = 9
         Case eAve.n1024 : GetAveParam = 10
         Case Else : GetAveParam = eAve.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' Inverse of GetAveParam: 8 gives n256 (index 8), 11 gives nEmpty.
   ''' </summary>
   Public Function GetAveNumber_FromParam(ByVal n As Integer) As Integer
      Select Case n
         Case GetAveParam(eAve.nOff) : GetAveNumber_FromParam = eAve.nOff
         Case GetAveParam(eAve.n2) : GetAveNumber_FromParam = eAve.n2
         Case GetAveParam(eAve.n4) : GetAveNumber_FromParam = eAve.n4
         Case GetAveParam(eAve.n8) : GetAveNumber_FromParam = eAve.n8
         Case GetAveParam(eAve.n16) : GetAveNumber_FromParam = eAve.n16
         Case GetAveParam(eAve.n32) : GetAveNumber_FromParam = eAve.n32
         Case GetAveParam(eAve.n64) : GetAveNumber_FromParam = eAve.n64
         Case GetAveParam(eAve.n128) : GetAveNumber_FromParam = eAve.n128
         Case GetAveParam(eAve.n256) : GetAveNumber_FromParam = eAve.n256
         Case GetAveParam(eAve.n512) : GetAveNumber_FromParam = eAve.n512
         Case GetAveParam(eAve.n1024) : GetAveNumber_FromParam = eAve.n1024
         Case Else : GetAveNumber_FromParam = eAve.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' Yields "OFF, 2, 4, 8, 16, 32, 64, 128, 256, 512, 1024".
   ''' </summary>
   Public Function GetAveString() As String
      GetAveString = GetAveString(eAve.nOff) ' *** 最初の要素
      For n As Integer = eAve.n2 To eAve.nCount - 1
         GetAveString &= ", " & GetAveString(n)
      Next
   End Function

   ' ****************************************************************************************
   ' *** クロック
   ' ****************************************************************************************
   Public Overridable Function GetClkCommand(ByVal sngPara As Single) As String
      ' Holds the rounded whole number, used only by the top branch.
      Dim nNum As Integer

      ' Branches are tested top down, and every branch between 0.05 and 0.95 builds the same text,
      ' so in effect values above 0.95 are sent as an integer and values above 0.05 up to 0.95
      ' with one decimal place.
      Select Case sngPara
         Case Is > 0.95
            ' CInt rounds to the nearest integer with halves going to the even number: 10.0 gives
            ' "CLK 10", 2.5 gives "CLK 2", and 0.96 gives "CLK 1".
            nNum = CInt(sngPara)
            GetClkCommand = "CLK " & nNum.ToString
         Case Is > 0.85
            GetClkCommand = "CLK " & sngPara.ToString("0.0")
         Case Is > 0.75
            GetClkCommand = "CLK " & sngPara.ToString("0.0")
         Case Is > 0.65
            GetClkCommand = "CLK " & sngPara.ToString("0.0")
         Case Is > 0.55
            GetClkCommand = "CLK " & sngPara.ToString("0.0")
         Case Is > 0.45
            ' 0.5 lands here and is sent as "CLK 0.5".
            GetClkCommand = "CLK " & sngPara.ToString("0.0")
         Case Is > 0.35
            GetClkCommand = "CLK " & sngPara.ToString("0.0")
         ' 0.27 lands here and is sent as "CLK 0.3", because the "0.0" format rounds to one
         ' decimal.
         Case Is > 0.25
            GetClkCommand = "CLK " & sngPara.ToString("0.0")
         Case Is > 0.15
            GetClkCommand = "CLK " & sngPara.ToString("0.0")
         Case Is > 0.05
            GetClkCommand = "CLK " & sngPara.ToString("0.0")
         ' Reached by 0.05 and below, zero, negatives and NaN (every comparison with NaN is
         ' false), all sent as "CLK 1".
         Case Else
            GetClkCommand = "CLK 1"
      End Select
   End Function

   ' ****************************************************************************************
   ' *** 最大メモリー数
   ' ****************************************************************************************
   Public Overridable Function GetMaxMemory() As Integer
      ' Fixed memory depth; clsConstDra162B overrides it with the same value.
      GetMaxMemory = 262144
   End Function

   ' ****************************************************************************************
   ' *** チェックコマンド
   ' ****************************************************************************************
   Public Function GetCheckString(ByVal n As Integer) As String
      ' Labels for each self-check kind; "SENSE" is the label for nStrainSense.
      Select Case n
         Case eCheck.nRom : GetCheckString = "ROM"
         Case eCheck.nRam : GetCheckString = "RAM"
         Case eCheck.nInsulate : GetCheckString = "INSULATE"
         Case eCheck.nDirect : GetCheckString = "DIRECT"
         Case eCheck.nInitial : GetCheckString = "INITIAL"
         Case eCheck.nStrainSense : GetCheckString = "SENSE"
         Case Else : GetCheckString = String.Empty
      End Select
   End Function

   ''' <summary>
   ''' Reverse lookup; "RAM" gives 1, and unmatched text gives nEmpty.
   ''' </summary>
   Public Function GetCheckNumber(ByVal s As String) As Integer
      Select Case s
         Case GetCheckString(eCheck.nRom) : GetCheckNumber = eCheck.nRom
         Case GetCheckString(eCheck.nRam) : GetCheckNumber = eCheck.nRam
         Case GetCheckString(eCheck.nInsulate) : GetCheckNumber = eCheck.nInsulate
         Case GetCheckString(eCheck.nDirect) : GetCheckNumber = eCheck.nDirect
         Case GetCheckString(eCheck.nInitial) : GetCheckNumber = eCheck.nInitial
         Case GetCheckString(eCheck.nStrainSense) : GetCheckNumber = eCheck.nStrainSense
         Case Else : GetCheckNumber = eCheck.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' The parameter equals the enum value, 0 for ROM up to 5 for SENSE; an unknown index gives -1.
   ''' </summary>
   Public Function GetCheckParam(ByVal n As Integer) As Integer
      Select Case n
         Case eCheck.nRom : GetCheckParam = 0
         Case eCheck.nRam : GetCheckParam = 1
         Case eCheck.nInsulate : GetCheckParam = 2
         Case eCheck.nDirect : GetCheckParam = 3
         Case eCheck.nInitial : GetCheckParam = 4
         Case eCheck.nStrainSense : GetCheckParam = 5
         Case Else : GetCheckParam = eCheck.nEmpty
      End Select
   End Function

   ''' <summary>
   ''' Builds "CHK n" from the parameter: nInsulate gives "CHK 2", and an unknown index passes
   ''' through as "CHK -1".
   ''' </summary>
   Public Function GetCheckCommand(ByVal n As Integer) As String
      GetCheckCommand = "CHK " & GetCheckParam(n).ToString
   End Function

   ''' <summary>
   ''' Inverse of GetCheckParam; 5 gives nStrainSense, 6 gives nEmpty.
   ''' </summary>
   Public Function GetCheckNumber_FromParam(ByVal n As Integer) As Integer
      Select Case n
         Case GetCheckParam(eCheck.nRom) : GetCheckNumber_FromParam = eCheck.nRom
         Case GetCheckParam(eCheck.nRam) : GetCheckNumber_FromParam = eCheck.nRam
         Case GetCheckParam(eCheck.nInsulate) : GetCheckNumber_FromParam = eCheck.nInsulate
         Case GetCheckParam(eCheck.nDirect) : GetCheckNumber_FromParam = eCheck.nDirect
         Case GetCheckParam(eCheck.nInitial) : GetCheckNumber_FromParam = eCheck.nInitial
         Case GetCheckParam(eCheck.nStrainSense) : GetCheckNumber_FromParam = eCheck.nStrainSense
         Case Else : GetCheckNumber_FromParam = eCheck.nEmpty
      End Select
   End Function

   ' ****************************************************************************************
   ' *** トリガーの種類
   ' ****************************************************************************************
   Public Overridable Function GetTriggerTypeString(ByVal n As Integer) As String
      ' Labels for the trigger sources; clsConstDra162B overrides this to add "FREERUN".
      Select Case n
         Case eTriggerType.nManual : GetTriggerTypeString = "MANUAL"
         Case eTriggerType.nDataTrg : GetTriggerTypeString = "DATA_TRIGGER"
         Case eTriggerType.nExtTrg : GetTriggerTypeString = "EXTERN_TRIGGER"
         Case Else : GetTriggerTypeString = String.Empty
      End Select
   End Function

   ''' <summary>
   ''' Unmatched text defaults to nManual (0) rather than nEmpty, so this never returns -1.
   ''' </summary>
   Public Overridable Function GetTriggerTypeNumber(ByVal s As String) As Integer
      Select Case s
         Case GetTriggerTypeString(eTriggerType.nManual) : GetTriggerTypeNumber = eTriggerType.nManual
         Case GetTriggerTypeString(eTriggerType.nDataTrg) : GetTriggerTypeNumber = eTriggerType.nDataTrg
         Case GetTriggerTypeString(eTriggerType.nExtTrg) : GetTriggerTypeNumber = eTriggerType.nExtTrg
         Case Else : GetTriggerTypeNumber = eTriggerType.nManual
      End Select
   End Function

   ''' <summary>
   ''' Command word for each trigger source: "TRG", "DTG" or "ETG"; an unknown index gives an empty
   ''' string.
   ''' </summary>
   Public Overridable Function GetTriggerTypeCommand(ByVal n As Integer) As String
      Select Case n
         Case eTriggerType.nManual : GetTriggerTypeCommand = "TRG"
         Case eTriggerType.nDataTrg : GetTriggerTypeCommand = "DTG"
         Case eTriggerType.nExtTrg : GetTriggerTypeCommand = "ETG"
         Case Else : GetTriggerTypeCommand = String.Empty
      End Select
   End Function

   ' ****************************************************************************************
   ' *** センス入力値
   ' ****************************************************************************************
   Public Function GetSenceLimit(ByVal n As Integer) As Single
      ' Lower and upper bounds for the sense input value.
      Select Case n
         Case eSense.nInputLower : GetSenceLimit = 0.3
         Case eSense.nInputUpper : GetSenceLimit = 1.023
         ' An unknown index returns positive infinity rather than -1.
         Case Else : GetSenceLimit = Single.PositiveInfinity
      End Select
   End Function

   ''' <summary>
   ''' Converts the sense value to thousandths by formatting to three decimals and removing the
   ''' point: 0.3 becomes "0.300", then "0300", then 300; 1.023 becomes 1023. A fourth decimal is
   ''' rounded by the format before parsing.
   ''' </summary>
   Public Function GetSenParam(ByVal sngPara As Single) As Integer
      Return Integer.Parse(sngPara.ToString("0.000").Replace(".", ""))
   End Function

   ''' <summary>
   ''' Example: GetSenCommand(GetSenParam(0.5)) gives "SEN 500".
   ''' </summary>
   Public Function GetSenCommand(ByVal n As Integer) As String
      Return "SEN " & n.ToString
   End Function

   Public Function GetSenseString() As String
      ' Yields "0.300 ~ 1.023", using the same "0.000" pattern that GetSenseFormat returns.
      Return GetSenceLimit(eSense.nInputLower).ToString("0.000") & " ~ " & GetSenceLimit(eSense.nInputUpper).ToString("0.000")
   End Function

   Public Function GetSenseFormat() As String
      Return "0.000"
   End Function

   ''' <summary>
   ''' This class has no free-run memory choices and returns an empty label; clsConstDra162B
   ''' overrides this and the two related members with a table.
   ''' </summary>
   Public Overridable Function GetFreeRunMemoryString(ByVal n As Integer) As String
      GetFreeRunMemoryString = String.Empty
   End Function

   Public Overridable Function GetFreeRunMemoryNumber(ByVal s As String) As Integer

   End Function

   ''' <summary>
   ''' Empty list here; clsConstDra162B overrides it with the five memory sizes.
   ''' </summary>
   Public Overridable Function GetFreeRunMemoryString() As String
      GetFreeRunMemoryString = String.Empty
   End Function

   ''' <summary>
   ''' Unknown index gives an empty string.
   ''' </summary>
   Public Function GetClockKindString(ByVal n As Integer) As String
      Select Case n
         Case eClockKind.nInternal : GetClockKindString = "INT"
         Case eClockKind.nExternal : GetClockKindString = "EXT"
         Case Else : GetClockKindString = String.Empty
      End Select
   End Function

   ''' <summary>
   ''' Reverse of GetClockKindString; unmatched text gives nEmpty.
   ''' </summary>
   Public Function GetClockKindNumber(ByVal s As String) As Integer
      Select Case s
         Case GetClockKindString(eClockKind.nInternal) : GetClockKindNumber = eClockKind.nInternal
         Case GetClockKindString(eClockKind.nExternal) : GetClockKindNumber = eClockKind.nExternal
         Case Else : GetClockKindNumber = eClockKind.nEmpty
      End Select
   End Function

#End Region

End Class

''' <summary>
''' Variant for the 162B model: shadows eBv without the 5 Vrms choice and eTriggerType with an added
''' nFreeRun, and overrides the bridge-voltage, trigger and free-run memory methods to use them.
''' Inside this class the names eBv and eTriggerType refer to the shadowing enums, so its loops and
''' Select Cases use the smaller or larger member sets. Its bridge-voltage methods mostly fall back
''' to the 2 Vrms choice on unknown input where the base class returns empty or -1. Methods not
''' overridden keep the base tables.
''' </summary>
Public Class clsConstDra162B
   Inherits clsConstDra

#Region " 定数 "

   ''' <summary>
   ''' Same members as the base eBv up to n2p0; nCount is 3, so there is no n5p0.
   ''' </summary>
   Public Shadows Enum eBv
      nVolt
      n0p5
      n2p0
      nCount
      nEmpty = -1
   End Enum

   ''' <summary>
   ''' nFreeRun takes value 3 after the base members, so indices 0 to 2 mean the same in both
   ''' classes.
   ''' </summary>
   Public Shadows Enum eTriggerType
      nManual
      nDataTrg
      nExtTrg
      nFreeRun
      nCount
      nEmpty = -1
   End Enum

   ''' <summary>
   ''' Free-run memory sizes; their labels are the sample counts as text.
   ''' </summary>
   Public Enum eFreeRunMemory
      n50k
      n100k
      n150k
      n200k
      n250k
      nCount
      nEmpty = -1
   End Enum

#End Region

#Region " メソッド "
   ' ****************************************************************************************
   ' *** ブリッジ電圧
   ' ****************************************************************************************
   Public Overrides Function GetBvCount() As Integer
      ' Matches the shadowed eBv.nCount of 3.
      GetBvCount = 3
   End Function

   Public Overrides Function GetBvString(ByVal n As Integer) As String
      ' ***** メソッドの実装
      Select Case n
         Case eBv.nVolt : GetBvString = "VOLT"
         Case eBv.n0p5 : GetBvString = "0.5Vrms"
         Case eBv.n2p0 : GetBvString = "2Vrms"
         ' Unknown indices, including 3 (the base class's n5p0) and nEmpty, are labelled "2Vrms"
         ' here instead of an empty string.
         Case Else : GetBvString = "2Vrms"
      End Select
   End Function

   Public Overrides Function GetBvNumber(ByVal s As String) As Integer
      Select Case s
         Case GetBvString(eBv.nVolt) : GetBvNumber = eBv.nVolt
         Case GetBvString(eBv.n0p5) : GetBvNumber = eBv.n0p5
         Case GetBvString(eBv.n2p0) : GetBvNumber = eBv.n2p0
         ' Unmatched text, such as "5Vrms" or an empty string, maps to n2p0 (2), so this never
         ' returns nEmpty.
         Case Else : GetBvNumber = eBv.n2p0
      End Select
   End Function

   Public Overrides Function GetBvParam(ByVal n As Integer) As Integer
      Select Case n
         Case eBv.nVolt : GetBvParam = 0
         Case eBv.n0p5 : GetBvParam = 1
         Case eBv.n2p0 : GetBvParam = 2
         ' An unknown index gives parameter 2, the same as n2p0.
         Case Else : GetBvParam = 2
      End Select
   End Function

   Public Overrides Function GetBvNumber_FromParam(ByVal n As Integer) As Integer
      Select Case n
         Case GetBvParam(eBv.nVolt) : GetBvNumber_FromParam = eBv.nVolt
         Case GetBvParam(eBv.n0p5) : GetBvNumber_FromParam = eBv.n0p5
         Case GetBvParam(eBv.n2p0) : GetBvNumber_FromParam = eBv.n2p0
         ' Unlike the other bridge-voltage overrides, an unmatched parameter still gives nEmpty
         ' (-1); e.g. 3 is not a valid parameter here.
         Case Else : GetBvNumber_FromParam = eBv.nEmpty
      End Select
   End Function

   Public Overrides Function GetBvString() As String
      GetBvString = GetBvString(eBv.nVolt) ' *** 最初の要素
      ' The loop bound uses the shadowed nCount, so the list is "VOLT, 0.5Vrms, 2Vrms".
      For n As Integer = eBv.n0p5 To eBv.nCount - 1
         GetBvString &= ", " & GetBvString(n)
      Next
   End Function

   Public Overrides Function GetBv_ForCal(ByVal n As Integer) As Single
      Select Case n
         Case eBv.nVolt : GetBv_ForCal = 2.0!
         Case eBv.n0p5 : GetBv_ForCal = 0.5!
         Case eBv.n2p0 : GetBv_ForCal = 2.0!
         ' An unknown index uses 2.0, the 2 Vrms figure, where the base class returns -1.
         Case Else : GetBv_ForCal = 2.0!
      End Select
   End Function

   Public Overrides Function GetBv_ForTrgLevel(ByVal n As Integer) As Single
      Select Case n
         Case eBv.nVolt : GetBv_ForTrgLevel = 2.0!
         Case eBv.n0p5 : GetBv_ForTrgLevel = 0.5!
         Case eBv.n2p0 : GetBv_ForTrgLevel = 2.0!
         ' Same fallback to 2.0 as GetBv_ForCal.
         Case Else : GetBv_ForTrgLevel = 2.0!
      End Select
   End Function

   ' ****************************************************************************************
   ' *** 最大メモリー数
   ' ****************************************************************************************
   Public Overrides Function GetMaxMemory() As Integer
      GetMaxMemory = 262144
   End Function


   ' ****************************************************************************************
   ' *** トリガーの種類
   ' ****************************************************************************************
   Public Overrides Function GetTriggerTypeString(ByVal n As Integer) As String
      Select Case n
         Case eTriggerType.nManual : GetTriggerTypeString = "MANUAL"
         Case eTriggerType.nDataTrg : GetTriggerTypeString = "DATA_TRIGGER"
         Case eTriggerType.nExtTrg : GetTriggerTypeString = "EXTERN_TRIGGER"
         Case eTriggerType.nFreeRun : GetTriggerTypeString = "FREERUN"
         Case Else : GetTriggerTypeString = String.Empty
      End Select
   End Function

   Public Overrides Function GetTriggerTypeNumber(ByVal s As String) As Integer
      Select Case s
         Case GetTriggerTypeString(eTriggerType.nManual) : GetTriggerTypeNumber = eTriggerType.nManual
         Case GetTriggerTypeString(eTriggerType.nDataTrg) : GetTriggerTypeNumber = eTriggerType.nDataTrg
         Case GetTriggerTypeString(eTriggerType.nExtTrg) : GetTriggerTypeNumber = eTriggerType.nExtTrg
         ' Adds the "FREERUN" label to the lookup; unmatched text still defaults to nManual.
         Case GetTriggerTypeString(eTriggerType.nFreeRun) : GetTriggerTypeNumber = eTriggerType.nFreeRun
         Case Else : GetTriggerTypeNumber = eTriggerType.nManual
      End Select
   End Function

   Public Overrides Function GetTriggerTypeCommand(ByVal n As Integer) As String
      Select Case n
         Case eTriggerType.nManual : GetTriggerTypeCommand = "TRG"
         Case eTriggerType.nDataTrg : GetTriggerTypeCommand = "DTG"
         Case eTriggerType.nExtTrg : GetTriggerTypeCommand = "ETG"
         ' The free-run command word is the same text as its label, "FREERUN".
         Case eTriggerType.nFreeRun : GetTriggerTypeCommand = "FREERUN"
         Case Else : GetTriggerTypeCommand = String.Empty
      End Select
   End Function


   Public Overrides Function GetFreeRunMemoryString(ByVal n As Integer) As String
      Select Case n
         ' Each label is the size as a plain number string, e.g. n150k gives "150000".
         Case eFreeRunMemory.n50k : GetFreeRunMemoryString = "50000"
         Case eFreeRunMemory.n100k : GetFreeRunMemoryString = "100000"
         Case eFreeRunMemory.n150k : GetFreeRunMemoryString = "150000"
         Case eFreeRunMemory.n200k : GetFreeRunMemoryString = "200000"
         Case eFreeRunMemory.n250k : GetFreeRunMemoryString = "250000"
         Case Else : GetFreeRunMemoryString = String.Empty
      End Select
   End Function

   Public Overrides Function GetFreeRunMemoryNumber(ByVal s As String) As Integer
      Select Case s
         Case GetFreeRunMemoryString(eFreeRunMemory.n50k) : GetFreeRunMemoryNumber = eFreeRunMemory.n50k
         Case GetFreeRunMemoryString(eFreeRunMemory.n100k) : GetFreeRunMemoryNumber = eFreeRunMemory.n100k
         Case GetFreeRunMemoryString(eFreeRunMemory.n150k) : GetFreeRunMemoryNumber = eFreeRunMemory.n150k
         Case GetFreeRunMemoryString(eFreeRunMemory.n200k) : GetFreeRunMemoryNumber = eFreeRunMemory.n200k
         Case GetFreeRunMemoryString(eFreeRunMemory.n250k) : GetFreeRunMemoryNumber = eFreeRunMemory.n250k
         ' "200000" gives 3 (n200k); any other text gives nEmpty.
         Case Else : GetFreeRunMemoryNumber = eFreeRunMemory.nEmpty
      End Select
   End Function

   Public Overrides Function GetFreeRunMemoryString() As String
      GetFreeRunMemoryString = GetFreeRunMemoryString(eFreeRunMemory.n50k) ' *** 最初の要素
      ' Yields "50000, 100000, 150000, 200000, 250000".
      For n As Integer = eFreeRunMemory.n100k To eFreeRunMemory.nCount - 1
         GetFreeRunMemoryString &= ", " & GetFreeRunMemoryString(n)
      Next
   End Function
#End Region


End Class
