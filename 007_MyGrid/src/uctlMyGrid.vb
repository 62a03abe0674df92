''' <summary>
''' Grid control drawn from pictures: the fixed corner (captions of the header columns), the fixed
''' rows over the data columns, the header columns and the data area each draw into a bitmap
''' shown by a picture box. Cell (nRow, nCol) is value nRow of item nCol in cHeaderItems or
''' cDataItems, counted from the collection's view start point. The split box above the vertical
''' scroll bar divides the rows into two panes, each with its own vertical scroll bar.
''' </summary>
Public Class uctlMyGrid

#Region "イベント"
    ''' <summary>
    ''' nRow and nCol are the current cell after any arrow key has moved it; rectI comes from
    ''' GetCellRect and is Rectangle.Empty while no cell is selected.
    ''' </summary>
    Public Event evtKeyDown(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As Rectangle, ByVal e As KeyEventArgs)
    ''' <summary>
    ''' Raised for each key press in a data pane, with the current cell and its inside rectangle.
    ''' </summary>
    Public Event evtKeyPress(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As Rectangle, ByVal kpe As KeyPressEventArgs)
    ''' <summary>
    ''' rectI is the cell's inside in this control's coordinates, ready to place an input box on.
    ''' </summary>
    Public Event evtDoubleClick(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As Rectangle)
    ''' <summary>
    ''' nRow and nCol are -1 outside the data cells.
    ''' </summary>
    Public Event evtMouseDown(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal e As MouseEventArgs)
    ''' <summary>
    ''' From the data panes it carries the cell under the pointer (or -1); from the fixed rows, the
    ''' corner and the header columns both numbers are -1.
    ''' </summary>
    Public Event evtMouseMove(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal e As MouseEventArgs)
    ''' <summary>
    ''' Raised after either vertical scroll bar or the horizontal scroll bar changes value.
    ''' </summary>
    Public Event evtScroll(ByVal Sender As Object)
    ''' <summary>
    ''' Raised on mouse down on the split box; the split itself is applied on mouse up.
    ''' </summary>
    Public Event evtSplitMouseDown(ByVal sender As Object)
#End Region

