' A Windows Forms user control that stacks one or more clsChartTY charts vertically inside one
' picture box and forwards data, labels, colors, limits and cursor ranges to every chart. Layout
' flows from the picture box client area, through a percentage rectangle (SetGraphRect), to each
' chart's plot, clip and legend rectangles (SetChartRect). All charts draw into one shared base
' bitmap owned here, which is then copied to the screen, either by the Paint handler or after each
' SetLineData-style call. Setting must be called before anything is painted. The flags m_blnPaint,
' m_blnDrawLine and m_blnResize_Waiting keep painting, resizing and line drawing from running at
' the same time.
Option Strict Off
Option Explicit On
Imports MyData
Public Class uctlMyGraphNTY
    ''' <summary>
    ''' Shared off-screen canvas that every chart draws into. DrawSub creates it, or recreates it,
    ''' at the picture box client size, and ShowBase and DrawSub copy it to the screen.
    ''' </summary>
    Private m_imgBase As Bitmap

    Protected m_nTick As Integer = 2
    Protected m_cSetPos As clsSetPos = New clsSetPos
    Protected m_cDatas As clsItemCollection
    Protected m_tGraphRectPer As RectangleF
    Protected m_tGraphRect As Rectangle
    ''' <summary>
    ''' One chart per stacked band, with index 0 at the top. The constructor creates one chart, and
    ''' the nNChart setter replaces the whole array.
    ''' </summary>
    Protected m_cChartArray() As clsChartTY
    ''' <summary>
    ''' Vertical gap between bands. SetChartRect replaces the initial 4 with the measured height of
    ''' a "0" in the MEMORI label font.
    ''' </summary>
    Protected m_nChartSplitHeight As Integer = 4
    Protected m_nNChart As Integer
    ''' <summary>
    ''' Colors reach the charts only through their property setters; SetChart does not copy them, so
    ''' charts rebuilt by nNChart lack them until the setter runs again.
    ''' </summary>
    Protected m_tBoxColor As Color = Me.ForeColor
    Protected m_tTickColor As Color = Me.ForeColor
    Protected m_nGridDashStyle As Drawing2D.DashStyle
    Protected m_tGridColor As Color = Me.ForeColor
    Protected m_tPlotAreaBackColor As Color = Color.White
    Protected m_tOutAreaBackColor As Color = Me.BackColor
    Protected m_tColorTransparent As Color = Color.White
    Protected m_sngMoniX() As Single
    Protected m_sngMoniY() As Single
    Protected m_sngHoleData As Single
    Protected m_nStartPoint As Integer = 0
    Protected m_nEndPoint As Integer = -1
    ''' <summary>
    ''' The layout code reads the "MEMORI" and "XLABEL" entries from this collection, so both keys
    ''' must be present before Setting is called or any paint occurs.
    ''' </summary>
    Protected m_cLabels As clsLabelCollection = New clsLabelCollection
    Protected m_blnDataClearAtResize As Boolean
    Protected m_nGraphType As Integer

    Public Event evtMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event evtDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' True while a SetLineData-style call is drawing into the base bitmap. Paint skips its work
    ''' and Resize defers while this is set.
    ''' </summary>
    Dim m_blnDrawLine As Boolean = False
    ''' <summary>
    ''' True during a paint or resize rebuild. The drawing methods pump DoEvents until it clears.
    ''' </summary>
    Dim m_blnPaint As Boolean = False
    ''' <summary>
    ''' Records a resize that arrived during drawing. Only the three scroll methods replay it, and
    ''' the Paint handler clears it.
    ''' </summary>
    Private m_blnResize_Waiting As Boolean = False
    ''' <summary>
    ''' Set only by Setting. Until then Paint, Resize and DrawSub do nothing.
    ''' </summary>
    Private blnSetting As Boolean = False

    Sub New()
        '起動時に必要な処理 
        '基本的に初期化処理でここにコードを入れる。
        InitializeComponent()

        '呼び出し初期化
        m_nNChart = 1
        ' Builds the single default chart with the alarm image list. Unlike the charts built by
        ' nNChart, this one gets no evtSetCursorOn handler here.
        ReDim m_cChartArray(m_nNChart - 1)
        For i As Integer = 0 To m_nNChart - 1
            m_cChartArray(i) = New clsChartTY
            m_cChartArray(i).imagelistAram = ImageListAlarm
        Next i
        m_blnDataClearAtResize = False

    End Sub
    ''' <summary>
    ''' Gives every current chart the same data collection reference. SetChart passes that reference
    ''' again to charts rebuilt by nNChart.
    ''' </summary>
    Public WriteOnly Property cDatas() As clsItemCollection
        Set(ByVal cDatas As clsItemCollection)
            m_cDatas = cDatas
            Dim cChart As clsChartTY
            For Each cChart In m_cChartArray
                cChart.cDatas = m_cDatas
            Next
        End Set
    End Property
    Public WriteOnly Property tGraphRectPer() As RectangleF
        Set(ByVal tGraphRectPer As RectangleF)
            m_tGraphRectPer = tGraphRectPer

            ' The layout is recomputed at once from the current client area, so assigning this
            ' property takes effect without a resize.
            SetGraphRect(pictGraph.ClientRectangle)
        End Set
    End Property
    ''' <summary>
    ''' Converts the percentage rectangle into pixels within tRectVisible. For example, a 500x300
    ''' area with percentages (10, 5, 80, 90) gives X 50, Y 15, width 400 and height 270. The Double
    ''' results are rounded when stored into the Integer fields.
    ''' </summary>
    Private Sub SetGraphRect(ByVal tRectVisible As Rectangle)
        With m_tGraphRect
            .X = tRectVisible.X + tRectVisible.Width * m_tGraphRectPer.X / 100
            .Y = tRectVisible.Y + tRectVisible.Height * m_tGraphRectPer.Y / 100
            .Width = tRectVisible.Width * m_tGraphRectPer.Width / 100
            .Height = tRectVisible.Height * m_tGraphRectPer.Height / 100
        End With
    End Sub
    ''' <summary>
    ''' Indexer over the chart array. A chart assigned here does not get the cursor handler or the
    ''' shared settings that nNChart and SetChart supply.
    ''' </summary>
    Default Public Property cChart(ByVal nIndex As Integer) As clsChartTY
        Get
            cChart = m_cChartArray(nIndex)
        End Get
        Set(ByVal cChartArray As clsChartTY)
            m_cChartArray(nIndex) = cChartArray
        End Set
    End Property
    Public Property nNChart() As Integer
        Get
            nNChart = m_nNChart
        End Get
        Set(ByVal nNChart As Integer)
            ' Every chart is replaced, so per-chart settings such as colors, limits and hold data
            ' are lost and must be set again afterwards. SetChart carries over only the data,
            ' labels, graph type and base bitmap.
            m_nNChart = nNChart

            ' Under Option Strict Off a nonzero length converts to True. Each old chart's scroll
            ' bitmap is disposed before its reference is dropped.
            If m_cChartArray.Length Then
                For i As Integer = 0 To m_cChartArray.Length - 1
                    If Not m_cChartArray(i) Is Nothing AndAlso Not m_cChartArray(i).imgScrollMoni Is Nothing Then
                        m_cChartArray(i).imgScrollMoni.Dispose()
                        m_cChartArray(i).imgScrollMoni = Nothing
                    End If
                    m_cChartArray(i) = Nothing
                Next
            End If
            ' ReDim with nNChart - 1 sizes the array to nNChart elements. A value of 0 gives an
            ' empty array and no charts.
            ReDim m_cChartArray(nNChart - 1)

            For i As Integer = 0 To nNChart - 1
                m_cChartArray(i) = New clsChartTY
                m_cChartArray(i).imagelistAram = ImageListAlarm
                ' Every new chart reports cursor changes to End_SetCursorOn, which copies the
                ' range onto the other charts.
                AddHandler m_cChartArray(i).evtSetCursorOn, AddressOf Me.End_SetCursorOn
            Next i

            SetChart()
        End Set
    End Property
    ''' <summary>
    ''' Lays out the charts using a temporary Graphics from the picture box, for callers that do not
    ''' have one.
    ''' </summary>
    Public Sub SetChartRect() '+++2010/11/17 追加
        Using Gr As Graphics = pictGraph.CreateGraphics
            SetChartRect(Gr)
        End Using
    End Sub
    ''' <summary>
    ''' Splits m_tGraphRect into nNChart equal bands. Each band has a left strip ten "0" characters
    ''' wide for scale labels and a right strip 22 characters wide for the legend, with a half-line
    ''' margin above and a label strip below the last band. For example, with a 400-pixel-tall rect,
    ''' 2 charts, a 12-pixel "0" and an 18-pixel label strip, the gap is 12 and the margin 6. Each
    ''' band is then (400 - (6 + 12 + 18)) \ 2 = 182 pixels tall, and band 1 starts 194 pixels below
    ''' band 0.
    ''' </summary>
    Private Sub SetChartRect(ByVal Gr As Graphics)
        Dim clsLabel_Memori As clsLabel
        Dim clsLabel_XLabel As clsLabel
        Dim nHeightStr_XLabel As Integer

        'メモリ ラベル文字列の幅、高さを取得し、ラベルの場所を算出
        clsLabel_Memori = m_cLabels("MEMORI")
        m_nChartSplitHeight = New SizeF(Gr.MeasureString("0", clsLabel_Memori.cFont)).Height
        Dim nWidth_MemoriLabel_Memori As Integer = New SizeF(Gr.MeasureString("0000000000", clsLabel_Memori.cFont)).Width
        Dim nHeight_XLine_UpperY As Integer = New SizeF(Gr.MeasureString("0", clsLabel_Memori.cFont)).Height * 0.5F
        ' The label strip below the plots is 1.5 times the MEMORI text height, or the XLABEL
        ' height if that is larger.
        Dim nHeightStrLabel_Memori As Integer = New SizeF(Gr.MeasureString(clsLabel_Memori.sText, clsLabel_Memori.cFont)).Height * 1.5F

        '2016.06.17 Graph下部の見切れ対応---------
        clsLabel_XLabel = m_cLabels("XLABEL")
        nHeightStr_XLabel = CInt(New SizeF(Gr.MeasureString(clsLabel_XLabel.sText, clsLabel_XLabel.cFont)).Height) + 2 'm_cLabelに入れた[00]を使用しているので+2必要。

        If nHeightStr_XLabel > nHeightStrLabel_Memori Then
            nHeightStrLabel_Memori = nHeightStr_XLabel
        End If
        '---------------------

        'MinMaxラベルの幅を取得（MinMaxの赤い点の分も考慮しておく）
        Dim nWidth_MemoriLabel_Explanatory As Integer = New SizeF(Gr.MeasureString("0000000000000000000000", clsLabel_Memori.cFont)).Width

        'グラフ＋凡例ラベル部分を外枠と同じサイズに設定
        Dim nSetWidth_Graph As Integer = m_tGraphRect.Width - (nWidth_MemoriLabel_Memori + nWidth_MemoriLabel_Explanatory)

        'グラフと凡例ラベルの高さをチャート分倍して同じサイズに設定
        Dim nSetHeight_Graph As Integer = (m_tGraphRect.Height - (nHeight_XLine_UpperY + m_nChartSplitHeight * (m_nNChart - 1) + nHeightStrLabel_Memori)) \ m_nNChart


        'チャートの数分、描画する配列作成
        For i As Integer = 0 To m_nNChart - 1
            ' Each plot starts to the right of the scale strip and below the top margin. Each
            ' later band is shifted down by one band height plus one gap.
            m_cChartArray(i).tRect = New Rectangle(m_tGraphRect.Left + nWidth_MemoriLabel_Memori, m_tGraphRect.Top + nHeight_XLine_UpperY + (nSetHeight_Graph + m_nChartSplitHeight) * i, nSetWidth_Graph, nSetHeight_Graph)
        Next i

        'アノテーション
        For i As Integer = 0 To m_nNChart - 1
            If i = m_nNChart - 1 Then
                ' The last band's clip extends half a gap plus the label strip below its plot, so
                ' the bottom axis labels fall inside it. Every clip starts at the rect top without
                ' the half-line margin and spans the full rect width, including both label strips.
                m_cChartArray(i).tRectClip = New Rectangle(m_tGraphRect.Left, m_tGraphRect.Top + (nSetHeight_Graph + m_nChartSplitHeight) * i, m_tGraphRect.Width, (m_nChartSplitHeight \ 2) + nSetHeight_Graph + nHeightStrLabel_Memori)
            Else
                ' Clip areas of the other bands cover the band plus the gap that follows it.
                m_cChartArray(i).tRectClip = New Rectangle(m_tGraphRect.Left, m_tGraphRect.Top + (nSetHeight_Graph + m_nChartSplitHeight) * i, m_tGraphRect.Width, nSetHeight_Graph + m_nChartSplitHeight)
            End If
        Next i

        For i As Integer = 0 To m_nNChart - 1
            ' The legend sits 4 pixels to the right of the plot and is 8 pixels narrower than its
            ' strip. It has the same top and height as the plot.
            m_cChartArray(i).tRectExplanatory = New Rectangle(m_cChartArray(i).tRect.X + m_cChartArray(i).tRect.Width + 4, m_cChartArray(i).tRect.Y, nWidth_MemoriLabel_Explanatory - 8, m_cChartArray(i).tRect.Height)
        Next i

    End Sub
    ''' <summary>
    ''' Pushes the control-level state each chart needs to place and draw itself: its index, the
    ''' last index, the visible area, the picture box, the base bitmap, the data, the labels and the
    ''' graph type. Any old scroll bitmap is disposed and cleared.
    ''' </summary>
    Private Sub SetChart()
        Dim clsChart As clsChartTY

        For nIndex As Integer = 0 To m_nNChart - 1
            clsChart = m_cChartArray(nIndex)
            clsChart.nIndex = nIndex
            clsChart.nIndexLast = m_nNChart - 1
            clsChart.tRectVisible = pictGraph.ClientRectangle
            clsChart.pictGraph = pictGraph
            ' m_imgBase can still be Nothing before the first draw. DrawSub gives the bitmap to
            ' every chart when it creates one.
            clsChart.imgBase = m_imgBase

            clsChart.cDatas = m_cDatas
            clsChart.cLabels = m_cLabels

            If Not clsChart.imgScrollMoni Is Nothing Then
                clsChart.imgScrollMoni.Dispose()
                clsChart.imgScrollMoni = Nothing
            End If

            clsChart.nGraphType = m_nGraphType
        Next nIndex

    End Sub
    Public Property tBoxColor() As Color
        Get
            tBoxColor = m_tBoxColor
        End Get
        Set(ByVal tBoxColor As Color)
            Dim clsChart As clsChartTY

            m_tBoxColor = tBoxColor

            For Each clsChart In m_cChartArray
                clsChart.tBoxColor = m_tBoxColor
            Next
        End Set
    End Property
    Public Property tTickColor() As Color
        Get
            tTickColor = m_tTickColor
        End Get
        Set(ByVal tTickColor As Color)
            Dim clsChart As clsChartTY

            m_tTickColor = tTickColor

            For Each clsChart In m_cChartArray
                clsChart.tTickColor = m_tTickColor
            Next
        End Set
    End Property
    Public Property nGridDashStyle() As Drawing2D.DashStyle
        Get
            nGridDashStyle = m_nGridDashStyle
        End Get
        Set(ByVal nGridDashStyle As Drawing2D.DashStyle)
            Dim clsChart As clsChartTY

            m_nGridDashStyle = nGridDashStyle

            For Each clsChart In m_cChartArray
                clsChart.nGridDashStyle = m_nGridDashStyle
            Next
        End Set
    End Property
    Public Property tGridColor() As Color
        Get
            tGridColor = m_tGridColor
        End Get
        Set(ByVal tGridColor As Color)
            Dim clsChart As clsChartTY

            m_tGridColor = tGridColor

            For Each clsChart In m_cChartArray
                clsChart.tGridColor = m_tGridColor
            Next
        End Set
    End Property
    Public Property tPlotAreaBackColor() As Color
        Get
            tPlotAreaBackColor = m_tPlotAreaBackColor
        End Get
        Set(ByVal tPlotAreaBackColor As Color)
            Dim clsChart As clsChartTY

            m_tPlotAreaBackColor = tPlotAreaBackColor

            For Each clsChart In m_cChartArray
                clsChart.tPlotAreaBackColor = m_tPlotAreaBackColor
            Next
        End Set
    End Property
    Public Property tOutAreaBackColor() As Color
        Get
            tOutAreaBackColor = m_tOutAreaBackColor
        End Get
        Set(ByVal tOutAreaBackColor As Color)
            Dim clsChart As clsChartTY

            m_tOutAreaBackColor = tOutAreaBackColor
            ' The out-area color also becomes the control's own background. DrawSub and
            ' PrDrawChart clear to this color.
            Me.BackColor = tOutAreaBackColor

            For Each clsChart In m_cChartArray
                clsChart.tOutAreaBackColor = m_tOutAreaBackColor
            Next
        End Set
    End Property
    Public Property tColorTransparent() As Color
        Get
            tColorTransparent = m_tColorTransparent
        End Get
        Set(ByVal tColorTransparent As Color)
            Dim clsChart As clsChartTY

            m_tColorTransparent = tColorTransparent

            For Each clsChart In m_cChartArray
                clsChart.tColorTransparent = m_tColorTransparent
            Next
        End Set
    End Property
    Public WriteOnly Property sngMoniX() As Single()
        Set(ByVal sngMoniX() As Single)
            m_sngMoniX = sngMoniX
        End Set
    End Property
    Public WriteOnly Property sngMoniY() As Single()
        Set(ByVal sngMoniY() As Single)
            m_sngMoniY = sngMoniY
        End Set
    End Property
    Public Property sngHoleData() As Single
        Get
            sngHoleData = m_sngHoleData
        End Get
        Set(ByVal sngHoleData As Single)
            Dim clsChart As clsChartTY

            m_sngHoleData = sngHoleData

            For Each clsChart In m_cChartArray
                clsChart.sngHoleData = m_sngHoleData
            Next
        End Set
    End Property
    Public Property nStartPoint() As Integer
        Get
            nStartPoint = m_nStartPoint
        End Get
        Set(ByVal nStartPoint As Integer)
            Dim clsChart As clsChartTY

            m_nStartPoint = nStartPoint

            For Each clsChart In m_cChartArray
                clsChart.nStartPoint = m_nStartPoint
            Next
        End Set
    End Property
    Public Property nEndPoint() As Integer
        Get
            nEndPoint = m_nEndPoint
        End Get
        Set(ByVal nEndPoint As Integer)
            Dim clsChart As clsChartTY

            m_nEndPoint = nEndPoint
            For Each clsChart In m_cChartArray
                clsChart.nEndPoint = m_nEndPoint
            Next
        End Set
    End Property
    Public Property cLabels() As clsLabelCollection
        Get
            cLabels = m_cLabels
        End Get
        Set(ByVal cLabels As clsLabelCollection)
            Dim clsChart As clsChartTY

            m_cLabels = cLabels

            For Each clsChart In m_cChartArray
                clsChart.cLabels = m_cLabels
            Next
        End Set
    End Property
    Public WriteOnly Property blnDataClearAtResize() As Boolean
        Set(ByVal blnDataClearAtResize As Boolean)
            m_blnDataClearAtResize = blnDataClearAtResize
        End Set
    End Property
    '03.22.2006　Add
    Public WriteOnly Property tAlarmColor() As Color
        Set(ByVal tAlarmColor As Color)
            Dim clsChart As clsChartTY

            For Each clsChart In m_cChartArray
                clsChart.tAlarmColor = tAlarmColor
            Next
        End Set
    End Property
    Public WriteOnly Property tStopColor() As Color
        Set(ByVal tStopColor As Color)
            Dim clsChart As clsChartTY

            For Each clsChart In m_cChartArray
                clsChart.tStopColor = tStopColor
            Next
        End Set
    End Property
    '特殊（すべてのアラーム値を同じとする場合）
    Public WriteOnly Property sngSingleUpper() As Single
        Set(ByVal sngSingleUpper As Single)
            Dim clsChart As clsChartTY

            For Each clsChart In m_cChartArray
                clsChart.sngAlarmUpper = sngSingleUpper
            Next
        End Set
    End Property
    '03.22.2006　Update
    '標準（上下限値・チャート毎で変える場合）
    Public WriteOnly Property sngAlarmUpperArray() As Single()
        Set(ByVal sngAlarmUpperArray() As Single)
            For i As Integer = 0 To m_cChartArray.Length - 1
                ' Element i + 1 goes to chart i, so element 0 is ignored and the array needs at
                ' least nNChart + 1 elements. With two charts, elements 1 and 2 are used.
                m_cChartArray(i).sngAlarmUpper = sngAlarmUpperArray(i + 1)
            Next
        End Set
    End Property
    '04.12.2006 Add
    Public WriteOnly Property sngAlarmLowerArray() As Single()
        Set(ByVal sngAlarmLowerArray() As Single)
            For i As Integer = 0 To m_cChartArray.Length - 1
                ' Uses the same shifted mapping as sngAlarmUpperArray: element i + 1 sets chart
                ' i's lower alarm limit.
                m_cChartArray(i).sngAlarmLower = sngAlarmLowerArray(i + 1)
            Next
        End Set
    End Property
    '03.24.2006　Add
    Public WriteOnly Property sngStopUpperArray() As Single()
        Set(ByVal sngStopUpperArray() As Single)
            For i As Integer = 0 To m_cChartArray.Length - 1
                ' Element i + 1 sets chart i's upper stop limit, with element 0 ignored.
                m_cChartArray(i).sngStopUpper = sngStopUpperArray(i + 1)
            Next
        End Set
    End Property
    '04.12.2006 Add
    Public WriteOnly Property sngStopLowerArray() As Single()
        Set(ByVal sngStopLowerArray() As Single)
            For i As Integer = 0 To m_cChartArray.Length - 1
                ' Element i + 1 sets chart i's lower stop limit, with element 0 ignored.
                m_cChartArray(i).sngStopLower = sngStopLowerArray(i + 1)
            Next
        End Set
    End Property

    Private Sub uctlMyGraph_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub uctlMyGraph_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        'クライアント全体をグラフエリアとする
        With pictGraph
            ' Keeps the picture box filling the whole control. This raises pictGraph.Resize, and
            ' so triggers the rebuild in pictGraph_ResizeSub.
            .Location = New Point(0, 0)
            .Size = New Size(ClientRectangle.Width, ClientRectangle.Height)
        End With

    End Sub
    Public Sub SetGraphType_Graph()
        ' The graph type is stored so that SetChart reapplies it to charts rebuilt by nNChart.
        ' SetGraphType_Moni stores 0 in the same way.
        m_nGraphType = 1
        SetGraphType_Any(m_nGraphType)
    End Sub
    Public Sub SetGraphType_Moni()
        m_nGraphType = 0
        SetGraphType_Any(m_nGraphType)
    End Sub
    Private Sub SetGraphType_Any(ByVal nGraphType As Integer)
        Dim clsChart As clsChartTY
        For Each clsChart In m_cChartArray
            clsChart.nGraphType = nGraphType
        Next
    End Sub

    Private Sub pictGraph_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictGraph.DoubleClick
        RaiseEvent evtDoubleClick(sender, e)
    End Sub
    Private Sub pictGraph_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pictGraph.MouseDown
        RaiseEvent evtMouseDown(sender, e)
    End Sub
    Private Sub pictGraph_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pictGraph.Paint
        ' Recomputes the layout for the current size and draws with type 7. DrawSub then only
        ' copies the base bitmap, unless the size has changed and it switches to type 5 so the
        ' charts redraw. Nothing happens before Setting or while a line-drawing call is using the
        ' bitmap.
        If Me.DesignMode = False Then
            If blnSetting Then
                If Not m_blnDrawLine Then
                    m_blnPaint = True
                    SetGraphRect(pictGraph.ClientRectangle)
                    SetChartRect(e.Graphics)
                    nDrawType = 7
                    Draw(e.Graphics)
                    m_blnPaint = False
                    m_blnResize_Waiting = False
                End If
            End If
        End If
    End Sub
    Private Sub pictGraph_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pictGraph.Resize
        If Me.DesignMode = False Then
            If blnSetting Then
                ' While line drawing is in progress, the rebuild is postponed through
                ' m_blnResize_Waiting rather than touching the bitmap.
                If Not m_blnDrawLine Then
                    pictGraph_ResizeSub()
                Else
                    m_blnResize_Waiting = True
                End If

            End If
        End If
    End Sub
    ''' <summary>
    ''' m_blnPaint is cleared by the Paint handler, and again after Update in case no paint was
    ''' delivered.
    ''' </summary>
    Private Sub pictGraph_ResizeSub()
        ' Setting m_blnPaint first makes any SetLineData-style call, entered through DoEvents,
        ' wait until this rebuild ends.
        m_blnPaint = True
        ResetScrollMoni()
        If m_blnDataClearAtResize Then
            ' When m_blnDataClearAtResize is set, every resize empties the data collection, so
            ' m_cDatas must have been assigned.
            m_cDatas.SetNumOfData(0, False)
        End If
        ' Invalidate followed by Update makes the Paint handler run now rather than later.
        pictGraph.Invalidate()
        pictGraph.Update()
        m_blnPaint = False
    End Sub


    ''' <summary>
    ''' Enables painting and performs the first full draw with type 8, which clears the base bitmap
    ''' and has every chart draw. Call it after the chart count and labels are set, because the
    ''' layout reads the labels.
    ''' </summary>
    Public Sub Setting()
        blnSetting = True
        SetGraphRect(pictGraph.ClientRectangle)
        SetChartRect()
        nDrawType = 8
        Using Gr As Graphics = pictGraph.CreateGraphics()
            Draw(Gr)
        End Using
    End Sub
    ''' <summary>
    ''' Charts draw into the shared base bitmap; this copy is what makes an update visible.
    ''' </summary>
    Private Sub ShowBase()
        Using Gr As Graphics = pictGraph.CreateGraphics
            Gr.DrawImage(m_imgBase, 0, 0)
        End Using
    End Sub
    Public Event evtSetMoniDataEnd(ByVal sender As Object)
    ''' <summary>
    ''' Waits, pumping messages, until no paint or resize rebuild is running. It then marks drawing
    ''' as active so Paint and Resize leave the base bitmap alone, lets each chart draw its monitor
    ''' data, shows the result and raises the end event.
    ''' </summary>
    Public Sub SetMoniData()
        Do
            ' DoEvents lets a pending paint or resize finish. It also processes any other queued
            ' messages before drawing starts.
            System.Windows.Forms.Application.DoEvents()
        Loop While m_blnPaint

        m_blnDrawLine = True

        Dim cChart As clsChartTY

        For Each cChart In m_cChartArray
            cChart.SetMoniData()
        Next


        ShowBase()

        m_blnDrawLine = False
        RaiseEvent evtSetMoniDataEnd(Me)

    End Sub
    Public Event evtSetLineDataEnd(ByVal sender As Object)
    ''' <summary>
    ''' Follows the same wait, draw, show and notify sequence as SetMoniData, using each chart's
    ''' SetLineData.
    ''' </summary>
    Public Sub SetLineData()
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While m_blnPaint

        m_blnDrawLine = True

        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            cChart.SetLineData()
        Next

        ShowBase()

        m_blnDrawLine = False

        RaiseEvent evtSetLineDataEnd(Me)


    End Sub

    Public Event evtSetLineDataMassEnd(ByVal sender As Object)
    ''' <summary>
    ''' Follows the same sequence as SetMoniData, using each chart's SetLineDataMass.
    ''' </summary>
    Public Sub SetLineDataMass()
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While m_blnPaint

        m_blnDrawLine = True

        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            cChart.SetLineDataMass()
        Next

        ShowBase()

        m_blnDrawLine = False

        RaiseEvent evtSetLineDataMassEnd(Me)

    End Sub


    ''03.27.2006――追加
    Public Event evtSetLineDataALL_NLineEnd(ByVal sender As Object)
    ''' <summary>
    ''' Redraws only line iLine of chart iChart, but ShowBase still copies the whole base bitmap.
    ''' </summary>
    Public Sub SetLineDataALL_NLine(ByVal iChart As Integer, ByVal iLine As Integer)
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While m_blnPaint

        m_blnDrawLine = True

        m_cChartArray(iChart).SetLineDataAll_NLine(iLine)

        ShowBase()

        m_blnDrawLine = False

        RaiseEvent evtSetLineDataALL_NLineEnd(Me)

    End Sub
    Public Event evtSetLineDataAll_NChartEnd(ByVal sender As Object)
    ''' <summary>
    ''' Redraws every line of chart iChart only, then shows the whole base bitmap.
    ''' </summary>
    Public Sub SetLineDataAll_NChart(ByVal iChart As Integer)
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While m_blnPaint

        m_blnDrawLine = True

        m_cChartArray(iChart).SetLineDataAll()

        ShowBase()

        m_blnDrawLine = False

        RaiseEvent evtSetLineDataAll_NChartEnd(Me)

    End Sub

    Public Event evtSetLineDataAllEnd(ByVal sender As Object)
    ''' <summary>
    ''' Follows the same sequence as SetMoniData, with every chart redrawing all of its lines.
    ''' </summary>
    Public Sub SetLineDataAll()
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While m_blnPaint

        m_blnDrawLine = True

        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            cChart.SetLineDataAll()
        Next

        ShowBase()

        m_blnDrawLine = False

        RaiseEvent evtSetLineDataAllEnd(Me)

    End Sub


    Public Event evtSetLineDataScrollMoniEnd(ByVal sender As Object)

    ''' <summary>
    ''' Returns the sum of the charts' check results. For example, three charts returning 0, 1 and 0
    ''' give 1.
    ''' </summary>
    Public Function SetLineDataScrollMoni_CheckScale() As Integer
        Dim nRet As Integer = 0
        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            nRet += cChart.SetLineDataScrollMoni_CheckScale()
        Next

        Return nRet
    End Function
    ''' <summary>
    ''' Each chart scrolls with argument 12. SetLineDataScrollMoniTop passes 10 and
    ''' SetLineDataScrollMoniToRepeat passes 11.
    ''' </summary>
    Public Sub SetLineDataScrollMoniRepeat()
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While m_blnPaint

        m_blnDrawLine = True

        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            cChart.SetLineDataScrollMoni(12)
        Next

        ShowBase()

        m_blnDrawLine = False
        ' A resize that was deferred during drawing is replayed now. When called from another
        ' thread, it runs on the control's thread through Invoke.
        If m_blnResize_Waiting Then
            If Me.InvokeRequired Then
                Me.Invoke(New pictGraph_UpdateDelegate(AddressOf Me.pictGraph_ResizeSub))
            Else
                pictGraph_ResizeSub()
            End If
        End If
        RaiseEvent evtSetLineDataScrollMoniEnd(Me)
    End Sub
    Public Sub SetLineDataScrollMoniTop()
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While m_blnPaint

        m_blnDrawLine = True

        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            cChart.SetLineDataScrollMoni(10)
        Next

        ShowBase()

        m_blnDrawLine = False
        ' Replays a deferred resize exactly as SetLineDataScrollMoniRepeat does.
        If m_blnResize_Waiting Then
            If Me.InvokeRequired Then
                Me.Invoke(New pictGraph_UpdateDelegate(AddressOf Me.pictGraph_ResizeSub))
            Else
                pictGraph_ResizeSub()
            End If
        End If
        RaiseEvent evtSetLineDataScrollMoniEnd(Me)
    End Sub
    Public Sub SetLineDataScrollMoniToRepeat()
        Do
            System.Windows.Forms.Application.DoEvents()
        Loop While m_blnPaint

        m_blnDrawLine = True

        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            cChart.SetLineDataScrollMoni(11)
        Next

        ShowBase()

        m_blnDrawLine = False
        ' Replays a deferred resize exactly as SetLineDataScrollMoniRepeat does.
        If m_blnResize_Waiting Then
            If Me.InvokeRequired Then
                Me.Invoke(New pictGraph_UpdateDelegate(AddressOf Me.pictGraph_ResizeSub))
            Else
                pictGraph_ResizeSub()
            End If
        End If
        RaiseEvent evtSetLineDataScrollMoniEnd(Me)

    End Sub


    ''--追加 04/19/2006
    Dim nDrawType As Integer

    ''' <summary>
    ''' Runs DrawSub on the control's thread, marshaling the call with Invoke when it comes from
    ''' another thread.
    ''' </summary>
    Private Sub Draw(ByVal Gr As Graphics)
        If Me.InvokeRequired Then
            Me.Invoke(New DrawDelegate(AddressOf Me.DrawSub), New Object() {Gr})
        Else
            DrawSub(Gr)
        End If

    End Sub
    Private Delegate Sub DrawDelegate(ByVal Gr As Graphics)
    ''' <summary>
    ''' Makes sure the base bitmap matches the picture box. It creates the bitmap with draw type 8,
    ''' or recreates it with type 5 when the size differs, and gives the new bitmap to every chart
    ''' and its line buffer. Unless the type is 7, it clears the bitmap for types 5, 6, 8, 10, 11
    ''' and 12 and has each chart draw with that type. The bitmap is then copied to Gr.
    ''' </summary>
    Private Sub DrawSub(ByVal Gr As Graphics)
        If blnSetting Then

            If m_imgBase Is Nothing Then
                nDrawType = 8
                ' A nonzero area converts to True. A zero width or height falls back to a 1x1
                ' bitmap.
                If pictGraph.ClientRectangle.Width * pictGraph.ClientRectangle.Height Then
                    m_imgBase = New Bitmap(pictGraph.ClientRectangle.Width, pictGraph.ClientRectangle.Height)
                Else
                    m_imgBase = New Bitmap(1, 1)
                End If

                For Each cChart As clsChartTY In m_cChartArray
                    cChart.imgBase = m_imgBase
                    cChart.cLines.ImageCutBufSetSourceImage(m_imgBase)
                Next cChart
            Else
                If (m_imgBase.Width <> pictGraph.ClientRectangle.Width) OrElse (m_imgBase.Height <> pictGraph.ClientRectangle.Height) Then
                    nDrawType = 5
                    ' The old bitmap is disposed before the charts are handed its replacement
                    ' below.
                    m_imgBase.Dispose()
                    m_imgBase = Nothing
                    If pictGraph.ClientRectangle.Width * pictGraph.ClientRectangle.Height Then
                        m_imgBase = New Bitmap(pictGraph.ClientRectangle.Width, pictGraph.ClientRectangle.Height)
                    Else
                        m_imgBase = New Bitmap(1, 1)
                    End If

                    For Each cChart As clsChartTY In m_cChartArray
                        cChart.imgBase = m_imgBase
                        cChart.cLines.ImageCutBufSetSourceImage(m_imgBase)
                    Next cChart
                End If

            End If

            If nDrawType <> 7 Then
                Dim g As Graphics
                ' This temporary Graphics is used only for clearing and is disposed before the
                ' charts draw.
                g = Graphics.FromImage(m_imgBase)
                If nDrawType = 5 OrElse nDrawType = 10 OrElse nDrawType = 11 OrElse nDrawType = 12 OrElse nDrawType = 6 OrElse nDrawType = 8 Then
                    g.Clear(m_tOutAreaBackColor)
                End If
                g.Dispose()
                g = Nothing


                For Each cChart As clsChartTY In m_cChartArray
                    cChart.Draw(nDrawType)
                Next cChart
            End If
            Gr.DrawImage(m_imgBase, 0, 0)
        End If
    End Sub
    ''' <summary>
    ''' Printing runs in three steps: PrSetRect lays the charts out in the target area, PrDrawChart
    ''' draws them, and PrResetRect restores the on-screen layout.
    ''' </summary>
    Public Sub PrSetRect(ByVal Gr As Graphics, ByVal VisibleClip As Rectangle)
        SetGraphRect(VisibleClip)
        SetChartRect(Gr)
    End Sub
    Public Sub PrDrawChart(ByVal Gr As Graphics, ByVal VisibleClip As Rectangle)
        ' Drawing is clipped to the target area, which is filled with the out-area color. Each
        ' chart's visible area is switched to the target before PrDraw runs.
        Gr.SetClip(VisibleClip)
        Gr.Clear(m_tOutAreaBackColor)

        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            cChart.tRectVisible = VisibleClip
            cChart.PrDraw(Gr)
        Next

    End Sub
    ''' <summary>
    ''' Restores the layout and each chart's visible area to the picture box after printing.
    ''' </summary>
    Public Sub PrResetRect()
        SetGraphRect(pictGraph.ClientRectangle)
        SetChartRect()

        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            cChart.tRectVisible = pictGraph.ClientRectangle
        Next
    End Sub
    Public Sub SetExplanatory()
        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            cChart.SetExplanatory()
        Next
    End Sub

    ''' <summary>
    ''' Cursor state is read from chart 0 only. End_SetCursorOn keeps the other charts at the same
    ''' range.
    ''' </summary>
    Public ReadOnly Property nCursorOnOff() As Integer
        Get
            Return m_cChartArray(0).nCursorOnOff
        End Get
    End Property
    Public ReadOnly Property sngCursorBegin() As Single
        Get
            Return m_cChartArray(0).sngCursorBegin
        End Get
    End Property
    Public ReadOnly Property sngCursorEnd() As Single
        Get
            Return m_cChartArray(0).sngCursorEnd
        End Get
    End Property
    Public ReadOnly Property nIndex_CursorBegin() As Integer
        Get
            Return m_cChartArray(0).nIndex_CursorBegin
        End Get
    End Property
    Public ReadOnly Property nIndex_CursorEnd() As Integer
        Get
            Return m_cChartArray(0).nIndex_CursorEnd
        End Get
    End Property

    Public Sub SetCursorOn(ByVal sngCursorBegin As Single, ByVal sngCursorEnd As Single)
        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            cChart.SetCursorOn(sngCursorBegin, sngCursorEnd)
        Next cChart

    End Sub
    Public Sub SetCursorOn()
        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            ' Turns the cursor on at range 0 to 0 for every chart.
            cChart.SetCursorOn(0, 0)
        Next cChart

    End Sub
    Public Sub SetCursorOff()
        Dim cChart As clsChartTY
        For Each cChart In m_cChartArray
            cChart.SetCursorOff()
        Next cChart
    End Sub
    ''' <summary>
    ''' Handles evtSetCursorOn from charts built by nNChart. When chart 0 raised the event, chart 0
    ''' recomputes its cursor indexes so that nIndex_CursorBegin and nIndex_CursorEnd read current
    ''' values.
    ''' </summary>
    Private Sub End_SetCursorOn(ByVal sender As Object, ByVal sngCursorBegin As Single, ByVal sngCursorEnd As Single)

        Dim cChartSender As clsChartTY
        cChartSender = sender

        If cChartSender.nIndex = 0 Then
            cChartSender.GetIndex_CursorBegin()
            cChartSender.GetIndex_CursorEnd()
        End If

        For Each cChart As clsChartTY In m_cChartArray
            '変更があった場合のみカーソル設定実行
            If cChart.sngCursorBegin <> sngCursorBegin OrElse _
                cChart.sngCursorEnd <> sngCursorEnd Then
                ' Only charts whose range differs from the reported one are updated, so charts
                ' already at that range are left alone.
                cChart.SetCursorOn(sngCursorBegin, sngCursorEnd)
            End If
        Next cChart

    End Sub

    ''' <summary>
    ''' Disposes each chart's scroll bitmap and clears its reference. The resize path calls this
    ''' before repainting.
    ''' </summary>
    Public Sub ResetScrollMoni()
        For nIndex As Integer = 0 To m_nNChart - 1
            If Not m_cChartArray(nIndex).imgScrollMoni Is Nothing Then
                m_cChartArray(nIndex).imgScrollMoni.Dispose()
                m_cChartArray(nIndex).imgScrollMoni = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Lets the scroll methods run pictGraph_ResizeSub through Invoke.
    ''' </summary>
    Private Delegate Sub pictGraph_UpdateDelegate()
End Class
