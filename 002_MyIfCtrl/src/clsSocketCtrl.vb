' Talks to an instrument over TCP through a TcpClient and its NetworkStream, on top of the shared
' clsIfCtrl base. cCond must be set before SetCond and Openning; Openning pings the host,
' connects, and applies buffer sizes and timeouts. Every later call uses the stream Openning
' obtains. Synchronous reads loop until the base's CheckAscii or CheckBinary sets
' m_blnRecvFinished, and their failures surface as COMMUNICATION_ERROR. The asynchronous path
' chains BeginRead calls through OnAsyncReadComplete, with a one-shot timer whose expiry raises a
' final zero-count evtOnAsyncReadComplete.
Imports System.Net.Sockets
Imports System.Text

Public Class clsSocketCtrl
    Inherits clsIfCtrl

    ''' <summary>
    ''' These are Protected, so derived classes share the connection; Openning assigns the stream
    ''' only after connecting and applying the buffer settings succeed.
    ''' </summary>
    Protected m_cTcpClientCtrl As TcpClient          'TCPクライアント
    Protected m_cNetworkStream As NetworkStream      'ネットワークストリーム

    Private m_cConst As clsSocketConst
    Private m_cSocketCond As clsSocketCond

    Private m_blnAsyncTimeout As Boolean    '非同期 タイムアウト

    '非同期専用のタイマー
    Private WithEvents m_timTimeoutAsync As System.Timers.Timer

    '非同期 想定終了。これを受け取った後のデータはコールバックしない。
    Public Event evtOnAsyncReadComplete(ByVal sender As Object, ByVal nCount As Integer, ByRef bytRecv As Byte(), ByRef blnCancel As Boolean)

    'コールバックデリゲート
    Private callbackAsyncRead As System.AsyncCallback
    Private callbackAsyncWrite As System.AsyncCallback

    '非同期 想定終了フラグがたった状態か
    Private m_blnEnd As Boolean = False

    '非同期 BeginReadがEndReadしたときの値
    Private m_nSize_ReadBinaryAsync As Integer

    ''' <summary>
    ''' クラスのインスタンス生成時に情報を作る
    ''' </summary>
    Public Sub New()
        m_cConst = New clsSocketConst
    End Sub

    ''' <summary>
    ''' IF条件
    ''' </summary>
    Public Overrides Property cCond() As clsIfCond
        Get
            Return m_cCond
        End Get
        Set(value As clsIfCond)
            m_cCond = value
            ' This is an implicit narrowing conversion, so a value that is not a clsSocketCond
            ' fails here at run time.
            m_cSocketCond = value
        End Set
    End Property

    ''' <summary>
    ''' ユーザー設定クラスのセット
    ''' </summary>
    Public Overrides Sub SetCond()
        'ソケットの設定が難しいため、Openning関数内で行う。
        'socketipc.ini内のIP情報が使えないことを防ぐため。

        'メッセージ デリミタの設定
        Select Case m_cSocketCond.nDelim
            ' nDelim 0 gives CRLF with LF last, and 1 gives CR for both; any other value leaves
            ' both delimiters unchanged.
            Case 0
                m_sDelim = m_sCRLF
                m_sDelimLast = m_sLF
            Case 1
                m_sDelim = m_sCR
                m_sDelimLast = m_sCR
        End Select
    End Sub

    ''' <summary>
	''' ソケットを開く
	''' </summary>
    Public Overrides Sub Openning()
        Try
            Dim cPing As System.Net.NetworkInformation.Ping
            cPing = New System.Net.NetworkInformation.Ping
            Dim pingReply As NetworkInformation.PingReply
            ' The host must answer a ping before any connect is tried; a failed reply, or an
            ' exception from Send, ends as NOT_CONNECT_ERROR.
            pingReply = cPing.Send(m_cSocketCond.sHostIP)
            If pingReply.Status = Net.NetworkInformation.IPStatus.Success Then
                cPing.Dispose()
            Else
                cPing.Dispose()
                Throw New Exception
            End If
            '非同期に設定しなければタイムアウトが１０００回数秒くらいの周期で飛んでくる
            m_cTcpClientCtrl = New TcpClient
            m_cTcpClientCtrl.Connect(m_cSocketCond.sHostIP, m_cSocketCond.nPortNumber)

            'バッファのセット
            m_cTcpClientCtrl.SendBufferSize = m_cSocketCond.nSendBufSize
            m_cTcpClientCtrl.ReceiveBufferSize = m_cSocketCond.nRecvBufSize
            'タイムアウトのセット(1だとエラーになった)
            m_cTcpClientCtrl.SendTimeout = m_cSocketCond.nTimeOutSec * 1000
            ' Seconds become milliseconds, so nTimeOutSec 5 gives 5000; the stream below gets the
            ' same values.
            m_cTcpClientCtrl.ReceiveTimeout = m_cSocketCond.nTimeOutSec * 1000

            'NetworkStream の設定
            m_cNetworkStream = m_cTcpClientCtrl.GetStream
            m_cNetworkStream.WriteTimeout = m_cSocketCond.nTimeOutSec * 1000
            m_cNetworkStream.ReadTimeout = m_cSocketCond.nTimeOutSec * 1000

        Catch
            ' Releases a client that was created before the failure, then replaces every error
            ' with NOT_CONNECT_ERROR.
            If m_cTcpClientCtrl IsNot Nothing Then
                m_cTcpClientCtrl.Close()
            End If
            Throw New Exception("NOT_CONNECT_ERROR")
        End Try
    End Sub

    ''' <summary>
    ''' ストリームとソケットを閉じる
    ''' </summary>
    Public Overrides Sub Close()
        ' The stream is checked separately, because a failed connect leaves a client without a
        ' stream. Clearing the client lets Close be called again.
        If m_cTcpClientCtrl IsNot Nothing Then
            If m_cNetworkStream IsNot Nothing Then
                m_cNetworkStream.Close()
                m_cNetworkStream.Dispose()
            End If
            m_cTcpClientCtrl.Close()
            m_cTcpClientCtrl = Nothing
        End If
    End Sub

    ''' <summary>
    ''' タイムアウトを変更する
    ''' </summary>
    Public Overrides Sub SetTimeout()
        'タイムアウトのセット(1だとエラーになった)
        m_cTcpClientCtrl.SendTimeout = m_cSocketCond.nTimeOutSec * 1000
        ' Uses the same seconds-to-milliseconds rule as Openning, and needs the stream that
        ' Openning produced.
        m_cTcpClientCtrl.ReceiveTimeout = m_cSocketCond.nTimeOutSec * 1000

        m_cNetworkStream.WriteTimeout = m_cSocketCond.nTimeOutSec * 1000
        m_cNetworkStream.ReadTimeout = m_cSocketCond.nTimeOutSec * 1000
    End Sub

    ''' <summary>
    ''' タイムアウトを変更する
    ''' </summary>
    Public Overrides Sub SetTimeout(nTimeOutMilliSec As Integer)
        'タイムアウトのセット(1だとエラーになった)
        m_cTcpClientCtrl.SendTimeout = nTimeOutMilliSec
        ' Takes milliseconds as given and applies them to both the client and the stream.
        m_cTcpClientCtrl.ReceiveTimeout = nTimeOutMilliSec

        m_cNetworkStream.WriteTimeout = nTimeOutMilliSec
        m_cNetworkStream.ReadTimeout = nTimeOutMilliSec
    End Sub

    ''' <summary>
    ''' コマンドを送る
    ''' </summary>
    ''' <param name="sInCommand"></param>
    Public Overrides Sub SendCommand(sInCommand As String)
        Dim SendMSG As Byte()

        Try
            'ソケットが生きているか確認
            If m_cNetworkStream.CanWrite = False Then
                Throw New Exception
            End If

            ' Encodes with the base's m_cAscEncode; a stream with CanWrite False, a missing stream
            ' and a failed write all become COMMUNICATION_ERROR.
            SendMSG = m_cAscEncode.GetBytes(sInCommand)

            m_cNetworkStream.Write(SendMSG, 0, SendMSG.Length)

        Catch
            Throw New Exception("COMMUNICATION_ERROR")
        End Try

    End Sub

    ''' <summary>
    ''' ASCIIメッセージに逐次アクセスする
    ''' </summary>
    Public Overrides Sub ReadAscii()
        Dim ReadByte As Byte()
        Dim nRecvLength As Integer = 0
        Dim sWork As String = String.Empty

        m_blnRecvFinished = False

        Try

            ' Ends when CheckAscii sets m_blnRecvFinished. A read timeout or a closed connection
            ' is reported as COMMUNICATION_ERROR.
            While m_blnRecvFinished = False
                ' A fresh zero-filled buffer each pass keeps bytes from the previous read out of
                ' the decoder.
                ReDim ReadByte(m_nByte - 1)
                nRecvLength = m_cNetworkStream.Read(ReadByte, 0, m_nByte)
                If nRecvLength = 0 Then
                    Throw New Exception
                End If

                'ASCIIデータに変換
                sWork = m_cAscEncode.GetString(ReadByte)

                ' GetString decoded the whole buffer, not only nRecvLength bytes, so the unfilled
                ' tail stays in sWork until this Trim. With m_nByte 1024 and 10 bytes received,
                ' 1024 characters are decoded, but CheckAscii still gets 10.
                sWork = sWork.Trim(m_chrNull)

                'CheckAsciiに読み込んだデータ(と取得したバイト数)を送って、
                'CheckAsciiの中で終了チェック、データの追加、空読みのカウントを行う
                If sWork.Length > 0 Then
                    CheckAscii(sWork, nRecvLength)
                End If
            End While


        Catch
            ''通信エラー
            Throw New Exception("COMMUNICATION_ERROR")
        End Try

    End Sub

    ''' <summary>
    ''' データに逐次アクセスする　BYTE
    ''' </summary>
    Public Overrides Sub ReadBinary()
        Dim bytRead As Byte()
        Dim nRecvLength As Integer = 0
        m_blnRecvFinished = False
        Try

            While m_blnRecvFinished = False
                ' CheckBinary gets the full m_nByte array with nRecvLength; only the first
                ' nRecvLength bytes are received data, and the rest are zeros.
                ReDim bytRead(m_nByte - 1)
                nRecvLength = m_cNetworkStream.Read(bytRead, 0, m_nByte)
                If nRecvLength = 0 Then
                    Throw New Exception
                End If

                CheckBinary(bytRead, nRecvLength)
            End While

        Catch ex As Exception
            ''通信エラー
            Throw New Exception("COMMUNICATION_ERROR")
        End Try

    End Sub

    ''' <summary>
    ''' データを一度に取得する　ConfiguratioFileではなくこちらを使用
    ''' </summary>
    ''' <param name="nCount">読み込んだバイト数</param>
    ''' <param name="bytRecv">読み込んだデータを返す</param>
    Public Overrides Sub ReadBinary(ByRef nCount As Integer, ByRef bytRecv As Byte())
        m_blnRecvFinished = False

        Try
            ' Issues a single Read with no loop, returning whatever has arrived, up to m_nByte
            ' bytes.
            ReDim bytRecv(m_nByte - 1)

            'デバイス依存部で実装
            nCount = m_cNetworkStream.Read(bytRecv, 0, m_nByte)

            ' For example, 300 bytes read into 1024 leave bytRecv with 300 elements. When nCount
            ' is 0, the array keeps all m_nByte zero bytes, so callers must go by nCount.
            If nCount > 0 Then
                '確保近読み込みバイトを切り詰める
                ReDim Preserve bytRecv(nCount - 1)
            End If

        Catch ex As Exception
            ''通信エラー
            Throw New Exception("COMMUNICATION_ERROR")
        End Try

    End Sub

    '*****************************************
    '非同期　イベント
    '****************************
    ''' <summary>
    ''' 非同期　　読み込み
    ''' </summary>
    ''' <param name="nSize">非同期読み込み回数</param>
    ''' <param name="nTimeoutIntervalMilliSec">コールバックが終了してしまいタイムアウトになる時間</param>
    Public Sub ReadBinary_AsyncStart(nSize As Integer, nTimeoutIntervalMilliSec As Integer)

        ' Every chained BeginRead reuses this buffer, so nSize must not exceed m_nByte or
        ' BeginRead throws; nothing here catches errors.
        ReDim m_bytResponse(m_nByte - 1)

        '非同期 BeginReadがEndReadしたときの値
        m_nSize_ReadBinaryAsync = nSize

        '非同期 想定終了フラグがたった状態か
        m_blnEnd = False

        'コールバック
        callbackAsyncRead = Nothing
        ' Kept in a field so that OnAsyncReadComplete can reissue BeginRead with the same
        ' delegate.
        callbackAsyncRead = AddressOf OnAsyncReadComplete

        ''***************************************
        ''タイムアウト用タイマー
        m_timTimeoutAsync = New System.Timers.Timer
        ' A one-shot timer raises at most one Elapsed per Start, so the callback restarts it for
        ' every reissued read.
        m_timTimeoutAsync.AutoReset = False
        m_timTimeoutAsync.Interval = nTimeoutIntervalMilliSec
        m_timTimeoutAsync.Start()
        ' ''***************************************

        '非同期読み込み
        m_cNetworkStream.BeginRead(m_bytResponse, 0, nSize, callbackAsyncRead, Nothing)

    End Sub

    ''' <summary>
    ''' 非同期　　読み込み　コールバック関数
    ''' </summary>
    ''' <param name="ar"></param>
    Private Sub OnAsyncReadComplete(ByVal ar As IAsyncResult)

        Dim nCount As Integer
        Dim bytRecv As Byte()

        Dim blnCancel As Boolean = False

        Try


            If m_cNetworkStream Is Nothing Then
                Exit Sub
            End If

            '一度に受信できる情報数は限られるので、受信完了を待つ。
            nCount = m_cNetworkStream.EndRead(ar)

            ' A count of 0 means the connection closed; no read is reissued, and the timer, still
            ' running, later raises the final event.
            If nCount > 0 Then
                '受信完了後、タイマーをとめる
                m_timTimeoutAsync.Stop()

                'タイムアウト以外の原因で下部層が解放されている場合エラーになってしまうため
                '非同期読込みのタイムアウトを使って検出する方法を推奨する

                '受信データをコピーする
                ReDim bytRecv(nCount - 1)
                ' Copies exactly nCount bytes, so handlers get an array of that length while
                ' m_bytResponse is reused for the next read.
                System.Array.Copy(m_bytResponse, 0, bytRecv, 0, nCount)

                'ユーザーに受信データを返す
                RaiseEvent evtOnAsyncReadComplete(Me, nCount, bytRecv, blnCancel)

                ' blnCancel is ByRef, so a handler sets it to mark the expected data as complete;
                ' later data is still read and raised.
                If blnCancel Then

                    '内部フラグは立てる
                    If m_blnEnd = False Then
                        ' m_blnEnd limits this switch to the first cancel: a 500 ms timer, a 1 ms
                        ' stream read timeout, and reads that may fill the whole buffer. For
                        ' example, nSize 100 with m_nByte 4096 reads up to 100 bytes per callback
                        ' before the cancel and up to 4096 after it.
                        m_blnEnd = True

                        'あとはひたすらタイムアウト設定の時間だけ読み込みに時間がかかる。

                        'このタイムアウトの時間は小さいほうがよい。
                        'Flukeのスペアナの場合0.6秒で全ての残っている列？をコールバックしてくる
                        m_timTimeoutAsync.Interval = 500

                        m_cNetworkStream.ReadTimeout = 1
                        'nCountが0だとそれ以降はコールバックしてこない！！

                        ''全ての結果が返ってきている
                        m_nSize_ReadBinaryAsync = m_bytResponse.Length
                    End If

                End If

                'タイマーを再度スタート
                m_timTimeoutAsync.Start()

                '再度非同期読み込み
                m_cNetworkStream.BeginRead(m_bytResponse, 0, m_nSize_ReadBinaryAsync, callbackAsyncRead, Nothing)

            End If

        Catch ex As Exception
            ' Any error ends the chain because no new BeginRead is issued; if the timer is still
            ' running, it then raises the final event.
            callbackAsyncRead = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Runs on a timer thread, apart from the read callbacks, and reports expiry as count 0 with a
    ''' one-element array and blnCancel True; handlers tell a timeout from data by the zero count.
    ''' </summary>
    Private Sub m_timTimeoutAsync_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles m_timTimeoutAsync.Elapsed

        'タイマーが終了した場合手動でコールバック関数を終了させる


        Dim bytRecvFalse(1 - 1) As Byte

        'モードレスなため
        RaiseEvent evtOnAsyncReadComplete(Me, 0, bytRecvFalse, True)

    End Sub

    '*******************************************
    '*** Socket関数の外から呼ぶ関数 ***
    '************************
    ''' <summary>
    ''' 接続を確認
    ''' </summary>
    Public Function CheckIF() As Integer

        ' Returns 0 when the host answers a ping and -1 otherwise, needs no open connection, and
        ' lets exceptions from Send reach the caller.
        Dim cPing As System.Net.NetworkInformation.Ping
        Dim nStatus As Integer = 0

        cPing = New System.Net.NetworkInformation.Ping
        Dim pingReply As NetworkInformation.PingReply

        pingReply = cPing.Send(m_cSocketCond.sHostIP)

        If pingReply.Status = Net.NetworkInformation.IPStatus.Success Then
            cPing.Dispose()
        Else
            cPing.Dispose()
            nStatus = -1
        End If

        Return nStatus

    End Function

End Class
