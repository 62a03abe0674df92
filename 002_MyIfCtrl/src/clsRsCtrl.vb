' Drives an RS-232C instrument through System.IO.Ports.SerialPort. After the cCond setter supplies
' a clsRsCond, SetCond uses clsRsConst to turn its index fields into port settings and picks the
' message delimiter; Openning then opens the port. SendCommand writes text or bytes as given.
' ReadAscii and ReadBinary poll BytesToRead, read up to m_nByte bytes per pass and pass each chunk
' to CheckAscii or CheckBinary until m_blnRecvFinished is set. Read is only called when bytes are
' waiting, so WaitForNextBytes enforces ReadTimeout by throwing TimeoutException after an idle
' gap.
Option Explicit On
Option Strict On

Imports System.IO.Ports
Imports System.Diagnostics

''' <summary>
'''被測定装置類を一元制御するためのクラスです．
''' </summary>
''' <remarks></remarks>
Public Class clsRsCtrl
    Inherits clsIfCtrl

    Protected m_cCommCtrl As SerialPort 'RS-232C
    Protected m_cConst As clsRsConst
    ''' <summary>
    ''' Typed view of the same object held in m_cCond; it is Nothing until the cCond setter runs, so
    ''' calling SetCond earlier throws NullReferenceException.
    ''' </summary>
    Protected m_cRsCond As clsRsCond

    Public Overrides Property cCond() As clsIfCond
        Get
            Return m_cCond
        End Get
        Set(ByVal value As clsIfCond)
            m_cCond = value
            ' CType throws InvalidCastException unless value is a clsRsCond; by then m_cCond has
            ' already been replaced.
            m_cRsCond = CType(value, clsRsCond)
        End Set
    End Property

    Public Sub New()
        m_cConst = New clsRsConst
        m_cCommCtrl = New SerialPort
    End Sub

    Public Sub CheckValidComm(ByRef sPortNames() As String)
        sPortNames = SerialPort.GetPortNames()
    End Sub
    Public Overrides Sub SetCond()
        With m_cCommCtrl
            .PortName = m_cRsCond.sPortName
            ' Index to string to number: nBaudRate 3 gives "9600" and then a BaudRate of 9600.
            .BaudRate = m_cConst.GetBaudRateValue(m_cRsCond.nBaudRate)
            .DataBits = m_cConst.GetLengthValue(m_cRsCond.nLength)
            'Parenty
            Select Case m_cRsCond.nParity
                Case 0
                    .Parity = Parity.None
                Case 1
                    .Parity = Parity.Odd
                Case 2
                    .Parity = Parity.Even
            End Select
            'StopBit
            Select Case m_cRsCond.nStopBit
                Case 0
                    .StopBits = StopBits.One
                Case 1
                    .StopBits = StopBits.OnePointFive
                Case 2
                    .StopBits = StopBits.Two
            End Select
            'FlowCtrl
            Select Case m_cRsCond.nFlowCtrl
                Case 0
                    .Handshake = Handshake.None
                Case 1
                    .Handshake = Handshake.XOnXOff
                Case 2
                    .Handshake = Handshake.RequestToSend
                Case 3
                    .Handshake = Handshake.RequestToSendXOnXOff
            End Select
            'Timeout
            Call ResetSerialPortTimeout()
            .ReadBufferSize = 2048
            .WriteBufferSize = 2048
            .DtrEnable = False


        End With
        ' 0 (CR/LF) sets the delimiter to CRLF with LF as its last character; 1 (CR) uses CR for
        ' both; other values keep the previous delimiter.
        Select Case m_cRsCond.nDelim
            Case 0
                m_sDelim = Me.m_sCRLF
                m_sDelimLast = Me.m_sLF
            Case 1
                m_sDelim = Me.m_sCR
                m_sDelimLast = Me.m_sCR
        End Select
    End Sub
    ''' <summary>
    ''' Seconds to milliseconds for both directions: 5 gives 5000 ms. ResetSerialPortTimeout
    ''' restores the condition's value.
    ''' </summary>
    Public Sub SetSerialPortTimeout(ByVal nTimeoutSec As Integer)
        m_cCommCtrl.ReadTimeout = nTimeoutSec * 1000
        m_cCommCtrl.WriteTimeout = nTimeoutSec * 1000
    End Sub
    Public Sub ResetSerialPortTimeout()
        m_cCommCtrl.ReadTimeout = m_cRsCond.nTimeOutSs * 1000
        m_cCommCtrl.WriteTimeout = m_cRsCond.nTimeOutSs * 1000

    End Sub
    Public Overrides Sub Openning()
        Try
            ' Opens only when closed, so a repeated call is harmless. Any failure is rethrown as a
            ' new Exception whose message carries only the instrument name.
            If m_cCommCtrl.IsOpen = False Then m_cCommCtrl.Open()
        Catch
            Throw New Exception(m_cCond.sInstrumentName & " NOT CONNECT")
        End Try
    End Sub
    Public Overrides Sub Close()
        If m_cCommCtrl.IsOpen = True Then
            m_cCommCtrl.Close()
        End If
    End Sub
    Public Overrides Sub SendCommand(ByVal sInCommand As String)
        Try
            ' Writes the string as given, with no delimiter appended, so callers include it in
            ' sInCommand.
            m_cCommCtrl.Write(sInCommand)
        Catch
            Throw
        End Try
    End Sub
    Public Overrides Sub SendCommand(ByVal bytIn() As Byte, ByVal nRecvLength As Integer)
        Try
            ' Writes bytes 0 to nRecvLength - 1 of bytIn; a count larger than the array throws
            ' ArgumentException.
            m_cCommCtrl.Write(bytIn, 0, nRecvLength)
        Catch
            Throw
        End Try
    End Sub
    Public Overrides Sub ReadAscii()
        Dim sRes As String = String.Empty
        Dim nRecvCount As Integer = 0
        Dim bytBuf() As Byte
        Dim swWait As Stopwatch = Stopwatch.StartNew()
        m_blnRecvFinished = False

        Try
            Do Until m_blnRecvFinished = True
                ' Read runs only when bytes are waiting; a wait longer than ReadTimeout without
                ' new bytes throws TimeoutException. The loop ends when CheckAscii sets
                ' m_blnRecvFinished or an exception escapes.
                If m_cCommCtrl.BytesToRead > 0 Then
                    swWait.Restart()
                    ' A fresh zero-filled buffer is allocated on every pass, so no bytes carry
                    ' over from the previous chunk.
                    ReDim bytBuf(m_nByte - 1)
                    nRecvCount = m_cCommCtrl.Read(bytBuf, 0, m_nByte)
                    ' Decodes the whole buffer, not just nRecvCount bytes, and trims the zero
                    ' padding: 3 bytes received leave 8189 nulls, which Trim removes.
                    sRes = m_cAscEncode.GetString(bytBuf).Trim(m_chrNull)
                    CheckAscii(sRes, nRecvCount)
                Else
                    WaitForNextBytes(swWait)
                End If
            Loop
        Catch
            Throw
        End Try

    End Sub

    Public Overrides Sub ReadBinary()
        Dim bytBuf() As Byte
        Dim nRecvCount As Integer = 0
        Dim swWait As Stopwatch = Stopwatch.StartNew()
        m_blnRecvFinished = False

        Try
            Do While m_blnRecvFinished = False
                If m_cCommCtrl.BytesToRead > 0 Then
                    swWait.Restart()
                    ReDim bytBuf(m_nByte - 1)
                    nRecvCount = m_cCommCtrl.Read(bytBuf, 0, m_nByte)
                    ' CheckBinary gets the full buffer; only the first nRecvCount bytes hold data.
                    CheckBinary(bytBuf, nRecvCount)
                Else
                    WaitForNextBytes(swWait)
                End If
            Loop
        Catch
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Called while no bytes are waiting: throws TimeoutException once swWait has run for
    ''' ReadTimeout since the last bytes came, else waits 1 ms.
    ''' </summary>
    Protected Sub WaitForNextBytes(ByVal swWait As Stopwatch)
        ' InfiniteTimeout (-1) turns the check off. swWait is restarted whenever bytes arrive, so
        ' with ReadTimeout 5000 only a 5 s gap with no data throws, however long the whole reply
        ' takes.
        If m_cCommCtrl.ReadTimeout <> SerialPort.InfiniteTimeout AndAlso swWait.ElapsedMilliseconds >= m_cCommCtrl.ReadTimeout Then
            Throw New TimeoutException()
        End If
        System.Threading.Thread.Sleep(1)
    End Sub

End Class
