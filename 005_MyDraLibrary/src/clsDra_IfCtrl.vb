' Adapts three MyIfCtrl controllers (socket, NI GPIB and CONTEC GPIB) so that received data is
' judged complete by a shared clsDra_CheckRecv. Openning creates a fresh checker carrying the
' last-delimiter string. SendCommand resets the response text and array index, then sends the
' command with m_sDelim appended. The overridden CheckAscii and CheckBinary hooks pass base fields
' ByRef to the checker, which accumulates into them and sets m_blnRecvFinished when a reply is
' complete. Openning must run before any send, because m_cCheckRecv is Nothing until then.
Imports MyIfCtrl
Public Class clsDra_SOCKET
    Inherits clsSocketCtrl
    Private m_cCheckRecv As clsDra_CheckRecv
    Public Sub New()
        ReDim m_sngResponseArray(0)
        ReDim m_sResponseArray(0)
    End Sub
    Public Overrides Sub Openning()
        ' A new checker is built on every open so it takes the current m_sDelimLast; later changes
        ' to that field reach the checker only after the next Openning.
        m_cCheckRecv = Nothing
        m_cCheckRecv = New clsDra_CheckRecv
        m_cCheckRecv.sDelimLast = m_sDelimLast
        MyBase.Openning()
    End Sub
    Public Overrides Sub SendCommand(ByVal sInCommand As String)
        m_nResponse = 0
        ' Clearing the accumulated text and index before sending keeps a reply from appending to
        ' the previous one.
        m_cCheckRecv.SetInit_ResponseParam(m_sResponse, m_nResponseArrayIndex)
        m_sCommand = sInCommand & m_sDelim
        MyBase.SendCommand(m_sCommand)
    End Sub
    Public Overrides Sub SendCommand_AsyncStart(ByVal sInCommand As String)
        m_nResponse = 0
        m_cCheckRecv.SetInit_ResponseParam(m_sResponse, m_nResponseArrayIndex)
        m_sCommand = sInCommand & m_sDelim
        MyBase.SendCommand_AsyncStart(m_sCommand)
    End Sub

    Protected Overrides Sub CheckAscii(ByVal sIn As String, ByVal nInCount As Integer)
        m_cCheckRecv.CheckAscii(sIn, nInCount, m_sResponse, m_nResponseArrayIndex, m_sResponseArray, m_blnRecvFinished)
    End Sub
    Protected Overrides Sub CheckBinary(ByRef bytIn() As Byte, ByVal nInCount As Integer)
        m_cCheckRecv.CheckBinary(bytIn, nInCount, m_nResponse, m_bytResponse, m_blnRecvFinished)
    End Sub
End Class

Public Class clsDra_GPIB_NI
    Inherits clsGpibNiCtrl
    Private m_cCheckRecv As clsDra_CheckRecv
    Public Sub New()
        ReDim m_sngResponseArray(0)
        ReDim m_sResponseArray(0)
    End Sub

    Public Overrides Sub Openning()
        m_cCheckRecv = Nothing
        m_cCheckRecv = New clsDra_CheckRecv
        m_cCheckRecv.sDelimLast = m_sDelimLast
        MyBase.Openning()
    End Sub
    Public Overrides Sub SendCommand(sInCommand As String)
        m_nResponse = 0
        m_cCheckRecv.SetInit_ResponseParam(m_sResponse, m_nResponseArrayIndex)
        m_sCommand = sInCommand & m_sDelim
        MyBase.SendCommand(m_sCommand)
    End Sub

    Protected Overrides Sub CheckAscii(ByVal sIn As String, ByVal nInCount As Integer)
        m_cCheckRecv.CheckAscii(sIn, nInCount, m_sResponse, m_nResponseArrayIndex, m_sResponseArray, m_blnRecvFinished)
    End Sub
    Protected Overrides Sub CheckBinary(ByRef bytIn() As Byte, ByVal nInCount As Integer)
        m_cCheckRecv.CheckBinary(bytIn, nInCount, m_nResponse, m_bytResponse, m_blnRecvFinished)
    End Sub
End Class

Public Class clsDra_GPIB_CONTEC
    Inherits clsGpibContecCtrl
    Private m_cCheckRecv As clsDra_CheckRecv

    Public Sub New()
        ' This variant sizes the response arrays at 1001 elements; clsDra_CheckRecv.CheckAscii
        ' writes only element 0.
        ReDim m_sngResponseArray(1000)
        ReDim m_sResponseArray(1000)
    End Sub
    Public Overrides Sub Openning()
        m_cCheckRecv = Nothing
        m_cCheckRecv = New clsDra_CheckRecv
        m_cCheckRecv.sDelimLast = m_sDelimLast
        MyBase.Openning()
    End Sub

    Public Overrides Sub SendCommand(ByVal sInCommand As String)
        ' Unlike the other two classes, this one does not clear m_nResponse here and has no
        ' CheckBinary override.
        m_cCheckRecv.SetInit_ResponseParam(m_sResponse, m_nResponseArrayIndex)
        m_sCommand = sInCommand & m_sDelim
        MyBase.SendCommand(m_sCommand)
    End Sub

    Protected Overrides Sub CheckAscii(ByVal sIn As String, ByVal nInCount As Integer)
        m_cCheckRecv.CheckAscii(sIn, nInCount, m_sResponse, m_nResponseArrayIndex, m_sResponseArray, m_blnRecvFinished)
    End Sub
End Class

Public Class clsDra_CheckRecv
    Protected m_sDelimLast As String

    Protected Friend WriteOnly Property sDelimLast() As String
        Set(ByVal value As String)
            m_sDelimLast = value
        End Set
    End Property

    Protected Friend Sub SetInit_ResponseParam(ByRef sResponse As String, ByRef nResponseArrayIndex As Integer)
        sResponse = String.Empty
        nResponseArrayIndex = 0
    End Sub

    Protected Friend Overridable Sub CheckAscii(ByVal sIn As String, ByVal nInCount As Integer, _
                                      ByRef sResponse As String, ByRef nResponseArrayIndex As Integer, _
                                      ByRef sResponseArray() As String, ByRef blnRecvFinished As Boolean)
        ' Text accumulates across chunks until the last character of a chunk equals m_sDelimLast;
        ' only one character is compared, so a longer m_sDelimLast never matches.
        If nInCount > 0 Then
            sResponse &= sIn
            If CStr(sIn(nInCount - 1)) = m_sDelimLast Then
                Try
                    ' Stores the reply without its final two characters, so "ABC" followed by a
                    ' two-character terminator becomes "ABC". A reply shorter than two characters
                    ' throws, yet the Finally still marks reception finished.
                    sResponseArray(0) = sResponse.Substring(0, sResponse.Length - 2)
                Catch
                    Throw
                Finally
                    blnRecvFinished = True
                End Try
            End If
        End If
    End Sub

    Protected Friend Overridable Sub CheckBinary(ByRef bytIn As Byte(), ByVal nInCount As Integer, _
                                       ByRef nResponse As Integer, ByRef bytResponse() As Byte, ByRef blnRecvFinished As Boolean)
        If nInCount > 0 Then
            Try
                ' bytResponse must already be sized to the expected reply. Chunks are appended at
                ' nResponse, and reception ends exactly when the array is full; a chunk that would
                ' overrun it throws.
                Array.Copy(bytIn, 0, bytResponse, nResponse, nInCount)
                nResponse += nInCount
                If nResponse = bytResponse.Length Then
                    blnRecvFinished = True
                End If
            Catch
                Throw
            End Try
        End If
    End Sub

End Class
