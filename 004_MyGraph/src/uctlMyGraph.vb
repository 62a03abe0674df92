' Plots X–Y lines from channel data onto an off-screen bitmap, which is then copied to the picture
' box pictGraph, with grid lines, tick labels and text labels around a plot rectangle derived from
' the visible area. Callers set axes, grids, labels and nNumOfLine, call Setting once, and then
' feed data through SetLineData (newest sample), SetLineDataMath (appended block), SetLineDataAll
' (full redraw) or SetMoniData (monitor marks); each of these chooses an eDrawType and calls Draw,
' and DrawSub dispatches on that mode. Physical values become pixels through the current clsScale
' and m_tPlotRect, and the hole value or a failed conversion becomes -1, which the line routines
' treat as a gap. Per-line previous and current pixel arrays let the incremental modes draw only
' the new segment, while m_blnDrawLine and m_blnPaint keep painting and line drawing from
' overlapping. The print helpers redraw the same content onto a caller's Graphics after switching
' to another visible rectangle.
Option Explicit On
Imports MyData

Public Class uctlMyGraph

#Region "描画用変数"
    ''' <summary>
    ''' Every draw mode paints this bitmap, and DrawSub creates it on the first draw and replaces it
    ''' when the client size changes; the lines' image cut buffers are repointed to it each time it
    ''' is replaced.
    ''' </summary>
    Private m_imgBase As Bitmap  '描画用ビットマップ
    ''' <summary>
    ''' Length in pixels of the tick marks that DrawGraphBase draws inward from each edge of the
    ''' plot box.
    ''' </summary>
    Private m_nTick As Integer = 2
    Private m_cAutoScale As clsAutoScale = New clsAutoScale  '自動設定用
    ''' <summary>
    ''' While this is True, the Paint and Resize handlers of the picture box return at once, so a
    ''' repaint cannot run in the middle of a SetLineData call.
    ''' </summary>
    Private m_blnDrawLine As Boolean = False    'DrawLine中:True
    ''' <summary>
    ''' SetLineData, SetLineDataMath and SetLineDataAll wait in a loop until this returns to False
    ''' before they set m_blnDrawLine.
    ''' </summary>
    Private m_blnPaint As Boolean = False       'Paint中:True
#End Region

#Region "参照線の描画用変数"
    ''' <summary>
    ''' Reference data read only by the reference-line routines during full redraws and printing; it
    ''' must be set before a full redraw whenever reference lines exist.
    ''' </summary>
    Private m_cRefDatas As clsItemCollection            'CSVデータ
    Private m_cRefChs As clsChCollection = New clsChCollection
    Private m_cRefLines As clsLineCollection = New clsLineCollection
    ''' <summary>
    ''' Count of reference lines; its setter sizes the reference pixel arrays and rebuilds
    ''' m_cRefLines and m_cRefChs.
    ''' </summary>
    Private m_nRefNumOfLine As Integer = 0
    ''' <summary>
    ''' Upper array index, equal to the count minus one; -1 makes every loop over 0 To
    ''' m_mRefNumOfLine run zero times.
    ''' </summary>
    Private m_mRefNumOfLine As Integer = -1
#End Region

#Region "プロットエリア関連変数"
    '描画領域
    Private m_blnPlotRect_LockLTRB As Boolean = False
    Private m_cDatas As clsItemCollection            'CSVデータ
    Private m_tRectVisible As Rectangle         '描画エリアの広さ
    ''' <summary>
    ''' Read in two ways by SetPlotRect: as percentages of the visible area when the lock flag is
    ''' False, and as pixel offsets when it is True.
    ''' </summary>
    Private m_tPlotRectParam As RectangleF      'プロットエリアのX,Y,横幅(エリア%)、高さ(エリア%)
    ''' <summary>
    ''' Held relative to m_tRectVisible; every pixel conversion and every plot-box drawing adds
    ''' m_tRectVisible.X and .Y to it.
    ''' </summary>
    Private m_tPlotRect As Rectangle            'プロットエリアの左上座標X,Y、横幅、高さ
    Private m_cXScale As clsScale               'X軸スケール
    Private m_cXAxis As clsAxisScale = New clsAxisScale   'X軸
    Private m_cYScale As clsScale               'Y軸スケール
    Private m_cYAxis As clsAxisScale = New clsAxisScale   'Y軸
    Private m_tPlotAreaBackColor As Color = Color.White         'プロットエリア背景色
    ''' <summary>
    ''' Takes the control's BackColor at construction; the tOutAreaBackColor setter keeps the two in
    ''' step afterwards.
    ''' </summary>
    Private m_tOutAreaBackColor As Color = Me.BackColor         '描画エリア背景色
    Private m_cLines As clsLineCollection = New clsLineCollection
    Private m_cChs As clsChCollection = New clsChCollection
    Private m_cExplanatoryNotes As clsExplanatoryNoteCollection = Nothing
    ''' <summary>
    ''' The per-line arrays are sized only by the nNumOfLine setter, so that setter must run before
    ''' any drawing that indexes them, even though the field starts at 1.
    ''' </summary>
    Private m_nNumOfLine As Integer = 1    '描画するラインの本数
    ''' <summary>
    ''' Upper per-line index, equal to m_nNumOfLine minus one, used as the bound of every per-line
    ''' loop.
    ''' </summary>
    Private m_mNumOfLine As Integer = 0    '描画するラインの本数
    ''' <summary>
    ''' Physical X and Y of the last processed sample of each line, written by the ToLastXY
    ''' overloads.
    ''' </summary>
    Private sngLastX() As Single
    Private sngLastY() As Single
    Private m_tColorTransparent As Color = Color.White
    Private m_cGrids As clsGridCollection = New clsGridCollection
    Private m_cLabels As clsLabelWithPosCollection = New clsLabelWithPosCollection
#End Region

#Region "モニター用変数"
    Private m_sngMoniX() As Single           'モニター中データ
    Private m_sngMoniY() As Single           'モニター中データ
    Private nLastMoniGX() As Integer             'ひとつ前のGxy
    Private nLastMoniGY() As Integer             'ひとつ前のGxy
    Private nCurrMoniGX() As Integer             '現在のGxy
    Private nCurrMoniGY() As Integer             '現在のGxy
    ''' <summary>
    ''' Sentinel for "no data": the pixel conversions map an exactly equal value to -1, and GetMax
    ''' and GetMin skip it.
    ''' </summary>
    Private m_sngHoleData As Single = 1.0E+34
#End Region

#Region "ライン描画用変数"
    ''' <summary>
    ''' Range of sample indices that DrawLineAll and the printer routine draw for each data line.
    ''' </summary>
    Private m_nStartPoint As Integer = 0
    ''' <summary>
    ''' Starts at -1 so that the first SetLineData call, which adds one, makes it 0, the index of
    ''' the first sample.
    ''' </summary>
    Private m_nEndPoint As Integer = -1
    Private nLastGX_Ref() As Integer             'ひとつ前のGxy
    Private nLastGY_Ref() As Integer             'ひとつ前のGxy
    Private nCurrGX_Ref() As Integer             '現在のGxy
    Private nCurrGY_Ref() As Integer             '現在のGxy
    ''' <summary>
    ''' The running extents start at the opposite extremes, so the first real value replaces them;
    ''' CheckScale reads extents still at these values as "no data".
    ''' </summary>
    Private sngXmax As Single = Single.MinValue '描画中軸範囲
    Private sngXmin As Single = Single.MaxValue '描画中軸範囲
    Private sngYmax As Single = Single.MinValue '描画中軸範囲
    Private sngYmin As Single = Single.MaxValue '描画中軸範囲
    Private nLastGX() As Integer             'ひとつ前のGxy
    Private nLastGY() As Integer             'ひとつ前のGxy
    Private nCurrGX() As Integer             '現在のGxy
    Private nCurrGY() As Integer             '現在のGxy
#End Region

#Region "イベント定義"
    Public Event evtMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    Public Event evtSetMoniDataEnd(ByVal sender As Object)
    Public Event evtSetLineDataEnd(ByVal sender As Object)
    Public Event evtSetLineDataMathEnd(ByVal sender As Object)
    Public Event evtSetLineDataAllEnd(ByVal sender As Object)
#End Region

