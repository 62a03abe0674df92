' Holds clsGraphTYCond objects in a SortedList under three-digit key text, and stamps each added
' item with its integer key so items can later be matched between collections by key rather than
' by position. CopyProperties and EqualProperties depend on that stamp, and
' CopyProperties_XAxisMoniCond_MaxDiv pushes one condition's settings onto every stored item.
' Dispose drops the list, so the object cannot be used afterwards.
#Region "軸（時間、値）条件をまとめて保持、処理するクラス GraphTYCondCollection"
Public Class clsGraphTYCondCollection
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False
    Private m_sList As New System.Collections.SortedList

#Region "コンストラクタ、デストラクタ"
    Public Sub Dispose() Implements IDisposable.Dispose
        'デストラクタで明示的に開放を宣言(nothingで十分かもしれないが)  
        If Not (m_blnDisposed) Then
            m_sList = Nothing
            'フラグを立て２度呼ばれるのを防ぐ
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
        Return nKey.ToString("000")
    End Function

    Default Public ReadOnly Property ItemByKey(ByVal nKey As Integer) As clsGraphTYCond
        Get
            Try
                Return CType(m_sList(GetKey(nKey)), clsGraphTYCond)
            Catch
                Return Nothing
            End Try
            Return Nothing
        End Get
    End Property

    Default Public ReadOnly Property ItemByKey(ByVal sKey As String) As clsGraphTYCond
        Get
            Try
                Return CType(m_sList(sKey), clsGraphTYCond)
            Catch
                Return Nothing
            End Try
            Return Nothing
        End Get
    End Property

    Public Function Add(ByVal nKey As Integer, ByVal c As clsGraphTYCond) As Integer
        Dim ret As Integer = 0
        If CType(m_sList(GetKey(nKey)), clsGraphTYCond) Is Nothing Then
            ' Stamping the key here is what lets CopyProperties and EqualProperties find the
            ' partner item in another collection.
            c.nKey = nKey
            m_sList.Add(GetKey(nKey), c)
        Else
            ret = -1
        End If

        Return ret
    End Function

    Public Sub RemoveBykey(ByVal nKey As Integer)
        ' IndexOfKey gives -1 for an unknown key, so the range test turns a missing key into a
        ' no-op.
        Dim Index As Integer = m_sList.IndexOfKey(GetKey(nKey))
        If Index <= m_sList.Count - 1 And Index >= 0 Then
            m_sList.RemoveAt(Index)
        End If
    End Sub

    Public ReadOnly Property Item(ByVal nIndex As Integer) As clsGraphTYCond
        Get
            ' Unlike the keyed lookups, a position outside 0 to Count-1 makes GetByIndex throw.
            Return CType(m_sList.GetByIndex(nIndex), clsGraphTYCond)
        End Get
    End Property

#End Region

    Public Sub CopyProperties(ByRef cs As clsGraphTYCondCollection)
        Dim c As clsGraphTYCond
        For Each c In Me.GetValueList
            ' Only items whose key exists in both collections are copied; extra items on either
            ' side are left untouched.
            If cs.ItemByKey(c.nKey) IsNot Nothing Then c.CopyProperties(cs.ItemByKey(c.nKey))
        Next
    End Sub

    Public Function EqualProperties(ByRef cs As clsGraphTYCondCollection) As Boolean
        Dim c As clsGraphTYCond
        EqualProperties = True

        ' With equal counts and every key here found and equal in the other collection, both hold
        ' the same key set, because keys within a list are unique.
        If Count() <> cs.Count() Then
            EqualProperties = False
        Else
            For Each c In Me.GetValueList
                If cs.ItemByKey(c.nKey) Is Nothing OrElse Not c.EqualProperties(cs.ItemByKey(c.nKey)) Then
                    EqualProperties = False
                    Exit For
                End If
            Next
            Return EqualProperties
        End If
    End Function

    Public Function CopyProperties_XAxisMoniCond_MaxDiv(ByVal c As clsGraphTYCond) As Boolean
        Dim cG As clsGraphTYCond
        For Each cG In Me.GetValueList
            cG.CopyProperties_XAxisMoniCond_MaxDiv(c)
        Next
        ' Always returns True; no failure is reported.
        Return True
    End Function


End Class
#End Region
