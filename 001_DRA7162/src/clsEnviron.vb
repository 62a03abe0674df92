' Holds application-wide display settings and persists them as XML: connect-on-start and
' balance-strain flags, two dialog rectangles and two panel widths. clsEnviron owns the values.
' Its LoadXml and SaveXml each build a fresh clsEnviron_XmlDocument, which reads sXmlFileName from
' the owner and moves each value to or from one child element of the EnvironmentFile root. Both
' calls return 0 on success and -1 on failure, so sXmlFileName must be set first. CopyProperties
' and EqualProperties work on the same three fields, so an instance always compares equal to the
' one it just copied from.
Imports PrineVio

Public Class clsEnviron
  Implements IDisposable
  '****************************************************************************************************
  Protected m_blnDisposed As Boolean = False

  Public Sub Dispose() Implements IDisposable.Dispose
    ' The flag makes a second Dispose do nothing. Afterwards cRect_Main and cRect_Data return
    ' Nothing, so a later load or save that touches them ends in its Catch and returns -1.
    If (m_blnDisposed = False) Then
      m_cRect_Main = Nothing

      m_cRect_Data = Nothing

      m_blnDisposed = True

      GC.SuppressFinalize(Me)
    End If

  End Sub
  '*******************************************************************************************************


  Private m_sXmlFileName As String

  Private m_blnConnectOnStart As Boolean = False

  Private m_blnBalanceStrainOption As Boolean = False

  Private m_cRect_Main As clsFormSize = New clsFormSize

  Private m_cRect_Data As clsFormSize = New clsFormSize

  Private m_nPanelWidth_Main As Integer = 354

  ''' <summary>
  ''' The Base widths start equal to the current widths, but nothing in this file saves, loads,
  ''' copies or compares them.
  ''' </summary>
  Private m_nPanelWidthBase_Main As Integer = 354

  Private m_nPanelWidth_Data As Integer = 165

  Private m_nPanelWidthBase_Data As Integer = 165

  Friend Property sXmlFileName() As String
    Get
      Return m_sXmlFileName
    End Get
    Set(ByVal value As String)
      m_sXmlFileName = value
    End Set
  End Property

  Friend Property blnConnectOnStart() As Boolean
    Get
      Return m_blnConnectOnStart
    End Get
    Set(ByVal value As Boolean)
      m_blnConnectOnStart = value
    End Set
  End Property


  Friend Property blnBalanceStrainOption() As Boolean
    Get
      Return m_blnBalanceStrainOption
    End Get
    Set(ByVal value As Boolean)
      m_blnBalanceStrainOption = value
    End Set
  End Property


  Friend Property cRect_Main() As clsFormSize
    Get
      Return m_cRect_Main
    End Get
    Set(ByVal value As clsFormSize)
      m_cRect_Main = value
    End Set
  End Property

  Friend Property cRect_Data() As clsFormSize
    Get
      Return m_cRect_Data
    End Get
    Set(ByVal value As clsFormSize)
      m_cRect_Data = value
    End Set
  End Property

  Friend Property nPanelWidth_Main() As Integer
    Get
      Return m_nPanelWidth_Main
    End Get
    Set(ByVal value As Integer)
      m_nPanelWidth_Main = value
    End Set
  End Property

  Friend Property nPanelWidthBase_Main() As Integer
    Get
      Return m_nPanelWidthBase_Main
    End Get
    Set(ByVal value As Integer)
      m_nPanelWidthBase_Main = value
    End Set
  End Property

  Friend Property nPanelWidth_Data() As Integer
    Get
      Return m_nPanelWidth_Data
    End Get
    Set(ByVal value As Integer)
      m_nPanelWidth_Data = value
    End Set
  End Property


  Friend Property nPanelWidthBase_Data() As Integer
    Get
      Return m_nPanelWidthBase_Data
    End Get
    Set(ByVal value As Integer)
      m_nPanelWidthBase_Data = value
    End Set
  End Property

  ''' <summary>
  ''' Copies only ConnectOnStart and the two current panel widths. The balance option, both
  ''' rectangles, the base widths and the file name of Me keep their own values.
  ''' </summary>
  Friend Sub CopyProperties(ByVal c As clsEnviron)
    With c
      Me.m_blnConnectOnStart = .blnConnectOnStart
      Me.m_nPanelWidth_Main = .nPanelWidth_Main
      Me.m_nPanelWidth_Data = .nPanelWidth_Data
    End With
  End Sub

#Region "equality xml in formation"
  ''' <summary>
  ''' Checks the same three fields that CopyProperties copies and returns False at the first
  ''' difference, so differences in the other settings never make two instances unequal.
  ''' </summary>
  Friend Function EqualProperties(ByVal c As clsEnviron) As Boolean

    With c
      If (Me.m_blnConnectOnStart <> .blnConnectOnStart) Then
        Return False
      End If
      If (Me.m_nPanelWidth_Main <> .nPanelWidth_Main) Then
        Return False
      End If
      If (Me.m_nPanelWidth_Data <> .nPanelWidth_Data) Then
        Return False
      End If
    End With

    Return True
  End Function