#Region "変数"
    ''' <summary>
    ''' First sample index that DrawLineMath draws; SetLineDataMath sets it to the previous end
    ''' point before moving m_nEndPoint to the last sample.
    ''' </summary>
    Private nPreEndPoint As Integer
    ''' <summary>
    ''' Selects what DrawSub paints onto the bitmap; each public entry point sets it just before
    ''' calling Draw, and DrawSub can override it.
    ''' </summary>
    Private nDrawType As clsConst.eDrawType
    ''' <summary>
    ''' Setting makes this True; until then the Paint and Resize handlers and DrawSub do nothing.
    ''' </summary>
    Private blnSetting As Boolean = False
#End Region

#Region "プロパティ"
    'リング用プロパティ
    Public WriteOnly Property cRefDatas() As clsItemCollection
        Set(ByVal value As clsItemCollection)
            m_cRefDatas = value

        End Set
    End Property
    Public Property cRefChs() As clsChCollection
        Get
            Return m_cRefChs
        End Get
        Set(value As clsChCollection)
            m_cRefChs = value
        End Set
    End Property
    Public Property cRefLines() As clsLineCollection
        Get
            Return m_cRefLines
        End Get
        Set(value As clsLineCollection)
            m_cRefLines = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this count discards any existing reference lines and channels and builds new ones,
    ''' so styles and channel mappings must be applied after it is set.
    ''' </summary>
    Public Property nRefNumOfLine() As Integer
        Get
            Return m_nRefNumOfLine
        End Get
        Set(ByVal value As Integer)
            m_nRefNumOfLine = value
            m_mRefNumOfLine = m_nRefNumOfLine - 1
            ' A count of 3 gives an upper index of 2 and arrays of three elements; a count of 0
            ' gives ReDim to -1, an empty array.
            ReDim nLastGX_Ref(m_mRefNumOfLine)
            ReDim nLastGY_Ref(m_mRefNumOfLine)
            ReDim nCurrGX_Ref(m_mRefNumOfLine)
            ReDim nCurrGY_Ref(m_mRefNumOfLine)
            'ライン座標の初期化
            CurrentGxyClear_Ref()
            ' Clearing both current and previous points to -1 marks them invalid, so the first
            ' drawn reference point starts a new segment rather than joining an old position.
            LastGxyClear_Ref()
            'ラインコレクションの初期化
            Dim cLine As clsLine
            m_cRefLines.Clear()
            For i As Integer = 0 To m_mRefNumOfLine
                cLine = New clsLine
                cLine.tColorTransparent = m_tColorTransparent
                ' m_imgBase may still be Nothing before the first draw; DrawSub repoints these
                ' buffers with ImageCutBufSetSourceImage whenever it creates the bitmap.
                cLine.cMoniMarkImageCutBuf.SourceImage = m_imgBase
                cLine.cLineEndMarkImageCutBuf.SourceImage = m_imgBase
                m_cRefLines.Add(i, cLine)
                cLine = Nothing
            Next i
            'Chコレクションの初期化
            Dim cCh As clsCh
            m_cRefChs.Clear()
            For i As Integer = 0 To m_mRefNumOfLine
                cCh = New clsCh
                ' Default mapping uses channel i for both X and Y of line i; callers change nXCh
                ' and nYCh through cRefChs after the count is set.
                cCh.nIndex = i
                cCh.nXCh = i
                cCh.nYCh = i
                m_cRefChs.Add(i, cCh)
                cCh = Nothing
            Next i

        End Set
    End Property
    '描画エリア
    Public Property blnPlotRect_LockLTRB() As Boolean
        Get
            Return m_blnPlotRect_LockLTRB
        End Get
        Set(ByVal value As Boolean)
            ' The new value takes effect at the next SetPlotRect call, which happens on Paint,
            ' Setting, the tPlotRectParam setter and PrSetRect or PrResetRect; DrawLabel reads it
            ' on every draw.
            m_blnPlotRect_LockLTRB = value
        End Set
    End Property
    ''' <summary>
    ''' Main data for all data lines; SetLineData, Set_Xmax_Xmin_Ymax_Ymin and the line routines
    ''' read it through the channel numbers in m_cChs.
    ''' </summary>
    Public WriteOnly Property cDatas() As clsItemCollection
        Set(ByVal value As clsItemCollection)
            m_cDatas = value

        End Set
    End Property
    Public WriteOnly Property tRectVisible() As Rectangle
        Set(ByVal value As Rectangle)
            m_tRectVisible = value

        End Set
    End Property

    ''' <summary>
    ''' The plot rectangle is recomputed at once from the current m_tRectVisible, which may still be
    ''' empty before Setting; Setting and each Paint recompute it again.
    ''' </summary>
    Public WriteOnly Property tPlotRectParam() As RectangleF
        Set(ByVal value As RectangleF)
            m_tPlotRectParam = value
            SetPlotRect()

        End Set
    End Property
    ''' <summary>
    ''' Unlocked example: a visible area of 400x300 with parameters (10, 5, 80, 85) gives X=40,
    ''' Y=15, Width=320, Height=255, each result rounded to Integer.
    ''' </summary>
    Private Sub SetPlotRect()
        If m_blnPlotRect_LockLTRB = False Then
            With m_tPlotRect
                .X = m_tRectVisible.Width * m_tPlotRectParam.X / 100
                .Y = m_tRectVisible.Height * m_tPlotRectParam.Y / 100
                .Width = m_tRectVisible.Width * m_tPlotRectParam.Width / 100
                .Height = m_tRectVisible.Height * m_tPlotRectParam.Height / 100
            End With
        Else
            ' Locked example: parameters X=50, Y=20, Width=10, Height=30 in a 400x300 area give
            ' Right=60 and Bottom=50, so Width=400-(50+60)=290 and Height=300-(20+50)=230.
            With m_tPlotRect
                .X = m_tPlotRectParam.X
                .Y = m_tPlotRectParam.Y
                .Width = m_tRectVisible.Width - (m_tPlotRectParam.X + m_tPlotRectParam.Right)
                .Height = m_tRectVisible.Height - (m_tPlotRectParam.Y + m_tPlotRectParam.Bottom)
            End With
        End If

    End Sub
    ''' <summary>
    ''' Treats the four values as pixel margins whatever the lock flag says: a 500x400 area with
    ''' margins 60, 20, 10, 40 gives a plot box at (60, 20) of size 430x340.
    ''' </summary>
    Private Sub SetPlotRect(ByVal Gr As Graphics, ByVal nLeft As Integer, ByVal nTop As Integer, ByVal nRight As Integer, ByVal nBottom As Integer)
        With m_tPlotRect
            .X = nLeft
            .Y = nTop
            .Width = m_tRectVisible.Width - (nLeft + nRight)
            .Height = m_tRectVisible.Height - (nTop + nBottom)
        End With

    End Sub
    Public Property cXAxis() As clsAxisScale
        Get
            Return m_cXAxis
        End Get
        Set(ByVal value As clsAxisScale)
            m_cXAxis = value
            ' The pixel conversions and grid drawing read m_cXScale, so assigning an axis is what
            ' gives them a scale; CheckScale later copies new limits into this same object, and
            ' PrDraw re-reads it from the axis.
            m_cXScale = m_cXAxis.cScale
        End Set
    End Property

    Public Property cYAxis() As clsAxisScale
        Get
            Return m_cYAxis
        End Get
        Set(ByVal value As clsAxisScale)
            m_cYAxis = value
            ' Same caching for the Y axis; m_cYScale and m_cYAxis.cScale refer to one object
            ' afterwards.
            m_cYScale = m_cYAxis.cScale
        End Set
    End Property
    Public Property tPlotAreaBackColor() As Color
        Get
            Return m_tPlotAreaBackColor
        End Get
        Set(value As Color)
            m_tPlotAreaBackColor = value
        End Set
    End Property
    Public Property tOutAreaBackColor() As Color
        Get
            Return m_tOutAreaBackColor
        End Get
        Set(ByVal value As Color)
            m_tOutAreaBackColor = value
            ' DrawGraphBase clears the whole bitmap with m_tOutAreaBackColor, and the control's
            ' own BackColor is kept equal to it.
            Me.BackColor = value

        End Set
    End Property
    Public Property cLines() As clsLineCollection
        Get
            Return m_cLines
        End Get
        Set(value As clsLineCollection)
            ' Replacing the collection does not resize the pixel arrays, so each line's nIndex
            ' must lie within 0 To m_mNumOfLine, because the line routines index those arrays with
            ' it.
            m_cLines = value

        End Set
    End Property
    Public Property cChs() As clsChCollection
        Get
            Return m_cChs
        End Get
        Set(value As clsChCollection)
            m_cChs = value

        End Set
    End Property
    Public Property cExplanatoryNotes() As clsExplanatoryNoteCollection
        Get
            Return m_cExplanatoryNotes
        End Get
        Set(value As clsExplanatoryNoteCollection)
            m_cExplanatoryNotes = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this count resizes every per-line array, clears all stored pixels to -1, and
    ''' rebuilds m_cLines and m_cChs, discarding earlier line styles; configure lines after setting
    ''' it.
    ''' </summary>
    Public Property nNumOfLine() As Integer
        Get
            Return m_nNumOfLine
        End Get
        Set(ByVal value As Integer)
            ' Example: a count of 2 gives an upper index of 1, so each array holds two elements,
            ' one for each line.
            m_nNumOfLine = value
            m_mNumOfLine = m_nNumOfLine - 1
            '描画点初期化
            ReDim sngLastX(m_mNumOfLine)
            ReDim sngLastY(m_mNumOfLine)
            ReDim nLastMoniGX(m_mNumOfLine)
            ReDim nLastMoniGY(m_mNumOfLine)
            ReDim nCurrMoniGX(m_mNumOfLine)
            ReDim nCurrMoniGY(m_mNumOfLine)
            CurrentMoniGxyClear()
            LastMoniGxyClear()
            ReDim nLastGX(m_mNumOfLine)
            ReDim nLastGY(m_mNumOfLine)
            ReDim nCurrGX(m_mNumOfLine)
            ReDim nCurrGY(m_mNumOfLine)
            'ライン座標の初期化
            CurrentGxyClear()
            LastGxyClear()
            'ラインコレクション初期化
            Dim cLine As clsLine
            ' New lines receive the current transparent colour and the current bitmap as the
            ' source of their cut buffers.
            m_cLines.Clear()
            For i As Integer = 0 To m_mNumOfLine
                cLine = New clsLine
                cLine.tColorTransparent = m_tColorTransparent
                cLine.cMoniMarkImageCutBuf.SourceImage = m_imgBase
                cLine.cLineEndMarkImageCutBuf.SourceImage = m_imgBase
                m_cLines.Add(i, cLine)
                cLine = Nothing
            Next i
            'Chコレクションの初期化
            Dim cCh As clsCh
            m_cChs.Clear()
            ' Line i reads X from channel i and Y from channel i until callers change the mapping
            ' through cChs.
            For i As Integer = 0 To m_mNumOfLine
                cCh = New clsCh
                cCh.nIndex = i
                cCh.nXCh = i
                cCh.nYCh = i
                m_cChs.Add(i, cCh)
                cCh = Nothing
            Next i
        End Set
    End Property

    ''' <summary>
    ''' Only the data lines are updated here; reference lines get the colour only when nRefNumOfLine
    ''' rebuilds them.
    ''' </summary>
    Public Property tColorTransparent() As Color
        Get
            Return m_tColorTransparent
        End Get
        Set(value As Color)
            m_tColorTransparent = value
            'ラインコレクションの透過色を更新
            For Each cLine As clsLine In m_cLines.GetValueList
                cLine.tColorTransparent = m_tColorTransparent
            Next
        End Set
    End Property
    '描画データ
    Public WriteOnly Property sngMoniX() As Single()
        Set(ByVal value As Single())
            ' The array must hold at least nNumOfLine values, because DrawMoniSet indexes it from
            ' 0 to m_mNumOfLine.
            m_sngMoniX = value
        End Set
    End Property
    Public WriteOnly Property sngMoniY() As Single()
        Set(ByVal value As Single())
            m_sngMoniY = value
        End Set
    End Property
    ''' <summary>
    ''' The comparisons against this value are exact equality, so a sample marks a gap only when it
    ''' matches bit for bit.
    ''' </summary>
    Public Property sngHoleData() As Single
        Get
            Return m_sngHoleData
        End Get
        Set(value As Single)
            m_sngHoleData = value
        End Set
    End Property
    Public Property nStartPoint() As Integer
        Get
            Return m_nStartPoint
        End Get
        Set(value As Integer)
            m_nStartPoint = value
        End Set
    End Property
    ''' <summary>
    ''' SetLineData adds one per call, SetLineDataMath sets it to the last stored index, and
    ''' DrawLineAll draws up to it.
    ''' </summary>
    Public Property nEndPoint() As Integer
        Get
            Return m_nEndPoint
        End Get
        Set(value As Integer)
            m_nEndPoint = value
        End Set
    End Property
    '目盛線・目盛りコレクション
    Public Property cGrids() As clsGridCollection
        Get
            Return m_cGrids
        End Get
        Set(value As clsGridCollection)
            m_cGrids = value

        End Set
    End Property
    '目盛りラベル・タイトルラベルコレクション
    Public Property cLabels() As clsLabelWithPosCollection
        Get
            Return m_cLabels
        End Get
        Set(value As clsLabelWithPosCollection)
            m_cLabels = value

        End Set
    End Property

    '折線：グラフ=1:モニター=0
    Private m_nGraphType As Integer
#End Region


    Public Sub New()
        '' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        '' InitializeComponent() 呼び出しの後で初期化を追加します。
        m_cExplanatoryNotes = Nothing
    End Sub
#Region "グラフエリアのイベント"
    Private Sub uctlMyGraph_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Keeps the picture box filling the control's client area, and that size change raises
    ''' pictGraph_Resize, which repaints.
    ''' </summary>
    Private Sub uctlMyGraph_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        With pictGraph
            .Location = New Point(0, 0)
            .Size = New Size(Me.ClientSize.Width, Me.ClientSize.Height)

        End With
    End Sub

    ''' <summary>
    ''' Forwards the click with the picture box as sender, so handlers can convert e.Location
    ''' against the same client area the graph uses.
    ''' </summary>
    Private Sub pictGraph_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pictGraph.MouseDown
        RaiseEvent evtMouseDown(sender, e)
    End Sub
    ''' <summary>
    ''' A repaint only copies the existing bitmap (mode nImage) unless DrawSub finds the bitmap
    ''' missing or of the wrong size, in which case it redraws everything.
    ''' </summary>
    Private Sub pictGraph_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pictGraph.Paint
        ' The three guards keep the designer, the time before Setting, and an in-progress
        ' SetLineData call from reaching the drawing code.
        If Me.DesignMode Then Exit Sub
        If Not blnSetting Then Exit Sub
        If m_blnDrawLine Then Exit Sub

        m_blnPaint = True

        '描画エリアパラメータ(%)から描画エリアを設定
        m_tRectVisible = pictGraph.ClientRectangle
        ' Recomputing from the current client rectangle also replaces any rectangle set by
        ' PrSetRect.
        SetPlotRect()

        ' nImage is overridden to nSetting or nAll by DrawSub when the bitmap has to be created or
        ' resized.
        nDrawType = clsConst.eDrawType.nImage
        ' e.Graphics belongs to this paint event, so Draw(Graphics) is called directly instead of
        ' the overload that creates its own Graphics.
        Draw(e.Graphics)
        m_blnPaint = False


    End Sub
    ''' <summary>
    ''' The m_blnPaint flag set here is cleared once Update returns, whether or not Update ran
    ''' pictGraph_Paint.
    ''' </summary>
    Private Sub pictGraph_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pictGraph.Resize
        If Me.DesignMode Then Exit Sub
        If Not blnSetting Then Exit Sub     'initializeComponentのためのガード
        If m_blnDrawLine Then Exit Sub    'DrawLine時もGuard
        m_blnPaint = True
        ' Invalidate followed by Update forces the paint to run now instead of waiting in the
        ' message queue.
        pictGraph.Invalidate()
        pictGraph.Update()
        m_blnPaint = False


    End Sub
#End Region

#Region "時系列データ一括描画関連"
#Region "グラフタイプ設定"
    ''' <summary>
    ''' Mode 1 makes CheckScale recompute an auto axis on every call and copy the result into
    ''' cScaleFixed.
    ''' </summary>
    Public Sub SetGraphType_Graph()
        m_nGraphType = 1
    End Sub
    ''' <summary>
    ''' Mode 0, also the default because the field starts at zero, makes CheckScale rescale only
    ''' when data falls outside the current range.
    ''' </summary>
    Public Sub SetGraphType_Moni()
        m_nGraphType = 0
    End Sub
#End Region
    '描画エリアの設定完了。（これが無いと描画しない）
    Public Sub Setting()    '部品生成後１度だけ実行する
        ' Must run after the axes, lines and data are configured; every drawing path checks
        ' blnSetting first.
        blnSetting = True
        '描画エリアを取得
        m_tRectVisible = pictGraph.ClientRectangle
        '描画エリアパラメータ(%)から描画エリアを設定
        SetPlotRect()
        ' nAll is the starting mode; if DrawSub has to create the bitmap, it switches to nSetting,
        ' which draws the same elements.
        nDrawType = clsConst.eDrawType.nAll

        ' With no lines, data scanning and scaling are skipped and only the axes, grids and labels
        ' are drawn with the current scales.
        If m_nNumOfLine = 0 Then
            Draw()
            Return
        End If

        ' Computes extents from all stored data, applies auto scaling where allowed, and draws
        ' everything.
        SetLineDataAll()

    End Sub
#End Region

#Region "Draw用関数"
    'Drawクラスで使用
    Private Sub GetPointFromPhysic(ByVal x As Single, ByVal y As Single, ByRef plotX As Integer, ByRef plotY As Integer)
        ' Each coordinate converts on its own, so a hole in X still gives a valid Y and
        ' GetInvalidPoint then rejects the pair.
        plotX = GetPointFromPhysicX(x)
        plotY = GetPointFromPhysicY(y)
    End Sub
    ''' <summary>
    ''' Integer overloads widen to Single through the Integer versions of the per-axis converters.
    ''' </summary>
    Private Sub GetPointFromPhysic(ByVal x As Integer, ByVal y As Integer, ByRef plotX As Integer, ByRef plotY As Integer)
        plotX = GetPointFromPhysicX(x)
        plotY = GetPointFromPhysicY(y)
    End Sub
    Private Sub GetPointFromPhysic(ByVal x As Integer, ByVal y As Single, ByRef plotX As Integer, ByRef plotY As Integer)
        plotX = GetPointFromPhysicX(x)
        plotY = GetPointFromPhysicY(y)
    End Sub

    'Drawクラスで使用
    Private Function GetPointFromPhysicX(ByVal x As Single) As Integer
        ' Returns -1 for the hole value and for any exception thrown during conversion.
        Dim nX As Integer
        Try
            ' GoTo skips the formula, so a hole never reaches the scale arithmetic.
            If x = m_sngHoleData Then nX = -1 : GoTo L0
            ' Example: scale 0 to 100, plot X=40, width 320, visible X=0, x=25 gives 40 +
            ' 25/100*320 = 120. An equal min and max divides by zero, and the infinite or NaN
            ' result overflows the Integer conversion, so the Catch returns -1.
            nX = m_tRectVisible.X + m_tPlotRect.X + (x - m_cXScale.sngMin) / (m_cXScale.sngMax - m_cXScale.sngMin) * (m_tPlotRect.Width)
        Catch
            ' A missing scale or an overflowing result both land here, and -1 then marks the point
            ' as invalid for the line routines.
            nX = -1
        End Try
L0:
        Return nX
    End Function
    Private Function GetPointFromPhysicX(ByVal x As Integer) As Integer
        Return GetPointFromPhysicX(CSng(x))
    End Function
    ''' <summary>
    ''' The Y mapping is inverted so that sngMax lands at the top edge of the plot box.
    ''' </summary>
    Private Function GetPointFromPhysicY(ByVal y As Single) As Integer
        Dim nY As Integer
        Try
            If y = m_sngHoleData Then nY = -1 : GoTo L0
            ' Example: scale 0 to 10, plot Y=15, height 255, y=2 gives 15 + (10-2)/10*255 = 219.
            nY = m_tRectVisible.Y + m_tPlotRect.Y + (m_cYScale.sngMax - y) / (m_cYScale.sngMax - m_cYScale.sngMin) * (m_tPlotRect.Height)
        Catch
            nY = -1
        End Try
