''' <summary>
''' MDI子画面のTag。画面の種類(マーク)、表示しているデータのキー、開いた順の番号を持つ
''' </summary>
Public Class clsChildTag

    ''' <summary>
    ''' Mark, key and open-order number have no setters, so a tag's values are fixed once it is
    ''' constructed.
    ''' </summary>
    Private m_sMark As String
    Private m_sKey As String
    Private m_nIndex As Integer

    Public Sub New(ByVal sMark As String, ByVal sKey As String, ByVal nIndex As Integer)
        m_sMark = sMark
        m_sKey = sKey
        m_nIndex = nIndex
    End Sub

    Friend ReadOnly Property sMark() As String
        Get
            Return m_sMark
        End Get
    End Property

    Friend ReadOnly Property sKey() As String
        Get
            Return m_sKey
        End Get
    End Property

    Friend ReadOnly Property nIndex() As Integer
        Get
            Return m_nIndex
        End Get
    End Property

    ''' <summary>
    ''' マークとキーが両方同じときTrue
    ''' </summary>
    Friend Function Check(ByVal sMark As String, ByVal sKey As String) As Boolean
        ' nIndex is not compared, so tags with the same mark and key match even when opened at
        ' different times.
        Return m_sMark = sMark AndAlso m_sKey = sKey
    End Function

End Class
