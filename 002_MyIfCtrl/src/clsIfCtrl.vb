' Defines the common base for instrument interface controllers: shared receive buffers, delimiter
' strings and an ASCII encoder, plus overridable open, close, timeout, send and read members that
' do nothing here. A derived class supplies the link. It receives a condition through cCond,
' applies it with SetCond, opens with Openning, then calls SendCommand and a Read method. Read
' loops clear m_blnRecvFinished and run until a CheckAscii or CheckBinary override sets it, so
' those overrides decide where a response ends. Parsed results are kept in the protected response
' fields and exposed through the array and byte properties.
Option Explicit On
Option Strict On


''' <summary>
''' 測定装置類を一元制御するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsIfCtrl
    Implements System.IDisposable

    ''' <summary>
    ''' Guards Dispose so its release steps run once, however often Dispose is called.
    ''' </summary>
    Protected m_blnDisposed As Boolean = False  '廃棄しているか

    Protected m_cCond As clsIfCond
    ''' <summary>
    ''' Size of each receive buffer the read loops allocate, and the most bytes one Read call may
    ''' return: 8192 per pass.
    ''' </summary>
    Protected m_nByte As Integer = 8192
    Protected m_nResponse As Integer
    ''' <summary>
    ''' Response fields stay Nothing until derived check code or a property setter fills them.
    ''' </summary>
    Protected m_bytResponse() As Byte
    Protected m_sResponse As String
    Protected m_sngResponseArray() As Single
    Protected m_nResponseArrayIndex As Integer = 0
    Protected m_sResponseArray() As String
    Protected m_sCommand As String
    ''' <summary>
    ''' Delimiter that ends a message and its final character, both set by a derived SetCond; the
    ''' CR/LF choice, for example, gives CRLF and LF.
    ''' </summary>
    Protected m_sDelim As String
    Protected m_sDelimLast As String
    ''' <summary>
    ''' Read loops run until this is True; each read clears it at the start.
    ''' </summary>
    Protected m_blnRecvFinished As Boolean

    ''' <summary>
    ''' Control characters built from their ASCII codes: carriage return 13, line feed 10, and the
    ''' null char 0 that ReadAscii trims from the zero-filled end of its buffer.
    ''' </summary>
    Protected m_sCR As String = Convert.ToChar(13).ToString
    Protected m_sLF As String = Convert.ToChar(10).ToString
    Protected m_sCRLF As String = Convert.ToChar(13).ToString & Convert.ToChar(10).ToString
    Protected m_chrNull As Char = Convert.ToChar(0)
    Protected m_cAscEncode As System.Text.ASCIIEncoding

    ''' <summary>
    ''' Only drops the encoder and condition references and suppresses finalization; it closes no
    ''' port itself.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_cAscEncode = Nothing
            m_cCond = Nothing
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' Starts with a plain clsIfCond and one ASCII encoder; clsRsCtrl replaces the condition
    ''' through its cCond setter before SetCond runs.
    ''' </summary>
    Public Sub New()
        m_cCond = New clsIfCond
        m_cAscEncode = New System.Text.ASCIIEncoding
    End Sub
    ''' <summary>
    '''ResponseArray(会話型データ向け多次元配列)
    ''' </summary>
    ''' <returns>After Read, return a multi-dimensional array of Single.</returns>
    ''' <remarks></remarks>
    Public Property sngResponseArray() As Single()
        Get
            Return m_sngResponseArray
        End Get
        Set(ByVal value As Single())
            m_sngResponseArray = value
        End Set
    End Property
    ''' <summary>
    '''ResponseArray(会話型データ向け多次元配列)
    ''' </summary>
    ''' <returns>After Read, return a multi-dimensional array of String.</returns>
    ''' <remarks></remarks>
    Public Property sResponseArray() As String()
        Get
            Return m_sResponseArray
        End Get
        Set(ByVal value As String())
            m_sResponseArray = value
        End Set
    End Property

    ReadOnly Property nResponseArrayIndex() As Integer
        Get
            Return m_nResponseArrayIndex
        End Get
    End Property

    Property bytResponse() As Byte()
        Get
            Return m_bytResponse
        End Get
        Set(ByVal value As Byte())
            m_bytResponse = value
        End Set
    End Property
    ''' <summary>
    '''必要なcCondをコピーする
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Overridable Property cCond() As clsIfCond
        Get
            ' Base getter returns Nothing and the setter discards the value, so a derived class
            ' must override both for a condition to be kept.
            Return Nothing
        End Get
        Set(ByVal value As clsIfCond)
        End Set
    End Property

    Overridable Sub SetCond()

    End Sub
    ''' <summary>
    '''Openning
    ''' </summary>
    ''' <remarks></remarks>
    Overridable Sub Openning()
    End Sub

    ''' <summary>
    '''Closing
    ''' </summary>
    ''' <remarks></remarks>
    Overridable Sub Close()
    End Sub
    ''' <summary>
    '''タイムアウト時間を100sに設定します（テレビCM-CS関連において，）．
    ''' </summary>
    ''' <remarks></remarks>
    Overridable Sub SetTimeout100Sec()
    End Sub
    ''' <summary>
    '''タイムアウト時間をcCond.nTimeOutSecに設定します．
    ''' </summary>
    ''' <remarks></remarks>
    Overridable Sub SetTimeout()
    End Sub
    ''' <summary>
    '''タイムアウト時間を引数に設定します．
    ''' </summary>
    ''' <remarks></remarks>
    Overridable Sub SetTimeout(ByVal nTimeOutSec As Integer)
    End Sub
    ''' <summary>
    '''Command入れてWrite
    ''' </summary>
    ''' <param name="sInCommand"></param>
    ''' <remarks></remarks>
    Overridable Sub SendCommand(ByVal sInCommand As String)
    End Sub
    ''' <summary>
    '''Command入れてWrite(ReadWrite()のみに対応，GPIBにのみ用いるため，Delimは空にしておく)
    ''' </summary>
    ''' <param name="sInCommand"></param>
    ''' <remarks></remarks>
    Overridable Sub SendCommand(ByVal sInCommand As String, ByVal sDelim As String)
    End Sub
    ''' <summary>
    '''Command入れてWrite (BinaryのみIO.Portsに対応)
    ''' </summary>
    ''' <param name="bytBuf"></param>
    ''' <param name="nRecvLength"></param>
    ''' <remarks></remarks>
    Overridable Sub SendCommand(ByVal bytBuf() As Byte, ByVal nRecvLength As Integer)
    End Sub
    Overridable Sub SendCommand_AsyncStart(ByVal sInCommand As String)
    End Sub
    ''' <summary>
    '''読んでResponseになげる
    ''' </summary>
    ''' <remarks></remarks>
    Overridable Sub ReadAscii()
    End Sub
    ''' <summary>
    '''読んでResponseになげる
    ''' </summary>
    ''' <remarks></remarks>
    Overridable Sub ReadBinary()
    End Sub
    ''' <summary>
    '''読んで引数にnCountとして返す
    ''' </summary>
    ''' <remarks></remarks>
    Overridable Sub ReadBinary(ByRef nCount As Integer, ByRef bytRecv() As Byte)
    End Sub
    Overridable Sub ReadBinary_KaraYomi()
    End Sub
    ''' <summary>
    ''' Base version returns the Boolean default, False.
    ''' </summary>
    Overridable Function DataAvailable() As Boolean
    End Function


    ''' <summary>
    ''' Hooks that the read loops call with each chunk and its byte count; these base versions do
    ''' nothing and so never set m_blnRecvFinished.
    ''' </summary>
    Protected Overridable Sub CheckAscii(ByVal sIn As String, ByVal nInCount As Integer)
    End Sub
    Protected Overridable Sub CheckBinary(ByRef bytIn() As Byte, ByVal nInCount As Integer)
    End Sub

End Class
