' Stores clsSocketCond objects in a SortedList under string keys. Integer keys become two-digit
' text, so callers can reach items by number, by string key or by sorted position. Lookups return
' Nothing rather than throwing, and Add refuses a key that already holds an item. Copying and
' comparison walk keys 1 through Count, so they expect the numbered keys to run from 1 without
' gaps.
Option Strict On
Imports MyIfCtrl

Public Class clsSocketCondCollection
    Implements System.IDisposable

#Region " IDisposable Support "
    Protected m_blnDisposed As Boolean = False

    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        If Not m_blnDisposed Then
            m_sList = Nothing

            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub
#End Region 

    Private m_sList As SortedList
    Public Sub New()
        m_sList = New SortedList
    End Sub
    Friend Sub Clear()
        m_sList.Clear()
    End Sub
    Friend Function Count() As Integer
        Return m_sList.Count
    End Function
    Friend Function GetValueList() As IList
        Return m_sList.GetValueList
    End Function
    ''' <summary>
    ''' Pads to at least two digits, so numeric keys sort in numeric order up to 99. For example, 3
    ''' gives 03 and 12 gives 12, while 100 gives 100, which sorts before 11.
    ''' </summary>
    Friend Function GetKey(ByVal nKey As Integer) As String
        Return nKey.ToString("00")
    End Function

    ''' <summary>
    ''' A missing key gives Nothing from the list, and a failed lookup or cast is also turned into
    ''' Nothing.
    ''' </summary>
    Default Friend ReadOnly Property ItemByKey(ByVal nKey As Integer) As clsSocketCond
        Get
            Try
                Return CType(m_sList(GetKey(nKey)), clsSocketCond)
            Catch
                Return Nothing
            End Try
        End Get
    End Property
    Default Friend ReadOnly Property ItemByKey(ByVal sKey As String) As clsSocketCond
        Get
            Try
                Return CType(m_sList(sKey), clsSocketCond)
            Catch
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' The index is a position in key order, not a key: with keys 01 and 03, Item(1) returns the
    ''' item stored under 03.
    ''' </summary>
    Friend ReadOnly Property Item(ByVal nIndex As Integer) As clsSocketCond
        Get
            If nIndex > m_sList.Count - 1 OrElse nIndex < 0 Then
                Return Nothing
            Else
                Return CType(m_sList.GetByIndex(nIndex), clsSocketCond)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when the item is added and -1 when the key already holds an item, leaving the
    ''' existing one in place.
    ''' </summary>
    Friend Function Add(ByVal nKey As Integer, ByVal c As clsSocketCond) As Integer
        Dim n As Integer = 0
        If CType(m_sList(GetKey(nKey)), clsSocketCond) Is Nothing Then
            m_sList.Add(GetKey(nKey), c)
        Else
            n = -1
        End If
        Return n
    End Function
    Friend Function Add(ByVal sKey As String, ByVal c As clsSocketCond) As Integer
        Dim n As Integer = 0
        If CType(m_sList(sKey), clsSocketCond) Is Nothing Then
            m_sList.Add(sKey, c)
        Else
            n = -1
        End If
        Return n
    End Function
    ''' <summary>
    ''' Removes by sorted position, not by key; an out-of-range index is ignored.
    ''' </summary>
    Friend Sub Remove(ByVal Index As Integer)
        If Index <= m_sList.Count - 1 AndAlso Index >= 0 Then m_sList.RemoveAt(Index)
    End Sub

    ''' <summary>
    ''' Rebuilds this list from fresh copies of cs's items under keys 1 to cs.Count. Because the
    ''' list is cleared first, passing this same collection leaves it empty, since its Count is then
    ''' zero.
    ''' </summary>
    Friend Sub CopyProperties(ByRef cs As clsSocketCondCollection)
        m_sList.Clear()
        With cs
            Dim i As Integer
            Dim c As clsSocketCond
            For i = 1 To .Count
                c = New clsSocketCond
                c.CopyProperties(.ItemByKey(i))
                Add(i, c)
                c = Nothing
            Next
        End With
    End Sub
    ''' <summary>
    ''' The counts must match first, so two empty collections are equal. Items are then compared in
    ''' pairs under the same numeric key, stopping at the first difference.
    ''' </summary>
    Friend Function EqualProperties(ByRef cs As clsSocketCondCollection) As Boolean
        Dim blnRet As Boolean = True
        If Count() <> cs.Count() Then
            Return False
        End If

        With cs
            Dim i As Integer
            For i = 1 To .Count
                If Me.ItemByKey(i).EqualProperties(.ItemByKey(i)) = False Then
                    blnRet = False
                    Exit For
                End If
            Next
        End With
        Return blnRet
    End Function
End Class
