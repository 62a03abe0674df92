' Drives one GPIB instrument through the NI-488.2 Device class, on top of the shared clsIfCtrl
' base. cCond must be set first, because SetCond and Openning read the GPIB conditions it stores.
' Openning then creates the device that every timeout, send and read call uses. Reads loop until
' the base's CheckAscii or CheckBinary sets m_blnRecvFinished, and enabled service requests arrive
' on the driver's callback thread as evtServiceRequest.
Imports NationalInstruments.NI4882

Public Class clsGpibNiCtrl
    Inherits clsIfCtrl

    ''' <summary>
    ''' Stays Nothing until Openning, so the timeout, send and read methods fail if they are called
    ''' first.
    ''' </summary>
    Private m_cDeviceCtrl As Device
    Private m_cConst As clsGpibNiConst

    Private m_cGpibCond As clsGpibNiCond

    ''' <summary>
    ''' IF条件
    ''' </summary>
    Public Overrides Property cCond() As clsIfCond
        Get
            Return m_cCond
        End Get
        Set(value As clsIfCond)
            m_cCond = value
            ' This is an implicit narrowing conversion, so any value that is not a clsGpibNiCond
            ' fails here with an invalid-cast error.
            m_cGpibCond = value
        End Set
    End Property

    ''' <summary>
    ''' クラスのインスタンス生成時に情報を作る
    ''' </summary>
    Public Sub New()
        m_cConst = New clsGpibNiConst
    End Sub


    ''' <summary>
    ''' Raised inside DeviceServiceRequest_Notify, so handlers run on the driver's callback thread;
    ''' nStatus is the notify status converted to Integer.
    ''' </summary>
    Public Event evtServiceRequest(ByVal sender As Object, ByVal nStatus As Integer)

    ''' <summary>
    ''' ユーザー設定クラスのセット
    ''' </summary>
    Public Overrides Sub SetCond()

        'メッセージ デリミタの設定
        Select Case m_cGpibCond.nDelim
            ' nDelim 0 gives CRLF between messages and LF last, and 1 gives CR for both; any other
            ' value leaves both delimiters unchanged.
            Case 0
                m_sDelim = m_sCRLF
                m_sDelimLast = m_sLF
            Case 1
                m_sDelim = m_sCR
                m_sDelimLast = m_sCR
        End Select
    End Sub

    ''' <summary>
    ''' GPIBを開く
    ''' </summary>
    Public Overrides Sub Openning()

        Try
            'NIのライブラリを使用。Openningと名前がぶつかった。
            m_cDeviceCtrl = New Device(0, CType(m_cGpibCond.nAddress, Byte), 0)
            m_cDeviceCtrl.IOTimeout = m_cGpibCond.nTimeOut
            m_cDeviceCtrl.TerminateReadOnEndOfString = m_cGpibCond.blnTerminateReadOnEndOfString
            m_cDeviceCtrl.EndOfStringCharacter = m_cGpibCond.bytEndOfStringCharacter

            If m_cGpibCond.blnServiceRequest = True Then
                m_cDeviceCtrl.Notify(GpibStatusFlags.DeviceServiceRequest, AddressOf Me.DeviceServiceRequest_Notify, "clsGpibNiCtrl")
            End If
        Catch
            ' Every failure in the Try, whatever its cause, is reported only by the instrument
            ' name.
            Throw New Exception(m_cCond.sInstrumentName & " NOT CONNECT")
        End Try

    End Sub

    Private Sub DeviceServiceRequest_Notify(ByVal sender As Object, ByVal e As NotifyData)

        Try
            ' The serial poll reads the status byte, which lets the instrument release its service
            ' request before subscribers are told.
            m_cDeviceCtrl.SerialPoll()
            RaiseEvent evtServiceRequest(Me, CInt(e.Status))

        Catch ex As System.Exception
            ' Errors are not passed on into the driver's callback thread.
        Finally
            'このコールバック関数は終了すると再起動されるため、フラグは立てる必要がない
            'コールバック関数の待受以降はだれでも実行できる
            e.SetReenableMask(GpibStatusFlags.DeviceServiceRequest)
        End Try
    End Sub

    ''' <summary>
    ''' GPIBを閉じる
    ''' </summary>
    Public Overrides Sub Close()
        If m_cDeviceCtrl IsNot Nothing Then
            m_cDeviceCtrl.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' タイムアウトを変更する
    ''' </summary>
    Public Overrides Sub SetTimeout100Sec()

        'RIGOL 専用書き込み
        m_cDeviceCtrl.IOTimeout = TimeoutValue.T100s

    End Sub

    ''' <summary>
    ''' タイムアウトを変更する
    ''' </summary>
    Public Overrides Sub SetTimeout()

        ' Puts back the configured timeout, for example after SetTimeout100Sec.
        m_cDeviceCtrl.IOTimeout = m_cGpibCond.nTimeOut

    End Sub


    ''' <summary>
    ''' コマンドを送る
    ''' </summary>
    ''' <param name="sInCommand"></param>
    Public Overrides Sub SendCommand(sInCommand As String)


        Try
            m_cDeviceCtrl.Write(sInCommand)
        Catch ex As System.Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' コマンドを送る（byte）
    ''' </summary>
    ''' <param name="nRecvLength"></param>
    Public Overrides Sub SendCommand(bytIn As Byte(), nRecvLength As Integer)
        Try

            m_cDeviceCtrl.Write(bytIn)
        Catch ex As System.Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' ASCIIメッセージに逐次アクセスする
    ''' </summary>
    Public Overrides Sub ReadAscii()
        Dim sWork As String = String.Empty

        m_blnRecvFinished = False
        Try


            ' Each pass hands one non-empty piece to CheckAscii, with its length counted in
            ' characters rather than bytes.
            While m_blnRecvFinished = False
                sWork = m_cDeviceCtrl.ReadString()

                ' Trim strips m_chrNull from both ends only, and a piece made only of it is
                ' skipped.
                sWork = sWork.Trim(m_chrNull)
                If sWork.Length > 0 Then
                    CheckAscii(sWork, sWork.Length)
                End If
            End While

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' データに逐次アクセスする
    ''' </summary>
    Public Overrides Sub ReadBinary()
        m_blnRecvFinished = False
        Try

            While m_blnRecvFinished = False
                ' Each call returns one driver transfer; empty arrays are skipped, and the loop
                ' ends only through CheckBinary or an exception.
                Dim bytRead As Byte() = m_cDeviceCtrl.ReadByteArray()

                '終端判断がないため、終端文字が含まれる場合か長さ0の場合に終了しなければいけないのでは
                '今のままの異常ならば無限ループになる可能性がある これは他のCtrlも同様
                If bytRead.Length > 0 Then
                    CheckBinary(bytRead, bytRead.Length)
                End If
            End While

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
