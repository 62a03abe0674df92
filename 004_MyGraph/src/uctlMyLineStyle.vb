''' <summary>
''' A user control that draws a sample of a line style. SetLine copies line, mark, end-mark and
''' Moni-mark colors, styles and sizes into a private clsLine. The Paint handler then draws a
''' horizontal line across the middle with one mark at its center. Nothing is drawn before SetLine
''' has run, or in design mode.
''' </summary>
Public Class uctlMyLineStyle
    '라인모양 - Line Style
    '===================
    Private m_cLine As New clsLine
    ''' <summary>
    ''' Stays False until SetLine has filled m_cLine, and Paint draws nothing while it is False.
    ''' </summary>
    Private m_blnSetForm As Boolean = False

    Sub New()
        ' 이 호출은 디자이너에 필요합니다.
        InitializeComponent()
    End Sub
    Public Sub SetLine(LineColor As Color, LineStyle As eLineStyles, nLineWidth As Integer,
                       LineMarkColor As Color, LineMarkStyle As eMarkStyles, LineMarkSize As Integer,
                       LineEndMarkColor As Color, LineEndMarkStyle As eMarkStyles, LineEndMarkSize As Integer,
                       MoniMarkColor As Color, MoniMarkStyle As eMarkStyles, MoniMarkSize As Integer
                       )
        With m_cLine
            .tLineColor = LineColor
            .eLineStyle = LineStyle
            .nLineWidth = nLineWidth

            .tLineMarkColor = LineMarkColor
            .eLineMarkStyle = LineMarkStyle
            .nLineMarkSize = LineMarkSize

            .tLineEndMarkColor = LineEndMarkColor
            .eLineEndMarkStyle = LineEndMarkStyle
            .nLineEndMarkSize = LineEndMarkSize

            .tMoniMarkColor = MoniMarkColor
            .eMoniMarkStyle = MoniMarkStyle
            .nMoniMarkSize = MoniMarkSize
        End With
        ' The new settings appear only on the control's next repaint, since nothing here requests
        ' one.
        m_blnSetForm = True

    End Sub

    Private Sub uctlMyLineStyle_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        If (m_blnSetForm = True AndAlso DesignMode = False) Then
            ' The line is drawn at half the height, using integer division, from x=2 to Width-3.
            ' For a 100x21 client area it runs from (2,10) to (97,10).
            m_cLine.DrawLine(e.Graphics, 2, ClientRectangle.Height \ 2, ClientRectangle.Width - 3, ClientRectangle.Height \ 2)
            ' The mark goes at the center of the line, which is (50,10) for that 100x21 area.
            m_cLine.DrawMark(e.Graphics, ClientRectangle.Width \ 2, ClientRectangle.Height \ 2)
        End If

    End Sub

End Class
