' STAND-IN: this file stands in for one recorder unit (DRA-162B, 16 channels), the device that
' MyDraLibrary (clsDraCtrl / clsDra162BCtrl) drives. The device can't be had here; this keeps
' the settings it is sent and computes its answers from a simulated input signal.
Imports System.Globalization

''' <summary>
''' One channel's settings as the recorder keeps them.
''' </summary>
Public Class clsRecCh
    Public nRng As Integer = 1000          'RNG με (0:OFF)
    Public nSen As Integer = 1000          'SEN ×1000
    Public nBv As Integer = 2              'B.V 0:VOLT 1:0.5V 2:2V
    Public nLpf As Integer = 0             'LPF Hz (0:PASS)
    Public nAve As Integer = 0             'AVE 2^n点平均
    Public nTgl As Integer = 0, sTgl As String = ""   'トリガレベル, ""/U/L
    Public nExl As Integer = 0, sExl As String = ""   '連続トリガ再開レベル
    Public nUpp As Integer = 32767, nLow As Integer = -32768
    Public nArm As Integer = 0             'アラーム保持 1:LOW 2:UPP
    Public blnCal As Boolean, nCal As Integer
    Public dblBalZero As Double            'BALで差し引くμε
    Public Function Clone() As clsRecCh
        Return CType(MemberwiseClone(), clsRecCh)
    End Function
End Class

''' <summary>
''' One recorded file: the points a trigger captured, with the channel settings of that moment.
''' </summary>
Public Class clsRecFile
    Public dblStart, dblClk As Double           '秒 (スタンドインの時計)
    Public nPoints As Integer
    Public dateTrg As Date
    Public cCh() As clsRecCh
End Class