#Region "メンバー変数"
    ''' <summary>
    ''' 列情報（ヘッダー列／データ列）
    ''' </summary>
    Protected m_cHeaderColumnConds As New clsColumnCondCollection
    ''' <summary>
    ''' Each data column's width, heading texts, alignments and group span come from its entry here;
    ''' its count also sizes the cell colour table.
    ''' </summary>
    Protected m_cDataColumnConds As New clsColumnCondCollection

    ''' <summary>
    ''' 表示データ（1列 = 1項目）
    ''' </summary>
    Private m_cHeaderItems As MyData.clsItemCollection
    ''' <summary>
    ''' Nothing until the caller sets them. GetItemText and GetViewStartPoint check for Nothing;
    ''' SetText, SetTextHeader and the block GetText use them directly, so set the collections
    ''' before calling those.
    ''' </summary>
    Private m_cDataItems As MyData.clsItemCollection

    ''' <summary>
    ''' データセルの色
    ''' </summary>
    Private m_cDataCellStatus As New clsCellStatusCollection

    ''' <summary>
    ''' 選択範囲と、その起点（マウスダウンしたセル）
    ''' </summary>
    Private m_cSelectedCell As New clsSelectedCell
    ''' <summary>
    ''' The fixed corner of a drag selection: set by SetSelected, then each mouse move spans the
    ''' selection from here to the cell under the pointer.
    ''' </summary>
    Private m_nDownRow As Integer = -1
    Private m_nDownCol As Integer = -1
    ''' <summary>
    ''' True only between a left button down on a cell and the next mouse up, so moves with the
    ''' button held elsewhere do not change the selection.
    ''' </summary>
    Private m_blnDrag As Boolean = False

    ''' <summary>
    ''' Defaults: two data rows, two heading rows, 20 pixel rows. Each setter below lays the control
    ''' out again.
    ''' </summary>
    Private m_nNumOfRow As Integer = 2
    ''' <summary>
    ''' Sets the height of the heading band (this times the row height); the second heading row is
    ''' drawn only when this is above 1.
    ''' </summary>
    Private m_nFixedNumOfRow As Integer = 2
    ''' <summary>
    ''' Used as a divisor in SetLayout_Pane, EnsureVisible and GetRowFromY, so it must stay above 0.
    ''' </summary>
    Protected m_nRowHeight As Integer = 20
    Private m_blnVScrollBar As Boolean = True
    Private m_blnHScrollBar As Boolean = True
    Private m_blnEnabled As Boolean = True

    ''' <summary>
    ''' 描画用イメージ。ヘッダーとデータは分割ペインごと（0:上, 1:下）
    ''' </summary>
    Private m_imgHeaderFixed As Bitmap = New Bitmap(1, 1)
    ''' <summary>
    ''' Each bitmap starts at 1 x 1 and is replaced by SetImageSize when its picture's size differs;
    ''' its content is drawn again on every paint.
    ''' </summary>
    Protected m_imgDataFixed As Bitmap = New Bitmap(1, 1)
    ''' <summary>
    ''' Index 0 is the upper pane, index 1 the lower pane shown only while the rows are split.
    ''' </summary>
    Protected m_imgHeader() As Bitmap = {New Bitmap(1, 1), New Bitmap(1, 1)}
    Private m_imgData() As Bitmap = {New Bitmap(1, 1), New Bitmap(1, 1)}

    ''' <summary>
    ''' Filled in New after InitializeComponent; SetLayout returns early while these are still
    ''' Nothing.
    ''' </summary>
    Private m_pictHeader() As PictureBox
    Private m_pictData() As MyPictureBox
    Private m_scrlV() As VScrollBar

    ''' <summary>
    ''' 表示開始行（ペインごと）、表示開始列とその左端（0以下）、表示終了列
    ''' </summary>
    Protected m_nVisibleTopRowNum() As Integer = {0, 0}
    ''' <summary>
    ''' Set by SetImage_DataFixed on each paint: the first data column in view and the x of its left
    ''' edge, 0 or negative when it is partly scrolled off.
    ''' </summary>
    Protected m_nVisibleTopColNum As Integer
    Protected m_nVisibleTopColLeft As Integer
    ''' <summary>
    ''' The index returned by SetImage_FixedRows, clamped to the last column.
    ''' </summary>
    Protected m_nVisibleEndColNum As Integer

    ''' <summary>
    ''' 上ペインの高さ（0 = 分割なし）と、キー入力を受けているペイン
    ''' </summary>
    Private m_nSplitHeight As Integer = 0
    ''' <summary>
    ''' Set by mouse down in a pane and reset to 0 when the split is removed; OnGotFocus and
    ''' KeyPressEntry use it.
    ''' </summary>
    Private m_nActivePane As Integer = 0

    ''' <summary>
    ''' 列幅変更中の列（-1 = なし）と、データ部に引く位置線の下の絵の退避先
    ''' </summary>
    Private m_nResizeCol As Integer = -1
    ''' <summary>
    ''' Holds the one pixel strip of the upper pane's bitmap that the resize line covers, so it can
    ''' be put back.
    ''' </summary>
    Private m_cCutBuf As New clsImageCutBuf

    Private m_tHeaderFixedBackColor As Color = SystemColors.Control
    Private m_tHeaderFixedForeColor As Color = SystemColors.WindowText
    Protected m_tDataFixedBackColor As Color = SystemColors.Control
    Protected m_tDataFixedForeColor As Color = SystemColors.WindowText
    Private m_tHeaderBackColor As Color = SystemColors.Control
    Private m_tHeaderForeColor As Color = SystemColors.WindowText
    Private m_tDataGridColor As Color = SystemColors.ControlLight
    ''' <summary>
    ''' Alpha 128 lets cell colours and text show through the selection fill.
    ''' </summary>
    Private m_tDataSelectedColor As Color = Color.FromArgb(128, 49, 106, 197)
#End Region

    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' Arrays indexed by pane, so the Tag set below selects the matching picture and scroll bar
        ' in the shared handlers.
        m_pictHeader = New PictureBox() {pictHeader0, pictHeader1}
        m_pictData = New MyPictureBox() {pictData0, pictData1}
        m_scrlV = New VScrollBar() {scrlV0, scrlV1}
        For i As Integer = 0 To 1
            ' Tag はペイン番号
            m_pictHeader(i).Tag = i
            m_pictData(i).Tag = i
            m_scrlV(i).Tag = i
            ' Each data picture holds its own scroll bar, which EnsureVisible reaches through the
            ' picture.
            m_pictData(i).scrlV = m_scrlV(i)
        Next

        ' The item collections are still Nothing here, so CreateItems only builds the cell colour
        ' table for 2 x 2 and lays out.
        Me.nHeaderNumOfCol = 1
        Me.nDataNumOfCol = 2
        CreateItems()
    End Sub

#Region "プロパティ"
    Public Property cHeaderColumnConds() As clsColumnCondCollection
        Get
            Return m_cHeaderColumnConds
        End Get
        Set(ByVal Value As clsColumnCondCollection)
            ' Replacing the collection lays out again but leaves the cell colour table at its old
            ' size; nDataNumOfCol, nNumOfRow and CreateItems rebuild it.
            m_cHeaderColumnConds = Value
            SetLayout()
        End Set
    End Property

    Public Property cDataColumnConds() As clsColumnCondCollection
        Get
            Return m_cDataColumnConds
        End Get
        Set(ByVal Value As clsColumnCondCollection)
            m_cDataColumnConds = Value
            SetLayout()
        End Set
    End Property

    Public Property cHeaderItems() As MyData.clsItemCollection
        Get
            Return m_cHeaderItems
        End Get
        Set(ByVal Value As MyData.clsItemCollection)
            m_cHeaderItems = Value
            ' Only a repaint is needed: row count and layout come from nNumOfRow, not from the
            ' items.
            Invalidate(True)
        End Set
    End Property

    Public Property cDataItems() As MyData.clsItemCollection
        Get
            Return m_cDataItems
        End Get
        Set(ByVal Value As MyData.clsItemCollection)
            m_cDataItems = Value
            Invalidate(True)
        End Set
    End Property

    Public Property nNumOfRow() As Integer
        Get
            Return m_nNumOfRow
        End Get
        Set(ByVal Value As Integer)
            m_nNumOfRow = Value
            ' Rebuilds the colour table for the new row count before layout; the item collections
            ' are not resized here, CreateItems does that.
            m_cDataCellStatus.CreateStatus(m_nNumOfRow, m_cDataColumnConds.Count)
            SetLayout()
        End Set
    End Property

    ''' <summary>
    ''' 列見出しの段数（1段目:グループ見出し, 2段目:列見出し）
    ''' </summary>
    Public Property nFixedNumOfRow() As Integer
        Get
            Return m_nFixedNumOfRow
        End Get
        Set(ByVal Value As Integer)
            m_nFixedNumOfRow = Value
            ' SetLayout makes the heading band nFixedNumOfRow * nRowHeight pixels high.
            SetLayout()
        End Set
    End Property

    ''' <summary>
    ''' Setting a count replaces the columns with that many default columns, keyed 0 to n - 1.
    ''' </summary>
    Public Property nHeaderNumOfCol() As Integer
        Get
            Return m_cHeaderColumnConds.Count
        End Get
        Set(ByVal Value As Integer)
            ' SetColumnCount clears and re-adds, so widths and texts set earlier on these columns
            ' are gone.
            SetColumnCount(m_cHeaderColumnConds, Value)
            SetLayout()
        End Set
    End Property

    Public Property nDataNumOfCol() As Integer
        Get
            Return m_cDataColumnConds.Count
        End Get
        Set(ByVal Value As Integer)
            SetColumnCount(m_cDataColumnConds, Value)
            ' The colour table takes the new column count with the current row count.
            m_cDataCellStatus.CreateStatus(m_nNumOfRow, Value)
            SetLayout()
        End Set
    End Property

    Public Property nRowHeight() As Integer
        Get
            Return m_nRowHeight
        End Get
        Set(ByVal Value As Integer)
            ' Row height also changes each pane's page size in rows and the heading band's height.
            m_nRowHeight = Value
            SetLayout()
        End Set
    End Property

    ''' <summary>
    ''' Selection corners: nRow, nCol is the top left (the current cell), nRowSel, nColSel the
    ''' bottom right. -1 while nothing is selected.
    ''' </summary>
    Public Property nRow() As Integer
        Get
            ' These corner properties read and write m_cSelectedCell one corner at a time and do
            ' not repaint; SetSelected sets all four and redraws.
            Return m_cSelectedCell.nTop
        End Get
        Set(ByVal Value As Integer)
            m_cSelectedCell.nTop = Value
        End Set
    End Property

    Public Property nCol() As Integer
        Get
            Return m_cSelectedCell.nLeft
        End Get
        Set(ByVal Value As Integer)
            m_cSelectedCell.nLeft = Value
        End Set
    End Property

    Public Property nRowSel() As Integer
        Get
            Return m_cSelectedCell.nBottom
        End Get
        Set(ByVal Value As Integer)
            m_cSelectedCell.nBottom = Value
        End Set
    End Property

    Public Property nColSel() As Integer
        Get
            Return m_cSelectedCell.nRight
        End Get
        Set(ByVal Value As Integer)
            m_cSelectedCell.nRight = Value
        End Set
    End Property

    Public Property blnVScrollBar() As Boolean
        Get
            Return m_blnVScrollBar
        End Get
        Set(ByVal Value As Boolean)
            m_blnVScrollBar = Value
            ' A hidden bar is given width 0 in SetLayout, so the panes take its space.
            SetLayout()
        End Set
    End Property

    Public Property blnHScrollBar() As Boolean
        Get
            Return m_blnHScrollBar
        End Get
        Set(ByVal Value As Boolean)
            m_blnHScrollBar = Value
            SetLayout()
        End Set
    End Property

    ''' <summary>
    ''' 入力可能状態。False の間、データの文字は全て入力不可の色で表示する
    ''' </summary>
    Public Property blnEnabled() As Boolean
        Get
            Return m_blnEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_blnEnabled = Value
            m_cDataCellStatus.blnEnabled = Value
            Invalidate(True)
        End Set
    End Property

    Public Property tHeaderFixedBackBaseColor() As Color
        Get
            Return m_tHeaderFixedBackColor
        End Get
        Set(ByVal Value As Color)
            m_tHeaderFixedBackColor = Value
            Invalidate(True)
        End Set
    End Property

    Public Property tHeaderFixedForeBaseColor() As Color
        Get
            Return m_tHeaderFixedForeColor
        End Get
        Set(ByVal Value As Color)
            m_tHeaderFixedForeColor = Value
            Invalidate(True)
        End Set
    End Property

    Public Property tDataFixedBackBaseColor() As Color
        Get
            Return m_tDataFixedBackColor
        End Get
        Set(ByVal Value As Color)
            m_tDataFixedBackColor = Value
            Invalidate(True)
        End Set
    End Property

    Public Property tDataFixedForeBaseColor() As Color
        Get
            Return m_tDataFixedForeColor
        End Get
        Set(ByVal Value As Color)
            m_tDataFixedForeColor = Value
            Invalidate(True)
        End Set
    End Property

    Public Property tHeaderBackBaseColor() As Color
        Get
            Return m_tHeaderBackColor
        End Get
        Set(ByVal Value As Color)
            m_tHeaderBackColor = Value
            Invalidate(True)
        End Set
    End Property

    Public Property tHeaderForeBaseColor() As Color
        Get
            Return m_tHeaderForeColor
        End Get
        Set(ByVal Value As Color)
            m_tHeaderForeColor = Value
            Invalidate(True)
        End Set
    End Property

    ''' <summary>
    ''' データセルの既定色（SetDataForeColor で個別に変えていないセルの色）
    ''' </summary>
    Public Property tDataBackBaseColor() As Color
        Get
            ' The base data colours are kept in the cell colour table, which GetBackColor and
            ' GetForeColor read when drawing.
            Return m_cDataCellStatus.tDefBackColor
        End Get
        Set(ByVal Value As Color)
            m_cDataCellStatus.tDefBackColor = Value
            Invalidate(True)
        End Set
    End Property

    Public Property tDataForeBaseColor() As Color
        Get
            Return m_cDataCellStatus.tDefForeColor
        End Get
        Set(ByVal Value As Color)
            m_cDataCellStatus.tDefForeColor = Value
            Invalidate(True)
        End Set
    End Property

    Public Property tDataGridColor() As Color
        Get
            Return m_tDataGridColor
        End Get
        Set(ByVal Value As Color)
            m_tDataGridColor = Value
            Invalidate(True)
        End Set
    End Property

    ''' <summary>
    ''' 選択範囲に重ねて塗る色（半透明）
    ''' </summary>
    Public Property tDataSelectedColor() As Color
        Get
            Return m_tDataSelectedColor
        End Get
        Set(ByVal Value As Color)
            m_tDataSelectedColor = Value
            Invalidate(True)
        End Set
    End Property