L0:
        Return nY
    End Function
    Private Function GetPointFromPhysicY(ByVal y As Integer) As Integer
        Return GetPointFromPhysicY(CSng(y))
    End Function

    ''' <summary>
    ''' Inverse of the X conversion: with the figures above, pixel 120 gives back 25.
    ''' </summary>
    Private Function GetPhysicFromPointX(ByVal nX As Integer) As Single
        Dim sngX As Single
        Try
            sngX = (nX - (m_tRectVisible.X + m_tPlotRect.X)) / (m_tPlotRect.Width) * (m_cXScale.sngMax - m_cXScale.sngMin) + m_cXScale.sngMin
        Catch
            ' Any exception yields positive infinity, a value that cannot lie within a finite
            ' scale.
            sngX = Single.PositiveInfinity
        End Try
        Return sngX
    End Function


#End Region

#Region "Draw関数"
#Region "テキスト用の関数"
    '目盛りの表示書式を取得
    Protected Function GetFormat(ByVal cScale As clsScale) As String
        ' The decimal places come from the decade of the step: a step of 0.25 has exponent -1 and
        ' gives "0.0", 0.05 gives "0.00", and 20 gives "0".
        Dim sReturn As String
        Dim nExp As Integer = GetExpN(cScale.sngStep)
        ' With a step in the 1E+7 decade, the larger decade of the axis limits decides instead;
        ' for example, a maximum of 3E+8 gives 8, which falls to the scientific format.
        If nExp = 7 Then
            nExp = Math.Max(GetExpN(cScale.sngMax), GetExpN(cScale.sngMin))
        End If
        ' Exponents from 0 to 7 show whole numbers, -1 to -7 show that many decimals, and anything
        ' beyond either end uses scientific notation.
        Select Case nExp
            Case 0, 1, 2, 3, 4, 5, 6, 7
                sReturn = "0"
            Case -1
                sReturn = "0.0"
            Case -2
                sReturn = "0.00"
            Case -3
                sReturn = "0.000"
            Case -4
                sReturn = "0.0000"
            Case -5
                sReturn = "0.00000"
            Case -6
                sReturn = "0.000000"
            Case -7
                sReturn = "0.0000000"
            Case Else
                sReturn = "0.000E-0"
        End Select
        Return sReturn
    End Function
    Private Function GetExpN(ByVal d As Double) As Integer
        ' Formats in exponential notation so that the signed exponent always follows the last E.
        Dim s As String = d.ToString("E000")
        Dim i As Integer = s.LastIndexOf("E"c)
        ' Parses the text after the E, for example "+001" as 1 or "-002" as -2; Integer.Parse
        ' accepts the sign.
        Return Integer.Parse(s.Substring(i + 1))
    End Function
    ''' <summary>
    ''' Moves (sngX, sngY) from an anchor point to the top-left corner for drawing. nP 0 to 2 keep
    ''' the anchor on the left, 3 to 5 centre it, and 6 to 8 put it on the right; nP mod 3 picks
    ''' top, middle or bottom. Example: size 40x12 with nP=4 moves the point by (-20, -6). Values
    ''' outside 0 to 8 leave it unchanged.
    ''' </summary>
    Protected Sub SetPos(ByVal cSize As SizeF, ByVal s As String, ByVal nP As Integer, ByRef sngX As Single, ByRef sngY As Single)
        '文字列を開始位置を設定(9方向対応)   
        Select Case nP
            Case 0, 1, 2    'LO,CL,LI
                sngX = sngX + 0 '何もしない
            Case 3, 4, 5    'CO,CC,CI
                sngX = sngX - cSize.Width / 2
            Case 6, 7, 8    'RO,RC,RI
                sngX = sngX - cSize.Width
        End Select

        Select Case nP
            Case 0, 3, 6    'LO,CO,CR
                sngY = sngY + 0
            Case 1, 4, 7    'LC,CC,RC
                sngY = sngY - cSize.Height / 2
            Case 2, 5, 8    'LI,CI,RI
                sngY = sngY - cSize.Height
        End Select

    End Sub
    ''' <summary>
    ''' Measures the text in the given font and then applies the same nine-way offset.
    ''' </summary>
    Protected Sub SetPos(ByVal g As Graphics, ByVal f As Font, ByVal s As String, ByVal nP As Integer, ByRef sngX As Single, ByRef sngY As Single)
        SetPos(g.MeasureString(s, f), s, nP, sngX, sngY)
    End Sub
    ''' <summary>
    ''' Same nine anchors for text rotated sngRotate degrees: the width runs along (cos, sin) and
    ''' the height along (-sin, cos). At 0 degrees it matches the unrotated version; at 90 degrees
    ''' nP=6 leaves X unchanged and moves Y up by the full width.
    ''' </summary>
    Protected Sub SetPos(ByVal cSize As SizeF, ByVal s As String, ByVal nP As Integer, ByRef sngX As Single, ByRef sngY As Single, ByVal sngRotate As Single)
        'cSizeはそのまま表示した時の大きさ
        Dim sngRad As Double = Math.PI * sngRotate / 180
        Dim sngCos As Single = Math.Cos(sngRad)
        Dim sngSin As Single = Math.Sin(sngRad)
        '文字列を開始位置を設定(9方向対応)   
        Select Case nP
            ' X offset: each case subtracts the anchor's share of the rotated width projection and
            ' adds the rotated height projection.
            Case 0  'LO
                sngX = sngX + 0 '何もしない
            Case 1  'CL
                sngX = sngX + cSize.Height * sngSin / 2
            Case 2 'LI
                sngX = sngX + cSize.Height * sngSin
            Case 3  'CO
                sngX = sngX - cSize.Width * sngCos / 2
            Case 4  'CC
                sngX = sngX - (cSize.Width * sngCos / 2 - cSize.Height * sngSin / 2)
            Case 5 'CI
                sngX = sngX - (cSize.Width * sngCos / 2 - cSize.Height * sngSin)
            Case 6  'RO
                sngX = sngX - cSize.Width * sngCos
            Case 7  'RC
                sngX = sngX - (cSize.Width * sngCos - cSize.Height * sngSin / 2)
            Case 8  'RI
                sngX = sngX - (cSize.Width * sngCos - cSize.Height * sngSin)
        End Select

        Select Case nP
            ' Y offset: the width's share is scaled by sin and the height's share by cos, both
            ' subtracted.
            Case 0  'LO
                sngY = sngY - 0 '何もしない
            Case 3  'CO
                sngY = sngY - cSize.Width * sngSin / 2
            Case 6  'RO
                sngY = sngY - cSize.Width * sngSin
            Case 1  'CL
                sngY = sngY - cSize.Height * sngCos / 2
            Case 4  'CC
                sngY = sngY - (cSize.Height * sngCos / 2 + cSize.Width / 2 * sngSin)
            Case 7  'RC
                sngY = sngY - (cSize.Height * sngCos / 2 + cSize.Width * sngSin)
            Case 2  'LI
                sngY = sngY - cSize.Height * sngCos
            Case 5  'CI
                sngY = sngY - (cSize.Height * sngCos + cSize.Width / 2 * sngSin)
            Case 8  'RI
                sngY = sngY - (cSize.Height * sngCos + cSize.Width * sngSin)
        End Select
    End Sub
    ''' <summary>
    ''' Measures unrotated text, as the rotated overload expects, and passes the angle through.
    ''' </summary>
    Protected Sub SetPos(ByVal g As Graphics, ByVal f As Font, ByVal s As String, ByVal nP As Integer, ByRef sngX As Single, ByRef sngY As Single, ByVal sngRotate As Single)
        SetPos(g.MeasureString(s, f), s, nP, sngX, sngY, sngRotate)
    End Sub

    Protected Sub SetPos(ByVal cSize As Size, ByVal nP As Integer, ByRef nX As Integer, ByRef nY As Integer)
        SetPos(cSize.Width, cSize.Height, nP, nX, nY)
    End Sub
    ''' <summary>
    ''' Integer form of the same nine-way offset; the halves use integer division, so a width of 41
    ''' moves the point left by 20.
    ''' </summary>
    Protected Sub SetPos(ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal nP As Integer, ByRef nX As Integer, ByRef nY As Integer)
        '文字列を開始位置を設定(9方向対応)   
        Select Case nP
            Case 0, 1, 2    'LO,CL,LI
                nX = nX + 0 '何もしない
            Case 3, 4, 5    'CO,CC,CI
                nX = nX - nWidth \ 2
            Case 6, 7, 8    'RO,RC,RI
                nX = nX - nWidth
        End Select

        Select Case nP
            Case 0, 3, 6    'LO,CO,CR
                nY = nY + 0
            Case 1, 4, 7    'LC,CC,RC
                nY = nY - nHeight \ 2
            Case 2, 5, 8    'LI,CI,RI
                nY = nY - nHeight
        End Select

    End Sub


#End Region

