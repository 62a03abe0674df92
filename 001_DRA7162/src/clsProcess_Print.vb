' Prints or previews the test data in landscape through a PrintDocument, while clsPrintTestData
' draws the pages. PrintTestData checks for printers and builds the document. It hands the data
' and graph settings to a new clsPrintTestData, then prints directly, prints through a dialog, or
' shows a preview that stands in for the hidden main form. BeginPrint attaches the printer or
' preview page handler, and EndPrint removes it, setting and clearing the status label. When the
' call returns, the document and the drawing object are released.
Option Strict On
Option Explicit On

Imports System.Drawing.Printing
Imports System.Windows.Forms
''' <summary>
''' 機能      : 印刷クラス
''' </summary>
''' <remarks></remarks>
Public Class clsProcess_Print
    Implements IDisposable

#Region " IDisposable Support "
    '''<summary>既にDispose済みか</summary>
    Protected m_blnDisposed As Boolean = False  'Flag: IDisposable
    ''' <summary>
    ''' Dispose only records the flag and suppresses finalization, since the print document is
    ''' created and disposed within each PrintTestData call.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        If Not Me.m_blnDisposed Then
            m_blnDisposed = True

            GC.SuppressFinalize(Me)
        End If
    End Sub
#End Region

#Region "変数"
    '''<summary>処理名</summary>
    Private m_sProcessName As String = "印刷"
    ''' <summary>メインフォーム</summary>
    Private m_fOwner As Form
    '環境設定
    Private m_cEnviron As clsEnviron
    ''' <summary>
    ''' These settings must be set through the write-only properties before PrintTestData, which
    ''' passes them on to clsPrintTestData.
    ''' </summary>
    Private m_cGraphTYCond As clsGraphTYCond
    Private m_cDataInfo As clsDataInfo
#End Region

#Region "主要プロパティ"

    ''' <summary>メインフォーム設定プロパティ:WO</summary>
    Friend WriteOnly Property fOwner() As Form
        Set(ByVal Value As Form)
            m_fOwner = Value
        End Set
    End Property
    ''' <summary>設定プロパティ WO</summary>
    Friend WriteOnly Property cGraphTYCond() As clsGraphTYCond
        Set(ByVal Value As clsGraphTYCond)
            m_cGraphTYCond = Value
        End Set
    End Property

    ''' <summary>設定プロパティ WO</summary>
    Friend WriteOnly Property cDataInfo() As clsDataInfo
        Set(ByVal Value As clsDataInfo)
            m_cDataInfo = Value
        End Set
    End Property
#End Region

#Region "イベント"

    ''' <summary>ラベルに文字列を設定する処理でGLOBAL_STATUSラベルを操作するイベント</summary>
    Friend Event evtSetStringStatusLabel(ByVal sender As Object, _
                                               ByVal s As String)
#End Region

    ''''''内部処理''''''
    'Print
#Region "印刷"
#Region "印刷の種類 Enum"
    ''' <summary>印刷の種類</summary>
    Friend Enum ePrintType
        ''' <summary>印刷する(ダイアログなし)</summary>
        nPrintOnly = 0
        ''' <summary>印刷ダイアログを表示して印刷する</summary>
        nPrintDialogAndPrint = 1
        ''' <summary>印刷プレビュー</summary>
        nPrintPreView = 2
    End Enum
