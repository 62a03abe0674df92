' STAND-IN: this program stands in for the recorder device (DRA-162B) that the program reaches
' over LAN (clsSocketCtrl) or, through the NI-488.2 stand-in, over GPIB. One unit per port:
'   mono DraRecorder.exe [-v] PORT [PORT...]     (port 0 picks a free port; -v logs commands)
' Commands end with CR LF or CR; answers end with the delimiter the command came with.
' Inputs are simulated (clsDraUnit.GetCount); the external trigger input (ETG) sees the trigger of
' any other unit of this process, else a pulse every 5 s.
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Module modDraRecorder
    Private m_blnLog As Boolean
    Private m_lstPort As New List(Of Integer)

    Function Main(ByVal args() As String) As Integer
        Dim nUnit As Integer = 0
        For Each s As String In args
            If s = "-v" Then
                m_blnLog = True
            Else
                Dim nPort As Integer
                If Not Integer.TryParse(s, nPort) OrElse nPort < 0 OrElse nPort > 65535 Then nUnit = 0 : Exit For
                nUnit += 1
                Dim cUnit As New clsDraUnit(nUnit)
                AddHandler cUnit.evtIpPort, AddressOf OnIpPort
                Listen(cUnit, nUnit, nPort)
            End If
        Next
        If nUnit = 0 Then
            Console.Error.WriteLine("usage: mono DraRecorder.exe [-v] PORT [PORT...]   (one recorder unit per port)")
            Return 1
        End If
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

    ''' <summary>
    ''' Listens on 127.0.0.1:nPort for the unit and serves each connection on its own thread.
    ''' </summary>
    Private Sub Listen(ByVal cUnit As clsDraUnit, ByVal nUnit As Integer, ByVal nPort As Integer)
        Dim cListener As New TcpListener(IPAddress.Loopback, nPort)
        cListener.Start()
        nPort = CType(cListener.LocalEndpoint, IPEndPoint).Port
        SyncLock m_lstPort
            m_lstPort.Add(nPort)
        End SyncLock
        Console.WriteLine("DRA stand-in unit " & nUnit & " listening on 127.0.0.1:" & nPort)
        Dim th As New Thread(Sub()
                                 Do
                                     Dim cSession As New clsSession(cListener.AcceptTcpClient(), cUnit, nPort)
                                     Dim thS As New Thread(AddressOf cSession.Run) With {.IsBackground = True}
                                     thS.Start()
                                 Loop
                             End Sub) With {.IsBackground = True}
        th.Start()
    End Sub

    ''' <summary>
    ''' Z-IPPORT-SET: the unit is reachable at the new port too (on this machine the address stays loopback).
    ''' </summary>
    Private Sub OnIpPort(ByVal sender As Object, ByVal sIP As String, ByVal nPort As Integer)
        SyncLock m_lstPort
            If m_lstPort.Contains(nPort) Then Exit Sub
        End SyncLock
        Console.WriteLine("Z-IPPORT-SET " & sIP & "/" & nPort)
        Try
            Listen(CType(sender, clsDraUnit), CType(sender, clsDraUnit).nUnit, nPort)
        Catch ex As Exception
            Console.WriteLine("port " & nPort & ": " & ex.Message)
        End Try
    End Sub

    Friend Sub Log(ByVal nPort As Integer, ByVal s As String)
        If m_blnLog Then Console.WriteLine(nPort & " " & s)
    End Sub
End Module

''' <summary>
''' One client connection: reads command lines, writes answers, and streams FDT scans until HLT.
''' </summary>
Friend Class clsSession
    Private m_cClient As TcpClient
    Private m_cStream As NetworkStream
    Private m_cUnit As clsDraUnit
    Private m_nPort As Integer
    Private m_sDelim As String = vbCrLf
    Private m_thFdt As Thread
    Private m_blnFdt As Boolean

    Public Sub New(ByVal cClient As TcpClient, ByVal cUnit As clsDraUnit, ByVal nPort As Integer)
        m_cClient = cClient : m_cStream = cClient.GetStream() : m_cUnit = cUnit : m_nPort = nPort
    End Sub

    Public Sub Run()
        Dim byt(8191) As Byte
        Dim sb As New StringBuilder
        Try
            Do
                Dim n As Integer = m_cStream.Read(byt, 0, byt.Length)
                If n <= 0 Then Exit Do
                sb.Append(Encoding.ASCII.GetString(byt, 0, n))
                Do
                    Dim s As String = sb.ToString()
                    Dim i As Integer = s.IndexOfAny({ControlChars.Cr, ControlChars.Lf})
                    If i < 0 Then Exit Do
                    Dim nLen As Integer = If(s(i) = ControlChars.Cr AndAlso i + 1 < s.Length AndAlso s(i + 1) = ControlChars.Lf, 2, 1)
                    sb.Remove(0, i + nLen)
                    If s.Substring(0, i).Trim() <> String.Empty Then
                        m_sDelim = s.Substring(i, nLen)
                        Answer(s.Substring(0, i).Trim().ToUpperInvariant())
                    End If
                Loop
            Loop
        Catch ex As Exception
            Log(m_nPort, "connection: " & ex.Message)
        Finally
            StopFdt()
            m_cClient.Close()
        End Try
    End Sub

    Private Sub Answer(ByVal sCmd As String)
        Log(m_nPort, "< " & sCmd)
        If sCmd.StartsWith("HLT") OrElse sCmd = "STP" Then StopFdt()
        If sCmd = "FDT" Then
            Dim lstCh As List(Of Integer) = m_cUnit.GetSel()
            If lstCh.Count > 0 AndAlso Not m_blnFdt Then
                m_blnFdt = True
                m_thFdt = New Thread(Sub() StreamFdt(lstCh)) With {.IsBackground = True}
                m_thFdt.Start()
                Exit Sub
            End If
            sCmd = "FDT ?"      '選択ch無し→エラー応答
        End If
        Dim o As Object = m_cUnit.Execute(sCmd)
        If TypeOf o Is String Then
            Log(m_nPort, "> " & CStr(o))
            Write(Encoding.ASCII.GetBytes(CStr(o) & m_sDelim))
        Else
            Log(m_nPort, "> " & CType(o, Byte()).Length & " bytes")
            Write(CType(o, Byte()))
        End If
    End Sub

    Private Sub Write(ByVal byt() As Byte)
        SyncLock m_cStream
            m_cStream.Write(byt, 0, byt.Length)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Free run: sends every scan as it falls due on the unit's clock, in batches.
    ''' </summary>
    Private Sub StreamFdt(ByVal lstCh As List(Of Integer))
        Dim dblT0 As Double = clsDraUnit.GetTime()
        Dim nNext As Long = 0
        Try
            While m_blnFdt
                Dim byt() As Byte = m_cUnit.GetScans(lstCh, dblT0, nNext, 20000)
                If byt.Length > 0 AndAlso m_blnFdt Then Write(byt)
                Thread.Sleep(10)
            End While
        Catch ex As Exception
            Log(m_nPort, "FDT: " & ex.Message)
        End Try
    End Sub

    Private Sub StopFdt()
        m_blnFdt = False
        If m_thFdt IsNot Nothing Then m_thFdt.Join() : m_thFdt = Nothing
    End Sub
End Class
