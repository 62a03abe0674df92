''' <summary>
''' Stores a column of Date values and converts them to and from strings and Date arguments for the
''' item interface of its base class. Empty positions hold a hole marker, which defaults to
''' Date.MinValue because that is what Nothing means for a Date. GetValueString shows holes as an
''' empty string, and the string form of GetValue shows Date.MinValue the same way. Every write
''' through SetValue clears the base class's max/min flag.
''' </summary>
Public Class clsItemDate
    Inherits clsItem

    ''' <summary>
    ''' Hole marker. Nothing for a Date is Date.MinValue, so by default a hole and the minimum date
    ''' compare equal.
    ''' </summary>
    Protected m_dateHoleData As Date = Nothing

    Protected m_Dat() As Date

    Public Sub New()
        MyBase.New()
        m_nItemType = EnumItemType.iTypeDate
    End Sub

    ''' <summary>
    ''' The caller's array becomes the storage itself, since arrays are reference types, so later
    ''' edits through either side are seen by both. The count follows the array's length.
    ''' </summary>
    Protected Friend Overrides Sub SetDataArray(ByRef datePara() As Date)
        m_Dat = datePara
        m_nNumOfData = m_Dat.Length
    End Sub

    Protected Friend Overrides Sub GetDataArray(ByRef datePara() As Date)
        datePara = m_Dat
    End Sub

    Protected Friend Overrides Function AddDataArray(ByRef datePara() As Date) As Integer
        Try

            Return (0)
        Catch ex As Exception
            Return (-1)
        End Try
    End Function

    Protected Friend Overrides Function DivDataArray(datePara As Date) As Integer
        Return (-1)
    End Function

    Protected Friend Overrides Function TimesDataArray(datePara As Date) As Integer
        Return (-1)
    End Function

    ''' <summary>
    ''' Text that Date.Parse rejects is stored as Date.MaxValue instead of raising an exception,
    ''' which keeps it distinct from the default hole marker.
    ''' </summary>
    Protected Friend Overrides Sub SetValue(nIndex As Integer, sPara As String)
        Try
            m_Dat(nIndex) = Date.Parse(sPara)
        Catch
            m_Dat(nIndex) = Date.MaxValue
        End Try
        m_blnMaxMin = False
    End Sub

    Protected Friend Overrides Sub SetValue(nIndex As Integer, datePara As Date)
        Try
            m_Dat(nIndex) = datePara
        Catch
            m_Dat(nIndex) = Date.MaxValue
        End Try
        m_blnMaxMin = False
    End Sub

    Protected Friend Overridable Sub GetValue(nIndex As Integer, ByRef sPara As String)
        Try
            If m_Dat(nIndex) = Date.MinValue Then
                sPara = String.Empty
            Else
                sPara = m_Dat(nIndex).ToString(m_sFormat)
            End If
        Catch
            sPara = String.Empty
        End Try
    End Sub

    Protected Friend Overridable Sub GetValue(nIndex As Integer, ByRef datePara As Date)
        Try
            datePara = m_Dat(nIndex)
        Catch
            datePara = Date.MaxValue
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string both for a hole and for an index at or past the end. Only the upper
    ''' bound is compared, so nIndex must not be negative.
    ''' </summary>
    Protected Friend Overrides Function GetValueString(nIndex As Integer) As String
        Dim str As String = String.Empty

        If nIndex < m_Dat.Length Then
            If m_Dat(nIndex) = m_dateHoleData Then
                str = String.Empty
            Else
                Call GetValue(nIndex, str)
            End If
        Else
            str = String.Empty
        End If

        Return (str)
    End Function

    Protected Friend Overrides Function GetValueStringWithFormat(nIndex As Integer) As String
        Return (GetValueString(nIndex))
    End Function

    ''' <summary>
    ''' With preserve set and an existing array, storage only grows, in blocks of 1000. For example,
    ''' n = 2500 gives an upper bound of 2999 (3000 slots), and the added slots get the hole marker.
    ''' The count is set first, even when the array is already longer and the method leaves early.
    ''' </summary>
    Protected Friend Overrides Sub SetInit(n As Integer, blnPreserve As Boolean)
        Dim ii As Integer

        m_nNumOfData = n

        If blnPreserve = True AndAlso (Not m_Dat Is Nothing) Then
            If m_Dat.Length > n Then Exit Sub
            Dim nLast As Integer = ((n \ 1000) + 1) * 1000 - 1
            Dim nFirstAdd As Integer = m_Dat.Length
            ReDim Preserve m_Dat(nLast)
            For ii = nFirstAdd To nLast
                m_Dat(ii) = m_dateHoleData
            Next
        Else
            ReDim m_Dat(n - 1)
            For ii = 0 To n - 1
                m_Dat(ii) = m_dateHoleData
            Next
        End If
    End Sub

    Public Property dateHoleData As Date
        Get
            Return m_dateHoleData
        End Get
        Set(value As Date)
            m_dateHoleData = value
        End Set
    End Property
End Class
