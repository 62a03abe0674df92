''' <summary>
''' clsRowCond holds the layout and caption settings of one grid row, with defaults set when it is
''' created. clsRowCondCollection stores these objects in a SortedList under zero-padded string
''' keys, so that key order matches numeric row order. It gives access by list position, writes that
''' position back into nIndex, marks every row's top as unset, and looks up a row by a vertical
''' coordinate. SearchColumnRight relies on nIndex and nTop having been filled by SetRow and by the
''' caller.
''' </summary>
Public Class clsRowCond
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False

    ' construct an object that contains row infomation
    Protected m_nIndex As Integer
    ''' <summary>
    ''' Set to -1 by ResetRowTop. SearchColumnRight matches a coordinate within one unit of this
    ''' value.
    ''' </summary>
    Protected m_nTop As Integer = 0
    Protected m_nGroupRows As Integer = 1
    Protected m_blnText As Boolean = True
    Protected m_sText As String = "Text1"
    Protected m_s2ndText As String = "Text2"
    Protected m_eHeaderAlignment As StringAlignment
    Protected m_eDataAlignment As StringAlignment

    Protected m_blnCheckBox As Boolean
    Protected m_tCheckBoxPoint As Point

    'Dispose
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' Repeats the field defaults and sets both alignments to Center; without this, the enum
    ''' default would be Near. m_blnText keeps its initializer value of True.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_nGroupRows = 1
        m_sText = "Text1"
        m_s2ndText = "Text2"
        m_eHeaderAlignment = StringAlignment.Center
        m_eDataAlignment = StringAlignment.Center

        m_blnCheckBox = False
        m_tCheckBoxPoint = New Point(0, 0)

    End Sub

    Public Property nIndex() As Integer
        Get
            Return m_nIndex
        End Get
        Set(ByVal Value As Integer)
            m_nIndex = Value
        End Set
    End Property
    Public Property nTop() As Integer
        Get
            Return m_nTop
        End Get
        Set(ByVal Value As Integer)
            m_nTop = Value
        End Set
    End Property
    Public Property nGroupRows() As Integer
        Get
            Return m_nGroupRows
        End Get
        Set(ByVal Value As Integer)
            m_nGroupRows = Value
        End Set
    End Property

    Public Property blnText() As Boolean
        Get
            Return m_blnText
        End Get
        Set(ByVal Value As Boolean)
            m_blnText = Value
        End Set
    End Property

    Public Property sText() As String
        Get
            Return m_sText
        End Get
        Set(ByVal Value As String)
            m_sText = Value
        End Set
    End Property

    Public Property s2ndText() As String
        Get
            Return m_s2ndText
        End Get
        Set(ByVal Value As String)
            m_s2ndText = Value
        End Set
    End Property

    Public Property eHeaderAlignment() As StringAlignment
        Get
            Return m_eHeaderAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            m_eHeaderAlignment = Value
        End Set
    End Property

    Public Property eDataAlignment() As StringAlignment
        Get
            Return m_eDataAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            m_eDataAlignment = Value
        End Set
    End Property

    Public Property blnCheckBox() As Boolean
        Get
            Return m_blnCheckBox
        End Get
        Set(ByVal value As Boolean)
            m_blnCheckBox = value
        End Set
    End Property

    Public Property tCheckBoxPoint() As Point
        Get
            Return m_tCheckBoxPoint
        End Get
        Set(ByVal value As Point)
            m_tCheckBoxPoint = value
        End Set
    End Property

End Class

Public Class clsRowCondCollection
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False

    ''' <summary>
    ''' Keys are strings that the list keeps sorted. Item, Remove and SetRow work by position in
    ''' that order, not by key.
    ''' </summary>
    Private m_sList As New SortedList

    'Dispose
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            m_sList = Nothing
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Public Sub Clear()

        m_sList.Clear()

    End Sub

    Public Function Count() As Integer

        Return m_sList.Count

    End Function

    Public Function GetValueList() As IList

        Return m_sList.GetValueList

    End Function

    Public Sub Add(ByVal nKey As Integer, ByVal cCond As clsRowCond)
        ' Adding a key that is already present makes SortedList throw ArgumentException.
        m_sList.Add(GetKey(nKey), cCond)
    End Sub

    Public Sub Add(ByVal sKey As String, ByVal cCond As clsRowCond)
        m_sList.Add(sKey, cCond)
    End Sub

    '----------------------------------------------------------------------------------------------------------------------------
    '   Function name   :   GetKey
    '   Description     :   Changes numeric key to string key
    '                       
    '   Argument        :   nKey        =   Integr keys(0 to n)
    '   Return Value    :   sKey        =   String key of the list
    '----------------------------------------------------------------------------------------------------------------------------
    Friend Function GetKey(ByVal nKey As Integer) As String

        ' For example, 7 becomes "00007" and sorts before "00012", whereas unpadded "7" would sort
        ' after "12". Values above 99999 get six digits and then sort out of numeric order:
        ' "100000" comes before "99999".
        Return nKey.ToString("00000")

    End Function


    Public Sub Remove(ByVal Index As Integer)
        ' An index out of range is ignored. After a removal, later rows move down one position,
        ' but their stored nIndex values stay as they were.
        If Index <= m_sList.Count - 1 AndAlso Index >= 0 Then m_sList.RemoveAt(Index)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As clsRowCond
        Get

            ' Unlike Remove, GetByIndex throws ArgumentOutOfRangeException for an index out of
            ' range.
            Return CType(m_sList.GetByIndex(Index), clsRowCond)

        End Get
    End Property

    Public Sub SetRow(ByVal Index As Integer)
        ' Stores the row's list position so that SearchColumnRight can return it.
        Item(Index).nIndex = Index
    End Sub

    Public Sub SetRow(ByVal Index As Integer, ByVal nGroupRows As Integer, ByVal blnText As Boolean, ByVal sText As String, ByVal s2ndText As String, ByVal eHeaderAlignment As StringAlignment, ByVal eDataAlignment As StringAlignment)

        With CType(Me.Item(Index), clsRowCond)
            .nIndex = Index
            .nGroupRows = nGroupRows
            .blnText = blnText
            .sText = sText
            .s2ndText = s2ndText
            .eHeaderAlignment = eHeaderAlignment
            .eDataAlignment = eDataAlignment
        End With
    End Sub

    ''' <summary>
    ''' -1 marks a row as not yet placed. A search for r = 0 still matches such a row through the r
    ''' - 1 test.
    ''' </summary>
    Friend Sub ResetRowTop()
        For Each cCond As clsRowCond In m_sList.GetValueList
            cCond.nTop = -1
        Next

    End Sub

    ''' <summary>
    ''' Returns the nIndex of the first row in key order whose nTop is r - 1, r or r + 1, or -1 if
    ''' there is none. For example, r = 40 matches nTop 39, 40 or 41.
    ''' </summary>
    Friend Function SearchColumnRight(ByVal r As Integer) As Integer
        For Each cCond As clsRowCond In m_sList.GetValueList
            With cCond
                If .nTop = r Or .nTop = r + 1 Or .nTop = r - 1 Then Return .nIndex
            End With

        Next
        Return -1
    End Function


End Class
