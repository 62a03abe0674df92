' Holds clsDraCtrl objects in a SortedList under string keys; integer keys are turned into
' two-digit strings, so numbered controllers can be reached either way. OpenIf and CloseIf walk
' the values in key order to open or close each controller's interface and set its blnConnect
' flag. SetDraUpperLower hands each numbered controller the channel conditions of the same number.
Option Explicit On
Option Strict On

Public Class clsDraCtrlCollection
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not (m_blnDisposed) Then
            m_sList = Nothing
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Property blnConnect() As Boolean
        Get
            Return m_blnConnect
        End Get
        Set(ByVal value As Boolean)
            m_blnConnect = value
        End Set
    End Property
    Private m_blnConnect As Boolean

    Public Sub New()
        m_sList = New SortedList()
        m_blnConnect = False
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

    Default ReadOnly Property ItemByKey(ByVal sKey As String) As clsDraCtrl
        Get
            ' A missing key yields Nothing, because the non-generic SortedList indexer returns
            ' Nothing rather than throwing.
            Return CType(m_sList.Item(sKey), clsDraCtrl)
        End Get
    End Property

    Default ReadOnly Property ItemByKey(ByVal nKey As Integer) As clsDraCtrl
        Get
            Return CType(m_sList.Item(GetKey(nKey)), clsDraCtrl)
        End Get
    End Property

    ReadOnly Property Item(ByVal nIndex As Integer) As clsDraCtrl
        Get
            If nIndex > m_sList.Count - 1 OrElse nIndex < 0 Then
                Return Nothing
            Else
                Return CType(m_sList.GetByIndex(nIndex), clsDraCtrl)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 when the entry is stored; returns -1 and keeps the existing entry when the key is
    ''' already present.
    ''' </summary>
    Public Function Add(ByVal sKey As String, ByVal c As clsDraCtrl) As Integer
        Dim nHresult As Integer = 0

        If CType(m_sList.Item(sKey), clsDraCtrl) Is Nothing Then
            m_sList.Add(sKey, c)
        Else
            nHresult = -1
        End If

        Return nHresult
    End Function

    Public Function Add(ByVal nKey As Integer, ByVal c As clsDraCtrl) As Integer
        Dim nHresult As Integer = 0
        Dim sKey As String = GetKey(nKey)

        If CType(m_sList.Item(sKey), clsDraCtrl) Is Nothing Then
            m_sList.Add(sKey, c)
        Else
            nHresult = -1
        End If

        Return nHresult
    End Function

    Friend Function GetKey(ByVal nKey As Integer) As String
        ' Two digits make keys 1 to 99 sort numerically; from 100 on, keys gain a digit and sort
        ' as text, so "100" comes before "11".
        Return nKey.ToString("00")
    End Function

    Public Sub OpenIf()
        Dim c As clsDraCtrl
        For Each c In GetValueList()
            ' The first controller that fails stops the loop with its exception; controllers
            ' opened before it stay open and flagged connected.
            Try
                c.OpenIf()
                c.blnConnect = True
            Catch ex As Exception
                ' OpenIf
                Throw
            End Try
        Next c
    End Sub

    Public Sub CloseIf()
        Dim c As clsDraCtrl
        For Each c In GetValueList()
            Try
                c.CloseIf()
            Catch ex As Exception
            Finally
                ' Failures from CloseIf are swallowed, and every controller is marked disconnected
                ' regardless.
                c.blnConnect = False
            End Try
        Next c
    End Sub

    Public Sub SetDraUpperLower(ByVal cDraConds As clsDraCondCollection)
        Dim c As clsDraCtrl
        Dim c2 As clsDraChCondCollection
        Dim nCount, nIndex As Integer
        nCount = Count()
        ' Pairs controller key n with condition n for n from 1 to Count, so the keys are expected
        ' to run from 1 to Count; a missing key or a failing call is silently skipped.
        For nIndex = 1 To nCount
            c = ItemByKey(nIndex)
            c2 = cDraConds(nIndex).cDraChConds
            Try
                c.SetDraUpperLower(c2)
            Catch ex As Exception
            End Try
        Next
    End Sub

    Private m_sList As SortedList
End Class
