' Holds the settings for one set of grid lines as plain get/set properties, filled through one of
' four constructors: a key, colour, pen width, dash style, custom dash pattern and division count.
Imports System.Drawing
Imports MyData

Public Class clsGrid
  Implements IDisposable

  ''' <summary>
  ''' Dispose only sets this flag and suppresses finalization. The fields hold no handles or GDI
  ''' objects to release.
  ''' </summary>
  Protected m_blnDisposed As Boolean = False

  Private m_sKey As String

  Private m_tColor As Color

  Private m_nWidth As Integer
  Private m_nDashStyle As Drawing2D.DashStyle
  Private m_nDiv As Integer
  ''' <summary>
  ''' Custom dash pattern. It is the caller's array itself, not a copy, so later changes to that
  ''' array show through sngDashStyle.
  ''' </summary>
  Private m_sngDashStyle() As Single

  Public Sub Dispose() Implements System.IDisposable.Dispose

    If m_blnDisposed = False Then
      m_blnDisposed = True
      GC.SuppressFinalize(Me)
    End If

  End Sub

  ''' <summary>
  ''' Key only. Colour stays Color.Empty, width and nDiv stay 0, dash style stays Solid (the enum's
  ''' zero value) and the dash pattern stays Nothing until set.
  ''' </summary>
  Public Sub New(ByVal sKey As String)

    m_sKey = sKey

  End Sub
  Public Sub New(ByVal sKey As String, ByVal tColor As Color, ByVal nWidth As Integer, ByVal nDashStyle As Drawing2D.DashStyle)

    m_sKey = sKey
    m_tColor = tColor
    m_nWidth = nWidth
    m_nDashStyle = nDashStyle

  End Sub

  ''' <summary>
  ''' Same as the previous constructor plus the division count. The dash pattern stays Nothing.
  ''' </summary>
  Public Sub New(ByVal sKey As String, ByVal tColor As Color, ByVal nWidth As Integer, ByVal nDashStyle As Drawing2D.DashStyle, ByVal nDiv As Integer)

    m_sKey = sKey
    m_tColor = tColor
    m_nWidth = nWidth
    m_nDashStyle = nDashStyle
    m_nDiv = nDiv

  End Sub

  Public Sub New(ByVal sKey As String, ByVal tColor As Color, ByVal nWidth As Integer, ByVal nDashStyle As Drawing2D.DashStyle, ByVal sngDashStyle() As Single, ByVal nDiv As Integer)

    m_sKey = sKey
    m_tColor = tColor
    m_nWidth = nWidth
    m_nDashStyle = nDashStyle
    m_nDiv = nDiv
    m_sngDashStyle = sngDashStyle

  End Sub


  Public Property sKey As String
    Get
      Return m_sKey
    End Get
    Set(value As String)
      m_sKey = value
    End Set
  End Property

  Public Property tColor As Color
    Get
      Return m_tColor
    End Get
    Set(value As Color)
      m_tColor = value
    End Set
  End Property


  Public Property nWidth As Integer
    Get
      Return m_nWidth
    End Get
    Set(value As Integer)
      m_nWidth = value
    End Set
  End Property


  Public Property nDashStyle As Drawing2D.DashStyle
    Get
      Return m_nDashStyle
    End Get
    Set(value As Drawing2D.DashStyle)
      m_nDashStyle = value
    End Set
  End Property

  Public Property nDiv As Integer
    Get
      Return m_nDiv
    End Get
    Set(value As Integer)
      m_nDiv = value
    End Set
  End Property

  Public Property sngDashStyle As Single()
    Get
      Return m_sngDashStyle
    End Get
    Set(value As Single())
      m_sngDashStyle = value
    End Set
  End Property

End Class
