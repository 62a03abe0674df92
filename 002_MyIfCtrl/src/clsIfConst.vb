Option Explicit On
Option Strict Off

''' <summary>
''' 測定装置類の定数を設定するためのクラスです。
''' </summary>
''' <remarks></remarks>
Public Class clsIfConst
    Implements System.IDisposable

    ''' <summary>
    ''' Nothing here holds unmanaged resources. Dispose only records the state and skips
    ''' finalization, and repeated calls do nothing.
    ''' </summary>
    Protected m_blnDisposed As Boolean  '廃棄しているか

    Public Sub New()
        m_blnDisposed = False
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub
    ''' <summary>
    '''This constant is related to GetIfTypeString and GetIfTypeNumber.
    ''' </summary>
    ''' <remarks></remarks>
    Public Enum eIfType
        ''' <summary>
        ''' Values 0 to 5 are the interface codes used by the Get*IfNumber mappers. nCount is the
        ''' number of real types. nEmpty lies outside them, so GetIfTypeString returns an empty
        ''' string for it.
        ''' </summary>
        nUsb = 0
        nGpibNi = 1
        nGpibContec = 2
        nRs232c = 3
        nModem = 4
        nSocket = 5
        nCount = 6
        nEmpty = -1
    End Enum

    Public Enum eDelim
        ''' <summary>
        ''' These delimiter codes are shared with m_nDelim; clsRsCtrl.SetCond turns 0 into CR LF and
        ''' 1 into CR.
        ''' </summary>
        nCrLf = 0
        nCr = 1
        nCount = 2
    End Enum

    Public Enum eConnectTimeoutLimit
        ''' <summary>
        ''' Bounds in seconds for a link's connect timeout; the SetInit default of 30 lies inside.
        ''' </summary>
        nUpper = 60
        nLower = 1
    End Enum

    Public Enum eTimeoutLimit
        ''' <summary>
        ''' Bounds in seconds for the I/O timeout.
        ''' </summary>
        nUpper = 30
        nLower = 1
    End Enum

    Public Enum eNConnect
        ''' <summary>
        ''' Bounds for the connect count.
        ''' </summary>
        nUpper = 10
        nLower = 1
    End Enum
    ''' <summary>
    '''Get a string of interface type.
    ''' </summary>
    ''' <param name="n">an integer of interface type.</param>
    ''' <returns>a string of interface type.</returns>
    ''' <remarks></remarks>
    Public Function GetIfTypeString(ByVal n As Integer) As String
        Select Case n
            Case eIfType.nUsb
                Return "USB"
            Case eIfType.nGpibNi
                Return "GP-IB"
            Case eIfType.nGpibContec
                Return "GP-IB(CONTEC)"
            Case eIfType.nRs232c
                Return "RS-232C"
            Case eIfType.nModem
                Return "MODEM"
            Case eIfType.nSocket
                Return "LAN"
            Case Else
                Return String.Empty
        End Select
    End Function
    ''' <summary>
    '''Get an integer number of interface type.
    ''' </summary>
    ''' <param name="s">a string of interface type</param>
    ''' <returns>an integer number of interface type</returns>
    ''' <remarks></remarks>
    Public Function GetIfTypeNumber(ByVal s As String) As Integer
        ' Matching is exact and case-sensitive. A string with no match falls out of the Select, so
        ' the function returns Integer's default 0, the same value as nUsb.
        Select Case s
            Case "USB"
                Return eIfType.nUsb
            Case "GP-IB"
                Return eIfType.nGpibNi
            Case "GP-IB(CONTEC)"
                Return eIfType.nGpibContec
            Case "RS-232C"
                Return eIfType.nRs232c
            Case "MODEM"
                Return eIfType.nModem
            Case "LAN"
                Return eIfType.nSocket
        End Select
    End Function
    ''' <summary>
    '''Get an integer number of interface type, as far as TDS530.
    ''' </summary>
    ''' <param name="n">an integer which is origin number.</param>
    ''' <returns>an integer number of interface type</returns>
    ''' <remarks></remarks>
    Public Function GetTds530IfNumber(ByVal n As Integer) As Integer
        ' Returns the type unchanged when this model accepts it and -1 otherwise; USB, RS-232C and
        ' LAN pass. USB returns literal 0, which equals nUsb.
        Select Case n
            Case eIfType.nUsb 'USB
                Return 0
            Case eIfType.nGpibNi 'GP-IB(NATIONAL)
                Return -1
            Case eIfType.nGpibContec 'GP-IB(CONTEC)
                Return -1
            Case eIfType.nRs232c 'RS-232C
                Return eIfType.nRs232c
            Case eIfType.nModem 'MODEM
                Return -1
            Case eIfType.nSocket 'LAN
                Return eIfType.nSocket
            Case Else
                Return -1
        End Select
    End Function
    ''' <summary>
    '''Get an integer number of interface type, as far as TDS303.
    ''' </summary>
    ''' <param name="n">an integer which is origin number.</param>
    ''' <returns>an integer number of interface type</returns>
    ''' <remarks></remarks>
    Public Function GetTds303IfNumber(ByVal n As Integer) As Integer
        ' GP-IB (NI), RS-232C and LAN pass. Everything else, including GP-IB (CONTEC), maps to -1.
        Select Case n
            Case eIfType.nUsb
                Return -1
            Case eIfType.nGpibNi
                Return eIfType.nGpibNi
            Case eIfType.nGpibContec
                Return -1
            Case eIfType.nRs232c
                Return eIfType.nRs232c
            Case eIfType.nModem
                Return -1
            Case eIfType.nSocket
                Return eIfType.nSocket
            Case Else
                Return -1
        End Select
    End Function
    ''' <summary>
    '''Get an integer number of interface type, as far as TDS302.
    ''' </summary>
    ''' <param name="n">an integer which is origin number.</param>
    ''' <returns>an integer number of interface type</returns>
    ''' <remarks></remarks>
    Public Function GetTds302IfNumber(ByVal n As Integer) As Integer
        ' Only GP-IB (NI) and RS-232C pass; all others give -1.
        Select Case n
            Case eIfType.nUsb
                Return -1
            Case eIfType.nGpibNi
                Return eIfType.nGpibNi
            Case eIfType.nGpibContec
                Return -1
            Case eIfType.nRs232c
                Return eIfType.nRs232c
            Case eIfType.nModem
                Return -1
            Case eIfType.nSocket
                Return -1
            Case Else
                Return -1
        End Select
    End Function
    ''' <summary>
    '''デリミタ文字列を取得します。
    ''' </summary>
    ''' <param name="n">デリミタ番号</param>
    ''' <returns>デリミタ文字列</returns>
    ''' <remarks></remarks>
    Public Function GetDelimString(ByVal n As Integer) As String
        Select Case n
            Case eDelim.nCrLf
                Return "CR/LF"
            Case eDelim.nCr
                Return "CR"
            Case Else
                Return String.Empty
        End Select
    End Function
    ''' <summary>
    '''デリミタ文字列からデリミタ番号を取得します。
    ''' </summary>
    ''' <param name="s">デリミタ文字列</param>
    ''' <returns>デリミタ番号</returns>
    ''' <remarks></remarks>
    Public Function GetDelimNumber(ByVal s As String) As Integer
        ' An unmatched string returns 0, which equals eDelim.nCrLf.
        Select Case s
            Case "CR/LF"
                Return eDelim.nCrLf
            Case "CR"
                Return eDelim.nCr
        End Select
    End Function

End Class
