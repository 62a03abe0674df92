Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports MyDraLibrary

Public Class MyDraLibraryTests

    ' Loopback recorder: RES clears the channel selection, "SET a;b" selects a..b (channels above
    ' m_nPresent answer ERRCH), any other command answers one field per selected channel.
    Private ReadOnly m_lstSent As New List(Of String)
    ''' <summary>
    ''' Per-command answers: given a channel, each function returns that channel's field. A command
    ''' with no entry answers "END".
    ''' </summary>
    Private ReadOnly m_dicAnswer As New Dictionary(Of String, Func(Of Integer, String))
    ''' <summary>
    ''' m_nPresent sets how many amplifiers answer "SET". Tests lower it to make the top channels
    ''' missing.
    ''' </summary>
    Private m_nPresent As Integer = 16

    Private Sub Serve(l As TcpListener)
        ' Only one client is served. Reading stops when ReadLine returns Nothing, that is, once
        ' the controller closes the link.
        Using client = l.AcceptTcpClient()
            Dim st = client.GetStream()
            st.ReadTimeout = 10000
            Dim r As New StreamReader(st, Encoding.ASCII)
            Dim sel As New SortedSet(Of Integer)
            Dim s As String = r.ReadLine()
            Do While s IsNot Nothing
                m_lstSent.Add(s)
                Dim f As Func(Of Integer, String) = Nothing
                ' Unless the command is "SET", the answer covers the channels selected so far.
                Dim chs As IEnumerable(Of Integer) = sel
                If s = "RES" Then
                    sel.Clear()
                    f = Function(ch) "END"
                ElseIf s.StartsWith("SET ") Then
                    Dim sChs = s.Substring(4).Split(";"c)
                    ' The reply covers the whole asked range, but only present channels join the
                    ' selection. With m_nPresent 8, "SET 1;9" answers eight "END" fields and a
                    ' ninth "ERRCH", and selects 1 to 8.
                    chs = Enumerable.Range(CInt(sChs(0)), CInt(sChs(1)) - CInt(sChs(0)) + 1).ToList()
                    f = Function(ch) If(ch <= m_nPresent, "END", "ERRCH")
                    sel.UnionWith(chs.Where(Function(ch) ch <= m_nPresent))
                ElseIf Not m_dicAnswer.TryGetValue(s, f) Then
                    f = Function(ch) "END"
                End If
                ' With no channel selected, the reply is the single field f(0). After "RES", for
                ' example, that is "END".
                Dim sAns = If(chs.Any(), String.Join(",", chs.Select(f)), f(0)) & vbCrLf
                st.Write(Encoding.ASCII.GetBytes(sAns), 0, sAns.Length)
                s = r.ReadLine()
            Loop
        End Using
    End Sub

    ''' <summary>Runs a job on a DRA-162B controller connected to the loopback recorder; gives the command lines it sent.</summary>
    Private Function Run(job As Action(Of clsDraCtrl)) As String()
        ' Port 0 lets the system pick a free port. It is read back from LocalEndpoint before the
        ' controller connects.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Try
            Dim t = Task.Run(Sub() Serve(l))
            Dim cIf As New MyIfCtrl.clsSocketCond
            cIf.sHostIP = IPAddress.Loopback.ToString()
            cIf.nPortNumber = CType(l.LocalEndpoint, IPEndPoint).Port
            Dim ctrl As New clsDra162BCtrl
            ctrl.SetCond(cIf)
            ctrl.cConstDra = New clsConstDra162B
            ctrl.OpenIf()
            Try
                ' The job runs off the test thread with a 60 s limit. CloseIf in Finally ends the
                ' link, which lets Serve's ReadLine return Nothing so the server task can finish
                ' within the 5 s wait that follows.
                Assert.True(Task.Run(Sub() job(ctrl)).Wait(60000), "job timed out")
            Finally
                ctrl.CloseIf()
            End Try
            Assert.True(t.Wait(5000))
            Return m_lstSent.ToArray()
        Finally
            ' The listener is stopped even when an assertion above fails.
            l.Stop()
        End Try
    End Function

    Private Shared Sub AssertInOrder(sent As String(), ParamArray expected As String())
        ' Each expected line is searched for from just past the previous match, so other lines may
        ' come between them. Sent A, X, B passes for A, B but fails for B, A.
        Dim n As Integer = 0
        For Each s In expected
            n = Array.IndexOf(sent, s, n)
            Assert.True(n >= 0, s & " not sent in order: " & String.Join(" | ", sent))
            n += 1
        Next
    End Sub

    <Fact>
    Public Sub SetDraWithCheckHardOnOffFindsAmplifiersSendsSettingsAndReadsVersion()
        ' With 8 amplifiers present, the ninth channel answers "ERRCH" and is marked absent.
        m_nPresent = 8
        ' The memory probes halve: 4194304, then 2097152, then 1048576. The first two answer
        ' ERR-003, so the first one accepted is 1048576, which comes back in nMax.
        m_dicAnswer("MRY 4194304") = Function(ch) "ERR-003"
        m_dicAnswer("MRY 2097152") = Function(ch) "ERR-003"
        m_dicAnswer("VER") = Function(ch) "1.02"
        Dim cond As New clsDraCond("DRA-162B", 1, 16)
        With cond.cDraChConds
            ' Ch 1's B.V differs from the rest, so it is sent alone and ch 2 to 8 share "B.V 2".
            ' Ch 2's trigger level and ch 3's upper level each go out right after the default sent
            ' to the group.
            .ItemByKey(1).nBvNum = 0
            .ItemByKey(2).nDTrgOnOff = 1 : .ItemByKey(2).nDTrgLevelDra = 500
            .ItemByKey(3).nUpperOnOff = 1 : .ItemByKey(3).nUpperLevelDra = 2000
        End With
        Dim nMax As Integer
        Dim sent = Run(Sub(c) c.SetDraWithCheckHardOnOff(cond, nMax))
        AssertInOrder(sent, "HLT S", "SET 1;16", "SET 1;9", "SET 1;8", "MRY 4194304", "MRY 2097152", "MRY 1048576",
                      "RES", "SET 1;1", "B.V 0", "RES", "SET 2;8", "B.V 2", "LPF 0", "AVE 0",
                      "TGL 0", "SET 2;2", "TGL 500", "RNG 1000", "SEN 1000",
                      "UPP 32767", "SET 3;3", "UPP 2000", "LOW -32768", "SET 1;8", "CLK 1", "MRY 1001", "MRY -0", "VER")
        ' Once the probe finds 8 channels, no later command selects all 16 again.
        Assert.DoesNotContain("SET 1;16", sent.Skip(Array.IndexOf(sent, "SET 1;8")))
        Assert.Equal(1048576, nMax)
        Assert.Equal(1, cond.cDraChConds(8).nHardOnOff)
        Assert.Equal(0, cond.cDraChConds(9).nHardOnOff)
        ' The missing ch 9 loses both its hardware flag and its on/off flag.
        Assert.Equal(0, cond.cDraChConds(9).nOnOff)
        Assert.Equal("1.02", cond.cInfoCond.sVer)
    End Sub

    <Fact>
    Public Sub SetBalanceTakesOffsetFromMdtOnErr11AndStrainErr12AndResendsLevels()
        ' BAL answers ERR-011 for ch 1, ERR-012 for even channels and END otherwise. MDT gives ch
        ' × 120 counts, except that ch 2 reads 32767.
        m_dicAnswer("BAL") = Function(ch) If(ch = 1, "ERR-011", If(ch Mod 2 = 0, "ERR-012", "END"))
        m_dicAnswer("MDT") = Function(ch) If(ch = 2, "32767", (ch * 120).ToString())
        Dim cond As New clsDraCond("DRA-162B", 1, 16)
        For ch = 5 To 16
            ' With balance off on ch 5 to 16, the balance selection is "SET 1;4".
            cond.cDraChConds(ch).nBalOnOff = 0
        Next
        cond.cDraChConds.SetOnOffArrayAll()
        ' AForBv 2 (A 0.5 at 0.5Vrms): values are shown as raw × 2 + B.
        cond.cDraChConds(1).sngCoeffA = 0.5 : cond.cDraChConds(1).sngCoeffAForBv = 2
        cond.cDraChConds(4).sngCoeffA = 0.5 : cond.cDraChConds(4).sngCoeffAForBv = 2
        cond.cDraChConds(2).sngCoeffB = 7
        cond.cDraChConds(3).sngCoeffB = 7
        Dim sent = Run(Sub(c) c.SetBalance(cond, True))
        AssertInOrder(sent, "RES", "SET 1;4", "BAL", "MDT", "TGL 0", "UPP 32767", "LOW -32768", "SET 1;16")
        ' Ch 1 (ERR-011) reads 120 counts, shown as 120 × 2 = 240, so B = −240 brings it to zero.
        ' Ch 4 (ERR-012) reads 480, giving 960 and B = −960. Ch 2's reading of 32767 gives no
        ' offset, and ch 3 answered END, so both have their preset 7 reset to 0.
        Assert.Equal(-240.0F, cond.cDraChConds(1).sngCoeffB)
        Assert.Equal(0.0F, cond.cDraChConds(2).sngCoeffB)
        Assert.Equal(0.0F, cond.cDraChConds(3).sngCoeffB)
        Assert.Equal(-960.0F, cond.cDraChConds(4).sngCoeffB)
    End Sub

    ''' <summary>
    ''' A large and a one-count negative level are both tried, and both must be sent with their
    ''' value unchanged.
    ''' </summary>
    <Theory>
    <InlineData(-1000)>
    <InlineData(-1)>
    Public Sub NegativeTriggerContinuousAndAlarmLevelsGoOutAsTheyAre(nLevel As Integer)
        m_dicAnswer("MDT") = Function(ch) "0"
        Dim cond As New clsDraCond("DRA-162B", 1, 16)
        cond.cCommonCond.nOnOffMemoryPartitionTrigger = 1
        cond.cCommonCond.nContinuousTriggerLevelPercent = 100
        For ch = 1 To 3
            ' Trigger types 0, 1 and 2 on ch 1 to 3 add no suffix, "U" and "L" to the TGL command.
            ' With the partition trigger at 100 %, the same forms follow as EXL.
            cond.cDraChConds(ch).nDTrgOnOff = 1 : cond.cDraChConds(ch).nDTrgTypeNum = ch - 1 : cond.cDraChConds(ch).sngDTrgLevel = nLevel
        Next
        cond.cDraChConds(1).nUpperOnOff = 1 : cond.cDraChConds(1).sngUpperLevel = nLevel
        cond.cDraChConds(1).nLowerOnOff = 1 : cond.cDraChConds(1).sngLowerLevel = nLevel
        cond.cDraChConds.SetOnOffArrayAll()
        ' Even without balancing, SetBalance sends the trigger and alarm levels.
        Dim sent = Run(Sub(c) c.SetBalance(cond, False))
        Dim s As String = nLevel.ToString()
        AssertInOrder(sent, "TGL " & s, "TGL " & s & "U", "TGL " & s & "L", "EXL " & s, "EXL " & s & "U", "EXL " & s & "L", "UPP " & s, "LOW " & s)
    End Sub

    <Fact>
    Public Sub TriggerTimeIsReadForTheAskedFileInAnyCulture()
        m_dicAnswer("TTM 0") = Function(ch) "10/12/08 12:34:56"
        Dim d As Date
        Dim sent = Run(Sub(c)
                           Dim ci = Threading.Thread.CurrentThread.CurrentCulture
                           ' The culture is set inside the job because the job runs on a pool
                           ' thread, and the current culture belongs to each thread. The answer
                           ' must parse as two-digit year, then month, then day, whatever the
                           ' culture.
                           Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                           Try
                               d = c.GetTTM(2)
                           Finally
                               Threading.Thread.CurrentThread.CurrentCulture = ci
                           End Try
                       End Sub)
        ' "FLN 2" chooses the file before "TTM 0" reads its time.
        AssertInOrder(sent, "FLN 2", "TTM 0")
        Assert.Equal(New Date(2010, 12, 8, 12, 34, 56), d)
    End Sub

    <Fact>
    Public Sub SetCheckSendsChkAndStoresEachChannelsAnswer()
        m_dicAnswer("CHK 0") = Function(ch) "OK"
        m_dicAnswer("CHK 2") = Function(ch) (ch * 10).ToString()
        Dim conds As New clsDraChCondCollection(1, 16)
        ' With ch 2's check off, the selection is sent as "SET 1;1" and "SET 3;16".
        conds(2).nCheckOnOff = 0
        conds.SetOnOffArrayAll()
        Dim sent = Run(Sub(c)
                           c.SetCheck(-1, conds)
                           c.SetCheck(0, conds)
                           ' The CHK 0 answer is checked inside the job, before CHK 2 overwrites
                           ' the same sData fields.
                           Assert.Equal("OK", conds(16).sData)
                           c.SetCheck(2, conds)
                       End Sub)
        AssertInOrder(sent, "RES", "SET 1;1", "SET 3;16", "CHK 0", "CHK 2")
        ' CHK 2 answers ch × 10, so ch 1 gets "10" and ch 16 gets "160". The unselected ch 2 keeps
        ' an empty string.
        Assert.Equal("10", conds(1).sData)
        Assert.Equal(String.Empty, conds(2).sData)
        Assert.Equal("160", conds(16).sData)
    End Sub

    <Fact>
    Public Sub SetCalSendsRangeSenseAndCalLevels()
        Dim conds As New clsDraChCondCollection(1, 16)
        ' Ch 2's own cal value is 250 and ch 3 is left out. The expected lines show the others
        ' going out at 1000.
        conds(2).nCalDra = 250
        conds(3).nCalOnOff = 0
        conds.SetOnOffArrayAll()
        Dim sent = Run(Sub(c)
                           c.SetCal(1, conds)
                           c.SetCal(-1, conds)
                           c.SetCal(9, conds)
                       End Sub)
        ' SetCal(1) sends 250 to ch 2 alone and 1000 to ch 1 and 4 to 16. SetCal(−1) sends the
        ' same values negated. SetCal(9) selects all 16 channels and sends "MON". A zero cal value
        ' is never sent.
        AssertInOrder(sent, "RNG 1000", "SEN 1000", "SET 2;2", "CAL 250", "SET 1;1", "SET 4;16", "CAL 1000",
                      "CAL -1000", "CAL -250", "SET 1;16", "MON")
        Assert.DoesNotContain("CAL 0", sent)
    End Sub

    <Fact>
    Public Sub SetDraUpperLowerSendsLevelsAndReportsErrorReplies()
        Dim conds As New clsDraChCondCollection(1, 16)
        conds(1).nUpperOnOff = 1 : conds(1).nUpperLevelDra = 1200
        conds(5).nLowerOnOff = 1 : conds(5).nLowerLevelDra = 300
        ' The recorder answers ERR-016 to ch 5's lower level.
        m_dicAnswer("LOW 300") = Function(ch) "ERR-016"
        Dim sent = Run(Sub(c)
                           ' The error reply is turned into an Exception whose message holds the
                           ' recorder's code.
                           Dim ex = Assert.Throws(Of Exception)(Sub() c.SetDraUpperLower(conds))
                           Assert.Contains("ERR-016", ex.Message)
                       End Sub)
        ' Each limit first goes to all 16 channels as the full-scale default (32767 up, −32768
        ' down), then to the channels that set one.
        AssertInOrder(sent, "SET 1;16", "UPP 32767", "SET 1;1", "UPP 1200", "SET 1;16", "LOW -32768", "SET 5;5", "LOW 300")
    End Sub

    ''' <summary>Opens clsDra_CheckRecv's parsing to the test.</summary>
    Private Class CheckRecv
        Inherits clsDra_CheckRecv
        ''' <summary>
        ''' The fields are handed to the protected parse methods as their response state. Their
        ''' sizes set what counts as complete: one text field and four bytes.
        ''' </summary>
        Public sResponse As String
        Public nIndex As Integer
        Public sArray As String() = New String(0) {}
        Public bytArray As Byte() = New Byte(3) {}
        Public nCount As Integer
        Public blnFinished As Boolean
        Public Sub New()
            ' sDelimLast is set before SetInit_ResponseParam resets the response text and index.
            sDelimLast = vbLf
            SetInit_ResponseParam(sResponse, nIndex)
        End Sub
        Public Sub Ascii(s As String)
            CheckAscii(s, s.Length, sResponse, nIndex, sArray, blnFinished)
        End Sub
        Public Sub Binary(b As Byte())
            CheckBinary(b, b.Length, nCount, bytArray, blnFinished)
        End Sub
    End Class

    <Fact>
    Public Sub CheckRecvJoinsChunksUntilTerminatorOrFullLength()
        Dim c As New CheckRecv
        c.Ascii("END,ER")
        Assert.False(c.blnFinished)
        ' The first chunk has no terminator and stays pending. The second ends the reply, and the
        ' joined text lands whole in sArray(0) without its CR LF.
        c.Ascii("R-011" & vbCrLf)
        Assert.True(c.blnFinished)
        Assert.Equal("END,ERR-011", c.sArray(0))

        c = New CheckRecv
        c.Binary(New Byte() {1, 2})
        Assert.False(c.blnFinished)
        ' Binary data is done once bytArray's four bytes are filled. A fifth byte past that length
        ' throws.
        c.Binary(New Byte() {3, 4})
        Assert.True(c.blnFinished)
        Assert.Equal(New Byte() {1, 2, 3, 4}, c.bytArray)
        Assert.ThrowsAny(Of Exception)(Sub() c.Binary(New Byte() {5}))
    End Sub

    <Fact>
    Public Sub CalAndLevelSetsConvertToRecorderCountsAndBack()
        Dim cal As New clsDraCalSet
        ' With Bv number 2, 1234.6 becomes 1230 and 20000 is held at 10000. With Bv number 1, the
        ' set value is a quarter (1000 → 250), and GetCalValue reverses it.
        Assert.Equal(1230.0F, cal.GetDraCalSet(1234.6F, 1.0F, 2.0F))
        Assert.Equal(10000.0F, cal.GetDraCalSet(20000.0F, 1.0F, 2.0F))
        Assert.Equal(250.0F, cal.GetDraCalSet(1000.0F, 1.0F, 1))          ' Bv 0.5
        Assert.Equal(1000.0F, cal.GetCalValue(250.0F, 1.0F, 1))
        Assert.Equal(123.0, cal.GetDraCalVoltFromDraCalSet(1230.0F, 10.0F), 3)

        Dim trg As New clsDraTrgLevelSet
        Dim lvl As Single = 1.0F
        ' For type 0, B is left out: 1.0 / 0.001 = 1000 counts, even with B = 5. The level is
        ' written back as counts × A.
        Assert.Equal(1000, trg.GetDraTrgLevelSet(lvl, 0, 0.001F, 5.0F, 2))
        Assert.Equal(1.0, lvl, 4)
        lvl = -0.0004F
        ' −0.0004 is −0.4 counts, sent as −1, and the level is written back as −1 × 0.001 =
        ' −0.001.
        Assert.Equal(-1, trg.GetDraTrgLevelSet(lvl, 0, 0.001F, 0.0F, 2))
        Assert.Equal(-0.001, lvl, 5)
        lvl = 1.5F
        ' Type 1 subtracts B: (1.5 − 0.5) / 0.001 = 1000.
        Assert.Equal(1000, trg.GetDraTrgLevelSet(lvl, 1, 0.001F, 0.5F, 2))
        lvl = 100.0F
        ' 100 / 0.001 = 100000 counts, held at 32767 or −32767, and the written-back level shows
        ' the limit.
        Assert.Equal(32767, trg.GetDraTrgLevelSet(lvl, 0, 0.001F, 0.0F, 2))
        Assert.Equal(32.767, lvl, 3)
        lvl = -100.0F
        Assert.Equal(-32767, trg.GetDraTrgLevelSet(lvl, 0, 0.001F, 0.0F, 2))
        Assert.Equal(-32.767, lvl, 3)

        Dim upp As New clsDraUpperLevelSet
        lvl = 1.5F
        ' (1.5 − 0.5) / 0.001 = 1000 counts, a quarter of that for Bv number 1 gives 250, and the
        ' level is left at 1.5. Upper levels are held at 32751 and −32752.
        Assert.Equal(250, upp.GetDraUpperLevelSet(lvl, 0.001F, 0.5F, 1))    ' Bv 0.5
        Assert.Equal(1.5, lvl, 4)
        lvl = 40.0F
        Assert.Equal(32751, upp.GetDraUpperLevelSet(lvl, 0.001F, 0.0F, 2))
        lvl = -40.0F
        Assert.Equal(-32752, upp.GetDraUpperLevelSet(lvl, 0.001F, 0.0F, 2))
        Assert.Equal(-32.752, lvl, 3)

        Dim coeff As New clsDraCoeffSetForBv
        ' Bv number 1 scales A by four (0.5 → 2). Bv number 2 leaves it as is.
        Assert.Equal(2.0F, coeff.DraCoeffSet(0.5F, 1))
        Assert.Equal(0.5F, coeff.DraCoeffSet(0.5F, 2))
    End Sub

    ''' <summary>Two channels of sixteen on: ch 1 "LOAD" 0.5 kN/count at 0.5Vrms, ch 2 with a data trigger and an upper alarm.</summary>
    Private Shared Function NewConds() As clsDraCondCollection
        ' Unit 1 keeps ch 1 and 2 on. SetValidChConds runs after the channel edits, and
        ' SetDTrgLevelDra_CalDra_CoeffAForBv then derives the count levels and ch 1's AForBv of
        ' 0.5 × 4 = 2.
        Dim conds As New clsDraCondCollection("DRA-162B", 1, 16, MyIfCtrl.clsIfConst.eIfType.nSocket)
        With conds(1)
            For ch = 3 To 16
                .cDraChConds(ch).nOnOff = 0
            Next
            .cInfoCond.sVer = "1.02"
            .cCommonCond.nMeasMemory = 3
            .cDraChConds(1).sName = "LOAD" : .cDraChConds(1).sUnit = "kN"
            .cDraChConds(1).sngCoeffA = 0.5 : .cDraChConds(1).nBvNum = 1 : .cDraChConds(1).nDPoint = 2
            .cDraChConds(2).nDTrgOnOff = 1 : .cDraChConds(2).sngDTrgLevel = 100
            .cDraChConds(2).nUpperOnOff = 1 : .cDraChConds(2).sngUpperLevel = 50
            .SetValidChConds()
        End With
        conds.SetDTrgLevelDra_CalDra_CoeffAForBv()
        Return conds
    End Function

    ''' <summary>Writes rec.hed and rec.dat (frames ch1,ch2: 100,7 / 200,8 / 32767,9) into a new folder.</summary>
    Private Shared Function WriteRecording(conds As clsDraCondCollection) As String
        ' Each recording gets its own GUID-named folder under the temp path. The header is saved
        ' first, beside rec.dat, and the data is then written as Int16 values, ch 1 then ch 2, in
        ' each of three frames.
        Dim sDir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Dim sDat = Path.Combine(sDir, "rec.dat")
        Dim h As New clsDraFileHeader(".hed", "DRA7162", "2.0.0")
        h.SaveHeader(sDat, h.GetHeaderString(sDat, conds))
        Using w As New BinaryWriter(File.Create(sDat))
            For Each v As Short In New Short() {100, 7, 200, 8, 32767, 9}
                w.Write(v)
            Next
        End Using
        Return sDat
    End Function

    <Fact>
    Public Sub HeaderRoundTripsConditionsAndDataFileSplitsIntoChannels()
        Dim conds = NewConds()
        Dim sDat = WriteRecording(conds)
        Try
            Dim h As New clsDraFileHeader(".hed", "DRA7162", "2.0.0")
            Dim sHeader As String = Nothing
            h.LoadHeader(sDat, sHeader)
            ' The DPOINT row shows two decimals for ch 1 and none for ch 2.
            Assert.Contains("DRA_CH_DPOINT ####.##,#######", sHeader)
            Dim back As clsDraCondCollection = Nothing
            h.SetDraCond(sHeader, back)
            Assert.True(back(1).cInfoCond.EqualProperties(conds(1).cInfoCond))
            Assert.True(back(1).cDraChConds.EqualProperties(conds(1).cDraChConds))
            Assert.Equal(conds(1).cDraChConds(2).nUpperLevelDra, back(1).cDraChConds(2).nUpperLevelDra)
            ' A header that states 17 channels is rejected with an exception.
            Assert.Throws(Of Exception)(Sub() h.SetDraCond(sHeader.Replace("DRA_NUM_CH 16", "DRA_NUM_CH 17"), back))

            Dim fd As New clsDraFileData
            fd.sTempPath = Path.GetDirectoryName(sDat)
            ' One Single file per channel, numbered 001, 002, and so on, is written into
            ' sTempPath. Ch 1 raw 100 and 200 become 200 and 400 through AForBv 2, and 32767
            ' becomes +Infinity. Ch 2 keeps 7, 8 and 9.
            fd.LoadData_ToTempSingleFile(sDat, conds)
            Using r1 As New BinaryReader(File.OpenRead(Path.Combine(Path.GetDirectoryName(sDat), "001.sng"))),
                  r2 As New BinaryReader(File.OpenRead(Path.Combine(Path.GetDirectoryName(sDat), "002.sng")))
                Assert.Equal({200.0F, 400.0F, Single.PositiveInfinity}, {r1.ReadSingle(), r1.ReadSingle(), r1.ReadSingle()})
                Assert.Equal({7.0F, 8.0F, 9.0F}, {r2.ReadSingle(), r2.ReadSingle(), r2.ReadSingle()})
            End Using
        Finally
            ' The whole folder goes, header and temp files included, even when an assertion fails.
            Directory.Delete(Path.GetDirectoryName(sDat), True)
        End Try
    End Sub

    <Fact>
    Public Sub FileToCsvWritesConditionRowsAndPhysicalValues()
        Dim sDat = WriteRecording(NewConds())
        Try
            Dim sCsv = Path.Combine(Path.GetDirectoryName(sDat), "rec.csv")
            Dim cConv As New clsDraFileToCsv(sDat, sCsv)
            cConv.Convert()
            Dim lines = File.ReadAllLines(sCsv)
            Assert.Contains("TRG TYPE,MANUAL", lines)
            Assert.Contains("NAME,LOAD,CH2", lines)
            Assert.Contains("DPOINT,####.##,#######", lines)
            Assert.Contains("DTG ON/OFF,OFF,ON", lines)
            ' The time column steps 0.001 s per frame. Ch 1's over-range frame gives an empty
            ' cell, while ch 2 still shows 9.
            Assert.Equal({"TIME,CH.1,CH.2", "(Sec.),LOAD,CH2", "0.000,200,7", "0.001,400,8", "0.002,,9"}, lines.Skip(lines.Length - 5))
        Finally
            Directory.Delete(Path.GetDirectoryName(sDat), True)
        End Try
    End Sub

    <Fact>
    Public Sub CondCollectionCopiesAndComparesUnitsChannelsAndLink()
        Dim a As New clsDraCondCollection("DRA-162B", 2, 16, MyIfCtrl.clsIfConst.eIfType.nSocket)
        Dim b As New clsDraCondCollection("DRA-162B", 2, 16, MyIfCtrl.clsIfConst.eIfType.nSocket)
        Assert.True(a.EqualProperties(b))
        b(2).cDraChConds(3).sngCoeffA = 2
        CType(b(1).cIfCond, MyIfCtrl.clsSocketCond).nPortNumber = 5000
        Assert.False(a.EqualProperties(b))
        ' The copy is not shared: setting a's port to 5001 afterwards leaves b at 5000.
        ' EqualProperties_WithoutIfCond ignores the interface conditions, and a different unit
        ' count is never equal.
        a.CopyProperties(b)
        Assert.True(a.EqualProperties(b))
        Assert.Equal(5000, CType(a(1).cIfCond, MyIfCtrl.clsSocketCond).nPortNumber)
        CType(a(1).cIfCond, MyIfCtrl.clsSocketCond).nPortNumber = 5001
        Assert.False(a.EqualProperties(b))
        Assert.True(a.EqualProperties_WithoutIfCond(b))
        Assert.False(a.EqualProperties(New clsDraCondCollection("DRA-162B", 1, 16, MyIfCtrl.clsIfConst.eIfType.nSocket)))
    End Sub

End Class
