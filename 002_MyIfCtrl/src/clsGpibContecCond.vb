Option Explicit On
Option Strict On

''' <summary>
'''GPIB(CONTEC)の通信条件を管理するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsGpibContecCond
    Inherits clsIfCond

    ''' <summary>
    ''' Address, timeout in seconds and delimiter; all three go through copy, compare and the
    ''' comma string.
    ''' </summary>
    Protected m_nAddress As Integer
    Protected m_nTimeoutSec As Integer

    ''' <summary>
    '''コンストラクタ．
    ''' </summary>
    Public Sub New()
        Call Me.SetInit()
    End Sub
    ''' <summary>
    '''変数初期化で使用します．
    ''' </summary>
    Public Sub SetInit()
        m_sInstrumentName = String.Empty
        m_nAddress = clsGpibConst.eAddress.Lower
        ' 10 s lies inside clsIfConst.eTimeoutLimit (1 to 30).
        m_nTimeoutSec = 10
        m_nDelim = clsIfConst.eDelim.nCrLf
    End Sub
    ''' <summary>
    '''GPIBアドレス(1～31)
    ''' </summary>
    Public Property nAddress() As Integer
        Get
            Return m_nAddress
        End Get
        Set(ByVal value As Integer)
            m_nAddress = value
        End Set
    End Property
    ''' <summary>
    '''タイムアウト時間[sec]
    ''' </summary>
    Public Property nTimeoutSec() As Integer
        Get
            Return m_nTimeoutSec
        End Get
        Set(ByVal value As Integer)
            m_nTimeoutSec = value
        End Set
    End Property
    ''' <summary>
    '''対象機器のプロパティをすべてコピーします．
    ''' </summary>
    ''' <param name="c">clsGpibContecCond</param>
    Public Sub CopyProperties(ByVal c As clsGpibContecCond)
        With c
            m_nAddress = .nAddress
            m_nTimeoutSec = .nTimeoutSec
            m_nDelim = .nDelim
        End With
    End Sub
    ''' <summary>
    '''対象機器のプロパティをすべて比較します．
    ''' </summary>
    ''' <param name="c">clsGpibContecCond</param>
    ''' <returns>True: 同じ, False:異なる　</returns>
    Public Function EqualProperties(ByVal c As clsGpibContecCond) As Boolean
        With c
            If m_nAddress <> .nAddress Then Return False
            If m_nTimeoutSec <> .nTimeoutSec Then Return False
            If m_nDelim <> .nDelim Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列に変換して返します．
    ''' </summary>
    ''' <returns>例, "1,10,0" (アドレス,タイムアウト[sec],デリミタ)</returns>
    Public Overrides Function GetStringFromProperty() As String
        Return m_nAddress.ToString & "," & m_nTimeoutSec.ToString & "," & m_nDelim.ToString
    End Function
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列から設定します．
    ''' </summary>
    ''' <returns>True: 正常, False:異常</returns>
    Public Overrides Function SetPropertyFromString(ByVal s As String) As Boolean
        Try
            Dim sIn() As String = s.Split(New Char() {","c})
            m_nAddress = Integer.Parse(sIn(0))
            m_nTimeoutSec = Integer.Parse(sIn(1))
            m_nDelim = Integer.Parse(sIn(2))
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    '''対象機器のプロパティをtoolTip向け文字列に変換して返します．
    ''' </summary>
    Public Overrides Function GetToolTipText() As String
        Dim cIfConst As New clsGpibContecConst
        Dim sCRLF As String = Convert.ToChar(13).ToString & Convert.ToChar(10).ToString
        Dim sBuf As String = _
            "アドレス      :" & m_nAddress.ToString & sCRLF + _
            "タイムアウト  :" & m_nTimeoutSec.ToString & "s" & sCRLF + _
            "デリミタ      :" & cIfConst.GetDelimString(m_nDelim)
        cIfConst = Nothing
        Return sBuf
    End Function
End Class
