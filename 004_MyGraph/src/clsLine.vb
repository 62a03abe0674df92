' Draws one graph series and its marks. clsLine holds the line's style, width, color and cap, plus
' settings for three marks: the per-point mark, the Moni mark and the end mark. It turns each
' style into a drawer object from the classes below. SetLineSub rebuilds the clsLineBase subclass
' whenever the style, width or cap changes, and SetMarkSub rebuilds a clsMarkBase subclass when a
' mark size is set. Segments go through DrawLinePart, which skips the line when a mark corner
' would fall left of or above the origin, then calls DrawMark and DrawLine. The Moni and end marks
' are drawn at a rectangle fixed by a PreCut call, whose clsImageCutBuf is cut there and pasted
' later by the matching Paste call.
Option Strict On
Option Explicit On

Imports System.Drawing
Public Class clsLine : Implements IDisposable

    '表示データ
    Protected m_blnDisposed As Boolean = False 'Disposeフラグ

    ''' <summary>
    ''' Current line drawer. It stays Nothing until SetLineSub first runs, so DrawLine and
    ''' DrawLine_Printer need SetLine, or the eLineStyle, nLineWidth or eLineCap setter, to have run
    ''' first.
    ''' </summary>
    Private m_cLineType As clsLineBase
    ''' <summary>
    ''' Mark drawers for the per-point, Moni and end marks. New builds them for circle style, and
    ''' the matching size property replaces them.
    ''' </summary>
    Private m_cLineMark As clsMarkBase
    Private m_cMoniMark As clsMarkBase
    Private m_cLineEndMark As clsMarkBase
    Private m_nIndex As Integer
    ''' <summary>
    ''' Buffers that get the mark rectangle and are cut in the PreCut calls and pasted in the Paste
    ''' calls; Dispose disposes them.
    ''' </summary>
    Private m_cMoniMarkImageCutBuf As New clsImageCutBuf
    Private m_cLineEndMarkImageCutBuf As New clsImageCutBuf

    ''' <summary>
    ''' Color the mark bitmaps are cleared to and then made transparent. Any mark pixel of exactly
    ''' this color vanishes too.
    ''' </summary>
    Private m_tColorTransparent As Color = Color.White

    ''' <summary>
    ''' Disposes the image cut buffers and drops the other references. Pens and brushes are
    ''' created and disposed inside each draw call, so nothing else is held. A second call does
    ''' nothing.
    ''' </summary>
    Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_cLineType = Nothing
            m_cLineMark = Nothing
            m_cMoniMark = Nothing
            m_cLineEndMark = Nothing
            If m_cMoniMarkImageCutBuf IsNot Nothing Then m_cMoniMarkImageCutBuf.Dispose()
            If m_cLineEndMarkImageCutBuf IsNot Nothing Then m_cLineEndMarkImageCutBuf.Dispose()
            m_cMoniMarkImageCutBuf = Nothing
            m_cLineEndMarkImageCutBuf = Nothing
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub


    ''' <summary>
    ''' Field initializers have already run, so the three marks are built with size 9, their default
    ''' colors and outline width 1. The line drawer is not built here.
    ''' </summary>
    Sub New()
        m_eLineStyle = eLineStyles.nSolid
        m_nLineWidth = 1
        m_eLineMarkStyle = eMarkStyles.nCircle
        SetMarkSub(m_cLineMark, m_eLineMarkStyle, m_nLineMarkSize, m_tLineMarkColor, m_nLineMarkOutlineWidth)
        m_eMoniMarkStyle = eMarkStyles.nCircle
        SetMarkSub(m_cMoniMark, m_eMoniMarkStyle, m_nMoniMarkSize, m_tMoniMarkColor, m_nMoniMarkOutlineWidth)
        m_eLineEndMarkStyle = eMarkStyles.nCircle
        SetMarkSub(m_cLineEndMark, m_eLineEndMarkStyle, m_nLineEndMarkSize, m_tLineEndMarkColor, m_nLineEndMarkOutlineWidth)
    End Sub


    ''' <summary>
    ''' Only the line part takes effect at once, through SetLineSub. The mark values are just
    ''' stored; their drawers and the derived D and DH sizes change only when the matching size
    ''' property is next set. A size of 0 passed here is kept as is, unlike the size setters, which
    ''' map 0 to 1.
    ''' </summary>
    Sub SetLine(ByVal LineColor As Color, ByVal LineStyle As eLineStyles, ByVal nLineWidth As Integer, ByVal LineMarkColor As Color _
                , ByVal LineMarkStyle As eMarkStyles, ByVal LineMarkSize As Integer, ByVal LineMarkOutlineWidth As Integer _
                , ByVal LineEndMarkColor As Color, ByVal LineEndMarkStyle As eMarkStyles, ByVal LineEndMarkSize As Integer, ByVal LineEndMarkOutlineWidth As Integer _
                , ByVal MoniMarkColor As Color, ByVal MoniMarkStyle As eMarkStyles, ByVal MoniMarkSize As Integer, ByVal MoniMarkOutlineWidth As Integer)
        m_tLineColor = LineColor
        m_eLineStyle = LineStyle
        m_nLineWidth = nLineWidth
        SetLineSub()

        m_tLineMarkColor = LineMarkColor
        m_eLineMarkStyle = LineMarkStyle
        m_nLineMarkOutlineWidth = LineMarkOutlineWidth
        m_nLineMarkSize = LineMarkSize

        m_tLineEndMarkColor = LineEndMarkColor
        m_eLineEndMarkStyle = LineEndMarkStyle
        m_nLineEndMarkOutlineWidth = LineEndMarkOutlineWidth
        m_nLineEndMarkSize = LineEndMarkSize

        m_tMoniMarkColor = MoniMarkColor
        m_eMoniMarkStyle = MoniMarkStyle
        m_nMoniMarkOutlineWidth = MoniMarkOutlineWidth
        m_nMoniMarkSize = MoniMarkSize
    End Sub


    Property nIndex() As Integer
        Get
            Return m_nIndex
        End Get
        Set(ByVal Value As Integer)
            m_nIndex = Value
            'Velloc(Line)の名前を"Line-n"とする
            m_sName = "Line-" & m_nIndex.ToString
        End Set
    End Property

    Friend ReadOnly Property cMoniMarkImageCutBuf() As clsImageCutBuf
        Get
            cMoniMarkImageCutBuf = m_cMoniMarkImageCutBuf
        End Get
    End Property

    Friend ReadOnly Property cLineEndMarkImageCutBuf() As clsImageCutBuf
        Get
            cLineEndMarkImageCutBuf = m_cLineEndMarkImageCutBuf
        End Get
    End Property


    Friend WriteOnly Property tColorTransparent() As Color
        Set(ByVal Value As Color)
            m_tColorTransparent = Value
        End Set
    End Property


    Friend WriteOnly Property sName() As String
        Set(ByVal Value As String)
            m_sName = Value
        End Set
    End Property

    ''' <summary>
    ''' Sets how often a mark is drawn by the nPoint overload of DrawLinePart. It starts at 0, so it
    ''' must be set non-zero before that overload runs, because Math.DivRem by zero throws.
    ''' </summary>
    Public Property nLineMarkIntv() As Integer
        Get
            Return m_nLineMarkIntv
        End Get
        Set(ByVal Value As Integer)
            m_nLineMarkIntv = Value
        End Set
    End Property

    Friend WriteOnly Property eLineStyle() As eLineStyles
        Set(ByVal Value As eLineStyles)
            m_eLineStyle = Value
            SetLineSub()
        End Set
    End Property

    ''' <summary>
    ''' Replaces the line drawer with a fresh instance for the current style and copies color, width
    ''' and cap into it. The drawer's pattern index therefore restarts at 0 on every call.
    ''' </summary>
    Private Sub SetLineSub()
        If Not m_cLineType Is Nothing Then m_cLineType = Nothing
        Select Case m_eLineStyle
            Case eLineStyles.nNone : m_cLineType = New clsLineNone
            Case eLineStyles.nSolid : m_cLineType = New clsLineSolid
            Case eLineStyles.nDot : m_cLineType = New clsLineDot
            Case eLineStyles.n2Dot : m_cLineType = New clsLine2Dot
            Case eLineStyles.n5Dot : m_cLineType = New clsLine5Dot
            Case eLineStyles.n1Ten : m_cLineType = New clsLine1Ten
            Case eLineStyles.n1TenW : m_cLineType = New clsLine1TenW
            Case eLineStyles.n2Ten : m_cLineType = New clsLine2Ten
            ' As in DrawLine_Printer, the dash style draws solid.
            Case eLineStyles.nDash : m_cLineType = New clsLineSolid
        End Select
        m_cLineType.tLineColor = m_tLineColor
        m_cLineType.nLineWidth = m_nLineWidth
        m_cLineType.eLineCap = m_eLineCap
    End Sub

    ''' <summary>
    ''' The value is only stored. The drawer keeps its old color until SetLineSub next runs, through
    ''' SetLine or the style, width or cap setter.
    ''' </summary>
    Friend WriteOnly Property tLineColor() As Color
        Set(ByVal Value As Color)
            m_tLineColor = Value
        End Set
    End Property

    Friend WriteOnly Property nLineWidth() As Integer
        Set(ByVal Value As Integer)
            m_nLineWidth = Value
            SetLineSub()
        End Set
    End Property


    Friend WriteOnly Property eLineCap() As eLineCaps
        Set(ByVal Value As eLineCaps)
            m_eLineCap = Value
            SetLineSub()
        End Set
    End Property

    Friend WriteOnly Property eLineMarkStyle() As eMarkStyles
        Set(ByVal Value As eMarkStyles)
            m_eLineMarkStyle = Value
        End Set
    End Property

    Friend WriteOnly Property tLineMarkColor() As Color
        Set(ByVal Value As Color)
            m_tLineMarkColor = Value
        End Set
    End Property

    Friend WriteOnly Property nLineMarkOutlineWidth() As Integer
        Set(ByVal Value As Integer)
            m_nLineMarkOutlineWidth = Value
        End Set
    End Property
    ''' <summary>
    ''' The mark drawer is rebuilt from the current style, color and outline width before the new
    ''' size is stored, so a style or color set earlier takes effect here. SetMarkSizeSub then
    ''' derives the size fields. Triangle styles get the raw new value because their vertices come
    ''' from their own size, not from the rectangle.
    ''' </summary>
    Friend Property nLineMarkSize() As Integer
        Get
            Return m_nLineMarkSize
        End Get
        Set(ByVal Value As Integer)
            '外形が変わらない場合
            'Markのサイズのみ変更の場合,See VB本p254
            SetMarkSub(m_cLineMark, m_eLineMarkStyle, m_nLineMarkSize, m_tLineMarkColor, m_nLineMarkOutlineWidth)

            '異常入力処理
            SetMarkSizeSub(Value, m_nLineMarkSize, m_nLineMarkSizeD, m_nLineMarkSizeDH, m_nLineMarkOutlineWidth)
            If m_eLineMarkStyle = eMarkStyles.nTriangleFill _
            Or m_eLineMarkStyle = eMarkStyles.nTriangle Then
                m_cLineMark.sizMark = Value
            End If
        End Set
    End Property

    Friend WriteOnly Property tLineEndMarkColor() As Color
        Set(ByVal Value As Color)
            m_tLineEndMarkColor = Value
        End Set
    End Property

    Friend WriteOnly Property eLineEndMarkStyle() As eMarkStyles
        Set(ByVal Value As eMarkStyles)
            m_eLineEndMarkStyle = Value
        End Set
    End Property

    Friend WriteOnly Property nLineEndMarkOutlineWidth() As Integer
        Set(ByVal Value As Integer)
            m_nLineEndMarkOutlineWidth = Value
        End Set
    End Property
    ''' <summary>
    ''' Same steps as nLineMarkSize, applied to the end mark fields and drawer.
    ''' </summary>
    Friend WriteOnly Property nLineEndMarkSize() As Integer
        Set(ByVal Value As Integer)
            '外形が変わらない場合
            'Markのサイズのみ変更の場合,See VB本p254
            SetMarkSub(m_cLineEndMark, m_eLineEndMarkStyle, m_nLineEndMarkSize, m_tLineEndMarkColor, m_nLineEndMarkOutlineWidth)

            '異常入力処理
            SetMarkSizeSub(Value, m_nLineEndMarkSize, m_nLineEndMarkSizeD, m_nLineEndMarkSizeDH, m_nLineEndMarkOutlineWidth)
            If m_eLineEndMarkStyle = eMarkStyles.nTriangleFill _
            Or m_eLineEndMarkStyle = eMarkStyles.nTriangle Then
                m_cLineEndMark.sizMark = Value
            End If
        End Set
    End Property

    Friend WriteOnly Property eMoniMarkStyle() As eMarkStyles
        Set(ByVal Value As eMarkStyles)
            m_eMoniMarkStyle = Value
        End Set
    End Property

    Friend WriteOnly Property tMoniMarkColor() As Color
        Set(ByVal Value As Color)
            m_tMoniMarkColor = Value
        End Set
    End Property

    Friend WriteOnly Property nMoniMarkOutlineWidth() As Integer
        Set(ByVal Value As Integer)
            m_nMoniMarkOutlineWidth = Value
        End Set
    End Property
    ''' <summary>
    ''' Same steps as nLineMarkSize, applied to the Moni mark fields and drawer.
    ''' </summary>
    Friend WriteOnly Property nMoniMarkSize() As Integer
        Set(ByVal Value As Integer)
            '外形が変わらない場合
            'Markのサイズのみ変更の場合,See VB本p254
            SetMarkSub(m_cMoniMark, m_eMoniMarkStyle, m_nMoniMarkSize, m_tMoniMarkColor, m_nMoniMarkOutlineWidth)

            '異常入力処理
            SetMarkSizeSub(Value, m_nMoniMarkSize, m_nMoniMarkSizeD, m_nMoniMarkSizeDH, m_nMoniMarkOutlineWidth)
            If m_eMoniMarkStyle = eMarkStyles.nTriangleFill _
            Or m_eMoniMarkStyle = eMarkStyles.nTriangle Then
                m_cMoniMark.sizMark = Value
            End If
        End Set
    End Property

    '異常入力処理
    Private Sub SetMarkSizeSub(ByVal value As Integer, ByRef nMarkSize As Integer, ByRef nMarkSizeD As Integer, ByRef nMarkSizeDH As Integer, ByVal nMarkOutlineWidth As Integer)
        ' Worked values: 9 gives size 9, D 8, DH 4; 4 gives 4, 3, 1. Zero becomes size 1 with D
        ' and DH 0, which makes DrawMark skip. Negative values pass through unchanged, so -3 gives
        ' -3, -4, -2.
        If value = 0 Then
            nMarkSize = 1
            nMarkSizeD = 0
            nMarkSizeDH = 0
        Else
            nMarkSize = value
            nMarkSizeD = value - 1
            nMarkSizeDH = nMarkSizeD \ 2
        End If
    End Sub
    ''' <summary>
    ''' cAnyMark is ByRef, so the caller's field receives the new drawer. Only triangle styles take
    ''' nSize, since the others draw to whatever rectangle they are given.
    ''' </summary>
    Private Sub SetMarkSub(ByRef cAnyMark As clsMarkBase, ByVal eStyle As eMarkStyles, ByVal nSize As Integer, ByVal tColor As Color, ByVal nMarkOutlineWidth As Integer)
        If Not cAnyMark Is Nothing Then cAnyMark = Nothing
        Select Case eStyle
            Case eMarkStyles.nNone : cAnyMark = New clsMarkNone
            Case eMarkStyles.nCircle : cAnyMark = New clsMarkCircle
            Case eMarkStyles.nTriangle : cAnyMark = New clsMarkTriangle : cAnyMark.sizMark = nSize
            Case eMarkStyles.nRectangle : cAnyMark = New clsMarkRectangle
            Case eMarkStyles.nCircleFill : cAnyMark = New clsMarkCircleFill
            Case eMarkStyles.nTriangleFill : cAnyMark = New clsMarkTriangleFill : cAnyMark.sizMark = nSize
            Case eMarkStyles.nRectangleFill : cAnyMark = New clsMarkRectangleFill
        End Select
        cAnyMark.MarkColor = tColor
        cAnyMark.MarkOutlineWidth = nMarkOutlineWidth
    End Sub

    '2015年7月6日
    '予め画像を切り取っておく部分（予め画像を切り取っておき、下記を実行、最後にPaste)
    Friend Sub DrawMoniMarkPreCut(ByVal x As Integer, ByVal y As Integer)
        ' Sets rectMoniMark, which DrawMoniMark reads later, so this call must come first for a
        ' given position.
        SetMoniMarkRectangle(x, y)
        With m_cMoniMarkImageCutBuf
            .Rect = rectMoniMark
            .Cut()
        End With
    End Sub

    '2015年7月6日
    '予め画像を切り取っておく中で切り取った画像の貼り付けの実行
    Friend Sub MoniMarkImageCutBufPaste(ByVal x As Integer, ByVal y As Integer)
        Dim x1 As Integer
        Dim y1 As Integer
        ' Uses the same top-left test as DrawMoniMark, so the buffer is pasted back only where a
        ' mark could have been drawn. Pass the x and y given to the PreCut call.
        x1 = x - m_nMoniMarkSizeDH
        y1 = y - m_nMoniMarkSizeDH
        If Not GetUnderZero(x1, y1) Then
            m_cMoniMarkImageCutBuf.Paste()
        End If
    End Sub

    ''' <summary>
    ''' Shared by DrawMoniMarkPreCut and DrawMoniMark; it holds the last position cut.
    ''' </summary>
    Private rectMoniMark As Rectangle

    Private Sub SetMoniMarkRectangle(ByVal x As Integer, ByVal y As Integer)
        Dim x1 As Integer
        Dim y1 As Integer
        x1 = x - m_nMoniMarkSizeDH
        y1 = y - m_nMoniMarkSizeDH
        ' Example: size 9 gives DH 4, so a point at (20, 30) gives a 9×9 rectangle from (16, 26),
        ' with the point at its centre.
        rectMoniMark = New Rectangle(x1, y1, m_nMoniMarkSize, m_nMoniMarkSize)
    End Sub

    Friend Sub DrawMoniMark(ByVal gr As Graphics)

        ' A size of 0 can only come from SetLine, since the size setter maps 0 to 1.
        If m_nMoniMarkSize = 0 Then Exit Sub

        ' Drawing is skipped when the mark would start left of or above the origin, which matches
        ' the Paste test.
        If GetUnderZero(rectMoniMark.Left, rectMoniMark.Top) Then Exit Sub

        Dim rectSrc As Rectangle
        Dim bmp As Bitmap
        Dim g As Graphics

        ' The mark is drawn at the bitmap origin with width and height D, one less than the
        ' bitmap. A one-pixel outline of a D-wide rectangle covers D+1 pixels, so for size 9 it
        ' fills the whole 9×9 bitmap.
        rectSrc = New Rectangle(0, 0, m_nMoniMarkSizeD, m_nMoniMarkSizeD)

        bmp = New Bitmap(rectMoniMark.Width, rectMoniMark.Height)

        g = Graphics.FromImage(bmp)
        '背景色を白にする
        g.Clear(m_tColorTransparent)
        m_cMoniMark.Draw(g, rectSrc)
        ' Makes every pixel of the background color transparent so only the mark lands on gr. The
        ' bitmap and its Graphics are disposed right after.
        bmp.MakeTransparent(m_tColorTransparent)
        gr.DrawImage(bmp, rectMoniMark.Left, rectMoniMark.Top)
        bmp.Dispose()
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Draws one segment from (x1, y1) to (x2, y2) and marks only the end point. The line is drawn
    ''' only when the mark corners of both ends are at or right of and below the origin. When only
    ''' the start fails, the end mark is still drawn. The mark goes first, so the line paints over
    ''' it.
    ''' </summary>
    Friend Sub DrawLinePart(ByVal gr As Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        'p1 
        Dim x As Integer
        Dim y As Integer

        x = x1 - m_nLineMarkSizeDH
        y = y1 - m_nLineMarkSizeDH
        If GetUnderZero(x, y) Then
            x = x2 - m_nLineMarkSizeDH
            y = y2 - m_nLineMarkSizeDH
            If Not GetUnderZero(x, y) Then
                DrawMark(gr, x2, y2)
            End If
        Else
            x = x2 - m_nLineMarkSizeDH
            y = y2 - m_nLineMarkSizeDH
            If Not GetUnderZero(x, y) Then
                DrawMark(gr, x2, y2)
                DrawLine(gr, x1, y1, x2, y2)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same tests as the overload above, but the end mark is drawn only when nPoint is a multiple
    ''' of nLineMarkIntv. With an interval of 3, points 0, 3 and 6 get marks, while the line is
    ''' drawn for every segment that passes the test.
    ''' </summary>
    Friend Sub DrawLinePart(ByVal gr As Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer _
        , ByVal nPoint As Integer)

        Dim nQuo As Integer
        Dim nRem As Integer

        '座標計算
        'p1,m_nLineMarkSizeDH画像MarkDisplay用
        Dim x As Integer
        Dim y As Integer

        x = x1 - m_nLineMarkSizeDH
        y = y1 - m_nLineMarkSizeDH

        If GetUnderZero(x, y) Then
            x = x2 - m_nLineMarkSizeDH
            y = y2 - m_nLineMarkSizeDH
            If Not GetUnderZero(x, y) Then
                ' nQuo is not used; only the remainder decides.
                nQuo = Math.DivRem(nPoint, m_nLineMarkIntv, nRem)
                If nRem = 0 Then
                    DrawMark(gr, x2, y2)
                End If
            End If
        Else
            x = x2 - m_nLineMarkSizeDH
            y = y2 - m_nLineMarkSizeDH
            If Not GetUnderZero(x, y) Then
                nQuo = Math.DivRem(nPoint, m_nLineMarkIntv, nRem)
                If nRem = 0 Then
                    DrawMark(gr, x2, y2)
                End If

                DrawLine(gr, x1, y1, x2, y2)
            End If
        End If
    End Sub

    Private m_nLineMarkIntv As Integer
    Private m_eLineStyle As eLineStyles '表示タイプ
    Private m_eLineCap As eLineCaps
    Private m_tLineColor As Color = Color.Red '線の色
    Private m_nLineWidth As Integer
    Private m_eLineMarkStyle As eMarkStyles
    Private m_tLineMarkColor As Color = Color.Blue
    Private m_nLineMarkOutlineWidth As Integer = 1
    ''' <summary>
    ''' Each mark has a size and two derived values, D = size - 1 and DH = D \ 2, which
    ''' SetMarkSizeSub keeps in step. The initial 9, 8 and 4 already follow this rule.
    ''' </summary>
    Private m_nLineMarkSize As Integer = 9
    Private m_nLineMarkSizeD As Integer = 8 '乖離量
    Private m_nLineMarkSizeDH As Integer = 8 \ 2 '1/2乖離量

    Private m_tLineEndMarkColor As Color = Color.Red
    Private m_eLineEndMarkStyle As eMarkStyles
    Private m_nLineEndMarkOutlineWidth As Integer = 1
    Private m_nLineEndMarkSize As Integer = 9
    Private m_nLineEndMarkSizeD As Integer = 8 '乖離量
    Private m_nLineEndMarkSizeDH As Integer = 8 \ 2 '1/2乖離量

    Private m_eMoniMarkStyle As eMarkStyles
    Private m_tMoniMarkColor As Color = Color.Blue
    Private m_nMoniMarkOutlineWidth As Integer = 1
    Private m_nMoniMarkSize As Integer = 9
    Private m_nMoniMarkSizeD As Integer = 8 '乖離量
    Private m_nMoniMarkSizeDH As Integer = 8 \ 2 '1/2乖離量

    Private m_sName As String = String.Empty

    ''' <summary>
    ''' Unlike the Moni version, this returns before cutting when the end mark size is 0, leaving
    ''' rectLineEndMark at its last value.
    ''' </summary>
    Friend Sub DrawLineEndMarkPreCut(ByVal x As Integer, ByVal y As Integer)
        If m_nLineEndMarkSize = 0 Then Exit Sub
        SetLineEndMarkRectangle(x, y)
        With m_cLineEndMarkImageCutBuf
            .Rect = rectLineEndMark
            .Cut()
        End With
    End Sub
    ''' <summary>
    ''' Same top-left test as DrawLineEndMark. Pass the coordinates given to the PreCut call.
    ''' </summary>
    Friend Sub LineEndMarkImageCutBufPaste(ByVal x As Integer, ByVal y As Integer)
        Dim x1 As Integer
        Dim y1 As Integer
        x1 = x - m_nLineEndMarkSizeDH
        y1 = y - m_nLineEndMarkSizeDH
        If Not GetUnderZero(x1, y1) Then
            m_cLineEndMarkImageCutBuf.Paste()
        End If
    End Sub
    Private rectLineEndMark As Rectangle
    Private Sub SetLineEndMarkRectangle(ByVal x As Integer, ByVal y As Integer)
        Dim x1 As Integer
        Dim y1 As Integer
        x1 = x - m_nLineEndMarkSizeDH
        y1 = y - m_nLineEndMarkSizeDH
        rectLineEndMark = New Rectangle(x1, y1, m_nLineEndMarkSize, m_nLineEndMarkSize)
    End Sub
    ''' <summary>
    ''' Same steps as DrawMoniMark, using the end mark's size and drawer and the rectangle set by
    ''' DrawLineEndMarkPreCut.
    ''' </summary>
    Friend Sub DrawLineEndMark(ByVal gr As Graphics)

        If m_nLineEndMarkSize = 0 Then Exit Sub

        If GetUnderZero(rectLineEndMark.Left, rectLineEndMark.Top) Then Exit Sub
        Dim rectSrc As Rectangle
        Dim bmp As Bitmap
        Dim g As Graphics
        rectSrc = New Rectangle(0, 0, m_nLineEndMarkSizeD, m_nLineEndMarkSizeD)
        bmp = New Bitmap(rectLineEndMark.Width, rectLineEndMark.Height)
        g = Graphics.FromImage(bmp)
        g.Clear(m_tColorTransparent)
        m_cLineEndMark.Draw(g, rectSrc)
        bmp.MakeTransparent(m_tColorTransparent)
        gr.DrawImage(bmp, rectLineEndMark.Left, rectLineEndMark.Top)
        bmp.Dispose()
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Centres a D-wide rectangle on (x, y) and draws the point mark into it directly on gr, with
    ''' no bitmap. DH is 0 when the set size is 0, 1 or 2 (size 2 gives D 1, DH 0), so such marks
    ''' are not drawn.
    ''' </summary>
    Friend Sub DrawMark(ByVal gr As Graphics, ByVal x As Integer, ByVal y As Integer)
        If m_nLineMarkSizeDH = 0 Then Exit Sub '異常入力mの場合の処理
        Dim rect As Rectangle
        rect = New Rectangle(x - m_nLineMarkSizeDH, y - m_nLineMarkSizeDH _
                    , m_nLineMarkSizeD, m_nLineMarkSizeD)
        m_cLineMark.Draw(gr, rect)
        rect = Nothing
    End Sub

    ''' <summary>
    ''' Hands the segment to the current line drawer, which keeps its pattern position from one call
    ''' to the next.
    ''' </summary>
    Friend Sub DrawLine(ByVal Gr As Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)

        With m_cLineType
            .Draw(Gr, x1, y1, x2, y2)
        End With

    End Sub

    ''' <summary>
    ''' Draws the whole polyline with one GDI+ pen instead of the pixel pattern. Color and width
    ''' come from the line drawer, so they reflect the last SetLineSub. Styles without a dash
    ''' assignment here keep the pen's default solid style, and the cap setting is not applied.
    ''' </summary>
    Friend Sub DrawLine_Printer(ByVal Gr As Graphics, ByRef nPointArray() As Point)

        '通常はクラスを体系化すればよい!!
        'しかし時間のない時はこれで
        Dim lp As Pen
        With m_cLineType
            lp = New Pen(.tLineColor, CSng(.nLineWidth))
        End With

        Select Case m_eLineStyle
            Case eLineStyles.nSolid : lp.DashStyle = Drawing2D.DashStyle.Solid
            Case eLineStyles.nDot : lp.DashStyle = Drawing2D.DashStyle.Dot
            Case eLineStyles.n1Ten : lp.DashStyle = Drawing2D.DashStyle.DashDot
            Case eLineStyles.n2Ten : lp.DashStyle = Drawing2D.DashStyle.DashDotDot
            Case eLineStyles.nNone
            Case eLineStyles.nDash
        End Select
        Gr.DrawLines(lp, nPointArray)
        lp.Dispose()
        lp = Nothing
    End Sub


    ''' <summary>
    ''' Returns True when either coordinate is negative. Callers pass a mark's top-left corner, so
    ''' only the left and top edges are checked.
    ''' </summary>
    Private Function GetUnderZero(ByVal px As Integer, ByVal py As Integer) As Boolean
        If px < 0 Or py < 0 Then
            Return True
        Else
            Return False
        End If
    End Function
End Class



''' <summary>
''' Base line drawer. It stores color, width and cap, and draws a segment by walking the major axis
''' through a 16-entry on/off pattern. Subclasses either supply the pattern in their constructor or
''' override the axis walkers.
''' </summary>
Public Class clsLineBase

    ''' <summary>
    ''' Pattern index. The walkers overwrite it with the last index used, so the next segment starts
    ''' on that same entry and dashes continue across joined segments.
    ''' </summary>
    Protected m_pLinePattern As Integer '線パターンPointer
    ''' <summary>
    ''' An entry of 1 draws and 0 skips. The walkers index it modulo 16, so a pattern must have
    ''' exactly 16 entries.
    ''' </summary>
    Protected m_nLinePattern As Integer() '線パターン
    Protected m_tLineColor As Color '線の色
    Protected m_nLineWidth As Integer
    Protected m_eLineCap As eLineCaps

    Protected m_Pen As Pen 'オーバーヘッドを大きくしない為
    ''' <summary>
    ''' Used only to fill single-pixel runs, which come out 1×1 whatever the width.
    ''' </summary>
    Protected m_Brush As SolidBrush

    ''' <summary>
    ''' Segment endpoints, deltas and their signs. Draw sets them; the walkers and GetX and GetY
    ''' read them.
    ''' </summary>
    Protected m_x1 As Integer
    Protected m_y1 As Integer
    Protected m_x2 As Integer
    Protected m_y2 As Integer
    Protected m_dx As Integer
    Protected m_dy As Integer
    Protected m_sx As Integer
    Protected m_sy As Integer

    Sub New()

    End Sub

    Protected Friend WriteOnly Property pLinePattern() As Integer
        Set(ByVal Value As Integer)
            m_pLinePattern = Value
        End Set
    End Property

    Protected Friend Property tLineColor() As Color
        Get
            Return m_tLineColor
        End Get
        Set(ByVal Value As Color)
            m_tLineColor = Value
        End Set
    End Property

    Protected Friend Property nLineWidth() As Integer
        Get
            Return m_nLineWidth
        End Get
        Set(ByVal Value As Integer)
            m_nLineWidth = Value
        End Set
    End Property


    Protected Friend Property eLineCap() As eLineCaps
        Get
            eLineCap = m_eLineCap
        End Get
        Set(ByVal Value As eLineCaps)
            m_eLineCap = Value
        End Set
    End Property

    Protected Friend Overridable Sub Draw(ByVal gr As Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        m_x1 = x1
        m_y1 = y1
        m_x2 = x2
        m_y2 = y2

        m_dx = x2 - x1 : m_dy = y2 - y1
        If m_dx = 0 And m_dy = 0 Then Exit Sub '反映されるものが無い場合エラーとなるのでその対処
        m_sx = Math.Sign(m_dx) : m_sy = Math.Sign(m_dy)

        m_Pen = New Pen(m_tLineColor, CSng(m_nLineWidth))
        ' Only nRound changes the caps; other values keep the pen's default flat caps.
        If eLineCap = eLineCaps.nRound Then
            m_Pen.StartCap = Drawing2D.LineCap.Round
            m_Pen.EndCap = Drawing2D.LineCap.Round
        End If
        m_Brush = New SolidBrush(m_tLineColor)


        ' Ties go to DrawYBase; for example, (0,0)-(5,5) walks y.
        If Math.Abs(m_dx) > Math.Abs(m_dy) Then
            DrawXBase(gr)
        Else
            DrawYBase(gr)
        End If
        m_Pen.Dispose()
        m_Brush.Dispose()

    End Sub

    ''' <summary>
    ''' Called only from DrawXBase, where |dx| &gt; |dy|, so dx is not 0. The / operator divides as
    ''' Double and CInt rounds half to even: for (0,0)-(10,3), GetY(5) = CInt(1.5) = 2.
    ''' </summary>
    Private Function GetY(ByVal x As Integer) As Integer
        Return m_y1 + CInt(m_dy / m_dx * (x - m_x1))
    End Function
    ''' <summary>
    ''' Called only from DrawYBase, where |dy| &gt;= |dx| and the zero-length case has already
    ''' returned, so dy is not 0.
    ''' </summary>
    Private Function GetX(ByVal y As Integer) As Integer
        Return m_x1 + CInt(m_dx / m_dy * (y - m_y1))
    End Function

    ''' <summary>
    ''' A run of one point is filled as a single pixel with the brush instead of being drawn with
    ''' the pen.
    ''' </summary>
    Private Sub SubDrawLine(ByVal gr As Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
        If x1 = x2 And y1 = y2 Then
            gr.FillRectangle(m_Brush, x1, y1, 1, 1)
        Else
            gr.DrawLine(m_Pen, x1, y1, x2, y2)
        End If
    End Sub


    Protected Overridable Sub DrawXBase(ByVal gr As Graphics)
        Dim drawState As Integer
        Dim m_pBasePointer As Integer
        Dim startX As Integer
        Dim count As Integer

        '描画する線の長さをXの長さとして処理するサブルーチン

        m_pBasePointer = m_pLinePattern
        drawState = 0 : count = 0

        ' Walks every x from x1 to x2 inclusive. The remainder from DivRem becomes the pattern
        ' index, so the pattern advances one entry per x step.
        For x As Integer = m_x1 To m_x2 Step m_sx
            Math.DivRem(m_pBasePointer + count, 16, m_pLinePattern)

            ' A run ends at the step before the first 0, so its last point is x - sx. With the dot
            ' pattern from x = 0 to 4, this fills single pixels at x = 0, 2 and 4.
            If m_nLinePattern(m_pLinePattern) = 0 Then
                If drawState = 1 Then
                    SubDrawLine(gr, startX, GetY(startX), x - m_sx, GetY(x - m_sx))
                    drawState = 0
                End If
            ElseIf drawState = 0 Then
                drawState = 1
                startX = x
            End If
            count = count + 1
        Next

        ' A run still open at the end is closed at the exact end point (x2, y2).
        If drawState = 1 Then
            SubDrawLine(gr, startX, GetY(startX), m_x2, m_y2)
        End If
    End Sub

    ''' <summary>
    ''' Same walk as DrawXBase, with x and y swapped and GetX used for the minor axis.
    ''' </summary>
    Protected Overridable Sub DrawYBase(ByVal gr As Graphics)
        Dim drawState As Integer
        Dim m_pBasePointer As Integer
        Dim startY As Integer
        Dim count As Integer

        '描画する線の長さをYの長さとして処理するサブルーチン

        m_pBasePointer = m_pLinePattern
        drawState = 0 : count = 0

        For y As Integer = m_y1 To m_y2 Step m_sy
            Math.DivRem(m_pBasePointer + count, 16, m_pLinePattern)

            If m_nLinePattern(m_pLinePattern) = 0 Then
                If drawState = 1 Then
                    SubDrawLine(gr, GetX(startY), startY, GetX(y - m_sy), y - m_sy)
                    drawState = 0
                End If
            ElseIf drawState = 0 Then
                drawState = 1
                startY = y
            End If
            count = count + 1
        Next
        If drawState = 1 Then
            SubDrawLine(gr, GetX(startY), startY, m_x2, m_y2)
        End If
    End Sub

