''' <summary>
''' Extends the grid so that each data column can carry a CheckBox placed on the fixed data header
''' area, pictDataFixed. SetColumnCond_CheckBox(nCount) must run first to size the box array; the
''' per-column overload then records placement in the column condition and creates a hidden box. The
''' overridden SetImage_DataFixed repaints the two header rows, computes each visible column's right
''' edge, and only there moves boxes onto their columns and shows them, hiding the boxes of columns
''' not drawn. Box changes are routed through ckb_CheckedChanged, which recovers the column from Tag
''' and raises evtCheckBoxCheckedChanged.
''' </summary>
Public Class uctlMyGridWithCheckBox
    Inherits MyGrid.uctlMyGrid

    'データ列のチェックボックス用
    Friend m_nIndexPict As Integer                    'ヘッダー用ピクチャーのインデックス
    ''' <summary>
    ''' One slot per data column; a slot stays Nothing until the per-column SetColumnCond_CheckBox
    ''' creates a box for it.
    ''' </summary>
    Friend ckb() As CheckBox

    ''' <summary>
    ''' Handlers receive the column index of the box that changed, taken from the box's Tag.
    ''' </summary>
    Public Delegate Sub evtCheckBoxCheckedChangedEventHandler(ByVal sender As Object, ByVal e As EventArgs, ByVal nCol As Integer)
    Public Event evtCheckBoxCheckedChanged As evtCheckBoxCheckedChangedEventHandler


    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        ReDim ckb(0)
    End Sub

    Default Public ReadOnly Property DataColumnFixedCheckBox(ByVal nCol As Integer) As CheckBox
        Get
            ' Returns Nothing for a column without a box; nCol must lie within the array bounds.
            Return ckb(nCol)
        End Get
    End Property

    ''' <summary>
    ''' Disposes every existing box and reallocates nCount empty slots; with nCount 0 the array
    ''' becomes empty, and any boxes configured earlier are discarded.
    ''' </summary>
    Public Sub SetColumnCond_CheckBox(ByVal nCount As Integer)
        For i As Integer = 0 To ckb.Length - 1
            RemoveCheckBox(i)
        Next
        ReDim ckb(nCount - 1)
    End Sub

    Private Sub RemoveCheckBox(ByVal nCol As Integer)
        If ckb(nCol) Is Nothing Then Return
        RemoveHandler ckb(nCol).CheckedChanged, AddressOf Me.ckb_CheckedChanged
        pictDataFixed.Controls.Remove(ckb(nCol))
        ckb(nCol).Dispose()
        ckb(nCol) = Nothing
    End Sub

    ''' <summary>
    ''' nCol must be a valid index both in m_cDataColumnConds and in ckb, so the array must already
    ''' be sized; any previous box for the column is removed first.
    ''' </summary>
    Public Sub SetColumnCond_CheckBox(ByVal nCol As Integer, ByVal blnPara As Boolean, ByVal nX As Integer, ByVal nY As Integer, ByVal sText As String)

        Dim cc As clsColumnCond = m_cDataColumnConds.Item(nCol)

        With cc
            .blnCheckBox = blnPara
            .tCheckBoxPoint = New Point(nX, nY)
        End With

        RemoveCheckBox(nCol)
        ckb(nCol) = New CheckBox

        pictDataFixed.SuspendLayout()

        With ckb(nCol)
            ' ckb_CheckedChanged reads the column back from Tag.
            .Tag = nCol
            .Text = sText
            .Location = New Point(0, 20)
            .AutoSize = True
            .TabStop = True
            .BringToFront()
            ' Stays hidden until SetImage_DataFixed places it over its column; the location set
            ' above is only temporary.
            .Visible = False

            AddHandler .CheckedChanged, AddressOf Me.ckb_CheckedChanged
            pictDataFixed.Controls.Add(ckb(nCol))
        End With

        pictDataFixed.ResumeLayout(False)
    End Sub

    Private Sub ckb_CheckedChanged(sender As Object, e As EventArgs)
        Dim nCol As Integer = CInt(CType(sender, CheckBox).Tag)
        RaiseEvent evtCheckBoxCheckedChanged(sender, e, nCol)
    End Sub

    Protected Overrides Sub SetImage_DataFixed()

        If Me.DesignMode Then

        Else
            Dim i, nIndex As Integer
            Dim rectI As New Rectangle(0, 0, 0, m_nRowHeight)
            Dim tSize As Size
            Dim gr As Graphics

            '==============================================
            '表示開始Rightの初期化
            '==============================================
            '2016/06/21
            m_cDataColumnConds.ResetColumnRight()
            '==============================================

            tSize = pictDataFixed.ClientSize
            ' A zero-sized client area cannot back a bitmap, so nothing is drawn, although column
            ' right edges have already been reset.
            If tSize.Width <= 0 OrElse tSize.Height <= 0 Then
                Exit Sub
            End If
            If m_imgDataFixed.Width <> tSize.Width OrElse m_imgDataFixed.Height <> tSize.Height Then
                '大きさを設定しなおす
                m_imgDataFixed.Dispose()
                m_imgDataFixed = Nothing
                m_imgDataFixed = New Bitmap(tSize.Width, tSize.Height)
            End If

            gr = Graphics.FromImage(m_imgDataFixed)
            gr.Clear(SystemColors.AppWorkspace)

            '表示開始列を設定
            GetTopColumn(m_nVisibleTopColNum, m_nVisibleTopColLeft)

            With rectI
                .Y = 0
                .X = m_nVisibleTopColLeft
            End With

            '==============================================
            'ユーザー設定：最上段
            '==============================================
            nIndex = m_nVisibleTopColNum
            Do While True
                If rectI.X > pictDataFixed.ClientSize.Width OrElse nIndex >= m_cDataColumnConds.Count Then
                    Exit Do
                End If

                With rectI
                    .Width = 0
                    ' A group cell spans nHeaderGroupCols columns: a group of 3 starting at column
                    ' 2 with widths 50, 60 and 70 is 180 wide, and the next cell starts at column
                    ' 5.
                    For i = 0 To m_cDataColumnConds.Item(nIndex).nHeaderGroupCols - 1
                        .Width = .Width + m_cDataColumnConds.Item(nIndex + i).nWidth
                    Next
                End With

                SetImage_DataFixedSub(gr, nIndex, 0, rectI)

                rectI.X = rectI.X + rectI.Width
                nIndex = nIndex + m_cDataColumnConds.Item(nIndex).nHeaderGroupCols
            Loop
            '==============================================
            '2段目
            '==============================================
            With rectI
                .Y = m_nRowHeight
                .X = m_nVisibleTopColLeft
            End With

            nIndex = m_nVisibleTopColNum
            ' Starts one before the first visible column so that, if no column is drawn, the
            ' hiding pass below hides every box.
            Dim nLastDrawn As Integer = nIndex - 1

            Do While True
                If rectI.X > pictDataFixed.ClientSize.Width Then
                    nIndex = Math.Min(nIndex, m_cDataColumnConds.Count - 1)
                    Exit Do
                End If

                If nIndex >= m_cDataColumnConds.Count Then
                    nIndex = m_cDataColumnConds.Count - 1
                    Exit Do
                End If

                With rectI
                    .Width = m_cDataColumnConds.Item(nIndex).nWidth
                End With

                SetImage_DataFixedSub(gr, nIndex, 1, rectI)
                nLastDrawn = nIndex

                With rectI
                    .X = .X + .Width
                    ' nRight is the inclusive last pixel: a column at X 100 with width 80 gives
                    ' nRight 179, and its box sits at 99 plus tCheckBoxPoint.X, with
                    ' tCheckBoxPoint.Y as its top.
                    m_cDataColumnConds.Item(nIndex).nRight = .X - 1

                    With m_cDataColumnConds.Item(nIndex)
                        If .blnCheckBox Then
                            ckb(nIndex).Location = New Point((.nRight - .nWidth) + .tCheckBoxPoint.X, .tCheckBoxPoint.Y)
                            ckb(nIndex).Visible = True
                        End If
                    End With

                End With

                nIndex += 1      '次の列

            Loop

            ' Boxes of columns that were not drawn are hidden.
            For i = 0 To ckb.Length - 1
                If ckb(i) IsNot Nothing AndAlso (i < m_nVisibleTopColNum OrElse i > nLastDrawn) Then ckb(i).Visible = False
            Next

            '表示列を退避
            m_nVisibleEndColNum = nIndex

            gr.Dispose()

            Exit Sub
        End If


    End Sub

End Class
