' Stand-in for NationalInstruments.NI4882 (NI-488.2 GPIB driver library, not served here), with
' only the members MyIfCtrl calls. A Device does not reach a GPIB board: it writes and reads
' through a TCP connection to a host and port on this machine, given by the environment variables
'   NI4882_HOST  host name or address (unset: localhost)
'   NI4882_PORT  TCP port, e.g. the recorder stand-in's port (required)
' so the GPIB interface choice can talk to the recorder stand-in. There is no SRQ line over TCP:
' Notify only registers the callback and SerialPoll returns 0.
Option Explicit On
Option Strict On

Imports System.Net.Sockets

''' <summary>I/O timeout codes, as in NI-488.2 (T10s = 13).</summary>
Public Enum TimeoutValue
    None = 0
    T10us = 1
    T30us = 2
    T100us = 3
    T300us = 4
    T1ms = 5
    T3ms = 6
    T10ms = 7
    T30ms = 8
    T100ms = 9
    T300ms = 10
    T1s = 11
    T3s = 12
    T10s = 13
    T30s = 14
    T100s = 15
    T300s = 16
    T1000s = 17
End Enum

''' <summary>Status bits; only the one MyIfCtrl waits for.</summary>
<Flags> Public Enum GpibStatusFlags
    DeviceServiceRequest = &H800
End Enum

Public Delegate Sub NotifyCallback(ByVal sender As Object, ByVal notifyData As NotifyData)

''' <summary>Handed to a NotifyCallback.</summary>
Public Class NotifyData
    Private m_eStatus As GpibStatusFlags
    Private m_eReenableMask As GpibStatusFlags

    Public Sub New(ByVal eStatus As GpibStatusFlags)
        m_eStatus = eStatus
    End Sub
    Public ReadOnly Property Status() As GpibStatusFlags
        Get
            Return m_eStatus
        End Get
    End Property
    Public Sub SetReenableMask(ByVal mask As GpibStatusFlags)
        m_eReenableMask = mask
    End Sub
End Class

''' <summary>One GPIB device, reached over loopback TCP.</summary>
Public Class Device
    Implements IDisposable

    Private m_cClient As TcpClient
    Private m_cStream As NetworkStream
    Private m_eIOTimeout As TimeoutValue = TimeoutValue.T10s
    Private m_cCallback As NotifyCallback

    Public Sub New(ByVal boardNumber As Integer, ByVal primaryAddress As Byte, ByVal secondaryAddress As Byte)
        Dim sHost As String = Environment.GetEnvironmentVariable("NI4882_HOST")
        If String.IsNullOrEmpty(sHost) Then sHost = "localhost"
        Dim nPort As Integer = Integer.Parse(Environment.GetEnvironmentVariable("NI4882_PORT"))
        m_cClient = New TcpClient(sHost, nPort)
        m_cStream = m_cClient.GetStream()
        Me.IOTimeout = m_eIOTimeout
    End Sub

    Public Property IOTimeout() As TimeoutValue
        Get
            Return m_eIOTimeout
        End Get
        Set(ByVal value As TimeoutValue)
            m_eIOTimeout = value
            ' Code n (>= 1) is 10us * 10^((n-1)/2) * (3 on even n); 0 waits for ever.
            Dim nMs As Integer = 0
            If value <> TimeoutValue.None Then
                nMs = Math.Max(1, CInt(0.01 * Math.Pow(10, (CInt(value) - 1) \ 2) * If(CInt(value) Mod 2 = 0, 3, 1)))
            End If
            m_cStream.ReadTimeout = If(nMs = 0, System.Threading.Timeout.Infinite, nMs)
            m_cStream.WriteTimeout = m_cStream.ReadTimeout
        End Set
    End Property

    Public Property TerminateReadOnEndOfString() As Boolean
    Public Property EndOfStringCharacter() As Byte

    Public Sub Notify(ByVal mask As GpibStatusFlags, ByVal callback As NotifyCallback, ByVal userData As Object)
        m_cCallback = callback
    End Sub

    Public Function SerialPoll() As Byte
        Return 0
    End Function

    Public Sub Write(ByVal data As String)
        Me.Write(System.Text.Encoding.ASCII.GetBytes(data))
    End Sub

    Public Sub Write(ByVal data() As Byte)
        m_cStream.Write(data, 0, data.Length)
    End Sub

    ''' <summary>Returns what one read brings; a closed connection throws.</summary>
    Public Function ReadByteArray() As Byte()
        Dim bytBuf(8191) As Byte
        Dim nCount As Integer = m_cStream.Read(bytBuf, 0, bytBuf.Length)
        If nCount = 0 Then Throw New System.IO.IOException("connection closed")
        ReDim Preserve bytBuf(nCount - 1)
        Return bytBuf
    End Function

    Public Function ReadString() As String
        Return System.Text.Encoding.ASCII.GetString(Me.ReadByteArray())
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_cClient IsNot Nothing Then
            m_cClient.Close()
            m_cClient = Nothing
        End If
    End Sub
End Class
