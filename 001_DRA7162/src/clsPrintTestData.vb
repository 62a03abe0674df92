' Prints test data one page per valid Y-axis condition of the assigned graph condition, with the
' same X-axis condition on every page. Each page handler switches to pixel units, fills the
' inherited clip rectangles through clsPrinterCond, then hands the page to a fresh
' clsPrintTestDataSub. cGraphTYCond and cDataInfo must be set before printing starts.
Option Strict On
Imports System.Drawing


Public Class clsPrintTestData
    Inherits clsPrintAssistOrigin

    Private WithEvents m_cPrintTestDataSub As clsPrintTestDataSub
    Private m_cDataInfo As clsDataInfo
    Private m_cGraphTYCond As clsGraphTYCond

    Friend WriteOnly Property cGraphTYCond() As clsGraphTYCond
        Set(ByVal Value As clsGraphTYCond)
            m_cGraphTYCond = Value
        End Set
    End Property
    Friend WriteOnly Property cDataInfo() As clsDataInfo
        Set(ByVal Value As clsDataInfo)
            m_cDataInfo = Value
        End Set
    End Property

    ''' <summary>
    ''' Counts the pages printed in the current run; it goes back to 0 after the last page so the
    ''' next run starts again at page 1.
    ''' </summary>
    Protected m_nPage As Integer = 0 '0～：ページ数
    Friend Sub pd_PrinterTestData(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)

        m_prGraphics = e.Graphics
        m_prGraphics.PageUnit = GraphicsUnit.Pixel

        Dim cPrinterCond As New clsPrinterCond
        cPrinterCond.GetVisibleClip(sender, m_prGraphics, m_rectVisibleClip, m_rectVisibleClipBlank10mm)
        Call PrintTestData(sender, e)

    End Sub

    Friend Sub pd_PreviewTestData(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        m_prGraphics = e.Graphics
        'ハードウェアカーソル位置基準にする
        m_prGraphics.PageUnit = GraphicsUnit.Pixel
        Dim cPrinterCond As New clsPrinterCond
        cPrinterCond.GetVisibleClip(sender, m_prGraphics, m_rectVisibleClip, m_rectVisibleClipBlank10mm)
        Call PrintTestData(sender, e)
    End Sub


    Private Sub PrintTestData(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs)
        ' Incremented before use, so the first page draws with cYAxisValidConds(1).
        m_nPage += 1
        m_cPrintTestDataSub = New clsPrintTestDataSub

        With m_cPrintTestDataSub
            .rectVisibleClip = m_rectVisibleClip
            .rectVisibleClipBlack10mm = m_rectVisibleClipBlank10mm
            .cDataInfo = m_cDataInfo
            .cXAxisCond = m_cGraphTYCond.cXAxisCond
            .cYAxisCond = m_cGraphTYCond.cYAxisValidConds(m_nPage)

            .PrintPage(sender, e)

        End With
        ' With three valid Y conditions, pages 1, 2 and 3 are printed and page 3 ends the run.
        If m_cGraphTYCond.cYAxisValidConds.Count = m_nPage Then
            e.HasMorePages = False
            m_nPage = 0
        Else
            e.HasMorePages = True
        End If
        ' Each page's helper is disposed as soon as its page has been drawn.
        m_cPrintTestDataSub.Dispose()
        m_cPrintTestDataSub = Nothing
    End Sub


End Class
