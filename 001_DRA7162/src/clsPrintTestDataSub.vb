' Prints one test-result page with three parts: a graph of the Y-axis channel against the X-axis
' channel, the data file name in the bottom-right corner, and a five-row channel table placed 230
' mm across. The caller sets the clip rectangles, the data info and both axis conditions through
' the write-only properties, then routes a print event to PrintPage. PrintPage captures the page
' Graphics that every helper draws on. Layout is given in millimetres and turned into device units
' by the conversion helpers, relative to an origin that TranslateTransformByMm sets. Graph parts
' and their fonts stay in fields until the next page or Dispose.
Option Explicit On
Option Strict On
Option Infer Off

Imports MyGraph
Imports System.Drawing.Drawing2D

''' <summary>試験成績書印刷（サブ）</summary>
Public Class clsPrintTestDataSub
    Implements IDisposable

#Region "クラス内変数"
    '----------------------------------------------------------------------------------------------------
    'クラス内変数（宣言）
    '----------------------------------------------------------------------------------------------------
    Protected m_blnDisposed As Boolean = False                                              'Disposeフラグ

    'リソースファイル
    Protected m_cLocRM As New System.Resources.ResourceManager(Me.GetType.Assembly.GetName.Name & ".resPrintTestData", Me.GetType.Assembly) 'ﾘｿｰｽﾏﾈｰｼﾞｬ

    '印刷ページ情報
    Protected m_rectVisibleClip As Rectangle                                                '許容印刷範囲
    ''' <summary>
    ''' Only X and Y of this rectangle are read, because TranslateTransformByMm adds them to every
    ''' origin, so all millimetre layout is measured from this corner; m_rectVisibleClip, by
    ''' contrast, supplies only its width and height, which place the file name.
    ''' </summary>
    Protected m_rectVisibleClipBlack10mm As Rectangle                                       '許容印刷範囲（10mmオフセット分含む）

    '条件
    Protected m_cDataInfo As clsDataInfo                                                    'データ情報
    ''' <summary>
    ''' SetGraphParts reads both axis conditions for label text, and PrGraph reads them for scale,
    ''' grid and channel numbers; the Y condition's nCh also selects which cExpTexts entry fills the
    ''' table.
    ''' </summary>
    Protected m_cXAxisCond As clsAxisCond                                                   '軸条件（Ｘ軸）
    Protected m_cYAxisCond As clsAxisCond                                                   '軸条件（Ｙ軸）

    '印刷グラフィックス
    Protected m_prGraphics As Graphics                                                      '印刷先グラフィックス

#End Region

#Region "プロパティ"

    ''' <summary>
    ''' All five setters must be called before PrintPage runs; a Nothing data or axis object fails
    ''' when PrMain or PrGraph dereferences it.
    ''' </summary>
    Protected Friend WriteOnly Property rectVisibleClip() As Rectangle                      '許容印刷範囲
        Set(ByVal value As Rectangle)
            m_rectVisibleClip = value
        End Set
    End Property

    Protected Friend WriteOnly Property rectVisibleClipBlack10mm() As Rectangle             '許容印刷範囲（10mmオフセット分含む）
        Set(ByVal value As Rectangle)
            m_rectVisibleClipBlack10mm = value
        End Set
    End Property

    Protected Friend WriteOnly Property cXAxisCond() As clsAxisCond                         '軸条件（Ｘ軸）
        Set(ByVal value As clsAxisCond)
            m_cXAxisCond = value
        End Set
    End Property

    Protected Friend WriteOnly Property cYAxisCond() As clsAxisCond                         '軸条件（Ｙ軸）
        Set(ByVal value As clsAxisCond)
            m_cYAxisCond = value
        End Set
    End Property

    Protected Friend WriteOnly Property cDataInfo() As clsDataInfo                          'データ情報
        Set(ByVal value As clsDataInfo)
            m_cDataInfo = value
        End Set
    End Property
#End Region

#Region "デストラクタ"
    '----------------------------------------------------------------------------------------------------
    'デストラクタ
    '----------------------------------------------------------------------------------------------------
    Public Sub Dispose() Implements System.IDisposable.Dispose 'Ver.02
        ' A second call does nothing. The graph part fonts are disposed and the references to the graph parts are dropped here.
        If Not m_blnDisposed Then
            SetNothing_GraphSet()
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub
#End Region

#Region "メソッド（ＰＵＢＬＩＣ）"
    '----------------------------------------------------------------------------------------------------
    'メソッド（ＰＵＢＬＩＣ）
    '----------------------------------------------------------------------------------------------------
    ''' <summary>印刷メイン処理</summary>
    Protected Friend Sub PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Stored first because every drawing and conversion helper reads m_prGraphics, including
        ' the PageUnit and DPI that decide the millimetre scale. HasMorePages keeps its default,
        ' so each job prints this single page.
        m_prGraphics = e.Graphics
        Me.PrMain()

    End Sub
