' Drives a dial-up modem over a serial port and reports progress through events. Openning opens
' the port, dials through ConnectModem with a limited number of attempts and a cancellable wait
' between them, and can then send ESC+ON. Close hangs up only if a connection was made, then
' closes the port. ReadAscii_ForModem reads bytes from the port and passes them to
' CheckAscii_ForModem, which splits them into response lines. It sets m_blnRecvFinished once a
' line holds a result word whose flag is on. The response buffer, array index and finished flag
' stay in the fields between chunks and between calls.
Imports System.IO.Ports
Imports System.Threading
Imports NationalInstruments.NI4882

Partial Public Class clsModemCtrl
    Inherits clsRsCtrl
    Protected m_cModemCond As clsModemCond
    ''' <summary>
    ''' Set True only after ConnectModem returns 0; Close reads it to decide whether to hang up
    ''' before closing the port.
    ''' </summary>
    Private m_blnConnectModem As Boolean = False
    ''' <summary>
    ''' These flags default to True, so with no other assignment a line containing CONNECT, NO
    ''' CARRIER, OK or NG ends a read.
    ''' </summary>
    Private m_blnResultCONNECT As Boolean = True
    Private m_blnResultOK As Boolean = True
    Private m_blnResultNG As Boolean = True
    Private m_blnResultNO_CARRIER As Boolean = True

    Public Overrides Property cCond() As clsIfCond
        Get
            Return m_cCond
        End Get
        Set(ByVal value As clsIfCond)
            m_cCond = value
            ' The cast throws InvalidCastException for any other clsIfCond type, and m_cRsCond is
            ' then taken from the modem condition's serial settings.
            m_cModemCond = CType(value, clsModemCond)
            m_cRsCond = m_cModemCond.cRsCond
        End Set
    End Property


    Sub New()
        m_cConst = New clsRsConst
        m_cCommCtrl = New System.IO.Ports.SerialPort
    End Sub

#Region "定義されたイベント"
    '定義されたイベント
    Event evtEndOpenRs(ByVal sender As Object)
    Event evtEndConnectModem(ByVal sender As Object)
    Event evtTickDialWait(ByVal sender As Object, ByVal nDialWaitProgressSec As Integer, ByRef blnCancel As Boolean)
    Event evtMessageWithCancel(ByVal sender As Object, ByVal sMsg1 As String, ByVal sMsg2 As String, ByRef blnCancel As Boolean)
    Event evtMessage(ByVal sender As Object, ByVal sMsg1 As String, ByVal sMsg2 As String)
    Event evtMessageWithCount(ByVal sender As Object, ByVal sMsg1 As String, ByVal sMsg2 As String, ByVal nRetConnect As Integer)
    Event evtEndCloseRs(ByVal sender As Object)
    Event evtEndDisconnectModem(ByVal sender As Object)
