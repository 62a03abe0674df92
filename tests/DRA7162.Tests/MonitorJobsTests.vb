Imports System.Collections.Concurrent
Imports System.Net
Imports System.Threading
Imports DRA7162
Imports MyDraLibrary

''' <summary>
''' Monitor, balance, sensor check, calibration and alarm cancel through the program's own
''' clsProcessM_* workers, against the recorder stand-in. The stand-in's unit channel n reads an
''' unbalance of -150·n (odd n) or +150·n (even n) με, 20 counts a με, plus a slow sine.
''' </summary>
Public Class MonitorJobsTests

    ''' <summary>
    ''' Builds a controller for the socket interface on loopback at the given port and opens it. It
    ''' then sets blnConnect to True itself, and the monitor test later checks that a cancelled job
    ''' has left that flag set.
    ''' </summary>
    Private Shared Function Connect(nPort As Integer) As clsDraCtrl
        Dim cIf As New MyIfCtrl.clsSocketCond With {.sHostIP = IPAddress.Loopback.ToString(), .nPortNumber = nPort}
        Dim ctrl As New clsDra162BCtrl
        ctrl.SetCond(cIf)
        ctrl.cConstDra = New clsConstDra162B
        ctrl.OpenIf()
        ctrl.blnConnect = True
        Return ctrl
    End Function

    Private Shared Sub WaitFor(f As Func(Of Boolean), sWhat As String)
        ' SpinUntil returns False if the condition is still not met after 30000 ms, so a job that
        ' hangs fails here with sWhat as the message instead of blocking the run.
        Assert.True(SpinWait.SpinUntil(f, 30000), sWhat)
    End Sub

    ''' <summary>Starts a worker off the test thread, so its end is not posted to a context nobody pumps.</summary>
    Private Shared Sub StartOff(a As Action)
        ' Task.Run(a).Wait() blocks only until Start returns. Each test then polls the worker's
        ' own events to learn when the job has really ended.
        Task.Run(a).Wait()
    End Sub

    <Fact>
    Public Sub MonitorGivesOneValuePerChannelOnAndStopsOnCancelKeepingTheLink()
        Using r As New RecorderStandIn()
            Dim ctrl = Connect(r.nPort(0))
            Dim cond As New clsDraCond("DRA-162B", 1, 16)
            For ch = 5 To 16
                cond.cDraChConds(ch).nOnOff = 0
            Next
            ' The per-channel nOnOff flags are changed first, and SetOnOffArray is called only
            ' afterwards, so the collection's on/off array holds the new flags when the worker
            ' reads it.
            cond.cDraChConds.SetOnOffArray()
            Dim p As New clsProcessM_Moni With {.cDraCtrl = ctrl, .cDraCond = cond, .blnMeas = False}
            Dim q As New ConcurrentQueue(Of Short())
            Dim blnEnd As Boolean
            ' The handler's signature has to match the event's ByRef parameters. It queues the
            ' array it is handed as is, while the QDT test below queues a clone.
            AddHandler p.evtSetMoniValue, Sub(s As Object, ByRef mdt As Short(), ByRef arm As Short()) q.Enqueue(mdt)
            ' blnEnd is a captured local. It is written on the worker's thread and read by the
            ' WaitFor lambda on the test thread.
            AddHandler p.evtEnd, Sub(s) blnEnd = True
            StartOff(AddressOf p.Start)
            WaitFor(Function() q.Count >= 3, "no monitor values")
            ' Setting blnCanceled is the only stop request the test sends. evtEnd is the sign that
            ' the worker has acted on it.
            p.blnCanceled = True
            WaitFor(Function() blnEnd, "monitor did not stop")
            For Each mdt In q
                Assert.Equal(4, mdt.Length)
                Assert.True(mdt(0) < 0 AndAlso mdt(1) > 0 AndAlso mdt(2) < 0 AndAlso mdt(3) > 0, String.Join(",", mdt))
            Next
            ' A cancel must not count as a failure: the process message stays empty and, at the
            ' next line, the link stays connected.
            Assert.Equal(String.Empty, p.sProcessMsg)
            Assert.True(ctrl.blnConnect)
            ctrl.CloseIf()
        End Using
    End Sub

    <Fact>
    Public Sub QdtMonitorGivesTwoBytesPerChannelOn()
        Using r As New RecorderStandIn()
            Dim ctrl = Connect(r.nPort(0))
            Dim cond As New clsDraCond("DRA-162B", 1, 16)
            ' The alarm levels are sent to the recorder before the QDT worker starts.
            ctrl.SetDraUpperLower(cond.cDraChConds)
            Dim p As New clsProcessM_MoniQDT With {.cDraCtrl = ctrl, .cDraCond = cond}
            Dim q As New ConcurrentQueue(Of Byte())
            Dim blnEnd As Boolean
            ' Cloning keeps each queued sample independent of the buffer the event passes by
            ' reference.
            AddHandler p.evtSetMoniValue, Sub(s As Object, ByRef b As Byte()) q.Enqueue(CType(b.Clone(), Byte()))
            AddHandler p.evtEnd, Sub(s) blnEnd = True
            StartOff(AddressOf p.Start)
            WaitFor(Function() q.Count >= 2, "no QDT values")
            p.blnCanceled = True
            WaitFor(Function() blnEnd, "QDT monitor did not stop")
            Dim b0 As Byte() = q.First()
            Assert.Equal(32, b0.Length)
            Assert.True(BitConverter.ToInt16(b0, 0) < 0 AndAlso BitConverter.ToInt16(b0, 2) > 0)
            ctrl.CloseIf()
        End Using
    End Sub

    <Fact>
    Public Sub BalanceZeroesOrTakesOffsetsThatTheFollowingMonitorValuesShow()
        Using r As New RecorderStandIn()
            Dim ctrl = Connect(r.nPort(0))
            Dim cond As New clsDraCond("DRA-162B", 1, 16)
            ' SetBalOnOffArray builds the balance on/off array from the channel flags before any
            ' balance runs.
            cond.cDraChConds.SetBalOnOffArray()
            Dim q As New ConcurrentQueue(Of Short())
            Dim blnEnd As Boolean
            ' Before: monitor alone. Ch 8 reads 1200 με (24000 counts) ± 8200, ch 16 is over range.
            Dim m As New clsProcessM_Moni With {.cDraCtrl = ctrl, .cDraCond = cond, .blnMeas = False}
            AddHandler m.evtSetMoniValue, Sub(s As Object, ByRef mdt As Short(), ByRef arm As Short()) q.Enqueue(mdt)
            AddHandler m.evtEnd, Sub(s) blnEnd = True
            StartOff(AddressOf m.Start)
            WaitFor(Function() q.Count >= 1, "no monitor values")
            m.blnCanceled = True
            WaitFor(Function() blnEnd, "monitor did not stop")
            ' q.Last() is the newest sample, taken after the worker has stopped.
            Dim before As Short() = q.Last()
            Assert.True(before(7) > 15000)
            Assert.Equal(Single.PositiveInfinity, cond.cDraChConds(16).GetPhysicData(before(15)))

            Dim p As New clsProcessM_SetBalAndMoni With {.cDraCtrl = ctrl, .cDraCond = cond, .blnBal = True}
            Dim blnBalEnd As Boolean
            ' blnEnd and q are reused for the second job, so blnEnd is cleared before the balance
            ' worker starts.
            blnEnd = False
            AddHandler p.evtBalEnd, Sub(s)
                                        ' The queue is replaced the moment balancing ends. Because
                                        ' q is a captured variable, the handler at the next event
                                        ' and the WaitFor lambda both see the new queue, and only
                                        ' post-balance samples are counted.
                                        q = New ConcurrentQueue(Of Short())
                                        blnBalEnd = True
                                    End Sub
            AddHandler p.evtSetMoniValue, Sub(s As Object, ByRef mdt As Short(), ByRef arm As Short()) If blnBalEnd Then q.Enqueue(mdt)
            AddHandler p.evtEnd, Sub(s) blnEnd = True
            StartOff(AddressOf p.Start)
            ' The test waits for both the balance end and three samples after it, so the loop
            ' below never checks a pre-balance value.
            WaitFor(Function() blnBalEnd AndAlso q.Count >= 3, "no values after balance")
            p.blnCanceled = True
            WaitFor(Function() blnEnd, "balance monitor did not stop")
            ' Ch 8 is zeroed by the recorder; ch 16 is past its balance limit (ERR-011), so the
            ' program keeps the rest as CoeffB and shows values about zero.
            Assert.NotEqual(0.0F, cond.cDraChConds(16).sngCoeffB)
            For Each mdt In q
                ' The ±8500 bound leaves room for the ±8200 sine around a zeroed ch 8. Ch 16 is
                ' given a wider band, since its zero comes from the program's CoeffB rather than
                ' from the recorder.
                Assert.InRange(CInt(cond.cDraChConds(8).GetPhysicData(mdt(7))), -8500, 8500)
                Assert.InRange(CInt(cond.cDraChConds(16).GetPhysicData(mdt(15))), -17000, 17000)
            Next
            ' The ERR-011 on ch 16 is handled through CoeffB and does not surface as a process
            ' message.
            Assert.Equal(String.Empty, p.sProcessMsg)
            ctrl.CloseIf()
        End Using
    End Sub

    <Fact>
    Public Sub SensorCheckGivesTheChosenChecksOfTheChannelsChosen()
        Using r As New RecorderStandIn()
            Dim ctrl = Connect(r.nPort(0))
            Dim cond As New clsDraCond("DRA-162B", 1, 16)
            cond.cDraChConds(3).nCheckOnOff = 0
            cond.cDraChConds.SetCheckOnOffArray()
            ' ROM, insulation and initial unbalance (checks 0, 2 and 4).
            Dim p As New clsProcessM_SetCheck With {.cDraCtrl = ctrl, .cDraCond = cond, .nCheckArray = {1, 0, 1, 0, 1, 0}}
            Dim res As New Dictionary(Of Integer, String())
            Dim blnEnd As Boolean
            ' For each finished check, the handler copies every channel's sData into res under the
            ' check number. It then sets nFlagCheck to 0 before returning.
            AddHandler p.evtSetCheckData, Sub(s, nCheck)
                                              res(nCheck) = (From c As clsDraChCond In cond.cDraChConds.GetValueList() Select c.sData).ToArray()
                                              p.nFlagCheck = 0
                                          End Sub
            AddHandler p.evtEnd, Sub(s) blnEnd = True
            StartOff(AddressOf p.Start)
            WaitFor(Function() blnEnd, "check did not end")
            Assert.Equal(String.Empty, p.sProcessMsg)
            ' Only checks 0, 2 and 4 report, in that order, matching the 1s in nCheckArray.
            Assert.Equal(New Integer() {0, 2, 4}, res.Keys.ToArray())
            Assert.Equal("ROM-OK", res(0)(0))
            Assert.Equal({"999", "998", "", "996"}, res(2).Take(4).ToArray())
            ' The initial-unbalance readings follow the recorder's −150·n / +150·n με rule: ch 1
            ' reads −150, ch 2 reads 300 and ch 4 reads 600, while the disabled ch 3 stays empty.
            Assert.Equal({"-150", "300", "", "600"}, res(4).Take(4).ToArray())
            ctrl.CloseIf()
        End Using
    End Sub

    <Fact>
    Public Sub CheckAndCalibrationDialogsListEveryChannelInItsRow()
        ' Global_CI is shared program state, and it is set before the forms are built.
        modMain.Global_CI = New Globalization.CultureInfo("ja-JP")
        Dim cSet As New clsSetCond()
        cSet.cDraConds(1).cDraChConds(3).nCheckOnOff = 0
        cSet.cDraConds(1).cDraChConds(2).nCalOnOff = 0
        Using fMain As New mdiMain(), fCheck As New frmCheck With {.cDraConds = cSet.cDraConds}, fCal As New frmCal With {.cDraConds = cSet.cDraConds}
            fCheck.Show(fMain)
            fCal.Show(fMain)
            ' Row r shows channel r + 1. The check dialog has its on/off text in column 0 and the
            ' calibration dialog in column 1, so ch 3's check-off and ch 2's cal-off each show as
            ' OFF in their own row.
            Assert.Equal({"ON", "ON", "OFF"}, {fCheck.uMyGrid.GetText(0, 0), fCheck.uMyGrid.GetText(1, 0), fCheck.uMyGrid.GetText(2, 0)})
            Assert.Equal({"ON", "OFF", "ON"}, {fCal.uMyGrid.GetText(0, 1), fCal.uMyGrid.GetText(1, 1), fCal.uMyGrid.GetText(2, 1)})
        End Using
    End Sub

    <Fact>
    Public Sub CalibrationPutsTheCalValueOnItsChannelsWhileMonitoring()
        Using r As New RecorderStandIn()
            Dim ctrl = Connect(r.nPort(0))
            Dim cond As New clsDraCond("DRA-162B", 1, 16)
            For ch = 2 To 16
                cond.cDraChConds(ch).nCalOnOff = 0
            Next
            cond.cDraChConds(1).nCalDra = 500
            cond.cDraChConds.SetCalOnOffArray()
            Dim p As New clsProcessM_SetCalAndMoni With {.cDraCtrl = ctrl, .cDraCond = cond, .nFlagCal = 1, .blnCal = True}
            Dim q As New ConcurrentQueue(Of Short())
            Dim blnCalEnd, blnEnd As Boolean
            AddHandler p.evtCalEnd, Sub(s) blnCalEnd = True
            ' Samples are queued only after evtCalEnd, so each queued sample was taken with the
            ' calibration applied.
            AddHandler p.evtSetMoniValue, Sub(s As Object, ByRef mdt As Short(), ByRef arm As Short()) If blnCalEnd Then q.Enqueue(mdt)
            AddHandler p.evtEnd, Sub(s) blnEnd = True
            StartOff(AddressOf p.Start)
            WaitFor(Function() q.Count >= 2, "no values after calibration")
            p.blnCanceled = True
            WaitFor(Function() blnEnd, "calibration monitor did not stop")
            For Each mdt In q
                ' Ch 1 reads exactly the 500 counts of its cal value in place of its signal. Ch 2
                ' keeps its own positive reading.
                Assert.Equal(500S, mdt(0))
                Assert.True(mdt(1) > 0)
            Next
            ctrl.CloseIf()
        End Using
    End Sub

    <Fact>
    Public Sub AlarmCancelResendsTheLimitsAndClearsTheAlarms()
        Using r As New RecorderStandIn()
            Dim ctrl = Connect(r.nPort(0))
            Dim cond As New clsDraCond("DRA-162B", 1, 16)
            Dim arm As Short() = Nothing
            ' The controller raises evtRetInt16_MDT with the alarm array. The handler keeps the
            ' latest one, so after each Run, arm reflects the MDT command issued at its end.
            AddHandler ctrl.evtRetInt16_MDT, Sub(s As Object, ByRef m As Short(), ByRef a As Short()) arm = a
            ' Each Run sends the current limits through the alarm-cancel worker, requires an empty
            ' process message, and then reads one sample so that arm is refreshed.
            Dim Run = Sub()
                          Dim blnEnd As Boolean
                          Dim p As New clsProcessM_SetDraUpperLower With {.cDraCtrl = ctrl, .cDraCond = cond}
                          AddHandler p.evtEnd, Sub(s) blnEnd = True
                          StartOff(AddressOf p.Start)
                          WaitFor(Function() blnEnd, "alarm cancel did not end")
                          Assert.Equal(String.Empty, p.sProcessMsg)
                          ctrl.MDTCommand_WithEvent(cond)
                      End Sub
            ' Ch 2 reads 1800 to 10200 counts: an upper limit of 1000 raises its alarm.
            cond.cDraChConds(2).nUpperOnOff = 1
            cond.cDraChConds(2).nUpperLevelDra = 1000
            Run()
            ' Index 1 of the alarm array is ch 2 and index 0 is ch 1. Only the channel with the
            ' upper limit set is flagged.
            Assert.Equal(2S, arm(1))
            Assert.Equal(0S, arm(0))
            cond.cDraChConds(2).nUpperOnOff = 0
            ' shortARM is preset to show that the cancel also clears the alarm state kept in the
            ' channel conditions, not only the recorder's alarm output.
            cond.cDraChConds(2).shortARM = 2
            Run()
            Assert.Equal(0S, arm(1))
            Assert.Equal(0S, cond.cDraChConds(2).shortARM)
            ctrl.CloseIf()
        End Using
    End Sub

End Class
