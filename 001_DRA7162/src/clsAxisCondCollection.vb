' Keeps clsAxisCond objects in a SortedList under key text, with integer keys formatted as
' three-digit text so they sort in numeric order. Items can be reached by key, by sorted position
' or as a value list, and Add refuses duplicate keys. CopyProperties and EqualProperties walk two
' collections in step using integer keys 1 through Count, so both collections must be keyed that
' way. Dispose drops the list, after which any member that touches it throws
' NullReferenceException.
Imports System.Collections.Generic
Imports System.Collections
Imports Microsoft.VisualBasic
Imports System.ComponentModel


#Region "複数の軸をひとまとめにしたクラス"
Public Class clsAxisCondCollection
    Implements IDisposable
#Region "Member variables"

    Protected m_blnDisposed As Boolean = False
    ''' <summary>
    ''' Maps key text to clsAxisCond; because the list is sorted, positions follow key order, not
    ''' the order items were added.
    ''' </summary>
    Private m_sList As New System.Collections.SortedList

#End Region

#Region "IDisposable"

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not (m_blnDisposed) Then

            m_sList = Nothing

            'Make sure any additional dispose calls to this object do nothing 
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

#End Region

#Region "コレクション操作の基本機能の実装"
    Public Sub Clear()
        m_sList.Clear()
    End Sub

    Public Function Count() As Integer
        Return m_sList.Count
    End Function

    Public Function GetValueList() As System.Collections.IList
        Return m_sList.GetValueList()
    End Function

    Public Function GetKey(ByVal nKey As Integer) As String
        ' Pads to three digits: 7 becomes "007", so text order matches numeric order for 0 to 999;
        ' 1000 becomes "1000" and sorts between "100" and "101".
        Return nKey.ToString("000")
    End Function

    Default Public ReadOnly Property ItemByKey(ByVal nKey As Integer) As clsAxisCond
        Get
            ' A missing key makes the SortedList return Nothing; the Catch also turns any
            ' exception from the lookup or the cast into Nothing.
            Try
                Return CType(m_sList(GetKey(nKey)), clsAxisCond)
            Catch
                Return Nothing
            End Try
            Return Nothing
        End Get
    End Property

    Default Public ReadOnly Property ItemByKey(ByVal sKey As String) As clsAxisCond
        Get
            Try
                Return CType(m_sList(sKey), clsAxisCond)
            Catch
                Return Nothing
            End Try
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Item(ByVal nIndex As Integer) As clsAxisCond
        Get
            ' A position outside 0 to Count-1 returns Nothing rather than throwing.
            If nIndex > m_sList.Count - 1 Or nIndex < 0 Then
                Return Nothing
            Else
                Return CType(m_sList.GetByIndex(nIndex), clsAxisCond)
            End If
        End Get
    End Property

    Public Function Add(ByVal nKey As Integer, ByVal c As clsAxisCond) As Integer
        Dim ret As Integer = 0
        ' Returns 0 when the item is stored and -1 when the key is already taken; the stored item
        ' is never replaced.
        If CType(m_sList(GetKey(nKey)), clsAxisCond) Is Nothing Then
            m_sList.Add(GetKey(nKey), c)
        Else
            ret = -1
        End If

        Return ret
    End Function


    Public Function Add(ByVal sKey As String, ByVal c As clsAxisCond) As Integer

        Dim ret As Integer = 0

        If CType(m_sList(sKey), clsAxisCond) Is Nothing Then
            m_sList.Add(sKey, c)
        Else
            ret = -1
        End If

        Return ret

    End Function

    Public Sub Remove(ByVal Index As Integer)
        ' An out-of-range position is ignored without any error.
        If Index > m_sList.Count - 1 Or Index < 0 Then
        Else
            m_sList.RemoveAt(Index)
        End If
    End Sub
#End Region

    Public Sub CopyProperties(ByRef cs As clsAxisCondCollection)
        Dim i As Integer
        Dim nEnd As Integer

        nEnd = cs.Count()

        ' Keys 1 to Count of the other collection must all exist in both collections; each item
        ' here takes its settings from the other collection's item with the same key.
        For i = 1 To nEnd
            Me.ItemByKey(i).CopyProperties(cs.ItemByKey(i))
        Next
    End Sub

    Public Function EqualProperties(ByRef cs As clsAxisCondCollection) As Boolean
        Dim i As Integer
        Dim nEnd As Integer
        Dim ret As Boolean = True

        ' Different counts mean unequal without comparing any items; otherwise the first unequal
        ' pair ends the loop.
        If Count() <> cs.Count() Then
            EqualProperties = False
        Else
            nEnd = cs.Count()

            For i = 1 To nEnd
                If Me.ItemByKey(i).EqualProperties(cs.ItemByKey(i)) = False Then
                    ret = False
                    Exit For
                End If

            Next

            Return ret
        End If
    End Function

End Class
#End Region