#End Region

    '''<summary>印刷ドキュメント</summary>
    Private m_pd As PrintDocument
    '''<summary>試験前データ（Class）</summary>
    Private m_cPrTestData As clsPrintTestData
    ''' <summary>印刷を実行する</summary>
    ''' <param name="nPrintType">印刷の種類</param>
    Friend Sub PrintTestData(ByVal nPrintType As Integer)
        'プリンタがインストールされているか調べる
        If PrinterSettings.InstalledPrinters.Count = 0 Then
            MessageBox.Show("プリンタがインストールされていません。", m_sProcessName,
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' With no installed printer nothing is created and no status event is raised.
            Exit Sub
        End If

        m_pd = New PrintDocument()
        Select Case (nPrintType)
            ' Direct print and preview have no dialog where the user can choose a printer, so they
            ' need a default printer. Type 1 skips this check. Numbers other than 0 to 2 build the
            ' document but neither print nor preview it.
            Case 0, 2 '' m_nPrintOnly, m_nPrintPreView 
                If (m_pd.PrinterSettings.PrinterName = String.Empty) Then
                    MessageBox.Show("通常使うプリンタが設定されていません。", m_sProcessName, _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' The document is released before the early exit because the cleanup at the
                    ' end is not reached.
                    m_pd.Dispose()
                    m_pd = Nothing
                    Exit Sub
                End If
        End Select

        '用紙の向きを横に設定（縦にする場合はFalseに設定）
        m_pd.DefaultPageSettings.Landscape = True
        ' Mono is detected by its runtime type being present. For example, an A4 size of 827 x
        ' 1169 hundredths of an inch becomes 1169 x 827.
        If Type.GetType("Mono.Runtime") IsNot Nothing Then
            With m_pd.DefaultPageSettings
                ' Mono turns neither the preview's page images nor, through CUPS, the printed pages
                ' after the first for Landscape: there the paper itself is turned.
                .PaperSize = New PaperSize(.PaperSize.PaperName, .PaperSize.Height, .PaperSize.Width)
                .Landscape = False
                ' Mono's PostScript print graphics turns pixels into points by the printer's dpi, but
                ' not text positions nor pen widths; at 72 dpi a pixel is a point, so all of the page
                ' agrees.
                .PrinterResolution = New PrinterResolution With {.Kind = PrinterResolutionKind.Custom, .X = 72, .Y = 72}
            End With
        End If
        'BeginPrintイベントハンドラでイベントハンドラを追加
        AddHandler m_pd.BeginPrint, AddressOf Pd_BeginPrintTestData

        ' A new drawing object is made for each call because BeginPrint binds the PrintPage
        ' handlers to this instance.
        m_cPrTestData = New clsPrintTestData()
        With m_cPrTestData
            .cDataInfo = m_cDataInfo
            .cGraphTYCond = m_cGraphTYCond
        End With
        Select Case (nPrintType)
            Case 0 ''m_nPrintOnly
                m_pd.Print()
            Case 1 ''m_nPrintDialogAndPrint
                'PrintDialogクラスの作成
                Dim pdlg As New PrintDialog()
                'PrintDocumentを指定する
                pdlg.Document = m_pd
                'ダイアログを表示する
                If (pdlg.ShowDialog() = DialogResult.OK) Then
                    '印刷
                    m_pd.Print()
                End If
                pdlg.Dispose()
            Case 2 '' 2=m_nPrintPreView
                ' The owner form is hidden while the preview takes its place, and
                ' Closed_PPreviewDlg shows it again.
                m_fOwner.Visible = False
                Dim ppvwdlg As New PrintPreviewDialog()
                ppvwdlg.Icon = m_fOwner.Icon
                ppvwdlg.Text = m_fOwner.Text
                ppvwdlg.StartPosition = FormStartPosition.Manual
                ' Bounds are copied only in Normal state, since a maximized or minimized form's
                ' location and size are not its restored ones.
                If m_fOwner.WindowState = FormWindowState.Normal Then
                    ppvwdlg.Bounds = New Rectangle(m_fOwner.Location, m_fOwner.Size)
                End If
                ppvwdlg.WindowState = m_fOwner.WindowState
                ppvwdlg.ShowInTaskbar = True
                ppvwdlg.Document = m_pd  'プレビューするドキュメントを指定
                AddHandler ppvwdlg.FormClosed, AddressOf Closed_PPreviewDlg
                ' ShowDialog blocks, and FormClosed runs before Dispose, so the owner is restored
                ' before the dialog is released.
                ppvwdlg.ShowDialog()
                ppvwdlg.Dispose()
                ppvwdlg = Nothing
        End Select

        ' Print and ShowDialog return after the job ends, so EndPrint has already run before the
        ' drawing object is cleared here.
        RemoveHandler m_pd.BeginPrint, AddressOf Pd_BeginPrintTestData
        m_pd.Dispose()
        m_pd = Nothing
        m_cPrTestData = Nothing
    End Sub

    ''' <summary>印刷プレビューが閉じられた</summary>
    Private Sub Closed_PPreviewDlg(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Dim ppvwdlg As PrintPreviewDialog = CType(sender, PrintPreviewDialog)
        ' The handler is removed so the dialog being disposed keeps no reference back to this
        ' object.
        RemoveHandler ppvwdlg.FormClosed, AddressOf Closed_PPreviewDlg

        With m_fOwner
            If ppvwdlg.WindowState = FormWindowState.Normal Then
                .Bounds = New Rectangle(ppvwdlg.Location, ppvwdlg.Size)
            End If
            .WindowState = ppvwdlg.WindowState
            .Visible = True
        End With
    End Sub
    ''' <summary>印刷開始時に一度だけ追加</summary>
    Private Sub Pd_BeginPrintTestData(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        Dim pd As PrintDocument = CType(sender, PrintDocument) '印刷ドキュメント
        '印刷中/プレビュー中にハンドラを追加
        ' Mono reports every job as PrintToFile, so the document's controller tells preview from print.
        Select Case If(pd.PrintController.IsPreview, PrintAction.PrintToPreview, PrintAction.PrintToPrinter)
            Case PrintAction.PrintToPrinter
                RaiseEvent evtSetStringStatusLabel(Me, "印刷中")
                AddHandler pd.PrintPage, AddressOf m_cPrTestData.pd_PrinterTestData
            Case PrintAction.PrintToPreview
                RaiseEvent evtSetStringStatusLabel(Me, "印刷プレビュー中")
                AddHandler pd.PrintPage, AddressOf m_cPrTestData.pd_PreviewTestData
            Case PrintAction.PrintToFile
        End Select

        '印刷終了時に一度だけ追加
        AddHandler pd.EndPrint, AddressOf Pd_EndPrintTestData
    End Sub
    ''' <summary>印刷終了時に一度だけ追加</summary>
    Private Sub Pd_EndPrintTestData(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintEventArgs)
        Dim pd As PrintDocument = CType(sender, PrintDocument) 'PrintDocumentオブジェクト
        '印刷中/プレビュー中のハンドラを削除
        Select Case If(pd.PrintController.IsPreview, PrintAction.PrintToPreview, PrintAction.PrintToPrinter)
            Case PrintAction.PrintToPrinter
                RemoveHandler pd.PrintPage, AddressOf m_cPrTestData.pd_PrinterTestData
            Case PrintAction.PrintToPreview
                RemoveHandler pd.PrintPage, AddressOf m_cPrTestData.pd_PreviewTestData
            Case PrintAction.PrintToFile
        End Select
        RemoveHandler pd.EndPrint, AddressOf Pd_EndPrintTestData

        ' An empty string clears the status label that BeginPrint set.
        RaiseEvent evtSetStringStatusLabel(Me, String.Empty)
    End Sub


#End Region
End Class