#End Region

#Region "公開メソッド"
    ''' <summary>
    ''' Call once the rows and columns are laid out: sizes the set item collections to nNumOfRow
    ''' values (longer ones are kept), clears the cell colours and redraws.
    ''' </summary>
    Public Sub CreateItems()
        ' Collections still Nothing are skipped, so call this again after setting cHeaderItems or
        ' cDataItems.
        If m_cHeaderItems IsNot Nothing Then m_cHeaderItems.SetInit(m_nNumOfRow, True)
        If m_cDataItems IsNot Nothing Then m_cDataItems.SetInit(m_nNumOfRow, True)
        ' The colour table is sized rows x data columns.
        m_cDataCellStatus.CreateStatus(m_nNumOfRow, m_cDataColumnConds.Count)
        SetLayout()
    End Sub

    Public Sub SetText(ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String)
        ' nRow counts from the collection's view start: with view start 100, SetText(3, 1, s)
        ' writes value 103 of item 1.
        m_cDataItems.SetValueByIndex(nCol, GetViewStartPoint(m_cDataItems) + nRow, s)
        ' Repaints the header and data pictures of both panes; the heading band is not affected by
        ' a value change.
        InvalidatePanes()
    End Sub

    Public Sub SetTextHeader(ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String)
        m_cHeaderItems.SetValueByIndex(nCol, GetViewStartPoint(m_cHeaderItems) + nRow, s)
        InvalidatePanes()
    End Sub

    ''' <summary>
    ''' データセルの文字列（表示書式付き）
    ''' </summary>
    Public Function GetText(ByVal nRow As Integer, ByVal nCol As Integer) As String
        ' Returns an empty string when the data items are unset or nCol is past their count.
        Return GetItemText(m_cDataItems, nRow, nCol)
    End Function

    ''' <summary>
    ''' The block nRow..nRowSel x nCol..nColSel as text: TAB between cells, sLineDelim after each
    ''' row.
    ''' </summary>
    Public Function GetText(ByVal nRow As Integer, ByVal nCol As Integer, ByVal nRowSel As Integer, ByVal nColSel As Integer, ByVal sLineDelim As String) As String
        ' Both row numbers are shifted by the same view start; columns are passed as they are.
        Dim nStart As Integer = GetViewStartPoint(m_cDataItems)
        Return m_cDataItems.GetValueStringWithFormatByIndex(nCol, nStart + nRow, nColSel, nStart + nRowSel, sLineDelim)
    End Function

    Public Sub SetDataForeColor(ByVal nRow As Integer, ByVal nCol As Integer, ByVal tColor As Color)
        ' Rows here are grid rows, the same numbers SetImage_Data passes to GetForeColor, without
        ' the view start.
        m_cDataCellStatus.SetForeColor(nRow, nCol, tColor)
        InvalidatePanes()
    End Sub

    ''' <summary>
    ''' Selects the block between the two corners, given in any order.
    ''' </summary>
    Public Sub SetSelected(ByVal nRow As Integer, ByVal nCol As Integer, ByVal nRowSel As Integer, ByVal nColSel As Integer)
        m_cSelectedCell.SetValue(nRow, nCol, nRowSel, nColSel)
        ' The first corner becomes the drag anchor, so a later drag spans from it.
        m_nDownRow = nRow
        m_nDownCol = nCol
        InvalidatePanes()
    End Sub

    ''' <summary>
    ''' 入力を Enter で確定したとき：選択セルを1行下へ（最終行ではそのまま）
    ''' </summary>
    Public Sub KeyPressEntry()
        ' With nothing selected there is no cell to move from.
        If nRow < 0 OrElse nCol < 0 Then Exit Sub
        ' On the last row the cell stays: with 10 rows, row 9 gives 9.
        Dim nNext As Integer = Math.Min(nRow + 1, m_nNumOfRow - 1)
        Dim nC As Integer = nCol
        SetSelected(nNext, nC, nNext, nC)
        ' Scrolls the pane that last took a mouse down.
        EnsureVisible(m_nActivePane, nNext, nC)
    End Sub
#End Region

#Region "描画"
    ''' <summary>
    ''' 列見出し（データ列）のイメージ作成
    ''' </summary>
    Protected Overridable Sub SetImage_DataFixed()
        Dim gr As Graphics

        '表示開始Rightの初期化
        m_cDataColumnConds.ResetColumnRight()

        SetImageSize(m_imgDataFixed, pictDataFixed.ClientSize)
        gr = Graphics.FromImage(m_imgDataFixed)
        ' The AppWorkspace colour shows to the right of the last column.
        gr.Clear(SystemColors.AppWorkspace)

        '表示開始列を設定
        GetTopColumn(m_nVisibleTopColNum, m_nVisibleTopColLeft)
        ' The heading row starts at the same column and x as the data panes, so headings line up
        ' with cells.
        m_nVisibleEndColNum = SetImage_FixedRows(gr, m_cDataColumnConds, m_nVisibleTopColNum, m_nVisibleTopColLeft, pictDataFixed.ClientSize.Width, _
                                                 m_tDataFixedBackColor, m_tDataFixedForeColor)
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' 列見出し（データ列）の1セル。nLevel 0 はグループ見出し、1 は列見出し
    ''' </summary>
    Protected Sub SetImage_DataFixedSub(ByVal gr As Graphics, ByVal nIndex As Integer, ByVal nLevel As Integer, ByRef rectI As Rectangle)
        ' Protected so a derived grid can draw a single heading cell with this grid's column data
        ' and colours.
        SetImage_FixedCell(gr, m_cDataColumnConds.Item(nIndex), nLevel, rectI, m_tDataFixedBackColor, m_tDataFixedForeColor)
    End Sub

    ''' <summary>
    ''' ヘッダー列のイメージ作成（ペイン nIndex、表示開始行は scrlV の値）
    ''' </summary>
    Protected Overridable Sub SetImage_Header(ByRef pict As PictureBox, ByRef scrlV As VScrollBar, ByVal nIndex As Integer)
        Dim tSize As Size = pict.ClientSize
        Dim rectI As New Rectangle(0, 0, 0, m_nRowHeight)
        Dim gr As Graphics

        SetImageSize(m_imgHeader(nIndex), tSize)
        gr = Graphics.FromImage(m_imgHeader(nIndex))
        gr.Clear(SystemColors.AppWorkspace)

        ' The scroll bar's value is a row index, kept here as the pane's top row.
        m_nVisibleTopRowNum(nIndex) = scrlV.Value
        For nRow As Integer = m_nVisibleTopRowNum(nIndex) To m_nNumOfRow - 1
            ' Stops at the first row starting below the picture; the partly visible last row is
            ' drawn and clipped by the bitmap.
            If rectI.Y > tSize.Height Then Exit For
            rectI.X = 0
            ' Header columns do not scroll sideways and always start at x 0.
            For nCol As Integer = 0 To m_cHeaderColumnConds.Count - 1
                With m_cHeaderColumnConds.Item(nCol)
                    rectI.Width = .nWidth
                    ' Header cells draw both top and bottom lines.
                    SetImage_RaisedCell(gr, rectI, GetItemText(m_cHeaderItems, nRow, nCol), .eDataAlignment, _
                                        m_tHeaderBackColor, m_tHeaderForeColor, True, True)
                End With
                rectI.X += rectI.Width
            Next
            rectI.Y += m_nRowHeight
        Next
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' 左上（ヘッダー列の見出し）のイメージ作成
    ''' </summary>
    Private Sub SetImage_HeaderFixed()
        SetImageSize(m_imgHeaderFixed, pictHeaderFixed.ClientSize)
        Dim gr As Graphics = Graphics.FromImage(m_imgHeaderFixed)
        gr.Clear(SystemColors.AppWorkspace)
        ' Header column right edges are recorded from x 0.
        m_cHeaderColumnConds.ResetColumnRight()
        ' The corner draws from column 0 at x 0, without horizontal scrolling.
        SetImage_FixedRows(gr, m_cHeaderColumnConds, 0, 0, pictHeaderFixed.ClientSize.Width, m_tHeaderFixedBackColor, m_tHeaderFixedForeColor)
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the group row, then (with two fixed rows) the column row, from column nTopCol at x
    ''' nLeft. A group is nHeaderGroupCols columns wide, counted from the column it starts at.
    ''' Records each drawn column's nRight and returns the column drawn last.
    ''' </summary>
    Private Function SetImage_FixedRows(ByVal gr As Graphics, ByVal cConds As clsColumnCondCollection, ByVal nTopCol As Integer, ByVal nLeft As Integer, _
                                        ByVal nWidth As Integer, ByVal tBack As Color, ByVal tFore As Color) As Integer
        Dim rectI As New Rectangle(nLeft, 0, 0, m_nRowHeight)
        Dim nIndex As Integer = nTopCol

        '1段目：グループ見出し
        Do While rectI.X <= nWidth AndAlso nIndex < cConds.Count
            rectI.Width = 0
            ' A group spans nHeaderGroupCols columns, taking 0 or less as 1 and skipping columns
            ' past the end: widths 60, 40, 50 with a span of 2 on column 0 give a 100 pixel cell,
            ' and the next group starts at column 2.
            For i As Integer = 0 To Math.Max(1, cConds.Item(nIndex).nHeaderGroupCols) - 1
                If nIndex + i < cConds.Count Then rectI.Width += cConds.Item(nIndex + i).nWidth
            Next
            ' The group cell uses the text and alignment of the column it starts at.
            SetImage_FixedCell(gr, cConds.Item(nIndex), 0, rectI, tBack, tFore)
            rectI.X += rectI.Width
            ' The same Max(1, ...) keeps the loop moving forward.
            nIndex += Math.Max(1, cConds.Item(nIndex).nHeaderGroupCols)
        Loop

        '2段目：列見出し
        rectI.X = nLeft
        nIndex = nTopCol
        ' This loop also runs with a single heading row, because it records nRight for every drawn
        ' column.
        Do While rectI.X <= nWidth AndAlso nIndex < cConds.Count
            rectI.Width = cConds.Item(nIndex).nWidth
            rectI.Y = m_nRowHeight
            If m_nFixedNumOfRow > 1 Then SetImage_FixedCell(gr, cConds.Item(nIndex), 1, rectI, tBack, tFore)
            rectI.X += rectI.Width
            ' nRight is the column's last pixel in this picture: left edge -50 and width 100 give
            ' 49.
            cConds.Item(nIndex).nRight = rectI.X - 1
            nIndex += 1
        Loop

        ' With no columns this returns -1.
        Return Math.Min(nIndex, cConds.Count - 1)
    End Function

    ''' <summary>
    ''' A single column with its own text (one column, blnHeaderText) reads as one cell over both
    ''' fixed rows: the line between the rows is left out.
    ''' </summary>
    Private Sub SetImage_FixedCell(ByVal gr As Graphics, ByVal cc As clsColumnCond, ByVal nLevel As Integer, ByVal rectI As Rectangle, _
                                   ByVal tBack As Color, ByVal tFore As Color)
        ' With two heading rows, a one column group that has its own text is drawn as one tall
        ' cell: the upper cell loses its bottom line and the lower its top line.
        Dim blnJoin As Boolean = m_nFixedNumOfRow > 1 AndAlso cc.nHeaderGroupCols = 1 AndAlso cc.blnHeaderText
        Dim sText As String

        If nLevel = 0 Then
            sText = cc.sHeaderText
        Else
            sText = cc.sHeader2ndText
        End If
        SetImage_RaisedCell(gr, rectI, sText, cc.eHeaderAlignment, tBack, tFore, _
                            Not (blnJoin AndAlso nLevel = 1), Not (blnJoin AndAlso nLevel = 0))
    End Sub

    ''' <summary>
    ''' 浮き出したセル：左と上は白、右と下は灰色の線
    ''' </summary>
    Private Sub SetImage_RaisedCell(ByVal gr As Graphics, ByVal rectI As Rectangle, ByVal sText As String, ByVal eAlignment As StringAlignment, _
                                    ByVal tBack As Color, ByVal tFore As Color, ByVal blnTopLine As Boolean, ByVal blnBottomLine As Boolean)
        Dim penW As New Pen(SystemColors.Window, 1)
        Dim penG As New Pen(SystemColors.ControlDark, 1)
        Dim brB As New SolidBrush(tBack)
        Dim brF As New SolidBrush(tFore)
        Dim sFormat As New StringFormat
        Dim x1 As Integer = rectI.X
        Dim x2 As Integer = rectI.X + rectI.Width - 1
        Dim y1 As Integer = rectI.Y
        Dim y2 As Integer = rectI.Y + rectI.Height - 1

        gr.FillRectangle(brB, rectI)
        ' The white left and top lines are drawn first, so the grey right and bottom lines cover
        ' the shared corner pixels.
        gr.DrawLine(penW, x1, y2, x1, y1)
        If blnTopLine Then gr.DrawLine(penW, x1, y1, x2, y1)
        gr.DrawLine(penG, x2, y1, x2, y2)
        If blnBottomLine Then gr.DrawLine(penG, x2, y2, x1, y2)

        sFormat.Alignment = eAlignment
        sFormat.LineAlignment = StringAlignment.Center
        sFormat.FormatFlags = StringFormatFlags.NoWrap
        ' The text box is inset 1 pixel and 3 narrower so text stays off the edge lines; NoWrap
        ' keeps it on one line.
        gr.DrawString(sText, Font, brF, New RectangleF(x1 + 1, y1, rectI.Width - 3, rectI.Height), sFormat)

        sFormat.Dispose()
        brF.Dispose()
        brB.Dispose()
        penW.Dispose()
        penG.Dispose()
    End Sub

    ''' <summary>
    ''' データ部のイメージ作成（ペイン nIndex）。選択範囲は半透明色を重ねる
    ''' </summary>
    Private Sub SetImage_Data(ByVal nIndex As Integer)
        Dim tSize As Size = m_pictData(nIndex).ClientSize
        Dim rectI As New Rectangle(0, 0, 0, m_nRowHeight)
        Dim nTopCol, nLeft As Integer
        Dim gr As Graphics
        Dim penGrid As New Pen(m_tDataGridColor, 1)
        Dim brSel As New SolidBrush(m_tDataSelectedColor)
        Dim sFormat As New StringFormat

        SetImageSize(m_imgData(nIndex), tSize)
        gr = Graphics.FromImage(m_imgData(nIndex))
        gr.Clear(SystemColors.AppWorkspace)
        sFormat.LineAlignment = StringAlignment.Center
        sFormat.FormatFlags = StringFormatFlags.NoWrap

        ' The same top column as the heading row, so cells line up under their headings.
        GetTopColumn(nTopCol, nLeft)
        ' Starts at the pane's own scroll value, so the two panes can show different rows.
        For nRow As Integer = m_scrlV(nIndex).Value To m_nNumOfRow - 1
            If rectI.Y > tSize.Height Then Exit For
            rectI.X = nLeft
            For nCol As Integer = nTopCol To m_cDataColumnConds.Count - 1
                If rectI.X > tSize.Width Then Exit For
                rectI.Width = m_cDataColumnConds.Item(nCol).nWidth

                ' Brushes are made per cell because each cell can have its own colours.
                Dim brB As New SolidBrush(m_cDataCellStatus.GetBackColor(nRow, nCol))
                Dim brF As New SolidBrush(m_cDataCellStatus.GetForeColor(nRow, nCol))
                gr.FillRectangle(brB, rectI)
                sFormat.Alignment = m_cDataColumnConds.Item(nCol).eDataAlignment
                ' GetItemText adds the view start to this grid row.
                gr.DrawString(GetItemText(m_cDataItems, nRow, nCol), Font, brF, _
                              New RectangleF(rectI.X + 1, rectI.Y, rectI.Width - 3, rectI.Height), sFormat)
                ' Each cell draws only its right and bottom grid lines; its left and top lines are
                ' its neighbours' right and bottom.
                gr.DrawLine(penGrid, rectI.Right - 1, rectI.Y, rectI.Right - 1, rectI.Bottom - 1)
                gr.DrawLine(penGrid, rectI.X, rectI.Bottom - 1, rectI.Right - 1, rectI.Bottom - 1)
                ' The selection fill goes on last, over colour, text and grid lines.
                If IsSelected(nRow, nCol) Then gr.FillRectangle(brSel, rectI)
                brB.Dispose()
                brF.Dispose()

                rectI.X += rectI.Width
            Next
            rectI.Y += m_nRowHeight
        Next

        gr.Dispose()
        sFormat.Dispose()
        brSel.Dispose()
        penGrid.Dispose()
    End Sub

    Private Sub pictHeaderFixed_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pictHeaderFixed.Paint
        ' A picture with no width or height is skipped, since a bitmap cannot have a zero size.
        If HasArea(pictHeaderFixed) Then
            SetImage_HeaderFixed()
            e.Graphics.DrawImage(m_imgHeaderFixed, 0, 0)
        End If
    End Sub

    Private Sub pictDataFixed_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pictDataFixed.Paint
        If HasArea(pictDataFixed) Then
            SetImage_DataFixed()
            e.Graphics.DrawImage(m_imgDataFixed, 0, 0)
        End If
    End Sub

    Private Sub pictHeader_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pictHeader0.Paint, pictHeader1.Paint
        ' Tag holds the pane index set in New.
        Dim nIndex As Integer = CInt(CType(sender, Control).Tag)
        If HasArea(m_pictHeader(nIndex)) Then
            SetImage_Header(m_pictHeader(nIndex), m_scrlV(nIndex), nIndex)
            e.Graphics.DrawImage(m_imgHeader(nIndex), 0, 0)
        End If
    End Sub

    Private Sub pictData_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles pictData0.Paint, pictData1.Paint
        Dim nIndex As Integer = CInt(CType(sender, Control).Tag)
        If HasArea(m_pictData(nIndex)) Then
            SetImage_Data(nIndex)
            e.Graphics.DrawImage(m_imgData(nIndex), 0, 0)
        End If
    End Sub
