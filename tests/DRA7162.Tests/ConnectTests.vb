Imports System.Net
Imports System.Net.Sockets
Imports DRA7162

' Pango/cairo under Mono's Forms is not thread-safe: windows drawn by two test classes at once
' crashed the test host now and then, so test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ConnectTests

    ''' <summary>Clicks Connect on a main window made from cSet and pumps messages until SetDra has enabled Monitor.</summary>
    Private Shared Sub ClickConnect(cSet As clsSetCond)
        Dim f As mdiMain = DRA7162Tests.NewMainWindow()
        f.cSetCond = cSet
        Dim cContext As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
        Try
            f.Show()
            ' Mono's WinForms context posts to the thread that first made one (maybe another test's);
            ' with a plain one SetDra's worker ends on a pool thread and the window's Invoke brings it here.
            Threading.SynchronizationContext.SetSynchronizationContext(New Threading.SynchronizationContext())
            f.btnConnect.PerformClick()
            Dim tEnd As Date = Date.Now.AddSeconds(30)
            Do Until f.btnMoni.Enabled OrElse Date.Now > tEnd
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Assert.True(f.btnMoni.Enabled)
            Assert.False(f.btnConnect.Enabled)
        Finally
            Threading.SynchronizationContext.SetSynchronizationContext(cContext)
            f.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ConnectOverLanSetsRecorderUpAndReadsVersion()
        Using r As New RecorderStandIn()
            Dim cSet As New clsSetCond()
            With CType(cSet.cDraConds.ItemByKey(1).cIfCond, MyIfCtrl.clsSocketCond)
                .sHostIP = IPAddress.Loopback.ToString()
                .nPortNumber = r.nPort(0)
            End With
            ClickConnect(cSet)
            Assert.Equal("V1.00", cSet.cDraConds.ItemByKey(1).cInfoCond.sVer)
        End Using
    End Sub

    <Fact>
    Public Sub ConnectOverGpibChoiceReachesRecorderThroughNi4882()
        Using r As New RecorderStandIn()
            ' The GPIB link is set up by the program for the DRA-101C only.
            Environment.SetEnvironmentVariable("NI4882_PORT", r.nPort(0).ToString())
            Dim cSet As New clsSetCond()
            cSet.cDraConds = New MyDraLibrary.clsDraCondCollection("DRA-101C", 1, 10, MyIfCtrl.clsIfConst.eIfType.nGpibNi)
            ClickConnect(cSet)
            Assert.Equal("V1.00", cSet.cDraConds.ItemByKey(1).cInfoCond.sVer)
        End Using
    End Sub

    ''' <summary>A loopback port that was free a moment ago and that nothing listens on.</summary>
    Private Shared Function ClosedPort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        ClosedPort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    <Fact>
    Public Sub ConnectFailingOnTheSecondRecorderLeavesTheWindowDisconnected()
        Dim nClosedPort As Integer = ClosedPort()
        Using r As New RecorderStandIn()
            Dim cSet As New clsSetCond()
            cSet.cDraConds = New MyDraLibrary.clsDraCondCollection("DRA-162B", 2, 16, MyIfCtrl.clsIfConst.eIfType.nSocket)
            For i As Integer = 1 To 2
                With CType(cSet.cDraConds.ItemByKey(i).cIfCond, MyIfCtrl.clsSocketCond)
                    .sHostIP = IPAddress.Loopback.ToString()
                    .nPortNumber = If(i = 1, r.nPort(0), nClosedPort)
                End With
            Next
            Dim f As mdiMain = DRA7162Tests.NewMainWindow()
            f.cSetCond = cSet
            ' Connect shows the second recorder's error in a message box, which this closes.
            Dim t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   For Each o As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToArray()
                                       o.Close()
                                   Next
                               End Sub
            Try
                f.Show()
                t.Start()
                f.btnConnect.PerformClick()
                Assert.True(f.btnConnect.Enabled)
                Assert.False(f.btnMoni.Enabled)
            Finally
                t.Dispose()
                f.Dispose()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ConnectWithNothingListeningLeavesLinkClosedWithConnectionError()
        modMain.Global_CI = New Globalization.CultureInfo("ja-JP")
        Dim cIf As New MyIfCtrl.clsSocketCond With {.sHostIP = IPAddress.Loopback.ToString(), .nPortNumber = ClosedPort()}
        Dim cCtrls As New MyDraLibrary.clsDraCtrlCollection()
        Dim cCtrl As New MyDraLibrary.clsDra162BCtrl()
        cCtrl.SetCond(cIf)
        cCtrls.Add(1, cCtrl)
        Dim blnEnd As Boolean = False
        Dim p As New clsProcessM_Connect() With {.nProcessIndex = 1, .cDraCtrl = cCtrls.ItemByKey(1)}
        AddHandler p.evtEnd, Sub(s) blnEnd = True
        p.Start()
        Assert.True(blnEnd)
        Assert.False(cCtrls.ItemByKey(1).blnConnect)
        Assert.Contains("測定器と接続されていません", p.sProcessMsg)
    End Sub

End Class
