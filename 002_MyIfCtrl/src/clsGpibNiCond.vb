Option Explicit On
Option Strict On

''' <summary>
'''GPIB(NI-488.2)の通信条件を管理するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsGpibNiCond
    Inherits clsIfCond

    ''' <summary>
    ''' Address, timeout code and delimiter go through copy, compare and the comma string. The
    ''' end-of-string and service request settings are filled by the controller's SetCond from
    ''' nDelim, so they do not.
    ''' </summary>
    Protected m_nAddress As Integer
    ''' <summary>
    ''' A TimeoutValue code (clsGpibNiConst.GetTimeOutString), not seconds: 13 is 10s.
    ''' </summary>
    Protected m_nTimeOut As Integer
    Protected m_blnTerminateReadOnEndOfString As Boolean
    Protected m_bytEndOfStringCharacter As Byte
    Protected m_blnServiceRequest As Boolean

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
        m_nTimeOut = NationalInstruments.NI4882.TimeoutValue.T10s
        m_blnTerminateReadOnEndOfString = False
        m_bytEndOfStringCharacter = 10
        m_blnServiceRequest = False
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
    '''タイムアウト番号(TimeoutValue)
    ''' </summary>
    Public Property nTimeOut() As Integer
        Get
            Return m_nTimeOut
        End Get
        Set(ByVal value As Integer)
            m_nTimeOut = value
        End Set
    End Property
    ''' <summary>
    '''EOS受信でReadを終了するか
    ''' </summary>
    Public Property blnTerminateReadOnEndOfString() As Boolean
        Get
            Return m_blnTerminateReadOnEndOfString
        End Get
        Set(ByVal value As Boolean)
            m_blnTerminateReadOnEndOfString = value
        End Set
    End Property
    ''' <summary>
    '''EOS文字
    ''' </summary>
    Public Property bytEndOfStringCharacter() As Byte
        Get
            Return m_bytEndOfStringCharacter
        End Get
        Set(ByVal value As Byte)
            m_bytEndOfStringCharacter = value
        End Set
    End Property
    ''' <summary>
    '''サービスリクエストを待ち受けるか
    ''' </summary>
    Public Property blnServiceRequest() As Boolean
        Get
            Return m_blnServiceRequest
        End Get
        Set(ByVal value As Boolean)
            m_blnServiceRequest = value
        End Set
    End Property
    ''' <summary>
    '''対象機器のプロパティをすべてコピーします．
    ''' </summary>
    ''' <param name="c">clsGpibNiCond</param>
    Public Sub CopyProperties(ByVal c As clsGpibNiCond)
        With c
            m_nAddress = .nAddress
            m_nTimeOut = .nTimeOut
            m_nDelim = .nDelim
        End With
    End Sub
    ''' <summary>
    '''対象機器のプロパティをすべて比較します．
    ''' </summary>
    ''' <param name="c">clsGpibNiCond</param>
    ''' <returns>True: 同じ, False:異なる　</returns>
    Public Function EqualProperties(ByVal c As clsGpibNiCond) As Boolean
        With c
            If m_nAddress <> .nAddress Then Return False
            If m_nTimeOut <> .nTimeOut Then Return False
            If m_nDelim <> .nDelim Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列に変換して返します．
    ''' </summary>
    ''' <returns>例, "1,13,0" (アドレス,タイムアウト番号,デリミタ)</returns>
    Public Overrides Function GetStringFromProperty() As String
        Return m_nAddress.ToString & "," & m_nTimeOut.ToString & "," & m_nDelim.ToString
    End Function
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列から設定します．
    ''' </summary>
    ''' <returns>True: 正常, False:異常</returns>
    Public Overrides Function SetPropertyFromString(ByVal s As String) As Boolean
        Try
            Dim sIn() As String = s.Split(New Char() {","c})
            m_nAddress = Integer.Parse(sIn(0))
            m_nTimeOut = Integer.Parse(sIn(1))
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
        Dim cIfConst As New clsGpibNiConst
        Dim sCRLF As String = Convert.ToChar(13).ToString & Convert.ToChar(10).ToString
        Dim sBuf As String = _
            "アドレス      :" & m_nAddress.ToString & sCRLF + _
            "タイムアウト  :" & cIfConst.GetTimeOutString(m_nTimeOut) & sCRLF + _
            "デリミタ      :" & cIfConst.GetDelimString(m_nDelim)
        cIfConst = Nothing
        Return sBuf
    End Function
End Class
