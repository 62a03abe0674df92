''' <summary>
''' クリップボード
''' </summary>
''' <remarks></remarks>
Public Class clsImageCutBuf
    Implements IDisposable

    Protected m_blnDisposed As Boolean = False
    Private m_blnPasteOk As Boolean = False
    ''' <summary>
    ''' The default size lets the constructor create a buffer. A zero width or height makes New
    ''' Bitmap throw ArgumentException.
    ''' </summary>
    Private m_tRect As New Rectangle(0, 0, 10, 10)
    Private m_cBufImage As Bitmap
    Private m_cSourceImage As Bitmap


    'Dispose
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            m_tRect = Nothing
            If Not (m_cBufImage Is Nothing) Then m_cBufImage.Dispose()
            m_cBufImage = Nothing
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Friend Sub New()
        Call SetImageSize()
    End Sub

    Friend Property blnPasteOk() As Boolean
        Get
            Return m_blnPasteOk
        End Get
        Set(ByVal value As Boolean)
            m_blnPasteOk = value
        End Set
    End Property

    Friend Property tRect() As Rectangle
        Get
            Return m_tRect
        End Get
        Set(ByVal value As Rectangle)
            m_tRect = value
            ' Recreating the buffer at the new size discards any cut pixels.
            Call SetImageSize()
        End Set
    End Property

    Friend Property cBufImage() As Bitmap
        Get
            Return m_cBufImage
        End Get
        Set(ByVal value As Bitmap)
            m_cBufImage = value
        End Set
    End Property

    Friend Property cSourceImage() As Bitmap
        Get
            Return m_cSourceImage
        End Get
        Set(ByVal value As Bitmap)
            m_cSourceImage = value
            ' A new source image cancels any pending paste.
            m_blnPasteOk = False
        End Set
    End Property

    Private Sub SetImageSize()

        If Not (m_cBufImage Is Nothing) Then
            m_cBufImage.Dispose()
            m_cBufImage = Nothing
        End If
        m_cBufImage = New Bitmap(m_tRect.Size.Width, m_tRect.Size.Height)

    End Sub

    Friend Sub Cut()
        Dim tDestRect As New Rectangle(New Point(0, 0), m_tRect.Size)

        Dim gr As Graphics = Graphics.FromImage(m_cBufImage)

        ' The buffer has the same size as m_tRect, so the region is copied 1:1 to the buffer's
        ' origin.
        gr.DrawImage(m_cSourceImage, tDestRect, m_tRect, GraphicsUnit.Pixel)

        gr.Dispose()
        m_blnPasteOk = True

    End Sub

    ''' <summary>
    ''' Copy image to the cbufimage from tempimage.
    ''' </summary>
    ''' <param name="TempImage">source image</param>
    ''' <remarks></remarks>
    Friend Sub Cut(ByVal TempImage As System.Drawing.Image)
        Dim tDestRect As New Rectangle(New Point(0, 0), m_tRect.Size)

        Dim gr As Graphics = Graphics.FromImage(m_cBufImage)

        gr.DrawImage(TempImage, tDestRect, m_tRect, GraphicsUnit.Pixel)

        gr.Dispose()
    End Sub

    ' Paste
    Friend Sub Paste()

        ' Each Cut() can be pasted once, back at the rectangle's original location.
        If m_blnPasteOk Then

            Dim gr As Graphics = Graphics.FromImage(m_cSourceImage)
            gr.DrawImage(m_cBufImage, m_tRect.Location)
            gr.Dispose()
            m_blnPasteOk = False

        End If

    End Sub

    ''' <summary>
    ''' Draw image of the cbufimage on the cSource image at the left top point (Left,Top)
    ''' </summary>
    ''' <param name="Left">left side of the point (Left,Top) on the cSource image</param>
    ''' <param name="Top">top side of the point (Left,Top) on the cSource image</param>
    ''' <remarks></remarks>

    Friend Sub Paste(ByVal Left As Integer, ByVal Top As Integer)

        ' This draws whatever the buffer holds, whatever the value of blnPasteOk.
        Dim gr As Graphics = Graphics.FromImage(m_cSourceImage)
        gr.DrawImage(m_cBufImage, Left, Top)
        gr.Dispose()

    End Sub

    Friend Sub Paste(ByRef gr As Graphics)

        If m_blnPasteOk Then

            gr.DrawImage(m_cBufImage, m_tRect.Location)
            ' This disposes the caller's Graphics, so the caller must not use gr afterwards.
            gr.Dispose()
            m_blnPasteOk = False

        End If

    End Sub

    ''' <summary>
    ''' Draws the CbuffImage on the gr instance at the left top point(Left,top) whichever whenever blnPasteOk is false or True.Later, Graphics instance of gr is disposes without considering the condition of blnPasteOk.
    ''' </summary>
    ''' <param name="gr">Graphics class instance.</param>
    ''' <param name="Left">left side point at the graphics instance of the gr.</param>
    ''' <param name="Top">top side point at the graphics instance of the gr.</param>
    ''' <remarks></remarks>
    Friend Sub Paste(ByRef gr As Graphics, ByVal Left As Integer, ByVal Top As Integer)

        gr.DrawImage(m_cBufImage, Left, Top)
        gr.Dispose()

    End Sub


End Class
