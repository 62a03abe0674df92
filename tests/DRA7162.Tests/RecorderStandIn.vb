Imports System.IO

''' <summary>
''' Test helper: runs the recorder stand-in (stubs/DraRecorder) as its own process on free
''' loopback ports and ends it on Dispose. nPort(i) is unit i+1's port.
''' </summary>
Public Class RecorderStandIn
    Implements IDisposable

    Private ReadOnly m_cProcess As Process
    Public ReadOnly nPort As New List(Of Integer)

    Public Sub New(Optional ByVal nNumOfUnit As Integer = 1)
        Dim cInfo As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DraRecorder.exe") & """" & String.Concat(Enumerable.Repeat(" 0", nNumOfUnit)))
        cInfo.UseShellExecute = False
        cInfo.RedirectStandardOutput = True
        m_cProcess = Process.Start(cInfo)
        For i As Integer = 1 To nNumOfUnit
            Dim sLine As String = m_cProcess.StandardOutput.ReadLine()
            nPort.Add(CInt(sLine.Substring(sLine.LastIndexOf(":"c) + 1)))
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_cProcess.HasExited Then m_cProcess.Kill()
        m_cProcess.Dispose()
    End Sub

End Class
