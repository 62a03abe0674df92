' Turns a clsDraCondCollection into a text header of "TITLE value" lines, and parses such a header
' back into a new collection. GetHeaderString walks the title table that SetInit builds, in index
' order, and takes each value from the collection or from its first entry. SetDraCond matches
' every line against the same table and stores the values in the protected m_ fields. It then
' rebuilds one clsDraCond per unit from those fields. SaveHeader and LoadHeader move the text to
' and from a file next to the data file, and the GetHeaderString_Change functions rewrite single
' lines of an existing header.
Imports System.Text
Imports System.IO
Imports MyIfCtrl

''' <summary>
''' Besides the format settings, an instance holds the raw values read by the last SetDraCond call;
''' that call overwrites the m_ fields and then copies them into the rebuilt collection.
''' </summary>
Public Class clsDraFileHeader
    Implements IDisposable
    '----------------------------------------------------------------------------------------------------
    '[Explanation]Private, etc
    '----------------------------------------------------------------------------------------------------
    Protected m_blnDisposed As Boolean = False
    'header file
    Protected m_sSpace As String = " "
    ''' <summary>
    ''' Every written line ends with CR LF. SetDraCond splits on LF and turns each CR into a space,
    ''' which its Trim then removes.
    ''' </summary>
    Protected m_sCRLF As String = Convert.ToChar(13) & Convert.ToChar(10)
    ''' <summary>
    ''' SetInit fills this table. Its indexes link the two sides: GetHeaderString writes title j and
    ''' SetDraCond's Select Case j reads it back, so inserting or reordering a title changes the
    ''' meaning of both.
    ''' </summary>
    Protected m_sHeaderTitleArray() As String
    Protected m_sDataSet As String = String.Empty
    Protected m_sVersion As String = String.Empty
    ''' <summary>
    ''' Four empty defaults; a parsed SERIES line replaces the whole array with one element per
    ''' comma-separated value.
    ''' </summary>
    Protected m_sSeries() As String = {String.Empty, String.Empty, String.Empty, String.Empty}
    Protected m_sDate As String = String.Empty
    Protected m_sTime As String = String.Empty
    ''' <summary>
    ''' Keeps -1 when no INTERVAL line is parsed; m_nNumOfSeries and m_nNumOfSamps likewise stay -1
    ''' if their lines are missing.
    ''' </summary>
    Protected m_sngInterval As Single = -1
    Protected m_sVertUnit() As String = {String.Empty, String.Empty, String.Empty, String.Empty}
    Protected m_sHorzUnit As String = String.Empty
    Protected m_nNumOfSeries As Integer = -1
    Protected m_sStorageMode As String = String.Empty
    Protected m_sFileType As String = String.Empty
    ''' <summary>
    ''' New Single(3) creates four elements, indexes 0 to 3; a SLOPE or Y_OFFSET line replaces the
    ''' array with one element per listed value.
    ''' </summary>
    Protected m_sngSlope() As Single = New Single(3) {}
    Protected m_sngYOffSet() As Single = New Single(3) {}
    Protected m_sngXOffset As Single = 0.0F
    Protected m_nNumOfSamps As Integer = -1
    Protected m_sData As String = ""
    Protected m_sSoftwareInfo() As String = {String.Empty, String.Empty} '[DRA_SOFTWARE_INFO] , 
    ''' <summary>
    ''' Defaults to 0, so a header without NUM_DRA makes SetDraCond build an empty collection,
    ''' because its For i = 1 To 0 loop never runs.
    ''' </summary>
    Protected m_nNumOfDra As Integer '[NUM_DRA]
    Protected m_sDraType() As String = {String.Empty} '[DRA_TYPE]
    Protected m_sDraVersion() As String = {String.Empty} '[DRA_VERSION]
    ''' <summary>
    ''' One-element defaults for the per-unit and per-channel arrays. SetDraCond reads the per-unit
    ''' arrays at i - 1 and the per-channel arrays at a running index, so lists shorter than NUM_DRA
    ''' or the channel total make that reading throw.
    ''' </summary>
    Protected m_nDraNumOfCh() As Integer = {16}
    Protected m_sDraName() As String = {String.Empty}
    Protected m_nTriggerType As Integer
    Protected m_sngSampleClockMilliSec As Single
    Protected m_nMemory As Integer
    Protected m_nPreMemory As Integer
    Protected m_nFreeRunMemory As Integer
    Protected m_nOnOffMemoryPartitionTrigger As Integer
    Protected m_nContinuousTriggerScope As Integer
    Protected m_nContinuousTriggerLevelPercent As Integer
    ''' <summary>
    ''' Each of these is replaced either by its parsed line or, for HardOnOff and the Upper/Lower
    ''' arrays, by the software-info branch under DRA_CH_ONOFF.
    ''' </summary>
    Protected m_nHardOnOff() As Integer = New Integer(0) {}
    Protected m_nChOnOff() As Integer = New Integer(0) {}
    Protected m_sChName() As String = {String.Empty}
    Protected m_sngChCoeffA() As Single = {1}
    Protected m_sngChCoeffB() As Single = {1}
    Protected m_nChDPointNum() As Integer = New Integer(0) {}
    Protected m_sChUnit() As String = {String.Empty}
    Protected m_sChBvString() As String = {String.Empty}
    Protected m_sChLpfString() As String = {String.Empty}
    Protected m_nChAveNum() As Integer = New Integer(0) {}
    Protected m_nChDataTrgOnOff() As Integer = New Integer(0) {}
    Protected m_nChDataTrgType() As Integer = New Integer(0) {}
    Protected m_sngChDataTrgLevel() As Single = {1}
    Protected m_nChRangeNum() As Integer = New Integer(0) {}
    Protected m_sngChCal() As Single = {1}
    Protected m_sngChSense() As Single = {1}
    Protected m_nChUpperOnOff() As Integer = New Integer(0) {}
    Protected m_sngChUpperLevel() As Single = {1}
    Protected m_nChLowerOnOff() As Integer = New Integer(0) {}
    Protected m_sngChLowerLevel() As Single = {1}

    'Original condition file
    Private m_sExtnHeader As String = ".hed"
    ''' <summary>
    ''' Written as the two comma-joined values of DRA_SOFTWARE_INFO. The parameterless constructor
    ''' leaves both Nothing, so that line then holds only the comma.
    ''' </summary>
    Private m_sAppExeName As String
    Private m_sAppExeVer As String
    '----------------------------------------------------------------------------------------------------
    '[Explanation]Event, etc
    '----------------------------------------------------------------------------------------------------
    '----------------------------------------------------------------------------------------------------
    '[Explanation]constructor, destructor
    '----------------------------------------------------------------------------------------------------
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Implement IDisposable. 
        ' Do not make this method virtual.  
        ' A derived class should not be able to override this method.
        If m_blnDisposed = False Then
            ' Only sets the flag and suppresses finalization; the streams in SaveHeader and
            ' LoadHeader are closed before those methods return.
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub
    'constructor
    Public Sub New()
        'Default(not Original condition file)
        SetInit()
    End Sub
    ''' <summary>
    ''' Used when the header extension differs from .hed or when DRA_SOFTWARE_INFO must carry an
    ''' application name and version; SetInit runs first, so these assignments override its
    ''' defaults.
    ''' </summary>
    Public Sub New(ByVal sExtnHeader As String, ByVal sAppExeName As String, ByVal sAppExeVer As String)
        'Original condition file
        SetInit()
        m_sExtnHeader = sExtnHeader
        m_sAppExeName = sAppExeName
        m_sAppExeVer = sAppExeVer
    End Sub
    'Initializer
    Private Sub SetInit()
        ' Counting from 0, DATASET is 0, DATA is 15, DRA_SOFTWARE_INFO is 16, DRA_FREERUN_MEMORY
        ' is 26 and the three alternative common entries are 27 to 29. Both the writer and the
        ' parser hard-code these numbers.
        m_sHeaderTitleArray = {"DATASET", "VERSION", "SERIES", "DATE", "TIME", "INTERVAL", "VERT_UNITS", "HORZ_UNITS", "NUM_SERIES", _
                               "STORAGE_MODE", "FILE_TYPE", "SLOPE", "X_OFFSET", "Y_OFFSET", "NUM_SAMPS", "DATA", _
                               "DRA_SOFTWARE_INFO", "NUM_DRA", "DRA_TYPE", "DRA_VER", "DRA_NUM_CH", "DRA_NAME", _
                               "DRA_TRIGGER_TYPE", "DRA_SAMPLECLOCK_MS", "DRA_MEMORY", "DRA_PRE_MEMORY", "DRA_FREERUN_MEMORY", "DRA_MEMORY_PARTITION_TRIGGER_ONOFF", "DRA_CONTINUOUS_TRIGGER_SCOPE", "DRA_CONTINUOUS_TRIGGER_LEVEL_PERCENT", "DRA_HARD_ONOFF", _
                               "DRA_CH_ONOFF", "DRA_CH_NAME", "DRA_CH_COEFFA", "DRA_CH_COEFFB", _
                               "DRA_CH_DPOINT", "DRA_CH_UNIT", "DRA_CH_BV", "DRA_CH_LPF", "DRA_CH_AVE", _
                               "DRA_CH_DATATRG_ONOFF", "DRA_CH_DATATRG_TYPE", "DRA_CH_DATATRG_LEVEL", _
                               "DRA_CH_RANGE", "DRA_CH_CAL", "DRA_CH_SENSE", _
                               "DRA_CH_UPPER_ONOFF", "DRA_CH_UPPER_LEVEL", _
                               "DRA_CH_LOWER_ONOFF", "DRA_CH_LOWER_LEVEL"}

        'To keep another value before JITdebug
        Dim cTmp As New clsDraCommonCond
        ' Copies the default free-run memory from a fresh clsDraCommonCond. A parsed header
        ' without a DRA_FREERUN_MEMORY line, which is written for only one type, then still passes
        ' this default to every rebuilt condition.
        m_nFreeRunMemory = cTmp.nFreeRunMemory
        cTmp = Nothing
    End Sub

    '----------------------------------------------------------------------------------------------------
    '[Explanation]public Function and Sub
    '----------------------------------------------------------------------------------------------------
    Public Function GetHeaderString(ByVal sF As String, ByVal cDraConds As clsDraCondCollection) As String
        'Get file name 
        'header

        'Initialize
        GetHeaderString = String.Empty
        Dim sMem As String

        ' Base-class reference; the Select Case points it at the subclass that matches the first
        ' entry's type. If that type matches none of the four cases, the reference stays Nothing,
        ' the trigger-type lookup throws, and the Catch returns an empty string.
        Dim cDraConstTmp As clsConstDra = Nothing  'Defined as base class
        Dim cDraConst162B As New clsConstDra162B
        Dim cDraConst101 As New clsConstDra101
        Dim cDraConst107 As New clsConstDra107
        Dim cDraConst10X As New clsConstDra10X
        Select Case cDraConds(1).cInfoCond.sType
            Case "DRA-162B"
                cDraConstTmp = cDraConst162B
            Case "DRA-101C"
                cDraConstTmp = cDraConst101
            Case "DRA-107A"
                cDraConstTmp = cDraConst107
            Case "DRA-107X"
                cDraConstTmp = cDraConst10X
        End Select
        'Const cDraConstTmp = ConstDra... "Base class ← Derived class" is possible.
        'Code which calls method Of base class by Derived class instance is possible.
        'Code which calls method Of derived class by base class instance Is NOT possible.

        Try
            'Set string of the array
            'file name
            sMem = System.IO.Path.GetFileNameWithoutExtension(sF)
            ' Each step appends one "TITLE value" line plus CRLF. For example, sF ending in
            ' run1.dat gives "DATASET run1", because the directory and extension are dropped.
            GetHeaderString &= m_sHeaderTitleArray(0) & m_sSpace & sMem & m_sCRLF
            ' VERSION is always written as 1, whatever the collection holds.
            sMem = 1.ToString  '# of dataset
            GetHeaderString &= m_sHeaderTitleArray(1) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_Series
            GetHeaderString &= m_sHeaderTitleArray(2) & m_sSpace & sMem & m_sCRLF
            ' Common values such as date, clock, memory and triggers come only from cDraConds(1).
            ' The collection's GetCsvString helpers supply the per-series and per-channel lists.
            sMem = cDraConds(1).cCommonCond.dateDT.ToString("MM-dd-yyyy")
            GetHeaderString &= m_sHeaderTitleArray(3) & m_sSpace & sMem & m_sCRLF
            ' DATE and TIME use fixed formats. SetDraCond joins the two strings and reads them
            ' back with ParseExact using "MM-dd-yyyyHH:mm:ss".
            sMem = cDraConds(1).cCommonCond.dateDT.ToString("HH:mm:ss")
            GetHeaderString &= m_sHeaderTitleArray(4) & m_sSpace & sMem & m_sCRLF
            ' Single and Integer values are written with ToString in the current culture, and
            ' SetDraCond reads them with Parse in the current culture as well.
            sMem = cDraConds(1).cCommonCond.GetSampleClockSec().ToString
            GetHeaderString &= m_sHeaderTitleArray(5) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_Unit
            GetHeaderString &= m_sHeaderTitleArray(6) & m_sSpace & sMem & m_sCRLF
            ' HORZ_UNITS, STORAGE_MODE and FILE_TYPE are written as constants, and X_OFFSET is
            ' written as 0.
            sMem = "Sec"
            GetHeaderString &= m_sHeaderTitleArray(7) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetNumSeries.ToString
            GetHeaderString &= m_sHeaderTitleArray(8) & m_sSpace & sMem & m_sCRLF
            sMem = "INTERLACED"
            GetHeaderString &= m_sHeaderTitleArray(9) & m_sSpace & sMem & m_sCRLF
            sMem = "INTEGER"
            GetHeaderString &= m_sHeaderTitleArray(10) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_Slope
            GetHeaderString &= m_sHeaderTitleArray(11) & m_sSpace & sMem & m_sCRLF
            sMem = 0.ToString
            GetHeaderString &= m_sHeaderTitleArray(12) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_YOffset
            GetHeaderString &= m_sHeaderTitleArray(13) & m_sSpace & sMem & m_sCRLF
            ' NUM_SAMPS carries nMeasMemory. SetDraCond stores it back into nMeasMemory through
            ' m_nNumOfSamps, and GetHeaderString_ChangeNumOfSamps can rewrite this line later.
            sMem = cDraConds(1).cCommonCond.nMeasMemory.ToString
            GetHeaderString &= m_sHeaderTitleArray(14) & m_sSpace & sMem & m_sCRLF
            ' DATA gets an empty value. The parser presets its counter to 1, so this line is never
            ' matched on reading.
            sMem = String.Empty
            GetHeaderString &= m_sHeaderTitleArray(15) & m_sSpace & sMem & m_sCRLF
            ' The parser splits this line on the comma and tests its elements 0 and 1 when it
            ' reaches DRA_CH_ONOFF.
            sMem = m_sAppExeName & "," & m_sAppExeVer
            GetHeaderString &= m_sHeaderTitleArray(16) & m_sSpace & sMem & m_sCRLF
            ' NUM_DRA is the collection count, which SetDraCond uses as the number of conditions
            ' to rebuild.
            sMem = cDraConds.Count.ToString
            GetHeaderString &= m_sHeaderTitleArray(17) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_DraType
            GetHeaderString &= m_sHeaderTitleArray(18) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_DraVersion
            GetHeaderString &= m_sHeaderTitleArray(19) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_NumOfCh
            GetHeaderString &= m_sHeaderTitleArray(20) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_DraName
            GetHeaderString &= m_sHeaderTitleArray(21) & m_sSpace & sMem & m_sCRLF

            ' The subclass chosen above converts the numeric code into its name string; SetDraCond
            ' turns the name back into a code with GetTriggerTypeNumber of the subclass it
            ' selects.
            sMem = cDraConstTmp.GetTriggerTypeString(cDraConds(1).cCommonCond.nTriggerType)
            GetHeaderString &= m_sHeaderTitleArray(22) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds(1).cCommonCond.sngSampleClockMilliSec.ToString
            GetHeaderString &= m_sHeaderTitleArray(23) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds(1).cCommonCond.nMemory.ToString
            GetHeaderString &= m_sHeaderTitleArray(24) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds(1).cCommonCond.nPreMemory.ToString
            GetHeaderString &= m_sHeaderTitleArray(25) & m_sSpace & sMem & m_sCRLF
            ' Type-dependent block. The type that selects clsConstDra162B writes only
            ' DRA_FREERUN_MEMORY (index 26), and every other type writes indexes 27 to 29 instead.
            ' A header therefore holds one set or the other, and on reading the absent set keeps
            ' its field defaults.
            If cDraConds(1).cInfoCond.sType = "DRA-162B" Then
                sMem = cDraConds(1).cCommonCond.nFreeRunMemory.ToString
                GetHeaderString &= m_sHeaderTitleArray(26) & m_sSpace & sMem & m_sCRLF
            Else
                sMem = cDraConstTmp.GetOnOffString(cDraConds(1).cCommonCond.nOnOffMemoryPartitionTrigger)
                GetHeaderString &= m_sHeaderTitleArray(27) & m_sSpace & sMem & m_sCRLF
                sMem = cDraConds(1).cCommonCond.nContinuousTriggerScope.ToString
                GetHeaderString &= m_sHeaderTitleArray(28) & m_sSpace & sMem & m_sCRLF
                sMem = cDraConds(1).cCommonCond.nContinuousTriggerLevelPercent.ToString
                GetHeaderString &= m_sHeaderTitleArray(29) & m_sSpace & sMem & m_sCRLF
            End If

            ' HARD_ONOFF sits between the common entries and the per-channel lists, which follow
            ' in title-table order from 31 to 49.
            sMem = cDraConds.GetCsvString_HardOnOff
            GetHeaderString &= m_sHeaderTitleArray(30) & m_sSpace & sMem & m_sCRLF

            sMem = cDraConds.GetCsvString_ChOnOff
            GetHeaderString &= m_sHeaderTitleArray(31) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChName
            GetHeaderString &= m_sHeaderTitleArray(32) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChCoeffA
            GetHeaderString &= m_sHeaderTitleArray(33) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChCoeffB
            GetHeaderString &= m_sHeaderTitleArray(34) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChDPoint
            GetHeaderString &= m_sHeaderTitleArray(35) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChUnit
            GetHeaderString &= m_sHeaderTitleArray(36) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChBv
            GetHeaderString &= m_sHeaderTitleArray(37) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChLpf
            GetHeaderString &= m_sHeaderTitleArray(38) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChAve
            GetHeaderString &= m_sHeaderTitleArray(39) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChDataTrgOnOff
            GetHeaderString &= m_sHeaderTitleArray(40) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChDataTrgType
            GetHeaderString &= m_sHeaderTitleArray(41) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChDataTrgLevel
            GetHeaderString &= m_sHeaderTitleArray(42) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChRange
            GetHeaderString &= m_sHeaderTitleArray(43) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChCal
            GetHeaderString &= m_sHeaderTitleArray(44) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChSense
            GetHeaderString &= m_sHeaderTitleArray(45) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChUpperOnOff
            GetHeaderString &= m_sHeaderTitleArray(46) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChUpperLevel
            GetHeaderString &= m_sHeaderTitleArray(47) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChLowerOnOff
            GetHeaderString &= m_sHeaderTitleArray(48) & m_sSpace & sMem & m_sCRLF
            sMem = cDraConds.GetCsvString_ChLowerLevel
            GetHeaderString &= m_sHeaderTitleArray(49) & m_sSpace & sMem & m_sCRLF
        Catch ex As Exception
            ' Any failure, such as a missing first entry or an unmatched type, discards the partly
            ' built text and returns String.Empty instead of raising an exception.
            GetHeaderString = String.Empty
        End Try

        cDraConstTmp = Nothing

        cDraConst162B = Nothing
        cDraConst101 = Nothing
        cDraConst107 = Nothing
        cDraConst10X = Nothing
    End Function
    ''' <summary>
    ''' Parses text in the layout GetHeaderString writes, in two stages. First, each line is matched
    ''' to a title and its value is stored in an m_ field. Then one clsDraCond per unit is built
    ''' from those fields, and the caller's cDraConds is replaced with the new collection. A failure
    ''' inside the Try is rethrown as an Exception with the message "SetHeader" and no inner
    ''' exception.
    ''' </summary>
    Public Sub SetDraCond(ByVal sHeader As String, ByRef cDraConds As clsDraCondCollection)
        ' Running index into the flat per-channel arrays. It starts at the Integer default of 0
        ' and is not reset between units.
        Dim nChIndex As Integer
        Dim i As Integer, j As Integer
        ' One counter per title. A title is accepted only while its counter is 0, so each title is
        ' taken from its first matching line, and later lines that begin with the same text fall
        ' through to other titles.
        Dim nCountForSetDraCond() As Integer = New Integer(m_sHeaderTitleArray.Length - 1) {}
        Dim sMem As String
        Dim sMemHeader() As String
        Dim cDraConstTmp As clsConstDra  'Defined as base class

        'Initialize object
        Dim cDraConst162B As New clsConstDra162B
        Dim cDraConst101 As New clsConstDra101
        Dim cDraConst107 As New clsConstDra107
        Dim cDraConst10X As New clsConstDra10X

        'Delete last line break
        sHeader = sHeader.Substring(0, sHeader.LastIndexOf(Convert.ToChar(10)))
        'Convert "Carriage Return" to "Whitespace character"
        sHeader = sHeader.Replace(Convert.ToChar(13), Convert.ToChar(32))
        'Split into lines
        sMemHeader = sHeader.Split(Convert.ToChar(10))

        'Initailize
        nCountForSetDraCond(15) = 1  'DATA
        ' Until a DRA_TYPE line is parsed, name-to-number conversions use the clsConstDra162B
        ' subclass. The text before this step loses everything from its last LF onward, and a
        ' header with no LF throws before the Try.
        cDraConstTmp = cDraConst162B

        'Set m_
        Try
            ' The outer loop runs over lines and the inner loop over titles in table order; a line
            ' takes the first unused title it starts with. For example, a
            ' DRA_MEMORY_PARTITION_TRIGGER_ONOFF line also starts with DRA_MEMORY (index 24). The
            ' DRA_MEMORY line comes earlier in the written order, so its counter is already 1 and
            ' the longer line falls through to index 27.
            For i = 0 To sMemHeader.Length - 1
                For j = 0 To m_sHeaderTitleArray.Length - 1
                    If nCountForSetDraCond(j) = 0 Then
                        If sMemHeader(i).IndexOf(m_sHeaderTitleArray(j)) = 0 Then
                            'Update count
                            nCountForSetDraCond(j) = nCountForSetDraCond(j) + 1
                            'memory
                            sMem = sMemHeader(i).Substring(m_sHeaderTitleArray(j).Length + 1)
                            ' The value starts one character past the title, skipping the
                            ' separating space. Trim also removes the space that replaced the CR.
                            sMem = sMem.Trim()
                            Select Case j
                                Case 15
                                    GoTo EndLoop 'DATA (This is last header limitation.)
                                Case 0
                                    m_sDataSet = sMem                      'DATASET
                                Case 1
                                    m_sVersion = sMem                      'VERSION
                                Case 2
                                    ' Comma lists replace the whole field array, so afterwards its
                                    ' length is the number of listed values, not the default size.
                                    m_sSeries = sMem.Split(",")             'SERIES
                                Case 3
                                    m_sDate = sMem                         'DATE
                                Case 4
                                    m_sTime = sMem                         'TIME
                                Case 5
                                    m_sngInterval = Single.Parse(sMem)     'INTERVAL
                                Case 6
                                    m_sVertUnit = sMem.Split(",")           'VERT_UNITS
                                Case 7
                                    m_sHorzUnit = sMem                     'HORZ_UNITS
                                Case 8
                                    m_nNumOfSeries = Integer.Parse(sMem)   'NUM_SERIES
                                Case 9
                                    m_sStorageMode = sMem                  'STORAGE_MODE
                                Case 10
                                    m_sFileType = sMem                     'FILE_TYPE
                                Case 11
                                    ' Array.ConvertAll applies Single.Parse to every element; one
                                    ' element that does not parse throws and ends the whole parse.
                                    m_sngSlope = Array.ConvertAll(sMem.Split(","), AddressOf Single.Parse)
                                Case 12
                                    m_sngXOffset = Single.Parse(sMem)
                                Case 13
                                    m_sngYOffSet = Array.ConvertAll(sMem.Split(","), AddressOf Single.Parse)
                                Case 14
                                    m_nNumOfSamps = Integer.Parse(sMem)    'NUM_SAMPS
                                Case 16
                                    m_sSoftwareInfo = sMem.Split(",")      'DRA_SOFTWARE_INFO
                                Case 17
                                    m_nNumOfDra = Integer.Parse(sMem)      'NUM_DRA
                                Case 18
                                    m_sDraType = sMem.Split(",")           'DRA_TYPE
                                    ' Only the first unit's type chooses the converter for the
                                    ' lines still to come, and an unknown type keeps the current
                                    ' one. Trigger, on/off, point, average, range and data-trigger
                                    ' names are converted correctly only if DRA_TYPE comes before
                                    ' their lines.
                                    Select Case m_sDraType(0)
                                        Case "DRA-162B"
                                            cDraConstTmp = cDraConst162B
                                        Case "DRA-101C"
                                            cDraConstTmp = cDraConst101
                                        Case "DRA-107A"
                                            cDraConstTmp = cDraConst107
                                        Case "DRA-107X"
                                            cDraConstTmp = cDraConst10X
                                    End Select
                                Case 19
                                    m_sDraVersion = sMem.Split(",")        'DRA_VER
                                Case 20
                                    m_nDraNumOfCh = Array.ConvertAll(sMem.Split(","), AddressOf Integer.Parse)
                                Case 21
                                    m_sDraName = sMem.Split(",")           'DRA_NAME
                                Case 22
                                    m_nTriggerType = cDraConstTmp.GetTriggerTypeNumber(sMem)
                                Case 23
                                    m_sngSampleClockMilliSec = Single.Parse(sMem)
                                Case 24
                                    m_nMemory = Integer.Parse(sMem)
                                Case 25
                                    m_nPreMemory = Integer.Parse(sMem)
                                Case 26
                                    m_nFreeRunMemory = Integer.Parse(sMem)
                                Case 27
                                    m_nOnOffMemoryPartitionTrigger = cDraConstTmp.GetOnOffNumber(sMem)
                                Case 28
                                    m_nContinuousTriggerScope = Integer.Parse(sMem)
                                Case 29
                                    m_nContinuousTriggerLevelPercent = Integer.Parse(sMem)
                                Case 30
                                    ' Each comma element goes through the selected subclass's
                                    ' GetOnOffNumber, passed as a method delegate.
                                    m_nHardOnOff = Array.ConvertAll(sMem.Split(","), AddressOf cDraConstTmp.GetOnOffNumber)
                                Case 31
                                    m_nChOnOff = Array.ConvertAll(sMem.Split(","), AddressOf cDraConstTmp.GetOnOffNumber)
                                    'Upper/Lower
                                    'Version check
                                    If m_sSoftwareInfo(0) = "DRA7162" AndAlso m_sSoftwareInfo(1) = "1.0.0" Then
                                        ' When the software info equals this exact name and
                                        ' version pair, the four Upper/Lower arrays are resized to
                                        ' the channel count. Without Preserve, ReDim leaves them
                                        ' all zero, and HardOnOff is set to 1 for every channel,
                                        ' replacing any HARD_ONOFF value. This requires
                                        ' DRA_SOFTWARE_INFO to come before DRA_CH_ONOFF and to
                                        ' hold at least two elements.
                                        ReDim m_nChUpperOnOff(m_nChOnOff.Length - 1)
                                        ReDim m_sngChUpperLevel(m_nChOnOff.Length - 1)
                                        ReDim m_nChLowerOnOff(m_nChOnOff.Length - 1)
                                        ReDim m_sngChLowerLevel(m_nChOnOff.Length - 1)
                                        ReDim m_nHardOnOff(m_nChOnOff.Length - 1)
                                        For k As Integer = 0 To m_nChOnOff.Length - 1
                                            m_nHardOnOff(k) = 1
                                        Next
                                    End If

                                Case 32
                                    m_sChName = sMem.Split(",")
                                Case 33
                                    m_sngChCoeffA = Array.ConvertAll(sMem.Split(","), AddressOf Single.Parse)
                                Case 34
                                    m_sngChCoeffB = Array.ConvertAll(sMem.Split(","), AddressOf Single.Parse)
                                Case 35
                                    m_nChDPointNum = Array.ConvertAll(sMem.Split(","), AddressOf cDraConstTmp.GetDPointNumber)
                                Case 36
                                    m_sChUnit = sMem.Split(",")
                                Case 37
                                    m_sChBvString = sMem.Split(",")
                                Case 38
                                    m_sChLpfString = sMem.Split(",")
                                Case 39
                                    m_nChAveNum = Array.ConvertAll(sMem.Split(","), AddressOf cDraConstTmp.GetAveNumber)
                                Case 40
                                    m_nChDataTrgOnOff = Array.ConvertAll(sMem.Split(","), AddressOf cDraConstTmp.GetOnOffNumber)
                                Case 41
                                    m_nChDataTrgType = Array.ConvertAll(sMem.Split(","), AddressOf cDraConstTmp.GetDTrgTypeNumber)
                                Case 42
                                    m_sngChDataTrgLevel = Array.ConvertAll(sMem.Split(","), AddressOf Single.Parse)
                                Case 43
                                    m_nChRangeNum = Array.ConvertAll(sMem.Split(","), AddressOf cDraConstTmp.GetRangeNumber)
                                Case 44
                                    m_sngChCal = Array.ConvertAll(sMem.Split(","), AddressOf Single.Parse)
                                Case 45
                                    m_sngChSense = Array.ConvertAll(sMem.Split(","), AddressOf Single.Parse)
                                Case 46
                                    'UpperOnOff
                                    m_nChUpperOnOff = Array.ConvertAll(sMem.Split(","), AddressOf cDraConstTmp.GetOnOffNumber)
                                Case 47
                                    m_sngChUpperLevel = Array.ConvertAll(sMem.Split(","), AddressOf Single.Parse)
                                Case 48
                                    'LowerOnOff
                                    m_nChLowerOnOff = Array.ConvertAll(sMem.Split(","), AddressOf cDraConstTmp.GetOnOffNumber)
                                Case 49
                                    m_sngChLowerLevel = Array.ConvertAll(sMem.Split(","), AddressOf Single.Parse)
                            End Select
                            ' Once a title matches, Exit For moves on to the next line, so one
                            ' line sets at most one field.
                            Exit For
                        End If
                    End If
                Next
