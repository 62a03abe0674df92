Option Explicit On
Option Strict On

''' <summary>
'''モデムの通信条件を管理するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsModemCond
    Inherits clsIfCond

    ''' <summary>
    ''' The serial port settings, delimiter included, live in cRsCond (clsModemCtrl reads them
    ''' there); the dial settings are kept here. The comma string is the cRsCond string followed
    ''' by the six dial fields.
    ''' </summary>
    Protected m_cRsCond As clsRsCond
    ''' <summary>
    ''' Stored as written at index 8 of the comma string, so the number must contain no comma if
    ''' SetPropertyFromString is to read the later dial fields back from the right positions.
    ''' </summary>
    Protected m_sTelNo As String
    Protected m_nDialWaitSec As Integer
    Protected m_nDialTimeOutSec As Integer
    Protected m_nNumOfDial As Integer
    ''' <summary>
    ''' Written to the comma string as "1" or "0"; on reading, any nonzero integer gives True.
    ''' </summary>
    Protected m_blnEscOnOff As Boolean
    Protected m_nEscOnOffWaitTimeSec As Integer

    ''' <summary>
    '''コンストラクタ．
    ''' </summary>
    Public Sub New()
        ' The serial condition must exist before SetInit runs, because SetInit calls
        ' m_cRsCond.SetInit(); reversing these two lines would throw a NullReferenceException.
        m_cRsCond = New clsRsCond
        Call Me.SetInit()
    End Sub
    ''' <summary>
    '''変数初期化で使用します．
    ''' </summary>
    Public Sub SetInit()
        m_sInstrumentName = String.Empty
        ' Resets the nested serial settings, its delimiter included, to their own defaults, so a
        ' reset modem condition also drops any port or speed chosen before.
        m_cRsCond.SetInit()
        m_sTelNo = String.Empty
        m_nDialWaitSec = 5
        m_nDialTimeOutSec = 60
        m_nNumOfDial = 3
        m_blnEscOnOff = False
        m_nEscOnOffWaitTimeSec = 3
        ' This object's own delimiter takes no part in copy, compare or the comma string; only the
        ' one inside cRsCond does.
        m_nDelim = clsIfConst.eDelim.nCrLf
    End Sub
    ''' <summary>
    '''RS-232C通信条件
    ''' </summary>
    Public Property cRsCond() As clsRsCond
        Get
            Return m_cRsCond
        End Get
        Set(ByVal value As clsRsCond)
            ' Takes the caller's reference, so afterwards both sides share one clsRsCond and a
            ' change through either shows in both, unlike CopyProperties, which copies field by
            ' field.
            m_cRsCond = value
        End Set
    End Property
    ''' <summary>
    '''電話番号
    ''' </summary>
    Public Property sTelNo() As String
        Get
            Return m_sTelNo
        End Get
        Set(ByVal value As String)
            m_sTelNo = value
        End Set
    End Property
    ''' <summary>
    '''再ダイアルまでの待ち時間[sec]
    ''' </summary>
    Public Property nDialWaitSec() As Integer
        Get
            Return m_nDialWaitSec
        End Get
        Set(ByVal value As Integer)
            m_nDialWaitSec = value
        End Set
    End Property
    ''' <summary>
    '''ダイアル時のタイムアウト時間[sec]
    ''' </summary>
    Public Property nDialTimeOutSec() As Integer
        Get
            Return m_nDialTimeOutSec
        End Get
        Set(ByVal value As Integer)
            m_nDialTimeOutSec = value
        End Set
    End Property
    ''' <summary>
    '''ダイアル回数
    ''' </summary>
    Public Property nNumOfDial() As Integer
        Get
            Return m_nNumOfDial
        End Get
        Set(ByVal value As Integer)
            m_nNumOfDial = value
        End Set
    End Property
    ''' <summary>
    '''接続後にESC+ONを送るか
    ''' </summary>
    Public Property blnEscOnOff() As Boolean
        Get
            Return m_blnEscOnOff
        End Get
        Set(ByVal value As Boolean)
            m_blnEscOnOff = value
        End Set
    End Property
    ''' <summary>
    '''ESC+ON送信後の待ち時間[sec]
    ''' </summary>
    Public Property nEscOnOffWaitTimeSec() As Integer
        Get
            Return m_nEscOnOffWaitTimeSec
        End Get
        Set(ByVal value As Integer)
            m_nEscOnOffWaitTimeSec = value
        End Set
    End Property
    ''' <summary>
    '''対象機器のプロパティをすべてコピーします．
    ''' </summary>
    ''' <param name="c">clsModemCond</param>
    Public Sub CopyProperties(ByVal c As clsModemCond)
        With c
            ' Copies into the existing nested object rather than taking c's, so the two modem
            ' conditions stay independent; the instrument name is left unchanged.
            m_cRsCond.CopyProperties(.cRsCond)
            m_sTelNo = .sTelNo
            m_nDialWaitSec = .nDialWaitSec
            m_nDialTimeOutSec = .nDialTimeOutSec
            m_nNumOfDial = .nNumOfDial
            m_blnEscOnOff = .blnEscOnOff
            m_nEscOnOffWaitTimeSec = .nEscOnOffWaitTimeSec
        End With
    End Sub
    ''' <summary>
    '''対象機器のプロパティをすべて比較します．
    ''' </summary>
    ''' <param name="c">clsModemCond</param>
    ''' <returns>True: 同じ, False:異なる　</returns>
    Public Function EqualProperties(ByVal c As clsModemCond) As Boolean
        With c
            ' The nested check covers all eight serial fields, delimiter included, and ends the
            ' compare at the first serial difference.
            If m_cRsCond.EqualProperties(.cRsCond) = False Then Return False
            If m_sTelNo <> .sTelNo Then Return False
            If m_nDialWaitSec <> .nDialWaitSec Then Return False
            If m_nDialTimeOutSec <> .nDialTimeOutSec Then Return False
            If m_nNumOfDial <> .nNumOfDial Then Return False
            If m_blnEscOnOff <> .blnEscOnOff Then Return False
            If m_nEscOnOffWaitTimeSec <> .nEscOnOffWaitTimeSec Then Return False
        End With
        Return True
    End Function
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列に変換して返します．
    ''' </summary>
    ''' <returns>RS-232C条件の8項目に続けて 電話番号,待ち,タイムアウト,回数,ESC(0/1),ESC待ち</returns>
    Public Overrides Function GetStringFromProperty() As String
        ' With SetInit defaults the text after the eight serial fields is ",,5,60,3,0,3", where
        ' the empty telephone number gives an empty field.
        Return m_cRsCond.GetStringFromProperty() & "," & m_sTelNo & "," & _
            m_nDialWaitSec.ToString & "," & m_nDialTimeOutSec.ToString & "," & _
            m_nNumOfDial.ToString & "," & If(m_blnEscOnOff, "1", "0") & "," & _
            m_nEscOnOffWaitTimeSec.ToString
    End Function
    ''' <summary>
    '''対象機器のプロパティをカンマ区切り文字列から設定します．
    ''' </summary>
    ''' <returns>True: 正常, False:異常</returns>
    Public Overrides Function SetPropertyFromString(ByVal s As String) As Boolean
        Try
            Dim sIn() As String = s.Split(New Char() {","c})
            ' The whole string goes to cRsCond, which reads only indexes 0 to 7, so the dial
            ' fields start at index 8; a serial failure returns False before any dial field is
            ' touched.
            If m_cRsCond.SetPropertyFromString(s) = False Then Return False
            ' A string with fewer than 14 fields raises an index error that the Catch turns into
            ' False, with the fields set before it already overwritten.
            m_sTelNo = sIn(8)
            m_nDialWaitSec = Integer.Parse(sIn(9))
            m_nDialTimeOutSec = Integer.Parse(sIn(10))
            m_nNumOfDial = Integer.Parse(sIn(11))
            m_blnEscOnOff = (Integer.Parse(sIn(12)) <> 0)
            m_nEscOnOffWaitTimeSec = Integer.Parse(sIn(13))
            Return True
        Catch
            Return False
        End Try
    End Function
    ''' <summary>
    '''対象機器のプロパティをtoolTip向け文字列に変換して返します．
    ''' </summary>
    Public Overrides Function GetToolTipText() As String
        Dim sCRLF As String = Convert.ToChar(13).ToString & Convert.ToChar(10).ToString
        ' Only the telephone number and the serial settings are shown; dial counts, waits and the
        ' ESC settings do not appear.
        Return "電話番号      :" & m_sTelNo & sCRLF & m_cRsCond.GetToolTipText()
    End Function
End Class
