' Holds per-user file settings and persists the name and paths as XML: a data file name, a
' now-or-next selector, and four folder paths for reading, writing and the two conversion outputs.
' clsEnvironPersonal owns the values. LoadXml and SaveXml each build a
' clsEnvironPersonal_XmlDocument that uses sXmlFileName as its path and maps each setting to one
' child element of the EnvironmentFile root. SetInit should run before LoadXml so that elements
' missing from the file fall back to a known starting folder. Both XML calls return 0 on success
' and -1 on failure.
Imports System.Xml

Imports PrineVio

Public Class clsEnvironPersonal
  Implements IDisposable
  '****************************************************************************************************
  Protected m_blnDisposed As Boolean = False

  Private m_sXmlFileName As String

  Private m_sFileName As String
  ''' <summary>
  ''' SetInit sets this to 1, but nothing in this file saves, loads, copies or compares it.
  ''' </summary>
  Private m_nDataFileNowOrNext As Integer
  Private m_sPath_ForRead As String

  Private m_sPath_ForWrite As String

  Private m_sPath_FileConvDat As String

  Private m_sPath_FileConvCsv As String

  Public Sub New()
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    If (m_blnDisposed = False) Then
      m_blnDisposed = True

      GC.SuppressFinalize(Me)
    End If

  End Sub

  '****************************************************************
  'Porperty
  '****************************************************************
#Region "Property"
  ''' <summary>
  ''' Clears the file name and points all four paths at the same folder. After SetInit(s), each path
  ''' property returns s until it is changed or loaded.
  ''' </summary>
  Friend Sub SetInit(ByVal s As String)
    m_sFileName = String.Empty
    m_nDataFileNowOrNext = 1
    m_sPath_ForRead = s
    m_sPath_ForWrite = s
    m_sPath_FileConvDat = s
    m_sPath_FileConvCsv = s
  End Sub

  Friend Property sXmlFileName() As String
    Get
      Return m_sXmlFileName
    End Get
    Set(ByVal value As String)
      m_sXmlFileName = value
    End Set
  End Property

  Friend Property nDataFileNowOrNext() As Integer
    Get
      Return m_nDataFileNowOrNext
    End Get
    Set(ByVal value As Integer)
      m_nDataFileNowOrNext = value
    End Set
  End Property

  Friend Property sFileName() As String
    Get
      Return m_sFileName
    End Get
    Set(ByVal value As String)
      m_sFileName = value
    End Set
  End Property

  Friend Property sPath_ForRead() As String
    Get
      Return m_sPath_ForRead
    End Get
    Set(ByVal value As String)
      m_sPath_ForRead = value
    End Set
  End Property

  Friend Property sPath_ForWrite() As String
    Get
      Return m_sPath_ForWrite
    End Get
    Set(ByVal value As String)
      m_sPath_ForWrite = value
    End Set
  End Property

  Friend Property sPath_FileConvDat() As String
    Get
      Return m_sPath_FileConvDat
    End Get
    Set(ByVal value As String)
      m_sPath_FileConvDat = value
    End Set
  End Property

  Friend Property sPath_FileConvCsv() As String
    Get
      Return m_sPath_FileConvCsv
    End Get
    Set(ByVal value As String)
      m_sPath_FileConvCsv = value
    End Set
  End Property
#End Region
  '****************************************************************
  'properties
  Friend Sub CopyProperties(ByVal c As clsEnvironPersonal)
    ' Copies the name and the four paths; sXmlFileName and nDataFileNowOrNext keep Me's values.
    With c
      Me.m_sFileName = .sFileName
      Me.m_sPath_ForRead = .sPath_ForRead
      Me.m_sPath_ForWrite = .sPath_ForWrite
      Me.m_sPath_FileConvDat = .sPath_FileConvDat
      Me.m_sPath_FileConvCsv = .sPath_FileConvCsv
    End With
  End Sub

  ''' <summary>
  ''' Compares the same five strings that CopyProperties copies. VB string &lt;&gt; treats Nothing
  ''' and an empty string as equal, so an unset name matches an empty one.
  ''' </summary>
  Friend Function EqualProperties(ByVal c As clsEnvironPersonal) As Boolean

    With c
      If (Me.m_sFileName <> .sFileName) Then
        Return False
      End If
      If (Me.m_sPath_ForRead <> .sPath_ForRead) Then
        Return False
      End If
      If (Me.m_sPath_ForWrite <> .sPath_ForWrite) Then
        Return False
      End If
      If (Me.m_sPath_FileConvDat <> .sPath_FileConvDat) Then
        Return False
      End If
      If (Me.m_sPath_FileConvCsv <> .sPath_FileConvCsv) Then
        Return False
      End If
    End With

    Return True
  End Function

  '****************************************************************
  'xml 
  '****************************************************************
  Friend Overloads Function LoadXml() As Integer
    Dim c As clsEnvironPersonal_XmlDocument = New clsEnvironPersonal_XmlDocument(Me)
    Return c.LoadXml()

  End Function

  Friend Function SaveXml() As Integer
    Dim c As clsEnvironPersonal_XmlDocument = New clsEnvironPersonal_XmlDocument(Me)
    Return c.SaveXml()
  End Function

End Class

''' <summary>
''' Uses the same root name, id and namespace as clsEnviron_XmlDocument; only the element names
''' differ.
''' </summary>
Public Class clsEnvironPersonal_XmlDocument
  Inherits CTMLXmlDoc

  'メンバー変数---------------------------------------------------------------
  Private m_cEnvironP As clsEnvironPersonal

  '---------------------------------------------------------------------------

  Public Sub New(ByVal c As clsEnvironPersonal)
    m_cEnvironP = c

    m_XmlDocument = New System.Xml.XmlDocument
    m_sRootText = "EnvironmentFile"
    m_sId = "00100"
    m_xmlns = "http://www.maker.example/xmlns/soft/EnvironCondFile.html"

  End Sub

  Friend Overloads Function LoadXml() As Integer
    Dim nFunc As Integer = 0
    Dim cConst As New clsConst

    ' The path is read from the owner at call time, not at construction.
    SetDocumentPath(m_cEnvironP.sXmlFileName)

    ' A document that can't be read leaves every property untouched.
    If (LoadXmlDocument() = False) Then
      m_XmlDocument = Nothing
      Return -1
    End If

    Try
      '***************************************************
      Dim sBuf As String

      With m_cEnvironP
        ' A missing or empty element keeps the value already held, typically the folder SetInit
        ' gave. Texts are assigned as-is with no parsing, so the Catch only covers failures inside
        ' the helper calls.
        sBuf = GetElementInnerText(m_sRootText, "FileName")
        If (Not String.IsNullOrEmpty(sBuf)) Then
          .sFileName = sBuf
        End If

        sBuf = GetElementInnerText(m_sRootText, "ReadingPath")
        If (Not String.IsNullOrEmpty(sBuf)) Then
          .sPath_ForRead = sBuf
        End If

        sBuf = GetElementInnerText(m_sRootText, "WritingPath")
        If (Not String.IsNullOrEmpty(sBuf)) Then
          .sPath_ForWrite = sBuf
        End If

        sBuf = GetElementInnerText(m_sRootText, "FileConvDat")
        If (Not String.IsNullOrEmpty(sBuf)) Then
          .sPath_FileConvDat = sBuf
        End If

        sBuf = GetElementInnerText(m_sRootText, "FileConvCsv")
        If (Not String.IsNullOrEmpty(sBuf)) Then
          .sPath_FileConvCsv = sBuf
        End If

      End With
    Catch
      nFunc = -1
    End Try

    ' Released whether the reads succeeded or not.
    m_XmlDocument = Nothing

    Return nFunc
  End Function

  Friend Overloads Function SaveXml() As Integer
    Dim nFunc As Integer = 0
    Dim cConst As New clsConst

    SetDocumentPath(m_cEnvironP.sXmlFileName)

    Try
      ' All five elements are registered on every save, under the names LoadXml reads;
      ' nDataFileNowOrNext is not among them.
      CreateXmlDocument()

      With m_cEnvironP
        AddRegisterElement("FileName", .sFileName)

        AddRegisterElement("ReadingPath", .sPath_ForRead)

        AddRegisterElement("WritingPath", .sPath_ForWrite)

        AddRegisterElement("FileConvDat", .sPath_FileConvDat)
        AddRegisterElement("FileConvCsv", .sPath_FileConvCsv)


      End With
      SaveXmlDocument()
    Catch
      ' Any failure while building or writing gives -1. The owner is never modified here.
      nFunc = -1
    End Try

    m_XmlDocument = Nothing

    Return nFunc
  End Function
End Class
