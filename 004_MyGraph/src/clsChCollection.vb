''' <summary>
''' Which data keys one line plots: nXCh against nYCh.
''' </summary>
Public Class clsCh

    Private m_nIndex As Integer
    Private m_nXCh As Integer
    Private m_nYCh As Integer
    Private m_sName As String = String.Empty
    Private m_sUnit As String = String.Empty

    Public Property nIndex() As Integer
        Get
            Return m_nIndex
        End Get
        Set(ByVal Value As Integer)
            m_nIndex = Value
        End Set
    End Property

    Public Property nXCh() As Integer
        Get
            Return m_nXCh
        End Get
        Set(ByVal Value As Integer)
            m_nXCh = Value
        End Set
    End Property

    Public Property nYCh() As Integer
        Get
            Return m_nYCh
        End Get
        Set(ByVal Value As Integer)
            m_nYCh = Value
        End Set
    End Property

    Public Property sName() As String
        Get
            Return m_sName
        End Get
        Set(ByVal Value As String)
            m_sName = Value
        End Set
    End Property

    Public Property sUnit() As String
        Get
            Return m_sUnit
        End Get
        Set(ByVal Value As String)
            m_sUnit = Value
        End Set
    End Property

End Class

''' <summary>
''' Channels of the lines in a SortedList; integer keys are padded like clsLineCollection's.
''' </summary>
Public Class clsChCollection

    Private m_sList As New SortedList

    Public Sub Clear()
        m_sList.Clear()
    End Sub

    Public Sub Add(ByVal nKey As Integer, ByVal aCh As clsCh)
        m_sList.Add(nKey.ToString("00000"), aCh)
    End Sub

    ''' <summary>
    ''' Index is a position in key order, like clsLineCollection.Item.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As clsCh
        Get
            Return DirectCast(m_sList.GetByIndex(Index), clsCh)
        End Get
    End Property

    ''' <summary>
    ''' Line nIndex plots data key nYCh against data key nXCh.
    ''' </summary>
    Public Sub SetCh(ByVal nIndex As Integer, ByVal nXCh As Integer, ByVal nYCh As Integer)
        With Me(nIndex)
            .nIndex = nIndex
            .nXCh = nXCh
            .nYCh = nYCh
        End With
    End Sub

End Class