#End Region

#Region "配置・スクロール"
    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        ' The base handler runs before the new ClientSize is read by SetLayout.
        MyBase.OnResize(e)
        SetLayout()
    End Sub

    ''' <summary>
    ''' Places the pictures and scroll bars and sets the scroll ranges: vertical in rows, horizontal
    ''' in pixels of the data columns.
    ''' </summary>
    Private Sub SetLayout()
        ' InitializeComponent の途中
        If m_pictData Is Nothing Then Exit Sub

        ' A hidden scroll bar takes no space.
        Dim nVW As Integer = If(m_blnVScrollBar, SystemInformation.VerticalScrollBarWidth, 0)
        Dim nHH As Integer = If(m_blnHScrollBar, SystemInformation.HorizontalScrollBarHeight, 0)
        ' The header columns get their full width, capped to leave the vertical bar room: client
        ' width 300, bar 17 and header columns 400 give 283 and no data width.
        Dim nHW As Integer = Math.Max(0, Math.Min(m_cHeaderColumnConds.GetWidth(), ClientSize.Width - nVW))
        Dim nFH As Integer = m_nFixedNumOfRow * m_nRowHeight
        Dim nW As Integer = Math.Max(0, ClientSize.Width - nHW - nVW)
        Dim nH As Integer = Math.Max(0, ClientSize.Height - nFH - nHH)
        Dim nH0 As Integer = nH
        ' The split applies only when the upper height leaves more than the 3 pixel gap: nH 200
        ' and split 150 give panes of 150 and 47.
        Dim blnSplit As Boolean = m_nSplitHeight > 0 AndAlso m_nSplitHeight < nH - 3

        If blnSplit Then nH0 = m_nSplitHeight

        pictHeaderFixed.SetBounds(0, 0, nHW, nFH)
        pictDataFixed.SetBounds(nHW, 0, nW, nFH)
        ' The split box sits above the vertical scroll bars, in the heading band.
        pnlSplit.SetBounds(nHW + nW, 0, nVW, nFH)
        pnlSplit.Visible = m_blnVScrollBar

        SetLayout_Pane(0, True, nFH, nH0, nHW, nW, nVW)
        ' The lower pane starts after the 3 pixel gap; without a split it is hidden and its
        ' negative height becomes 0 in SetLayout_Pane.
        SetLayout_Pane(1, blnSplit, nFH + nH0 + 3, nH - nH0 - 3, nHW, nW, nVW)

        With scrlH
            .SetBounds(nHW, nFH + nH, nW, nHH)
            .Visible = m_blnHScrollBar
            .Minimum = 0
            ' The horizontal range is in pixels of the data columns; with Maximum total - 1 and
            ' LargeChange the visible width, the largest value is total minus visible.
            .Maximum = Math.Max(0, m_cDataColumnConds.GetWidth() - 1)
            .SmallChange = m_nRowHeight
            .LargeChange = Math.Max(1, nW)
            .Enabled = m_cDataColumnConds.GetWidth() > nW
            ' Clamps after a resize: total 500 and visible 300 give Maximum 499 and a highest
            ' value of 200.
            If .Value > Math.Max(0, .Maximum - .LargeChange + 1) Then .Value = Math.Max(0, .Maximum - .LargeChange + 1)
        End With

        Invalidate(True)
    End Sub

    Private Sub SetLayout_Pane(ByVal nIndex As Integer, ByVal blnVisible As Boolean, ByVal nTop As Integer, ByVal nHeight As Integer, _
                               ByVal nHW As Integer, ByVal nW As Integer, ByVal nVW As Integer)
        ' A negative height (client area too small) becomes 0.
        nHeight = Math.Max(0, nHeight)
        m_pictHeader(nIndex).SetBounds(0, nTop, nHW, nHeight)
        m_pictData(nIndex).SetBounds(nHW, nTop, nW, nHeight)
        m_pictHeader(nIndex).Visible = blnVisible
        m_pictData(nIndex).Visible = blnVisible

        With m_scrlV(nIndex)
            .SetBounds(nHW + nW, nTop, nVW, nHeight)
            .Visible = blnVisible AndAlso m_blnVScrollBar
            .Minimum = 0
            ' The vertical range is in rows, not pixels.
            .Maximum = Math.Max(0, m_nNumOfRow - 1)
            .SmallChange = 1
            ' The page is the count of whole rows in view: height 95 with 20 pixel rows gives 4.
            .LargeChange = Math.Max(1, nHeight \ m_nRowHeight)
            .Enabled = m_nNumOfRow > .LargeChange
            ' Keeps the last page full: 10 rows with a page of 4 allow a top row of at most 6.
            If .Value > Math.Max(0, .Maximum - .LargeChange + 1) Then .Value = Math.Max(0, .Maximum - .LargeChange + 1)
        End With
    End Sub

    ''' <summary>
    ''' Scrolls pane nIndex so that the cell is fully in view.
    ''' </summary>
    Private Sub EnsureVisible(ByVal nIndex As Integer, ByVal nRow As Integer, ByVal nCol As Integer)
        Dim pict As MyPictureBox = m_pictData(nIndex)
        ' Whole rows in view, at least 1 so a tiny pane still scrolls.
        Dim nRows As Integer = Math.Max(1, pict.ClientSize.Height \ m_nRowHeight)
        ' The column's left edge without scrolling, the same unit as the horizontal scroll value.
        Dim nLeft As Integer = GetColumnLeft(nCol)
        Dim nRight As Integer = nLeft + m_cDataColumnConds.Item(nCol).nWidth

        With pict.scrlV
            If nRow < .Value Then
                .Value = nRow
            ElseIf nRow >= .Value + nRows Then
                ' Puts the row on the bottom line: page 4 and row 9 give a top row of 6.
                .Value = Math.Min(nRow - nRows + 1, .Maximum)
            End If
        End With
        With scrlH
            If nLeft < .Value Then
                .Value = nLeft
            ElseIf nRight > .Value + pict.ClientSize.Width Then
                ' Brings the right edge into view, but never past the left edge, so a column wider
                ' than the pane shows its start.
                .Value = Math.Min(Math.Min(nLeft, nRight - pict.ClientSize.Width), .Maximum)
            End If
        End With
    End Sub

    Private Sub scrlV_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles scrlV0.ValueChanged, scrlV1.ValueChanged
        Dim nIndex As Integer = CInt(CType(sender, Control).Tag)
        ' Only the scrolled pane repaints; the other pane keeps its own top row.
        m_pictHeader(nIndex).Invalidate()
        m_pictData(nIndex).Invalidate()
        RaiseEvent evtScroll(Me)
    End Sub

    Private Sub scrlH_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles scrlH.ValueChanged
        ' The heading row scrolls sideways with the data; InvalidatePanes repaints all pane
        ' pictures.
        pictDataFixed.Invalidate()
        InvalidatePanes()
        RaiseEvent evtScroll(Me)
    End Sub

    ''' <summary>
    ''' 分割ボックス：下へドラッグして放した位置で上下のペインに分ける（データ部の上端より上で解除）
    ''' </summary>
    Private Sub pnlSplit_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pnlSplit.MouseDown
        RaiseEvent evtSplitMouseDown(Me)
    End Sub

    Private Sub pnlSplit_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pnlSplit.MouseUp
        ' e.Y is relative to the split box, so adding its top and subtracting the upper pane's top
        ' gives the release point below the heading band: split box top 0, pane top 40 and e.Y 140
        ' give 100.
        Dim nY As Integer = pnlSplit.Top + e.Y - pictData0.Top
        ' A release within the first row or above removes the split; the active pane goes back to
        ' 0 because the lower pane is hidden.
        If nY < m_nRowHeight Then
            m_nSplitHeight = 0
            m_nActivePane = 0
        Else
            m_nSplitHeight = nY
        End If
        ' SetLayout applies the new height, and ignores it when it leaves no room for the lower
        ' pane.
        SetLayout()
    End Sub