#End Region

    '時系列データ描画関連（モニター用）
    Public Sub SetMoniData()

        ' Converts each line's latest monitor sample to pixels and draws the marks, or everything
        ' when an axis was extended. The
        ' running extents only grow here. OrElse skips the Y check when X already reported a
        ' change, so Y is checked again on a later call.
        SetLineDataMaxMin(m_sngMoniX, m_sngMoniY)

        '軸範囲が延長された
        If CheckScale(m_cXAxis, sngXmax, sngXmin) _
            OrElse _
           CheckScale(m_cYAxis, sngYmax, sngYmin) _
            Then
            ' The converted monitor points are still needed by DrawMoniMark, but the returned mode
            ' is discarded because the full redraw must also happen.
            DrawMoniSet(m_sngMoniX, m_sngMoniY)
            ' Redraws the base, labels and all lines at the new scale, then the monitor marks on
            ' top.
            nDrawType = clsConst.eDrawType.nAllAndMoniPoint
        Else
            ' DrawMoniSet returns nMoniPoint, so only the marks are redrawn over the existing
            ' bitmap.
            nDrawType = DrawMoniSet(m_sngMoniX, m_sngMoniY)
        End If

        Draw()

        ' Raised after the screen has been updated, so handlers see the finished drawing.
        RaiseEvent evtSetMoniDataEnd(Me)
    End Sub

    '描画データ最小範囲取得
    Private Sub SetMoniDataMaxMin(ByVal sngX() As Single, ByVal sngY() As Single)
        'Xデータの最大・最小値計算
        sngXmax = GetMax(sngXmax, sngX)
        ' The extents are cumulative: each call can widen them but never narrow them.
        sngXmin = GetMin(sngXmin, sngX)
        'Yデータの最大・最小値計算
        sngYmax = GetMax(sngYmax, sngY)
        sngYmin = GetMin(sngYmin, sngY)

    End Sub
    '描画データ設定　（描画の必要性検討）V1_17
    Private Function DrawMoniSet(ByVal sngX() As Single, ByVal sngY() As Single) As clsConst.eDrawType
        '最新点をGxyへ変換
        For i As Integer = 0 To m_mNumOfLine
            ' sngX and sngY are indexed by line number, and a hole in either value yields -1 for
            ' that coordinate.
            GetPointFromPhysic(sngX(i), sngY(i), nCurrMoniGX(i), nCurrMoniGY(i))
        Next i
        Return clsConst.eDrawType.nMoniPoint
    End Function


    'ストップ中のデータ描画関連（m_cDatasの最新データのみ）
    Public Sub SetLineData()
        ' One slot per data line for its newest X and Y value.
        Dim sngX(m_nNumOfLine - 1) As Single        '最新点を用意
        Dim sngY(m_nNumOfLine - 1) As Single        '最新点を用意
        ' DoEvents lets pending messages, including a paint in progress, finish while this waits
        ' for m_blnPaint to clear.
        Do
            Application.DoEvents()
        Loop While m_blnPaint = True       'OnPaint中の場合、処理待ち

        '描画中フラグをON
        m_blnDrawLine = True

        '最新点を取得
        For i As Integer = 0 To m_nNumOfLine - 1
            ' Reads the last stored value of each line's X and Y channels through the mapping in
            ' m_cChs.
            m_cDatas.GetLastValueByIndex(m_cChs.Item(i).nXCh, sngX(i))
            m_cDatas.GetLastValueByIndex(m_cChs.Item(i).nYCh, sngY(i))
        Next i
        '一本書く
        nDrawType = clsConst.eDrawType.nNone
        ' Starting from -1, after k calls this equals k-1, the end index a later full redraw uses.
        m_nEndPoint += +1
        'データの最大・最小値
        SetLineDataMaxMin(sngX, sngY)
        '描画範囲が延長された
        If CheckScale(m_cXAxis, sngXmax, sngXmin) _
            OrElse _
           CheckScale(m_cYAxis, sngYmax, sngYmin) _
            Then
            '全点再描画
            nDrawType = clsConst.eDrawType.nAll
        Else
            ' Returns nLine unless every line's new pixel equals its stored previous pixel, which
            ' gives nNone and draws nothing new.
            nDrawType = DrawPlotSet(sngX, sngY)
            ' sngLastX and sngLastY keep this sample's physical values.
            ToLastXY(sngX, sngY)

        End If

        ' With nAll, DrawSub redraws every point from m_nStartPoint to m_nEndPoint at the new
        ' scale.
        Draw()
        ' Raised while m_blnDrawLine is still True, so a repaint requested from a handler is
        ' skipped.
        RaiseEvent evtSetLineDataEnd(Me)
        '描画中フラグをOFF
        m_blnDrawLine = False
    End Sub
    ''' <summary>
    ''' Widens the running extents with one sample per line, skipping holes; only
    ''' Set_Xmax_Xmin_Ymax_Ymin resets them.
    ''' </summary>
    Private Sub SetLineDataMaxMin(ByVal sngX() As Single, ByVal sngY() As Single)
        'Xデータの最大・最小値計算
        sngXmax = GetMax(sngXmax, sngX)
        sngXmin = GetMin(sngXmin, sngX)
        'Yデータの最大・最小値計算
        sngYmax = GetMax(sngYmax, sngY)
        sngYmin = GetMin(sngYmin, sngY)

    End Sub
    ''' <summary>
    ''' Counts lines whose new sample maps to the stored previous pixel. nNone is
    ''' returned only when every line does so. On the first point nothing is counted, so the result
    ''' is nLine unless there are no lines.
    ''' </summary>
    Private Function DrawPlotSet(ByVal sngX() As Single, ByVal sngY() As Single) As clsConst.eDrawType
        '最新点をGxyへ変換し、前回点とも比較し、必要性を検討
        Dim i As Integer
        ' Counts lines whose new pixel equals the previous one; it is compared with the line count
        ' below.
        Dim nSamePoint As Integer
        nSamePoint = 0
        For i = 0 To m_mNumOfLine
            ' With m_nEndPoint at 0 there is no previous sample, so the point is only converted.
            If m_nEndPoint = 0 Then
                GetPointFromPhysic(sngX(i), sngY(i), nCurrGX(i), nCurrGY(i))
            Else
                GetPointFromPhysic(sngX(i), sngY(i), nCurrGX(i), nCurrGY(i))
                If nCurrGX(i) = nLastGX(i) AndAlso _
                   nCurrGY(i) = nLastGY(i) Then
                    nSamePoint = nSamePoint + 1
                End If
            End If
        Next i
        ' The comparison uses the full line count, so even one changed line leads to a draw.
        If nSamePoint = m_nNumOfLine Then
            Return clsConst.eDrawType.nNone
        Else
            Return clsConst.eDrawType.nLine
        End If
    End Function
    ''' <summary>
    ''' Replaces the running extents with the overall range of every line's stored data, so the
    ''' range can shrink as well as grow.
    ''' </summary>
    Private Sub Set_Xmax_Xmin_Ymax_Ymin()
        'データ範囲を検索
        'データの最大・最小値
        Dim nXCh(m_mNumOfLine) As Integer
        Dim nYCh(m_mNumOfLine) As Integer
        Dim sngXMaxMax(m_mNumOfLine) As Single
        Dim sngYMaxMax(m_mNumOfLine) As Single
        Dim nXMinCh(m_mNumOfLine) As Integer
        Dim nYMinCh(m_mNumOfLine) As Integer
        Dim sngXMaxMin(m_mNumOfLine) As Single
        Dim sngYMaxMin(m_mNumOfLine) As Single

        ' Each line contributes the maximum and minimum of its X and Y channels; the returned
        ' indices are not used for the extents.
        For i As Integer = 0 To m_nNumOfLine - 1
            'Xデータ
            m_cDatas.GetMaxValueByKey(m_cChs.Item(i).nXCh, nXCh(i), sngXMaxMax(i))
            m_cDatas.GetMinValueByKey(m_cChs.Item(i).nXCh, nXMinCh(i), sngXMaxMin(i))
            'Yデータ
            m_cDatas.GetMaxValueByKey(m_cChs.Item(i).nYCh, nYCh(i), sngYMaxMax(i))
            m_cDatas.GetMinValueByKey(m_cChs.Item(i).nYCh, nYMinCh(i), sngYMaxMin(i))
        Next i
        ' With no lines the arrays are empty, the results stay at Single.MinValue and MaxValue,
        ' and CheckScale treats that as no data.
        sngXmax = GetMax(sngXMaxMax)
        sngXmin = GetMin(sngXMaxMin)
        sngYmax = GetMax(sngYMaxMax)
        sngYmin = GetMin(sngYMaxMin)

    End Sub

    '大量データ描画関連
    Public Sub SetLineDataMath()
        ' Spins without pumping messages until m_blnPaint is False.
        Do
        Loop While m_blnPaint = True       'OnPaint中の場合、処理待ち

        '描画中フラグをON
        m_blnDrawLine = True

        'データ範囲を検索
        'データの最大・最小値
        Set_Xmax_Xmin_Ymax_Ymin()

        '軸範囲が延長された
        If CheckScale(m_cXAxis, sngXmax, sngXmin) _
            OrElse _
           CheckScale(m_cYAxis, sngYmax, sngYmin) _
            Then
            ' After a scale change, everything up to the last stored sample is redrawn.
            m_nEndPoint = m_cDatas.GetNumOfData - 1
            nDrawType = clsConst.eDrawType.nAll
        Else
            ' Keeping the old end lets DrawLineMath restart at the last sample already drawn.
            ' Example: end 99 with 50 new samples gives a count of 150, so points 99 to 149 are
            ' drawn and point 99 joins the stored previous pixel.
            nPreEndPoint = m_nEndPoint

            ' The last index is the data count minus one, so an empty data set gives -1.
            m_nEndPoint = m_cDatas.GetNumOfData - 1
            nDrawType = clsConst.eDrawType.nLineMass
        End If

        '描画処理
        Draw()

        '描画中フラグをOFF
        m_blnDrawLine = False

        ' Raised after m_blnDrawLine is cleared, unlike the event raised by SetLineData.
        RaiseEvent evtSetLineDataMathEnd(Me)

    End Sub
    '全点描画関連
    Public Sub SetLineDataAll()
        ' Same wait as in SetLineDataMath before the whole graph is redrawn.
        Do
        Loop While m_blnPaint = True       '表示中の場合、処理待ち
        '描画中フラグをON
        m_blnDrawLine = True
        ' Recomputes the extents from all stored data.
        Set_Xmax_Xmin_Ymax_Ymin()

        ' Positive infinity in the fixed scale's maximum acts as the "not fixed" marker. In graph
        ' mode 1, CheckScale copies its result into cScaleFixed, so if that result is finite,
        ' later calls here skip rescaling.
        If cXAxis.cScaleFixed.sngMax = Single.PositiveInfinity Then
            CheckScale(m_cXAxis, sngXmax, sngXmin)
        End If
        If cYAxis.cScaleFixed.sngMax = Single.PositiveInfinity Then
            CheckScale(m_cYAxis, sngYmax, sngYmin)
        End If

        '描画処理
        nDrawType = clsConst.eDrawType.nAll
        ' A full redraw runs whether or not either scale changed.
        Draw()

        '描画中フラグをOFF
        m_blnDrawLine = False

        ' Raised after the flag is cleared and the whole graph has been drawn.
        RaiseEvent evtSetLineDataAllEnd(Me)

    End Sub
    ''' <summary>
    ''' Performs the same extent and scale steps as SetLineDataAll without drawing, so callers can
    ''' read the resulting scales first.
    ''' </summary>
    Public Sub SetScale_ForSetting()
        Set_Xmax_Xmin_Ymax_Ymin()
        If cXAxis.cScaleFixed.sngMax = Single.PositiveInfinity Then
            CheckScale(m_cXAxis, sngXmax, sngXmin)
        End If
        If cYAxis.cScaleFixed.sngMax = Single.PositiveInfinity Then
            CheckScale(m_cYAxis, sngYmax, sngYmin)
        End If
    End Sub
    ''' <summary>
    ''' Returns True when the axis scale was replaced. sngMax and sngMin are the data extents and
    ''' may be overridden by fixed limits.
    ''' </summary>
    Protected Overridable Function CheckScale(ByVal cAxisScale As clsAxisScale, ByVal sngMax As Single, ByVal sngMin As Single) As Boolean
        Dim blnReturn As Boolean = False
        Dim cScale As clsScale = cAxisScale.cScale
        Dim cScaleFixed As clsScale = cAxisScale.cScaleFixed

        ' Extents still at their starting extremes mean no data has been seen, and the scale is
        ' left alone.
        If sngMax = Single.MinValue OrElse _
            sngMin = Single.MaxValue Then
            'データが無い。
            Return False
        End If

        'MaxまたはMin固定の場合保留
        If cAxisScale.blnMaxAuto = False Then
            'Maxが固定：Maxをグラフ描画範囲としてセット
            sngMax = cScale.sngMax
        End If
        ' A fixed limit replaces the data extent with the current scale value, so the auto-scaler
        ' keeps that end unchanged.
        If cAxisScale.blnMinAuto = False Then
            'Minが固定：Minをグラフ描画範囲としてセット
            sngMin = cScale.sngMin
        End If

        'オートのみ処理
        If cAxisScale.blnMaxAuto Or _
            cAxisScale.blnMinAuto Then
            'オートの場合
            Select Case m_nGraphType
                ' Monitor mode: a new scale is computed only when the data exceed the current
                ' range on either side, so the range only grows.
                Case 0
                    If cScale.sngMax < sngMax OrElse _
                        cScale.sngMin > sngMin Then
                        '範囲延長の必要あり
                        Dim cScaleN As clsScale
                        ' The division count passed is (max - min) / step; for example, 0 to 100
                        ' with step 20 passes 5.
                        cScaleN = m_cAutoScale.XY_GetScale(0, _
                                                           cAxisScale.blnMaxAuto, _
                                                           cAxisScale.blnMinAuto, _
                                                           (cScale.sngMax - cScale.sngMin) / cScale.sngStep, _
                                                           sngMax, _
                                                           sngMin)
                        ' Copies into the existing scale object rather than replacing it, so
                        ' m_cXScale and m_cYScale, which refer to it, see the new limits.
                        cScale.CopyProperties(cScaleN)
                        blnReturn = True
                    End If
                ' Graph mode always computes a new scale and reports True, even when the limits do
                ' not change.
                Case 1
                    Dim cScaleN As clsScale
                    cScaleN = m_cAutoScale.XY_GetScale(0, _
                                                       cAxisScale.blnMaxAuto, _
                                                       cAxisScale.blnMinAuto, _
                                                       (cScale.sngMax - cScale.sngMin) / cScale.sngStep, _
                                                       sngMax, _
                                                       sngMin)
                    cScale.CopyProperties(cScaleN)
                    ' Stores the result as the fixed scale as well, which SetLineDataAll and
                    ' SetScale_ForSetting test before rescaling.
                    cScaleFixed.CopyProperties(cScale)
                    blnReturn = True
            End Select
        End If
        ' If neither end is automatic, the scale is untouched and False is returned.
        Return blnReturn
    End Function

    '描画処理
    Private Delegate Sub DrawDelegate(ByVal Gr As Graphics)
    ''' <summary>
    ''' Draws on a Graphics of the picture box, released once drawing is done.
    ''' </summary>
    Private Sub Draw()
        ' The Graphics is created on the calling thread and disposed once the draw, marshalled or
        ' not, has returned.
        Using Gr As Graphics = pictGraph.CreateGraphics
            Draw(Gr)
        End Using
    End Sub
    Private Sub Draw(ByVal Gr As Graphics)
        ' Invoke blocks until DrawSub finishes on the UI thread, so Gr stays valid for the whole
        ' call.
        If Me.InvokeRequired Then
            Me.Invoke(New DrawDelegate(AddressOf DrawSub), New Object() {Gr})
        Else
            DrawSub(Gr)
        End If
    End Sub
    ''' <summary>
    ''' Does nothing until Setting has run. When the bitmap is missing, or the wrong size for a
    ''' non-empty client area, the mode becomes nSetting or nAll whatever was asked for. The new
    ''' bitmap is blank, and the
    ''' incremental modes only add to what is already on it. nImage skips drawing and just copies
    ''' the bitmap to Gr.
    ''' </summary>
    Private Sub DrawSub(ByVal Gr As Graphics)

        ' Every drawing request that arrives before Setting is dropped here.
        If blnSetting = False Then Exit Sub

        'BASEがない場合、作成
        If m_imgBase Is Nothing Then
            ' A new bitmap has no content, so the mode is forced to one that draws everything.
            nDrawType = clsConst.eDrawType.nSetting
            m_imgBase = New Bitmap(pictGraph.ClientRectangle.Width, pictGraph.ClientRectangle.Height)
            ' The lines' cut buffers must point at the current bitmap before any line or mark is
            ' drawn on it.
            m_cLines.ImageCutBufSetSourceImage(m_imgBase)
            m_cRefLines.ImageCutBufSetSourceImage(m_imgBase)

        ElseIf (m_imgBase.Width <> pictGraph.ClientRectangle.Width OrElse _
                m_imgBase.Height <> pictGraph.ClientRectangle.Height) AndAlso _
                pictGraph.ClientRectangle.Width > 0 AndAlso pictGraph.ClientRectangle.Height > 0 Then
            ' When the size changes, the old content no longer matches the plot rectangle, so
            ' everything is redrawn.
            nDrawType = clsConst.eDrawType.nAll
            ' The old bitmap is disposed only after the lines have been repointed in the previous
            ' draw, and they are repointed again just below.
            m_imgBase.Dispose()
            m_imgBase = New Bitmap(pictGraph.ClientRectangle.Width, pictGraph.ClientRectangle.Height)
            m_cLines.ImageCutBufSetSourceImage(m_imgBase)
            m_cRefLines.ImageCutBufSetSourceImage(m_imgBase)

        End If

        Dim GrBase As Graphics
        ' nImage skips all bitmap drawing and only copies the existing bitmap to Gr.
        If nDrawType = clsConst.eDrawType.nImage Then
            '再描画のみ
        Else
            '描画モード設定
            GrBase = Graphics.FromImage(m_imgBase)

            ' Each mode draws onto the off-screen bitmap and never onto Gr directly.
            Select Case nDrawType
                Case clsConst.eDrawType.nLine
                    DrawLinePart(GrBase)
                Case clsConst.eDrawType.nLineMass
                    DrawLineMath(GrBase)
                ' Order matters: the background first, then tick labels and text labels, then
                ' reference lines, then data lines, so later items paint over earlier ones.
                Case clsConst.eDrawType.nAll, clsConst.eDrawType.nSetting
                    DrawGraphBase(GrBase)
                    DrawAxisMemoriLabel(GrBase)
                    DrawLabel(GrBase)
                    DrawLineAll_Ref(GrBase)
                    DrawLineAll(GrBase)
                ' Only the monitor marks change; the rest of the bitmap stays as it is.
                Case clsConst.eDrawType.nMoniPoint
                    DrawMoniMark(GrBase)
                ' The same full sequence as nAll, followed by the monitor marks at their converted
                ' positions.
                Case clsConst.eDrawType.nAllAndMoniPoint
                    DrawGraphBase(GrBase)
                    DrawAxisMemoriLabel(GrBase)
                    DrawLabel(GrBase)
                    DrawLineAll_Ref(GrBase)
                    DrawLineAll(GrBase)
                    DrawMoniMark(GrBase)
            End Select
            ' The bitmap Graphics is released before the bitmap is copied to the screen.
            GrBase.Dispose()
        End If
        '描画
        Gr.DrawImage(m_imgBase, 0, 0)

    End Sub
    ''' <summary>
    ''' Returns Nothing when the grid entry is Nothing, and each caller skips the element that pen
    ''' would have drawn.
    ''' </summary>
    Private Function SetPen(ByVal cGrid As clsGrid) As Pen
        If cGrid Is Nothing Then
            Return Nothing
        End If
        ' The pen takes the colour, width and dash style of the grid entry.
        Dim cPen As New Pen(cGrid.tColor, cGrid.nWidth)
        cPen.DashStyle = cGrid.nDashStyle
        ' A custom dash style also needs the explicit pattern from sngDashStyle.
        If cPen.DashStyle = Drawing2D.DashStyle.Custom Then
            cPen.DashPattern = cGrid.sngDashStyle
        End If
        Return cPen
    End Function
    ''' <summary>
    ''' Draws the outer background, plot box, tick marks, main and sub grids, and the zero lines,
    ''' taking each element's style from the matching key in m_cGrids.
    ''' </summary>
    Private Sub DrawGraphBase(ByVal Gr As Graphics)
        'グラフのベースを描画データサイズから作成する
        Dim nX, nY, nX_Sub, nY_Sub As Integer

        ' Keys ending in X style horizontal lines and ticks placed along Y values, and keys ending
        ' in Y style vertical lines placed along X values.
        Dim cPenBox As Pen = SetPen(m_cGrids("BOX"))
        Dim cPenTX As Pen = SetPen(m_cGrids("TICK_X"))
        Dim cPenGX As Pen = SetPen(m_cGrids("GRID_X"))
        Dim cPenGZX As Pen = SetPen(m_cGrids("GRID_X=0"))
        Dim cPenGSX As Pen = SetPen(m_cGrids("GRID_SUB_X"))

        Dim cPenTY As Pen = SetPen(m_cGrids("TICK_Y"))
        Dim cPenGY As Pen = SetPen(m_cGrids("GRID_Y"))
        Dim cPenGZY As Pen = SetPen(m_cGrids("GRID_Y=0"))
        Dim cPenGSY As Pen = SetPen(m_cGrids("GRID_SUB_Y"))

        ' One brush fills the plot box; it is disposed at the end with the pens.
        Dim cBrush As New SolidBrush(m_tPlotAreaBackColor)
        '全体の背景を塗る
        Gr.Clear(m_tOutAreaBackColor)
        'プロットエリアの背景を塗る
        Gr.FillRectangle(cBrush, m_tRectVisible.X + m_tPlotRect.X, m_tRectVisible.Y + m_tPlotRect.Y, m_tPlotRect.Width, m_tPlotRect.Height)
        'プロットエリア枠の描画
        If Not cPenBox Is Nothing Then
            ' The box is drawn after the fill so the border stays visible.
            Gr.DrawRectangle(cPenBox, m_tRectVisible.X + m_tPlotRect.X, m_tRectVisible.Y + m_tPlotRect.Y, m_tPlotRect.Width, m_tPlotRect.Height)
        End If
        'X軸目盛り描画
        Dim sngXVal As Single
        ' Starts one step above the minimum, so the edges at min and max come from the plot box.
        ' Example: 0 to 100 with step 20 draws at 20, 40, 60 and 80.
        sngXVal = m_cXScale.sngMin + m_cXScale.sngStep
        ' The exit test comes after the body, so at least one line is drawn even when min + step
        ' already reaches max.
        Do
            'X座標を算出
            nX = GetPointFromPhysicX(sngXVal)
            ' Both ends of a vertical line share the same X.
            nX_Sub = GetPointFromPhysicX(sngXVal)
            'Y座標を算出（to）
            nY = GetPointFromPhysicY(m_cYScale.sngMin)
            If Not cPenGY Is Nothing Then
                'Y座標を算出（from）
                nY_Sub = GetPointFromPhysicY(m_cYScale.sngMax)
                Gr.DrawLine(cPenGY, nX, nY, nX_Sub, nY_Sub)
            End If
            'メモリ
            nY_Sub = nY - m_nTick
            ' A short tick rises m_nTick pixels from the bottom edge, and the next one drops from
            ' the top edge.
            If Not cPenTY Is Nothing Then
                Gr.DrawLine(cPenTY, nX, nY, nX_Sub, nY_Sub)
            End If
            'Y座標を算出（from）
            nY = GetPointFromPhysicY(m_cYScale.sngMax)
            'メモリ
            nY_Sub = nY + m_nTick
            If Not cPenTY Is Nothing Then
                Gr.DrawLine(cPenTY, nX, nY, nX_Sub, nY_Sub)
            End If

            ' A descending scale (min above max) uses the reversed test to stop.
            sngXVal = sngXVal + m_cXScale.sngStep
            If m_cXScale.sngMin < m_cXScale.sngMax Then
                If sngXVal >= m_cXScale.sngMax Then Exit Do
            Else
                If sngXVal <= m_cXScale.sngMax Then Exit Do
            End If

        Loop
        '副グリッド線分
        Dim sngSubPosX, sngSubPosY As Single
        ' Sub-grid lines appear only when GRID_SUB_Y exists, and its nDiv sets how many parts each
        ' step is split into.
        If Not cPenGSY Is Nothing Then
            sngXVal = m_cXScale.sngMin
            Do
                'サブポイント
                sngSubPosX = sngXVal
                ' nDiv - 1 lines per step: with step 20 and nDiv 4, lines fall at 5, 10, 15, then
                ' 25, 30, 35 and so on up to 95.
                For n As Integer = 1 To m_cGrids("GRID_SUB_Y").nDiv - 1
                    sngSubPosX = sngSubPosX + m_cXScale.sngStep / m_cGrids("GRID_SUB_Y").nDiv
                    'X座標を算出
                    nX = GetPointFromPhysicX(sngSubPosX)
                    nX_Sub = GetPointFromPhysicX(sngSubPosX)
                    'Y座標を算出（to）
                    nY = GetPointFromPhysicY(m_cYScale.sngMin)
                    'Y座標を算出（from）
                    nY_Sub = GetPointFromPhysicY(m_cYScale.sngMax)
                    '描画
                    Gr.DrawLine(cPenGSY, nX, nY, nX_Sub, nY_Sub)
                Next
                ' Stops after the last step below max, so every interval in the range gets its
                ' sub-lines.
                sngXVal = sngXVal + m_cXScale.sngStep
                If m_cXScale.sngMin < m_cXScale.sngMax Then
                    If sngXVal >= m_cXScale.sngMax Then Exit Do
                Else
                    If sngXVal <= m_cXScale.sngMax Then Exit Do
                End If
            Loop
        End If
        '0目盛線
        If Not cPenGZX Is Nothing Then
            ' A vertical line at X = 0, spanning the Y range; where 0 lands outside the scale, its
            ' pixel lies outside the plot box.
            nX = GetPointFromPhysicX(0.0F)
            nX_Sub = GetPointFromPhysicX(0.0F)
            nY = GetPointFromPhysicY(m_cYScale.sngMin)
            nY_Sub = GetPointFromPhysicY(m_cYScale.sngMax)

            Gr.DrawLine(cPenGZX, nX, nY, nX_Sub, nY_Sub)
        End If
        'Y軸目盛り描画
        Dim sngYVal As Single
        ' Horizontal lines for the Y steps, again starting one step above the minimum.
        sngYVal = m_cYScale.sngMin + m_cYScale.sngStep
        Do
            'Y座標を算出
            nY = GetPointFromPhysicY(sngYVal)
            nY_Sub = GetPointFromPhysicY(sngYVal)
            'X座標を算出（to）
            nX = GetPointFromPhysicX(m_cXScale.sngMin)
            '描画（グリッド）
            If Not cPenGX Is Nothing Then
                'X座標を算出（from）
                nX_Sub = GetPointFromPhysicX(m_cXScale.sngMax)
                ' Runs the full width from X min to X max at this Y.
                Gr.DrawLine(cPenGX, nX, nY, nX_Sub, nY_Sub)
            End If
            '描画（目盛り）
            'X座標を算出（from）
            nX_Sub = nX + m_nTick
            ' Ticks extend m_nTick pixels inward from the left edge, then inward from the right
            ' edge.
            If Not cPenTX Is Nothing Then
                Gr.DrawLine(cPenTX, nX, nY, nX_Sub, nY_Sub)
            End If
            'X座標を算出（from反対側）
            nX = GetPointFromPhysicX(m_cXScale.sngMax)
            ' On the right edge the tick points left, back into the plot box.
            nX_Sub = nX - m_nTick
            If Not cPenTX Is Nothing Then
                Gr.DrawLine(cPenTX, nX, nY, nX_Sub, nY_Sub)
            End If

            ' Same ascending and descending stop test as on the X side.
            sngYVal = sngYVal + m_cYScale.sngStep
            If m_cYScale.sngMin < m_cYScale.sngMax Then
                If sngYVal >= m_cYScale.sngMax Then Exit Do
            Else
                If sngYVal <= m_cYScale.sngMax Then Exit Do
            End If
        Loop

        '副グリッド線分
        If Not cPenGSX Is Nothing Then
            ' Sub-grid lines between the Y steps use GRID_SUB_X and its nDiv.
            sngYVal = m_cYScale.sngMin
            Do
                'サブポイント
                sngSubPosY = sngYVal
                ' Example: step 2 and nDiv 2 puts one line halfway through each step.
                For n As Integer = 1 To m_cGrids("GRID_SUB_X").nDiv - 1
                    sngSubPosY = sngSubPosY + m_cYScale.sngStep / m_cGrids("GRID_SUB_X").nDiv
                    'Y座標を算出
                    nY = GetPointFromPhysicY(sngSubPosY)
                    nY_Sub = GetPointFromPhysicY(sngSubPosY)
                    'X座標を算出（to）
                    nX = GetPointFromPhysicX(m_cXScale.sngMin)
                    'X座標を算出（from）
                    nX_Sub = GetPointFromPhysicX(m_cXScale.sngMax)
                    '描画
                    Gr.DrawLine(cPenGSX, nX, nY, nX_Sub, nY_Sub)
                Next
                sngYVal = sngYVal + m_cYScale.sngStep
                If m_cYScale.sngMin < m_cYScale.sngMax Then
                    If sngYVal >= m_cYScale.sngMax Then Exit Do
                Else
                    If sngYVal <= m_cYScale.sngMax Then Exit Do
                End If
            Loop
        End If
        '0目盛線
        If Not cPenGZY Is Nothing Then
            ' A horizontal line at Y = 0, spanning the X range.
            nX = GetPointFromPhysicX(m_cXScale.sngMin)
            nX_Sub = GetPointFromPhysicX(m_cXScale.sngMax)
            nY = GetPointFromPhysicY(0.0F)
            nY_Sub = GetPointFromPhysicY(0.0F)
            Gr.DrawLine(cPenGZY, nX, nY, nX_Sub, nY_Sub)
        End If

        ' Each pen created above is disposed once the drawing is finished.
        If Not cPenGSX Is Nothing Then cPenGSX.Dispose()
        If Not cPenGZX Is Nothing Then cPenGZX.Dispose()
        If Not cPenGX Is Nothing Then cPenGX.Dispose()
        If Not cPenTX Is Nothing Then cPenTX.Dispose()
        If Not cPenGSY Is Nothing Then cPenGSY.Dispose()
        If Not cPenGY Is Nothing Then cPenGY.Dispose()
        If Not cPenGZY Is Nothing Then cPenGZY.Dispose()
        If Not cPenTY Is Nothing Then cPenTY.Dispose()
        If Not cPenBox Is Nothing Then cPenBox.Dispose()
        cBrush.Dispose()
    End Sub
    ''' <summary>
    ''' Draws the numeric tick labels, X along the bottom edge and Y along the left edge, each
    ''' anchored with the label's nPosNum and pixel offsets.
    ''' </summary>
    Private Sub DrawAxisMemoriLabel(ByVal Gr As Graphics)
        '目盛り番号の描画
        Dim sngX, sngY As Single
        Dim s, sFormat As String

        Dim cTool As New clsTool

        ' A missing MEMORI_X label ends the method, so the Y labels are not drawn either.
        If m_cLabels("MEMORI_X") Is Nothing Then Exit Sub
        Dim cLabel As clsLabelWithPos
        cLabel = m_cLabels("MEMORI_X")
        ' The number format follows the X step's decade, as chosen by GetFormat.
        sFormat = GetFormat(m_cXScale)
        Dim sngVal As Single
        ' Unlike the grid loop, labels start at the minimum itself and include the maximum.
        sngVal = m_cXScale.sngMin
        Do
            sngX = GetPointFromPhysicX(sngVal)
            sngY = GetPointFromPhysicY(m_cYScale.sngMin)
            s = sngVal.ToString(sFormat)
            Dim cSize As SizeF

            cSize = Gr.MeasureString(s, cLabel.cFont)
            ' Shifts the anchor at (value, Y min) according to the label's nine-way position.
            SetPos(cSize, s, cLabel.nPosNum, sngX, sngY)
            Using cBrush As New SolidBrush(cLabel.tColor)
                Gr.DrawString(s, _
                                   cLabel.cFont, _
                                   cBrush, _
                                   sngX + cLabel.sngPixelMoveX, sngY + cLabel.sngPixelMoveY)
            End Using
            ' Adds one step, then rounds through the display format.
            sngVal = sngVal + m_cXScale.sngStep
            s = sngVal.ToString(sFormat)
            ' The format round trip removes accumulated float error: with step 0.1 and "0.0", 0.1
            ' + 0.2 rounds back to 0.3, so labels and the end test stay exact.
            sngVal = Single.Parse(s)
            ' The exit test is strictly greater than max, so with 0 to 100 and step 20 the labels
            ' read 0, 20, ..., 100.
            If m_cXScale.sngMin < m_cXScale.sngMax Then
                If sngVal > m_cXScale.sngMax Then Exit Do
            Else
                If sngVal < m_cXScale.sngMax Then Exit Do
            End If
        Loop


        ' Y labels are handled the same way, anchored at (X min, value) using MEMORI_Y.
        If m_cLabels("MEMORI_Y") Is Nothing Then Exit Sub
        cLabel = m_cLabels("MEMORI_Y")
        sFormat = GetFormat(m_cYScale)
        sngVal = m_cYScale.sngMin
        Do
            sngX = GetPointFromPhysicX(m_cXScale.sngMin)
            sngY = GetPointFromPhysicY(sngVal)
            s = sngVal.ToString(sFormat)
            Dim cSize As SizeF
            cSize = Gr.MeasureString(s, cLabel.cFont)
            SetPos(cSize, s, cLabel.nPosNum, sngX, sngY)
            Using cBrush As New SolidBrush(cLabel.tColor)
                Gr.DrawString(s, _
                                   cLabel.cFont, _
                                   cBrush, _
                                   sngX + cLabel.sngPixelMoveX, sngY + cLabel.sngPixelMoveY)
            End Using
            sngVal = sngVal + m_cYScale.sngStep
            s = sngVal.ToString(sFormat)
            sngVal = Single.Parse(s)
            If m_cYScale.sngMin < m_cYScale.sngMax Then
                If sngVal > m_cYScale.sngMax Then Exit Do
            Else
                If sngVal < m_cYScale.sngMax Then Exit Do
            End If
        Loop
    End Sub
    ''' <summary>
    ''' Draws every label except the tick labels; how each label is placed depends on whether the
    ''' plot rectangle is locked.
    ''' </summary>
    Private Sub DrawLabel(ByVal Gr As Graphics)
        'ラベル描画
        Dim s As String
        Dim sg As SizeF

        'plotRect固定参照でなければその他のラベルを描画
        If m_blnPlotRect_LockLTRB = False Then
            ' Unlocked: each label whose key does not begin with MEMORI is positioned by
            ' DrawString from its percentages and anchor.
            For Each cLabel As clsLabelWithPos In m_cLabels.GetValueList
                'メモリを排除。外で描画
                If cLabel.sKey.IndexOf("MEMORI") = 0 Then
                Else
                    '描画点を決定（描画エリアに対して左上から)
                    '位置(4種：描画EをX,Y軸の交点、描画Eのmargin+padding+PlotRectで決定、%決定)
                    DrawString(Gr, cLabel)
                End If
            Next
        Else
            ' Locked: only the keys listed below are drawn, placed against m_tPlotRect without the
            ' m_tRectVisible offset; any other key is skipped.
            For Each cLabel As clsLabelWithPos In m_cLabels.GetValueList
                'plotRect固定参照の場合は各ラベルとも位置が可変
                s = cLabel.sKey
                Select Case s
                    Case "X"
                        ' Centred under the plot box, one text height below its bottom edge.
                        ' Example: left 60, width 430, text width 100 gives X = 60 + 165 = 225.
                        sg = Gr.MeasureString(cLabel.sText, cLabel.cFont)
                        'ここから
                        '描画開始座標算出
                        'X座標→数式でグラフエリア中央
                        Dim sngX As Single
                        sngX = m_tPlotRect.Left + (m_tPlotRect.Width - sg.Width) / 2
                        Dim sngY As Single
                        'Y座標→数式上部軸ラベル部に描画
                        sngY = m_tPlotRect.Top + m_tPlotRect.Height + sg.Height * 1.0

                        'ダミー描画
                        Using cBrush As New SolidBrush(cLabel.tColor)
                            Gr.DrawString(cLabel.sText, _
                                               cLabel.cFont, _
                                               cBrush, _
                                               sngX, _
                                               sngY)
                        End Using

                    'ここまで
                    Case "Y"
                        '数式に変化(VB.net 向け。不明な場合VB6へ)
                        Dim s2 As String = cLabel.sText
                        ' The text must contain "(": the part before it is stacked one character
                        ' per row, and the part from "(" on becomes the last row.
                        s2 = s2.Substring(0, cLabel.sText.IndexOf("("c))
                        ' Arrays hold one slot per character plus one for the bracketed tail;
                        ' "ABC(V)" gives the four pieces A, B, C and (V).
                        Dim cStrings(s2.Length) As String
                        Dim sngSizeWTAll(s2.Length) As Single
                        Dim sngSpaceX(s2.Length) As Single
                        ' The loop bound Length - 2 covers only the single characters, and the
                        ' tail is measured separately.
                        For n As Integer = 0 To cStrings.Length - 2
                            cStrings(n) = s2.Substring(n, 1)
                            sngSizeWTAll(n) = Gr.MeasureString(cStrings(n), cLabel.cFont).Width

                        Next n
                        '丸の部分
                        cStrings(cStrings.Length - 1) = cLabel.sText.Substring(cLabel.sText.IndexOf("("c))
                        ' Widths are measured per piece so each one can be centred.
                        sngSizeWTAll(cStrings.Length - 1) = Gr.MeasureString(cStrings(cStrings.Length - 1), cLabel.cFont).Width
                        For n As Integer = 0 To cStrings.Length - 1
                            ' Each piece is centred against the width of the first character.
                            sngSpaceX(n) = (sngSizeWTAll(0) - sngSizeWTAll(n)) / 2
                        Next
                        Dim sgLL As SizeF = Gr.MeasureString(cLabel.sText, cLabel.cFont)
                        ' The row pitch is the text's whole horizontal width divided among the
                        ' pieces, so the column is as tall as the text is wide.
                        Dim sngSizeW As Single = sgLL.Width / cStrings.Length
                        ' A quarter of the text height is used as the column's left margin.
                        Dim sngSizeH As Single = sgLL.Height / 4

                        ' Starts the column so its total length, the text width, is centred on the
                        ' plot box height.
                        Dim sngY As Single = m_tPlotRect.Top + (m_tPlotRect.Height - sgLL.Width) / 2
                        For n As Integer = 0 To cStrings.Length - 1
                            Using cBrush As New SolidBrush(cLabel.tColor)
                                ' Piece n is drawn n rows down, shifted right by its centring
                                ' offset.
                                Gr.DrawString(cStrings(n), _
                                               cLabel.cFont, _
                                               cBrush, _
                                               sngSizeH + sngSpaceX(n), _
                                               sngY + sngSizeW * n)
                            End Using

                        Next n
                        '数式に変化
                    Case "OPT_OPEN"                          '数式に変化(VB.net 向け不明な場合VB6へ)
                        'ダミー描画
                        Dim sg2 As SizeF = Gr.MeasureString(cLabel.sText, cLabel.cFont)
                        Dim sngXs As Single
                        Dim sngYs As Single
                        sngXs = 0
                        sngYs = 0
                        ' Rotated by nDegree around the origin of the drawing area, anchored with
                        ' nPosNum.
                        DrawString(Gr, cLabel, cLabel.nPosNum, sngXs, sngYs, cLabel.nDegree)
                    'ここまで
                    Case "OPT_CLOSE"
                        'ダミー描画
                        Dim sg2 As SizeF = Gr.MeasureString(cLabel.sText, cLabel.cFont)
                        Dim sngXs As Single
                        Dim sngYs As Single
                        sngXs = 0
                        ' Centres the text vertically in the lower half of the plot box: top 20,
                        ' height 340 and text height 12 give 20 + 170 + 79 = 269.
                        sngYs = m_tPlotRect.Top + m_tPlotRect.Height / 2 + (m_tPlotRect.Height / 2 - sg2.Height) / 2
                        DrawString(Gr, cLabel, cLabel.nPosNum, sngXs, sngYs, cLabel.nDegree)
                    Case "TITLE_TOP"
                        '上軸上を描画開始座標
                        Dim sg2 As SizeF = Gr.MeasureString(cLabel.sText, cLabel.cFont)
                        Dim sngXs As Single
                        Dim sngYs As Single
                        sngXs = m_tPlotRect.Left
                        ' Left-aligned with the plot box, one text height above its top edge.
                        sngYs = m_tPlotRect.Top - sg2.Height
                        'ダミー描画
                        Using cBrush As New SolidBrush(cLabel.tColor)
                            Gr.DrawString(cLabel.sText, _
                                               cLabel.cFont, _
                                               cBrush, _
                                               sngXs, _
                                               sngYs)
                        End Using
                    Case "TITLE_BOTTOM"
                        '下軸下を描画開始座標
                        Dim sg2 As SizeF = Gr.MeasureString(cLabel.sText, cLabel.cFont)
                        Dim sngXs As Single
                        Dim sngYs As Single
                        ' Right-aligned with the plot box, 1.3 text heights below its bottom edge.
                        sngXs = m_tPlotRect.Left + m_tPlotRect.Width - sg2.Width
                        sngYs = m_tPlotRect.Top + m_tPlotRect.Height + sg2.Height * 1.3
                        'ダミー描画
                        Using cBrush As New SolidBrush(cLabel.tColor)
                            Gr.DrawString(cLabel.sText, _
                                               cLabel.cFont, _
                                               cBrush, _
                                               sngXs, _
                                               sngYs)
                        End Using
                End Select
            Next
        End If
    End Sub
    ''' <summary>
    ''' Finds the anchor from the plot box and the label's percentages, then draws the text
    ''' vertically, horizontally or rotated.
    ''' </summary>
    Private Sub DrawString(ByVal Gr As Graphics, ByVal cLabel As clsLabelWithPos)
        'ラベル描画
        Dim sngX, sngY As Single '描画開始座標
        'プロットエリア内部座標(一定)
        Select Case cLabel.sKey
            ' Y keeps X at the left edge of the visible area and takes only the vertical
            ' percentage.
            Case "Y"
                'tRectVisibleからの座標
                sngX = m_tRectVisible.X
                sngY = m_tRectVisible.Y + m_tPlotRect.Y + m_tPlotRect.Height * cLabel.sngPosPerY / 100
            ' Example: plot X 40, width 320 and PosPerX 50 give X = 40 + 160 = 200.
            Case "X"
                'tRectVisibleからの座標
                sngX = m_tRectVisible.X + m_tPlotRect.X + m_tPlotRect.Width * cLabel.sngPosPerX / 100
                ' The X label's anchor starts at the bottom edge of the visible area; nPosNum and
                ' the pixel offsets must move it up into view.
                sngY = m_tRectVisible.Y + m_tRectVisible.Height '描画エリア(clsMyGraph)の範囲外(後続で修正)
            Case Else
                '左上からの座標
                sngX = m_tRectVisible.X + m_tPlotRect.X + m_tPlotRect.Width * cLabel.sngPosPerX / 100
                ' Other keys take both coordinates as percentages of the plot box.
                sngY = m_tRectVisible.Y + m_tPlotRect.Y + m_tPlotRect.Height * cLabel.sngPosPerY / 100
        End Select
        'プロットエリア内部座標(可変)
        '描画
        If cLabel.nDegree = 0 Then
            ' Vertical text is measured in horizontal layout, so the nine-way offsets are computed
            ' from a zero origin and then swapped between the axes.
            If cLabel.blnDirectionVertical Then
                Dim sngMoveX, sngMoveY As Single
                sngMoveX = 0
                sngMoveY = 0
                ' Example: a 60x12 measure with nPos 4 gives moves of (-30, -6).
                SetPos(Gr.MeasureString(cLabel.sText, cLabel.cFont), _
                       cLabel.sText, _
                       cLabel.nPosNum, _
                       sngMoveX, _
                       sngMoveY)
                ' The X move goes to Y and the Y move to X, because the measured width runs
                ' downwards in vertical layout; the example becomes (-6, -30).
                sngX = sngX + sngMoveY
                sngY = sngY + sngMoveX
                '縦書き
                Dim cFormat As New StringFormat
                ' DirectionVertical makes GDI+ lay the string out top to bottom.
                cFormat.FormatFlags = StringFormatFlags.DirectionVertical
                Using cBrush As New SolidBrush(cLabel.tColor)
                    Gr.DrawString(cLabel.sText, _
                                               cLabel.cFont, _
                                               cBrush, _
                                               sngX + cLabel.sngPixelMoveX, _
                                               sngY + cLabel.sngPixelMoveY, _
                                               cFormat)
                End Using
            Else

                ' Horizontal text moves straight from the anchor to its top-left corner.
                SetPos(Gr.MeasureString(cLabel.sText, cLabel.cFont), _
                       cLabel.sText, _
                       cLabel.nPosNum, _
                       sngX, _
                       sngY)
                Using cBrush As New SolidBrush(cLabel.tColor)
                    Gr.DrawString(cLabel.sText, _
                                               cLabel.cFont, _
                                               cBrush, _
                                               sngX + cLabel.sngPixelMoveX, _
                                               sngY + cLabel.sngPixelMoveY)
                End Using

            End If
        Else
            '回転して描画
            DrawString(Gr, cLabel, cLabel.nPosNum, sngX + cLabel.sngPixelMoveX, sngY + cLabel.sngPixelMoveY, cLabel.nDegree)
        End If
    End Sub
    ''' <summary>
    ''' Places rotated text so the chosen anchor lands on (sngX, sngY), while keeping any transform
    ''' already on Gr.
    ''' </summary>
    Private Sub DrawString(ByVal Gr As Graphics, ByVal cLabel As clsLabel, ByVal nPos As Integer, ByVal sngX As Single, ByVal sngY As Single, ByVal sngRotate As Single)
        'ラベル描画

        SetPos(Gr.MeasureString(cLabel.sText, cLabel.cFont), _
           cLabel.sText, _
           nPos, _
           sngX, _
           sngY, _
           sngRotate)
        ' The current transform is saved so it can be put back once the text is drawn.
        Dim gState As Drawing2D.Matrix
        gState = Gr.Transform
        ' Resetting before translating and rotating makes the rotation pivot exactly on the
        ' computed start point.
        Gr.ResetTransform()
        Gr.TranslateTransform(sngX, sngY)
        ' Positive angles turn clockwise in screen coordinates.
        Gr.RotateTransform(sngRotate)

        Dim cBrush As New SolidBrush(cLabel.tColor)
        '角度調整
        Dim radian As Double = (sngRotate / 180.0F) * Math.PI
        ' The saved translation is rotated into the new frame, so drawing at (offsetX, offsetY)
        ' reapplies it; with no prior transform both are 0.
        Dim offsetX As Single = CSng(gState.OffsetX * Math.Cos(radian) + gState.OffsetY * Math.Sin(radian))
        Dim offsetY As Single = CSng(-gState.OffsetX * Math.Sin(radian) + gState.OffsetY * Math.Cos(radian))
        Gr.DrawString(cLabel.sText, _
                      cLabel.cFont, _
                      cBrush, _
                      offsetX, _
                      offsetY)
        ' The transform is cleared and then restored, so later drawing on Gr is unaffected.
        Gr.ResetTransform()
        cBrush.Dispose()
        Gr.Transform = gState
    End Sub

#Region "マーク"
    ''' <summary>
    ''' The buffer calls receive the previous mark positions first and the current ones after, and
    ''' then current becomes previous, so the next call gets this call's positions as its previous
    ''' ones.
    ''' </summary>
    Private Sub DrawMoniMark(ByVal Gr As Graphics)
        ' Must run before the pre-cut at the new positions, which reads the bitmap at those
        ' points.
        m_cLines.MoniMarkImageCutBufPaste(nLastMoniGX, nLastMoniGY)
        'ラインと同時に書く時は３枚の代わりにLineBufを使う

        '点を書く
        '外郭を再欠き
        m_cLines.DrawMoniMarkPreCut(nCurrMoniGX, nCurrMoniGY)
        '全ラインを書き
        m_cLines.DrawMoniMark(Gr)

        ' Shifts the current monitor pixels into the previous ones for the next call.
        CurrentMoniGxyToLastMoniGxy()
    End Sub

