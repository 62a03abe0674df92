' Works out two rectangles for a print or preview page in the Graphics' page units: the printable
' area, and an inner area bounded by the PrintDocument's default margins. GetPrtMargin reads the
' printer's physical offsets, printable size and paper size from the device context.
' GetVisibleClip combines these with the margins converted to device pixels, then scales the
' result to hundredths of an inch unless PageUnit is Pixel. One overload chooses printer or
' preview origins; the other always uses the printer origin.
Imports Microsoft.VisualBasic
Imports System
Public Class clsPrinterCond
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False


    ''' <summary>
    ''' Index values for GDI GetDeviceCaps: the offsets and sizes come back in device pixels,
    ''' HORZSIZE and VERTSIZE in millimetres, and LOGPIXELS in dots per inch.
    ''' </summary>
    Private Const PHYSICALOFFSETX As Integer = 112
    Private Const PHYSICALOFFSETY As Integer = 113
    Private Const PHYSICALWIDTH As Integer = 110
    Private Const PHYSICALHEIGHT As Integer = 111
    Private Const HORZRES As Integer = 8
    Private Const VERTRES As Integer = 10
    Private Const HORZSIZE As Integer = 4
    Private Const VERTSIZE As Integer = 6
    Private Const LOGPIXELSX As Integer = 88
    Private Const LOGPIXELSY As Integer = 90

    <System.Runtime.InteropServices.DllImport("gdi32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto)> _
    Private Shared Function GetDeviceCaps(ByVal Phdc As IntPtr, ByVal cIndex As Int32) As Int32
    End Function
    ''' <summary>
    ''' In the five-argument GetVisibleClip, 0 selects the printer origin and 1 the preview origin;
    ''' any other value leaves the origin unscaled while the size is still scaled.
    ''' </summary>
    Private Enum ePrinterOrPreview As Integer
        nPrinter = 0                '印刷
        nPreview = 1                'プレビュー
    End Enum
    ''' <summary>
    ''' Device-pixel measures of one sheet: Left and Top are the unprintable offsets, Width and
    ''' Height the printable size, and Right and Bottom whatever paper is left on the far sides.
    ''' </summary>
    Friend Structure tPrintMarginInt32
        Public Top As Integer
        Public Left As Integer
        Public Width As Integer
        Public Height As Integer
        Public Right As Integer
        Public Bottom As Integer
        Public PaperWidth As Integer
        Public PaperHeight As Integer
    End Structure

#Region "コンストラクタ、デストラクタ"
    Public Sub New()

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        'デストラクタで明示的に開放を宣言(nothingで十分かもしれないが)  
        If Not (m_blnDisposed) Then
            'フラグを立て２度呼ばれるのを防ぐ
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

#End Region


    '印刷の水平、垂直有効範囲を取得
    Friend Function GetPrtMargin(ByVal g As System.Drawing.Graphics) As tPrintMarginInt32
        ' The device context is borrowed from the Graphics and has to be released before the
        ' Graphics is drawn on again.
        Dim ptr As IntPtr = g.GetHdc()
        Dim ret As tPrintMarginInt32

        ret.Left = GetDeviceCaps(ptr, PHYSICALOFFSETX)
        ret.Top = GetDeviceCaps(ptr, PHYSICALOFFSETY)
        ret.Width = GetDeviceCaps(ptr, HORZRES)
        ret.Height = GetDeviceCaps(ptr, VERTRES)
        ret.PaperWidth = GetDeviceCaps(ptr, PHYSICALWIDTH)
        ret.PaperHeight = GetDeviceCaps(ptr, PHYSICALHEIGHT)
        ' The far-side margins are what the paper has left over: PaperWidth 5100, Left 100 and
        ' Width 4900 give Right 100.
        ret.Right = ret.PaperWidth - ret.Left - ret.Width
        ret.Bottom = ret.PaperHeight - ret.Top - ret.Height

        g.ReleaseHdc(ptr)
        Return ret
    End Function

    'For preview or printer only
    '   (方法その2)
    '     GraphにおけるPageUnitは４つGraphicsUnit.Pixel/inch/Milimeter/Pointがある。
    '     ・GraphicsUnit.Pixel->PageUnitがPixelで印刷の場合はそのまま
    '     ・GraphicsUnit.Pixelだが、CancelPrintなのでハードカーソル位置から５ｍｍ内側へオフセットしたい場合
    '                   ->GraphicsUnit.Pixel
    Friend Sub GetVisibleClip(ByVal sender As Object, _
                       ByVal Gr As System.Drawing.Graphics, _
                       ByVal nPrinterOrPreview As Integer, _
                       ByRef rectVisibleClip As Rectangle, _
                       ByRef rectVisibleClipBlank10mm As Rectangle)
        Dim ri As System.Globalization.RegionInfo = System.Globalization.RegionInfo.CurrentRegion
        Dim mHardMargin As tPrintMarginInt32 = GetPrtMargin(Gr)
        ' sender has to be the PrintDocument that raised the page event; any other object makes
        ' this cast throw.
        Dim pd As System.Drawing.Printing.PrintDocument = CType(sender, System.Drawing.Printing.PrintDocument)
        Dim mSoftMargin As New System.Drawing.Printing.Margins

        '1.現用紙上での余白サイズpix変換        ※Marginsクラスはm(m換算)を格納する
        mSoftMargin.Top = pd.DefaultPageSettings.Margins.Top
        mSoftMargin.Left = pd.DefaultPageSettings.Margins.Left
        mSoftMargin.Right = pd.DefaultPageSettings.Margins.Right
        mSoftMargin.Bottom = pd.DefaultPageSettings.Margins.Bottom

        If ri.IsMetric Then
            ' Page-setting margins are in hundredths of an inch; dividing by 100 and multiplying
            ' by the device dpi gives device pixels, so 100 at 600 dpi becomes 600.
            mSoftMargin.Top = CInt(mSoftMargin.Top / 100.0F * Gr.DpiY)
            mSoftMargin.Left = CInt(mSoftMargin.Left / 100.0F * Gr.DpiX)
            mSoftMargin.Right = CInt(mSoftMargin.Right / 100.0F * Gr.DpiX)
            mSoftMargin.Bottom = CInt(mSoftMargin.Bottom / 100.0F * Gr.DpiY)
        Else
            mSoftMargin.Top = CInt(mSoftMargin.Top / 100.0F * Gr.DpiY)
            mSoftMargin.Left = CInt(mSoftMargin.Left / 100.0F * Gr.DpiX)
            mSoftMargin.Right = CInt(mSoftMargin.Right / 100.0F * Gr.DpiX)
            mSoftMargin.Bottom = CInt(mSoftMargin.Bottom / 100.0F * Gr.DpiY)
        End If

        '2.org座標系にてSoftMargin及び印刷開始位置とMargin内円スタートまでの矩形を取り出す
        '  プレビュー時：DefaultPageSettings.Margins>PageBounds.X     (0.254 change mm)
        '  印刷時：DefaultPageSettings.Margins≦PageBounds.X     
        '   ※但し、PageBoundsも　PageBouys.X値従いである
        '   ・印刷可能範囲は必ず"PageBounds+(0,0),PageBounds-(PaperSize),PaperSize>=PageBounds"であるから
        '   ・プリンタを例に挙げるとハードマージンは「A,B,C,D」までであり「(A,B)-(C,D)」の謂いであるとする。
        '     尚、ソフトマージンは「w,x,y,z」は「Ａ＞w、B＞x・・」とする
        '     うち「印刷可能」範囲は「w,x-y,z」であるが常にw>A,x>B,y<D,z<Dとは限らない。
        '   ・灰にアルが為、「D>y≧0,C-z≧0」である。
        '     灰に水、但し、Graphic.PageUnit=GraphicsUnit.Pixelの時、「w,x-y,z」は「0-W <w,x-y,z <Wと Y」と等しい。
        '   ・真であることから、プレビュー時は上記0.254x2を引く事が必要である。
        Dim p254 As Integer = CInt(0.254F * pd.DefaultPageSettings.HardMarginX)
        p254 = CInt(0.254F * pd.DefaultPageSettings.HardMarginY)

        Dim originXy10mmLeft As Integer
        ' When the requested margin is narrower than the unprintable offset, the offset itself is
        ' used; otherwise the origin is the margin measured from the printable area's edge, so
        ' margin 600 and offset 100 give 500.
        If mSoftMargin.Left < mHardMargin.Left Then
            originXy10mmLeft = CInt(mHardMargin.Left)
        Else
            originXy10mmLeft = CInt((mSoftMargin.Left - mHardMargin.Left))
        End If

        Dim originXy10mmTop As Integer
        If mSoftMargin.Top < mHardMargin.Top Then
            originXy10mmTop = CInt(mHardMargin.Top)
        Else
            originXy10mmTop = CInt((mSoftMargin.Top - mHardMargin.Top))
        End If

        Dim sizeXy10mmWidth As Integer
        If mSoftMargin.Right < mHardMargin.Right Then
            sizeXy10mmWidth = mHardMargin.Width - originXy10mmLeft
        Else
            ' The width loses the left origin plus however much the right margin exceeds the right
            ' offset: printable 4900, origin 500, margin 600 and offset 100 give 4900 - (500 +
            ' 500) = 3900.
            sizeXy10mmWidth = mHardMargin.Width - (originXy10mmLeft + _
                                                  mSoftMargin.Right - mHardMargin.Right)
        End If

        Dim sizeXy10mmHeight As Integer
        ' The same rule applied vertically, using the top origin and the bottom margin.
        If mSoftMargin.Bottom < mHardMargin.Bottom Then
            sizeXy10mmHeight = mHardMargin.Height - originXy10mmTop
        Else
            sizeXy10mmHeight = mHardMargin.Height - (originXy10mmTop + _
                                                   mSoftMargin.Bottom - mHardMargin.Bottom)
        End If

        '3.PageUnitに応じてpix単位変換
        Dim cPUPix As Single
        Dim cPUMm As Single
        ' In Pixel units the device values are used as they are; otherwise 100/dpi turns device
        ' pixels into hundredths of an inch, so at 600 dpi 600 pixels become 100.
        If Gr.PageUnit = GraphicsUnit.Pixel Then
            cPUPix = 1.0F
            cPUMm = 1.0F
        Else
            cPUPix = 100.0F / Gr.DpiX
            cPUMm = 100.0F / Gr.DpiY
        End If

        '4.GraphicsUnit.Pixel以外の場合は印刷ＤＣ->PageUnit座標系
        '　
        Select Case nPrinterOrPreview
            ' For the printer the origin stays relative to the printable area and is only
            ' rescaled.
            Case ePrinterOrPreview.nPrinter
                'GraphicsUnit.mmの場合、PageBoundsは印刷ＤＣ系の値（小数点以下は実数も可）でのPageBoundsであり、
                ' DPIでないため、10.0mm-PageBoundsではなく
                ' 10.0mmでPageBoundsに係る割合で長さを算出した3.937***inchでのPageBoundsであることが判る。
                originXy10mmLeft = CInt(originXy10mmLeft * cPUPix)
                originXy10mmTop = CInt(originXy10mmTop * cPUMm)

            Case ePrinterOrPreview.nPreview

                ' For preview the unprintable offset is added back, so the origin is measured from
                ' the paper edge: origin 500 plus offset 100 gives 600 pixels, or 100 at 600 dpi
                ' in non-pixel units.
                originXy10mmLeft = CInt((originXy10mmLeft + mHardMargin.Left) * cPUPix)
                originXy10mmTop = CInt((originXy10mmTop + mHardMargin.Top) * cPUMm)
        End Select
        sizeXy10mmWidth = CInt(sizeXy10mmWidth * cPUPix)
        sizeXy10mmHeight = CInt(sizeXy10mmHeight * cPUMm)


        ' Both rectangles are structures passed ByRef, so these assignments are how the results
        ' reach the caller.
        rectVisibleClipBlank10mm.Location = New Point(originXy10mmLeft, originXy10mmTop)
        rectVisibleClipBlank10mm.Size = New Size(sizeXy10mmWidth, sizeXy10mmHeight)

        ' The outer rectangle always starts at the Graphics origin and covers the whole printable
        ' size.
        rectVisibleClip.X = 0
        rectVisibleClip.Y = 0
        rectVisibleClip.Width = CInt(mHardMargin.Width * cPUPix)
        rectVisibleClip.Height = CInt(mHardMargin.Height * cPUMm)

    End Sub

    '2007.07.19
    Friend Sub GetVisibleClip(ByVal sender As Object, _
                       ByVal Gr As System.Drawing.Graphics, _
                       ByRef rectVisibleClip As Rectangle, _
                       ByRef rectVisibleClipBlank10mm As Rectangle)
        ' Follows the same steps as the five-argument overload but has no printer or preview
        ' choice: the origin is always taken relative to the printable area, as in the printer
        ' case.
        Dim ri As System.Globalization.RegionInfo = System.Globalization.RegionInfo.CurrentRegion
        Dim mHardMargin As tPrintMarginInt32 = GetPrtMargin(Gr)
        Dim pd As System.Drawing.Printing.PrintDocument = CType(sender, System.Drawing.Printing.PrintDocument)
        Dim mSoftMargin As New System.Drawing.Printing.Margins

        '1.現用紙上での余白サイズpix変換        ※Marginsクラスはm(m換算)を格納する
        mSoftMargin.Top = pd.DefaultPageSettings.Margins.Top
        mSoftMargin.Left = pd.DefaultPageSettings.Margins.Left
        mSoftMargin.Right = pd.DefaultPageSettings.Margins.Right
        mSoftMargin.Bottom = pd.DefaultPageSettings.Margins.Bottom

        If ri.IsMetric Then
            mSoftMargin.Top = CInt(mSoftMargin.Top / 100.0F * Gr.DpiY)
            mSoftMargin.Left = CInt(mSoftMargin.Left / 100.0F * Gr.DpiX)
            mSoftMargin.Right = CInt(mSoftMargin.Right / 100.0F * Gr.DpiX)
            mSoftMargin.Bottom = CInt(mSoftMargin.Bottom / 100.0F * Gr.DpiY)
        Else
            mSoftMargin.Top = CInt(mSoftMargin.Top / 100.0F * Gr.DpiY)
            mSoftMargin.Left = CInt(mSoftMargin.Left / 100.0F * Gr.DpiX)
            mSoftMargin.Right = CInt(mSoftMargin.Right / 100.0F * Gr.DpiX)
            mSoftMargin.Bottom = CInt(mSoftMargin.Bottom / 100.0F * Gr.DpiY)
        End If

        '2.org座標系にてSoftMargin及び印刷開始位置とMargin内円スタートまでの矩形を取り出す
        '  プレビュー時：DefaultPageSettings.Margins>PageBounds.X     (0.254 change mm)
        '  印刷時：DefaultPageSettings.Margins≦PageBounds.X     
        '   ※但し、PageBoundsも　PageBouys.X値従いである
        '   ・印刷可能範囲は必ず"PageBounds+(0,0),PageBounds-(PaperSize),PaperSize>=PageBounds"であるから
        '   ・プリンタを例に挙げるとハードマージンは「A,B,C,D」までであり「(A,B)-(C,D)」の謂いであるとする。
        '     尚、ソフトマージンは「w,x,y,z」は「Ａ＞w、B＞x・・」とする
        '     うち「印刷可能」範囲は「w,x-y,z」であるが常にw>A,x>B,y<D,z<Dとは限らない。
        '   ・灰にアルが為、「D>y≧0,C-z≧0」である。
        '     灰に水、但し、Graphic.PageUnit=GraphicsUnit.Pixelの時、「w,x-y,z」は「0-W <w,x-y,z <Wと Y」と等しい。
        '   ・真であることから、プレビュー時は上記0.254x2を引く事が必要である。
        Dim p254 As Integer = CInt(0.254F * pd.DefaultPageSettings.HardMarginX)
        p254 = CInt(0.254F * pd.DefaultPageSettings.HardMarginY)


        Dim originXy10mmLeft As Integer
        ' The same origin rule: the unprintable offset when the margin is smaller, otherwise the
        ' margin minus the offset.
        If mSoftMargin.Left < mHardMargin.Left Then
            originXy10mmLeft = CInt(mHardMargin.Left)
        Else
            originXy10mmLeft = CInt((mSoftMargin.Left - mHardMargin.Left))
        End If

        Dim originXy10mmTop As Integer
        If mSoftMargin.Top < mHardMargin.Top Then
            originXy10mmTop = CInt(mHardMargin.Top)
        Else
            originXy10mmTop = CInt((mSoftMargin.Top - mHardMargin.Top))
        End If

        Dim sizeXy10mmWidth As Integer
        If mSoftMargin.Right < mHardMargin.Right Then
            sizeXy10mmWidth = mHardMargin.Width - originXy10mmLeft
        Else
            sizeXy10mmWidth = mHardMargin.Width - (originXy10mmLeft + _
                                                  mSoftMargin.Right - mHardMargin.Right)
        End If

        Dim sizeXy10mmHeight As Integer
        If mSoftMargin.Bottom < mHardMargin.Bottom Then
            sizeXy10mmHeight = mHardMargin.Height - originXy10mmTop
        Else
            sizeXy10mmHeight = mHardMargin.Height - (originXy10mmTop + _
                                                   mSoftMargin.Bottom - mHardMargin.Bottom)
        End If

        '3.PageUnitに応じてpix単位変換
        Dim cPUPix As Single
        Dim cPUMm As Single
        If Gr.PageUnit = GraphicsUnit.Pixel Then
            cPUPix = 1.0F
            cPUMm = 1.0F
        Else
            cPUPix = 100.0F / Gr.DpiX
            cPUMm = 100.0F / Gr.DpiY
        End If

        '4.GraphicsUnit.Pixel以外の場合は印刷ＤＣ->PageUnit座標系
        '　
        originXy10mmLeft = CInt(originXy10mmLeft * cPUPix)
        originXy10mmTop = CInt(originXy10mmTop * cPUMm)
        sizeXy10mmWidth = CInt(sizeXy10mmWidth * cPUPix)
        sizeXy10mmHeight = CInt(sizeXy10mmHeight * cPUMm)

        rectVisibleClipBlank10mm.Location = New Point(originXy10mmLeft, originXy10mmTop)
        rectVisibleClipBlank10mm.Size = New Size(sizeXy10mmWidth, sizeXy10mmHeight)

        ' Here too the outer rectangle spans the printable area from 0,0.
        rectVisibleClip.X = 0
        rectVisibleClip.Y = 0
        rectVisibleClip.Width = CInt(mHardMargin.Width * cPUPix)
        rectVisibleClip.Height = CInt(mHardMargin.Height * cPUMm)

    End Sub

End Class
