''' <summary>
''' Groups one keyed record with three collections: data items, conditions and explanatory texts.
''' The constructor creates all three collections empty. Dispose releases them by setting the fields
''' to Nothing. The properties expose the fields directly, so a caller can swap a collection out.
''' </summary>
Public Class clsDataInfo
    Implements IDisposable

#Region "Dispose 方法"

    Protected m_blnDisposed As Boolean = False

    ''' <summary>
    ''' Only drops the references. It does not call Dispose on the collections, so any cleanup they
    ''' need is left to their other owners.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        If m_blnDisposed = True Then
            Exit Sub
        Else
            'CleanUp
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            m_cDatas = Nothing
            m_cDraConds = Nothing
            m_cExpTexts = Nothing
            'End CleanUp
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If

    End Sub

#End Region

#Region "建構 init 解構 term"

    ''' <summary>
    ''' Every collection starts empty, so the properties never return Nothing until a setter assigns
    ''' Nothing or Dispose runs.
    ''' </summary>
    Public Sub New()

        m_cDatas = New MyData.clsItemCollection
        m_cDraConds = New MyDraLibrary.clsDraCondCollection
        m_cExpTexts = New clsExplanatoryTextCollection

    End Sub

#End Region

#Region "公開屬性 Public Property"

    ''' <summary>
    ''' The constructor does not set this key, so it stays Nothing until assigned.
    ''' </summary>
    Friend Property sKey() As String
        Get
            Return m_sKey
        End Get
        Set(ByVal value As String)
            m_sKey = value
        End Set
    End Property

    Friend Property cDatas() As MyData.clsItemCollection
        Get
            Return m_cDatas
        End Get
        Set(ByVal value As MyData.clsItemCollection)
            m_cDatas = value
        End Set
    End Property

    Friend Property cDraConds() As MyDraLibrary.clsDraCondCollection
        Get
            Return m_cDraConds
        End Get
        Set(ByVal value As MyDraLibrary.clsDraCondCollection)
            m_cDraConds = value
        End Set
    End Property

    Friend Property cExpTexts() As clsExplanatoryTextCollection
        Get
            Return m_cExpTexts
        End Get
        Set(ByVal value As clsExplanatoryTextCollection)
            m_cExpTexts = value
        End Set
    End Property

#End Region

#Region "變數宣告 Declaration"

    Private m_sKey As String
    Private m_cDatas As MyData.clsItemCollection
    Private m_cDraConds As MyDraLibrary.clsDraCondCollection
    Private m_cExpTexts As clsExplanatoryTextCollection

#End Region

End Class