#End Region


#Region "描画基本処理"

#Region "ライン関連描画処理"
    '描画例により書き方を変更
    Private Sub DrawLinePart(ByVal Gr As Graphics)
        'ラインと同時に書く時は３枚の代わりにLineBufを使う
        m_cLines.MoniMarkImageCutBufPaste(nLastMoniGX, nLastMoniGY)
        ' The previous end marks are handled before the new segment is drawn over that area.
        m_cLines.LineEndMarkImageCutBufPaste(nLastGX, nLastGY)
        ' Each line gets a single segment from its stored previous pixel to its newly converted
        ' one.
        m_cLines.DrawLinePart(Gr, nLastGX, nLastGY, nCurrGX, nCurrGY)
        m_cLines.LineEndMarkImageCutBufPreCut(nCurrGX, nCurrGY)
        ' The end marks are drawn at the new current positions.
        m_cLines.DrawLineEndMark(Gr)
        '前の線は戻す
        CurrentGxyToLastGxy()
    End Sub
    ''' <summary>
    ''' Draws the samples from nPreEndPoint to m_nEndPoint for every line, continuing from each
    ''' line's stored previous pixel.
    ''' </summary>
    Private Sub DrawLineMath(ByVal Gr As Graphics)
        'ラインと同時に書く時は３枚の代わりにLineBufを使う
        m_cLines.MoniMarkImageCutBufPaste(nLastMoniGX, nLastMoniGY)
        ' The end marks at the old last pixels are handled before new lines are drawn over them.
        m_cLines.LineEndMarkImageCutBufPaste(nLastGX, nLastGY)
        '各ラインを書き
        For Each cLine As clsLine In m_cLines.GetValueList

            ' The per-line overload also advances the previous pixels as it goes.
            DrawLineMath(Gr, cLine)
        Next
        ' After the loop, the current pixels hold the last point of each line, so the end marks go
        ' there.
        m_cLines.LineEndMarkImageCutBufPreCut(nCurrGX, nCurrGY)
        m_cLines.DrawLineEndMark(Gr)

    End Sub

    ''' <summary>
    ''' Full redraw of every data line from m_nStartPoint to m_nEndPoint, clipped to the plot box.
    ''' </summary>
    Private Sub DrawLineAll(ByVal Gr As Graphics)
        'ラインと同時に書く時は３枚の代わりにLineBufを使う
        Dim r As New Rectangle
        With r
            .X = m_tRectVisible.X + m_tPlotRect.X
            .Y = m_tRectVisible.Y + m_tPlotRect.Y
            .Width = m_tPlotRect.Width
            .Height = m_tPlotRect.Height
        End With
        ' Clipping keeps points outside the scale from drawing over the margins and labels.
        Gr.SetClip(r)
        ' These run before any line is drawn; in nAll and nSetting modes DrawGraphBase has just
        ' cleared the bitmap.
        m_cLines.MoniMarkImageCutBufPasteCancel()
        m_cLines.LineEndMarkImageCutBufPasteCancel()

        '各ラインを書き
        For Each cLine As clsLine In m_cLines.GetValueList
            ' Each line clears and rebuilds its own previous and current pixels from the start of
            ' its range.
            DrawLineAll(Gr, cLine)
        Next
        ' The end marks go to the last point each line reached.
        m_cLines.LineEndMarkImageCutBufPreCut(nCurrGX, nCurrGY)
        m_cLines.DrawLineEndMark(Gr)
        ' The clip is removed so later drawing on this Graphics is unaffected.
        Gr.ResetClip()
    End Sub
    '単一ラインの描画処理
    Private Sub DrawLineMath(ByVal Gr As Graphics, ByVal cLine As clsLine)
        'まず既存線描画
        Dim nIndex As Integer = cLine.nIndex
        ' nIndex selects the pixel arrays and the channel mapping, so it must lie within 0 To
        ' m_mNumOfLine.
        Dim sngX As Single
        Dim sngY As Single
        ' An empty range (nPreEndPoint above m_nEndPoint) draws nothing and leaves sngX and sngY
        ' at 0.
        For n As Integer = nPreEndPoint To m_nEndPoint
            '座標変換
            m_cDatas.GetValueByIndex(m_cChs(nIndex).nXCh, n, sngX)
            m_cDatas.GetValueByIndex(m_cChs(nIndex).nYCh, n, sngY)
            ' The converted point goes straight into the current pixel arrays shared with the
            ' end-mark calls.
            GetPointFromPhysic(sngX, sngY, nCurrGX(nIndex), nCurrGY(nIndex))
            '無効データである場合
            If GetInvalidPoint(nCurrGX(nIndex), nCurrGY(nIndex)) Then
                '無効値の場合、前点のみクリア
                LastGxyClear(nIndex)
            Else
                'データがあれば線を書く
                If GetValidPoint(nLastGX(nIndex), nLastGY(nIndex)) Then
                    ' A segment is drawn only when the previous pixel is valid, so a gap in the
                    ' data breaks the line instead of bridging it.
                    cLine.DrawLine(Gr, nLastGX(nIndex), nLastGY(nIndex), nCurrGX(nIndex), nCurrGY(nIndex))
                End If

                '最新点にマーク表示
                cLine.DrawMark(Gr, nCurrGX(nIndex), nCurrGY(nIndex))
                ' Only valid points move into the previous slot; an invalid one has already
                ' cleared it.
                CurrentGxyToLastGxy(nIndex)
            End If
        Next
        ' Stores the physical values of the last processed sample.
        ToLastXY(nIndex, sngX, sngY)
    End Sub
    'データ全点書き
    Private Sub DrawLineAll(ByVal Gr As Graphics, ByVal cLine As clsLine)
        'まず既存線描画
        Dim nIndex As Integer = cLine.nIndex
        ' Same pass as DrawLineMath, but over the full start-to-end range and starting with
        ' cleared pixels.
        Dim sngX As Single
        Dim sngY As Single

        '初期化
        Dim sngXarray() As Single
        ' The array starts with one element before the data collection fills it.
        ReDim sngXarray(0)                  'ずっと同じ変数使用のため
        m_cDatas.GetDataArrayByIndex(m_cChs(nIndex).nXCh, sngXarray)

        Dim sngYarray() As Single
        ReDim sngYarray(0)               'ずっと同じ変数使用のため
        m_cDatas.GetDataArrayByIndex(m_cChs(nIndex).nYCh, sngYarray)

        ' Clearing both pixel slots keeps the first point from joining a pixel left over from
        ' earlier drawing.
        CurrentGxyClear(nIndex)
        LastGxyClear(nIndex)

        ' m_nStartPoint and m_nEndPoint must lie within both arrays; an end of -1 draws nothing.
        For n As Integer = m_nStartPoint To m_nEndPoint
            '座標変換
            sngX = sngXarray(n)
            sngY = sngYarray(n)

            ' Holes or failed conversions give -1 and break the line at that sample.
            GetPointFromPhysic(sngX, sngY, nCurrGX(nIndex), nCurrGY(nIndex))
            '無効データである場合
            If GetInvalidPoint(nCurrGX(nIndex), nCurrGY(nIndex)) Then
                '無効値の場合、前点のみクリア
                LastGxyClear(nIndex)
            Else
                'データがあれば線を書く
                If GetValidPoint(nLastGX(nIndex), nLastGY(nIndex)) Then
                    cLine.DrawLine(Gr, _
                                    nLastGX(nIndex), _
                                    nLastGY(nIndex), _
                                    nCurrGX(nIndex), _
                                    nCurrGY(nIndex))
                End If
                '最新点にマーク表示
                cLine.DrawMark(Gr, nCurrGX(nIndex), nCurrGY(nIndex))
                ' Each valid point becomes the start of the next segment.
                CurrentGxyToLastGxy(nIndex)
            End If
        Next
        ' With an empty range the stored values are 0, because sngX and sngY were never assigned.
        ToLastXY(nIndex, sngX, sngY)

    End Sub


#Region "Draw上位(Moni)"
    ''' <summary>
    ''' Draws every reference line over its full stored data, clipped to the plot box, using the
    ''' separate reference pixel arrays.
    ''' </summary>
    Private Sub DrawLineAll_Ref(ByVal Gr As Graphics)
        'ラインと同時に書く時は３枚の代わりにLineBufを使う
        Dim r As New Rectangle
        With r
            .X = m_tRectVisible.X + m_tPlotRect.X
            .Y = m_tRectVisible.Y + m_tPlotRect.Y
            .Width = m_tPlotRect.Width
            .Height = m_tPlotRect.Height
        End With
        ' Same clipping rectangle as the data lines.
        Gr.SetClip(r)
        ' Runs before the reference lines are drawn.
        m_cRefLines.MoniMarkImageCutBufPasteCancel()
        m_cRefLines.LineEndMarkImageCutBufPasteCancel()

        '各ラインを書き

        For Each cLine As clsLine In m_cRefLines.GetValueList
            ' Each reference line draws all of its samples; m_nStartPoint and m_nEndPoint do not
            ' apply.
            DrawLineAll_Ref(Gr, cLine)
        Next
        ' The end marks go to the last valid-or-cleared pixel of each reference line.
        m_cRefLines.LineEndMarkImageCutBufPreCut(nCurrGX_Ref, nCurrGY_Ref)
        m_cRefLines.DrawLineEndMark(Gr)

    End Sub
    '単一ラインの描画処理
    'データ全点書き
    Private Sub DrawLineAll_Ref(ByVal Gr As Graphics, ByVal cLine As clsLine)
        'まず既存線描画
        Dim sngX As Single
        ' Only the reference collections, channels and pixel arrays are used, so the data lines'
        ' state is not touched.
        Dim sngY As Single
        Dim nIndex As Integer = cLine.nIndex

        '初期化
        Dim sngXarray() As Single
        ReDim sngXarray(0)                  'ずっと同じ変数使用のため
        m_cRefDatas.GetDataArrayByIndex(m_cRefChs(nIndex).nXCh, sngXarray)

        Dim sngYarray() As Single
        ReDim sngYarray(0)               'ずっと同じ変数使用のため
        m_cRefDatas.GetDataArrayByIndex(m_cRefChs(nIndex).nYCh, sngYarray)

        ' The point count comes from the X channel, and the Y array must be at least that long.
        Dim nNumOfData As Integer = m_cRefDatas.GetNumOfDataByKey(m_cRefChs(nIndex).nXCh)


        ' Reset so the first sample starts a fresh segment.
        CurrentGxyClear_Ref(nIndex)
        LastGxyClear_Ref(nIndex)
        ' The counter starts at -1 and is incremented before the test, so it visits indices 0 to
        ' nNumOfData - 1 and exits at once when there are no points.
        Dim n As Integer = -1
        Do
            n = n + 1
            If n = nNumOfData Then Exit Do
            '座標変換
            sngX = sngXarray(n)
            sngY = sngYarray(n)
            GetPointFromPhysic(sngX, sngY, nCurrGX_Ref(nIndex), nCurrGY_Ref(nIndex))
            '無効データである場合
            If GetInvalidPoint(nCurrGX_Ref(nIndex), nCurrGY_Ref(nIndex)) Then
                '無効値の場合、前点のみクリア
                LastGxyClear_Ref(nIndex)
            Else
                'データがあれば線を書く
                If GetValidPoint(nLastGX_Ref(nIndex), nLastGY_Ref(nIndex)) Then
                    ' As with the data lines, a segment needs a valid previous pixel.
                    cLine.DrawLine(Gr, nLastGX_Ref(nIndex), nLastGY_Ref(nIndex), nCurrGX_Ref(nIndex), nCurrGY_Ref(nIndex))
                End If
                '最新点にマーク表示
                cLine.DrawMark(Gr, nCurrGX_Ref(nIndex), nCurrGY_Ref(nIndex))
                ' The current pixel becomes the previous one only for valid points.
                CurrentGxyToLastGxy_Ref(nIndex)
            End If
        Loop
    End Sub


#End Region


#Region "ライン保持・クリア（前・現在点保持）"

    'ラインの変数の種類
    '（１）物理単位変数
    '（２）描画エリア座標変数
    Private Sub ToLastXY(ByVal sngX() As Single, ByVal sngY() As Single)
        ' sngLastX and sngLastY hold the previous sample's physical values.
        For i As Integer = 0 To m_mNumOfLine
            ' Copies the value at index i of both arrays for each line.
            ToLastXY(i, sngX, sngY)
        Next
    End Sub
    ''' <summary>
    ''' Stores one line's values taken from arrays indexed by line number.
    ''' </summary>
    Private Sub ToLastXY(ByVal nIndex As Integer, ByVal sngX() As Single, ByVal sngY() As Single)
        sngLastX(nIndex) = sngX(nIndex)
        sngLastY(nIndex) = sngY(nIndex)
    End Sub
    ''' <summary>
    ''' Stores one line's values given directly as scalars.
    ''' </summary>
    Private Sub ToLastXY(ByVal nIndex As Integer, ByVal sngX As Single, ByVal sngY As Single)
        sngLastX(nIndex) = sngX
        sngLastY(nIndex) = sngY
    End Sub

    '現在点のクリア
    Private Sub CurrentGxyClear()
        ' Marks every line's current pixel invalid.
        For i As Integer = 0 To m_mNumOfLine
            CurrentGxyClear(i)
        Next i
    End Sub
    '現在点のクリア
    Private Sub CurrentGxyClear(ByVal nIndex As Integer)
        ' -1 on both axes is the invalid marker tested by GetValidPoint and GetInvalidPoint.
        nCurrGX(nIndex) = -1
        nCurrGY(nIndex) = -1
    End Sub

    '前点のクリア
    Private Sub LastGxyClear()
        For i As Integer = 0 To m_mNumOfLine
            LastGxyClear(i)
        Next i
    End Sub
    '前点のクリア
    Private Sub LastGxyClear(ByVal nIndex As Integer)
        ' With the previous pixel invalid, the next valid point draws a mark but no connecting
        ' segment.
        nLastGX(nIndex) = -1
        nLastGY(nIndex) = -1
    End Sub

    '現在点を前点へ
    Private Sub CurrentGxyToLastGxy()
        For i As Integer = 0 To m_mNumOfLine
            CurrentGxyToLastGxy(i)
        Next i
    End Sub
    '1回分のシフト
    Private Sub CurrentGxyToLastGxy(ByVal nIndex As Integer)
        ' Copies the current pixel, valid or not, into the previous slot.
        nLastGX(nIndex) = nCurrGX(nIndex)
        nLastGY(nIndex) = nCurrGY(nIndex)
    End Sub

    '現在点のクリア
    Private Sub CurrentMoniGxyClear()
        For i As Integer = 0 To m_mNumOfLine
            CurrentMoniGxyClear(i)
        Next i
    End Sub
    '現在点のクリア
    Private Sub CurrentMoniGxyClear(ByVal nIndex As Integer)
        ' Monitor pixels use their own arrays, separate from the line pixels.
        nCurrMoniGX(nIndex) = -1
        nCurrMoniGY(nIndex) = -1
    End Sub

    '前点のクリア
    Private Sub LastMoniGxyClear()
        For i As Integer = 0 To m_mNumOfLine
            LastMoniGxyClear(i)
        Next i
    End Sub
    '前点のクリア
    Private Sub LastMoniGxyClear(ByVal Index As Integer)
        ' Marks the previous monitor position as absent for this line.
        nLastMoniGX(Index) = -1
        nLastMoniGY(Index) = -1
    End Sub
    '現在点を前点へ
    Private Sub CurrentMoniGxyToLastMoniGxy()
        For i As Integer = 0 To m_mNumOfLine
            CurrentMoniGxyToLastMoniGxy(i)
        Next i
    End Sub
    '1回分のシフト
    Private Sub CurrentMoniGxyToLastMoniGxy(ByVal nIndex As Integer)
        ' Shifts the current monitor pixel into the previous one.
        nLastMoniGX(nIndex) = nCurrMoniGX(nIndex)
        nLastMoniGY(nIndex) = nCurrMoniGY(nIndex)
    End Sub


#End Region

#End Region

    ''' <summary>
    ''' Loops over the reference lines using the reference upper index.
    ''' </summary>
    Private Sub CurrentGxyClear_Ref()
        For i As Integer = 0 To m_mRefNumOfLine
            CurrentGxyClear_Ref(i)
        Next i
    End Sub
    '現在点のクリア
    Private Sub CurrentGxyClear_Ref(ByVal nIndex As Integer)
        ' Invalid marker for the current reference pixel.
        nCurrGX_Ref(nIndex) = -1
        nCurrGY_Ref(nIndex) = -1
    End Sub
    '前点のクリア
    Private Sub LastGxyClear_Ref()
        For i As Integer = 0 To m_mRefNumOfLine
            LastGxyClear_Ref(i)
        Next i
    End Sub
    '前点のクリア
    Private Sub LastGxyClear_Ref(ByVal nIndex As Integer)
        nLastGX_Ref(nIndex) = -1
        nLastGY_Ref(nIndex) = -1
    End Sub
    '現在点を前点へ
    Private Sub CurrentGxyToLastGxy_Ref(ByVal nIndex As Integer)
        ' Shift for a single reference line, used after each valid point.
        nLastGX_Ref(nIndex) = nCurrGX_Ref(nIndex)
        nLastGY_Ref(nIndex) = nCurrGY_Ref(nIndex)
    End Sub
    ''' <summary>
    ''' True only when both coordinates differ from -1; this is the exact opposite of
    ''' GetInvalidPoint.
    ''' </summary>
    Private Function GetValidPoint(ByVal nX As Integer, ByVal nY As Integer) As Boolean
        If nX <> -1 AndAlso nY <> -1 Then
            '有効データの場合、
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' True when either coordinate is -1, for example (120, -1) from a Y hole.
    ''' </summary>
    Private Function GetInvalidPoint(ByVal nX As Integer, ByVal nY As Integer) As Boolean
        '無効データである場合
        If nX = -1 OrElse nY = -1 Then
            '線を書かない
            Return True
        Else
            Return False
        End If
    End Function

    '最大最小取得ルーチン
    Private Function GetMax(ByVal sngMax As Single, _
                               ByVal sngXY() As Single) As Single
        ' Starts from the supplied value and skips holes. Example: seed Single.MinValue with {3,
        ' hole, 7} gives 7. An empty array, or one with only holes, returns the seed unchanged.
        For Each f As Single In sngXY
            If f <> m_sngHoleData Then
                sngMax = Math.Max(sngMax, f)
            End If
        Next
        Return sngMax
    End Function
    ''' <summary>
    ''' Mirror image of the seeded maximum; holes are skipped and the seed survives an empty input.
    ''' </summary>
    Private Function GetMin(ByVal sngMin As Single, _
                               ByVal sngXY() As Single) As Single
        For Each f As Single In sngXY
            If f <> m_sngHoleData Then
                sngMin = Math.Min(sngMin, f)
            End If
        Next
        Return sngMin

    End Function
    ''' <summary>
    ''' Unseeded form: empty or all-hole input returns Single.MinValue, which CheckScale reads as no
    ''' data.
    ''' </summary>
    Private Function GetMax(ByVal sngXY() As Single) As Single
        Dim sngMax As Single = Single.MinValue
        For Each f As Single In sngXY
            If f <> m_sngHoleData Then
                sngMax = Math.Max(sngMax, f)
            End If
        Next
        Return sngMax
    End Function
    ''' <summary>
    ''' Unseeded minimum: empty or all-hole input returns Single.MaxValue.
    ''' </summary>
    Private Function GetMin(ByVal sngXY() As Single) As Single
        Dim sngMin As Single = Single.MaxValue
        For Each f As Single In sngXY
            If f <> m_sngHoleData Then
                sngMin = Math.Min(sngMin, f)
            End If
        Next
        Return sngMin
    End Function
#End Region
#Region "印刷用（スクロール面積を超えて表示される場合に必要）"
    ''' <summary>
    ''' Printing sequence: PrSetRect, then PrDraw, then PrResetRect; the rectangle set here is used
    ''' only until PrResetRect or the next Paint resets it.
    ''' </summary>
    Public Sub PrSetRect(ByVal VisibleClip As Rectangle)
        '印刷
        '印刷用：描画エリアを設定(スクロール関連バグ)
        m_tRectVisible = VisibleClip
        ' The plot box is recomputed for the print rectangle using the current lock mode.
        SetPlotRect()
    End Sub
    ''' <summary>
    ''' Gives explicit pixel margins around the print rectangle, whatever the lock flag says.
    ''' </summary>
    Public Sub PrSetRect(ByVal Gr As Graphics, _
                         ByVal VisibleClip As Rectangle, _
                         ByVal nLeft As Integer, _
                         ByVal nTop As Integer, _
                         ByVal nRight As Integer, _
                         ByVal nBottom As Integer)
        '印刷からフォーム描画(Exports)用：描画エリアを設定(スクロール関連バグ)
        m_tRectVisible = VisibleClip
        ' Margins of 60, 20, 10 and 40 on a 500x400 rectangle give a 430x340 plot box.
        SetPlotRect(Gr, nLeft, nTop, nRight, nBottom)
    End Sub
    ''' <summary>
    ''' Draws straight onto the caller's Graphics without the bitmap, end marks or monitor marks, so
    ''' the result does not depend on screen state.
    ''' </summary>
    Public Sub PrDraw(ByVal Gr As Graphics)
        '****印刷用****
        m_cXScale = m_cXAxis.cScale
        m_cYScale = m_cYAxis.cScale

        ' Same order as a full redraw: background, tick labels, labels, then lines.
        DrawGraphBase(Gr)
        DrawAxisMemoriLabel(Gr)
        DrawLabel(Gr)

        Dim r As New Rectangle
        With r
            .X = m_tRectVisible.X + m_tPlotRect.X
            .Y = m_tRectVisible.Y + m_tPlotRect.Y
            .Width = m_tPlotRect.Width
            .Height = m_tPlotRect.Height
        End With
        ' Lines are clipped to the plot box within the print rectangle.
        Gr.SetClip(r)
        Dim cRect As New Rectangle
        '前回のデータ
        Dim cLine As clsLine
        ' DrawLineAll_Ref and DrawLineAll write the shared pixel arrays, so after printing those
        ' arrays hold print coordinates until the next full redraw.
        For Each cLine In m_cRefLines.GetValueList
            DrawLineAll_Ref(Gr, cLine)
        Next
        ' Data lines use the current m_nStartPoint to m_nEndPoint range.
        For Each cLine In m_cLines.GetValueList
            DrawLineAll(Gr, cLine)
        Next
        ' The clip is removed so the caller's later drawing is unaffected.
        Gr.ResetClip()

    End Sub

    ''' <summary>
    ''' Restores the on-screen rectangle and plot box after printing.
    ''' </summary>
    Public Sub PrResetRect()
        '描画エリアを設定(スクロール関連バグ)
        m_tRectVisible = pictGraph.ClientRectangle
        SetPlotRect()
    End Sub

    '*********************未使用と思われる処理***************************
    '印刷：未使用と思われる
    'Drawing.Point構造体 pnt（サイズと同じ）に代入する。

    'データ全点書き
    Private Sub DrawLineAll_Printer(ByVal Gr As Graphics, ByVal cLine As clsLine)
        'まず既存線描画
        Dim nIndex As Integer = cLine.nIndex

        'データ配列
        '初期化
        Dim sngXarray() As Single
        ' Buffers each unbroken run of valid points and draws it as one polyline at each gap and
        ' at the end. Example: valid, valid, hole, valid draws a run of two at the hole and a run
        ' of one at the end.
        ReDim sngXarray(0)                  'ずっと同じ変数使用のため
        m_cDatas.GetDataArrayByIndex(m_cChs.Item(nIndex).nXCh, sngXarray)

        Dim sngYarray() As Single
        ReDim sngYarray(0)               'ずっと同じ変数使用のため
        m_cDatas.GetDataArrayByIndex(m_cChs.Item(nIndex).nYCh, sngYarray)

        'ラインコレクション
        CurrentGxyClear(nIndex)
        LastGxyClear(nIndex)
        ' -1 means the current run is empty.
        Dim nPc As Integer = -1
        ' The buffer is sized for the whole data set, so a run can never exceed it.
        Dim pnt(m_cDatas.GetNumOfData - 1) As Point
        ' Uses the same start-to-end range as DrawLineAll.
        For n As Integer = m_nStartPoint To m_nEndPoint
            '座標変換
            GetPointFromPhysic(sngXarray(n), sngYarray(n), _
                               nCurrGX(nIndex), nCurrGY(nIndex))
            '無効データである場合
            If GetInvalidPoint(nCurrGX(nIndex), nCurrGY(nIndex)) Then
                '無効値の場合
                If nPc = -1 Then
                    '無効値の場合、書かずに次点処理へ
                Else
                    'ここまでの連続データを書き
                    ReDim Preserve pnt(nPc)
                    ' The buffer is trimmed to the run's length before it is drawn.
                    cLine.DrawLine_Printer(Gr, pnt)
                End If
                '新連続データ
                nPc = -1                  'インデックス
                '新pnt配列に振り替え
                ReDim pnt(m_cDatas.GetNumOfData - 1)

            Else
                'データがあればバッファへ追加
                nPc = nPc + 1
                ' Valid points are appended to the run and also get a mark.
                pnt(nPc).X = nCurrGX(nIndex)
                pnt(nPc).Y = nCurrGY(nIndex)
                '最新点にマーク表示
                cLine.DrawMark(Gr, nCurrGX(nIndex), nCurrGY(nIndex))
            End If

        Next
        ' Flushes the final run if the data did not end with a gap.
        If nPc = -1 Then
            '連続データなし
        Else
            'ここまでの連続データを書き
            ReDim Preserve pnt(nPc)
            cLine.DrawLine_Printer(Gr, pnt)
        End If
    End Sub

#End Region

End Class
'Printer用
Partial Public Class uctlMyGraph
#Region "描画PrCompare処理"

    '印刷：未使用と思われる
    'Drawing.Point構造体 pnt（サイズと同じ）に代入する。

    'データ全点書き
    Private Sub DrawLineAll_Ref_Printer(ByVal Gr As Graphics, ByVal cLine As clsLine)
        'まず既存線描画
        Dim nNumOfLine As Integer = 0
        ' This local nNumOfLine is the point index here, not the line count.
        Dim nIndex As Integer = cLine.nIndex

        'データ配列
        '初期化
        Dim sngXarray() As Single
        ReDim sngXarray(0)                  'ずっと同じ変数使用のため
        m_cRefDatas.GetDataArrayByIndex(m_cRefChs(nIndex).nXCh, sngXarray)

        Dim sngYarray() As Single
        ReDim sngYarray(0)               'ずっと同じ変数使用のため
        m_cRefDatas.GetDataArrayByIndex(m_cRefChs(nIndex).nYCh, sngYarray)

        ' The point count comes from the X channel, as in DrawLineAll_Ref.
        Dim nNumOfData As Integer = m_cRefDatas.GetNumOfDataByKey(m_cRefChs(nIndex).nXCh)

        '参照系は次に最初からスタート
        Dim nPc As Integer = -1

        ' Sized to the total reference data count, so a run fits in it.
        Dim pnt(m_cRefDatas.GetNumOfData - 1) As Point
        Do
            ' Reaching the count flushes the open run and ends the loop; with no data it exits at
            ' once with nothing drawn.
            If nNumOfLine = nNumOfData Then
                If nPc = -1 Then
                    '無効値の場合、書かずに次点処理へ
                Else
                    'ここまでの連続データを書き
                    ReDim Preserve pnt(nPc)
                    cLine.DrawLine_Printer(Gr, pnt)
                End If
                Exit Do
            Else
                ' Converts into the shared reference pixel arrays, so a later screen redraw resets
                ' them.
                GetPointFromPhysic(sngXarray(nNumOfLine), _
                                   sngYarray(nNumOfLine), _
                                   nCurrGX_Ref(nIndex), nCurrGY_Ref(nIndex))
                '無効データである場合
                If GetInvalidPoint(nCurrGX_Ref(nIndex), nCurrGY_Ref(nIndex)) Then
                    ' A gap draws the run collected so far and starts a new empty one.
                    If nPc = -1 Then
                        '無効値の場合、書かずに次点処理へ
                    Else
                        'ここまでの連続データを書き
                        ReDim Preserve pnt(nPc)
                        cLine.DrawLine_Printer(Gr, pnt)
                    End If
                    '新連続データ
                    nPc = -1                  'インデックス
                    '新pnt配列に振り替え
                    ReDim pnt(m_cRefDatas.GetNumOfData - 1)
                Else
                    'データがあればバッファへ追加
                    nPc = nPc + 1
                    pnt(nPc).X = nCurrGX_Ref(nIndex)
                    pnt(nPc).Y = nCurrGY_Ref(nIndex)
                    '最新点にマーク表示
                    cLine.DrawMark(Gr, nCurrGX_Ref(nIndex), nCurrGY_Ref(nIndex))
                End If
                ' Moves to the next sample only on the path that did not exit.
                nNumOfLine = nNumOfLine + 1
            End If
        Loop

    End Sub


#End Region
End Class
