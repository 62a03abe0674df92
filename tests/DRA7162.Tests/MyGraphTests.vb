' Builds small graph controls from known data, draws them off-screen and checks pixel colours
' where the data should appear. NewGraph fills the shared m_cDatas and sets up one chart; the
' tests then call Setting before a SetLineData… method, take a bitmap with Shot and probe it with
' IsAt, which maps data values to pixels through the chart's current rectangle and scale. Because
' m_cDatas stays referenced by the control, later tests change values in it and redraw without
' building a new graph. The print test reuses m_cDatas with a second graph type drawn straight
' onto a bitmap.
Imports MyData
Imports MyGraph

Public Class MyGraphTests

    Private m_cDatas As clsItemCollection

    ' One chart, one red line plotting data key 0 (X) against key 1 (Y); both axes fixed 0 to 10.
    Private Function NewGraph(ByVal sngX() As Single, ByVal sngY() As Single) As uctlMyGraphNTY
        ' The collection is kept in a field so that tests can change single values after the graph
        ' is built and redraw the same control.
        m_cDatas = New clsItemCollection()
        m_cDatas.Add(0, New clsItemSingle())
        m_cDatas.Add(1, New clsItemSingle())
        ' Sizing comes before the loop because the values are written by index 0 to Length - 1
        ' into both keys; sngY must be at least as long as sngX.
        m_cDatas.SetNumOfData(sngX.Length, False)
        For i As Integer = 0 To sngX.Length - 1
            m_cDatas.SetValueByKey(0, i, sngX(i))
            m_cDatas.SetValueByKey(1, i, sngY(i))
        Next
        Dim cLabels As New clsLabelCollection()
        ' Each label key gets a one-space text so the chart has every label it is given, without
        ' readable text that would add black pixels.
        For Each sKey As String In New String() {"XLABEL", "YLABEL", "XLABELSUB", "YLABELSUB", "MEMORI", "EXPLANATORY"}
            cLabels.Add(sKey, New clsLabel(" ", New Font("Arial", 9), Color.Black))
        Next
        Dim u As New uctlMyGraphNTY()
        u.Size = New Size(600, 400)
        u.tGraphRectPer = New RectangleF(0, 0, 100, 100)
        u.nNChart = 1
        u.cLabels = cLabels
        u.cDatas = m_cDatas
        u.sngHoleData = Single.PositiveInfinity
        ' The last index is inclusive, so a three-point series ends at 2.
        u.nEndPoint = sngX.Length - 1
        u.SetGraphType_Graph()
        With u(0)
            SetAxis(.cXAxis, 0, 10, False)
            SetAxis(.cYAxis, 0, 10, False)
            .nNumOfLine = 1
            .cLines.SetLine(0, Color.Red, eLineStyles.nSolid, 1, Color.Blue, eMarkStyles.nNone, 0, 1,
                            Color.Red, eMarkStyles.nNone, 0, 1, Color.Red, eMarkStyles.nNone, 0, 1)
            .cChs.SetCh(0, 0, 1)
        End With
        Return u
    End Function

    ' Like frmGraphTY: an auto axis has no fixed scale (PositiveInfinity).
    Private Sub SetAxis(ByVal c As clsAxisScale, ByVal sngMin As Single, ByVal sngMax As Single, ByVal blnAuto As Boolean)
        c.cScale.sngMin = sngMin
        c.cScale.sngMax = sngMax
        ' Five divisions over the range: 0 to 10 gives a step of 2, and 0 to 100 a step of 20.
        c.cScale.sngStep = (sngMax - sngMin) / 5
        ' An auto axis keeps its working scale but marks its fixed scale with PositiveInfinity on
        ' both ends.
        c.cScaleFixed.sngMin = If(blnAuto, Single.PositiveInfinity, sngMin)
        c.cScaleFixed.sngMax = If(blnAuto, Single.PositiveInfinity, sngMax)
        c.cScaleFixed.sngStep = c.cScale.sngStep
        c.blnMinAuto = blnAuto
        c.blnMaxAuto = blnAuto
    End Sub

    Private Function Shot(ByVal u As uctlMyGraphNTY) As Bitmap
        ' Draws the control's first child rather than the control itself, so pixel positions line
        ' up with the chart rectangle used by IsAt.
        Dim pict As Control = u.Controls(0)
        Dim bmp As New Bitmap(pict.Width, pict.Height)
        pict.DrawToBitmap(bmp, New Rectangle(0, 0, bmp.Width, bmp.Height))
        Return bmp
    End Function

    ' True when the pixel of (x, y) in chart 0, or one next to it, has the colour.
    Private Function IsAt(ByVal bmp As Bitmap, ByVal u As uctlMyGraphNTY, ByVal x As Single, ByVal y As Single, ByVal t As Color, Optional ByVal nDY As Integer = 0) As Boolean
        ' Reads the rectangle and scale after drawing, so an auto scale the graph chose is used in
        ' the mapping.
        Dim r As Rectangle = u(0).tRect
        Dim cX As clsScale = u(0).cXAxis.cScale
        Dim cY As clsScale = u(0).cYAxis.cScale
        ' Linear mapping: with a 0 to 10 scale, x = 5 lands at r.X + r.Width / 2, and y = 8 at r.Y
        ' + 0.2 * r.Height because Y grows upward.
        Dim px As Integer = CInt(r.X + (x - cX.sngMin) / (cX.sngMax - cX.sngMin) * r.Width)
        Dim py As Integer = CInt(r.Y + (cY.sngMax - y) / (cY.sngMax - cY.sngMin) * r.Height) + nDY
        ' A 3 x 3 window around the point absorbs rounding and one-pixel line offsets; the caller
        ' must keep it inside the bitmap.
        For i As Integer = -1 To 1
            For j As Integer = -1 To 1
                If bmp.GetPixel(px + i, py + j).ToArgb() = t.ToArgb() Then Return True
            Next
        Next
        Return False
    End Function

    <Fact>
    Public Sub GraphDrawsTheLineThroughTheDataPoints()
        Dim u As uctlMyGraphNTY = NewGraph(New Single() {1, 5, 9}, New Single() {2, 8, 3})
        u.Setting()
        u.SetLineDataAll()
        Dim bmp As Bitmap = Shot(u)
        Assert.True(IsAt(bmp, u, 1, 2, Color.Red))
        Assert.True(IsAt(bmp, u, 5, 8, Color.Red))
        Assert.True(IsAt(bmp, u, 9, 3, Color.Red))
        ' (3, 5) lies midway between (1, 2) and (5, 8), so this checks the segment between points,
        ' not only the points.
        Assert.True(IsAt(bmp, u, 3, 5, Color.Red))
        ' (9, 9) is far from the polyline, so a red pixel there would mean a wrong mapping or a
        ' stray line.
        Assert.False(IsAt(bmp, u, 9, 9, Color.Red))
        ' One line drawn again with its new data, the scales unchanged.
        m_cDatas.SetValueByKey(1, 1, 2.0F)
        u.SetLineDataALL_NLine(0, 0)
        Assert.True(IsAt(Shot(u), u, 5, 2, Color.Red))
    End Sub

    <Fact>
    Public Sub AutoScaleHoldsTheDataOnRoundStepsAndIsKeptAsFixed()
        Dim u As uctlMyGraphNTY = NewGraph(New Single() {0, 5, 10}, New Single() {-3, 42, 7})
        SetAxis(u(0).cYAxis, 0, 10, True)
        u.Setting()
        u.SetLineDataAll()
        Dim c As clsScale = u(0).cYAxis.cScale
        Assert.True(c.sngMin <= -3 AndAlso c.sngMax >= 42, c.sngMin & " to " & c.sngMax)
        Dim sngDiv As Single = (c.sngMax - c.sngMin) / c.sngStep
        ' The span holds a whole number of steps when the division rounds to itself.
        Assert.Equal(CSng(Math.Round(sngDiv)), sngDiv)
        ' The chosen auto maximum is written back to the fixed scale, so the two must match.
        Assert.Equal(c.sngMax, u(0).cYAxis.cScaleFixed.sngMax)
        Assert.True(IsAt(Shot(u), u, 5, 42, Color.Red))
    End Sub

    <Fact>
    Public Sub FixedAxisKeepsItsScaleAndMonitorAutoScaleOnlyGrows()
        Dim u As uctlMyGraphNTY = NewGraph(New Single() {0, 20}, New Single() {1, 3})
        SetAxis(u(0).cYAxis, 0, 100, True)
        u.SetGraphType_Moni()
        u.Setting()
        u.SetLineData()
        ' X is fixed at 0 to 10 even though the data reach 20, so the second point lies off the
        ' axis without widening it.
        Assert.Equal(10.0F, u(0).cXAxis.cScale.sngMax)
        Assert.Equal(100.0F, u(0).cYAxis.cScale.sngMax)
        m_cDatas.SetValueByKey(1, 1, 150.0F)
        ' 150 exceeds the auto maximum of 100, so the monitor type must widen the scale.
        u.SetLineData()
        Assert.Equal(10.0F, u(0).cXAxis.cScale.sngMax)
        Assert.True(u(0).cYAxis.cScale.sngMax >= 150.0F)
        ' The graph (not monitor) type fits the auto scale to the data again.
        m_cDatas.SetValueByKey(1, 1, 3.0F)
        ' The stored maximum and minimum are refreshed before the graph type redraws, after the
        ' value drops back to 3.
        m_cDatas.SetMaxMin()
        u.SetGraphType_Graph()
        u.SetLineDataAll()
        Assert.True(u(0).cYAxis.cScale.sngMax < 100.0F)
    End Sub

    <Fact>
    Public Sub LineAndMarkStylesFollowTheirEnums()
        Dim u As uctlMyGraphNTY = NewGraph(New Single() {0, 5, 10}, New Single() {5, 5, 5})
        u.Setting()
        u.SetLineDataAll()
        Dim bmp As Bitmap = Shot(u)
        Assert.True(IsAt(bmp, u, 2.5, 5, Color.Red))
        ' The probe is shifted two rows down; no blue may be found while the mark style is none.
        Assert.False(IsAt(bmp, u, 5, 5, Color.Blue, 2))

        u(0).cLines.SetLine(0, Color.Red, eLineStyles.nNone, 1, Color.Blue, eMarkStyles.nRectangleFill, 7, 1,
                            Color.Red, eMarkStyles.nNone, 0, 1, Color.Red, eMarkStyles.nNone, 0, 1)
        u.SetLineDataAll()
        bmp = Shot(u)
        ' With line style none, the midpoint between marks must carry no red.
        Assert.False(IsAt(bmp, u, 2.5, 5, Color.Red))
        Assert.True(IsAt(bmp, u, 5, 5, Color.Blue, 2))

        u(0).cLines.SetLine(0, Color.Red, eLineStyles.nDot, 1, Color.Blue, eMarkStyles.nNone, 0, 1,
                            Color.Red, eMarkStyles.nNone, 0, 1, Color.Red, eMarkStyles.nNone, 0, 1)
        u.SetLineDataAll()
        bmp = Shot(u)
        Dim r As Rectangle = u(0).tRect
        Dim y As Integer = CInt(r.Y + 0.5 * r.Height)
        Dim nRed As Integer = 0
        ' Samples 100 pixels along the row of Y = 5; a dotted line should be roughly half on,
        ' hence the 40 to 60 range.
        For x As Integer = r.X + 10 To r.X + 109
            If bmp.GetPixel(x, y).ToArgb() = Color.Red.ToArgb() Then nRed += 1
        Next
        Assert.InRange(nRed, 40, 60)

        u(0).cLines.SetLine(0, Color.Red, eLineStyles.nDash, 1, Color.Blue, eMarkStyles.nNone, 0, 1,
                            Color.Red, eMarkStyles.nNone, 0, 1, Color.Red, eMarkStyles.nNone, 0, 1)
        u.SetLineDataAll()
        ' A dashed line only has to show red near the midpoint; its pattern is not counted.
        Assert.True(IsAt(Shot(u), u, 2.5, 5, Color.Red))
    End Sub

    ' As mdiMain feeds the scroll monitor: two points, index 0 the previous sample, index 1 the new.
    Private Sub SetScrollPoints(ByVal sngX0 As Single, ByVal sngY0 As Single, ByVal sngX1 As Single, ByVal sngY1 As Single)
        m_cDatas.SetValueByKey(0, 0, sngX0)
        m_cDatas.SetValueByKey(1, 0, sngY0)
        m_cDatas.SetValueByKey(0, 1, sngX1)
        m_cDatas.SetValueByKey(1, 1, sngY1)
    End Sub

    <Fact>
    Public Sub ScrollMonitorFillsFromTheLeftThenShiftsOldPointsLeft()
        Dim u As uctlMyGraphNTY = NewGraph(New Single() {0, 0}, New Single() {0, 0})
        SetAxis(u(0).cYAxis, 0, 20, False)
        u.SetGraphType_Moni()
        u.Setting()
        ' Samples every 3 s on a 10 s axis: 0, 3, 6 and 9 fill it from the left.
        For t As Integer = 3 To 9 Step 3
            ' Each call hands the previous sample as point 0 and the new one as point 1, e.g. (3,
            ' 3) then (6, 6).
            SetScrollPoints(t - 3, t - 3, t, t)
            u.SetLineDataScrollMoniTop()
        Next
        Dim bmp As Bitmap = Shot(u)
        Assert.True(IsAt(bmp, u, 6, 6, Color.Red))
        Assert.True(IsAt(bmp, u, 9, 9, Color.Red))

        ' At 12 s the newest point goes to the right edge, the previous one 3 s before it (7 s),
        ' and the old picture moves left with it: 6 s is drawn at 4 s.
        SetScrollPoints(7, 9, 10, 12)
        u.SetLineDataScrollMoniToRepeat()
        bmp = Shot(u)
        Assert.True(IsAt(bmp, u, 10, 12, Color.Red))
        Assert.True(IsAt(bmp, u, 4, 6, Color.Red))
        Assert.False(IsAt(bmp, u, 6, 6, Color.Red))

        ' From then on each sample moves the whole picture left by one sample gap.
        SetScrollPoints(7, 12, 10, 15)
        u.SetLineDataScrollMoniRepeat()
        bmp = Shot(u)
        Assert.True(IsAt(bmp, u, 10, 15, Color.Red))
        Assert.True(IsAt(bmp, u, 1, 6, Color.Red))
        Assert.False(IsAt(bmp, u, 4, 6, Color.Red))
    End Sub

    <Fact>
    Public Sub DrawingGoesOnAfterTheGraphWasShrunkToNothing()
        Dim u As uctlMyGraphNTY = NewGraph(New Single() {0, 10}, New Single() {0, 10})
        Using f As New Form With {.ClientSize = u.Size}
            f.Controls.Add(u)
            f.Show()
            u.Setting()
            u.SetLineDataAll()
            ' As when the window is minimised: no paint follows.
            u.Size = New Size(0, 0)
            ' Runs the redraw on another thread and waits at most 5 s; False means the call has
            ' not returned by then.
            Assert.True(Task.Run(Sub() u.SetLineDataAll()).Wait(5000), "drawing waits for a paint that never comes")
        End Using
    End Sub

    <Fact>
    Public Sub PrintGraphDrawsTheLineOnThePage()
        ' As clsPrintTestDataSub prints a test data graph.
        NewGraph(New Single() {0, 10}, New Single() {5, 5})
        Dim g As New uctlMyGraph()
        With g
            .cGrids.Clear()
            For Each sKey As String In New String() {"BOX", "TICK_X", "GRID_X", "TICK_Y", "GRID_Y"}
                .cGrids.Add(sKey, New clsGrid(sKey, Color.Black, 1, Drawing2D.DashStyle.Solid))
            Next
            .cLabels.Clear()
            .cDatas = m_cDatas
            SetAxis(.cXAxis, 0, 10, False)
            SetAxis(.cYAxis, 0, 10, False)
            .nNumOfLine = 1
            .cLines.SetLine(0, Color.Red, eLineStyles.nSolid, 1, Color.Red, eMarkStyles.nNone, 0, 0,
                            Color.Red, eMarkStyles.nNone, 9, 0, Color.Red, eMarkStyles.nRectangle, 0, 0)
            .cChs.Clear()
            Dim cCh As New clsCh
            cCh.nXCh = 0
            cCh.nYCh = 1
            .cChs.Add(0, cCh)
            .nStartPoint = 0
            .nEndPoint = 1
            .SetGraphType_Graph()
            .SetScale_ForSetting()
        End With
        Dim bmp As New Bitmap(400, 300)
        Dim gr As Graphics = Graphics.FromImage(bmp)
        gr.Clear(Color.White)
        ' Margins of 40 left, 20 top, 20 right and 40 bottom leave 340 x 240; X = 5 is at 40 + 170
        ' = 210.
        g.PrSetRect(gr, New Rectangle(0, 0, 400, 300), 40, 20, 20, 40)
        g.PrDraw(gr)
        g.PrResetRect()
        gr.Dispose()
        ' Plot area 340 x 240 from (40, 20), so Y = 5 is row 140.
        Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(210, 140).ToArgb())
        ' Row 100 is Y = 10 - 80 / 240 * 10, about 6.7, well above the line at Y = 5, so it must
        ' stay white.
        Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(210, 100).ToArgb())
    End Sub

End Class