#End Region

    Public Overrides Sub Openning()
        ' Attempt number passed to ConnectModem; it starts at 1 and is compared with nNumOfDial
        ' after each failure.
        Dim i_nRetConnect As Integer = 1
        Dim i_nDialWaitSec As Integer
        Dim i_nEscSndWaitSec As Integer
        Dim i_blnCancel As Boolean
        Dim sOut As String = String.Empty

        ' Cleared first so a failed Openning does not leave an earlier connection flag for Close
        ' to act on.
        m_blnConnectModem = False

        Try
            '通信_OPEN
            If Not m_cCommCtrl.IsOpen Then
                m_cCommCtrl.Open()
            End If
            RaiseEvent evtEndOpenRs(Me)

            '通信_Timeoutセット
            SetSerialPortTimeout(m_cModemCond.nDialTimeOutSec)

            ' モデム接続
            Do
                ' For example, with nNumOfDial = 3, failures on attempts 1 and 2 raise the counter
                ' to 2 and 3 and wait before redialing. A third failure makes it 4, which is more
                ' than 3, so the method throws and the Catch reports NOT CONNECT.
                If ConnectModem(i_nRetConnect, sOut) = 0 Then
                    RaiseEvent evtEndConnectModem(Me)
                    RaiseEvent evtMessage(Me, "接続しました。", "Tel:" & m_cModemCond.sTelNo)
                    m_blnConnectModem = True
                    Exit Do
                Else
                    i_nRetConnect = i_nRetConnect + 1
                    If i_nRetConnect > m_cModemCond.nNumOfDial Then
                        RaiseEvent evtMessage(Me, "接続できませんでした。", "Tel:" & m_cModemCond.sTelNo)
                        Throw New Exception
                    End If
                    ' The wait counts whole seconds. With nDialWaitSec = 5 it sleeps six times
                    ' until the count reaches 6, then redials. The handler can set blnCancel ByRef
                    ' at any tick, which ends both loops.
                    i_nDialWaitSec = 0
                    RaiseEvent evtMessageWithCancel(Me, "ダイアル待機中", i_nDialWaitSec.ToString & "/" & m_cModemCond.nDialWaitSec.ToString & "(Sec.)", i_blnCancel)
                    If i_blnCancel Then
                        Exit Do
                    Else
                        Do
                            Thread.Sleep(1000)
                            i_nDialWaitSec = i_nDialWaitSec + 1
                            If i_nDialWaitSec > m_cModemCond.nDialWaitSec Then
                                RaiseEvent evtMessage(Me, "再ダイアル中", "Tel:" & m_cModemCond.sTelNo)
                                Exit Do
                            Else
                                RaiseEvent evtMessageWithCancel(Me, "ダイアル待機中", i_nDialWaitSec.ToString & "/" & m_cModemCond.nDialWaitSec.ToString & "(Sec.)", i_blnCancel)
                            End If
                        Loop Until i_blnCancel
                    End If
                End If
            Loop Until i_blnCancel

            ' 通信タイムアウトを戻す
            ResetSerialPortTimeout()

            ' ESC+ON is sent only after a successful connection. The response buffer and index are
            ' reset first, and the method then sleeps nEscOnOffWaitTimeSec + 1 seconds without
            ' reading any reply.
            If m_blnConnectModem AndAlso m_cModemCond.blnEscOnOff Then
                m_sResponse = String.Empty
                m_nResponseArrayIndex = 0
                RaiseEvent evtMessage(Me, "ESC+ON 送信", String.Empty)
                Dim SndStr As String = Convert.ToChar(27).ToString & "ON" & m_sCRLF
                m_cCommCtrl.Write(SndStr)
                Do
                    Thread.Sleep(1000)
                    i_nEscSndWaitSec = i_nEscSndWaitSec + 1
                    If i_nEscSndWaitSec > m_cModemCond.nEscOnOffWaitTimeSec Then
                        Exit Do
                    Else
                        RaiseEvent evtMessage(Me, "ESC+ON 送信後待機中", i_nEscSndWaitSec.ToString & "/" & m_cModemCond.nEscOnOffWaitTimeSec.ToString & "(Sec.)")
                    End If
                Loop
            End If

            ' Cancellation is checked only after the timeout is restored, so a cancelled dial
            ' still resets the port timeout.
            If i_blnCancel Then
                Throw New Exception("CANCEL")
            End If

        Catch ex As Exception
            ' The Catch keeps the CANCEL message. Every other failure, including reaching the dial
            ' limit, becomes "<instrument> NOT CONNECT", and the original exception is not passed
            ' on.
            If ex.Message = "CANCEL" Then
                Throw New Exception("CANCEL")
            Else
                Throw New Exception(m_cCond.sInstrumentName & " NOT CONNECT")
            End If
        End Try

    End Sub

    Public Overrides Sub Close()
        If Not m_cCommCtrl Is Nothing Then
            If m_cCommCtrl.IsOpen Then
                ' モデム終話
                If m_blnConnectModem Then
                    DisconnectModem()
                    RaiseEvent evtEndDisconnectModem(Me)
                End If
                m_cCommCtrl.Close()
                RaiseEvent evtEndCloseRs(Me)
            End If
        End If
    End Sub

    ' オーバーライド：SendCommand
    Public Overrides Sub SendCommand(ByVal sInCommand As String)
        Try
            ' Writes the text unchanged; no line terminator is added here.
            m_cCommCtrl.Write(sInCommand)
        Catch
            Throw
        End Try
    End Sub

    Private Sub ReadAscii_ForModem()
        Dim tmpByte() As Byte
        Dim sIn As String = String.Empty
        Dim nInCount As Integer = 0
        Dim swWait As Stopwatch = Stopwatch.StartNew()
        m_blnRecvFinished = False

        Try
            ' The loop runs until a result line sets m_blnRecvFinished; a wait longer than
            ' ReadTimeout without new bytes throws TimeoutException.
            Do Until m_blnRecvFinished = True
                If m_cCommCtrl.BytesToRead > 0 Then
                    swWait.Restart()
                    ' Each chunk uses a fresh buffer of m_nByte bytes, and nInCount holds how many
                    ' were actually filled.
                    ReDim tmpByte(m_nByte - 1)
                    nInCount = m_cCommCtrl.Read(tmpByte, 0, m_nByte)
                    sIn = m_cAscEncode.GetString(tmpByte).Trim(m_chrNull)
                    CheckAscii_ForModem(sIn, nInCount)
                Else
                    WaitForNextBytes(swWait)
                End If
            Loop
        Catch
            Throw
        End Try
    End Sub

    Private Sub CheckAscii_ForModem(ByVal sIn As String, ByVal nInCount As Integer)
        Dim i As Integer
        Dim s As String

        ' Walks one character per byte read, so it relies on the decoded string lining up with the
        ' byte count.
        For i = 0 To nInCount - 1
            s = sIn.Substring(i, 1)

            ' Each delimiter stores the current line at the next array slot and advances the
            ' index, even for an empty line, so blank lines also use up slots.
            If s = m_sDelimLast Then
                '最終Delimiter設定値と同じときは
                m_sResponseArray(m_nResponseArrayIndex) = m_sResponse

                If m_sResponse.Length > 0 Then
                    ' Matching is by substring, in this order, so a line such as "CONNECT 9600"
                    ' ends the read as CONNECT before the later words are tested.
                    If m_sResponse.IndexOf("CONNECT") <> -1 Then
                        If m_blnResultCONNECT Then
                            m_blnRecvFinished = True
                        End If
                    ElseIf m_sResponse.IndexOf("NO CARRIER") <> -1 Then
                        If m_blnResultNO_CARRIER Then
                            m_blnRecvFinished = True
                        End If
                    ElseIf m_sResponse.IndexOf("OK") <> -1 Then
                        If m_blnResultOK Then
                            m_blnRecvFinished = True
                        End If
                    ElseIf m_sResponse.IndexOf("NG") <> -1 Then
                        If m_blnResultNG Then
                            m_blnRecvFinished = True
                        End If
                    End If
                End If
                m_sResponse = String.Empty
                m_nResponseArrayIndex += 1
            Else
                ' Any character other than the last delimiter is appended, including other
                ' delimiter characters such as a CR, which stays in the line; the substring checks
                ' still find the result word.
                m_sResponse += s
            End If
        Next
    End Sub


End Class
