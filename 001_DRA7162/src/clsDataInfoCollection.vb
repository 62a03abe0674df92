''' <summary>
''' Keeps clsDataInfo records in a SortedList keyed by string. Callers can reach them by key or by
''' position. Because the list stays sorted by key, a position reflects key order, not the order
''' items were added, and it shifts after any Add or remove. Lookups and removals that miss return
''' Nothing or do nothing instead of raising an error, and Add reports a duplicate key through its
''' return value.
''' </summary>
Public Class clsDataInfoCollection
    Implements IDisposable

#Region "Dispose 方法"

    Protected m_blnDisposed As Boolean

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = True Then
            Exit Sub
        Else
            'CleanUp
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            m_sList = Nothing
            'End CleanUp
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If

    End Sub

#End Region

#Region "建構 init 解構 term"

    Public Sub New()

        m_sList = New SortedList

    End Sub

#End Region

#Region "維護 Maintain"

    Friend Sub Clear()

        m_sList.Clear()

    End Sub

    Friend Function Count() As Integer

        Return m_sList.Count

    End Function

    ''' <summary>
    ''' Values come back in ascending key order.
    ''' </summary>
    Friend Function GetValueList() As IList

        Return m_sList.GetValueList

    End Function

#End Region

#Region "索引 Indexer"

    Friend Default ReadOnly Property ItemByKey(ByVal sKey As String) As clsDataInfo

        Get

            ' A missing key already returns Nothing from SortedList, so the catch covers errors
            ' such as a Nothing key, which then also yields Nothing.
            Try
                Return CType(m_sList.Item(sKey), clsDataInfo)

            Catch ex As Exception
                Return Nothing

            End Try

        End Get

    End Property

    Friend ReadOnly Property Item(ByVal nIndex As Integer) As clsDataInfo

        Get

            ' Positions outside 0 to Count - 1 give Nothing; for example, with 3 entries, both -1
            ' and 3 return Nothing.
            If nIndex > m_sList.Count - 1 OrElse nIndex < 0 Then
                Return Nothing

            Else
                Return CType(m_sList.GetByIndex(nIndex), clsDataInfo)

            End If

        End Get

    End Property

#End Region

#Region "增刪 Add Remove"

    ''' <summary>
    ''' Returns 0 when the record is stored and -1 when the key already holds a value, in which case
    ''' the existing record is kept unchanged.
    ''' </summary>
    Friend Function Add(ByVal sKey As String, ByVal c As clsDataInfo) As Integer

        Dim nIdx As Integer = 0

        If CType(m_sList.Item(sKey), clsDataInfo) Is Nothing Then
            m_sList.Add(sKey, c)
        Else
            nIdx = -1
        End If

        Return nIdx

    End Function

    Friend Sub Remove(ByVal Index As Integer)

        If Index > m_sList.Count - 1 OrElse Index < 0 Then
            '不做任何動作

        Else
            m_sList.RemoveAt(Index)

        End If

    End Sub

    Public Sub RemoveBykey(ByVal sKey As String)

        Dim nIndex As Integer

        ' IndexOfKey returns -1 for a missing key, so the check below turns an unknown key into no
        ' action.
        nIndex = m_sList.IndexOfKey(sKey)
        If nIndex > m_sList.Count - 1 OrElse nIndex < 0 Then
            '不做任何動作

        Else
            m_sList.RemoveAt(nIndex)

        End If

    End Sub

#End Region

#Region "變數宣告 Declaration"

    Private m_sList As SortedList

#End Region

End Class
