''' <summary>
''' Binds USB conditions to the clsIfCtrl base and derives the message delimiters from nDelim; it
''' overrides no open, close, send or read method.
''' </summary>
Public Class clsUsbCtrl
    Inherits clsIfCtrl

    Private m_cUsbCond As clsUsbCond

    ''' <summary>
    ''' IF条件
    ''' </summary>
    Public Overrides Property cCond() As clsIfCond
        Get
            Return m_cCond
        End Get
        Set(value As clsIfCond)
            m_cCond = value
            ' This is an implicit narrowing conversion that fails unless value is a clsUsbCond;
            ' set it before calling SetCond.
            m_cUsbCond = value
        End Set
    End Property

    ''' <summary>
    ''' ユーザー設定クラスのセット
    ''' </summary>
    Public Overrides Sub SetCond()
        'メッセージ デリミタの設定
        Select Case m_cUsbCond.nDelim
            Case 0
                m_sDelim = m_sCRLF
                m_sDelimLast = m_sLF
            Case 1
                m_sDelim = m_sCR
                m_sDelimLast = m_sCR
        End Select
    End Sub

End Class
