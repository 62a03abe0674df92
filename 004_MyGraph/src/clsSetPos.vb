''' <summary>
''' Converts an anchor point into the top-left drawing position of a box, given the box size and an
''' anchor code nP from 0 to 8. nP \ 3 picks the column (left, centre or right), and nP Mod 3 picks
''' the row (top, middle or bottom). Codes outside 0 to 8 leave the point unchanged. Overloads
''' accept a PointF, a Graphics and Font to measure a string, integer sizes, or an angle in degrees
''' for rotated text.
''' </summary>
Public Class clsSetPos
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False

    Public Sub New()

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub

    Public Sub SetPos(ByVal cSize As SizeF, ByVal s As String, ByVal nP As Integer, ByRef tPoint As PointF)
        ' Visual Basic copies the adjusted values back into X and Y, and tPoint is ByRef, so the
        ' caller's point moves.
        SetPos(cSize, s, nP, tPoint.X, tPoint.Y)
    End Sub


    Public Sub SetPos(ByVal cSize As SizeF, ByVal s As String, ByVal nP As Integer, ByRef sngX As Single, ByRef sngY As Single)
        ' Example: a 40 by 20 box anchored at 100, 50 starts at 80, 40 with nP 4, and at 60, 30
        ' with nP 8.
        Select Case nP
            Case 0, 1, 2
                sngX = sngX
            Case 3, 4, 5
                sngX = sngX - cSize.Width / 2
            Case 6, 7, 8
                sngX = sngX - cSize.Width
        End Select
        Select Case nP
            Case 0, 3, 6
                sngY = sngY
            Case 1, 4, 7
                sngY = sngY - cSize.Height / 2
            Case 2, 5, 8
                sngY = sngY - cSize.Height
        End Select
    End Sub
    Public Sub SetPos(ByVal g As Graphics, ByVal f As Font, ByVal s As String, ByVal nP As Integer, ByRef sngX As Single, ByRef sngY As Single)
        Dim cSize As SizeF = g.MeasureString(s, f)
        ' Measures s with g and f and passes the size on; the string itself plays no part in the
        ' arithmetic.
        SetPos(g.MeasureString(s, f), s, nP, sngX, sngY)
    End Sub


    Public Sub SetPos(ByVal cSize As SizeF, ByVal s As String, ByVal nP As Integer, ByRef sngX As Single, ByRef sngY As Single, ByVal sngRotate As Single)
        ' Offsets use the box's width and height edges rotated by sngRotate degrees. At 0 degrees
        ' each case reduces to the unrotated overload: for example, nP 5 gives X minus half the
        ' width and Y minus the height.
        Dim dblDegree As Double = System.Math.PI * sngRotate / 180.0

        Dim sngCosTheta As Single = System.Math.Cos(dblDegree)
        Dim sngSinTheta As Single = System.Math.Sin(dblDegree)

        Select Case nP
            Case 0
                sngX = sngX
            Case 1
                sngX = sngX + cSize.Height * sngSinTheta / 2
            Case 2
                sngX = sngX + cSize.Height * sngSinTheta
            Case 3
                sngX = sngX - cSize.Width * sngCosTheta / 2
            Case 4
                sngX = sngX - (cSize.Width * sngCosTheta / 2 - cSize.Height * sngSinTheta / 2)
            Case 5
                sngX = sngX - (cSize.Width * sngCosTheta / 2 - cSize.Height * sngSinTheta)
            Case 6
                sngX = sngX - cSize.Width * sngCosTheta
            Case 7
                sngX = sngX - (cSize.Width * sngCosTheta - cSize.Height * sngSinTheta / 2)
            Case 8
                sngX = sngX - (cSize.Width * sngCosTheta - cSize.Height * sngSinTheta)
        End Select
        Select Case nP
            Case 0
                sngY = sngY
            Case 3
                sngY = sngY - cSize.Width * sngSinTheta / 2
            Case 6
                ' At 90 degrees the sine is 1 and the cosine about 0, so nP 6 leaves X nearly
                ' unchanged and lifts Y by the full width.
                sngY = sngY - cSize.Width * sngSinTheta
            Case 1
                sngY = sngY - cSize.Height * sngCosTheta / 2
            Case 4
                sngY = sngY - (cSize.Height * sngCosTheta / 2 + cSize.Width / 2 * sngSinTheta)
            Case 7
                sngY = sngY - (cSize.Height * sngCosTheta / 2 + cSize.Width * sngSinTheta)
            Case 2
                sngY = sngY - cSize.Height * sngCosTheta
            Case 5
                sngY = sngY - (cSize.Height * sngCosTheta + cSize.Width / 2 * sngSinTheta)
            Case 8
                sngY = sngY - (cSize.Height * sngCosTheta + cSize.Width * sngSinTheta)
        End Select
    End Sub
    Public Sub SetPos(ByVal g As Graphics, ByVal f As Font, ByVal s As String, ByVal nP As Integer, ByRef sngX As Single, ByRef sngY As Single, ByVal sngRotate As Single)
        Dim cSize As SizeF = g.MeasureString(s, f)
        SetPos(g.MeasureString(s, f), s, nP, sngX, sngY, sngRotate)
    End Sub

    Public Sub SetPos(ByVal cSize As Size, ByVal nP As Integer, ByRef nX As Integer, ByRef nY As Integer)
        SetPos(cSize.Width, cSize.Height, nP, nX, nY)
    End Sub
    Public Sub SetPos(ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal nP As Integer, ByRef nX As Integer, ByRef nY As Integer)
        Select Case nP
            Case 0, 1, 2
                nX = nX
            Case 3, 4, 5
                ' Integer division rounds half sizes down, so a width of 5 centred at 10 starts at
                ' 8.
                nX = nX - nWidth \ 2
            Case 6, 7, 8
                nX = nX - nWidth
        End Select
        Select Case nP
            Case 0, 3, 6
                nY = nY
            Case 1, 4, 7
                nY = nY - nHeight \ 2
            Case 2, 5, 8
                nY = nY - nHeight
        End Select
    End Sub

End Class
