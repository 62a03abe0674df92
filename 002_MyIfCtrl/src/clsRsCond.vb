Option Explicit On
Option Strict On

''' <summary>
'''RS-232Cの通信条件を管理するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsRsCond
    Inherits clsIfCond

    ''' <summary>
    ''' Port name, then the clsRsConst codes (list positions, not values) for baud rate, parity,
    ''' stop bits, data length and flow control, the timeout in seconds and the delimiter. All go
    ''' through copy, compare and the comma string in this order.
    ''' </summary>
    Protected m_sPortName As String
    ''' <summary>
    ''' Codes, not rates; GetToolTipText turns each code into text through clsRsConst.
    ''' </summary>
    Protected m_nBaudRate As Integer
    Protected m_nParity As Integer
    Protected m_nStopBit As Integer
    Protected m_nLength As Integer
    Protected m_nFlowCtrl As Integer
    ''' <summary>
    ''' Plain seconds, not a code; it is copied, compared and saved but not shown in the tooltip.
    ''' </summary>
    Protected m_nTimeOutSs As Integer

    ''' <summary>
    '''コンストラクタ．
    ''' </summary>
    Public Sub New()
        ' Every new condition therefore starts from the defaults set in SetInit.
        Call Me.SetInit()
    End Sub
    ''' <summary>
    '''変数初期化で使用します．
    ''' </summary>
    Public Sub SetInit()
        ' The instrument name is cleared here, although CopyProperties and EqualProperties leave
        ' it out.
        m_sInstrumentName = String.Empty
        m_sPortName = "COM1"
        ' 9600 bps, no parity, 1 stop bit, 8 bits, no flow control, 10 s, CR LF.
        m_nBaudRate = clsRsConst.eBaudRate.n9600
        m_nParity = clsRsConst.eParity.nNone
        m_nStopBit = clsRsConst.eStopBit.n1p0
        m_nLength = clsRsConst.eLength.n8
        m_nFlowCtrl = clsRsConst.eFlowCtrl.nNone
        m_nTimeOutSs = 10
        m_nDelim = clsIfConst.eDelim.nCrLf
    End Sub
    ''' <summary>
    '''ポート名(例, "COM1")
    ''' </summary>
    Public Property sPortName() As String
        Get
            Return m_sPortName
        End Get
        Set(ByVal value As String)
            ' Stored without any check; a port name containing a comma would add a field and shift
            ' every later one when read back.
            m_sPortName = value
        End Set
    End Property
    ''' <summary>
    '''ポート速度番号(clsRsConst.eBaudRate)
    ''' </summary>
    Public Property nBaudRate() As Integer
        Get
            Return m_nBaudRate
        End Get
        Set(ByVal value As Integer)
            m_nBaudRate = value
        End Set
    End Property
    ''' <summary>
    '''パリティ番号(clsRsConst.eParity)
    ''' </summary>
    Public Property nParity() As Integer
        Get
            Return m_nParity
        End Get
        Set(ByVal value As Integer)
            m_nParity = value
        End Set
    End Property
    ''' <summary>
    '''ストップビット番号(clsRsConst.eStopBit)
    ''' </summary>
    Public Property nStopBit() As Integer
        Get
            Return m_nStopBit
        End Get
        Set(ByVal value As Integer)
            m_nStopBit = value
        End Set
    End Property
    ''' <summary>
    '''ビット長番号(clsRsConst.eLength)
    ''' </summary>
    Public Property nLength() As Integer
        Get
            Return m_nLength
        End Get
        Set(ByVal value As Integer)
            m_nLength = value
        End Set
    End Property
    ''' <summary>
    '''フローコントロール番号(clsRsConst.eFlowCtrl)
    ''' </summary>
    Public Property nFlowCtrl() As Integer
        Get
            Return m_nFlowCtrl
        End Get
        Set(ByVal value As Integer)
            m_nFlowCtrl = value
        End Set
    End Property
    ''' <summary>
    '''タイムアウト時間[sec]
    ''' </summary>
    Public Property nTimeOutSs() As Integer
        Get
            Return m_nTimeOutSs
        End Get
        Set(ByVal value As Integer)
            m_nTimeOutSs = value
        End Set
    End Property
    ''' <summary>
    '''対象機器のプロパティをすべてコピーします．
    ''' </summary>
    ''' <param name="c">clsRsCond</param>
    Public Sub CopyProperties(ByVal c As clsRsCond)
        With c
            ' All eight fields are copied in comma-string order; the instrument name is not.
            m_sPortName = .sPortName
            m_nBaudRate = .nBaudRate
            m_nParity = .nParity
            m_nStopBit = .nStopBit
            m_nLength = .nLength
            m_nFlowCtrl = .nFlowCtrl
            m_nTimeOutSs = .nTimeOutSs
            m_nDelim = .nDelim
        End With
    End Sub
    ''' <summary>
    '''対象機器のプロパティをすべて比較します．
    ''' </summary>
    ''' <param name="c">clsRsCond</param>
    ''' <returns>True: 同じ, False:異なる　</returns>
    Public Function EqualProperties(ByVal c As clsRsCond) As Boolean
        With c
            ' Fields are checked in comma-string order and the first difference returns False; c
            ' must not be Nothing, as its members are read here.
            If m_sPortName <> .sPortName Then Return False
            If m_nBaudRate <> .nBaudRate Then Return False
            If m_nParity <> .nParity Then Return False
            If m_nStopBit <> .nStopBit Then Return False
            If m_nLength <> .nLength Then Return False
            If m_nFlowCtrl <> .nFlowCtrl Then Return False
            If m_nTimeOutSs <> .nTimeOutSs Then Return False
            If m_nDelim <> .nDelim Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列に変換して返します．
    ''' </summary>
    ''' <returns>例, "COM1,3,0,0,1,0,10,0"</returns>
    Public Overrides Function GetStringFromProperty() As String
        ' Field order fixes the indexes 0 to 7 that SetPropertyFromString reads and that
        ' clsModemCond relies on when it starts its own fields at index 8; with defaults the text
        ' begins "COM1," and ends ",10,0".
        Return m_sPortName & "," & m_nBaudRate.ToString & "," & m_nParity.ToString & "," & _
            m_nStopBit.ToString & "," & m_nLength.ToString & "," & m_nFlowCtrl.ToString & "," & _
            m_nTimeOutSs.ToString & "," & m_nDelim.ToString
    End Function
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列から設定します．
    ''' </summary>
    ''' <returns>True: 正常, False:異常</returns>
    Public Overrides Function SetPropertyFromString(ByVal s As String) As Boolean
        Try
            ' Fields past index 7 are ignored, which lets clsModemCond pass its longer string
            ' unchanged.
            Dim sIn() As String = s.Split(New Char() {","c})
            ' Taken as text, so an empty field gives an empty port name rather than a failure.
            m_sPortName = sIn(0)
            ' Integer.Parse throws on an empty or non-numeric field and the Catch returns False;
            ' fields already assigned keep their new values, e.g. "COM3,x,..." sets the port to
            ' COM3 and then fails.
            m_nBaudRate = Integer.Parse(sIn(1))
            m_nParity = Integer.Parse(sIn(2))
            m_nStopBit = Integer.Parse(sIn(3))
            m_nLength = Integer.Parse(sIn(4))
            m_nFlowCtrl = Integer.Parse(sIn(5))
            m_nTimeOutSs = Integer.Parse(sIn(6))
            ' A string with fewer than eight fields fails here or earlier with an index error,
            ' also returned as False.
            m_nDelim = Integer.Parse(sIn(7))
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    '''対象機器のプロパティをtoolTip向け文字列に変換して返します．
    ''' </summary>
    Public Overrides Function GetToolTipText() As String
        ' The instance serves only to turn the stored codes into display text.
        Dim cIfConst As New clsRsConst
        Dim sCRLF As String = Convert.ToChar(13).ToString & Convert.ToChar(10).ToString
        ' Lines are joined with CR LF built from characters 13 and 10; the timeout has no line of
        ' its own.
        Dim sBuf As String = _
            "ポート        :" & m_sPortName & sCRLF + _
            "速度          :" & cIfConst.GetBaudRateString(m_nBaudRate) & sCRLF + _
            "パリティ      :" & cIfConst.GetParityString(m_nParity) & sCRLF + _
            "ストップビット:" & cIfConst.GetStopBitString(m_nStopBit) & sCRLF + _
            "ビット長      :" & cIfConst.GetLengthString(m_nLength) & sCRLF + _
            "フロー制御    :" & cIfConst.GetFlowCtrlString(m_nFlowCtrl) & sCRLF + _
            "デリミタ      :" & cIfConst.GetDelimString(m_nDelim)
        cIfConst = Nothing
        Return sBuf
    End Function
End Class