End Class

''' <summary>
''' Draw is overridden to do nothing, so no pen or brush is created and the pattern fields stay
''' unset.
''' </summary>
Public Class clsLineNone
    Inherits clsLineBase
    Sub New()

    End Sub

    Protected Friend Overrides Sub Draw(ByVal gr As Graphics, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)

    End Sub

    Protected Overrides Sub DrawXBase(ByVal gr As Graphics)

    End Sub

    Protected Overrides Sub DrawYBase(ByVal gr As Graphics)

    End Sub
End Class

''' <summary>
''' Keeps the base Draw, so zero-length segments are still skipped and round caps still apply, but
''' each segment is drawn as one straight pen line with no pattern.
''' </summary>
Public Class clsLineSolid
    Inherits clsLineBase
    Sub New()

    End Sub

    Protected Overrides Sub DrawXBase(ByVal gr As Graphics)
        gr.DrawLine(m_Pen, m_x1, m_y1, m_x2, m_y2)
    End Sub

    Protected Overrides Sub DrawYBase(ByVal gr As Graphics)
        gr.DrawLine(m_Pen, m_x1, m_y1, m_x2, m_y2)
    End Sub
End Class

''' <summary>
''' Pattern subclasses only fill the 16-entry array and start at index 0, and each entry covers one
''' major-axis step. Here drawn and skipped steps alternate.
''' </summary>
Public Class clsLineDot
    Inherits clsLineBase
    Sub New()
        m_pLinePattern = 0
        m_nLinePattern = New Integer() {1, 0, 1, 0, 1, 0, 1, 0, 1, 0, 1, 0, 1, 0, 1, 0}
    End Sub
