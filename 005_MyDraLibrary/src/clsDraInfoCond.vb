' Holds a DRA unit's type text, channel count and version string. The controllers read nNumOfCh
' for their SET probe and fill sVer from the VER reply. CopyProperties and EqualProperties copy
' and compare these three fields.
Option Explicit On
Option Strict On

Public Class clsDraInfoCond
    Implements IDisposable 'ｲﾝﾀｰﾌｪｰｽの宣言

    Protected m_blnDisposed As Boolean

    '解放処理
    Public Sub Dispose() Implements IDisposable.Dispose

        If m_blnDisposed = False Then

            m_blnDisposed = True
            'デストラクタの呼び出し抑制
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' sVer starts empty and stays so until a version is assigned.
    ''' </summary>
    Public Sub New(ByVal sDraType As String, ByVal nNumOfCh As Integer)

        m_blnDisposed = False
        m_sType = sDraType
        m_nNumOfCh = nNumOfCh
        m_sVer = String.Empty

    End Sub

    'Field
    Private m_sType As String
    Public Property sType() As String
        Get
            Return m_sType
        End Get
        Set(ByVal value As String)
            m_sType = value
        End Set
    End Property

    Private m_nNumOfCh As Integer
    Public Property nNumOfCh() As Integer
        Get
            Return m_nNumOfCh
        End Get
        Set(ByVal value As Integer)
            m_nNumOfCh = value
        End Set
    End Property

    Private m_sVer As String
    Public Property sVer() As String
        Get
            Return m_sVer
        End Get
        Set(ByVal value As String)
            m_sVer = value
        End Set
    End Property

    'Method
    Public Sub CopyProperties(ByVal c As clsDraInfoCond)

        With c
            m_sType = .sType
            m_nNumOfCh = .nNumOfCh
            m_sVer = .sVer
        End With

    End Sub

    ''' <summary>
    ''' Returns False at the first field that differs. Because VB string comparison treats Nothing
    ''' and an empty string as equal, a missing version matches an empty one.
    ''' </summary>
    Public Function EqualProperties(ByVal c As clsDraInfoCond _
    ) As Boolean

        With c
            If m_sType <> .sType Then
                Return False
            End If
            If m_nNumOfCh <> .nNumOfCh Then
                Return False
            End If
            If m_sVer <> .sVer Then
                Return False
            End If
        End With
        Return True

    End Function

End Class
