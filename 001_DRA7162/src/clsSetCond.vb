' Holds one complete set of conditions: a drawing-condition collection, a graph-condition
' collection and an XML file name. Copying and comparison are passed on to each collection in
' turn. Loading and saving are handed to a clsSetCond_XmlDocument built around this instance.
Option Strict On
Imports MyDraLibrary

Public Class clsSetCond
    Implements System.IDisposable

#Region " IDisposable Support "

    Protected m_blnDisposed As Boolean = False

    ''' <summary>
    ''' Only drops the two collection references; the flag makes repeated calls do nothing.
    ''' </summary>
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        If Not m_blnDisposed Then
            m_cDraConds = Nothing
            m_cGraphTYConds = Nothing

            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub

#End Region

    Private m_sXmlFileName As String
    Private m_cDraConds As clsDraCondCollection
    Private m_cGraphTYConds As clsGraphTYCondCollection

    Public Sub New()
        ' The collection is always built with these fixed arguments, so every new instance starts
        ' with the same drawing-condition layout.
        m_cDraConds = New clsDraCondCollection("DRA-162B", 1, 16, 5)
        m_cGraphTYConds = New clsGraphTYCondCollection
    End Sub

    Friend Property sXmlFileName As String
        Get
            Return m_sXmlFileName
        End Get
        Set(value As String)
            m_sXmlFileName = value
        End Set
    End Property
    Friend Property cDraConds As clsDraCondCollection
        Get
            Return m_cDraConds
        End Get
        Set(value As clsDraCondCollection)
            m_cDraConds = value
        End Set
    End Property
    Friend Property cGraphTYConds As clsGraphTYCondCollection
        Get
            Return m_cGraphTYConds
        End Get
        Set(value As clsGraphTYCondCollection)
            m_cGraphTYConds = value
        End Set
    End Property

    ''' <summary>
    ''' Hands c's collections to this instance's own collections' CopyProperties; the collection
    ''' objects held here are kept, not replaced.
    ''' </summary>
    Friend Sub CopyProperties(c As clsSetCond)
        With c
            m_cDraConds.CopyProperties(.cDraConds)
            m_cGraphTYConds.CopyProperties(.cGraphTYConds)
        End With
    End Sub
    ''' <summary>
    ''' Stops at the first collection that differs, so the graph collections are compared only when
    ''' the drawing collections match.
    ''' </summary>
    Friend Function EqualProperties(c As clsSetCond) As Boolean
        With c
            If m_cDraConds.EqualProperties(.cDraConds) = False Then Return False
            If m_cGraphTYConds.EqualProperties(.cGraphTYConds) = False Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    ''' A new XML helper is made on each call, and its integer status is returned unchanged.
    ''' </summary>
    Friend Function LoadXml() As Integer
        Dim w As clsSetCond_XmlDocument
        w = New clsSetCond_XmlDocument(Me)
        Return w.LoadXml()
    End Function
    Friend Function SaveXml() As Integer
        Dim w As clsSetCond_XmlDocument
        w = New clsSetCond_XmlDocument(Me)
        Return w.SaveXml()
    End Function
End Class