#End Region


  Friend Overloads Function LoadXml() As Integer
    ' Each call makes a new helper that holds a reference to Me and writes loaded values straight
    ' into these properties.
    Dim c As clsEnviron_XmlDocument = New clsEnviron_XmlDocument(Me)
    Return c.LoadXml()

  End Function

  Friend Function SaveXml() As Integer
    Dim c As clsEnviron_XmlDocument = New clsEnviron_XmlDocument(Me)
    Return c.SaveXml()
  End Function
End Class

''' <summary>
''' A document helper bound to one clsEnviron. It uses the same root name, id and namespace as
''' clsEnvironPersonal_XmlDocument; only the element names differ.
''' </summary>
Public Class clsEnviron_XmlDocument
  Inherits CTMLXmlDoc

  'メンバー変数---------------------------------------------------------------
  Private m_cEnviron As clsEnviron
  '---------------------------------------------------------------------------

  Public Sub New(ByVal c As clsEnviron)
    m_cEnviron = c

    m_XmlDocument = New System.Xml.XmlDocument
    m_sRootText = "EnvironmentFile"
    m_sId = "00100"
    m_xmlns = "http://www.maker.example/xmlns/soft/EnvironCondFile.html"

  End Sub

  Friend Overloads Function LoadXml() As Integer
    Dim nFunc As Integer = 0

    ' The path is taken from the owner at call time, so a file name set after construction still
    ' applies.
    SetDocumentPath(m_cEnviron.sXmlFileName)

    ' If the document can't be read, the owner is left untouched and the result is -1.
    If (LoadXmlDocument() = False) Then

      m_XmlDocument = Nothing
      Return -1
    End If

    Try
      '***************************************************
      Dim sBuf As String

      With m_cEnviron
        ' Each element is optional: missing or empty text keeps the current value, so the defaults
        ' survive. A parse error, such as ConnectOnStart holding "yes", jumps to the Catch; the
        ' earlier elements are already applied and the later ones are skipped.
        sBuf = GetElementInnerText(m_sRootText, "ConnectOnStart")
        If (Not String.IsNullOrEmpty(sBuf)) Then
          .blnConnectOnStart = Boolean.Parse(sBuf)
        End If

        sBuf = GetElementInnerText(m_sRootText, "BalanceStrainOption")
        If (Not String.IsNullOrEmpty(sBuf)) Then
          .blnBalanceStrainOption = Boolean.Parse(sBuf)
        End If

        sBuf = GetElementInnerText(m_sRootText, "MainDialogSize")
        If (Not String.IsNullOrEmpty(sBuf)) Then
          ' SetPropertyFromString reports bad text through its Boolean result, which isn't checked
          ' here. A malformed size therefore does not make this method return -1, although it may
          ' leave the rectangle partly updated.
          .cRect_Main.SetPropertyFromString(sBuf)
        End If

        sBuf = GetElementInnerText(m_sRootText, "DataDialogSize")
        If (Not String.IsNullOrEmpty(sBuf)) Then
          .cRect_Data.SetPropertyFromString(sBuf)
        End If

        sBuf = GetElementInnerText(m_sRootText, "PanelWidth_Main")
        If (Not String.IsNullOrEmpty(sBuf)) Then
          .nPanelWidth_Main = Integer.Parse(sBuf)
        End If

        sBuf = GetElementInnerText(m_sRootText, "PanelWidth_Data")
        If (Not String.IsNullOrEmpty(sBuf)) Then
          .nPanelWidth_Data = Integer.Parse(sBuf)
        End If

      End With
    Catch
      nFunc = -1
    End Try
    ' Released on both the success and the failure path.
    m_XmlDocument = Nothing
    Return nFunc
  End Function

  Friend Overloads Function SaveXml() As Integer
    Dim nFunc As Integer = 0

    SetDocumentPath(m_cEnviron.sXmlFileName)

    Try
      ' Every save registers all six elements from the current values, under the same names
      ' LoadXml reads.
      CreateXmlDocument()

      With m_cEnviron
        AddRegisterElement("ConnectOnStart", .blnConnectOnStart.ToString)
        AddRegisterElement("BalanceStrainOption", .blnBalanceStrainOption.ToString)

        ' Sizes are written as the six comma-separated integers from GetStringFromProperty, the
        ' form SetPropertyFromString reads back.
        AddRegisterElement("MainDialogSize", .cRect_Main.GetStringFromProperty())
        AddRegisterElement("DataDialogSize", .cRect_Data.GetStringFromProperty())

        AddRegisterElement("PanelWidth_Main", .nPanelWidth_Main.ToString())
        AddRegisterElement("PanelWidth_Data", .nPanelWidth_Data.ToString())
      End With

      SaveXmlDocument()
    Catch
      ' Any exception while building or writing the document gives -1. Saving never changes the
      ' owner's values.
      nFunc = -1

    End Try

    m_XmlDocument = Nothing
    Return nFunc
  End Function
End Class
