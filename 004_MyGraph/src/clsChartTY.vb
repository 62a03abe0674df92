' Draws an XY chart into a shared base bitmap: the plot box, grid and ticks, scale labels, axis
' titles, an explanatory panel below the chart and one curve per line, plus a draggable cursor
' range built from child picture boxes. Values come from the item collection given through cDatas.
' The SetLineData family reads each line's X and Y channels, updates the running maxima and
' minima, asks CheckScale whether an axis scale had to change, and then hands a draw type to Draw,
' which chooses between a full redraw and an incremental one. Incremental drawing depends on
' per-line pixel arrays holding the last and current points, which the nNumOfLine setter sizes.
' Because that setter also gives each new line m_imgBase as its mark source, imgBase must be set
' before nNumOfLine. The scroll monitor draw types keep a copy of the plot area in imgScrollMoni
' between calls and paste it back shifted.
Imports MyData

Public Class clsChartTY
    'ＸＹグラフのクラス

    Protected m_imgScrollMoni As Bitmap
    ''' <summary>
    ''' CheckScale and CheckScale_Moni use this to build a replacement scale from the data extremes,
    ''' the auto flags and the current division count.
    ''' </summary>
    Protected m_cAutoScale As New clsAutoScale
    ''' <summary>
    ''' Every label drawn here goes through SetPos, which adjusts the anchor point by a numeric
    ''' position code before DrawString uses it.
    ''' </summary>
    Protected m_cSetPos As New clsSetPos
    ''' <summary>
    ''' Supplies the numeric format string that both axis-label routines apply to each tick value,
    ''' based on the step's decimal count.
    ''' </summary>
    Protected m_cFormat As New clsFormat

    ''' <summary>
    ''' Draw and PrDraw draw the X scale labels and the X titles only when this value equals
    ''' m_nIndexLast. A chart whose index differs gets no X labels.
    ''' </summary>
    Protected m_nIndex As Integer 'クラス全体用
    Protected m_nIndexLast As Integer
    ''' <summary>
    ''' Only the Left of this rectangle is read: it anchors both Y titles and the left edge of the
    ''' PrDraw clip.
    ''' </summary>
    Protected m_tRectVisible As Rectangle

    ''' <summary>
    ''' Declared WithEvents so that a Resize of the host re-lays the cursor bars. SetInit_Cursor
    ''' adds the six cursor boxes to its Controls, so it must be set before any cursor call.
    ''' </summary>
    Protected WithEvents m_pictGraph As PictureBox
    ''' <summary>
    ''' Draw opens a new Graphics on this bitmap on every call and disposes it at the end. The
    ''' nNumOfLine setter gives each line this bitmap as the source of its mark cut buffers.
    ''' </summary>
    Private m_imgBase As Bitmap
    Private m_cDatas As clsItemCollection

    ''' <summary>
    ''' Leaves m_cLines and m_cChs empty and the per-line pixel arrays unallocated. nNumOfLine must
    ''' therefore be assigned before any method that indexes lines, channels or those arrays.
    ''' </summary>
    Public Sub New()
        'ＸＹグラフのコンストラクター
        'Xのチャンネルは複数を想定しない
        m_nTick = 2
        ' Each axis starts with a fresh clsAxisScale, and the X and Y scale fields take its
        ' cScale. All coordinate conversions, tick loops and label loops read those scale fields.
        m_cXAxis = New clsAxisScale
        m_cXScale = m_cXAxis.cScale
        m_cYAxis = New clsAxisScale
        m_cYScale = m_cYAxis.cScale
        m_tPlotAreaBackColor = Color.White
        m_cLines = New clsLineCollection()
        m_cChs = New clsChCollection()
        m_nNumOfLine = 1
        m_mNumOfLine = 0
        m_tColorTransparent = Color.White
        ' Overrides the field initializer. A value exactly equal to this is a hole: the
        ' conversions map it to -1, and GetMax and GetMin skip it.
        m_sngHoleData = 1.0E+34
        m_nStartPoint = 0
        ' A value of -1 means nothing has been drawn yet. With -1 the DrawLineAll loop from
        ' m_nStartPoint runs zero times, and SetLineDataMass starts its partial draw at index 0.
        m_nEndPoint = -1
        m_tAlarmColor = Color.Red
        m_tStopColor = Color.Magenta
        ' CheckAlarm ignores any sample at or beyond these bounds. It treats an alarm or stop
        ' limit that equals the matching bound as not set.
        m_sngSingleUpper = 1.0E+38
        m_sngSingleLower = -m_sngSingleUpper

        ' Gives six default entries, one per default title. DrawExplanatory draws entries 0 to 2
        ' at the left of the data column and the rest at its right edge.
        m_sExplanatoryData(0) = "チャンネル"
        m_sExplanatoryData(1) = "名前"
        m_sExplanatoryData(2) = "単位"
        m_sExplanatoryData(3) = "モニタ"
        m_sExplanatoryData(4) = "最大"
        m_sExplanatoryData(5) = "最小"

    End Sub

    Public Property nIndex() As Integer
        Get
            Return m_nIndex
        End Get
        Set(ByVal Value As Integer)
            m_nIndex = Value
        End Set
    End Property
    Public WriteOnly Property nIndexLast() As Integer
        Set(ByVal Value As Integer)
            m_nIndexLast = Value
        End Set
    End Property
    Public WriteOnly Property tRectVisible() As Rectangle
        Set(ByVal Value As Rectangle)
            m_tRectVisible = Value
        End Set
    End Property

    Public WriteOnly Property pictGraph() As PictureBox
        Set(ByVal Value As PictureBox)
            m_pictGraph = Value
        End Set
    End Property
    Public WriteOnly Property imgBase() As Bitmap
        Set(ByVal Value As Bitmap)
            m_imgBase = Value
        End Set
    End Property
    Public WriteOnly Property cDatas() As clsItemCollection
        Set(ByVal Value As clsItemCollection)
            m_cDatas = Value
        End Set
    End Property

    ''' <summary>
    ''' Tick length in pixels. DrawGraphBase draws every tick inward from the box edge by this
    ''' amount, on both opposite edges.
    ''' </summary>
    Protected m_nTick As Integer = 2
    Public WriteOnly Property nTick() As Integer
        'ティックの長さ
        Set(ByVal Value As Integer)
            m_nTick = Value
        End Set
    End Property
    ''' <summary>
    ''' The conversions map the scale's min..max onto X..X+Width horizontally and onto
    ''' Top+Height..Top vertically. Fills and clips use Width+1 and Height+1 so the box's right and
    ''' bottom pixels are included.
    ''' </summary>
    Protected m_tRect As Rectangle
    Public Property tRect() As Rectangle
        'メモリ内側プロットエリアの矩形
        Get
            Return m_tRect
        End Get
        Set(ByVal Value As Rectangle)
            m_tRect = Value
        End Set
    End Property
    ''' <summary>
    ''' Full redraws clip to this rectangle while drawing the base, ticks and labels. DrawXLabelSub
    ''' anchors its text at the rectangle's bottom-right corner.
    ''' </summary>
    Protected m_tRectClip As Rectangle
    Public Property tRectClip() As Rectangle
        'クリッピングエリアの矩形
        Get
            Return m_tRectClip
        End Get
        Set(ByVal Value As Rectangle)
            m_tRectClip = Value
        End Set
    End Property
    ''' <summary>
    ''' DrawExplanatory lowers this Height to the height its rows need. The change persists, so a
    ''' later call can keep the panel short or shrink it further, but never taller.
    ''' </summary>
    Protected m_tRectExplanatory As Rectangle
    Public Property tRectExplanatory() As Rectangle
        'Explanatory Ｘの説明部の表示エリアの矩形
        Get
            Return m_tRectExplanatory
        End Get
        Set(ByVal Value As Rectangle)
            m_tRectExplanatory = Value
        End Set
    End Property
    Private m_cXScale As clsScale
    Protected m_cXAxis As New clsAxisScale
    Public Property cXAxis() As clsAxisScale
        'Ｘ軸の情報
        Get
            Return m_cXAxis
        End Get
        Set(ByVal Value As clsAxisScale)
            m_cXAxis = Value
        End Set
    End Property
    Private m_cYScale As clsScale
    Protected m_cYAxis As New clsAxisScale
    Public Property cYAxis() As clsAxisScale
        'Ｙ軸の情報
        Get
            Return m_cYAxis
        End Get
        Set(ByVal Value As clsAxisScale)
            m_cYAxis = Value
        End Set
    End Property
    Protected m_tBoxColor As Color
    Public Property tBoxColor() As Color
        Get
            Return m_tBoxColor
        End Get
        Set(ByVal Value As Color)
            m_tBoxColor = Value
        End Set
    End Property
    Protected m_tTickColor As Color
    Public Property tTickColor() As Color
        'ティックの色
        Get
            Return m_tTickColor
        End Get
        Set(ByVal Value As Color)
            m_tTickColor = Value
        End Set
    End Property
    Protected m_nGridDashStyle As System.Drawing.Drawing2D.DashStyle
    Public Property nGridDashStyle() As System.Drawing.Drawing2D.DashStyle
        'グリッド線の種類
        Get
            Return m_nGridDashStyle
        End Get
        Set(ByVal Value As System.Drawing.Drawing2D.DashStyle)
            m_nGridDashStyle = Value
        End Set
    End Property
    Protected m_tGridColor As Color
    Public Property tGridColor() As Color
        'グリッド線の色
        Get
            Return m_tGridColor
        End Get
        Set(ByVal Value As Color)
            m_tGridColor = Value
        End Set
    End Property
    Protected m_tPlotAreaBackColor As Color = Color.White
    Public Property tPlotAreaBackColor() As Color
        'プロットエリア（プロット領域）の背景色
        Get
            Return m_tPlotAreaBackColor
        End Get
        Set(ByVal Value As Color)
            m_tPlotAreaBackColor = Value
        End Set
    End Property
    Protected m_tOutAreaBackColor As Color
    Public Property tOutAreaBackColor() As Color
        'アウトエリアの背景色
        Get
            Return m_tOutAreaBackColor
        End Get
        Set(ByVal Value As Color)
            m_tOutAreaBackColor = Value
        End Set
    End Property
    ''' <summary>
    ''' The nNumOfLine setter clears and refills this collection with keys 0 to nNumOfLine-1. The
    ''' drawing loops read each line's nIndex to index the pixel arrays and m_cChs.
    ''' </summary>
    Protected m_cLines As New clsLineCollection()
    Public Property cLines() As clsLineCollection
        'Y情報
        Get
            Return m_cLines
        End Get
        Set(ByVal Value As clsLineCollection)
            m_cLines = Value
        End Set
    End Property
    ''' <summary>
    ''' Each entry gives the X and Y channel keys used to read a line's values from m_cDatas. The
    ''' nNumOfLine setter rebuilds these entries, so any custom channel mapping must be applied
    ''' after it runs.
    ''' </summary>
    Protected m_cChs As New clsChCollection()
    Public Property cChs() As clsChCollection
        'Ｙの座標変換情報
        'm_nNumOfLineまたは１で対応
        Get
            Return m_cChs
        End Get
        Set(ByVal Value As clsChCollection)
            m_cChs = Value
        End Set
    End Property
    Protected m_nNumOfLine As Integer = 1
    Protected m_mNumOfLine As Integer = 0
    ''' <summary>
    ''' Assigning this property resets all per-line drawing state as well as the line and channel
    ''' collections. Setting it again in the middle of a session loses the lines' colors, marks and
    ''' channel mapping.
    ''' </summary>
    Public Property nNumOfLine() As Integer
        'Ｙの数
        'INDEXはNLINE-1まで
        Get
            Return m_nNumOfLine
        End Get
        Set(ByVal Value As Integer)
            Dim nCnt1 As Integer
            Dim nLine As clsLine
            Dim nCh As clsCh

            ' m_mNumOfLine is the upper array bound used by the per-line loops. For example,
            ' setting 3 gives bound 2 and arrays with indices 0 to 2.
            m_nNumOfLine = Value
            m_mNumOfLine = m_nNumOfLine - 1

            ' After reallocation, every last and current pixel coordinate is set to -1, the "no
            ' point" marker. As a result, the first segment drawn afterwards starts fresh instead
            ' of joining an old point.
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
            CurrentGxyClear()
            LastGxyClear()

            'ラインの生成
            m_cLines.Clear()
            ' Every new line copies the current transparent color and takes m_imgBase as the
            ' source image for both of its cut buffers. If imgBase is set after this, the lines
            ' keep the earlier value.
            For nCnt1 = 0 To m_mNumOfLine
                nLine = New clsLine
                nLine.tColorTransparent = m_tColorTransparent
                nLine.cMoniMarkImageCutBuf.SourceImage = m_imgBase
                nLine.cLineEndMarkImageCutBuf.SourceImage = m_imgBase
                m_cLines.Add(nCnt1, nLine)
                nLine = Nothing
            Next

            'チャンネルの生成
            m_cChs.Clear()
            ' By default, line i reads both its X and its Y from channel key i.
            For nCnt1 = 0 To m_mNumOfLine
                nCh = New clsCh
                nCh.nIndex = nCnt1
                nCh.nXCh = nCnt1
                nCh.nYCh = nCnt1
                m_cChs.Add(nCnt1, nCh)
                nCh = Nothing
            Next
        End Set
    End Property
    Protected m_tColorTransparent As Color = Color.White
    Public Property tColorTransparent() As Color
        'マークの透過色
        'Ｙのマークとラインエンドマークの透過色は同色とする
        Get
            Return m_tColorTransparent
        End Get
        Set(ByVal Value As Color)
            Dim nLine As clsLine
            ' The new color is pushed to lines that already exist. Lines created later by the
            ' nNumOfLine setter read the field directly.
            m_tColorTransparent = Value

            'ラインエンドマークの透過色を設定する
            For Each nLine In m_cLines.GetValueList
                nLine.tColorTransparent = m_tColorTransparent
            Next
        End Set
    End Property
    Protected m_sngMoniX() As Single
    Public WriteOnly Property sngMoniX() As Single()
        'モニタデータＸ
        Set(ByVal Value As Single())
            m_sngMoniX = Value
        End Set
    End Property
    Protected m_sngMoniY() As Single
    Public WriteOnly Property sngMoniY() As Single()
        'モニタデータＹ
        Set(ByVal Value As Single())
            m_sngMoniY = Value
        End Set
    End Property
    Protected m_sngHoleData As Single = Single.PositiveInfinity
    Public Property sngHoleData() As Single
        'グラフに描画しない異常値
        Get
            Return m_sngHoleData
        End Get
        Set(ByVal Value As Single)
            m_sngHoleData = Value
        End Set
    End Property
    ''' <summary>
    ''' DrawLineAll starts each curve at this index. The scroll draw types convert this sample's X
    ''' to place the saved image, and the cursor index searches begin here.
    ''' </summary>
    Protected m_nStartPoint As Integer = 0
    Public Property nStartPoint() As Integer
        'スクロールグラフの開始インデックス
        'nIndex_CursorEndと同じ値ではない
        Get
            Return m_nStartPoint
        End Get
        Set(ByVal Value As Integer)
            m_nStartPoint = Value
        End Set
    End Property
    ''' <summary>
    ''' SetLineData, SetLineDataMass and SetLineDataAll_NLine set this to the collection's data
    ''' count minus one before drawing. It is the last index that DrawLineAll and DrawLineMass
    ''' convert.
    ''' </summary>
    Protected m_nEndPoint As Integer = -1
    Public Property nEndPoint() As Integer
        'データエンドのインデックス
        Get
            Return m_nEndPoint
        End Get
        Set(ByVal Value As Integer)
            m_nEndPoint = Value
        End Set
    End Property
    ''' <summary>
    ''' The drawing routines look labels up by the keys MEMORI, XLABEL, XLABELSUB, YLABEL, YLABELSUB
    ''' and EXPLANATORY, so the collection must hold each key that a draw path reads.
    ''' </summary>
    Private m_cLabels As New clsLabelCollection()
    Public Property cLabels() As clsLabelCollection
        'ラベルのコレクション
        Get
            Return m_cLabels
        End Get
        Set(ByVal Value As clsLabelCollection)
            m_cLabels = Value
        End Set
    End Property
    Private m_sYTitle As String
    Public WriteOnly Property sYTitle() As String
        'Ｙタイトル
        Set(ByVal Value As String)
            m_sYTitle = Value
        End Set
    End Property
    ''' <summary>
    ''' DrawExplanatory indexes this array up to the last index of the title array. Any replacement
    ''' must have at least as many entries as sExplanatoryTitle.
    ''' </summary>
    Private m_sExplanatoryData(5) As String
    Public Property sExplanatoryData() As String()
        'トレンドのＹ説明部の要素データ
        Get
            Return m_sExplanatoryData
        End Get
        Set(ByVal Value As String())
            m_sExplanatoryData = Value
        End Set
    End Property
    ''' <summary>
    ''' Only element 0 is read, and only for the monitor graph type. Its value selects the pair of
    ''' alarm images.
    ''' </summary>
    Private m_shortExplanatoryFlag() As Short
    Public Property shortExplanatoryFlag() As Short()
        'トレンドのＹ説明部のアラームフラグデータ
        Get
            Return m_shortExplanatoryFlag
        End Get
        Set(ByVal Value As Short())
            m_shortExplanatoryFlag = Value
        End Set
    End Property
    ''' <summary>
    ''' DrawExplanatoryAlarm reads images 0 to 3, and image 0's width sizes the alarm column. The
    ''' list needs four images whenever the monitor graph type draws.
    ''' </summary>
    Private m_imagelistAram As ImageList
    Public Property imagelistAram() As ImageList
        'アラームマークのイメージデータ
        Get
            Return m_imagelistAram
        End Get
        Set(ByVal Value As ImageList)
            m_imagelistAram = Value
        End Set
    End Property
    ''' <summary>
    ''' Set by the scroll monitor draw types at the end of each call and consumed by the next one.
    ''' Draw disposes the previous bitmap before replacing it.
    ''' </summary>
    Public Property imgScrollMoni() As Bitmap
        'スクロールモニタグラフの描画時に使用する
        '前回描画したグラフのデータ
        Get
            Return m_imgScrollMoni
        End Get
        Set(ByVal Value As Bitmap)
            m_imgScrollMoni = Value
        End Set
    End Property
    ''' <summary>
    ''' Chooses CheckScale's behaviour: it always rebuilds for the graph type, only grows for the
    ''' monitor type, and leaves scales alone for any other value. The monitor type also turns on
    ''' the alarm marks in the explanatory panel.
    ''' </summary>
    Private m_nGraphType As Integer
    Public Property nGraphType() As Integer
        'グラフの種類
        'トレンドで使用
        Get
            Return m_nGraphType
        End Get
        Set(ByVal Value As Integer)
            m_nGraphType = Value
        End Set
    End Property
    Protected m_tAlarmColor As Color = Color.Red
    Public WriteOnly Property tAlarmColor() As Color
        Set(ByVal Value As Color)
            m_tAlarmColor = Value
        End Set
    End Property
    Protected m_tStopColor As Color = Color.Magenta
    Public WriteOnly Property tStopColor() As Color
        Set(ByVal Value As Color)
            m_tStopColor = Value
        End Set
    End Property
    ''' <summary>
    ''' The lower bound is computed from the upper one when the fields initialize, and the
    ''' constructor sets both again. The sngSingleUpper setter changes only the upper bound.
    ''' </summary>
    Private m_sngSingleUpper As Single = 1.0E+38
    Private m_sngSingleLower As Single = -m_sngSingleUpper
    Public WriteOnly Property sngSingleUpper() As Single
        Set(ByVal Value As Single)
            m_sngSingleUpper = Value
        End Set
    End Property
    ''' <summary>
    ''' Before CheckAlarm compares samples against the alarm band, both alarm limits must differ
    ''' from the single bounds. The stop band below follows the same rule.
    ''' </summary>
    Private m_sngAlarmUpper As Single
    Public WriteOnly Property sngAlarmUpper() As Single
        'トレンドのアラームの上限値
        Set(ByVal Value As Single)
            m_sngAlarmUpper = Value
        End Set
    End Property
    Private m_sngAlarmLower As Single
    Public WriteOnly Property sngAlarmLower() As Single
        'トレンドのアラームの下限値
        Set(ByVal Value As Single)
            m_sngAlarmLower = Value
        End Set
    End Property
    Private m_sngStopUpper As Single
    Public WriteOnly Property sngStopUpper() As Single
        'トレンドのストップの上限値
        Set(ByVal Value As Single)
            m_sngStopUpper = Value
        End Set
    End Property
    Private m_sngStopLower As Single
    Public WriteOnly Property sngStopLower() As Single
        'トレンドのストップの下限値
        Set(ByVal Value As Single)
            m_sngStopLower = Value
        End Set
    End Property

    ''' <summary>
    ''' The three overloads let callers pass Integer or Single pairs. X and Y are converted
    ''' separately, so a hole or a failed conversion marks only that coordinate as -1.
    ''' </summary>
    Private Sub GetPointFromPhysic(ByVal x As Single, ByVal y As Single, ByRef plotX As Integer, ByRef plotY As Integer)
        plotX = GetPointFromPhysicX(x)
        plotY = GetPointFromPhysicY(y)
    End Sub

    Private Sub GetPointFromPhysic(ByVal x As Integer, ByVal y As Integer, ByRef plotX As Integer, ByRef plotY As Integer)
        plotX = GetPointFromPhysicX(x)
        plotY = GetPointFromPhysicY(y)
    End Sub

    Private Sub GetPointFromPhysic(ByVal x As Integer, ByVal y As Single, ByRef plotX As Integer, ByRef plotY As Integer)
        plotX = GetPointFromPhysicX(x)
        plotY = GetPointFromPhysicY(y)
    End Sub

    ''' <summary>
    ''' Linear map from a physical X to a pixel column. For example, with scale 0..100, X=50 and
    ''' Width=400, x=25 gives 50+25/100*400 = 150. A hole returns -1.
    ''' </summary>
    Private Function GetPointFromPhysicX(ByVal x As Single) As Integer
        'スケールの最大値くらべてだすといい
        'スケールの最大値が0の場合は計算できないので例外の処理が必要
        'Printの時にまずいのでtry-catchを追加
        Try
            If x = m_sngHoleData Then
                Return -1
            Else
                ' When max equals min, the Single division yields infinity or NaN, CInt throws,
                ' and the catch returns -1. The line drawers then treat that point as a gap.
                Return CInt(m_tRect.X + (x - m_cXScale.sngMin) / (m_cXScale.sngMax - m_cXScale.sngMin) * m_tRect.Width)
            End If
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Widens the Integer to Single and reuses the Single conversion, including the hole test and
    ''' the -1 fallback.
    ''' </summary>
    Private Function GetPointFromPhysicX(ByVal x As Integer) As Integer
        Dim nX As Single = x
        Return GetPointFromPhysicX(nX)
    End Function

    ''' <summary>
    ''' The Y axis is inverted because pixel rows grow downward. For example, with scale 0..10,
    ''' Top=20 and Height=200, y=2.5 gives 20+(10-2.5)/10*200 = 170.
    ''' </summary>
    Private Function GetPointFromPhysicY(ByVal y As Single) As Integer
        'スケールの最大値くらべてだすといい
        'スケールの最大値が0の場合は計算できないので例外の処理が必要
        'Printの時にまずいのでtry-catchを追加
        Try
            If y = m_sngHoleData Then
                Return -1
            Else
                Return CInt(m_tRect.Top + (m_cYScale.sngMax - y) / (m_cYScale.sngMax - m_cYScale.sngMin) * m_tRect.Height)
            End If
        Catch
            Return -1
        End Try
    End Function

    Private Function GetPointFromPhysicY(ByVal y As Integer) As Integer
        Dim nY As Single = y
        Return GetPointFromPhysicY(nY)
    End Function

    ''' <summary>
    ''' Inverse of the X conversion, used by the cursor. With the same 0..100 scale on X=50,
    ''' Width=400, pixel 150 maps back to (150-50)/400*100 = 25.
    ''' </summary>
    Private Function GetPhysicFromPointX(ByVal nX As Integer) As Single
        Dim sngX As Single
        Try
            sngX = CSng((nX - m_tRect.X) / m_tRect.Width * (m_cXScale.sngMax - m_cXScale.sngMin) + m_cXScale.sngMin)
        Catch
            sngX = Single.PositiveInfinity
        End Try
        Return sngX
    End Function

    Public Event evtSetMoniDataEnd(ByVal sender As Object)
    ''' <summary>
    ''' Takes one monitor X and Y per line from sngMoniX and sngMoniY, folds them into the running
    ''' extremes, converts them to the current monitor pixel positions, and redraws. Both arrays
    ''' need at least nNumOfLine entries.
    ''' </summary>
    Public Sub SetMoniData()
        'モニタデータのセット
        Dim sngX() As Single = m_sngMoniX 'IN
        Dim sngY() As Single = m_sngMoniY 'IN
        Dim nDrawType As Integer

        SetLineDataMaxMin(sngX, sngY)
        ' OrElse stops at the first True, so when the X scale changes, the Y axis is not checked
        ' on this call.
        If CheckScale(m_cXAxis, sngXmax, sngXmin) OrElse _
           CheckScale(m_cYAxis, sngYmax, sngYmin) Then
            ' The positions are computed before the full redraw so that the nAllAndMoniPoint path
            ' can draw the marks at their new pixels on the rebuilt scale.
            DrawMoniSet(sngX, sngY)
            nDrawType = clsConst.eDrawType.nAllAndMoniPoint
        Else
            nDrawType = CInt(DrawMoniSet(sngX, sngY))
        End If

        Draw(nDrawType)

        RaiseEvent evtSetMoniDataEnd(Me)
    End Sub

    ''' <summary>
    ''' Widens the running extremes with this batch and skips holes. The running values are replaced
    ''' only when Set_Xmax_Xmin_Ymax_Ymin or SetLineDataAll_NLine recomputes them.
    ''' </summary>
    Private Sub SetMoniDataMaxMin(ByVal sngX() As Single, ByVal sngY() As Single)
        sngXmax = GetMax(sngXmax, sngX)
        sngXmin = GetMin(sngXmin, sngX)
        sngYmax = GetMax(sngYmax, sngY)
        sngYmin = GetMin(sngYmin, sngY)
    End Sub

    ''' <summary>
    ''' Fills the current monitor pixel arrays only. The previous positions stay in the last arrays
    ''' until DrawMoniMark moves them over.
    ''' </summary>
    Private Function DrawMoniSet(ByVal sngX() As Single, ByVal sngY() As Single) As clsConst.eDrawType
        Dim nCnt1 As Integer

        For nCnt1 = 0 To m_mNumOfLine
            GetPointFromPhysic(sngX(nCnt1), sngY(nCnt1), nCurrMoniGX(nCnt1), nCurrMoniGY(nCnt1))
        Next
        Return clsConst.eDrawType.nMoniPoint
    End Function

    ''' <summary>
    ''' Draws the newest sample of every line. It reads each line's latest X and Y, moves the end
    ''' point to the newest index and widens the extremes. A scale change forces a full redraw;
    ''' otherwise only the new segment is drawn.
    ''' </summary>
    Friend Sub SetLineData()
        Dim nDrawType As Integer

        Dim sngX(m_nNumOfLine - 1) As Single
        Dim sngY(m_nNumOfLine - 1) As Single
        Dim nCnt1 As Integer

        ' Values are read through m_cChs rather than by line index because a line's X and Y
        ' channel keys need not equal its index.
        For nCnt1 = 0 To m_nNumOfLine - 1
            'GetLastDataは頻繁に呼び出される
            'XをYのチャンネルのkey(XCh)で参照しているためm_cChsを利用しなくてはならない
            m_cDatas.GetLastValueByKey(m_cChs(nCnt1).nXCh, sngX(nCnt1))
            m_cDatas.GetLastValueByKey(m_cChs(nCnt1).nYCh, sngY(nCnt1))
        Next

        ' The end point is updated before drawing so that a full redraw triggered by a scale
        ' change includes the new sample.
        m_nEndPoint = m_cDatas.GetNumOfData - 1
        SetLineDataMaxMin(sngX, sngY)

        'スケールの変更の有無をチェック
        If CheckScale(m_cXAxis, sngXmax, sngXmin) OrElse _
           CheckScale(m_cYAxis, sngYmax, sngYmin) Then
            ' The full redraw reconverts every point, so the pixel arrays do not need to be filled
            ' on this branch.
            nDrawType = clsConst.eDrawType.nAll
        Else
            'ポインタにセットされたデータを使用してDrawLineを行う
            nDrawType = CInt(DrawPlotSet(sngX, sngY))
            ' Keeps the physical values just drawn as each line's last values.
            ToLastXY(sngX, sngY) 'SetNextLimit対応
        End If

        'アラームチェック
        CheckAlarm()
        Draw(nDrawType)
    End Sub

    Private Sub SetLineDataMaxMin(ByVal sngX() As Single, ByVal sngY() As Single)
        sngXmax = GetMax(sngXmax, sngX)
        sngXmin = GetMin(sngXmin, sngX)
        sngYmax = GetMax(sngYmax, sngY)
        sngYmin = GetMin(sngYmin, sngY)
    End Sub

    ''' <summary>
    ''' Converts each line's newest sample into the current pixel arrays. DrawLinePart then joins it
    ''' to the last pixels.
    ''' </summary>
    Private Function DrawPlotSet(ByVal sngX() As Single, ByVal sngY() As Single) As clsConst.eDrawType
        Dim nCnt1 As Integer

        For nCnt1 = 0 To m_mNumOfLine
            GetPointFromPhysic(sngX(nCnt1), sngY(nCnt1), nCurrGX(nCnt1), nCurrGY(nCnt1))
        Next
        Return clsConst.eDrawType.nLine
    End Function

    ''' <summary>
    ''' Redraws one line's whole curve. Its extremes replace, rather than widen, the running values,
    ''' so afterwards they reflect this line alone. If a scale changes, every line is redrawn
    ''' instead.
    ''' </summary>
    Friend Sub SetLineDataAll_NLine(ByVal iLine As Integer)
        Dim nDrawType As Integer

        Dim nXmaxKey As Integer
        Dim nYmaxKey As Integer
        Dim nXmaxVal() As Single
        Dim nYmaxVal() As Single
        Dim nXminKey As Integer
        Dim nYminKey As Integer
        Dim nXminVal() As Single
        Dim nYminVal() As Single

        'Αでは配列は単純に個数のみ、下界はゼロとする
        'β以降も要求されれば下界の設定のプロパティを追加する
        ReDim nXmaxVal(0)
        ReDim nYmaxVal(0)
        ReDim nXminVal(0)
        ReDim nYminVal(0)

        m_cDatas.GetMaxValueByKey(m_cChs(iLine).nXCh, nXmaxKey, nXmaxVal(0))
        m_cDatas.GetMinValueByKey(m_cChs(iLine).nXCh, nXminKey, nXminVal(0))
        m_cDatas.GetMaxValueByKey(m_cChs(iLine).nYCh, nYmaxKey, nYmaxVal(0))
        m_cDatas.GetMinValueByKey(m_cChs(iLine).nYCh, nYminKey, nYminVal(0))

        sngXmax = GetMax(nXmaxVal)
        sngXmin = GetMin(nXminVal)
        sngYmax = GetMax(nYmaxVal)
        sngYmin = GetMin(nYminVal)

        'スケールの変更の有無をチェック
        If CheckScale(m_cXAxis, sngXmax, sngXmin) OrElse _
           CheckScale(m_cYAxis, sngYmax, sngYmin) Then
            nDrawType = clsConst.eDrawType.nAll
        Else
            ' Hands the line index to Draw through a field because Draw takes only a draw type. It
            ' is reset to -1 right after drawing.
            iSetLineDataAll_NLine = iLine
            nDrawType = clsConst.eDrawType.nAll_NLine
        End If

        m_nEndPoint = m_cDatas.GetNumOfData - 1
        Draw(nDrawType)
        iSetLineDataAll_NLine = -1
    End Sub

    ''' <summary>
    ''' Recomputes the extremes from every line's channel maxima and minima and overwrites the
    ''' running values, so a shrinking data set can lower them.
    ''' </summary>
    Private Sub Set_Xmax_Xmin_Ymax_Ymin()
        Dim nXmaxKey() As Integer
        Dim nYmaxKey() As Integer
        Dim nXmaxVal() As Single
        Dim nYmaxVal() As Single
        Dim nXminKey() As Integer
        Dim nYminKey() As Integer
        Dim nXminVal() As Single
        Dim nYminVal() As Single
        Dim nCnt1 As Integer

        ReDim nXmaxKey(m_mNumOfLine)
        ReDim nYmaxKey(m_mNumOfLine)
        ReDim nXmaxVal(m_mNumOfLine)
        ReDim nYmaxVal(m_mNumOfLine)
        ReDim nXminKey(m_mNumOfLine)
        ReDim nYminKey(m_mNumOfLine)
        ReDim nXminVal(m_mNumOfLine)
        ReDim nYminVal(m_mNumOfLine)

        ' The key outputs are filled but not read afterwards; only the values feed GetMax and
        ' GetMin.
        For nCnt1 = 0 To m_nNumOfLine - 1
            m_cDatas.GetMaxValueByKey(m_cChs(nCnt1).nXCh, nXmaxKey(nCnt1), nXmaxVal(nCnt1))
            m_cDatas.GetMinValueByKey(m_cChs(nCnt1).nXCh, nXminKey(nCnt1), nXminVal(nCnt1))
            m_cDatas.GetMaxValueByKey(m_cChs(nCnt1).nYCh, nYmaxKey(nCnt1), nYmaxVal(nCnt1))
            m_cDatas.GetMinValueByKey(m_cChs(nCnt1).nYCh, nYminKey(nCnt1), nYminVal(nCnt1))
        Next
        sngXmax = GetMax(nXmaxVal)
        sngXmin = GetMin(nXminVal)
        sngYmax = GetMax(nYmaxVal)
        sngYmin = GetMin(nYminVal)
    End Sub

    ''' <summary>
    ''' The first index that DrawLineMass converts, set by SetLineDataMass just before it calls
    ''' Draw.
    ''' </summary>
    Dim nPreEndPoint As Integer 'SetLineDataMass,DrawLineMassにて使用
    ''' <summary>
    ''' Draws every sample added since the last end point in one pass. Unlike SetLineData, it
    ''' recomputes the extremes from all data first.
    ''' </summary>
    Public Sub SetLineDataMass()
        Dim nDrawType As Integer

        Set_Xmax_Xmin_Ymax_Ymin()
        'スケールの変更の有無をチェック
        If CheckScale(m_cXAxis, sngXmax, sngXmin) OrElse _
           CheckScale(m_cYAxis, sngYmax, sngYmin) Then
            ' On a scale change, the end point is moved before the full redraw so that all
            ' samples, new ones included, are drawn on the new scale.
            m_nEndPoint = m_cDatas.GetNumOfData - 1
            nDrawType = clsConst.eDrawType.nAll
        Else
            '前回のデータエンドから最後のデータまでのラインを描画する
            If m_nEndPoint = -1 Then
                ' Starting at the old end index reconverts that sample, so the chain continues
                ' from it. For example, old end 99 and 120 samples redraw indices 99 to 119.
                nPreEndPoint = 0
            Else
                nPreEndPoint = m_nEndPoint
            End If
            m_nEndPoint = m_cDatas.GetNumOfData - 1
            nDrawType = clsConst.eDrawType.nLineMass
        End If

        'アラームチェック
        CheckAlarm()
        Draw(nDrawType)
    End Sub

    ''' <summary>
    ''' Recomputes the extremes from all data and redraws everything. Unlike the OrElse paths, each
    ''' axis is checked on its own, but only if its cScaleFixed max is still positive infinity.
    ''' </summary>
    Public Sub SetLineDataAll()
        'データが足りなくて描画されないとき、キャンセル後呼ばれるといい
        'モニタグループは含まれない
        'データが入った状態で呼ばれることを想定
        Set_Xmax_Xmin_Ymax_Ymin()
        If (cXAxis.cScaleFixed.sngMax = Single.PositiveInfinity) Then
            CheckScale(m_cXAxis, sngXmax, sngXmin)
        End If
        If (cYAxis.cScaleFixed.sngMax = Single.PositiveInfinity) Then
            CheckScale(m_cYAxis, sngYmax, sngYmin)
        End If
        Draw(clsConst.eDrawType.nAll)
    End Sub

    ''' <summary>
    ''' The first half of a two-step scroll update. It returns 1 when the Y scale had to grow and 0
    ''' otherwise, and the caller passes that value on to SetLineDataScrollMoni.
    ''' </summary>
    Public Function SetLineDataScrollMoni_CheckScale() As Integer
        Dim nDrawType As Integer = 0

        'データが足りなくて描画されないとき、キャンセル後呼ばれるといい
        'モニタグループは含まれない
        'データが入った状態で呼ばれることを想定
        'SetLineDataScrollMoniの直前に呼ばれることにより、Drawの自動スケーリングをＹのみ可とする。
        'Ｘはスクロールモニタに対してＸ軸のスケーリングは無効であるため
        Set_Xmax_Xmin_Ymax_Ymin()

        ' CheckScale_Moni only grows the scale, whatever nGraphType is, and it never writes
        ' cScaleFixed.
        If CheckScale_Moni(m_cYAxis, sngYmax, sngYmin) Then
            nDrawType = 1
        End If

        Return nDrawType
    End Function

    ''' <summary>
    ''' Passes the value straight to Draw. A value that matches no draw type still draws the
    ''' explanatory panel, because Draw does that outside its Select.
    ''' </summary>
    Public Sub SetLineDataScrollMoni(ByVal nDrawType As Integer)
        'データが足りなくて描画されないとき、キャンセル後呼ばれるといい
        'モニタグループは含まれない
        'データが入った状態で呼ばれることを想定
        Draw(nDrawType)
    End Sub

    ''' <summary>
    ''' The same scale recomputation as SetLineDataAll without drawing. Draw calls it for the
    ''' nSetting type when either axis has an automatic maximum.
    ''' </summary>
    Public Sub SetScale_ForSetting()
        Set_Xmax_Xmin_Ymax_Ymin()
        If (cXAxis.cScaleFixed.sngMax = Single.PositiveInfinity) Then
            CheckScale(m_cXAxis, sngXmax, sngXmin)
        End If
        If (cYAxis.cScaleFixed.sngMax = Single.PositiveInfinity) Then
            CheckScale(m_cYAxis, sngYmax, sngYmin)
        End If
    End Sub

    ''' <summary>
    ''' Redraws only the explanatory panel: the draw type matches no case that touches the plot, and
    ''' Draw always draws the panel afterwards.
    ''' </summary>
    Friend Sub SetExplanatory()
        Draw(clsConst.eDrawType.nSetExplanatory)
    End Sub

    ''' <summary>
    ''' Returns True when the axis scale was replaced. The arguments are the data extremes, and
    ''' Single.MinValue or Single.MaxValue means no data, in which case nothing changes. Any graph
    ''' type other than graph or monitor also leaves the scale unchanged.
    ''' </summary>
    Protected Overridable Function CheckScale(ByVal cAxisScale As clsAxisScale, ByVal sngMax As Single, ByVal sngMin As Single) As Boolean
        Dim nflgChanged As Boolean = False
        Dim cScale As clsScale = cAxisScale.cScale
        Dim cScaleFixed As clsScale = cAxisScale.cScaleFixed
        Dim cScaleAuto As clsScale

        'Ｘの場合グラフタイプ３：
        'Ｘの場合,時間コントロール固定であればＹ自動
        'Ｙの場合,Ｙ固定であればＸ自動

        If Not sngMax = Single.MinValue AndAlso _
           Not sngMin = Single.MaxValue Then
            ' An end that is not automatic is pinned to the current scale value, so XY_GetScale
            ' receives that end unchanged and can rebuild only the automatic one.
            If Not cAxisScale.blnMaxAuto Then
                sngMax = cScale.sngMax
            End If
            If Not cAxisScale.blnMinAuto Then
                sngMin = cScale.sngMin
            End If
            ' The fourth argument passed in each branch is the current division count; for
            ' example, a scale of 0..100 with step 25 passes 4.
            If cAxisScale.blnMaxAuto Or cAxisScale.blnMinAuto Then
                Select Case m_nGraphType 'IN
                    Case clsConst.eGraphType.nGraph
                        ' The division count is passed on: a scale of 0 to 100 with step 20 gives
                        ' 5. Graph mode always rebuilds the scale, copies it into cScaleFixed
                        ' and returns True, even when the data fits.
                        cScaleAuto = m_cAutoScale.XY_GetScale(0, cAxisScale.blnMaxAuto, cAxisScale.blnMinAuto, (cScale.sngMax - cScale.sngMin) / cScale.sngStep, sngMax, sngMin)
                        cScale.CopyProperties(cScaleAuto) 'COPY
                        cScaleFixed.CopyProperties(cScale)
                        nflgChanged = True
                    Case clsConst.eGraphType.nMoni
                        ' Trend (monitor) mode only grows. The scale is rebuilt only when data goes
                        ' beyond its max or min, and it never shrinks when data moves back inside.
                        If cScale.sngMax < sngMax OrElse _
                           cScale.sngMin > sngMin Then
                            cScaleAuto = m_cAutoScale.XY_GetScale(0, cAxisScale.blnMaxAuto, cAxisScale.blnMinAuto, (cScale.sngMax - cScale.sngMin) / cScale.sngStep, sngMax, sngMin)
                            cScale.CopyProperties(cScaleAuto) 'COPY
                            nflgChanged = True
                        End If
                    Case Else
                End Select
            End If
        End If
        Return nflgChanged
    End Function

    ''' <summary>
    ''' The monitor growth rule of CheckScale applied regardless of graph type. For example, a scale
    ''' of 0..100 with data max 120 is rebuilt, while data max 80 leaves it untouched.
    ''' </summary>
    Protected Overridable Function CheckScale_Moni(ByVal cAxisScale As clsAxisScale, ByVal sngMax As Single, ByVal sngMin As Single) As Boolean
        Dim nflgChanged As Boolean = False

        Dim cScale As clsScale = cAxisScale.cScale
        Dim cScaleFixed As clsScale = cAxisScale.cScaleFixed
        Dim cScaleAuto As clsScale

        'Ｘの場合グラフタイプ３：
        'Ｘの場合,時間コントロール固定であればＹ自動
        'Ｙの場合,Ｙ固定であればＸ自動

        If Not sngMax = Single.MinValue AndAlso _
           Not sngMin = Single.MaxValue Then
            If Not cAxisScale.blnMaxAuto Then
                sngMax = cScale.sngMax
            End If
            If Not cAxisScale.blnMinAuto Then
                sngMin = cScale.sngMin
            End If
            If cAxisScale.blnMaxAuto Or cAxisScale.blnMinAuto Then
                If cScale.sngMax < sngMax OrElse _
                   cScale.sngMin > sngMin Then
                    cScaleAuto = m_cAutoScale.XY_GetScale(0, cAxisScale.blnMaxAuto, cAxisScale.blnMinAuto, (cScale.sngMax - cScale.sngMin) / cScale.sngStep, sngMax, sngMin)
                    cScale.CopyProperties(cScaleAuto) 'COPY
                    nflgChanged = True
                End If
            End If
        End If

        Return nflgChanged
    End Function

    ''' <summary>
    ''' 0 means normal, 1 alarm and 2 stop. DrawAlarm and PrDraw pick the Y title color from it, and
    ''' it keeps its value until the next CheckAlarm.
    ''' </summary>
    Private nflgAlarm As Integer = 0
    Private Sub CheckAlarm()
        Dim sngPara As Single
        Dim nCnt1 As Integer

        nflgAlarm = 0
        For nCnt1 = 0 To m_nNumOfLine - 1
            m_cDatas.GetLastValueByKey(m_cChs(nCnt1).nYCh, sngPara)
            nflgAlarm = CheckAlarm(sngPara)
            ' The integer result is converted implicitly, so any non-zero result ends the loop.
            If nflgAlarm Then
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' The stop test runs after the alarm test, so stop overrides alarm. For example, with alarm
    ''' limits 10..90 and stop limits 0..100, 95 gives 1, 105 gives 2 and 50 gives 0.
    ''' </summary>
    Private Function CheckAlarm(ByVal sngPara As Single) As Integer
        Dim nflgAlarm As Integer = 0

        '測定不能値& = 9999
        '未定義値1.70141E+38
        'それ以外の時は全アラームマーク消す
        If Not (sngPara >= m_sngSingleUpper OrElse sngPara <= m_sngSingleLower) Then
            'Ａラームあり
            If Not m_sngAlarmUpper = m_sngSingleUpper AndAlso _
               Not m_sngAlarmLower = m_sngSingleLower Then
                ' Strict comparisons mean a value exactly on a limit does not raise the alarm.
                If sngPara > m_sngAlarmUpper OrElse _
                   sngPara < m_sngAlarmLower Then
                    nflgAlarm = 1
                End If
            End If
            'Ｓｔｏｐあり
            If Not m_sngStopUpper = m_sngSingleUpper AndAlso _
               Not m_sngStopLower = m_sngSingleLower Then
                ' A sample outside the stop band is always outside the alarm band too when the
                ' stop band contains it, so the result moves from 1 to 2.
                If sngPara > m_sngStopUpper OrElse _
                   sngPara < m_sngStopLower Then
                    nflgAlarm = 2
                End If
            End If
        End If

        Return nflgAlarm
    End Function

    ''' <summary>
    ''' The single entry point for drawing on m_imgBase. Any exception inside the Select is written
    ''' to the debug output and the rest of that case is skipped. The explanatory panel is then
    ''' drawn in a separate try, and the Graphics is disposed in both cases.
    ''' </summary>
    Friend Sub Draw(ByVal nDrawType As Integer)
        '描画のエントリーポイント
        Dim Gr As System.Drawing.Graphics = Graphics.FromImage(m_imgBase)
        ' The incremental types redraw only the Y titles and the new curve pieces over the
        ' existing image. The base, the ticks and the X labels drawn by an earlier full redraw
        ' stay as they are.
        Try
            Select Case nDrawType
                ' DrawAlarm runs before the clip is narrowed, because the Y titles lie outside the
                ' plot rectangle.
                Case clsConst.eDrawType.nLine
                    DrawAlarm(Gr)
                    Gr.SetClip(m_tRect)
                    DrawLinePart(Gr)
                ' Needs nPreEndPoint and m_nEndPoint to have been set by SetLineDataMass.
                Case clsConst.eDrawType.nLineMass
                    DrawAlarm(Gr)
                    Gr.SetClip(m_tRect)
                    DrawLineMass(Gr)
                ' Needs iSetLineDataAll_NLine to hold a valid line index; SetLineDataAll_NLine
                ' sets it just before the call.
                Case clsConst.eDrawType.nAll_NLine
                    DrawAlarm(Gr)
                    Gr.SetClip(m_tRect)
                    DrawLineAll_NLine(Gr, iSetLineDataAll_NLine)
                ' Full redraw order: clear and fill the background, draw the box and grid, draw
                ' the labels, then draw the curves clipped to the plot area, so the curves lie on
                ' top of the grid.
                Case clsConst.eDrawType.nAll, clsConst.eDrawType.nAllAndMoniPoint, clsConst.eDrawType.nSetting
                    ' Or on the two Booleans evaluates both, so the scales are recomputed when
                    ' either axis has an automatic maximum.
                    If nDrawType = clsConst.eDrawType.nSetting AndAlso (cXAxis.blnMaxAuto Or cYAxis.blnMaxAuto) Then
                        SetScale_ForSetting()
                    End If
                    Gr.SetClip(m_tRectClip)
                    PreDrawGraphBase(Gr)
                    DrawGraphBase(Gr)
                    ' Only the chart whose index equals m_nIndexLast draws the X scale labels and
                    ' X titles.
                    If m_nIndex = m_nIndexLast Then
                        DrawXAxisMemoriLabel(Gr)
                        DrawXLabelSub(Gr)
                        DrawXLabel(Gr)
                    End If
                    DrawYAxisMemoriLabel(Gr)
                    DrawAlarm(Gr)
                    Gr.SetClip(m_tRect)
                    DrawLineAll(Gr)
                    If nDrawType = clsConst.eDrawType.nAllAndMoniPoint Then
                        DrawMoniMark(Gr)
                    End If
                Case clsConst.eDrawType.nMoniPoint
                    DrawMoniMark(Gr)
                ' Scroll redraw: the saved plot image is pasted so that its right edge lands on
                ' the start sample's pixel. For example, X=50, Width=400 and a start pixel of 150
                ' place the 401-wide image at -250, so its column 400 falls on 150.
                Case clsConst.eDrawType.nMoniScrollRepeat
                    Gr.SetClip(m_tRectClip)
                    PreDrawGraphBase(Gr)
                    ' The clip is one pixel larger than m_tRect so the pasted image and the curves
                    ' can reach the box's right and bottom edges.
                    Gr.SetClip(New Rectangle(m_tRect.X, m_tRect.Y, m_tRect.Width + 1, m_tRect.Height + 1))
                    If Not (m_imgScrollMoni Is Nothing) Then
                        Dim sngX As Single
                        Dim nX As Integer
                        m_cDatas.GetValueByKey(0, m_nStartPoint, sngX)
                        nX = GetPointFromPhysicX(sngX)
                        ' The previous image is released right after pasting, and a new one is
                        ' made after the curves are drawn.
                        Gr.DrawImage(m_imgScrollMoni, (nX - m_tRect.Width), (m_tRect.Top))
                        m_imgScrollMoni.Dispose()
                        m_imgScrollMoni = Nothing
                    End If
                    DrawLineAll(Gr)
                    ' The copy is taken after the curves and before the grid, ticks and box are
                    ' drawn, so the next paste carries only the curves and the grid is always
                    ' drawn fresh.
                    m_imgScrollMoni = New Bitmap(m_tRect.Width + 1, m_tRect.Height + 1)
                    Dim GrTmp As System.Drawing.Graphics = Graphics.FromImage(m_imgScrollMoni)
                    ' Copies the plot area of m_imgBase, starting at m_tRect's corner, in pixel
                    ' units into the new image.
                    GrTmp.DrawImage(m_imgBase, 0, 0, New Rectangle(m_tRect.X, m_tRect.Y, m_imgScrollMoni.Width, m_imgScrollMoni.Height), GraphicsUnit.Pixel)
                    GrTmp.Dispose()
                    Gr.SetClip(m_tRectClip)
                    DrawGraphBase(Gr)
                    If m_nIndex = m_nIndexLast Then
                        DrawXAxisMemoriLabel(Gr)
                        DrawXLabelSub(Gr)
                        DrawXLabel(Gr)
                    End If
                    DrawYAxisMemoriLabel(Gr)
                    PostDrawGraphBase(Gr)
                    DrawAlarm(Gr)
                ' Like the repeat type, but this version computes the offset from the saved
                ' image's own width, which a previous top-type call may have made narrower than
                ' the plot.
                Case clsConst.eDrawType.nMoniScrollToRepeat
                    Gr.SetClip(m_tRectClip)
                    PreDrawGraphBase(Gr)
                    Gr.SetClip(New Rectangle(m_tRect.X, m_tRect.Y, m_tRect.Width + 1, m_tRect.Height + 1))
                    If Not (m_imgScrollMoni Is Nothing) Then
                        Dim sngX As Single
                        Dim nX As Integer
                        Dim nXR As Integer
                        m_cDatas.GetValueByKey(0, m_nStartPoint, sngX)
                        nX = GetPointFromPhysicX(sngX)
                        ' Places the image's last column on the start pixel. For example, X=50, an
                        ' image 301 wide and a start pixel of 150 give nXR=200, so the image is
                        ' drawn at -150 and its column 300 lands on 150.
                        nXR = m_tRect.X + (m_imgScrollMoni.Width - 1) - nX
                        Gr.DrawImage(m_imgScrollMoni, (m_tRect.X - nXR), (m_tRect.Y))
                        m_imgScrollMoni.Dispose()
                        m_imgScrollMoni = Nothing
                    End If
                    DrawLineAll(Gr)
                    m_imgScrollMoni = New Bitmap(m_tRect.Width + 1, m_tRect.Height + 1)
                    Dim GrTmp2 As System.Drawing.Graphics = Graphics.FromImage(m_imgScrollMoni)
                    GrTmp2.DrawImage(m_imgBase, 0, 0, New Rectangle(m_tRect.X, m_tRect.Y, m_imgScrollMoni.Width, m_imgScrollMoni.Height), GraphicsUnit.Pixel)
                    GrTmp2.Dispose()
                    Gr.SetClip(m_tRectClip)
                    DrawGraphBase(Gr)
                    If m_nIndex = m_nIndexLast Then
                        DrawXAxisMemoriLabel(Gr)
                        DrawXLabelSub(Gr)
                        DrawXLabel(Gr)
                    End If
                    DrawYAxisMemoriLabel(Gr)
                    PostDrawGraphBase(Gr)
                    DrawAlarm(Gr)
                ' Pastes the saved image unshifted at the plot origin, draws the curves, then
                ' saves only the part from the plot's left edge to the end sample's pixel.
                Case clsConst.eDrawType.nMoniScrollTop
                    Gr.SetClip(m_tRectClip)
                    PreDrawGraphBase(Gr)
                    Gr.SetClip(New Rectangle(m_tRect.X, m_tRect.Y, m_tRect.Width + 1, m_tRect.Height + 1))
                    If Not (m_imgScrollMoni Is Nothing) Then
                        Gr.DrawImage(m_imgScrollMoni, (m_tRect.X), (m_tRect.Y)) 'ScrollMoni
                        m_imgScrollMoni.Dispose()
                        m_imgScrollMoni = Nothing
                    End If
                    DrawLineAll(Gr)
                    Dim sngX As Single
                    Dim nX As Integer
                    m_cDatas.GetValueByKey(0, m_nEndPoint, sngX)
                    nX = GetPointFromPhysicX(sngX)
                    ' Width is the end pixel minus X plus one; for example, an end at 350 with
                    ' X=50 gives 301. If that X converts to -1, the width is not positive, the
                    ' Bitmap constructor throws, and the catch ends this case.
                    m_imgScrollMoni = New Bitmap(nX - m_tRect.X + 1, m_tRect.Height + 1)
                    Dim GrTmp As System.Drawing.Graphics = Graphics.FromImage(m_imgScrollMoni)
                    GrTmp.DrawImage(m_imgBase, 0, 0, New Rectangle(m_tRect.X, m_tRect.Y, m_imgScrollMoni.Width, m_imgScrollMoni.Height), GraphicsUnit.Pixel)
                    GrTmp.Dispose()
                    Gr.SetClip(m_tRectClip)
                    DrawGraphBase(Gr)
                    If m_nIndex = m_nIndexLast Then
                        DrawXAxisMemoriLabel(Gr)
                        DrawXLabelSub(Gr)
                        DrawXLabel(Gr)
                    End If
                    DrawYAxisMemoriLabel(Gr)
                    PostDrawGraphBase(Gr)
                    DrawAlarm(Gr)
            End Select
            ' Skipped when a case throws. The explanatory panel sets its own clip, so it does not
            ' depend on this reset.
            Gr.ResetClip()
        Catch ex As Exception
            Debug.WriteLine("Ｘグラフの描画：" & ex.Message)
        End Try
        ' Runs for every draw type, including one that failed above. Errors here are discarded
        ' without any output.
        Try
            DrawExplanatory(Gr)
        Catch
        End Try
        Gr.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the Y title in the default, alarm or stop color according to the last CheckAlarm
    ''' result, and always draws the Y sub label as well.
    ''' </summary>
    Private Sub DrawAlarm(ByVal Gr As Graphics)
        Select Case nflgAlarm
            Case 0
                DrawYLabel(Gr)
            Case 1
                DrawYLabel(Gr, m_tAlarmColor)
            Case 2
                DrawYLabel(Gr, m_tStopColor)
        End Select
        DrawYLabelSub(Gr)
    End Sub

    ''' <summary>
    ''' Draws onto a caller's Graphics without clearing it or filling the background. The clip runs
    ''' from the visible left edge to the plot's right edge, and one label height is added when X
    ''' labels are drawn.
    ''' </summary>
    Protected Friend Sub PrDraw(ByVal Gr As System.Drawing.Graphics)
        'ＰＲ用簡易版描画ルーチン

        '表示上のスケールをチェック
        'Ｘ軸のメモリラベル・Ｘ軸のラベル・Ｙ軸のメモリラベル・Ｙのラベルを描画
        Dim rcClip As Rectangle

        ' For example, visible left 0, plot at (60,10) sized 400 by 200, and a label height of 12
        ' give a clip of (0,10,461,213).
        If m_nIndex = m_nIndexLast Then
            rcClip = New Rectangle(m_tRectVisible.Left, _
                                   m_tRect.Top, _
                                   m_tRect.Left - m_tRectVisible.Left + m_tRect.Width + 1, _
                                   GetXMemoriHeight(Gr) + m_tRect.Height + 1)
        Else
            rcClip = New Rectangle(m_tRectVisible.Left, _
                                   m_tRect.Top, _
                                   m_tRect.Left - m_tRectVisible.Left + m_tRect.Width + 1, _
                                   m_tRect.Height + 1)
        End If
        ' The base and all labels are clipped to this area. The curves then get the tighter plot
        ' clip below.
        Gr.SetClip(rcClip)
        DrawGraphBase(Gr)
        If m_nIndex = m_nIndexLast Then
            DrawXAxisMemoriLabel(Gr)
            DrawXLabelSub(Gr)
            DrawXLabel(Gr)
        End If
        DrawYAxisMemoriLabel(Gr)
        Select Case nflgAlarm
            Case 0
                DrawYLabel(Gr)
            Case 1
                DrawYLabel(Gr, m_tAlarmColor)
            Case 2
                DrawYLabel(Gr, m_tStopColor)
        End Select
        DrawYLabelSub(Gr)

        ' The extra pixel in each direction keeps the curves able to touch the box's right and
        ' bottom edges.
        rcClip = New Rectangle(m_tRect.X, m_tRect.Y, m_tRect.Width + 1, m_tRect.Height + 1)
        Gr.SetClip(rcClip)
        DrawLineAll(Gr)

        Gr.ResetClip()
        ' Only resets the local variable; it has no effect on drawing.
        rcClip = New Rectangle
    End Sub

    ''' <summary>
    ''' Clears the whole surface to the outer color, then fills the plot area one pixel larger than
    ''' m_tRect so that it covers the pixels under the box's right and bottom edges.
    ''' </summary>
    Protected Sub PreDrawGraphBase(ByVal Gr As Graphics)
        Dim brsPlotArea As New SolidBrush(m_tPlotAreaBackColor)

        ' Everything drawn on the bitmap before this call is erased, which is why each full and
        ' scroll redraw calls it first.
        Gr.Clear(m_tOutAreaBackColor)
        Gr.FillRectangle(brsPlotArea, m_tRect.X, m_tRect.Y, m_tRect.Width + 1, m_tRect.Height + 1)

        brsPlotArea.Dispose()
        brsPlotArea = Nothing
    End Sub

    ''' <summary>
    ''' Used by the scroll types after the pasted image and the curves, so the box is drawn on top
    ''' of anything that landed on it.
    ''' </summary>
    Protected Sub PostDrawGraphBase(ByVal Gr As Graphics)
        'プロットエリアの枠を描き直す
        '主にスクロールトレンドに対応するのが目的

        Dim penBox As New Pen(m_tBoxColor, 1)

        'boxColor
        Gr.DrawRectangle(penBox, m_tRect.X, m_tRect.Y, m_tRect.Width, m_tRect.Height)

        penBox.Dispose()
        penBox = Nothing
    End Sub

    ''' <summary>
    ''' Draws the box, then vertical grid lines and ticks at each X step from min, then horizontal
    ''' ones at each Y step. For example, 0..100 with step 20 gives ticks at 0, 20, 40, 60, 80 and
    ''' 100.
    ''' </summary>
    Protected Sub DrawGraphBase(ByVal Gr As Graphics)
        'カーブのベースとなる目盛の描画

        'ペン座標は奇数の場合
        'ペンサイズ最大１．０まで
        ' |    |    |
        '   ＋wじゃ１　　
        ' |    |    |
        'ペン座標は偶数の場合は小数点をつける
        '  ｗ=１．１で、必要。これだとＯｋ　
        '   ｗ=２．１では合成値になる。ぼやける

        '軸  アウト目盛で１にあわせる

        'Ｇｒに描画する

        Dim nX As Integer
        Dim nY As Integer
        Dim nTickX As Integer
        Dim nTickY As Integer

        ' The plot-area brush is created and disposed here but not used for drawing.
        Dim penBox As New Pen(m_tBoxColor, 1)
        Dim penGrid As New Pen(m_tGridColor, 1)
        penGrid.DashStyle = m_nGridDashStyle
        Dim penTick As New Pen(m_tTickColor, 1)
        Dim brsPlotArea As New SolidBrush(m_tPlotAreaBackColor)
        Dim sngTickPosX As Single
        Dim sngTickPosY As Single

        'X軸すう
        Dim nCnt1 As Integer
        Dim nNumOfXMemori As Integer

        'Boxの表示
        Gr.DrawRectangle(penBox, m_tRect.X, m_tRect.Y, m_tRect.Width, m_tRect.Height)

        'メモリ線

        nCnt1 = 0
        ' CInt rounds the division count: 0..100 with step 30 gives 3.33, so 3. A zero step makes
        ' CInt throw, and Draw catches it.
        nNumOfXMemori = CInt((m_cXScale.sngMax - m_cXScale.sngMin) / m_cXScale.sngStep) 'SNGSTEP=0のとき例外の処理が必要
        'SNGSTEP=0.1のとき
        'ＣＩＮＴが適当でない場合例外の処理が必要

        sngTickPosX = m_cXScale.sngMin
        Do

            nX = CInt(GetPointFromPhysicX(sngTickPosX))
            ' nY is the bottom edge of the plot, taken from the Y min. Ticks rise from it and fall
            ' from the top edge, so they point into the plot.
            nY = CInt(GetPointFromPhysicY(m_cYScale.sngMin))

            'ティックの太さが2のとき
            '（奇数の場合はxが中心,偶数の場合(x-1/2,x+1/2)

            If (m_cXAxis.blnGrid) Then
                'マジックライン
                nTickY = CInt(GetPointFromPhysicY(m_cYScale.sngMax))
                Gr.DrawLine(penGrid, nX, nY, nX, nTickY)
            End If

            'ティック[メモリ]
            nTickY = nY - m_nTick
            ' The bottom tick runs from the edge up m_nTick pixels; the top tick mirrors it
            ' downward.
            Gr.DrawLine(penTick, nX, nY, nX, nTickY)

            '上側のティック
            nY = CInt(GetPointFromPhysicY(m_cYScale.sngMax))
            nTickY = nY + m_nTick
            Gr.DrawLine(penTick, nX, nY, nX, nTickY)

            ' A loop ends when either the position passes the max or the count passes the division
            ' count, whichever comes first.
            sngTickPosX += m_cXScale.sngStep
            If sngTickPosX > m_cXScale.sngMax Then
                Exit Do
            End If
            nCnt1 += 1
        Loop While nCnt1 <= nNumOfXMemori

        nCnt1 = 0
        ' The X counter variable is reused to hold the Y division count.
        nNumOfXMemori = CInt((m_cYScale.sngMax - m_cYScale.sngMin) / m_cYScale.sngStep)
        'SNGSTEP=0.1のとき
        'ＣＩＮＴが適当でない場合例外の処理が必要

        sngTickPosY = m_cYScale.sngMin
        Do

            nY = CInt(GetPointFromPhysicY(sngTickPosY))
            nX = CInt(GetPointFromPhysicX(m_cXScale.sngMin))

            'ティックの太さが2のとき
            '（奇数の場合はxが中心,偶数の場合(x-1/2,x+1/2)

            If (m_cYAxis.blnGrid) Then
                'マジックライン
                nTickX = CInt(GetPointFromPhysicX(m_cXScale.sngMax))
                Gr.DrawLine(penGrid, nX, nY, nTickX, nY)
            End If

            'ティック[メモリ]
            nTickX = nX + m_nTick
            ' The left tick runs right from the left edge, and the right tick runs left from the
            ' right edge, both m_nTick pixels long.
            Gr.DrawLine(penTick, nX, nY, nTickX, nY)

            '右側のティック
            nX = CInt(GetPointFromPhysicX(m_cXScale.sngMax))
            nTickX = nX - m_nTick
            Gr.DrawLine(penTick, nX, nY, nTickX, nY)

            sngTickPosY += m_cYScale.sngStep
            If sngTickPosY > m_cYScale.sngMax Then
                Exit Do
            End If
            nCnt1 += 1
        Loop While nCnt1 <= nNumOfXMemori

        brsPlotArea.Dispose()
        brsPlotArea = Nothing
        penTick.Dispose()
        penTick = Nothing
        penGrid.Dispose()
        penGrid = Nothing
        penBox.Dispose()
        penBox = Nothing
    End Sub

    '説明部データ１-->説明部データＩｎｄｅｘに変更(Ｙグラフの最大数に依存）
    Private m_sExplanatoryTitle() As String = {"CH.NO.", "名前", "単位", "モニタ", "最大", "最小"}
    ''' <summary>
    ''' The number of titles sets the number of rows in the panel and how far DrawExplanatory reads
    ''' sExplanatoryData.
    ''' </summary>
    Public Property sExplanatoryTitle() As String()
        'トレンドのＹ説明部の要素タイトル
        Get
            Return m_sExplanatoryTitle
        End Get
        Set(ByVal Value As String())
            m_sExplanatoryTitle = Value
        End Set
    End Property
    ''' <summary>
    ''' Draws the panel under the chart as a grid with one row per title: a title column sized to
    ''' the widest title and a data column taking the rest. Rows are text height plus 4 pixels high.
    ''' </summary>
    Private Sub DrawExplanatory(ByVal Gr As Graphics)
        'チャート下の図記号・説明表示部
        'このルーチンは目盛のラベル設定には依存していないが
        ' データの設定は従属的である

        'ラベルの設定
        Dim clsLbl As clsLabel
        '文字列の領域
        Dim sizChar As New SizeF
        Dim rctDraw As Rectangle
        Dim anCharAndDataArea() As Integer 'X,Y
        Dim nCharHeight As Integer
        Dim nTitCnt As Integer
        Dim ptfD As PointF
        Dim sizD As SizeF
        Dim brsExp As SolidBrush

        'タイトルの解析と文字列領域の幅の設定
        Gr.SetClip(m_tRectExplanatory)

        ' The EXPLANATORY label supplies the font and color for both titles and data.
        clsLbl = m_cLabels("EXPLANATORY")
        sizChar = New SizeF
        Dim tool As New clsTool
        For Each sTitle As String In m_sExplanatoryTitle
            ' Each title is measured twice, once for width and once for height, keeping the
            ' largest of each.
            sizChar.Width = Math.Max(sizChar.Width, tool.GetStringSizeF(Gr, clsLbl.cFont, sTitle).Width)
            sizChar.Height = Math.Max(sizChar.Height, tool.GetStringSizeF(Gr, clsLbl.cFont, sTitle).Height)
        Next

        '描く文字列領域（左右などはひかない枠）で囲まれている領域を求める
        rctDraw = New Rectangle(m_tRectExplanatory.Left + 1, m_tRectExplanatory.Top + 1, m_tRectExplanatory.Width - 2, m_tRectExplanatory.Height)

        '文字列描画のための領域を設定
        'ＸＹ説明部の文字領域の設定　文字部の幅を求め、（コントロール）を分割
        ReDim anCharAndDataArea(1)
        ' For example, a widest title of 40 and a panel 200 wide give a drawing width of 198, a
        ' title column of 48 and a data column of 150. Single widths are rounded on the implicit
        ' conversion to Integer.
        anCharAndDataArea(0) = 4 + sizChar.Width + 4
        anCharAndDataArea(1) = rctDraw.Width - anCharAndDataArea(0)
        ' With a tallest title of 12 the rows are 16 high, so six rows need 6*16+2 = 98; the panel
        ' height becomes the smaller of 98 and its current value.
        nCharHeight = sizChar.Height + 4 '文字領域の高さ

        'ヘッダー、データの描画高さの設定
        m_tRectExplanatory.Height = Math.Min(nCharHeight * m_sExplanatoryTitle.Length + 2, m_tRectExplanatory.Height)

        'ＸＹ説明部コントロールを描く
        'ＸＹ説明部の外枠を描く
        '左、上、右、下［色］
        DrawExplanatoryRect(Gr, m_tRectExplanatory.Left, _
                                m_tRectExplanatory.Top, _
                                m_tRectExplanatory.Width, _
                                m_tRectExplanatory.Height, _
                                System.Drawing.SystemColors.ControlDarkDark, _
                                System.Drawing.SystemColors.Window, _
                                System.Drawing.SystemColors.Window)

        '文字列描画のための記入欄を描く
        For nCnt1 As Integer = 0 To m_sExplanatoryTitle.Length - 1
            '文字列部を描く
            DrawExplanatoryRect(Gr, _
                                rctDraw.Left, _
                                rctDraw.Top + nCharHeight * nCnt1, _
                                anCharAndDataArea(0), _
                                nCharHeight, _
                                System.Drawing.SystemColors.Window, _
                                System.Drawing.SystemColors.ControlDark, _
                                System.Drawing.SystemColors.Control)
            'データ部を描く
            DrawExplanatoryRect(Gr, _
                                rctDraw.Left + anCharAndDataArea(0), _
                                rctDraw.Top + nCharHeight * nCnt1, _
                                anCharAndDataArea(1), _
                                nCharHeight, _
                                System.Drawing.SystemColors.Window, _
                                System.Drawing.SystemColors.ControlDark, _
                                System.Drawing.SystemColors.Window)
        Next

        ' The alarm column sits at the right end of row 0 and needs imagelistAram and
        ' shortExplanatoryFlag to be set.
        If m_nGraphType = clsConst.eGraphType.nMoni Then
            'Y説明部のアラームマークを描く
            DrawExplanatoryAlarm(Gr, _
                                 rctDraw.Left + rctDraw.Width - m_imagelistAram.Images(0).Width - 2, _
                                 rctDraw.Top, _
                                 m_imagelistAram.Images(0).Width, _
                                 nCharHeight, _
                                 System.Drawing.SystemColors.ControlDark, _
                                 m_shortExplanatoryFlag(0))
        End If


        'ヘッダー名、データを描く
        brsExp = New SolidBrush(clsLbl.tColor)
        '図記号・説明部のタイトルを描く
        For nTitCnt = 0 To m_sExplanatoryTitle.Length - 1
            'タイトルを描画
            ptfD.X = rctDraw.Left + anCharAndDataArea(0) / 2
            ' The anchor is the bottom of the row and the centre of the title column; SetPos then
            ' shifts it by position code 5.
            ptfD.Y = CSng(rctDraw.Top + nCharHeight * (nTitCnt + 1))
            sizD = New SizeF(Gr.MeasureString(m_sExplanatoryTitle(nTitCnt), clsLbl.cFont))
            m_cSetPos.SetPos(sizD, m_sExplanatoryTitle(nTitCnt), 5, ptfD)
            Gr.DrawString(m_sExplanatoryTitle(nTitCnt), clsLbl.cFont, brsExp, ptfD)
        Next

        ' Data text is clipped to the drawing area so long values cannot spill over the panel
        ' border.
        Gr.SetClip(rctDraw)
        '図記号・説明部のデータ（文字列部）を描く
        For nTitCnt = 0 To 2
            'データを描画
            ptfD.X = rctDraw.Left + anCharAndDataArea(0)
            ptfD.Y = CSng(rctDraw.Top + nCharHeight * (nTitCnt + 1))
            sizD = New SizeF(Gr.MeasureString(m_sExplanatoryData(nTitCnt), clsLbl.cFont))
            'SizDの０</Widht,Heightで実行時エラー
            m_cSetPos.SetPos(sizD, m_sExplanatoryData(nTitCnt), 2, ptfD)
            Gr.DrawString(m_sExplanatoryData(nTitCnt), clsLbl.cFont, brsExp, ptfD)
        Next

        '図記号・説明部のデータ（データ部）を描く
        For nTitCnt = 3 To m_sExplanatoryTitle.Length - 1
            'データを描画
            ptfD.X = rctDraw.Left + rctDraw.Width
            ptfD.Y = CSng(rctDraw.Top + nCharHeight * (nTitCnt + 1))
            sizD = New SizeF(Gr.MeasureString(m_sExplanatoryData(nTitCnt), clsLbl.cFont))
            m_cSetPos.SetPos(sizD, m_sExplanatoryData(nTitCnt), 8, ptfD)
            Gr.DrawString(m_sExplanatoryData(nTitCnt), clsLbl.cFont, brsExp, ptfD)
        Next

        '後始末
        Gr.ResetClip()
        tool = Nothing
        sizChar = New SizeF
        rctDraw = New Rectangle
        sizD = New SizeF
        brsExp.Dispose()
        brsExp = Nothing

    End Sub

    ''' <summary>
    ''' Fills a w by h box, then draws its left and top edges in one color and its right and bottom
    ''' edges in another to give a bevel. The edges sit at x+w-1 and y+h-1, so the border stays
    ''' inside the box.
    ''' </summary>
    Private Sub DrawExplanatoryRect(ByVal Gr As Graphics, ByVal x As Integer, _
                                                          ByVal y As Integer, _
                                                          ByVal w As Integer, _
                                                          ByVal h As Integer, _
                                                          ByVal tLeftTopColor As Color, _
                                                          ByVal tRightBottomColor As Color, _
                                                          ByVal tPlotAreaColor As Color)
        Dim penLeftTop As New Pen(tLeftTopColor, 1)
        Dim penRightBottom As New Pen(tRightBottomColor, 1)
        Dim brsPlotArea As New SolidBrush(tPlotAreaColor)

        ' The fill comes first so that the four edge lines are not covered.
        Gr.FillRectangle(brsPlotArea, x, y, w, h)
        Gr.DrawLine(penLeftTop, x, y + h - 1, x, y)
        Gr.DrawLine(penLeftTop, x, y, x + w - 1, y)
        Gr.DrawLine(penRightBottom, x + w - 1, y, x + w - 1, y + h - 1)
        Gr.DrawLine(penRightBottom, x + w - 1, y + h - 1, x, y + h - 1)

        penLeftTop.Dispose()
        penLeftTop = Nothing
        penRightBottom.Dispose()
        penRightBottom = Nothing
        brsPlotArea.Dispose()
        brsPlotArea = Nothing
    End Sub

    ''' <summary>
    ''' Draws a separator at the left of the column and another at half the height, then stacks two
    ''' images selected by shortARM. A value outside 0 to 3 draws the separators only.
    ''' </summary>
    Private Sub DrawExplanatoryAlarm(ByVal Gr As Graphics, ByVal x As Integer, _
                                                           ByVal y As Integer, _
                                                           ByVal w As Integer, _
                                                           ByVal h As Integer, _
                                                           ByVal tRightBottomColor As Color, _
                                                           ByVal shortARM As Short)
        '６４＊６４ピクセルで描画

        Dim penRightBottom As New Pen(tRightBottomColor, 1)

        Gr.DrawLine(penRightBottom, x, y, x, y + h - 1)
        Gr.DrawLine(penRightBottom, x, y + h \ 2 - 1, x + w - 1, y + h \ 2 - 1)
        ' Bit 1 of shortARM selects the top image, 3 instead of 2, and bit 0 selects the bottom
        ' one, 1 instead of 0; for example, 2 gives images 3 and 0.
        Select Case shortARM
            Case 0  '01
                Gr.DrawImage(m_imagelistAram.Images(2), x + 1, y)
                Gr.DrawImage(m_imagelistAram.Images(0), x + 1, y + h \ 2)
            Case 1  '00
                Gr.DrawImage(m_imagelistAram.Images(2), x + 1, y)
                Gr.DrawImage(m_imagelistAram.Images(1), x + 1, y + h \ 2)
            Case 2  '11
                Gr.DrawImage(m_imagelistAram.Images(3), x + 1, y)
                Gr.DrawImage(m_imagelistAram.Images(0), x + 1, y + h \ 2)
            Case 3  '10
                Gr.DrawImage(m_imagelistAram.Images(3), x + 1, y)
                Gr.DrawImage(m_imagelistAram.Images(1), x + 1, y + h \ 2)
        End Select

        penRightBottom.Dispose()
        penRightBottom = Nothing

    End Sub

    ''' <summary>
    ''' The height of "0" in the MEMORI font. PrDraw adds it to the clip so that a single row of X
    ''' labels fits under the plot.
    ''' </summary>
    Private Function GetXMemoriHeight(ByVal Gr As Graphics) As Integer
        'PRを行うクラスでは４軸以上は出力できない仕様

        Dim SizText As New SizeF(Gr.MeasureString("0", m_cLabels("MEMORI").cFont))
        Return CInt(SizText.Height)
    End Function

    ''' <summary>
    ''' Counts the decimal places that the value's string form shows, so the labels can be formatted
    ''' to match the step. For example, 2.5 gives 1, 20 gives 0 and 0.25 gives 2.
    ''' </summary>
    Private Function GetDPoint(ByVal sngPara As Single) As Integer
        '小数点以下の桁数を返す
        'TOTALで２５桁程度必要
        Dim strB As String
        Dim nPOINT As Integer
        Dim sngC As Single
        Dim nCntC As Integer

        '１以下のＥまたはマイナス数を取り除く
        '小数点以下の桁数を調節する場合、ここも調整する必要がある
        If Math.Abs(sngPara) < 1 Then
            ' A value below 1 in magnitude can print in exponent form. It is multiplied by 10
            ' until it prints without one, and each multiplication is added back to the count at
            ' the end.
            sngC = sngPara
            Do
                strB = sngC.ToString.ToUpper
                If strB.IndexOf("E") = -1 Then
                    sngPara = sngC
                    Exit Do
                End If
                sngC *= 10
                nCntC += 1
            Loop
        End If

        ' Without a decimal point the count is 0; otherwise it is the number of characters after
        ' the point.
        strB = sngPara.ToString
        nPOINT = strB.IndexOf("."c)

        If nPOINT = -1 Then
            nPOINT = 0
        Else
            nPOINT = strB.Length - nPOINT - 1
        End If

        nPOINT += nCntC
        Return nPOINT
    End Function

    ''' <summary>
    ''' Draws one X label per step, under the bottom edge of the plot. With blnMemoriMaxMinOnly,
    ''' only the first and last positions get labels. For example, 0..1 with step 0.25 gives five
    ''' labels, formatted to two decimals.
    ''' </summary>
    Protected Sub DrawXAxisMemoriLabel(ByVal Gr As Graphics)
        '＜方針＞
        'ステップ毎に小数点以下の桁数が定まり、さらにその幅が文字列幅を基にしてその時のピクセル数から求まる。
        '幅の最大＞文字列の幅で決まる。　よって文字数を求めた後ピクセル数を求める。
        '桁数は
        '小数点がある場合＝最大の桁数で決まる
        '小数点がない場合＝ステップで決まる

        'ｘラベルのメモリライン用ラベルの描画


        'ラベルの設定
        Dim strL As String
        Dim clsLbl As clsLabel
        Dim sngX As Single
        '文字列の領域
        Dim ptfL As PointF
        Dim sizL As SizeF
        Dim nCnt1 As Integer
        Dim nNumOfXMemori As Integer
        Dim nStep As Integer
        Dim brsMemori As SolidBrush
        Dim strFormat As String
        Dim tool As New clsTool

        clsLbl = m_cLabels("MEMORI")
        brsMemori = New SolidBrush(clsLbl.tColor)
        sizL = New SizeF()

        ' The same rounded division count as DrawGraphBase, so the labels line up with the ticks.
        nNumOfXMemori = CInt((m_cXScale.sngMax - m_cXScale.sngMin) / m_cXScale.sngStep)

        'ステップ毎の文字列を基に求めた小数点以下の桁数を使用する。
        nStep = GetDPoint(m_cXScale.sngStep) 'm_cXScale.sngStepの小数点以下の桁数

        nCnt1 = 0
        ' The format is computed once from the step's decimal count and applied to every label.
        strFormat = m_cFormat.GetFormat(nStep, m_cXScale)
        sngX = m_cXScale.sngMin
        Do

            '文字列をつくり，その文字列より
            '座標を演算

            '描画座標の計算
            If (Not m_cXAxis.blnMemoriMaxMinOnly) OrElse _
               ((nCnt1 = 0) OrElse (nCnt1 = nNumOfXMemori)) Then
                ' The anchor is the tick's pixel on the bottom edge; SetPos moves it by position
                ' code 3, and then the text is moved down half its height.
                ptfL.X = GetPointFromPhysicX(sngX)
                ptfL.Y = CSng(GetPointFromPhysicY(m_cYScale.sngMin))

                strL = sngX.ToString(strFormat)
                sizL = tool.GetStringSizeF(Gr, clsLbl.cFont, strL)
                m_cSetPos.SetPos(sizL, strL, 3, ptfL)

                ' Shifting down by half the text height keeps the label from overlapping the
                ' bottom ticks.
                ptfL.Y += sizL.Height / 2

                '文字列の描画
                Gr.DrawString(strL, clsLbl.cFont, brsMemori, ptfL)

            End If
            nCnt1 += 1
            If nCnt1 > nNumOfXMemori Then
                Exit Do
            End If
            sngX += m_cXScale.sngStep
        Loop

        '後始末
        ptfL = New PointF
        sizL = New SizeF
        brsMemori.Dispose()
        brsMemori = Nothing
        tool = Nothing
    End Sub

    ''' <summary>
    ''' Draws one Y label per step at the plot's left edge, following the same step and format rules
    ''' as the X labels, with the max-and-min-only option read from the Y axis.
    ''' </summary>
    Protected Sub DrawYAxisMemoriLabel(ByVal Gr As Graphics)
        '＜方針＞
        'ステップ毎に小数点以下の桁数が定まり、さらにその幅が文字列幅を基にしてその時のピクセル数から求まる。
        '幅の最大＞文字列の幅で決まる。　よって文字数を求めた後ピクセル数を求める。
        '桁数は
        '小数点がある場合＝最大の桁数で決まる
        '小数点がない場合＝ステップで決まる


        'ラベルの設定
        Dim strL As String
        Dim clsLbl As clsLabel
        Dim sngY As Single
        '文字列の領域
        Dim ptfL As PointF
        Dim sizL As SizeF
        Dim nCnt1 As Integer
        Dim nNumOfYMemori As Integer
        Dim nStep As Integer
        Dim brsMemori As SolidBrush
        Dim strFormat As String
        Dim tool As New clsTool

        clsLbl = m_cLabels("MEMORI")
        brsMemori = New SolidBrush(clsLbl.tColor)
        sizL = New SizeF()
        Dim sngHei As Single
        ' The measured height is multiplied by this ratio before SetPos, so the placement uses the
        ' scaled height instead of the full line height.
        sngHei = tool.GetAscentRatio(clsLbl.cFont)
        nNumOfYMemori = CInt((m_cYScale.sngMax - m_cYScale.sngMin) / m_cYScale.sngStep)

        'ステップ毎の文字列を基に求めた小数点以下の桁数を使用する。
        nStep = GetDPoint(m_cYScale.sngStep) 'm_cYScale.sngStepの小数点以下の桁数

        nCnt1 = 0
        strFormat = m_cFormat.GetFormat(nStep, m_cYScale)
        sngY = m_cYScale.sngMin
        Do

            '文字列をつくり，その文字列より
            '座標を演算

            '描画座標の計算
            If (Not m_cYAxis.blnMemoriMaxMinOnly) OrElse _
               ((nCnt1 = 0) OrElse (nCnt1 = nNumOfYMemori)) Then
                ' Each label is anchored at the left edge of the plot at the step's pixel row.
                ptfL.X = m_tRect.Left
                ptfL.Y = GetPointFromPhysicY(sngY)

                strL = sngY.ToString(strFormat)
                sizL = tool.GetStringSizeF(Gr, clsLbl.cFont, strL)
                sizL.Height *= sngHei
                ' Position code 7 is applied to the anchor, and the text is then moved 4 pixels
                ' left so it clears the left ticks.
                m_cSetPos.SetPos(sizL, strL, 7, ptfL)

                ptfL.X -= 4
                '文字列の描画
                Gr.DrawString(strL, clsLbl.cFont, brsMemori, ptfL)

            End If
            nCnt1 += 1
            If nCnt1 > nNumOfYMemori Then
                Exit Do
            End If
            sngY += m_cYScale.sngStep
        Loop

        '後始末
        ptfL = New PointF
        sizL = New SizeF
        brsMemori.Dispose()
        brsMemori = Nothing
        tool = Nothing

    End Sub

    ''' <summary>
    ''' Places the X title relative to the plot's top-left, shifted left by the X sub label's width,
    ''' which DrawXLabelSub stores. Draw calls DrawXLabelSub first; in the other order the width
    ''' from a previous draw would be used.
    ''' </summary>
    Private Sub DrawXLabel(ByVal Gr As Graphics)
        'Ｘラベルの描画

        Dim ptfL As New PointF
        Dim clsLbl As clsLabel
        Dim brsX As SolidBrush
        Dim sizL As SizeF

        clsLbl = m_cLabels("XLABEL")

        brsX = New SolidBrush(clsLbl.tColor)

        ' With no earlier DrawXLabelSub call, the stored size is empty and the shift is zero.
        ptfL.X = m_tRect.Left - sizXLabelSub.Width
        ptfL.Y = CSng(m_tRect.Top)
        sizL = New SizeF(Gr.MeasureString(clsLbl.sText, clsLbl.cFont))
        m_cSetPos.SetPos(sizL, clsLbl.sText, 8, ptfL)
        ptfL.Y -= 2

        '文字列の描画
        Gr.DrawString(clsLbl.sText, clsLbl.cFont, brsX, ptfL)

        '後始末
        ptfL = New PointF
        sizL = New SizeF
        brsX.Dispose()
        brsX = Nothing

    End Sub

    ''' <summary>
    ''' Shared with DrawXLabel, which reads the width to offset the X title.
    ''' </summary>
    Dim sizXLabelSub As SizeF
    ''' <summary>
    ''' Anchors the X sub label at the bottom-right corner of the clip rectangle with position code
    ''' 8, and records its measured size for DrawXLabel.
    ''' </summary>
    Private Sub DrawXLabelSub(ByVal Gr As Graphics)
        'Ｘサブラベルの描画
        '一番下　（右）

        Dim ptfL As New PointF
        Dim clsLbl As clsLabel
        Dim brsX As SolidBrush
        Dim sizL As SizeF

        clsLbl = m_cLabels("XLABELSUB")

        brsX = New SolidBrush(clsLbl.tColor)

        ptfL.X = m_tRectClip.Left + m_tRectClip.Width
        ptfL.Y = m_tRectClip.Top + m_tRectClip.Height
        sizL = New SizeF(Gr.MeasureString(clsLbl.sText, clsLbl.cFont))
        sizXLabelSub = New SizeF(sizL)
        m_cSetPos.SetPos(sizL, clsLbl.sText, 8, ptfL)

        '文字列の描画
        Gr.DrawString(clsLbl.sText, clsLbl.cFont, brsX, ptfL)

        '後始末
        ptfL = New PointF
        sizL = New SizeF
        brsX.Dispose()
        brsX = Nothing

    End Sub

    ''' <summary>
    ''' Only the color comes from the YLABEL entry. The text and font come from the color overload.
    ''' </summary>
    Private Sub DrawYLabel(ByVal Gr As Graphics)
        'Ｙラベルの描画
        DrawYLabel(Gr, m_cLabels("YLABEL").tColor)
    End Sub

    ''' <summary>
    ''' The text is the sYTitle string and the font is the YLABELSUB label's font. It is anchored at
    ''' the visible left edge at the plot's vertical middle with position code 1.
    ''' </summary>
    Private Sub DrawYLabel(ByVal Gr As Graphics, ByVal tColor As Color)
        Dim ptfL As New PointF
        Dim clsLbl As clsLabel
        Dim strL As String
        Dim brsY As SolidBrush
        Dim sizL As SizeF

        clsLbl = m_cLabels("YLABELSUB")
        strL = m_sYTitle

        brsY = New SolidBrush(tColor)

        ptfL.X = m_tRectVisible.Left
        ptfL.Y = m_tRect.Y + m_tRect.Height \ 2
        sizL = New SizeF(Gr.MeasureString(strL, clsLbl.cFont))
        m_cSetPos.SetPos(sizL, strL, 1, ptfL)

        '文字列の描画
        Gr.DrawString(strL, clsLbl.cFont, brsY, ptfL)

        '後始末
        ptfL = New PointF
        sizL = New SizeF
        brsY.Dispose()
        brsY = Nothing

    End Sub

    ''' <summary>
    ''' Uses the same anchor as the Y title but position code 0, and takes both the text and the
    ''' color from the YLABELSUB entry.
    ''' </summary>
    Private Sub DrawYLabelSub(ByVal Gr As Graphics)
        'Ｙサブラベルの描画

        Dim ptfL As New PointF
        Dim clsLbl As clsLabel
        Dim brsY As SolidBrush
        Dim sizL As SizeF

        clsLbl = m_cLabels("YLABELSUB")

        brsY = New SolidBrush(clsLbl.tColor)

        ptfL.X = m_tRectVisible.Left
        ptfL.Y = m_tRect.Y + m_tRect.Height \ 2
        sizL = New SizeF(Gr.MeasureString(clsLbl.sText, clsLbl.cFont))
        m_cSetPos.SetPos(sizL, clsLbl.sText, 0, ptfL)

        '文字列の描画
        Gr.DrawString(clsLbl.sText, clsLbl.cFont, brsY, ptfL)

        '後始末
        ptfL = New PointF
        sizL = New SizeF
        brsY.Dispose()
        brsY = Nothing

    End Sub

    ''' <summary>
    ''' Draws rotated text by moving the origin to the point and rotating the transform, then
    ''' drawing at (0,0). Resetting the transform before and after keeps earlier and later drawing
    ''' unaffected.
    ''' </summary>
    Protected Sub DrawString(ByVal Gr As Graphics, ByVal cLabel As clsLabel, _
                                                   ByVal nPos As Integer, _
                                                   ByVal sngX As Single, _
                                                   ByVal sngY As Single, _
                                                   ByVal sngRotate As Single)
        '回転文字列の描画
        '呼ばれるときは描画の開始点を指定

        '原点を指定

        'サイズを取得
        m_cSetPos.SetPos(New SizeF(Gr.MeasureString(cLabel.sText, cLabel.cFont)), cLabel.sText, nPos, sngX, sngY, sngRotate)
        ' sngX and sngY are passed by value, so only the local copies given to SetPos can change
        ' before the translate uses them.
        Gr.ResetTransform()
        Gr.TranslateTransform(sngX, sngY)
        Gr.RotateTransform(sngRotate)
        Dim brsText As New SolidBrush(cLabel.tColor)
        Gr.DrawString(cLabel.sText, cLabel.cFont, brsText, 0, 0)
        Gr.ResetTransform()

        brsText.Dispose()
        brsText = Nothing

    End Sub

    ''' <summary>
    ''' Pixel positions of the monitor marks, one per line; -1 means no mark. DrawMoniMark moves
    ''' current into last after each draw.
    ''' </summary>
    Private nLastMoniGX() As Integer
    Private nLastMoniGY() As Integer
    Private nCurrMoniGX() As Integer
    Private nCurrMoniGY() As Integer
    ''' <summary>
    ''' Running data extremes. They start at sentinel values that CheckScale reads as no data, so
    ''' the first batch of values sets them.
    ''' </summary>
    Private sngXmax As Single = Single.MinValue
    Private sngXmin As Single = Single.MaxValue
    Private sngYmax As Single = Single.MinValue
    Private sngYmin As Single = Single.MaxValue

    ''' <summary>
    ''' Pixel positions of each line's last and current points. A -1 in either coordinate marks a
    ''' gap, and no segment is drawn from or to it.
    ''' </summary>
    Private nLastGX() As Integer
    Private nLastGY() As Integer
    Private nCurrGX() As Integer
    Private nCurrGY() As Integer
    ''' <summary>
    ''' Physical values of the last point drawn for each line, kept by ToLastXY.
    ''' </summary>
    Private sngLastX() As Single
    Private sngLastY() As Single

    ''' <summary>
    ''' -1 means no single-line redraw is pending. SetLineDataAll_NLine sets it only for the
    ''' duration of one Draw call.
    ''' </summary>
    Private iSetLineDataAll_NLine As Integer = -1


    ''' <summary>
    ''' Calls the paste step for the previous mark positions before the pre-cut step for the new
    ''' ones, so the cut at the new positions sees no old mark. The marks are then drawn and the
    ''' current positions become the last ones.
    ''' </summary>
    Private Sub DrawMoniMark(ByVal Gr As Graphics)
        'キャンセル後はモニタグループの描画は行わない

        m_cLines.MoniMarkImageCutBufPaste(nLastMoniGX, nLastMoniGY)

        ' The current positions must already hold values from DrawMoniSet.
        m_cLines.DrawMoniMarkPreCut(nCurrMoniGX, nCurrMoniGY)
        m_cLines.DrawMoniMark(Gr)

        CurrentMoniGxyToLastMoniGxy()
    End Sub

    ''' <summary>
    ''' Pastes the previous mark and end-mark buffers, draws each line's segment from its last to
    ''' its current pixel, then cuts and draws the end marks at the new pixels. The last step makes
    ''' the current pixels the starting point of the next segment.
    ''' </summary>
    Private Sub DrawLinePart(ByVal Gr As Graphics)
        'モニタデータが前回より前進している場合
        'ラインの直前の部分を描画

        m_cLines.MoniMarkImageCutBufPaste(nLastMoniGX, nLastMoniGY)
        m_cLines.LineEndMarkImageCutBufPaste(nLastGX, nLastGY)

        ' A line whose last or current pixel is -1 is passed here as well; its gap handling
        ' happens in the line collection.
        m_cLines.DrawLinePart(Gr, nLastGX, nLastGY, nCurrGX, nCurrGY)

        m_cLines.LineEndMarkImageCutBufPreCut(nCurrGX, nCurrGY)
        m_cLines.DrawLineEndMark(Gr)
        CurrentGxyToLastGxy()
    End Sub

    ''' <summary>
    ''' Pastes both sets of buffers once, extends every line over the new index range, then cuts and
    ''' draws the end marks at each line's final pixel.
    ''' </summary>
    Private Sub DrawLineMass(ByVal Gr As Graphics)
        '複数マーク間隔分前進している場合

        'モニタグループの描画をスキップ
        'モニタデータのセット後、前のマーク点からラインを描画

        m_cLines.MoniMarkImageCutBufPaste(nLastMoniGX, nLastMoniGY)
        m_cLines.LineEndMarkImageCutBufPaste(nLastGX, nLastGY)

        Dim clsL As clsLine

        ' Each line updates its own last pixels inside the per-line routine, so no bulk copy from
        ' current to last is needed here.
        For Each clsL In m_cLines.GetValueList

            DrawLineMass(Gr, clsL)

        Next

        m_cLines.LineEndMarkImageCutBufPreCut(nCurrGX, nCurrGY)
        m_cLines.DrawLineEndMark(Gr)

    End Sub

    ''' <summary>
    ''' Converts each index from nPreEndPoint to m_nEndPoint. A valid point is joined to the
    ''' previous valid one, and a hole or failed conversion clears the last pixel, so the next valid
    ''' point starts a new run.
    ''' </summary>
    Private Sub DrawLineMass(ByVal Gr As Graphics, ByVal cLine As clsLine)
        'NendPointから最後の点まで描くとラインの種類、マークの種類で速度が異なる
        'Bold,Dash,DashDot1,DashDot2,DashDotDot,Dot,Solid,セグメントライン,マーク（種類??）
        'マークを（●で）を10個描画するときCPU80％

        Dim sngX As Single
        Dim sngY As Single

        Dim nIndx As Integer = cLine.nIndex
        Dim nCnt1 As Integer

        ' nPreEndPoint is the end index from the previous draw, so the first pass reconverts an
        ' already drawn sample.
        For nCnt1 = nPreEndPoint To m_nEndPoint

            'LastX, LastY, CurrX,CurrYのデバイス座標
            m_cDatas.GetValueByKey(m_cChs(nIndx).nXCh, nCnt1, sngX)
            m_cDatas.GetValueByKey(m_cChs(nIndx).nYCh, nCnt1, sngY)
            GetPointFromPhysic(sngX, sngY, nCurrGX(nIndx), nCurrGY(nIndx))

            ' An invalid point draws nothing and breaks the chain.
            If GetInvalidPoint(nCurrGX(nIndx), nCurrGY(nIndx)) Then
                LastGxyClear(nIndx)
            Else
                ' Both coordinates of the previous point must be valid before a segment is drawn
                ' to the new one.
                If GetValidPoint(nLastGX(nIndx), nLastGY(nIndx)) Then
                    '前回の値がＸまたはＹが上限値の場合
                    '  ラインは描画しない 
                    cLine.DrawLine(Gr, nLastGX(nIndx), nLastGY(nIndx), nCurrGX(nIndx), nCurrGY(nIndx))
                End If
                Dim nMark As Integer
                ' Marks are keyed to the absolute data index, so they fall on the same samples in
                ' incremental and full draws. For example, an interval of 5 marks indices 0, 5, 10
                ' and so on. An interval of 0 throws, and Draw catches it.
                Math.DivRem(nCnt1, cLine.nLineMarkIntv, nMark)
                If nMark = 0 Then
                    cLine.DrawMark(Gr, nCurrGX(nIndx), nCurrGY(nIndx))
                End If
                CurrentGxyToLastGxy(nIndx)
            End If
        Next
        'SetNextLimit対応
        ToLastXY(nIndx, sngX, sngY)
    End Sub

    ''' <summary>
    ''' Discards only this line's cached mark and end-mark buffers, redraws its whole curve, then
    ''' cuts and draws its end mark. The other lines' buffers and pixels stay as they are.
    ''' </summary>
    Private Sub DrawLineAll_NLine(ByVal Gr As Graphics, ByVal iLine As Integer)
        '座標計算は毎回行う
        'ラインのDraw毎にキャッシュされていたマークデータは消されるが描画は行われずクリアされるのみ
        m_cLines.MoniMarkImageCutBufPasteCancel(iLine)
        m_cLines.LineEndMarkImageCutBufPasteCancel(iLine)

        ' The line is drawn over the existing image. Pixels left by an earlier drawing of this
        ' line are not erased here.
        DrawLineAll(Gr, m_cLines(iLine))

        'ラインの終点のマークのクリッピングと描画（常に行う）
        m_cLines.LineEndMarkImageCutBufPreCut(iLine, nCurrGX(iLine), nCurrGY(iLine))
        m_cLines.DrawLineEndMark(Gr, iLine)

    End Sub

    ''' <summary>
    ''' Discards every line's cached buffers without pasting them, because a full redraw has already
    ''' repainted what they covered. It then redraws every curve and places fresh end marks.
    ''' </summary>
    Private Sub DrawLineAll(ByVal Gr As Graphics)
        '座標計算は毎回行う
        'ラインのDraw毎にキャッシュされていたマークデータは消されるが描画は行われずクリアされるのみ
        m_cLines.MoniMarkImageCutBufPasteCancel() 'キャンセルの後に呼ばれる場合もある。メモリに保持して出力等に使用する。
        m_cLines.LineEndMarkImageCutBufPasteCancel()

        Dim clsL As clsLine

        ' Each line resets its own pixel state before drawing, so lines do not share points.
        For Each clsL In m_cLines.GetValueList

            DrawLineAll(Gr, clsL)

        Next

        'ラインの終点のマークのクリッピングと描画（常に行う）
        m_cLines.LineEndMarkImageCutBufPreCut(nCurrGX, nCurrGY)
        m_cLines.DrawLineEndMark(Gr)

    End Sub

    ''' <summary>
    ''' Converts every index from m_nStartPoint to m_nEndPoint for one line, with the same gap and
    ''' mark rules as the incremental range drawer.
    ''' </summary>
    Private Sub DrawLineAll(ByVal Gr As Graphics, ByVal cLine As clsLine)
        '開始点から終了点までラインを描画する

        Dim sngX As Single
        Dim sngY As Single
        Dim nIndx As Integer = cLine.nIndex
        Dim nCnt1 As Integer

        ' Clearing both pixel pairs first stops the curve from joining a point left over from an
        ' earlier draw.
        CurrentGxyClear(nIndx)
        LastGxyClear(nIndx)

        For nCnt1 = m_nStartPoint To m_nEndPoint

            'LastX, LastY, CurrX,CurrYのデバイス座標
            m_cDatas.GetValueByKey(m_cChs(nIndx).nXCh, nCnt1, sngX)
            m_cDatas.GetValueByKey(m_cChs(nIndx).nYCh, nCnt1, sngY)
            GetPointFromPhysic(sngX, sngY, nCurrGX(nIndx), nCurrGY(nIndx))

            If GetInvalidPoint(nCurrGX(nIndx), nCurrGY(nIndx)) Then
                LastGxyClear(nIndx)
            Else
                If GetValidPoint(nLastGX(nIndx), nLastGY(nIndx)) Then
                    '前回の値がＸまたはＹが上限値の場合
                    '  ラインは描画しない 
                    cLine.DrawLine(Gr, nLastGX(nIndx), nLastGY(nIndx), nCurrGX(nIndx), nCurrGY(nIndx))
                End If
                Dim nMark As Integer
                Math.DivRem(nCnt1, cLine.nLineMarkIntv, nMark)
                If nMark = 0 Then
                    cLine.DrawMark(Gr, nCurrGX(nIndx), nCurrGY(nIndx))
                End If
                CurrentGxyToLastGxy(nIndx)
            End If

        Next

        'SetNextLimit対応
        ToLastXY(nIndx, sngX, sngY)

    End Sub

    ''' <summary>
    ''' Copies each line's value from the arrays into the last physical values. Both arrays need at
    ''' least nNumOfLine entries.
    ''' </summary>
    Private Sub ToLastXY(ByVal sngX() As Single, ByVal sngY() As Single)
        Dim nCnt1 As Integer

        For nCnt1 = 0 To m_mNumOfLine
            ToLastXY(nCnt1, sngX, sngY)
        Next
    End Sub

    Private Sub ToLastXY(ByVal nIndex As Integer, ByVal sngX() As Single, ByVal sngY() As Single)
        sngLastX(nIndex) = sngX(nIndex)
        sngLastY(nIndex) = sngY(nIndex)
    End Sub

    Private Sub ToLastXY(ByVal nIndex As Integer, ByVal sngX As Single, ByVal sngY As Single)
        'SetNextLimit対応
        sngLastX(nIndex) = sngX
        sngLastY(nIndex) = sngY
    End Sub
    ''' <summary>
    ''' -1 is the same marker the conversions return for holes, so a cleared pixel and a hole are
    ''' treated the same by the validity tests.
    ''' </summary>
    Private Sub CurrentGxyClear()
        Dim nCnt1 As Integer
        For nCnt1 = 0 To m_mNumOfLine
            CurrentGxyClear(nCnt1)
        Next
    End Sub

    Private Sub CurrentGxyClear(ByVal nIndex As Integer)
        nCurrGX(nIndex) = -1
        nCurrGY(nIndex) = -1
    End Sub

    Private Sub LastGxyClear()
        Dim nCnt1 As Integer
        For nCnt1 = 0 To m_mNumOfLine
            LastGxyClear(nCnt1)
        Next
    End Sub

    ''' <summary>
    ''' Clearing the last pixel means the next valid point is drawn as a mark only, not joined by a
    ''' segment.
    ''' </summary>
    Private Sub LastGxyClear(ByVal nIndex As Integer)
        nLastGX(nIndex) = -1
        nLastGY(nIndex) = -1
    End Sub

    Private Sub CurrentGxyToLastGxy()
        Dim nCnt1 As Integer
        For nCnt1 = 0 To m_mNumOfLine
            CurrentGxyToLastGxy(nCnt1)
        Next
    End Sub

    ''' <summary>
    ''' Run after each valid point so that the next point is joined to this one.
    ''' </summary>
    Private Sub CurrentGxyToLastGxy(ByVal nIndex As Integer)
        nLastGX(nIndex) = nCurrGX(nIndex)
        nLastGY(nIndex) = nCurrGY(nIndex)
    End Sub

    Private Sub CurrentMoniGxyClear()
        Dim nCnt1 As Integer
        For nCnt1 = 0 To m_mNumOfLine
            CurrentMoniGxyClear(nCnt1)
        Next
    End Sub

    Private Sub CurrentMoniGxyClear(ByVal nIndex As Integer)
        nCurrMoniGX(nIndex) = -1
        nCurrMoniGY(nIndex) = -1
    End Sub


    Private Sub LastMoniGxyClear()
        Dim nPntOfLine As Integer
        For nPntOfLine = 0 To m_mNumOfLine
            LastMoniGxyClear(nPntOfLine)
        Next
    End Sub

    Private Sub LastMoniGxyClear(ByVal Index As Integer)
        nLastMoniGX(Index) = -1
        nLastMoniGY(Index) = -1
    End Sub

    Private Sub CurrentMoniGxyToLastMoniGxy()
        Dim nCnt1 As Integer
        For nCnt1 = 0 To m_mNumOfLine
            CurrentMoniGxyToLastMoniGxy(nCnt1)
        Next
    End Sub

    Private Sub CurrentMoniGxyToLastMoniGxy(ByVal nIndex As Integer)
        nLastMoniGX(nIndex) = nCurrMoniGX(nIndex)
        nLastMoniGY(nIndex) = nCurrMoniGY(nIndex)
    End Sub

    ''' <summary>
    ''' Valid only when both coordinates differ from -1; it is the exact complement of
    ''' GetInvalidPoint.
    ''' </summary>
    Private Function GetValidPoint(ByVal nX As Integer, ByVal nY As Integer) As Boolean
        If nX <> -1 AndAlso nY <> -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Invalid if either coordinate is -1, so a hole on one axis alone is enough to break a curve.
    ''' </summary>
    Private Function GetInvalidPoint(ByVal nX As Integer, ByVal nY As Integer) As Boolean
        If nX = -1 OrElse nY = -1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Seeded with the running value, so it only widens it. For example, a running max of 50 and
    ''' values {30, hole, 70} give 70. An empty array returns the seed.
    ''' </summary>
    Private Function GetMax(ByVal sngMax As Single, ByVal sngXY() As Single) As Single
        Dim sngPara As Single
        For Each sngPara In sngXY
            If sngPara <> m_sngHoleData Then
                sngMax = Math.Max(sngMax, sngPara)
            End If
        Next
        Return sngMax
    End Function

    ''' <summary>
    ''' Mirrors the seeded GetMax: it can only lower the running minimum and skips holes.
    ''' </summary>
    Private Function GetMin(ByVal sngMin As Single, ByVal sngXY() As Single) As Single
        Dim sngPara As Single
        For Each sngPara In sngXY
            If sngPara <> m_sngHoleData Then
                sngMin = Math.Min(sngMin, sngPara)
            End If
        Next
        Return sngMin
    End Function
    ''' <summary>
    ''' Unseeded, so an array of only holes returns Single.MinValue, which CheckScale takes as no
    ''' data.
    ''' </summary>
    Private Function GetMax(ByVal sngXY() As Single) As Single
        Dim sngMax As Single = Single.MinValue
        Dim sngPara As Single
        For Each sngPara In sngXY
            If sngPara <> m_sngHoleData Then
                sngMax = Math.Max(sngMax, sngPara)
            End If
        Next
        Return sngMax
    End Function

    ''' <summary>
    ''' Returns Single.MaxValue when every entry is a hole, matching CheckScale's no-data sentinel
    ''' for the minimum.
    ''' </summary>
    Private Function GetMin(ByVal sngXY() As Single) As Single
        Dim sngMin As Single = Single.MaxValue
        Dim sngPara As Single
        For Each sngPara In sngXY
            If sngPara <> m_sngHoleData Then
                sngMin = Math.Min(sngMin, sngPara)
            End If
        Next
        Return sngMin
    End Function

#Region "***カーソル***"
    ''' <summary>
    ''' SetCursorOn calls SetInit_Cursor only while this is 0, so the cursor boxes are set up once.
    ''' </summary>
    Private m_nFlagCursor As Integer = 0 ' 0はカーソルは未設定 1は設定済み
    Private m_tCursorColor As Color = Color.Blue
    ''' <summary>
    ''' The N and S boxes are the top and bottom handle bars, the Move boxes stand in for them
    ''' during a drag, and the WLine and ELine boxes are the one-pixel range edges.
    ''' </summary>
    Private WithEvents pictCursorN As New PictureBox
    Private WithEvents pictCursorS As New PictureBox
    Private WithEvents pictCursorMoveS As New PictureBox
    Private WithEvents pictCursorMoveN As New PictureBox
    Private WithEvents pictCursorWLine As New PictureBox
    Private WithEvents pictCursorELine As New PictureBox
    Private m_pictCursorCurrent As PictureBox
    ''' <summary>
    ''' Size of the square handles at each end of a bar. The cursor's minimum width is twice this,
    ''' 14 pixels.
    ''' </summary>
    Private m_nCursorPointWH As Integer = 7

    ''' <summary>
    ''' Hides the six boxes, colors them, and adds them to m_pictGraph's controls, so pictGraph must
    ''' be set first.
    ''' </summary>
    Public Sub SetInit_Cursor()
        Dim pictCursor() As PictureBox = {pictCursorN, pictCursorS, pictCursorMoveN, pictCursorMoveS, _
                                          pictCursorWLine, pictCursorELine}
        Dim nCnt1 As Integer
        Dim pictTmp As PictureBox

        For nCnt1 = 0 To pictCursor.Length - 1
            pictTmp = pictCursor(nCnt1)
            pictTmp.Visible = False
            pictTmp.BackColor = Color.Blue
            m_pictGraph.Controls.Add(pictCursor(nCnt1))
        Next
        m_nFlagCursor = 1
    End Sub

    Private Sub Finalize_Cursor()
        pictCursorN = Nothing
        pictCursorS = Nothing
        pictCursorMoveS = Nothing
        pictCursorMoveN = Nothing
        pictCursorWLine = Nothing
        pictCursorELine = Nothing
    End Sub

    ''' <summary>
    ''' SetCursorOn sets this to 1 and SetCursorOff sets it to 0; nothing shown reads it.
    ''' </summary>
    Private m_nCursorOnOff As Integer '1はオン
    Public Property nCursorOnOff() As Integer
        Get
            Return m_nCursorOnOff
        End Get
        Set(ByVal Value As Integer)
            m_nCursorOnOff = Value
        End Set
    End Property

    Private m_sngCursorBegin As Single
    Public Property sngCursorBegin() As Single
        Get
            Return m_sngCursorBegin
        End Get
        Set(ByVal Value As Single)
            m_sngCursorBegin = Value
        End Set
    End Property
    Private m_sngCursorEnd As Single
    Public Property sngCursorEnd() As Single
        Get
            Return m_sngCursorEnd
        End Get
        Set(ByVal Value As Single)
            m_sngCursorEnd = Value
        End Set
    End Property
    ''' <summary>
    ''' Filled by GetIndex_CursorBegin, with -1 when no sample qualifies.
    ''' </summary>
    Private m_nIndex_CursorBegin As Integer
    Public Property nIndex_CursorBegin() As Integer
        Get
            Return m_nIndex_CursorBegin
        End Get
        Set(ByVal Value As Integer)
            m_nIndex_CursorBegin = Value
        End Set
    End Property
    Private m_nIndex_CursorEnd As Integer
    Public Property nIndex_CursorEnd() As Integer
        Get
            Return m_nIndex_CursorEnd
        End Get
        Set(ByVal Value As Integer)
            m_nIndex_CursorEnd = Value
        End Set
    End Property

    ''' <summary>
    ''' Reports the final begin and end values after clamping and the minimum width adjustment, so a
    ''' listener may receive values different from those passed in.
    ''' </summary>
    Friend Event evtSetCursorOn(ByVal sender As Object, ByVal sngCursorBegin As Single, ByVal sngCursorEnd As Single)
    ''' <summary>
    ''' Re-lays the visible cursor from its stored physical range using the current m_tRect, so
    ''' tRect should already match the new size when the host resizes.
    ''' </summary>
    Private Sub pictGraphCursorOn_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_pictGraph.Resize
        If m_nFlagCursor = 1 AndAlso _
           pictCursorWLine.Visible = True Then
            SetCursorOn()
        End If
    End Sub

    ''' <summary>
    ''' An infinite begin selects the whole current X scale. Otherwise both values are stored as
    ''' given, then the cursor is laid out.
    ''' </summary>
    Public Sub SetCursorOn(ByVal sngBegin As Single, ByVal sngEnd As Single)
        If m_nFlagCursor = 0 Then
            SetInit_Cursor()
        End If
        m_nCursorOnOff = 1
        If Single.IsInfinity(sngBegin) Then
            m_sngCursorBegin = m_cXScale.sngMin
            m_sngCursorEnd = m_cXScale.sngMax
        Else
            m_sngCursorBegin = sngBegin
            m_sngCursorEnd = sngEnd
        End If
        SetCursorOn()
    End Sub

    ''' <summary>
    ''' Converts the range to pixels, clamps a begin outside the plot to its left edge and an end
    ''' outside it to its right edge, enforces the minimum width, positions the bars and lines, and
    ''' raises the event.
    ''' </summary>
    Private Sub SetCursorOn()
        Dim anX(3) As Integer
        Dim anY(3) As Integer

        anX(0) = GetPointFromPhysicX(m_sngCursorBegin)
        anY(0) = m_tRect.Y
        ' A failed conversion returns -1, which is left of the plot, so it also clamps.
        If anX(0) < m_tRect.X OrElse _
           anX(0) > m_tRect.X + m_tRect.Width Then
            anX(0) = m_tRect.X
        End If

        anX(1) = GetPointFromPhysicX(m_sngCursorBegin)
        anY(1) = m_tRect.Y + m_tRect.Height
        If anX(1) < m_tRect.X OrElse _
           anX(1) > m_tRect.X + m_tRect.Width Then
            anX(1) = m_tRect.X
        End If

        anX(2) = GetPointFromPhysicX(m_sngCursorEnd)
        anY(2) = m_tRect.Y
        If anX(2) < m_tRect.X OrElse _
           anX(2) > m_tRect.X + m_tRect.Width Then
            anX(2) = m_tRect.X + m_tRect.Width
        End If

        anX(3) = GetPointFromPhysicX(m_sngCursorEnd)
        anY(3) = m_tRect.Y + m_tRect.Height
        If anX(3) < m_tRect.X OrElse _
           anX(3) > m_tRect.X + m_tRect.Width Then
            anX(3) = m_tRect.X + m_tRect.Width
        End If

        '幅が最小幅より小さくなる場合の調整
        If anX(2) - anX(0) < m_nCursorPointWH * 2 Then
            ' For example, X=50 with begin at pixel 100 and end at 105 is 5 wide, under 14, so end
            ' becomes 114 and its physical value is recomputed. At the left edge, end is pushed
            ' right; at the right edge, begin is pulled left.
            If anX(0) = m_tRect.X Then
                anX(2) = m_tRect.X + m_nCursorPointWH * 2
                m_sngCursorEnd = GetPhysicFromPointX(anX(2))
            ElseIf anX(2) = m_tRect.X + m_tRect.Width Then
                anX(0) = m_tRect.X + m_tRect.Width - m_nCursorPointWH * 2
                m_sngCursorBegin = GetPhysicFromPointX(anX(0))
            Else
                anX(2) = anX(0) + m_nCursorPointWH * 2
                m_sngCursorEnd = GetPhysicFromPointX(anX(2))
            End If
        End If


        ' Each bar is centred on its edge and widened by one handle: with begin 100, end 114 and
        ' handle 7, it is 21 wide at x 97 and top minus 3.
        With pictCursorN
            .Size = New System.Drawing.Size(anX(2) - anX(0) + m_nCursorPointWH, m_nCursorPointWH)
            .Location = New Point(anX(0) - m_nCursorPointWH \ 2, anY(0) - m_nCursorPointWH \ 2)
            .Visible = True
        End With
        With pictCursorS
            .Size = New System.Drawing.Size(anX(2) - anX(0) + m_nCursorPointWH, m_nCursorPointWH)
            .Location = New Point(anX(0) - m_nCursorPointWH \ 2, anY(3) - m_nCursorPointWH \ 2)
            .Visible = True
        End With

        ' The edge lines are one pixel wide and exactly as tall as the plot area.
        With pictCursorWLine
            .Bounds = New Rectangle(anX(0), m_tRect.Y, 1, m_tRect.Height)
            .Visible = True
        End With
        With pictCursorELine
            .Bounds = New Rectangle(anX(2), m_tRect.Y, 1, m_tRect.Height)
            .Visible = True
        End With

        ' Every path that moves the cursor ends here, including the end of a drag.
        RaiseEvent evtSetCursorOn(Me, m_sngCursorBegin, m_sngCursorEnd)
    End Sub

    Public Sub SetCursorOff()
        Dim pict() As PictureBox

        pict = New PictureBox() {pictCursorN, pictCursorS, _
                                 pictCursorWLine, pictCursorELine}
        Dim nCnt1 As Integer

        For nCnt1 = 0 To pict.Length - 1
            pict(nCnt1).Visible = False
        Next
        m_nCursorOnOff = 0
    End Sub

    Private m_pX_Cursor As Integer
    Private m_pY_Cursor As Integer
    Private m_nCursorResizeType As Integer
    Private Enum eCursorResizeType
        nNone = 0
        nLeft = 1
        nRight = 2
        nWidth = 3
    End Enum

    ''' <summary>
    ''' A press within a handle's width of either end resizes that side; anywhere else moves the
    ''' whole range. For example, on a 21-pixel bar, X below 7 grabs the left, X above 14 the right.
    ''' </summary>
    Private Sub pictCursor_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pictCursorN.MouseDown, pictCursorS.MouseDown
        m_pictCursorCurrent = CType(sender, PictureBox)

        Dim pictCursorMove As PictureBox = Nothing

        If m_pictCursorCurrent Is pictCursorN Then
            pictCursorMove = pictCursorMoveN
        ElseIf m_pictCursorCurrent Is pictCursorS Then
            pictCursorMove = pictCursorMoveS
        End If

        If e.X < m_nCursorPointWH Then
            m_nCursorResizeType = eCursorResizeType.nLeft
        ElseIf e.X > m_pictCursorCurrent.Width - m_nCursorPointWH Then
            m_nCursorResizeType = eCursorResizeType.nRight
        Else
            m_nCursorResizeType = eCursorResizeType.nWidth
        End If

        pictCursorMove.Bounds = m_pictCursorCurrent.Bounds
        pictCursorMove.Visible = True
        With pictCursorMove
            .BringToFront()
            .Capture = True
        End With

        m_pX_Cursor = e.X
        m_pY_Cursor = e.Y
        m_pictCursorCurrent.Visible = False

    End Sub

    Private Sub pictCursorMove_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pictCursorMoveN.MouseMove, pictCursorMoveS.MouseMove
        Dim pictCursorMove As PictureBox = CType(sender, PictureBox)
        Dim pictCursorTmp As PictureBox = Nothing

        ' Right resize example: a bar 21 wide pressed at 17 and dragged to 27 becomes 27+(21-17) =
        ' 31 wide. Left resize moves the left edge and shrinks the width by the same amount.
        Select Case m_nCursorResizeType
            Case eCursorResizeType.nLeft
                With pictCursorMove
                    .Bounds = New Rectangle(.Left + (e.X - m_pX_Cursor), .Top, .Width - (e.X - m_pX_Cursor), .Height)
                End With
            Case eCursorResizeType.nRight
                ' The right-edge formula keeps the press point's distance from the right end
                ' constant.
                pictCursorMove.Width = e.X + (m_pictCursorCurrent.Width - m_pX_Cursor)
            Case eCursorResizeType.nWidth
                pictCursorMove.Left += e.X - m_pX_Cursor
        End Select

        ' The opposite bar keeps its own top and height and copies only the horizontal span.
        If pictCursorMove Is pictCursorMoveN Then
            pictCursorTmp = pictCursorS
        ElseIf pictCursorMove Is pictCursorMoveS Then
            pictCursorTmp = pictCursorN
        End If
        With pictCursorTmp
            .Bounds = New Rectangle(pictCursorMove.Left, .Top, pictCursorMove.Width, .Height)
        End With

        ' The lines sit at the handle centres, the same points that mouse up converts back to
        ' physical values.
        pictCursorWLine.Left = pictCursorMove.Left + m_nCursorPointWH \ 2
        pictCursorELine.Left = pictCursorMove.Left + pictCursorMove.Width - 1 - m_nCursorPointWH \ 2

    End Sub
    Private Sub pictCursorMove_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pictCursorMoveN.MouseUp, pictCursorMoveS.MouseUp
        'Mouse_Upの直前にMouse_Downが発生してMouse_Downの中でCaptureがセットされた後にCaptureがクリアされMouse_Upがカーソルの再描画してしまう。
        'マウス移動中に画面外へ飛び出した時にカーソルがおかしくなる現象があった原因がこれみたい
        Dim pictCursor As PictureBox = Nothing
        Dim pictCursorMove As PictureBox = CType(sender, PictureBox)

        If pictCursorMove Is pictCursorMoveN Then
            pictCursor = pictCursorN
        ElseIf pictCursorMove Is pictCursorMoveS Then
            pictCursor = pictCursorS
        End If

        ' The real bar is shown at the dragged position before SetCursorOn recomputes its final
        ' layout.
        pictCursor.Bounds = pictCursorMove.Bounds
        pictCursor.Visible = True
        pictCursor.BringToFront()


        ' The inverse of SetCursorOn's layout: a bar at x 97 and 21 wide gives begin at pixel 100
        ' and end at 97+21-1-3 = 114.
        m_sngCursorBegin = GetPhysicFromPointX(pictCursor.Left + m_nCursorPointWH \ 2)
        m_sngCursorEnd = GetPhysicFromPointX(pictCursor.Left + pictCursor.Width - 1 - m_nCursorPointWH \ 2)
        pictCursorMove.Visible = False
        SetCursorOn()
    End Sub
    ''' <summary>
    ''' Forces an immediate repaint so the handle squares stay at both ends while a bar is resized.
    ''' </summary>
    Private Sub pictCursor_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictCursorN.Resize, pictCursorS.Resize, pictCursorMoveS.Resize, pictCursorMoveN.Resize
        Dim pict As PictureBox = CType(sender, PictureBox)
        pict.Invalidate()
        pict.Update()
    End Sub
    ''' <summary>
    ''' Fills the bar with the cursor color and draws a white square inset by one pixel at each end.
    ''' On a 21-pixel bar the squares are 5 by 5 at x 1 and x 15.
    ''' </summary>
    Private Sub pictCursor_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pictCursorN.Paint, pictCursorS.Paint, pictCursorMoveS.Paint, pictCursorMoveN.Paint
        'カーソルを描画
        Dim pict As PictureBox = CType(sender, PictureBox)
        Dim brsWhite As New SolidBrush(Color.White)

        e.Graphics.Clear(m_tCursorColor)
        ' The right square starts one pixel inside the last handle cell, leaving a one-pixel
        ' colored border on that side too.
        e.Graphics.FillRectangle(brsWhite, 1, 1, m_nCursorPointWH - 2, m_nCursorPointWH - 2)
        e.Graphics.FillRectangle(brsWhite, pict.Width - m_nCursorPointWH + 1, 1, m_nCursorPointWH - 2, m_nCursorPointWH - 2)

    End Sub

    Private Sub pictCursorLine_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pictCursorWLine.Resize, pictCursorELine.Resize
        Dim pict As PictureBox = CType(sender, PictureBox)
        pict.Invalidate()
        pict.Update()
    End Sub
    ''' <summary>
    ''' The edge lines are plain fills of the cursor color.
    ''' </summary>
    Private Sub pictCursorLine_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) _
    Handles pictCursorWLine.Paint, pictCursorELine.Paint
        e.Graphics.Clear(m_tCursorColor)
    End Sub

    Public Function GetIndex_CursorBegin() As Integer
        Dim sngX() As Single
        Dim nCnt1 As Integer

        nIndex_CursorBegin = -1
        ReDim sngX(0)

        ' The array is read by data index, so it needs entries up to m_nEndPoint.
        m_cDatas.GetDataArrayByKey(Me.m_cChs(0).nXCh, sngX)

        With Me
            For nCnt1 = .m_nStartPoint To .m_nEndPoint
                ' Because the test is at-or-above, a begin that falls between two samples selects
                ' the later one.
                If sngX(nCnt1) >= .m_sngCursorBegin Then
                    nIndex_CursorBegin = nCnt1
                    Exit For
                End If
            Next
        End With

        Return nIndex_CursorBegin
    End Function
    ''' <summary>
    ''' Scans backward from m_nEndPoint to m_nStartPoint and returns the last index whose X is at
    ''' most the cursor end, or -1 when none qualifies.
    ''' </summary>
    Public Function GetIndex_CursorEnd() As Integer
        Dim sngX() As Single
        '"-------Ｘの配列取得部分に注意（Tag=9)-------"
        Dim nCnt1 As Integer

        m_nIndex_CursorEnd = -1
        ReDim sngX(0)

        m_cDatas.GetDataArrayByKey(m_cChs(0).nXCh, sngX)

        With Me
            ' Going from the end downward makes the first hit the highest qualifying index, so an
            ' end between two samples selects the earlier one.
            For nCnt1 = .m_nEndPoint To .m_nStartPoint Step -1
                If sngX(nCnt1) <= m_sngCursorEnd Then
                    nIndex_CursorEnd = nCnt1
                    Exit For
                End If
            Next
        End With

        Return Me.m_nIndex_CursorEnd
    End Function
#End Region

End Class
