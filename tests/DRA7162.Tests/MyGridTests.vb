Public Class MyGridTests

    Private Const C As StringAlignment = StringAlignment.Center

    ''' <summary>
    ''' Lays the grid out as frmBalance does: items set first, then rows, columns, CreateItems.
    ''' 4 rows, one header column 120 wide, three data columns 60 wide under one group caption.
    ''' </summary>
    Private Shared Function SetUp(ByVal g As MyGrid.uctlMyGrid) As Form
        Dim cHeaders As New MyData.clsItemCollection
        Dim cDatas As New MyData.clsItemCollection
        cHeaders.Add(0, New MyData.clsItemString)
        For i As Integer = 0 To 2
            cDatas.Add(i, New MyData.clsItemString)
        Next
        cHeaders.SetInit(1)
        cDatas.SetInit(1)
        g.cHeaderItems = cHeaders
        g.cDataItems = cDatas

        g.nRowHeight = 20
        g.nNumOfRow = 4
        g.nHeaderNumOfCol = 1
        g.nDataNumOfCol = 3
        g.cHeaderColumnConds.SetColumn(0, 120, 20, 1, True, "UNIT", String.Empty, C, C)
        g.cDataColumnConds.SetColumn(0, 60, 20, 3, True, "CH. NO.", "1", C, C)
        g.cDataColumnConds.SetColumn(1, 60, 20, 2, False, "CH. NO.", "2", C, C)
        g.cDataColumnConds.SetColumn(2, 60, 20, 1, False, "CH. NO.", "3", C, C)
        g.CreateItems()
        g.SetSelected(0, 0, 0, 0)

        Dim f As New Form
        f.ClientSize = New Size(340, 160)
        g.Size = f.ClientSize
        f.Controls.Add(g)
        f.Show()
        Redraw(g)
        Return f
    End Function

    Private Shared Sub Redraw(ByVal g As MyGrid.uctlMyGrid)
        For i As Integer = 1 To 5
            g.Refresh()
            Application.DoEvents()
        Next
    End Sub

    Private Shared Function DataPicture(ByVal g As MyGrid.uctlMyGrid) As MyGrid.MyPictureBox
        Return g.Controls.OfType(Of MyGrid.MyPictureBox)().First()
    End Function

    Private Shared Sub Raise(ByVal c As Control, ByVal sMethod As String, ByVal e As EventArgs)
        c.GetType().GetMethod(sMethod, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic, Nothing, New Type() {e.GetType()}, Nothing).Invoke(c, New Object() {e})
    End Sub

    Private Shared Function CellPixels(ByVal p As Control, ByVal r As Rectangle) As String
        Dim bmp As New Bitmap(p.Width, p.Height)
        Dim s As New Text.StringBuilder
        p.DrawToBitmap(bmp, New Rectangle(0, 0, p.Width, p.Height))
        For x As Integer = r.Left To r.Right - 1
            For y As Integer = r.Top To r.Bottom - 1
                s.Append(bmp.GetPixel(x, y).ToArgb())
            Next
        Next
        Return s.ToString()
    End Function

    <Fact>
    Public Sub BalanceLayoutShowsTextsSetIntoIt()
        Dim g As New MyGrid.uctlMyGrid
        Using f As Form = SetUp(g)
            Dim rectCell As New Rectangle(60, 60, 59, 19)
            Dim sBefore As String = CellPixels(DataPicture(g), rectCell)
            ' Row 3 lies past the items' first size: CreateItems grew them to nNumOfRow.
            g.SetText(3, 1, "12.5")
            g.SetTextHeader(3, 0, "DRA 4")
            Redraw(g)
            Assert.Equal("12.5", g.GetText(3, 1))
            Assert.Equal("DRA 4", g.cHeaderItems.GetValueStringByIndex(0, 3))
            Assert.NotEqual(sBefore, CellPixels(DataPicture(g), rectCell))
        End Using
    End Sub

    <Fact>
    Public Sub DataListShowsValuesFromTheViewStartPoint()
        Dim cDatas As New MyData.clsItemCollection
        cDatas.Add(0, New MyData.clsItemSingle)
        cDatas.SetDataArrayByKey(0, New Single() {0, 1, 2, 3, 4, 5.5F, 6, 7})
        cDatas.SetViewStartPoint(5)
        cDatas.SetViewEndPoint(7)
        Dim g As New MyGrid.uctlMyGrid
        ' As frmDataList: rows from the view range, CreateItems before the data is handed over.
        g.nNumOfRow = cDatas.GetViewEndPoint - cDatas.GetViewStartPoint + 1
        g.nDataNumOfCol = 1
        g.CreateItems()
        g.cDataItems = cDatas
        Assert.Equal(5.5F.ToString(), g.GetText(0, 0))
        Assert.Equal("6" & vbCr & "7" & vbCr, g.GetText(1, 0, 2, 0, vbCr))
    End Sub

    <Fact>
    Public Sub ArrowKeysMoveTheSelectionAndRaiseKeyDown()
        Dim g As New MyGrid.uctlMyGrid
        Using f As Form = SetUp(g)
            Dim p As MyGrid.MyPictureBox = DataPicture(g)
            Dim nRow, nCol As Integer
            Dim rectI As Rectangle
            AddHandler g.evtKeyDown, Sub(s As Object, r As Integer, c As Integer, rc As Rectangle, e As KeyEventArgs)
                                         nRow = r
                                         nCol = c
                                         rectI = rc
                                     End Sub
            Raise(p, "OnKeyDown", New KeyEventArgs(Keys.Down))
            Raise(p, "OnKeyDown", New KeyEventArgs(Keys.Right))
            Assert.Equal({1, 1}, {nRow, nCol})
            Assert.Equal({1, 1, 1, 1}, {g.nRow, g.nCol, g.nRowSel, g.nColSel})
            Assert.Equal(New Rectangle(p.Left + 60, p.Top + 20, 59, 19), rectI)
            ' The selection stops at the edges.
            Raise(p, "OnKeyDown", New KeyEventArgs(Keys.Up))
            Raise(p, "OnKeyDown", New KeyEventArgs(Keys.Up))
            Raise(p, "OnKeyDown", New KeyEventArgs(Keys.Right))
            Raise(p, "OnKeyDown", New KeyEventArgs(Keys.Right))
            Assert.Equal({0, 2}, {nRow, nCol})
        End Using
    End Sub

    <Fact>
    Public Sub MouseSelectsByDragAndDoubleClickRaisesTheCell()
        Dim g As New MyGrid.uctlMyGrid
        Using f As Form = SetUp(g)
            Dim p As MyGrid.MyPictureBox = DataPicture(g)
            Dim nRow, nCol As Integer
            Dim rectI As Rectangle
            AddHandler g.evtDoubleClick, Sub(s As Object, r As Integer, c As Integer, rc As Rectangle)
                                             nRow = r
                                             nCol = c
                                             rectI = rc
                                         End Sub
            Raise(p, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 130, 45, 0))
            Raise(p, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 10, 5, 0))
            Raise(p, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 10, 5, 0))
            Assert.Equal({0, 0, 2, 2}, {g.nRow, g.nCol, g.nRowSel, g.nColSel})

            Raise(p, "OnMouseDoubleClick", New MouseEventArgs(MouseButtons.Left, 2, 70, 45, 0))
            Assert.Equal({2, 1}, {nRow, nCol})
            Assert.Equal(New Rectangle(p.Left + 60, p.Top + 40, 59, 19), rectI)
        End Using
    End Sub

    <Fact>
    Public Sub CheckBoxGridPlacesTogglesAndRaisesCheckedChanged()
        Dim g As New MyGrid.uctlMyGridWithCheckBox
        Using f As Form = SetUp(g)
            g.SetColumnCond_CheckBox(3)
            g.SetColumnCond_CheckBox(1, True, 8, 20, "ALL")
            Redraw(g)
            ' Placed in the second fixed row, 8 pixels into column 1.
            Assert.True(g(1).Visible)
            Assert.Equal(New Point(67, 20), g(1).Location)
            Dim nCol As Integer = -1
            AddHandler g.evtCheckBoxCheckedChanged, Sub(s As Object, e As EventArgs, c As Integer) nCol = c
            Raise(g(1), "OnClick", EventArgs.Empty)
            Assert.True(g(1).Checked)
            Assert.Equal(1, nCol)
        End Using
    End Sub

    <Fact>
    Public Sub EditCopyPasteCopiesTheSelectionToTheCurrentCell()
        Dim g As New MyGrid.uctlMyGrid
        Using f As Form = SetUp(g)
            g.SetText(0, 0, "a")
            g.SetText(0, 1, "b")
            g.SetText(1, 0, "c")
            g.SetText(1, 1, "d")
            Dim cEdit As New MyGrid.clsEditCopyPaste
            AddHandler cEdit.evtInputCheck, Sub(s As Object, r As Integer, c As Integer, t As String) g.SetText(r, c, t)
            g.SetSelected(0, 0, 1, 1)
            cEdit.Copy(g)
            g.SetSelected(2, 1, 2, 1)
            cEdit.Paste(g)
            Assert.Equal({"a", "b", "c", "d"}, {g.GetText(2, 1), g.GetText(2, 2), g.GetText(3, 1), g.GetText(3, 2)})
            ' An empty clipboard pastes nothing.
            Clipboard.Clear()
            cEdit.Paste(g)
            Assert.Equal("a", g.GetText(2, 1))
        End Using
    End Sub

End Class