#End Region

#Region "マウス・キー"
    Private Sub pictData_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pictData0.MouseDown, pictData1.MouseDown
        Dim nIndex As Integer = CInt(CType(sender, Control).Tag)
        Dim nR As Integer = GetRowFromY(nIndex, e.Y)
        Dim nC As Integer = GetColFromX(e.X)

        ' The clicked pane becomes the active one and its picture takes the keyboard.
        m_nActivePane = nIndex
        m_pictData(nIndex).Focus()
        ' 右ボタンは選択範囲の中なら範囲を保つ（範囲に対するメニューのため）
        If nR >= 0 AndAlso nC >= 0 AndAlso (e.Button = MouseButtons.Left OrElse Not IsSelected(nR, nC)) Then
            SetSelected(nR, nC, nR, nC)
            ' A right click on an unselected cell selects it but starts no drag.
            m_blnDrag = (e.Button = MouseButtons.Left)
        End If
        ' Raised for clicks outside the cells too, with -1 for row and column.
        RaiseEvent evtMouseDown(Me, nR, nC, e)
    End Sub

    Private Sub pictData_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pictData0.MouseMove, pictData1.MouseMove
        Dim nIndex As Integer = CInt(CType(sender, Control).Tag)
        Dim nR As Integer = GetRowFromY(nIndex, e.Y)
        Dim nC As Integer = GetColFromX(e.X)

        ' ドラッグで選択範囲を広げる
        If m_blnDrag AndAlso e.Button = MouseButtons.Left AndAlso nR >= 0 AndAlso nC >= 0 Then
            ' The anchor stays one corner and the cell under the pointer becomes the other, so
            ' dragging up or left also works.
            m_cSelectedCell.SetValue(m_nDownRow, m_nDownCol, nR, nC)
            InvalidatePanes()
        End If
        RaiseEvent evtMouseMove(Me, nR, nC, e)
    End Sub

    Private Sub pictData_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pictData0.MouseUp, pictData1.MouseUp
        m_blnDrag = False
    End Sub

    Private Sub pictData_MouseDoubleClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pictData0.MouseDoubleClick, pictData1.MouseDoubleClick
        Dim nIndex As Integer = CInt(CType(sender, Control).Tag)
        Dim nR As Integer = GetRowFromY(nIndex, e.Y)
        Dim nC As Integer = GetColFromX(e.X)

        If nR >= 0 AndAlso nC >= 0 Then
            ' The rectangle lets the handler place an input box over the cell.
            RaiseEvent evtDoubleClick(Me, nR, nC, GetCellRect(nIndex, nR, nC))
        End If
    End Sub

    ''' <summary>
    ''' Arrow keys move the current cell (the selection shrinks to it) and bring it into view; every
    ''' key is then passed on with the current cell.
    ''' </summary>
    Private Sub pictData_evtKeyDown(ByVal Sender As Object, ByVal ke As KeyEventArgs) Handles pictData0.evtKeyDown, pictData1.evtKeyDown
        Dim nIndex As Integer = CInt(CType(Sender, Control).Tag)
        ' With nothing selected, the arrows start from cell 0, 0.
        Dim nR As Integer = Math.Max(nRow, 0)
        Dim nC As Integer = Math.Max(nCol, 0)

        ' In an empty grid keys are passed on without moving anything.
        If m_nNumOfRow > 0 AndAlso m_cDataColumnConds.Count > 0 Then
            Select Case ke.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                    Select Case ke.KeyCode
                        Case Keys.Up : nR -= 1
                        Case Keys.Down : nR += 1
                        Case Keys.Left : nC -= 1
                        Case Keys.Right : nC += 1
                    End Select
                    ' Moves stop at the edges: Up on row 0 stays on row 0.
                    nR = Math.Max(0, Math.Min(nR, m_nNumOfRow - 1))
                    nC = Math.Max(0, Math.Min(nC, m_cDataColumnConds.Count - 1))
                    SetSelected(nR, nC, nR, nC)
                    ' Scrolls the pane the key came from.
                    EnsureVisible(nIndex, nR, nC)
            End Select
        End If
        ' nRow and nCol are read after SetSelected, so the event carries the moved cell.
        RaiseEvent evtKeyDown(Me, nRow, nCol, GetCellRect(nIndex, nRow, nCol), ke)
    End Sub

    Private Sub pictData_evtKeyPress(ByVal Sender As Object, ByVal kpe As KeyPressEventArgs) Handles pictData0.evtKeyPress, pictData1.evtKeyPress
        Dim nIndex As Integer = CInt(CType(Sender, Control).Tag)
        ' Without a selection the rectangle is Rectangle.Empty.
        RaiseEvent evtKeyPress(Me, nRow, nCol, GetCellRect(nIndex, nRow, nCol), kpe)
    End Sub

    ''' <summary>
    ''' 列見出しの右端（前後1ピクセル）をドラッグして列幅を変える。ドラッグ中は上のペインに位置線を引く
    ''' </summary>
    Private Sub pictDataFixed_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pictDataFixed.MouseDown
        If e.Button = MouseButtons.Left Then
            ' -1 when x is not on a column edge, and then no resize starts.
            m_nResizeCol = m_cDataColumnConds.SearchColumnRight(e.X)
            If m_nResizeCol >= 0 Then
                ' The line is drawn into the upper pane's own bitmap, so the strip it covers must
                ' be kept for restoring.
                m_cCutBuf.cSourceImage = m_imgData(0)
                SetResizeLine(e.X)
            End If
        End If
    End Sub

    Private Sub pictDataFixed_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pictDataFixed.MouseMove
        If m_nResizeCol >= 0 Then
            ' During a resize the move only redraws the line; otherwise the cursor shows whether x
            ' is on an edge.
            SetResizeLine(e.X)
        ElseIf m_cDataColumnConds.SearchColumnRight(e.X) >= 0 Then
            pictDataFixed.Cursor = Cursors.VSplit
        Else
            pictDataFixed.Cursor = Cursors.Default
        End If
        RaiseEvent evtMouseMove(Me, -1, -1, e)
    End Sub

    Private Sub pictHeader_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pictHeaderFixed.MouseMove, pictHeader0.MouseMove, pictHeader1.MouseMove
        RaiseEvent evtMouseMove(Me, -1, -1, e)
    End Sub

    Private Sub pictDataFixed_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles pictDataFixed.MouseUp
        If m_nResizeCol >= 0 Then
            ' Restores the strip under the last line before the new width triggers a redraw.
            m_cCutBuf.Paste()
            ' The new width is the release x less the column's left neighbour position, at least
            ' 4: nRight 199, width 100 and release at 180 give 81.
            With m_cDataColumnConds.Item(m_nResizeCol)
                ' nRight - nWidth は列の左隣の位置
                .nWidth = Math.Max(4, e.X - (.nRight - .nWidth))
            End With
            m_nResizeCol = -1
            ' Lays out again, which updates the horizontal range and repaints with the new width.
            SetLayout()
        End If
    End Sub

    ''' <summary>
    ''' Puts back the picture under the previous line, keeps the strip under the new one and draws
    ''' the line there.
    ''' </summary>
    Private Sub SetResizeLine(ByVal nX As Integer)
        Dim img As Bitmap = m_cCutBuf.cSourceImage
        m_cCutBuf.Paste()
        ' x is clamped to the bitmap so the one pixel strip always lies inside it.
        m_cCutBuf.tRect = New Rectangle(Math.Max(0, Math.Min(nX, img.Width - 1)), 0, 1, img.Height)
        m_cCutBuf.Cut()

        Dim gr As Graphics = Graphics.FromImage(img)
        gr.DrawLine(Pens.Black, m_cCutBuf.tRect.X, 0, m_cCutBuf.tRect.X, img.Height)
        gr.Dispose()
        ' Draws straight onto the upper pane's screen instead of waiting for Paint, so the line
        ' follows the mouse at once.
        gr = pictData0.CreateGraphics()
        gr.DrawImage(img, 0, 0)
        gr.Dispose()
    End Sub

    ''' <summary>
    ''' フォーカスはキー入力を受けるデータ部へ渡す
    ''' </summary>
    Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
        MyBase.OnGotFocus(e)
        ' Focus goes to the active pane's picture, whose key events drive the arrow handling.
        m_pictData(m_nActivePane).Focus()
    End Sub