EndLoop:
            Next

            'Set clsDraCondCollection Object
            cDraConds = New clsDraCondCollection
            Dim cDraCond As clsDraCond
            ' Builds one condition per NUM_DRA. The per-unit arrays (type, channel count, version
            ' and name) are read at i - 1, so NUM_DRA 2 needs at least two comma values in each of
            ' those lines.
            For i = 1 To m_nNumOfDra
                'Set clsDraCond Object
                cDraCond = New clsDraCond(m_sDraType(i - 1), i, m_nDraNumOfCh(i - 1))
                'Info
                With cDraCond.cInfoCond
                    .sType = m_sDraType(i - 1)
                    .nNumOfCh = m_nDraNumOfCh(i - 1)
                    .sVer = m_sDraVersion(i - 1)
                End With
                'Common
                With cDraCond.cCommonCond
                    .sName = m_sDraName(i - 1)
                    ' Every unit receives the same common values, which the writer took only from
                    ' the first entry.
                    .sngSampleClockMilliSec = m_sngSampleClockMilliSec
                    .nMemory = m_nMemory
                    .nPreMemory = m_nPreMemory
                    .nMeasMemory = m_nNumOfSamps
                    .nFreeRunMemory = m_nFreeRunMemory
                    ' The format string is the two written formats joined with no separator, and
                    ' the Nothing provider selects the current culture.
                    .dateDT = DateTime.ParseExact(m_sDate & m_sTime, "MM-dd-yyyyHH:mm:ss", Nothing)
                    .nOnOffMemoryPartitionTrigger = m_nOnOffMemoryPartitionTrigger
                    .nContinuousTriggerScope = m_nContinuousTriggerScope
                    .nContinuousTriggerLevelPercent = m_nContinuousTriggerLevelPercent
                End With
                'Ch
                Select Case cDraCond.cInfoCond.sType
                    Case "DRA-162B"
                        cDraConstTmp = cDraConst162B
                    Case "DRA-101C"
                        cDraConstTmp = cDraConst101
                    Case "DRA-107A"
                        cDraConstTmp = cDraConst107
                    Case "DRA-107X"
                        cDraConstTmp = cDraConst10X
                End Select
                For j = 1 To m_nDraNumOfCh(i - 1)
                    ' Channel keys are 100 * (unit - 1) + channel, while the data comes from the
                    ' flat running index. For example, units with 16 and 8 channels give keys 1 to
                    ' 16 from indexes 0 to 15, then keys 101 to 108 from indexes 16 to 23.
                    With cDraCond.cDraChConds(100 * (i - 1) + j)
                        .nChSeries = 100 * (i - 1) + j
                        .nHardOnOff = m_nHardOnOff(nChIndex)
                        .nOnOff = m_nChOnOff(nChIndex)
                        .sName = m_sChName(nChIndex)
                        .sngCoeffA = m_sngChCoeffA(nChIndex)
                        .sngCoeffB = m_sngChCoeffB(nChIndex)
                        .nDPoint = m_nChDPointNum(nChIndex)
                        .sUnit = m_sChUnit(nChIndex)
                        .nBvNum = cDraConstTmp.GetBvNumber(m_sChBvString(nChIndex))
                        .nLpfNum = cDraConstTmp.GetLpfNumber(m_sChLpfString(nChIndex))
                        .nAveNum = m_nChAveNum(nChIndex)
                        .nDTrgOnOff = m_nChDataTrgOnOff(nChIndex)
                        .nDTrgTypeNum = m_nChDataTrgType(nChIndex)
                        .sngDTrgLevel = m_sngChDataTrgLevel(nChIndex)
                        .nRangeNum = m_nChRangeNum(nChIndex)
                        .sngCal = m_sngChCal(nChIndex)
                        .sngSense = m_sngChSense(nChIndex)
                        .nUpperOnOff = m_nChUpperOnOff(nChIndex)
                        .sngUpperLevel = m_sngChUpperLevel(nChIndex)
                        .nLowerOnOff = m_nChLowerOnOff(nChIndex)
                        .sngLowerLevel = m_sngChLowerLevel(nChIndex)
                    End With
                    nChIndex = nChIndex + 1
                Next
                cDraCond.SetValidChConds()

                'Add clsDraCond(ch) to clsDraCondCollection
                cDraConds.Add(i, cDraCond)

                'Finalize
                cDraCond = Nothing
            Next

            'Calculation
            cDraConds.SetDTrgLevelDra_CalDra_CoeffAForBv()
        Catch ex As Exception
            Throw New Exception("SetHeader")
        Finally
            'initialize
            cDraConst162B = Nothing
            cDraConst101 = Nothing
            cDraConst107 = Nothing
            cDraConst10X = Nothing
        End Try
    End Sub

    Public Sub SaveHeader(ByVal sF As String, ByRef sHeader As String)
        Dim sw As StreamWriter = Nothing
        ' Replaces everything from the last '.' with m_sExtnHeader, so run1.dat becomes run1.hed
        ' with the default extension. The search covers the whole path: a dot only in a directory
        ' name cuts the path there, and a path with no dot makes Substring throw.
        sF = sF.Substring(0, sF.LastIndexOf("."c)) & m_sExtnHeader

        Try
            ' Append set to False overwrites an existing header. Encoding.GetEncoding(0) selects
            ' the system default code page, which LoadHeader also uses.
            sw = New StreamWriter(sF, False, Encoding.GetEncoding(0))
        Catch ex As Exception
            Throw
        End Try

        Try
            sw.Write(sHeader)
        Catch ex As Exception
            Throw
        Finally
            ' Close runs in Finally, so the file is released even when Write throws; the exception
            ' is still passed on to the caller.
            sw.Close()
            sw = Nothing
        End Try
    End Sub
    Public Sub LoadHeader(ByVal sF As String, ByRef sHeader As String)
        Dim sr As StreamReader = Nothing
        ' Derives the same path as SaveHeader, so a header saved for a data file is found again
        ' from that data file's name.
        sF = sF.Substring(0, sF.LastIndexOf("."c)) & m_sExtnHeader
        Try
            sr = New StreamReader(sF, Encoding.GetEncoding(0))
        Catch ex As Exception
            Throw
        End Try

        Try
            ' Reads the whole file into the caller's string, including the final CRLF that
            ' SetDraCond later strips.
            sHeader = sr.ReadToEnd()
        Catch ex As Exception
            Throw
        Finally
            sr.Close()
            sr = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Thin wrappers that format one value and pass it with its title to GetHeaderString_ChangeAny;
    ''' DATE and TIME use the same formats as GetHeaderString.
    ''' </summary>
    Public Function GetHeaderString_ChangeDataset(ByVal sHeader As String, ByVal s As String) As String
        Return GetHeaderString_ChangeAny(sHeader, "DATASET", s)
    End Function
    Public Function GetHeaderString_ChangeDate(ByVal sHeader As String, ByVal dateDT As DateTime) As String
        Return GetHeaderString_ChangeAny(sHeader, "DATE", dateDT.ToString("MM-dd-yyyy"))
    End Function
    Public Function GetHeaderString_ChangeTime(ByVal sHeader As String, ByVal dateDT As DateTime) As String
        Return GetHeaderString_ChangeAny(sHeader, "TIME", dateDT.ToString("HH:mm:ss"))
    End Function

    Public Function GetHeaderString_ChangeNumOfSamps(ByVal sHeader As String, ByVal nNumOfSamps As Integer) As String
        Return GetHeaderString_ChangeAny(sHeader, "NUM_SAMPS", nNumOfSamps.ToString)
    End Function

    ''' <summary>
    ''' Replaces one line. It keeps the text before the first occurrence of the title, writes "title
    ''' value" with CRLF, and appends everything after the next LF. The match is the first
    ''' occurrence anywhere, not only at a line start, so a title that also appears in an earlier
    ''' line's value is found there first. If the title is absent, IndexOf returns -1 and the
    ''' following IndexOf call throws.
    ''' </summary>
    Private Function GetHeaderString_ChangeAny(ByVal sHeader As String, ByVal sChangeTitle As String, ByVal sChangeHeader As String) As String

        Dim nChangeTitleIndex As Integer = sHeader.IndexOf(sChangeTitle)
        ' Adding 1 moves past the LF, so sAfterLine starts at the following line and the old value
        ' is dropped.
        Dim nChangeLineIndex As Integer = (sHeader.IndexOf(System.Convert.ToChar(10), nChangeTitleIndex)) + 1
        Dim sBeforeLine As String = sHeader.Substring(0, nChangeTitleIndex)
        Dim sAfterLine As String = sHeader.Substring(nChangeLineIndex)
        sHeader = sBeforeLine
        sHeader = sHeader + sChangeTitle + m_sSpace + sChangeHeader + m_sCRLF
        sHeader = sHeader + sAfterLine
        Return sHeader

    End Function

End Class
