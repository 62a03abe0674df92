' Keyed, sorted store of clsGrid objects on a non-generic SortedList, so the integer index follows
' key sort order, not the order of Add calls.
Imports System.Collections
Imports MyData

Public Class clsGridCollection
  Implements IDisposable

  Protected m_blnDisposed As Boolean = False

  Private m_sList As New SortedList

  Public Sub Dispose() Implements System.IDisposable.Dispose

    If m_blnDisposed = False Then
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
    Return m_sList.GetValueList()
  End Function

  '/// <summary>
  '/// リストにデータを追加
  '/// </summary>
  '/// <param name="sKey">キー文字</param>
  '/// <param name="aFile">クラスオブジェクト</param>
  Public Sub Add(sKey As String, aFile As clsGrid)

    ' SortedList.Add throws ArgumentException for a key already present and ArgumentNullException
    ' for a Nothing key.
    m_sList.Add(sKey, aFile)

  End Sub


  '/// <summary>
  '/// リストからデータを削除
  '/// </summary>
  '/// <param name="Index">インデックス</param>
  Public Sub Remove(ByVal Index As Integer)
    ' An index outside 0 to Count-1 is ignored. A removal shifts every later item down one
    ' position.
    If Index <= m_sList.Count - 1 AndAlso Index >= 0 Then
      m_sList.RemoveAt(Index)
    End If
  End Sub

  '/// <summary>
  '/// コレクションのインデックスで指定されたデータを返す
  '/// </summary>
  '/// <param name="Index">インデックス数字</param>
  '/// <returns>要素の値</returns>
  Default Public ReadOnly Property Item(ByVal Index As Integer) As clsGrid
    Get
      ' Any failure, such as an index out of range, is caught and returned as Nothing.
      Try
        Return DirectCast(m_sList.GetByIndex(Index), clsGrid)
      Catch
        Return Nothing
      End Try
    End Get
  End Property

  '/// <summary>
  '/// コレクションのキーで指定されたデータを返す
  '/// </summary>
  '/// <param name="sKey">キー文字</param>
  '/// <returns>要素の値</returns>
  Default Public ReadOnly Property Item(ByVal sKey As String) As clsGrid
    Get
      Try
        ' A missing key already yields Nothing from SortedList. The Catch covers a Nothing key.
        Return DirectCast(m_sList(sKey), clsGrid)
      Catch
        Return Nothing
      End Try
    End Get
  End Property

End Class
