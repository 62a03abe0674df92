''' <summary>
''' Extends the grid with a row header whose rows are described by m_cHeaderRowConds, a collection
''' that callers fill with SetInitRowCond or replace through cHeaderRowConds. The overridden
''' SetImage_Header paints the header picture box identified by nIndex into m_imgHeader(nIndex): a
''' first column of row groups and a second column of single rows, both starting at the row given by
''' the scroll bar. Each cell is drawn by SetImage_HeaderSub, which reads the same row collection
''' and the top row stored for that nIndex, so that value must be set before it is called. The
''' second pass also records each row's bottom pixel in nTop.
''' </summary>
Public Class uctlMyGridWithRowOption
    Inherits uctlMyGrid

    Protected m_cHeaderRowConds As New clsRowCondCollection       'なんじゃこれ！2015/4/7


    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    ''' <summary>
    ''' The setter replaces the collection outright; the next paint uses the new one.
    ''' </summary>
    Public Property cHeaderRowConds() As clsRowCondCollection
        Get
            Return m_cHeaderRowConds
        End Get
        Set(ByVal value As clsRowCondCollection)
            m_cHeaderRowConds = value
        End Set
    End Property

    ''' <summary>
    ''' Clears the given collection and adds n new clsRowCond entries keyed 0 to n - 1; with n of 0
    ''' or less the collection is left empty.
    ''' </summary>
    Public Sub SetInitRowCond(ByVal AnyRowConds As clsRowCondCollection, ByVal n As Integer)
        Dim RowC As clsRowCond

        AnyRowConds.Clear()
        For i As Integer = 0 To n - 1
            RowC = New clsRowCond
            AnyRowConds.Add(i, RowC)
            RowC = Nothing
        Next
    End Sub

    Protected Overrides Sub SetImage_Header(ByRef pict As PictureBox, ByRef scrlV As VScrollBar, ByVal nIndex As Integer)
        Dim i As Integer
        Dim rectI As New Rectangle(0, 0, 0, 0)
        Dim tSize As Size
        Dim gr As Graphics

        If Me.DesignMode Then

        Else
            '==============================================
            '表示開始Topの初期化
            '==============================================
            m_cHeaderRowConds.ResetRowTop()
            '==============================================

            tSize = pict.ClientSize
            ' A zero-sized client area cannot back a bitmap, so painting stops after the row tops
            ' are reset.
            If tSize.Width = 0 OrElse tSize.Height = 0 Then
                Exit Sub
            End If

            If m_imgHeader(nIndex).Width <> tSize.Width OrElse m_imgHeader(nIndex).Height <> tSize.Height Then
                '大きさを設定しなおす
                m_imgHeader(nIndex).Dispose()
                m_imgHeader(nIndex) = Nothing
                m_imgHeader(nIndex) = New Bitmap(tSize.Width, tSize.Height)
            End If

            gr = Graphics.FromImage(m_imgHeader(nIndex))
            gr.Clear(SystemColors.AppWorkspace)

            ''表示開始行を設定（高速用２）
            m_nVisibleTopRowNum(nIndex) = scrlV.Value

            'まず最上段（１段目）の罫線の作成
            With rectI
                .X = 0
                .Y = 0
                .Width = m_cHeaderColumnConds.Item(0).nWidth
            End With

            ' Drawing starts at the scroll bar value, stored just above so that SetImage_HeaderSub
            ' can recognise the first visible row.
            i = m_nVisibleTopRowNum(nIndex)
            Do While True
                If rectI.Y > pict.ClientSize.Height OrElse i >= m_cHeaderRowConds.Count Then
                    Exit Do
                End If

                With rectI
                    .Height = 0
                    ' A group spans nGroupRows rows of m_nRowHeight each: with 2 rows of height 20
                    ' the cell is 40 high, and the next group starts two rows on.
                    For j As Integer = 0 To m_cHeaderRowConds.Item(i).nGroupRows - 1
                        .Height = .Height + m_nRowHeight
                    Next
                End With

                SetImage_HeaderSub(gr, i, 0, rectI, nIndex)

                With rectI
                    .Y = .Y + .Height
                End With

                i = i + m_cHeaderRowConds.Item(i).nGroupRows
            Loop

            '各行の右側罫線の作成
            With rectI
                ' The second column starts where the first column's width ends.
                .X = m_cHeaderColumnConds(0).nWidth
                .Y = 0
                .Width = m_cHeaderColumnConds.Item(1).nWidth
            End With

            i = m_nVisibleTopRowNum(nIndex)
            Do While True
                If rectI.Y > pict.ClientSize.Height Then
                    i = Math.Min(i, m_cHeaderRowConds.Count - 1)
                    Exit Do
                End If

                If i >= m_cHeaderRowConds.Count Then
                    i = m_cHeaderRowConds.Count - 1
                    Exit Do
                End If

                With rectI
                    .Height = m_nRowHeight
                End With

                SetImage_HeaderSub(gr, i, 1, rectI, nIndex)

                With rectI
                    .Y = .Y + .Height
                    ' nTop receives the last pixel row of the cell: a row drawn at Y 40 with
                    ' height 20 gives 59.
                    m_cHeaderRowConds.Item(i).nTop = .Y - 1
                End With

                i = i + 1      '次の行
            Loop
            gr.Dispose()

            Exit Sub
        End If

    End Sub


    '2014/11/14 nIndex追加
    Protected Sub SetImage_HeaderSub(ByVal gr As Graphics, ByVal nRow As Integer, ByVal nCol As Integer, ByRef rectI As Rectangle, ByVal nIndex As Integer)
        ' Fills the cell with the data-fixed back colour and draws a raised frame from white left
        ' and top lines and grey right and bottom lines.
        Dim penW As New Pen(SystemColors.Window, 1)
        Dim penG As New Pen(SystemColors.ControlDark, 1)
        Dim rectF As RectangleF
        Dim sFormat As New StringFormat
        Dim sText As String = String.Empty

        Dim rcI As clsRowCond = m_cHeaderRowConds.Item(nRow)

        With gr
            '背景
            Using brBack As New SolidBrush(m_tDataFixedBackColor)
                .FillRectangle(brBack, rectI)
            End Using

            Dim x1 As Integer = rectI.X
            Dim x2 As Integer = rectI.X + rectI.Width - 1
            Dim y1 As Integer = rectI.Y
            Dim y2 As Integer = rectI.Y + rectI.Height - 1

            '最上段の場合は、縦の上も描いてやらねばならない
            If nRow = m_nVisibleTopRowNum(nIndex) Then
                ' For the first visible row an extra white line is drawn at x 0 along the cell's
                ' height.
                .DrawLine(penW, 0, y2, 0, y1) '左側垂直線（白空白分）
            End If

            '----------------------------------
            'まず左の縦線みたいな白い線を描く
            .DrawLine(penW, x1, y2, x1, y1)

            'その横の線（白）を描く（１列目のとき）
            '2014/05/11 nCol=1追加
            If nCol = 1 Then
                ' In column 1 the white top line, and in column 0 the grey bottom line, are drawn
                ' only when the row spans more than one row or blnText is False; otherwise that
                ' edge is left undrawn.
                If rcI.nGroupRows > 1 Or Not rcI.blnText Then
                    .DrawLine(penW, x1, y1, x2, y1)
                End If
            Else
                .DrawLine(penW, x1, y1, x2, y1)
            End If

            '----------------------------------

            '----------------------------------
            '右の縦線みたいなグレーの線を描く
            .DrawLine(penG, x2, y1, x2, y2)

            'その横の線（グレー）を描く
            '2014/05/11 nCol=0追加
            If nCol = 0 Then
                If rcI.nGroupRows > 1 Or Not rcI.blnText Then
                    .DrawLine(penG, x2, y2, x1, y2)
                End If
            Else
                .DrawLine(penG, x2, y2, x1, y2)
            End If
            '----------------------------------
        End With

        'ヘッダーの文字列
        rectF = New RectangleF(rectI.X - 1, rectI.Y, rectI.Width - 2, rectI.Height)

        ' Text is centred horizontally in a rectangle shifted 1 pixel left and 2 pixels narrower
        ' than the cell; the vertical alignment comes from the row's eHeaderAlignment.
        sFormat.Alignment = StringAlignment.Center      '中央ぞろえ
        sFormat.LineAlignment = rcI.eHeaderAlignment

        ' Column 0 shows sText and column 1 shows s2ndText; any other nCol draws an empty string.
        Select Case nCol
            Case 0
                sText = rcI.sText     '実際の文字列
            Case 1
                sText = rcI.s2ndText     '実際の文字列
        End Select

        Using brFore As New SolidBrush(m_tDataFixedForeColor)
            gr.DrawString(sText, Font, brFore, rectF, sFormat)
        End Using

        'ワークエリアのクリア
        rectF = Nothing
        ' The format and pens are created on every call, so they are disposed here.
        sFormat.Dispose()

        'リソースの解放
        penW.Dispose()
        penG.Dispose()
    End Sub


End Class