#End Region

#Region "メソッド（PROTECTED）"
    '----------------------------------------------------------------------------------------------------
    'メソッド（PROTECTED）
    '----------------------------------------------------------------------------------------------------
    ''' <summary>印刷メイン処理</summary>
    Protected Sub PrMain()
        ' The origin is put at the m_rectVisibleClipBlack10mm corner before the graph is drawn, so
        ' PrGraph's 10 mm and 20 mm offsets and its clip rectangle are measured from there.
        TranslateTransformByMm(0, 0)

        'グラフ印刷
        PrGraph()

        'テーブル用
        Dim cConst As New clsConst
        ' The font family name comes from the resource file, at size 9; this font is used for the
        ' file name and the table, and is disposed at the end of the method.
        Dim cFont As New Font(m_cLocRM.GetString("sFont_MSGothicR9", Global_CI), 9, FontStyle.Regular)
        Dim sText As String = String.Empty

        Dim sngLeft, sngTop, sngBottom As Single
        ' Each table row is 4.75 mm high, so the five rows make a table 23.75 mm tall.
        Dim sngRowHeight As Single = 4.75
        ' One device unit is converted back to millimetres; at 100 units per inch GetPixelWidth(1)
        ' is 1, and 1 × 25.4 / 100 gives 0.254 mm, which DrawLine later turns back into a 1-unit
        ' pen.
        Dim sngLineWidth As Single = GetMmFromPixcel_X(GetPixelWidth(1))    '罫線幅（mm）

        'ファイル名取り込み
        m_prGraphics.ResetTransform()
        ' sKey is treated as a path: only the file name, without folder or extension, is printed
        ' after the resource label.
        sText = m_cLocRM.GetString("sFileName", Global_CI) & "：" & System.IO.Path.GetFileNameWithoutExtension(m_cDataInfo.sKey)
        Dim sizText As SizeF = New SizeF(m_prGraphics.MeasureString(sText, cFont))
        ' Integer arguments select the pixel overload of DrawText, so no millimetre conversion
        ' happens; DrawText's +1 turns the span 0..Width-1 back into the full clip width, and
        ' Far/Far alignment puts the text in the bottom-right corner.
        DrawText(0, 0, m_rectVisibleClip.Width - 1, m_rectVisibleClip.Height - 1, StringAlignment.Far, StringAlignment.Far, sText, Color.Black, cFont)

        'テーブル印刷位置
        Dim sngTableTop As Single = 25
        ' This call replaces the earlier translation rather than adding to it, so the table origin
        ' is 230 mm right of and 25 mm below the m_rectVisibleClipBlack10mm corner.
        TranslateTransformByMm(230, sngTableTop)

        'テーブル印刷
        Dim sngCol_ChNo() As Single = {15, 25}
        sngTop = 0
        sngLeft = sngCol_ChNo(0)
        ' Each row draws its own segment of the divider at x = 15 mm, and the segments join into
        ' one line down the table.
        DrawLine(sngLeft, sngTop, sngLeft, sngTop + sngRowHeight, Color.Black, sngLineWidth)          '縦罫線
        sngBottom = sngTop + sngRowHeight
        DrawText(0, sngTop, sngCol_ChNo(0), sngBottom, StringAlignment.Center, StringAlignment.Center, "CH.NO.", Color.Black, cFont)
        ' The value text spans 15 to 40 mm; the rows take elements 0, 1, 2, 4 and 5 of the Y
        ' channel's cExpTexts entry, so element 3 is not printed here.
        DrawText(sngCol_ChNo(0), sngTop, sngCol_ChNo(0) + sngCol_ChNo(1), sngBottom, StringAlignment.Near, StringAlignment.Center, m_cDataInfo.cExpTexts(m_cYAxisCond.nCh).sText(0), Color.Black, cFont)
        sngTop += sngRowHeight
        ' Row separators are 0.15 mm wide, which rounds to a 1-unit pen at 100 units per inch
        ' (0.15 / 25.4 × 100 ≈ 0.59, and CInt gives 1).
        DrawLine(0, sngTop, sngCol_ChNo(0) + sngCol_ChNo(1), sngTop, Color.Black, 0.15)

        sngLeft = sngCol_ChNo(0)
        DrawLine(sngLeft, sngTop, sngLeft, sngTop + sngRowHeight, Color.Black, sngLineWidth)          '縦罫線
        sngBottom = sngTop + sngRowHeight
        DrawText(0, sngTop, sngCol_ChNo(0), sngBottom, StringAlignment.Center, StringAlignment.Center, m_cLocRM.GetString("sName", Global_CI), Color.Black, cFont)
        DrawText(sngCol_ChNo(0), sngTop, sngCol_ChNo(0) + sngCol_ChNo(1), sngBottom, StringAlignment.Near, StringAlignment.Center, m_cDataInfo.cExpTexts(m_cYAxisCond.nCh).sText(1), Color.Black, cFont)
        sngTop += sngRowHeight
        DrawLine(0, sngTop, sngCol_ChNo(0) + sngCol_ChNo(1), sngTop, Color.Black, 0.15)

        sngLeft = sngCol_ChNo(0)
        DrawLine(sngLeft, sngTop, sngLeft, sngTop + sngRowHeight, Color.Black, sngLineWidth)          '縦罫線
        sngBottom = sngTop + sngRowHeight
        DrawText(0, sngTop, sngCol_ChNo(0), sngBottom, StringAlignment.Center, StringAlignment.Center, m_cLocRM.GetString("sUnit", Global_CI), Color.Black, cFont)
        DrawText(sngCol_ChNo(0), sngTop, sngCol_ChNo(0) + sngCol_ChNo(1), sngBottom, StringAlignment.Near, StringAlignment.Center, m_cDataInfo.cExpTexts(m_cYAxisCond.nCh).sText(2), Color.Black, cFont)
        sngTop += sngRowHeight
        DrawLine(0, sngTop, sngCol_ChNo(0) + sngCol_ChNo(1), sngTop, Color.Black, 0.15)

        sngLeft = sngCol_ChNo(0)
        DrawLine(sngLeft, sngTop, sngLeft, sngTop + sngRowHeight, Color.Black, sngLineWidth)          '縦罫線
        sngBottom = sngTop + sngRowHeight
        DrawText(0, sngTop, sngCol_ChNo(0), sngBottom, StringAlignment.Center, StringAlignment.Center, m_cLocRM.GetString("sMax", Global_CI), Color.Black, cFont)
        ' The Max and Min values are right-aligned (Far), unlike the left-aligned name and unit,
        ' so the numbers line up on the right edge.
        DrawText(sngCol_ChNo(0), sngTop, sngCol_ChNo(0) + sngCol_ChNo(1), sngBottom, StringAlignment.Far, StringAlignment.Center, m_cDataInfo.cExpTexts(m_cYAxisCond.nCh).sText(4), Color.Black, cFont)
        sngTop += sngRowHeight
        DrawLine(0, sngTop, sngCol_ChNo(0) + sngCol_ChNo(1), sngTop, Color.Black, 0.15)

        sngLeft = sngCol_ChNo(0)
        DrawLine(sngLeft, sngTop, sngLeft, sngTop + sngRowHeight, Color.Black, sngLineWidth)          '縦罫線
        sngBottom = sngTop + sngRowHeight
        DrawText(0, sngTop, sngCol_ChNo(0), sngBottom, StringAlignment.Center, StringAlignment.Center, m_cLocRM.GetString("sMin", Global_CI), Color.Black, cFont)
        DrawText(sngCol_ChNo(0), sngTop, sngCol_ChNo(0) + sngCol_ChNo(1), sngBottom, StringAlignment.Far, StringAlignment.Center, m_cDataInfo.cExpTexts(m_cYAxisCond.nCh).sText(5), Color.Black, cFont)
        ' No separator follows the last row; the outer box drawn next closes the bottom edge and
        ' runs from (0, 0) to (40, 23.75) mm.
        sngTop += sngRowHeight
        DrawBox(0, 0, sngCol_ChNo(0) + sngCol_ChNo(1), sngTop, Color.Black, sngLineWidth)          'テーブル枠

        sngTableTop += sngTop
        cFont.Dispose()
        cFont = Nothing

    End Sub

    ''' <summary>表示文字列変換</summary>
    Private Function GetStringFromSingle(ByVal sngData As Single, ByVal sFormat As String) As String
        ' Infinite values print as an empty string, and any exception from ToString, such as one
        ' from an invalid format, also becomes an empty string instead of propagating. NaN is not
        ' infinite, so it still goes through ToString.
        Try
            If Single.IsInfinity(sngData) = True Then
                GetStringFromSingle = String.Empty
            Else
                GetStringFromSingle = sngData.ToString(sFormat)
            End If
        Catch
            GetStringFromSingle = String.Empty
        End Try
    End Function

    ''' <summary>描画実単位(Pixel)取得</summary>
    Protected Function GetPixelWidth(ByVal nWidth As Integer) As Integer
        Dim nGraphicWidth As Single = 100

        Dim nDpi_X As Single
        ' Outside Pixel mode the code assumes 100 units per inch; every conversion helper below
        ' repeats this rule, so they must all change together.
        If m_prGraphics.PageUnit = GraphicsUnit.Pixel Then
            nDpi_X = m_prGraphics.DpiX
        Else
            nDpi_X = 100
        End If
        Dim sngWidth As Single = CSng(nWidth * (nDpi_X / nGraphicWidth))
        ' nWidth is scaled by DPI/100, so at 600 DPI in Pixel mode a width of 1 becomes 6. Any
        ' result under one unit is forced to ±1 by its sign, so a nonzero width never vanishes,
        ' while 0 stays 0.
        If Math.Abs(sngWidth) < 1.0! Then
            GetPixelWidth = 1 * Math.Sign(sngWidth)
        Else
            GetPixelWidth = CInt(sngWidth)
        End If
    End Function

    Protected Function GetPixelFromMm_X(ByVal mm As Single) As Integer
        Dim nDpiX As Single
        If m_prGraphics.PageUnit = GraphicsUnit.Pixel Then
            nDpiX = m_prGraphics.DpiX
        Else
            nDpiX = 100
        End If
        ' Example at 100 units per inch: 230 mm gives 230 / 25.4 × 100 ≈ 905.5, and CInt returns
        ' 906. CInt rounds halves to even, so a result can differ by one unit from truncation.
        Return CInt(mm / 25.4! * nDpiX)
    End Function

    Protected Function GetPixelFromMm_Y(ByVal mm As Single) As Integer
        Dim nDpiY As Single
        If m_prGraphics.PageUnit = GraphicsUnit.Pixel Then
            nDpiY = m_prGraphics.DpiY
        Else
            nDpiY = 100
        End If
        Return CInt(mm / 25.4! * nDpiY)
    End Function

    ''' <summary>
    ''' This is the reverse conversion; an Integer argument binds to this overload and a Single
    ''' argument to the one below, with the same formula.
    ''' </summary>
    Protected Function GetMmFromPixcel_X(ByVal p As Integer) As Single
        Dim nDpiX As Single
        If m_prGraphics.PageUnit = GraphicsUnit.Pixel Then
            nDpiX = m_prGraphics.DpiX
        Else
            nDpiX = 100
        End If
        Return CSng(p * 25.4! / nDpiX)
    End Function

    Protected Function GetMmFromPixcel_Y(ByVal p As Integer) As Single
        Dim nDpiY As Single
        If m_prGraphics.PageUnit = GraphicsUnit.Pixel Then
            nDpiY = m_prGraphics.DpiY
        Else
            nDpiY = 100
        End If
        Return CSng(p * 25.4! / nDpiY)
    End Function

    Protected Function GetMmFromPixcel_X(ByVal p As Single) As Single
        Dim nDpiX As Single
        If m_prGraphics.PageUnit = GraphicsUnit.Pixel Then
            nDpiX = m_prGraphics.DpiX
        Else
            nDpiX = 100
        End If
        Return CSng(p * 25.4! / nDpiX)
    End Function

    Protected Function GetMmFromPixcel_Y(ByVal p As Single) As Single
        Dim nDpiY As Single
        If m_prGraphics.PageUnit = GraphicsUnit.Pixel Then
            nDpiY = m_prGraphics.DpiY
        Else
            nDpiY = 100
        End If
        Return CSng(p * 25.4! / nDpiY)
    End Function


    ''' <summary>
    ''' The transform is reset before translating, so each call sets an absolute origin, and
    ''' coordinates passed to the drawing helpers afterwards are relative to it.
    ''' </summary>
    Protected Sub TranslateTransformByMm(ByVal mmX As Single, ByVal mmY As Single)
        Dim p As Point = New Point
        p.X = GetPixelFromMm_X(mmX) + m_rectVisibleClipBlack10mm.X
        p.Y = GetPixelFromMm_Y(mmY) + m_rectVisibleClipBlack10mm.Y
        m_prGraphics.ResetTransform()
        m_prGraphics.TranslateTransform(p.X, p.Y)
    End Sub

    Protected Sub DrawLine(ByVal mmX1 As Single, ByVal mmY1 As Single, ByVal mmX2 As Single, ByVal mmY2 As Single, ByVal tColor As Color, ByVal mmLineWidth As Single)
        Dim pX1 As Integer = GetPixelFromMm_X(mmX1)
        Dim pY1 As Integer = GetPixelFromMm_Y(mmY1)
        Dim pX2 As Integer = GetPixelFromMm_X(mmX2)
        Dim pY2 As Integer = GetPixelFromMm_Y(mmY2)
        ' The pen width is also converted from millimetres and rounded to whole units; at 100
        ' units per inch, widths up to about 0.127 mm round to 0, which GDI+ draws as its thinnest
        ' line.
        Dim cPen As New Pen(tColor, GetPixelFromMm_X(mmLineWidth))
        m_prGraphics.DrawLine(cPen, pX1, pY1, pX2, pY2)
        cPen.Dispose()
        cPen = Nothing
    End Sub

    Protected Sub DrawBox(ByVal mmX1 As Single, ByVal mmY1 As Single, ByVal mmX2 As Single, ByVal mmY2 As Single, ByVal tColor As Color, ByVal mmLineWidth As Single)
        Dim pX1 As Integer = GetPixelFromMm_X(mmX1)
        Dim pY1 As Integer = GetPixelFromMm_Y(mmY1)
        Dim pX2 As Integer = GetPixelFromMm_X(mmX2)
        Dim pY2 As Integer = GetPixelFromMm_Y(mmY2)
        Dim cPen As New Pen(tColor, GetPixelFromMm_X(mmLineWidth))
        ' The +1 makes the right and bottom edges inclusive; for example, 0 to 40 mm at 100 units
        ' per inch is 0 to 157 units, giving a width of 158.
        m_prGraphics.DrawRectangle(cPen, pX1, pY1, pX2 - pX1 + 1, pY2 - pY1 + 1)            'テーブル枠
        cPen.Dispose()
        cPen = Nothing
    End Sub

    Protected Sub DrawBox_InnerClear(ByVal mmX1 As Single, ByVal mmY1 As Single, ByVal mmX2 As Single, ByVal mmY2 As Single, ByVal tColor As Color, ByVal mmLineWidth As Single, ByVal tInnerColor As Color)
        Dim pX1 As Integer = GetPixelFromMm_X(mmX1)
        Dim pY1 As Integer = GetPixelFromMm_Y(mmY1)
        Dim pX2 As Integer = GetPixelFromMm_X(mmX2)
        Dim pY2 As Integer = GetPixelFromMm_Y(mmY2)
        Dim cPen As New Pen(tColor, GetPixelFromMm_X(mmLineWidth))
        Dim cBrush As New SolidBrush(tInnerColor)
        ' The box is filled first and outlined second, so the fill does not cover the border.
        m_prGraphics.FillRectangle(cBrush, pX1, pY1, pX2 - pX1 + 1, pY2 - pY1 + 1)
        m_prGraphics.DrawRectangle(cPen, pX1, pY1, pX2 - pX1 + 1, pY2 - pY1 + 1)            'テーブル枠
        cBrush.Dispose()
        cPen.Dispose()
        cPen = Nothing
    End Sub

    Protected Sub DrawText(ByVal mmX1 As Single, ByVal mmY1 As Single, ByVal mmX2 As Single, ByVal mmY2 As Single, ByVal nHoriPos As StringAlignment, ByVal nVerPos As StringAlignment, ByVal sText As String, ByVal tColor As Color, ByVal cFont As Font)
        Dim pX1 As Integer = GetPixelFromMm_X(mmX1)
        Dim pY1 As Integer = GetPixelFromMm_Y(mmY1)
        Dim pX2 As Integer = GetPixelFromMm_X(mmX2)
        Dim pY2 As Integer = GetPixelFromMm_Y(mmY2)
        Dim cBrush As New SolidBrush(tColor)
        Dim cString As New StringFormat
        cString.Alignment = nHoriPos
        cString.LineAlignment = nVerPos
        ' The text box includes both end coordinates, which is why 1 is added; the StringFormat
        ' set above aligns the text inside it.
        Dim rectVisibleClip As RectangleF = New RectangleF(pX1, pY1, pX2 - pX1 + 1, pY2 - pY1 + 1)
        m_prGraphics.DrawString(sText, cFont, cBrush, rectVisibleClip, cString)
        cBrush.Dispose()
        cString.Dispose()
        cBrush = Nothing
        cString = Nothing
        rectVisibleClip = Nothing
    End Sub

    ''' <summary>
    ''' In this pixel overload the coordinates are used as given in the current transformed space,
    ''' with no millimetre conversion.
    ''' </summary>
    Protected Sub DrawText(ByVal pX1 As Integer, ByVal pY1 As Integer, ByVal pX2 As Integer, ByVal pY2 As Integer, ByVal nHoriPos As StringAlignment, ByVal nVerPos As StringAlignment, ByVal sText As String, ByVal tColor As Color, ByVal cFont As Font)
        Dim cBrush As New SolidBrush(tColor)
        Dim cString As New StringFormat
        cString.Alignment = nHoriPos
        cString.LineAlignment = nVerPos
        Dim rectVisibleClip As RectangleF = New RectangleF(pX1, pY1, pX2 - pX1 + 1, pY2 - pY1 + 1)
        m_prGraphics.DrawString(sText, cFont, cBrush, rectVisibleClip, cString)
        cBrush.Dispose()
        cString.Dispose()
        cBrush = Nothing
        cString = Nothing
        rectVisibleClip = Nothing
    End Sub

    ''' <summary>
    ''' The size is returned through the ByRef argument and measured with the current page Graphics.
    ''' </summary>
    Protected Sub GetTextSize(ByVal sText As String, ByVal cFont As Font, ByRef tSize As SizeF)
        tSize = New SizeF(m_prGraphics.MeasureString(sText, cFont))
    End Sub


    ''' <summary>
    ''' SetGraphParts creates these graph parts, PrGraph registers them with the graph control, and
    ''' SetNothing_GraphSet releases them; they stay alive after printing until the next page or
    ''' Dispose.
    ''' </summary>
    Private cGridBox, cGridTickX, cGridGridX As clsGrid
    Private cGridTickY, cGridGridY As clsGrid
    Private cFontLabel, cFontMemori, cFontTitle As Font
    Private cLabelX, cLabelY As clsLabelWithPos
    Private cLabelMemoriX, cLabelMemoriY As clsLabelWithPos

    Private Sub SetGraphParts()
        ' Parts left from a previous page are released first, so the fonts created for that page
        ' are disposed before being replaced.
        SetNothing_GraphSet()

        ' A device-scaled width of one unit is shared by all five grid parts; box and tick lines
        ' are solid, and grid lines are dashed.
        Dim nWidth As Integer = GetPixelWidth(1)
        cGridBox = New clsGrid("BOX", Color.Black, nWidth, DashStyle.Solid)
        cGridTickX = New clsGrid("TICK_X", Color.Black, nWidth, DashStyle.Solid)
        cGridGridX = New clsGrid("GRID_X", Color.Black, nWidth, DashStyle.Dash)
        cGridTickY = New clsGrid("TICK_Y", Color.Black, nWidth, DashStyle.Solid)
        cGridGridY = New clsGrid("GRID_Y", Color.Black, nWidth, DashStyle.Dash)

        cFontLabel = New Font(m_cLocRM.GetString("sFont_MSGothicR9", Global_CI), 9, FontStyle.Regular)
        cFontMemori = New Font(m_cLocRM.GetString("sFont_MSGothicR9", Global_CI), 9, FontStyle.Regular)
        cFontTitle = New Font(m_cLocRM.GetString("sFont_MSGothicR9", Global_CI), 9, FontStyle.Regular)

        ' Each axis label reads as the axis name followed by its unit in brackets; for example,
        ' name Load with unit kN gives Load(kN).
        cLabelX = New clsLabelWithPos("X", m_cXAxisCond.sName & "(" & m_cXAxisCond.sUnit & ")", cFontLabel, Color.Black, 50, 100, 0, 0, 5, 0)
        cLabelY = New clsLabelWithPos("Y", m_cYAxisCond.sName & "(" & m_cYAxisCond.sUnit & ")", cFontLabel, Color.Black, 0, 50, 0, 0, 3, -90)

        ' The tick label parts start with empty text, and the offsets passed are 1 mm and -1 mm
        ' converted to device units (4 and -4 at 100 units per inch).
        cLabelMemoriX = New clsLabelWithPos("MEMORI_X", String.Empty, cFontMemori, Color.Black, 0, 0, 0, GetPixelFromMm_Y(1), 3, 0)
        cLabelMemoriY = New clsLabelWithPos("MEMORI_Y", String.Empty, cFontMemori, Color.Black, 0, 0, GetPixelFromMm_Y(-1), 0, 7, 0)
    End Sub

    Private Sub SetNothing_GraphSet()
        cGridBox = Nothing
        cGridTickX = Nothing
        cGridGridX = Nothing
        cGridTickY = Nothing
        cGridGridY = Nothing

        ' Each font is disposed only when present and then set to Nothing, so SetGraphParts
        ' followed by Dispose never disposes the same font twice.
        If cFontLabel IsNot Nothing Then cFontLabel.Dispose()
        If cFontMemori IsNot Nothing Then cFontMemori.Dispose()
        If cFontTitle IsNot Nothing Then cFontTitle.Dispose()
        cFontLabel = Nothing
        cFontMemori = Nothing
        cFontTitle = Nothing

        cLabelX = Nothing
        cLabelY = Nothing
        cLabelMemoriX = Nothing
        cLabelMemoriY = Nothing
    End Sub

    ''' <summary>
    ''' Builds a graph control in code and fills it with the grid and label parts, the data, both
    ''' axis scales, one black line and one X/Y channel pair. It then draws the graph onto the page
    ''' inside a clipped area of 225 × 165 mm.
    ''' </summary>
    Private Sub PrGraph()
        Dim cConst As New clsConst

        Dim ctlGraph As New uctlMyGraph
        With ctlGraph


            ' This call must come before the collections below are filled, because they read each
            ' part's sKey.
            SetGraphParts()

            With .cGrids
                ' The collection is cleared so that only these five parts, each keyed by its own
                ' sKey, are registered.
                .Clear()
                .Add(cGridBox.sKey, cGridBox)
                .Add(cGridTickX.sKey, cGridTickX)
                .Add(cGridGridX.sKey, cGridGridX)
                .Add(cGridTickY.sKey, cGridTickY)
                .Add(cGridGridY.sKey, cGridGridY)
            End With

            With .cLabels
                .Clear()
                .Add(cLabelX.sKey, cLabelX)
                .Add(cLabelY.sKey, cLabelY)
                .Add(cLabelMemoriX.sKey, cLabelMemoriX)
                .Add(cLabelMemoriY.sKey, cLabelMemoriY)
            End With

            .cDatas = m_cDataInfo.cDatas

            With m_cXAxisCond
                Dim sngDiv As Single
                ' Only the value 1 means automatic scaling; any other value takes the fixed
                ' branch.
                If .nScaleAutoOnOff = 1 Then        'ON
                    ' The step is the range split into nScaleDiv parts; for example, 0 to 100 with
                    ' 10 divisions gives 10. If nScaleDiv is 0, the Single division yields
                    ' infinity or NaN instead of raising an error.
                    sngDiv = (.sngScaleMax - .sngScaleMin) / .nScaleDiv
                    With ctlGraph.cXAxis
                        .cScale.sngMin = m_cXAxisCond.sngScaleMin
                        .cScale.sngMax = m_cXAxisCond.sngScaleMax
                        .cScale.sngStep = sngDiv
                        ' In automatic mode the fixed limits are set to positive infinity, while
                        ' the configured minimum and maximum still seed cScale.
                        .cScaleFixed.sngMin = Single.PositiveInfinity
                        .cScaleFixed.sngMax = Single.PositiveInfinity
                        .cScaleFixed.sngStep = sngDiv
                        ' The X minimum is fixed when the data view starts at point 0 and
                        ' automatic otherwise; the maximum is always automatic here.
                        If m_cDataInfo.cDatas.GetViewStartPoint = 0 Then
                            .blnMinAuto = False
                        Else
                            .blnMinAuto = True
                        End If
                        .blnMaxAuto = True
                        .blnScroll = False
                        .blnMemoriMaxMinOnly = False
                    End With
                Else
                    sngDiv = (.sngScaleMax - .sngScaleMin) / .nScaleDiv
                    With ctlGraph.cXAxis
                        .cScale.sngMin = m_cXAxisCond.sngScaleMin
                        .cScale.sngMax = m_cXAxisCond.sngScaleMax
                        .cScale.sngStep = sngDiv
                        .cScaleFixed.sngMin = m_cXAxisCond.sngScaleMin
                        .cScaleFixed.sngMax = m_cXAxisCond.sngScaleMax
                        .cScaleFixed.sngStep = sngDiv
                        .blnMinAuto = False
                        .blnMaxAuto = False
                        .blnScroll = False
                        .blnMemoriMaxMinOnly = False
                    End With
                End If
                With ctlGraph.cXAxis
                    ' Only 0 and 1 are handled; any other value leaves blnGrid as the new control
                    ' set it.
                    Select Case m_cXAxisCond.nGridOnOff
                        Case 0      'OFF
                            .blnGrid = False
                        Case 1      'ON
                            .blnGrid = True
                    End Select
                End With
            End With

            With m_cYAxisCond
                Dim sngDiv As Single
                ' The Y axis follows the X-axis rules, except that in auto mode both limits are
                ' automatic whatever the view start, and blnMemoriMaxMinOnly is not set.
                If .nScaleAutoOnOff = 1 Then        'ON
                    sngDiv = (.sngScaleMax - .sngScaleMin) / .nScaleDiv
                    With ctlGraph.cYAxis
                        .cScale.sngMin = m_cYAxisCond.sngScaleMin
                        .cScale.sngMax = m_cYAxisCond.sngScaleMax
                        .cScale.sngStep = sngDiv
                        .cScaleFixed.sngMin = Single.PositiveInfinity
                        .cScaleFixed.sngMax = Single.PositiveInfinity
                        .cScaleFixed.sngStep = sngDiv
                        .blnMinAuto = True
                        .blnMaxAuto = True
                        .blnScroll = False
                    End With
                Else
                    sngDiv = (.sngScaleMax - .sngScaleMin) / .nScaleDiv
                    With ctlGraph.cYAxis
                        .cScale.sngMin = m_cYAxisCond.sngScaleMin
                        .cScale.sngMax = m_cYAxisCond.sngScaleMax
                        .cScale.sngStep = sngDiv
                        .cScaleFixed.sngMin = m_cYAxisCond.sngScaleMin
                        .cScaleFixed.sngMax = m_cYAxisCond.sngScaleMax
                        .cScaleFixed.sngStep = sngDiv
                        .blnMinAuto = False
                        .blnMaxAuto = False
                        .blnScroll = False
                    End With
                End If

                With ctlGraph.cYAxis

                    Select Case m_cYAxisCond.nGridOnOff
                        Case 0      'OFF
                            .blnGrid = False
                        Case 1      'ON
                            .blnGrid = True
                    End Select
                End With
            End With

            .nNumOfLine = 1
            .cLines.SetLine(0, Color.Black, eLineStyles.nSolid, GetPixelWidth(1), Color.Black, eMarkStyles.nNone, 0, 0, Color.Black, eMarkStyles.nNone, 9, 0, Color.Black, eMarkStyles.nRectangle, 0, 0)
            With .cChs
                .Clear()
                Dim cCh As New clsCh
                ' The single channel pairs the X-axis channel with the Y-axis channel and takes
                ' its name and unit from the Y condition.
                cCh.nXCh = m_cXAxisCond.nCh
                cCh.nYCh = m_cYAxisCond.nCh
                cCh.sName = m_cYAxisCond.sName
                cCh.sUnit = m_cYAxisCond.sUnit
                .Add(0, cCh)
                cCh = Nothing
            End With

            .tPlotAreaBackColor = SystemColors.Window
            .tOutAreaBackColor = SystemColors.Window

            .nStartPoint = 0
            ' The whole data range is plotted; with no data, nEndPoint becomes -1.
            .nEndPoint = m_cDataInfo.cDatas.GetNumOfData - 1

            ' No reference data is plotted.
            .cRefDatas = Nothing
            .nRefNumOfLine = 0


            .SetGraphType_Graph()
            .SetScale_ForSetting()

        End With


        Dim rectVisibleClip As Rectangle

        ' The graph area is given in millimetres relative to the origin set in PrMain: 10 to 235
        ' mm across and 20 to 185 mm down.
        Dim sngLeft As Single = 10
        Dim sngAreaWidth As Single = 225
        Dim sngTop As Single = 20
        Dim sngAreaHeight As Single = 165

        rectVisibleClip = New Rectangle(GetPixelFromMm_X(sngLeft), GetPixelFromMm_Y(sngTop), GetPixelFromMm_X(sngAreaWidth), GetPixelFromMm_Y(sngAreaHeight))

        ' The clip keeps the graph inside its area; it is reset right after drawing so the file
        ' name and table are not clipped.
        m_prGraphics.SetClip(rectVisibleClip)

        With ctlGraph
            ' The last four values are 15, 5, 10 and 10 mm in device units, which is 59, 20, 39
            ' and 39 at 100 units per inch.
            .PrSetRect(m_prGraphics, rectVisibleClip, GetPixelFromMm_X(15), GetPixelFromMm_Y(5), GetPixelFromMm_X(10), GetPixelFromMm_Y(10))
            .PrDraw(m_prGraphics)
            .PrResetRect()
        End With

        m_prGraphics.ResetClip()

        ctlGraph = Nothing
    End Sub
#End Region

End Class