#End Region

#Region "内部処理"
    ''' <summary>
    ''' 横スクロール位置を含む列と、その列の左端（表示上の座標、0 以下）
    ''' </summary>
    Protected Sub GetTopColumn(ByRef nCol As Integer, ByRef nLeft As Integer)
        nCol = 0
        ' The scroll value is in pixels, so the left edge starts at or below 0.
        nLeft = -scrlH.Value
        ' Skips columns wholly left of view but stops at the last: scroll 150 with widths 100, 100
        ' gives column 1 at -50.
        Do While nCol < m_cDataColumnConds.Count - 1 AndAlso nLeft + m_cDataColumnConds.Item(nCol).nWidth <= 0
            nLeft += m_cDataColumnConds.Item(nCol).nWidth
            nCol += 1
        Loop
    End Sub

    ''' <summary>
    ''' The sum of the widths of the columns before nCol, without scrolling.
    ''' </summary>
    Private Function GetColumnLeft(ByVal nCol As Integer) As Integer
        Dim nLeft As Integer = 0
        For i As Integer = 0 To nCol - 1
            nLeft += m_cDataColumnConds.Item(i).nWidth
        Next
        Return nLeft
    End Function

    ''' <summary>
    ''' データ部の座標からの行・列（セルの外は -1）
    ''' </summary>
    Private Function GetRowFromY(ByVal nIndex As Integer, ByVal nY As Integer) As Integer
        ' The pane's top row plus whole rows down: top row 5, y 45 and 20 pixel rows give row 7.
        Dim nR As Integer = m_scrlV(nIndex).Value + nY \ m_nRowHeight
        ' y above the pane or below the last row gives -1.
        If nY < 0 OrElse nR >= m_nNumOfRow Then Return -1
        Return nR
    End Function

    Private Function GetColFromX(ByVal nX As Integer) As Integer
        Dim nRight As Integer = 0
        If nX < 0 Then Return -1
        For i As Integer = 0 To m_cDataColumnConds.Count - 1
            nRight += m_cDataColumnConds.Item(i).nWidth
            ' x is shifted by the horizontal scroll; right of the last column gives -1.
            If nX + scrlH.Value < nRight Then Return i
        Next
        Return -1
    End Function

    ''' <summary>
    ''' セルの内側（罫線を除く）をこのコントロールの座標で
    ''' </summary>
    Private Function GetCellRect(ByVal nIndex As Integer, ByVal nRow As Integer, ByVal nCol As Integer) As Rectangle
        If nRow < 0 OrElse nCol < 0 Then Return Rectangle.Empty
        ' The picture's position plus the column's unscrolled left less the scroll; width and
        ' height lose 1 to keep off the right and bottom grid lines.
        Return New Rectangle(m_pictData(nIndex).Left + GetColumnLeft(nCol) - scrlH.Value, _
                             m_pictData(nIndex).Top + (nRow - m_scrlV(nIndex).Value) * m_nRowHeight, _
                             m_cDataColumnConds.Item(nCol).nWidth - 1, m_nRowHeight - 1)
    End Function

    Private Function IsSelected(ByVal nRow As Integer, ByVal nCol As Integer) As Boolean
        With m_cSelectedCell
            ' Nothing is highlighted while CheckValid is False.
            Return .CheckValid() AndAlso nRow >= .nTop AndAlso nRow <= .nBottom AndAlso nCol >= .nLeft AndAlso nCol <= .nRight
        End With
    End Function

    Private Function GetViewStartPoint(ByVal cItems As MyData.clsItemCollection) As Integer
        ' Missing or empty collections start at row 0.
        If cItems Is Nothing OrElse cItems.Count = 0 Then Return 0
        Return cItems.GetViewStartPoint()
    End Function

    Private Function GetItemText(ByVal cItems As MyData.clsItemCollection, ByVal nRow As Integer, ByVal nCol As Integer) As String
        If cItems Is Nothing OrElse nCol >= cItems.Count Then Return String.Empty
        Return cItems.GetValueStringWithFormatByIndex(nCol, GetViewStartPoint(cItems) + nRow)
    End Function

    Private Sub SetColumnCount(ByVal cConds As clsColumnCondCollection, ByVal n As Integer)
        cConds.Clear()
        For i As Integer = 0 To n - 1
            ' Columns are keyed 0 to n - 1; n of 0 or less leaves no columns.
            cConds.Add(i, New clsColumnCond)
            cConds.SetColumn(i)
        Next
    End Sub

    Private Sub SetImageSize(ByRef img As Bitmap, ByVal tSize As Size)
        ' A new bitmap is made only when the size changed; img is ByRef so the field gets it, and
        ' the old one is disposed first.
        If img.Width <> tSize.Width OrElse img.Height <> tSize.Height Then
            img.Dispose()
            img = New Bitmap(tSize.Width, tSize.Height)
        End If
    End Sub

    Private Function HasArea(ByVal pict As PictureBox) As Boolean
        Return pict.ClientSize.Width > 0 AndAlso pict.ClientSize.Height > 0
    End Function

    Private Sub InvalidatePanes()
        ' Every header and data picture of both panes, hidden ones included.
        For Each pict As PictureBox In m_pictHeader
            pict.Invalidate()
        Next
        For Each pict As PictureBox In m_pictData
            pict.Invalidate()
        Next
    End Sub
#End Region

End Class
