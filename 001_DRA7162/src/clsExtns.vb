''' <summary>
''' Holds the file-name extensions the program works with: two temporary kinds, header, data, XML,
''' ASCII, CSV and two single-letter kinds. Each one keeps its leading dot and can be replaced
''' through its Friend property. Values are neither checked nor changed, so a value assigned without
''' a dot is returned exactly as given. clsFileInfo keeps its own header default, also .hed, and
''' takes it through its constructor or its sExtnHeader property rather than from this class.
''' </summary>
Public Class clsExtns
    Implements IDisposable

    ''' <summary>
    ''' Set by Dispose, which has nothing else to release.
    ''' </summary>
    Protected m_blnDisposed As Boolean = False
    ''' <summary>
    ''' The defaults include the leading dot, in the same form as the value Path.GetExtension
    ''' returns.
    ''' </summary>
    Private m_sTempInt16 As String = ".bin"
    Private m_sTempSingle As String = ".sng"
    Private m_sHed As String = ".hed"
    Private m_sDat As String = ".dat"
    Private m_sXml As String = ".xml"
    Private m_sAsc As String = ".asc"
    Private m_sCsv As String = ".csv"
    Private m_sFdt As String = ".U"
    Private m_sMarkFdt As String = ".M"

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub

    Friend Property sTempInt16() As String
        Get
            Return m_sTempInt16
        End Get
        Set(Value As String)
            m_sTempInt16 = Value
        End Set
    End Property
    Friend Property sTempSingle() As String
        Get
            Return m_sTempSingle
        End Get
        Set(Value As String)
            m_sTempSingle = Value
        End Set
    End Property
    Friend Property sHed() As String
        Get
            Return m_sHed
        End Get
        Set(Value As String)
            m_sHed = Value
        End Set
    End Property
    Friend Property sDat() As String
        Get
            Return m_sDat
        End Get
        Set(Value As String)
            m_sDat = Value
        End Set
    End Property
    Friend Property sXml() As String
        Get
            Return m_sXml
        End Get
        Set(Value As String)
            m_sXml = Value
        End Set
    End Property
    Friend Property sAsc() As String
        Get
            Return m_sAsc
        End Get
        Set(Value As String)
            m_sAsc = Value
        End Set
    End Property
    Friend Property sCsv() As String
        Get
            Return m_sCsv
        End Get
        Set(Value As String)
            m_sCsv = Value
        End Set
    End Property
    Friend Property sFdt() As String
        Get
            Return m_sFdt
        End Get
        Set(Value As String)
            m_sFdt = Value
        End Set
    End Property
    Friend Property sMarkFdt() As String
        Get
            Return m_sMarkFdt
        End Get
        Set(Value As String)
            m_sMarkFdt = Value
        End Set
    End Property
End Class