End Class

''' <summary>
''' Two steps on, two off.
''' </summary>
Public Class clsLine2Dot
    Inherits clsLineBase

    Sub New()
        m_pLinePattern = 0
        m_nLinePattern = New Integer() {1, 1, 0, 0, 1, 1, 0, 0, 1, 1, 0, 0, 1, 1, 0, 0}
    End Sub
End Class

''' <summary>
''' Five steps on, three off, twice.
''' </summary>
Public Class clsLine5Dot
    Inherits clsLineBase

    Sub New()
        m_pLinePattern = 0
        m_nLinePattern = New Integer() {1, 1, 1, 1, 1, 0, 0, 0, 1, 1, 1, 1, 1, 0, 0, 0}
    End Sub
End Class

''' <summary>
''' Three on, two off, one on, two off, repeated twice.
''' </summary>
Public Class clsLine1Ten
    Inherits clsLineBase

    Sub New()
        m_pLinePattern = 0
        m_nLinePattern = New Integer() {1, 1, 1, 0, 0, 1, 0, 0, 1, 1, 1, 0, 0, 1, 0, 0}
    End Sub
End Class

''' <summary>
''' Eight on, three off, two on, three off.
''' </summary>
Public Class clsLine1TenW
    Inherits clsLineBase

    Sub New()
        m_pLinePattern = 0
        m_nLinePattern = New Integer() {1, 1, 1, 1, 1, 1, 1, 1, 0, 0, 0, 1, 1, 0, 0, 0}
    End Sub
End Class

''' <summary>
''' Six on, two off, then two on and two off, twice.
''' </summary>
Public Class clsLine2Ten
    Inherits clsLineBase

    Sub New()
        m_pLinePattern = 0
        m_nLinePattern = New Integer() {1, 1, 1, 1, 1, 1, 0, 0, 1, 1, 0, 0, 1, 1, 0, 0}
    End Sub
End Class
