' Copies a rectangle of a source bitmap into a buffer bitmap this class owns and draws it back
' later. Rect sizes the buffer, Cut fills it and sets blnPasteOk, and Paste with no arguments
' draws it once at the rectangle's place and clears the flag. Assigning a new SourceImage also
' clears the flag, so a buffer cut from an earlier image is not pasted onto it.
Option Explicit On
Option Strict On
Imports System.Drawing
Imports MyData

Public Class clsImageCutBuf
    Implements IDisposable

    'IDisposable
    Protected m_blnDisposed As Boolean = False

    Private m_blnPasteOk As Boolean = False
    Private m_tRect As Rectangle = Nothing
    Private m_cBufImage As Bitmap
    Private m_cSourceImage As Bitmap

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_tRect = Nothing
            ' Only the buffer is disposed; the source bitmap stays with whoever assigned it.
            If m_cBufImage IsNot Nothing Then m_cBufImage.Dispose()
            m_cBufImage = Nothing

            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub

    Friend Sub New()
        m_tRect = New Rectangle(0, 0, 10, 10)

        SetImageSize()
    End Sub

    Friend Property blnPasteOk() As Boolean
        Get
            Return m_blnPasteOk
        End Get
        Set(ByVal value As Boolean)
            m_blnPasteOk = value
        End Set
    End Property

    Friend Property Rect() As Rectangle
        Get
            Return m_tRect
        End Get
        Set(ByVal value As Rectangle)
            m_tRect = value
            ' Changing the rectangle disposes and recreates the buffer at the new size, discarding
            ' any cut, so set Rect before Cut. A zero width or height makes the Bitmap constructor
            ' throw.
            SetImageSize()
        End Set
    End Property

    Friend Property BufImage() As Bitmap
        Get
            Return m_cBufImage
        End Get
        Set(ByVal value As Bitmap)
            m_cBufImage = value
        End Set
    End Property

    Friend Property SourceImage() As Bitmap
        Get
            Return m_cSourceImage
        End Get
        Set(ByVal value As Bitmap)
            m_cSourceImage = value
            m_blnPasteOk = False
        End Set
    End Property

    Private Sub SetImageSize()

        If m_cBufImage Is Nothing = False Then
            m_cBufImage.Dispose()
            m_cBufImage = Nothing
        End If
        m_cBufImage = New Bitmap(m_tRect.Size.Width, m_tRect.Size.Height)

    End Sub

    Friend Sub Cut()
        Dim tDestRect As New Rectangle(New Point(0, 0), m_tRect.Size)
        With Graphics.FromImage(m_cBufImage)
            .DrawImage(m_cSourceImage, tDestRect, m_tRect, GraphicsUnit.Pixel)
            .Dispose()
        End With
        m_blnPasteOk = True
    End Sub
    ''' <summary>
    ''' Fills the buffer from another image using the same rectangle, but leaves blnPasteOk
    ''' unchanged.
    ''' </summary>
    Friend Sub Cut(ByVal TempImage As Image)
        Dim tDestRect As New Rectangle(New Point(0, 0), m_tRect.Size)
        With Graphics.FromImage(m_cBufImage)
            .DrawImage(TempImage, tDestRect, m_tRect, GraphicsUnit.Pixel)
            .Dispose()
        End With

    End Sub
    Friend Sub Paste()
        If m_blnPasteOk = True Then
            With Graphics.FromImage(m_cSourceImage)
                .DrawImage(m_cBufImage, New Point(m_tRect.Location.X, m_tRect.Location.Y))
                .Dispose()
            End With
            m_blnPasteOk = False

        End If
    End Sub
    ''' <summary>
    ''' Draws the buffer at the given point whatever blnPasteOk holds, and leaves the flag as it is.
    ''' </summary>
    Friend Sub Paste(ByVal Left As Integer, ByVal Top As Integer)
        With Graphics.FromImage(m_cSourceImage)
            .DrawImage(m_cBufImage, Left, Top)
            .Dispose()

        End With
    End Sub


End Class
