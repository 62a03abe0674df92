' Turns a received byte stream into fixed-size pieces over successive calls, carrying leftover
' bytes and the last data number in fields between calls. SetArray_CheckAsyncDataTop trims the
' stream's start to the first -32768 value. SetArrayLength caps the running total at
' nSize_DirectDAT, and SetArrayLengthMultiple releases only whole records of nSize_OneScanFDT
' bytes. GetDirectDatArray_FromRecvFDT then sizes and fills an output array from those records,
' replacing each missing data number with the bytHole_OneScan pattern and raising the cCheckFDT
' hole flag. SetInit resets the carried counts, the first-call flag and both previous data
' numbers.
Option Explicit On
Option Strict On

Public Class clsSetArray
    Public Sub New()
        SetInit()
    End Sub

    Friend Sub SetInit()
        m_blnCheckAsyncData_AtTop = False
        m_nCountRest_DirectDAT = 0
        m_nCountRest_RecvFDT = 0
        ' -1 marks that no data number has been seen yet, which the hole logic treats as the start
        ' of a stream.
        m_shortDataNo_Before = -1
        m_shortDataNo_Before_ForSizeCheck = -1
    End Sub
    'フィールド/////////////////////////////////////////////////////////////////////////////////////////////////////////
    Private m_blnCheckAsyncData_AtTop As Boolean
    ' SetArray_CheckAsyncDataTop
    Friend WriteOnly Property nSize_DirectDAT() As Integer
        Set(ByVal value As Integer)
            m_nSize_DirectDAT = value
        End Set
    End Property
    Private m_nSize_DirectDAT As Integer
    ' SetArrayLength
    Private m_bytRest_DirectDAT(0) As Byte
    Private m_nCountRest_DirectDAT As Integer = 0
    ' SetArrayLengthMultiple
    Friend WriteOnly Property nSize_OneScanFDT() As Integer
        Set(ByVal value As Integer)
            m_nSize_OneScanFDT = value
        End Set
    End Property
    Private m_nSize_OneScanFDT As Integer
    Private m_bytRest_RecvFDT(0) As Byte
    Private m_nCountRest_RecvFDT As Integer = 0
    ' GetDirectDatArray_FromRecvFDT
    Friend WriteOnly Property nSize_OneScan() As Integer
        Set(ByVal value As Integer)
            m_nSize_OneScan = value
        End Set
    End Property
    Private m_nSize_OneScan As Integer
    Friend Property bytHole_OneScan() As Byte()
        Get
            Return m_bytHole_OneScan
        End Get
        Set(ByVal value As Byte())
            m_bytHole_OneScan = value
        End Set
    End Property
    Private m_bytHole_OneScan As Byte()

    Private m_shortDataNo_Before As Short = -1
    Private m_shortDataNo_Before_ForSizeCheck As Short = -1

    Friend Property cCheckFDT() As clsCheckFDT
        Get
            Return m_cCheckFDT
        End Get
        Set(ByVal value As clsCheckFDT)
            m_cCheckFDT = value
        End Set
    End Property
    Private m_cCheckFDT As clsCheckFDT

    'メソッド/////////////////////////////////////////////////////////////////////////////////////////////////////////
    Friend Function SetArray_CheckAsyncDataTop(ByRef bytData As Byte()) As Integer
        Dim nIyoSize, nSize, nIndex, nStartIndex As Integer
        nSize = bytData.Length
        ' The search runs only on the first call. The flag is set even when no marker is found, so
        ' that call returns 0 and every later call passes its data through at full length.
        If m_blnCheckAsyncData_AtTop = False Then
            m_blnCheckAsyncData_AtTop = True
            nStartIndex = -1
            ' Scans even offsets for the 16-bit value -32768: with 10 bytes and the marker at
            ' offset 4, bytes 4..9 move to the front, the array shrinks to 6 and 6 is returned.
            For nIndex = 0 To bytData.Length - 2 Step 2
                If BitConverter.ToInt16(bytData, nIndex) = -32768 Then
                    nStartIndex = nIndex
                    Exit For
                End If
            Next
            If nStartIndex <> -1 Then
                If nStartIndex = 0 Then
                    nIyoSize = nSize
                    Return nIyoSize
                Else
                    Array.Copy(bytData, nStartIndex, bytData, 0, nSize - nStartIndex)
                    Array.Resize(bytData, nSize - nStartIndex)
                    nIyoSize = nSize - nStartIndex
                End If
            Else
                nIyoSize = 0
                Return nIyoSize
            End If
        Else
            nIyoSize = nSize
            Return nIyoSize
        End If

        Return nIyoSize
    End Function

    Friend Sub SetArrayLength(ByVal nCountBefore As Integer, ByRef bytWrite() As Byte, ByRef bytWriteNow() As Byte)
        Dim nCountNow, nSize As Integer
        nCountNow = bytWrite.Length
        ' Output is capped so that nCountBefore plus the output reaches exactly m_nSize_DirectDAT,
        ' and the excess is carried: with size 100, 90 before, nothing carried and 15 new, 10 go
        ' out and 5 are carried.
        If nCountBefore + m_nCountRest_DirectDAT + nCountNow >= m_nSize_DirectDAT Then    'nCountNow > 0 も必要
            nSize = m_nSize_DirectDAT - nCountBefore
            ReDim bytWriteNow(m_nCountRest_DirectDAT + nCountNow - 1)
            ' Carried bytes always go ahead of the new ones, which keeps the stream in order.
            Array.Copy(m_bytRest_DirectDAT, 0, bytWriteNow, 0, m_nCountRest_DirectDAT)
            Array.Copy(bytWrite, 0, bytWriteNow, m_nCountRest_DirectDAT, nCountNow)
            m_nCountRest_DirectDAT = m_nCountRest_DirectDAT + nCountNow - nSize
            ' When nothing is left over, the old rest array is kept, but its count of 0 leaves it
            ' unused.
            If m_nCountRest_DirectDAT <> 0 Then
                ReDim m_bytRest_DirectDAT(m_nCountRest_DirectDAT - 1)
                Array.Copy(bytWriteNow, nSize, m_bytRest_DirectDAT, 0, m_nCountRest_DirectDAT)
            End If
            Array.Resize(bytWriteNow, nSize)
        Else
            nSize = m_nCountRest_DirectDAT + nCountNow
            ReDim bytWriteNow(nSize - 1)
            Array.Copy(m_bytRest_DirectDAT, 0, bytWriteNow, 0, m_nCountRest_DirectDAT)
            Array.Copy(bytWrite, 0, bytWriteNow, m_nCountRest_DirectDAT, nCountNow)
            m_nCountRest_DirectDAT = 0
        End If
    End Sub

    Friend Sub SetArrayLengthMultiple(ByRef bytRecv() As Byte, ByVal nCount As Integer, ByRef bytRecvFDT() As Byte)
        Dim nNum As Integer
        nNum = m_nCountRest_RecvFDT + nCount
        ' Only whole records leave: with a record size of 10, 3 carried and 25 received, 28 bytes
        ' are joined, 20 are returned and 8 are carried.
        Dim nSize As Integer = (nNum \ m_nSize_OneScanFDT) * m_nSize_OneScanFDT
        ReDim bytRecvFDT(nNum - 1)
        Array.Copy(m_bytRest_RecvFDT, 0, bytRecvFDT, 0, m_nCountRest_RecvFDT)
        Array.Copy(bytRecv, 0, bytRecvFDT, m_nCountRest_RecvFDT, nCount)
        m_nCountRest_RecvFDT = nNum - nSize
        If m_nCountRest_RecvFDT <> 0 Then
            ReDim m_bytRest_RecvFDT(m_nCountRest_RecvFDT - 1)
            Array.Copy(bytRecvFDT, nSize, m_bytRest_RecvFDT, 0, m_nCountRest_RecvFDT)
        End If
        Array.Resize(bytRecvFDT, nSize)
    End Sub

    ''' <summary>
    ''' Each record holds its data number as a 16-bit value at offset 2 and m_nSize_OneScan payload
    ''' bytes from offset 4. So m_nSize_OneScanFDT must be at least m_nSize_OneScan plus 4, and
    ''' bytRecvFDT must hold whole records, as SetArrayLengthMultiple provides.
    ''' </summary>
    Friend Sub GetDirectDatArray_FromRecvFDT(ByRef bytRecvFDT() As Byte, ByRef bytDirectDAT() As Byte)
        Dim nSize_DirectDAT As Integer = 0
        Dim nIndex_DirectDAT As Integer = 0
        Dim shortDataNo As Short
        Dim bytData(m_nSize_OneScan - 1) As Byte

        'FDTのシーク状態にするため
        m_shortDataNo_Before_ForSizeCheck = m_shortDataNo_Before

        Dim lngAddMe As Integer

        ' The first pass only sizes the output and sets the hole flag, using its own copy of the
        ' previous number, so the second pass starts from the same state and inserts exactly the
        ' holes counted here.
        For lngAddMe = 0 To bytRecvFDT.Length - 1 Step m_nSize_OneScanFDT
            shortDataNo = BitConverter.ToInt16(bytRecvFDT, lngAddMe + 2)
            GetDirectDatSize_FromRecvFDT_Sub(shortDataNo, nSize_DirectDAT)
        Next
        ReDim bytDirectDAT(nSize_DirectDAT - 1)

        For lngAddMe = 0 To bytRecvFDT.Length - 1 Step m_nSize_OneScanFDT
            shortDataNo = BitConverter.ToInt16(bytRecvFDT, lngAddMe + 2)
            ' bytData is reused for every record; the Sub copies it into bytDirectDAT before the
            ' next record overwrites it.
            Array.Copy(bytRecvFDT, lngAddMe + 4, bytData, 0, m_nSize_OneScan)
            GetDirectDATArray_FromRecvFDT_Sub(shortDataNo, bytData, bytDirectDAT, nIndex_DirectDAT)
        Next

    End Sub

    ''' <summary>
    ''' Writes one record, preceded by one bytHole_OneScan copy for each data number skipped since
    ''' the previous record; numbers run from 0 to 32767 and then wrap to 0. With previous 5 and now
    ''' 8, two holes come before the data; with previous 32760 and now 3, ten holes cover
    ''' 32761..32767 and 0..2.
    ''' </summary>
    Private Sub GetDirectDATArray_FromRecvFDT_Sub(ByVal shortDataNo As Short, ByVal bytData() As Byte, ByRef bytDirectDAT() As Byte, ByRef nIndex_DirectDAT As Integer)
        Dim nHoleSize As Integer    '付加する穴の個数再度定義

        ' 不連続ならば
        If shortDataNo > m_shortDataNo_Before Then
            ' With no previous number, the record is written without holes.
            If m_shortDataNo_Before = -1 Then
                Array.Copy(bytData, 0, bytDirectDAT, nIndex_DirectDAT, m_nSize_OneScan)
            Else
                nHoleSize = shortDataNo - m_shortDataNo_Before
                If nHoleSize = 1 Then
                    Array.Copy(bytData, 0, bytDirectDAT, nIndex_DirectDAT, m_nSize_OneScan)
                Else
                    ' 穴の個数写し込み
                    For lngAddMe = 1 To nHoleSize - 1
                        Array.Copy(m_bytHole_OneScan, 0, bytDirectDAT, nIndex_DirectDAT, m_nSize_OneScan)
                        ' インデックスを進める
                        nIndex_DirectDAT += m_nSize_OneScan
                    Next
                    Array.Copy(bytData, 0, bytDirectDAT, nIndex_DirectDAT, m_nSize_OneScan)
                End If
            End If
        End If

        ' 受信したデータNoが前回と等しい場合
        If shortDataNo = m_shortDataNo_Before Then
            ' -32768 到達
            nHoleSize = 32768
            ' A repeated number is taken as a full lap of 32768 numbers, so 32767 holes come
            ' before the data.
            For lngAddMe = 1 To nHoleSize - 1
                ' 穴の個数写し込み
                Array.Copy(m_bytHole_OneScan, 0, bytDirectDAT, nIndex_DirectDAT, m_nSize_OneScan)
                ' インデックスを進める
                nIndex_DirectDAT += m_nSize_OneScan
            Next
            ' 本来のデータを書き込み
            Array.Copy(bytData, 0, bytDirectDAT, nIndex_DirectDAT, m_nSize_OneScan)

            ' 不連続でかつ前回より小さい場合
        ElseIf shortDataNo < m_shortDataNo_Before Then
            ' ループしている場合
            If m_shortDataNo_Before = 32767 And shortDataNo = 0 Then
                ' 本来のデータを書き込み
                Array.Copy(bytData, 0, bytDirectDAT, nIndex_DirectDAT, m_nSize_OneScan)
            Else
                ' ループしていないが間が抜けている場合
                nHoleSize = 32768 - m_shortDataNo_Before + shortDataNo
                ' 穴の個数写し込み
                For lngAddMe = 1 To nHoleSize - 1
                    Array.Copy(m_bytHole_OneScan, 0, bytDirectDAT, nIndex_DirectDAT, m_nSize_OneScan)
                    nIndex_DirectDAT += m_nSize_OneScan
                Next
                Array.Copy(bytData, 0, bytDirectDAT, nIndex_DirectDAT, m_nSize_OneScan)
            End If
        End If

        ' バッファ長分インデックスを進める
        nIndex_DirectDAT += m_nSize_OneScan
        ' データNoの受け渡し
        m_shortDataNo_Before = shortDataNo
    End Sub

    ''' <summary>
    ''' Uses the same arithmetic as GetDirectDATArray_FromRecvFDT_Sub, but only adds m_nSize_OneScan
    ''' for each hole and each record. It flags any hole in cCheckFDT, which must be set before a
    ''' gap occurs or the call throws.
    ''' </summary>
    Private Sub GetDirectDatSize_FromRecvFDT_Sub(ByVal shortDataNo As Short, ByRef nSize_DirectDAT As Integer)
        Dim nHoleSize As Integer    '付加する穴の個数再度定義

        ' 不連続ならば
        If shortDataNo > m_shortDataNo_Before_ForSizeCheck Then
            If m_shortDataNo_Before_ForSizeCheck = -1 Then
            Else
                nHoleSize = shortDataNo - m_shortDataNo_Before_ForSizeCheck
                If nHoleSize = 1 Then
                Else
                    m_cCheckFDT.blnDetectHole = True
                    For lngAddMe = 1 To nHoleSize - 1
                        nSize_DirectDAT += m_nSize_OneScan
                    Next
                End If
            End If
        End If

        ' 受信したデータNoが前回と等しい場合
        If shortDataNo = m_shortDataNo_Before_ForSizeCheck Then
            ' -32768 到達
            nHoleSize = 32768
            m_cCheckFDT.blnDetectHole = True
            For lngAddMe = 1 To nHoleSize - 1
                nSize_DirectDAT += m_nSize_OneScan
            Next

            ' 不連続でかつ前回より小さい場合
        ElseIf shortDataNo < m_shortDataNo_Before_ForSizeCheck Then
            ' ループしている場合
            If m_shortDataNo_Before_ForSizeCheck = 32767 And shortDataNo = 0 Then
            Else
                ' ループしていないが間が抜けている場合
                nHoleSize = 32768 - m_shortDataNo_Before_ForSizeCheck + shortDataNo
                m_cCheckFDT.blnDetectHole = True
                For lngAddMe = 1 To nHoleSize - 1
                    nSize_DirectDAT += m_nSize_OneScan
                Next
            End If
        End If

        ' データ取得用長分インデックスを進める
        nSize_DirectDAT += m_nSize_OneScan
        ' データNoの受け渡し
        m_shortDataNo_Before_ForSizeCheck = shortDataNo
    End Sub
End Class