''' <summary>
''' State and command answers of one recorder unit. Answers to channel commands hold one field per
''' selected channel (RES, SET a;b select), joined by commas.
''' </summary>
Public Class clsDraUnit
    Public Const NUM_CH As Integer = 16
    Private Const TOTAL_MEMORY As Integer = 4194304   '全選択chで分け合う記録語数
    Private Const BAL_LIMIT As Double = 2000          'バランス可能なμε
    Private Const EXT_PULSE_SEC As Double = 5         '外部トリガ入力のパルス周期
    Private Const ERR_CMD As String = "ERR-001", ERR_PARAM As String = "ERR-002"
    Private Const ERR_CH As String = "ERR-003", ERR_NOCH As String = "ERR-004"

    Private Shared s_cWatch As Stopwatch = Stopwatch.StartNew()
    Private Shared s_lstTrgOut As New List(Of Double)    '全ユニットのトリガ出力(外部トリガ線)

    Public Event evtIpPort(ByVal sender As Object, ByVal sIP As String, ByVal nPort As Integer)

    Private m_nUnit As Integer
    Private m_cCh(NUM_CH) As clsRecCh
    Private m_blnSel(NUM_CH) As Boolean
    Private m_dblClk As Double = 0.001
    Private m_nMemory As Integer = 1000, m_nPreMemory As Integer = 0, m_nReadStart As Integer
    Private m_tsClock As TimeSpan                     'DTE/TME による本体時計 - PC時計
    Private m_nSrq(1) As Integer
    Private m_nDataNo As Integer
    '記録
    Private m_sMode As String = String.Empty        '""(停止) TRG DTG ETG DIV
    Private m_dblArm, m_dblScan As Double
    Private m_blnRearm As Boolean
    Private m_nScope As Integer
    Private m_lstFile As New List(Of clsRecFile)
    Private m_cOpen As clsRecFile
    Private m_nFileSel As Integer

    Public Sub New(ByVal nUnit As Integer)
        m_nUnit = nUnit
        For ch As Integer = 1 To NUM_CH
            m_cCh(ch) = New clsRecCh
        Next
    End Sub

    Public ReadOnly Property nUnit() As Integer
        Get
            Return m_nUnit
        End Get
    End Property

    Public Shared Function GetTime() As Double
        Return s_cWatch.Elapsed.TotalSeconds
    End Function

    Public Function GetSel() As List(Of Integer)
        Dim lst As New List(Of Integer)
        For ch As Integer = 1 To NUM_CH
            If m_blnSel(ch) Then lst.Add(ch)
        Next
        Return lst
    End Function

    '********************************************************************************
    '*   模擬信号
    '********************************************************************************
    ''' <summary>
    ''' Sensor unbalance of a channel in με: alternating sign, growing with the channel number.
    ''' </summary>
    Private Function GetOffset(ByVal nCh As Integer) As Double
        Return If(nCh Mod 2 = 0, 150, -150) * nCh
    End Function

    ''' <summary>
    ''' Gain of LPF (first order) and AVE (2^n-point mean at the clock) for a sine of f Hz.
    ''' </summary>
    Private Function GetGain(ByVal c As clsRecCh, ByVal f As Double, ByVal dblClk As Double) As Double
        Dim g As Double = 1
        If c.nLpf > 0 Then g = 1 / Math.Sqrt(1 + (f / c.nLpf) ^ 2)
        Dim n As Integer = 1 << c.nAve
        Dim x As Double = Math.PI * f * dblClk
        If n > 1 AndAlso Math.Abs(Math.Sin(x)) > 0.000000001 Then g *= Math.Abs(Math.Sin(n * x) / (n * Math.Sin(x)))
        Return g
    End Function

    ''' <summary>
    ''' Reading of channel nCh at time t in counts: unbalance + a slow sine + 50 Hz ripple (με),
    ''' less the balance, scaled by range, bridge voltage and sensitivity. CAL gives its own count.
    ''' </summary>
    Private Function GetCount(ByVal c As clsRecCh, ByVal nCh As Integer, ByVal t As Double, ByVal blnBal As Boolean, ByVal dblClk As Double) As Integer
        If c.blnCal Then Return Clip(c.nCal)
        If c.nRng = 0 Then Return 0
        Dim f As Double = 0.1 * nCh
        ' Readings here come from a fixed formula of the channel number, the time and the
        ' channel's settings, whereas the recorder itself reports what the gauges wired to it
        ' measure.
        Dim dbl As Double = GetOffset(nCh) - If(blnBal, c.dblBalZero, 0)
        dbl += 100 * ((nCh - 1) Mod 4 + 1) * GetGain(c, f, dblClk) * Math.Sin(2 * Math.PI * f * t + m_nUnit)
        dbl += 10 * GetGain(c, 50, dblClk) * Math.Sin(2 * Math.PI * 50 * t)
        Dim dblBv As Double = If(c.nBv = 1, 0.5, 2.0)
        Return Clip(dbl * 20000 / c.nRng * dblBv / 2 * c.nSen / 1000)
    End Function

    Private Function Clip(ByVal dbl As Double) As Integer
        Return CInt(Math.Max(-32767, Math.Min(32767, Math.Round(dbl))))
    End Function

    Private Function GetNowCount(ByVal nCh As Integer) As Integer
        Return GetCount(m_cCh(nCh), nCh, GetTime(), True, m_dblClk)
    End Function

    '********************************************************************************
    '*   記録 (トリガ、メモリ、ファイル)
    '********************************************************************************
    Private Function IsTrg(ByVal nLevel As Integer, ByVal sType As String, ByVal nVal As Integer) As Boolean
        Select Case sType
            Case "U" : Return nVal >= nLevel
            Case "L" : Return nVal <= nLevel
            Case Else : Return If(nLevel > 0, nVal >= nLevel, nVal <= nLevel)
        End Select
    End Function

    ''' <summary>
    ''' True when any recorded channel with a level meets it at t. "TGL 0" (no suffix) means no
    ''' trigger on that channel; with blnExl the EXL level is used where one is set.
    ''' </summary>
    Private Function IsDataTrg(ByVal cCh() As clsRecCh, ByVal t As Double, ByVal blnExl As Boolean) As Boolean
        For ch As Integer = 1 To NUM_CH
            Dim c As clsRecCh = cCh(ch)
            If c Is Nothing OrElse (c.nTgl = 0 AndAlso c.sTgl = String.Empty) Then Continue For
            Dim blnUseExl As Boolean = blnExl AndAlso (c.nExl <> 0 OrElse c.sExl <> String.Empty)
            If IsTrg(If(blnUseExl, c.nExl, c.nTgl), If(blnUseExl, c.sExl, c.sTgl), GetCount(c, ch, t, True, m_dblClk)) Then Return True
        Next
        Return False
    End Function

    Private m_cRec() As clsRecCh     '記録中chの設定(非記録chはNothing)

    ''' <summary>
    ''' Time of the next trigger up to tNow, or -1. A data trigger is looked for on the clock grid.
    ''' </summary>
    Private Function FindTrg(ByVal tNow As Double) As Double
        Dim tReady As Double = m_dblArm + m_nPreMemory * m_dblClk
        If tNow < tReady Then Return -1
        Select Case m_sMode
            Case "TRG"
                Return tReady
            Case "ETG"
                Dim t As Double = Math.Ceiling(tReady / EXT_PULSE_SEC) * EXT_PULSE_SEC
                SyncLock s_lstTrgOut
                    For Each d As Double In s_lstTrgOut
                        If d >= tReady AndAlso d < t Then t = d
                    Next
                End SyncLock
                Return If(t <= tNow, t, -1)
            Case Else   'DTG, DIV
                Dim t As Double = Math.Max(m_dblScan, tReady)
                Dim nStep As Integer = 0
                While t <= tNow AndAlso nStep < 200000
                    If Not m_blnRearm Then
                        m_blnRearm = Not IsDataTrg(m_cRec, t, True)
                    ElseIf IsDataTrg(m_cRec, t, False) Then
                        Return t
                    End If
                    t += m_dblClk
                    nStep += 1
                End While
                m_dblScan = t
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Brings the recording up to now: opens a file at each trigger, closes it when full, and in
    ''' DIV mode re-arms for the next file.
    ''' </summary>
    Private Sub Update()
        Dim tNow As Double = GetTime()
        Do
            If m_cOpen IsNot Nothing Then
                Dim tEnd As Double = m_cOpen.dblStart + m_cOpen.nPoints * m_cOpen.dblClk
                If tNow < tEnd Then Exit Do
                m_cOpen = Nothing
                If m_sMode <> "DIV" OrElse m_lstFile.Count >= m_nScope _
                   OrElse (m_lstFile.Count + 1) * m_nMemory * CountRec() > TOTAL_MEMORY Then
                    m_sMode = String.Empty
                    Exit Do
                End If
                m_dblArm = tEnd : m_dblScan = tEnd : m_blnRearm = False
            End If
            If m_sMode = String.Empty Then Exit Do
            Dim tTrg As Double = FindTrg(tNow)
            If tTrg < 0 Then Exit Do
            m_cOpen = New clsRecFile With {.dblClk = m_dblClk, .nPoints = m_nMemory,
                .dblStart = tTrg - m_nPreMemory * m_dblClk, .dateTrg = GetRecNow(tTrg), .cCh = New clsRecCh(NUM_CH) {}}
            For ch As Integer = 1 To NUM_CH
                m_cOpen.cCh(ch) = m_cCh(ch).Clone()
            Next
            m_lstFile.Add(m_cOpen)
            If m_sMode <> "ETG" Then
                SyncLock s_lstTrgOut
                    s_lstTrgOut.Add(tTrg)
                End SyncLock
            End If
        Loop
    End Sub

    Private Function CountRec() As Integer
        Dim n As Integer = 0
        For ch As Integer = 1 To NUM_CH
            If m_cRec IsNot Nothing AndAlso m_cRec(ch) IsNot Nothing Then n += 1
        Next
        Return Math.Max(1, n)
    End Function

    Private Function GetRecorded(ByVal f As clsRecFile) As Integer
        Dim n As Long = CLng(Math.Floor((GetTime() - f.dblStart) / f.dblClk + 0.000001))
        Return CInt(Math.Max(0, Math.Min(f.nPoints, n)))
    End Function

    ''' <summary>
    ''' EOC: points of the open file, else the pre-trigger points filled while armed, else the last file.
    ''' </summary>
    Private Function GetEOC() As Integer
        If m_cOpen IsNot Nothing Then Return GetRecorded(m_cOpen)
        If m_sMode <> String.Empty Then Return CInt(Math.Min(m_nPreMemory, Math.Floor((GetTime() - m_dblArm) / m_dblClk)))
        If m_lstFile.Count = 0 Then Return 0
        Return GetRecorded(m_lstFile(m_lstFile.Count - 1))
    End Function

    Private Function GetTotalRecorded() As Integer
        Dim n As Integer = 0
        For Each f As clsRecFile In m_lstFile
            n += GetRecorded(f)
        Next
        Return n
    End Function

    ''' <summary>
    ''' BDT: nCount words of channel nCh from address nStart (files one after another), 0 past the end.
    ''' </summary>
    Private Function GetMemory(ByVal nCh As Integer, ByVal nStart As Integer, ByVal nCount As Integer) As Byte()
        Dim lst As New List(Of Byte)(nCount * 2)
        Dim nAddress As Integer = 0
        For Each f As clsRecFile In m_lstFile
            Dim nRec As Integer = GetRecorded(f)
            For i As Integer = Math.Max(0, nStart - nAddress) To nRec - 1
                If lst.Count >= nCount * 2 Then Exit For
                AddWord(lst, GetCount(f.cCh(nCh), nCh, f.dblStart + i * f.dblClk, True, f.dblClk))
            Next
            nAddress += nRec
        Next
        While lst.Count < nCount * 2
            AddWord(lst, 0)
        End While
        Return lst.ToArray()
    End Function

    Private Function StartRec(ByVal sMode As String, ByVal sArg As String) As String
        Dim lstSel As List(Of Integer) = GetSel()
        If lstSel.Count = 0 Then Return ERR_NOCH
        If sMode = "DIV" Then
            Dim s() As String = sArg.Split(";"c)
            Dim nMem As Integer = ToInt(s(0)), nPre As Integer = ToInt(s(1)), nScope As Integer = ToInt(s(2))
            If nMem < 1 OrElse nPre < 0 OrElse nPre > nMem OrElse nScope < 1 Then Return ERR_PARAM
            m_nMemory = nMem : m_nPreMemory = nPre : m_nScope = nScope
        End If
        StopRec()
        If CLng(m_nMemory) * lstSel.Count > TOTAL_MEMORY Then Return Fields(lstSel.Count, "ERR-016")
        m_lstFile.Clear() : m_nFileSel = 0
        m_cRec = New clsRecCh(NUM_CH) {}
        For Each ch As Integer In lstSel
            m_cRec(ch) = m_cCh(ch)
        Next
        m_sMode = sMode : m_dblArm = GetTime() : m_dblScan = m_dblArm : m_blnRearm = True
        Update()
        Return Fields(lstSel.Count, "END")
    End Function

    Private Sub StopRec()
        If m_cOpen IsNot Nothing Then m_cOpen.nPoints = GetRecorded(m_cOpen)
        m_cOpen = Nothing
        m_sMode = String.Empty
    End Sub

    Private Function GetRecNow(ByVal t As Double) As Date
        Return Date.Now.Add(m_tsClock).AddSeconds(t - GetTime())
    End Function

    '********************************************************************************
    '*   バイナリ応答 (上位バイト先)
    '********************************************************************************
    Private Sub AddWord(ByVal lst As List(Of Byte), ByVal n As Integer)
        lst.Add(CByte((n >> 8) And &HFF))
        lst.Add(CByte(n And &HFF))
    End Sub

    ''' <summary>
    ''' FDT scans nNext.. that are due by now (at most nMax): &amp;H8000, data number, one word per channel.
    ''' </summary>
    Public Function GetScans(ByVal lstCh As List(Of Integer), ByVal dblT0 As Double, ByRef nNext As Long, ByVal nMax As Integer) As Byte()
        Dim lst As New List(Of Byte)
        SyncLock Me
            Dim nDue As Long = CLng(Math.Floor((GetTime() - dblT0) / m_dblClk))
            While nNext <= nDue AndAlso nMax > 0
                AddWord(lst, &H8000)
                AddWord(lst, CInt(nNext Mod 32768))
                For Each ch As Integer In lstCh
                    AddWord(lst, GetCount(m_cCh(ch), ch, dblT0 + nNext * m_dblClk, True, m_dblClk))
                Next
                nNext += 1 : nMax -= 1
            End While
        End SyncLock
        Return lst.ToArray()
    End Function

    '********************************************************************************
    '*   コマンド
    '********************************************************************************
    Private Function ToInt(ByVal s As String) As Integer
        Return Integer.Parse(s.Trim(), NumberStyles.AllowLeadingSign, CultureInfo.InvariantCulture)
    End Function

    Private Function Fields(ByVal nCount As Integer, ByVal s As String) As String
        Return String.Join(",", Enumerable.Repeat(s, Math.Max(1, nCount)))
    End Function

    ''' <summary>
    ''' Sets a value on every selected channel and answers END for each.
    ''' </summary>
    Private Function SetEach(ByVal act As Action(Of clsRecCh)) As String
        Dim lst As List(Of Integer) = GetSel()
        For Each ch As Integer In lst
            act(m_cCh(ch))
        Next
        Return Fields(lst.Count, "END")
    End Function

    ''' <summary>
    ''' One answer per selected channel; ERR-004 when none is selected.
    ''' </summary>
    Private Function AskEach(ByVal fn As Func(Of Integer, String)) As String
        Dim lst As List(Of Integer) = GetSel()
        If lst.Count = 0 Then Return ERR_NOCH
        Return String.Join(",", lst.Select(fn))
    End Function

    ''' <summary>
    ''' Answers one command line: a String (sent with the delimiter) or a Byte() (sent as it is).
    ''' </summary>
    Public Function Execute(ByVal sLine As String) As Object
        Dim sCmd As String = sLine, sArg As String = String.Empty
        If sLine.StartsWith("DIV") Then
            sCmd = "DIV" : sArg = sLine.Substring(3)
        ElseIf sLine.StartsWith("SEN1;") OrElse sLine.StartsWith("SEN2;") Then   'DRA-101形式
            sCmd = "SEN" : sArg = sLine.Substring(5)
        ElseIf sLine.IndexOf(" "c) > 0 Then
            sCmd = sLine.Substring(0, sLine.IndexOf(" "c)) : sArg = sLine.Substring(sLine.IndexOf(" "c) + 1).Trim()
        End If
        SyncLock Me
            Try
                Update()
                Return Command(sCmd, sArg)
            Catch ex As Exception
                Return ERR_PARAM
            End Try
        End SyncLock
    End Function

    Private Function Command(ByVal sCmd As String, ByVal sArg As String) As Object
        Dim n As Integer
        Select Case sCmd
            Case "RES"
                Array.Clear(m_blnSel, 0, m_blnSel.Length)
                Return "END"
            Case "SET"
                Dim s() As String = sArg.Split(";"c)
                Dim nF As Integer = ToInt(s(0)), nL As Integer = ToInt(s(1))
                If nF < 1 OrElse nL < nF Then Return ERR_PARAM
                Dim lst As New List(Of String)
                For ch As Integer = nF To nL
                    If ch <= NUM_CH Then m_blnSel(ch) = True
                    lst.Add(If(ch <= NUM_CH, "END", ERR_CH))
                Next
                Return String.Join(",", lst)
            Case "VER"
                Return "V1.00"
            Case "DTE", "TME"
                Dim s() As String = sArg.Split(";"c)
                Dim d As Date = Date.Now.Add(m_tsClock)
                If sCmd = "DTE" Then
                    d = New Date(2000 + ToInt(s(0)), ToInt(s(1)), ToInt(s(2))).Add(d.TimeOfDay)
                Else
                    d = d.Date.Add(New TimeSpan(ToInt(s(0)), ToInt(s(1)), ToInt(s(2))))
                End If
                m_tsClock = d - Date.Now
                Return "END"
            Case "CLK"
                Dim dbl As Double = Double.Parse(sArg.Replace(","c, "."c), CultureInfo.InvariantCulture)
                If dbl < 0.05 OrElse dbl > 3600000 Then Return ERR_PARAM
                m_dblClk = dbl / 1000
                Return Fields(GetSel().Count, "END")
            Case "MRY"
                Dim nSel As Integer = Math.Max(1, GetSel().Count)
                If sArg = "?" Then Return AskEach(Function(ch) GetTotalRecorded().ToString())
                If sArg.Contains(";") Then          '読出し窓 長さ;先頭
                    n = ToInt(sArg.Split(";"c)(0))
                    m_nReadStart = ToInt(sArg.Split(";"c)(1))
                    If n < 1 OrElse m_nReadStart < 0 Then Return ERR_PARAM
                ElseIf sArg.StartsWith("-") Then    'プリトリガ
                    n = -ToInt(sArg)
                    If n > m_nMemory Then Return Fields(nSel, ERR_PARAM)
                    m_nPreMemory = n
                Else                                '記録長
                    n = ToInt(sArg)
                    If n < 1 OrElse CLng(n) * nSel > TOTAL_MEMORY Then Return Fields(nSel, ERR_PARAM)
                    m_nMemory = n : m_nPreMemory = Math.Min(m_nPreMemory, n)
                End If
                Return Fields(GetSel().Count, "END")
            Case "B.V", "LPF", "AVE", "RNG", "SEN", "UPP", "LOW", "CAL"
                n = ToInt(sArg)
                Select Case sCmd
                    Case "B.V" : If n < 0 OrElse n > 2 Then Return ERR_PARAM
                        Return SetEach(Sub(c) c.nBv = n)
                    Case "LPF" : If Not {0, 10, 30, 100, 300, 1000}.Contains(n) Then Return ERR_PARAM
                        Return SetEach(Sub(c) c.nLpf = n)
                    Case "AVE" : If n < 0 OrElse n > 10 Then Return ERR_PARAM
                        Return SetEach(Sub(c) c.nAve = n)
                    Case "RNG" : If Not {0, 100, 200, 500, 1000, 2000, 5000}.Contains(n) Then Return ERR_PARAM
                        Return SetEach(Sub(c) c.nRng = n)
                    Case "SEN" : If n < 300 OrElse n > 1300 Then Return ERR_PARAM
                        Return SetEach(Sub(c) c.nSen = n)
                    Case "UPP" : If n < -32768 OrElse n > 32767 Then Return ERR_PARAM
                        Return SetEach(Sub(c)
                                           c.nUpp = n : c.nArm = c.nArm And 1
                                       End Sub)
                    Case "LOW" : If n < -32768 OrElse n > 32767 Then Return ERR_PARAM
                        Return SetEach(Sub(c)
                                           c.nLow = n : c.nArm = c.nArm And 2
                                       End Sub)
                    Case Else : If Math.Abs(n) > 10000 Then Return ERR_PARAM
                        Return SetEach(Sub(c)
                                           c.blnCal = True : c.nCal = n
                                       End Sub)
                End Select
            Case "TGL", "EXL"
                Dim sType As String = String.Empty
                If sArg.EndsWith("U") OrElse sArg.EndsWith("L") Then sType = sArg.Substring(sArg.Length - 1) : sArg = sArg.Substring(0, sArg.Length - 1)
                n = ToInt(sArg)
                If n < -32768 OrElse n > 32767 Then Return ERR_PARAM
                If sCmd = "TGL" Then Return SetEach(Sub(c)
                                                        c.nTgl = n : c.sTgl = sType
                                                    End Sub)
                Return SetEach(Sub(c)
                                   c.nExl = n : c.sExl = sType
                               End Sub)
            Case "MON"
                Return SetEach(Sub(c) c.blnCal = False)
            Case "BAL"
                Return AskEach(Function(ch)
                                   Dim c As clsRecCh = m_cCh(ch)
                                   If c.nBv = 0 Then Return "ERR-012"       '電圧入力はバランス不可
                                   c.dblBalZero = Math.Max(-BAL_LIMIT, Math.Min(BAL_LIMIT, GetOffset(ch)))
                                   Return If(Math.Abs(GetOffset(ch)) > BAL_LIMIT, "ERR-011", "END")
                               End Function)
            Case "CHK"
                n = ToInt(sArg)
                If n = 0 Then Return "ROM-OK"
                If n = 1 Then Return "RAM-OK"
                If n > 5 OrElse n < 0 Then Return ERR_PARAM
                Return AskEach(Function(ch)
                                   If m_cCh(ch).nBv = 0 Then Return "ERR-011"
                                   Select Case n
                                       Case 2 : Return (1000 - ch).ToString()                 '絶縁 MΩ
                                       Case 3 : Return GetCount(m_cCh(ch), ch, GetTime(), False, m_dblClk).ToString()
                                       Case 4 : Return CInt(GetOffset(ch)).ToString()          '初期不平衡 με
                                       Case Else : Return m_cCh(ch).nSen.ToString()
                                   End Select
                               End Function)
            Case "MDT"
                Return AskEach(Function(ch) GetNowCount(ch).ToString())
            Case "ARM"
                Return AskEach(Function(ch)
                                   Dim c As clsRecCh = m_cCh(ch)
                                   Dim v As Integer = GetNowCount(ch)
                                   If v > c.nUpp Then c.nArm = c.nArm Or 2
                                   If v < c.nLow Then c.nArm = c.nArm Or 1
                                   Return c.nArm.ToString()
                               End Function)
            Case "EOC"
                Return AskEach(Function(ch) GetEOC().ToString())
            Case "TRG", "DTG", "ETG", "DIV"
                Return StartRec(sCmd, sArg)
            Case "HLT", "STP"
                If sArg <> String.Empty AndAlso sArg <> "S" Then Return ERR_PARAM
                StopRec()
                Return "END"
            Case "SRQ"
                m_nSrq = Array.ConvertAll(Of String, Integer)(sArg.Split(";"c), AddressOf ToInt)
                Return "END"
            Case "TTM"
                ToInt(sArg)
                Dim d As Date = GetRecNow(GetTime())
                If m_lstFile.Count > 0 Then d = m_lstFile(If(m_nFileSel > 0, m_nFileSel, m_lstFile.Count) - 1).dateTrg
                Return d.ToString("yy/MM/dd HH:mm:ss", CultureInfo.InvariantCulture)
            Case "FLN"
                Dim nDone As Integer = m_lstFile.Count - If(m_cOpen Is Nothing, 0, 1)
                If sArg = "?" Then Return nDone.ToString()
                n = ToInt(sArg.TrimStart("S"c))
                If n < 1 OrElse n > m_lstFile.Count Then Return ERR_PARAM
                If sArg.StartsWith("S") Then Return GetRecorded(m_lstFile(n - 1)).ToString()
                m_nFileSel = n
                Return "END"
            Case "BDT"
                n = ToInt(sArg)
                Dim lstSel As List(Of Integer) = GetSel()
                If n < 1 Then Return ERR_PARAM
                If lstSel.Count = 0 Then Return ERR_NOCH
                Return GetMemory(lstSel(0), m_nReadStart, n)
            Case "FDT", "QDT"
                Dim lstSel As List(Of Integer) = GetSel()
                If lstSel.Count = 0 Then Return ERR_NOCH
                If sCmd = "FDT" AndAlso sArg <> "1" Then Return ERR_PARAM
                Dim lst As New List(Of Byte)
                If sCmd = "FDT" Then
                    AddWord(lst, &H8000) : AddWord(lst, m_nDataNo) : m_nDataNo = (m_nDataNo + 1) Mod 32768
                End If
                For Each ch As Integer In lstSel
                    AddWord(lst, GetNowCount(ch))
                Next
                Return lst.ToArray()
            Case "Z-IPPORT-SET"
                Dim s() As String = sArg.Split("/"c)
                n = ToInt(s(1))
                If s.Length <> 2 OrElse Not Net.IPAddress.TryParse(s(0), Nothing) OrElse n < 1 OrElse n > 65535 Then Return ERR_PARAM
                RaiseEvent evtIpPort(Me, s(0), n)
                Return "END"
        End Select
        Return ERR_CMD
    End Function

End Class
