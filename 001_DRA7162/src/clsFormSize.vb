''' <summary>
''' Records a window's bounds, its window state and an integer flag, and moves them between a Form
''' and a comma-separated string. SetProperties_FromForm captures a form, and GetStringFromProperty
''' writes six integers for storage. SetPropertyFromString reads those integers back, and
''' SetForm_FromProperties applies them to a form. Bounds are only taken from or given to a form in
''' the Normal state, so the restored size survives while the window is maximized.
''' </summary>
Public Class clsFormSize

  Private m_tRect As Rectangle
  Private m_nWindowState As Integer
  Private m_nFlagActiveMdiChild As Integer

  Public Sub New()
#Region "default setting if interval error"
    ' The defaults are a 640x480 rectangle at the origin, maximized, so GetStringFromProperty
    ' gives "0,0,640,480,2,0", since Maximized is 2.
    m_tRect = New Rectangle()
    m_tRect.X = 0
    m_tRect.Y = 0
    m_tRect.Width = 640
    m_tRect.Height = 480
    m_nWindowState = FormWindowState.Maximized

    m_nFlagActiveMdiChild = 0
#End Region
  End Sub

  Public Sub New(ByVal nWidth As Integer, ByVal nHeight As Integer)
    ' The position stays at 0,0; only the size and the Normal state are set.
    m_tRect = New Rectangle()
    Dim nScreenX As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
    Dim nScreenY As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height

    m_tRect.Width = nWidth
    m_tRect.Height = nHeight

    m_nWindowState = FormWindowState.Normal

    m_nFlagActiveMdiChild = 0  'default:boolean false
  End Sub


  Public Sub New(ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal blnCenterScreen As Boolean)
    m_tRect = New Rectangle()
    Dim nScreenX As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
    Dim nScreenY As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height

    ' Integer division centres the window: on a 1920x1080 screen, a 640x480 window gets X 640 and
    ' Y 300. A window larger than the screen gets negative coordinates.
    m_tRect.X = (nScreenX - nWidth) \ 2
    m_tRect.Y = (nScreenY - nHeight) \ 2
    m_tRect.Width = nWidth
    m_tRect.Height = nHeight

    m_nWindowState = FormWindowState.Normal

    m_nFlagActiveMdiChild = 0  'default:boolean false
  End Sub

  <System.Xml.Serialization.XmlElement("Rect")>
  Public Property tRect() As Rectangle
    Get
      Return m_tRect
    End Get
    Set(ByVal value As Rectangle)
      m_tRect = value
    End Set
  End Property

  <System.Xml.Serialization.XmlElement("WS")>
  Public Property nWindowState() As Integer
    Get
      Return m_nWindowState
    End Get
    Set(ByVal value As Integer)
      m_nWindowState = value
    End Set
  End Property

  <System.Xml.Serialization.XmlElement("FlagActiveMdiChild")>
  Public Property nFlagActiveMdiChild() As Integer
    Get
      Return m_nFlagActiveMdiChild
    End Get
    Set(ByVal value As Integer)
      m_nFlagActiveMdiChild = value
    End Set
  End Property

  Friend Sub SetForm_FromProperties(ByVal f As Form)
    ' In any other state only WindowState is set, so the form keeps its own restore bounds.
    If (m_nWindowState = FormWindowState.Normal) Then
      f.Bounds = New Rectangle(m_tRect.Location, m_tRect.Size)
    End If

    ' The integer converts implicitly to FormWindowState; nFlagActiveMdiChild is never applied to
    ' the form.
    f.WindowState = m_nWindowState

  End Sub

  Friend Sub SetProperties_FromForm(ByVal f As Form)
    ' Only a Normal window's location and size are stored, so maximizing or minimizing keeps the
    ' last restored rectangle.
    If (CInt(f.WindowState) = FormWindowState.Normal) Then
      m_tRect = New Rectangle(f.Location, f.Size)
    End If

    m_nWindowState = f.WindowState

  End Sub

#Region "equality xml in formation"
  Friend Function GetStringFromProperty() As String
    Dim sBuf As String = String.Empty

    Try
      sBuf = sBuf & m_tRect.X.ToString() & ","
      sBuf = sBuf & m_tRect.Y.ToString() & ","
      sBuf = sBuf & m_tRect.Width.ToString() & ","
      sBuf = sBuf & m_tRect.Height.ToString() & ","
      sBuf = sBuf & m_nWindowState.ToString() & ","
      sBuf = sBuf & m_nFlagActiveMdiChild.ToString()
      Return sBuf
    Catch
      Return String.Empty
    End Try

  End Function

  ''' <summary>
  ''' Expects at least six comma-separated integers in the order GetStringFromProperty writes; any
  ''' extra values are ignored. Fields are set one at a time, so "10,20,abc" sets X to 10 and Y to
  ''' 20, then fails on Width and returns False with the remaining fields unchanged.
  ''' </summary>
  Friend Function SetPropertyFromString(ByVal s As String) As Boolean
    Try
      Dim cValues() As String
      cValues = s.Split(","c)
      m_tRect.X = Integer.Parse(cValues(0))
      m_tRect.Y = Integer.Parse(cValues(1))
      m_tRect.Width = Integer.Parse(cValues(2))
      m_tRect.Height = Integer.Parse(cValues(3))
      m_nWindowState = Integer.Parse(cValues(4))
      m_nFlagActiveMdiChild = Integer.Parse(cValues(5))
      Return True
    Catch
      Return False
    End Try
  End Function
#End Region

End Class
