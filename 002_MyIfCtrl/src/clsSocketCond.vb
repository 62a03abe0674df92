' Holds the LAN connection settings for one instrument: host, port, connect timeout, connection
' count, buffer sizes, I/O timeout and delimiter index. SetInit supplies the defaults, and the
' constructor calls it. CopyProperties, EqualProperties and the string round trip through
' GetStringFromProperty and SetPropertyFromString all handle the same six fields in the same
' order. The connect timeout and connection count are left out of all of them. GetToolTipText uses
' clsSocketConst to turn the delimiter index into its display text.
Option Explicit On
Option Strict On

Imports System.Net.Sockets

''' <summary>
'''被測定装置類を一元管理するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsSocketCond
    Inherits clsIfCond

    ''' <summary>
    ''' Plain text, not parsed or checked here; clsSocketConst.GetIP4Number can split it into
    ''' numbers.
    ''' </summary>
    Protected m_sHostIP As String
    Protected m_nPortNumber As Integer
    Protected m_nConnectTimeOutSec As Integer
    Protected m_nNumOfConnect As Integer
    Protected m_nSendBufSize As Integer
    Protected m_nRecvBufSize As Integer
    Protected m_nTimeOutSec As Integer

    ''' <summary>
    '''コンストラクタ．
    ''' </summary>
    Public Sub New()
        ' Defaults are kept in SetInit so the constructor and a later reset give the same values.
        Call Me.SetInit()
    End Sub
    ''' <summary>
    '''変数初期化で使用します．
    ''' </summary>
    Public Sub SetInit()
        m_sInstrumentName = String.Empty
        ' A placeholder that is stored as text; nothing in this class validates it.
        m_sHostIP = "000.000.000.000"
        m_nPortNumber = 0
        ' Defaults: 30 s connect timeout, 3 connections, 16384-byte send and receive buffers, 10 s
        ' I/O timeout.
        m_nConnectTimeOutSec = 30
        m_nNumOfConnect = 3
        m_nSendBufSize = 16384
        m_nRecvBufSize = 16384
        m_nTimeOutSec = 10
        ' 0 is the CR/LF entry of clsIfConst.eDelim.
        m_nDelim = 0
    End Sub
    ''' <summary>
    '''ホストアドレスです。
    ''' </summary>
    ''' <value>文字列: ホストアドレス(例, "10.10.10.100")</value>
    ''' <returns>文字列: ホストアドレス</returns>
    ''' <remarks></remarks>
    Public Property sHostIP() As String
        Get
            Return m_sHostIP
        End Get
        Set(ByVal value As String)
            m_sHostIP = value
        End Set
    End Property
    ''' <summary>
    '''ポート番号
    ''' </summary>
    ''' <value>整数: ポート番号(例, "8001")</value>
    ''' <returns>整数: "8001</returns>
    ''' <remarks></remarks>
    Public Property nPortNumber() As Integer
        Get
            Return m_nPortNumber
        End Get
        Set(ByVal value As Integer)
            m_nPortNumber = value
        End Set
    End Property
    ''' <summary>
    '''接続時のタイムアウト時間
    ''' </summary>
    ''' <value>整数: 時間[sec](例, 10)</value>
    ''' <returns>整数: 時間[sec]</returns>
    ''' <remarks></remarks>
    Public Property nConnectTimeOutSec() As Integer
        Get
            Return m_nConnectTimeOutSec
        End Get
        Set(ByVal value As Integer)
            m_nConnectTimeOutSec = value
        End Set
    End Property
    ''' <summary>
    '''接続登録数
    ''' </summary>
    ''' <value>整数: 接続登録数(例, 5)</value>
    ''' <returns>整数: 接続登録数</returns>
    ''' <remarks></remarks>
    Public Property nNumOfConnect() As Integer
        Get
            Return m_nNumOfConnect
        End Get
        Set(ByVal value As Integer)
            m_nNumOfConnect = value
        End Set
    End Property
    ''' <summary>
    '''送信バッファー数
    ''' </summary>
    ''' <value>整数: 送信バッファー数(例, 8192)</value>
    ''' <returns>整数: 送信バッファー数</returns>
    ''' <remarks></remarks>
    Public Property nSendBufSize() As Integer
        Get
            Return m_nSendBufSize
        End Get
        Set(ByVal value As Integer)
            m_nSendBufSize = value
        End Set
    End Property
    ''' <summary>
    '''受信バッファー数
    ''' </summary>
    ''' <value>整数: 受信バッファー数(例, 8192)</value>
    ''' <returns>整数: 受信バッファー数</returns>
    ''' <remarks></remarks>
    Public Property nRecvBufSize() As Integer
        Get
            Return m_nRecvBufSize
        End Get
        Set(ByVal value As Integer)
            m_nRecvBufSize = value
        End Set
    End Property
    ''' <summary>
    '''タイムアウト時間
    ''' </summary>
    ''' <value>整数: 時間[sec](例, 5)</value>
    ''' <returns>整数: 時間[sec]</returns>
    ''' <remarks></remarks>
    Public Property nTimeOutSec() As Integer
        Get
            Return m_nTimeOutSec
        End Get
        Set(ByVal value As Integer)
            m_nTimeOutSec = value
        End Set
    End Property
    ''' <summary>
    '''対象機器のプロパティをすべてコピーします．
    ''' </summary>
    ''' <param name="c">clsSocketCond</param>
    ''' <remarks></remarks>
    Public Sub CopyProperties(ByVal c As clsSocketCond)
        ' Copies host, port, both buffer sizes, timeout and delimiter; the instrument name,
        ' connect timeout and connection count keep their current values. Nothing for c throws
        ' NullReferenceException.
        With c
            m_sHostIP = .sHostIP
            m_nPortNumber = .nPortNumber
            m_nSendBufSize = .nSendBufSize
            m_nRecvBufSize = .nRecvBufSize
            m_nTimeOutSec = .nTimeOutSec
            m_nDelim = .nDelim
        End With
    End Sub
    ''' <summary>
    '''対象機器のプロパティをすべて比較します．
    ''' </summary>
    ''' <param name="c">clsSocketCond</param>
    ''' <returns>True: 同じ, False:異なる　</returns>
    ''' <remarks></remarks>
    Public Function EqualProperties(ByVal c As clsSocketCond) As Boolean
        ' Checks the same six fields CopyProperties copies, so two conditions that differ only in
        ' connect timeout or connection count compare equal.
        With c
            If m_sHostIP <> .sHostIP Then Return False
            If m_nPortNumber <> .nPortNumber Then Return False
            If m_nSendBufSize <> .nSendBufSize Then Return False
            If m_nRecvBufSize <> .nRecvBufSize Then Return False
            If m_nTimeOutSec <> .nTimeOutSec Then Return False
            If m_nDelim <> .nDelim Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列に変換して返します．
    ''' </summary>
    ''' <returns>対象機器プロパティのカンマ区切り文字列</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetStringFromProperty() As String
        ' Six comma-separated fields in the order SetPropertyFromString expects: host, port, send
        ' buffer, receive buffer, timeout, delimiter, for example "host,8001,16384,16384,10,0".
        Dim sBuf As String = String.Empty
        Try
            sBuf &= m_sHostIP & ","
            sBuf &= m_nPortNumber.ToString & ","
            sBuf &= m_nSendBufSize.ToString & ","
            sBuf &= m_nRecvBufSize.ToString & ","
            sBuf &= m_nTimeOutSec.ToString & ","
            sBuf &= m_nDelim.ToString

            Return sBuf
        Catch
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列から設定します．
    ''' </summary>
    ''' <param name="s">プロパティのカンマ区切り文字列</param>
    ''' <returns>True: 正常, False:異常</returns>
    ''' <remarks></remarks>
    Public Overrides Function SetPropertyFromString(ByVal s As String) As Boolean
        Try
            ' Fields are read by position. Extra fields are ignored. Too few fields, or a
            ' non-numeric one, throws, and the Catch returns False. Fields assigned before the
            ' failing one keep their new values.
            Dim sIn() As String = s.Split(New Char() {","c})
            m_sHostIP = sIn(0)
            m_nPortNumber = Integer.Parse(sIn(1))
            m_nSendBufSize = Integer.Parse(sIn(2))
            m_nRecvBufSize = Integer.Parse(sIn(3))
            m_nTimeOutSec = Integer.Parse(sIn(4))
            m_nDelim = Integer.Parse(sIn(5))

            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    '''対象機器のプロパティをtoolTip向け文字列に変換して返します．
    ''' </summary>
    ''' <returns>toolTip向け文字列</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetToolTipText() As String
        ' clsSocketConst is used only for its inherited GetDelimString: 0 gives "CR/LF", 1 gives
        ' "CR", any other value an empty string.
        Dim cIfConst As New clsSocketConst
        Dim sCRLF As String = Convert.ToChar(13).ToString & Convert.ToChar(10).ToString
        Dim sBuf As String = _
            String.Empty + _
            "IPアドレス:" & m_sHostIP & sCRLF + _
            "ポート番号    :" & m_nPortNumber.ToString & sCRLF + _
            "デリミタ      :" & cIfConst.GetDelimString(m_nDelim)
        cIfConst = Nothing
        Return sBuf
    End Function
End Class
