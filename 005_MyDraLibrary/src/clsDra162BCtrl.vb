' Drives a DRA-162B recorder over a socket: it configures the link, fetches single readings, and
' runs continuous FDT acquisition into numbered files. PreFDT sizes the scans, creates the shared
' clsDraBuf and opens the first file. Received bytes reach that buffer either from the blocking
' loop in FDT_DataStart_HighSpeed or from the asynchronous callback FDT_Data. FDT_GetData and the
' FDT_GetMoni overloads read the same buffer through separate read positions and separate
' clsSetArray assemblers. When a file is full, NextFDT rolls over to the next one, each finished
' file gets a copy of a base mark file, and PostFDT finishes with an END mark; m_cThreadLock
' serialises command exchanges and buffer reads.
Partial Public Class clsDra162BCtrl
    Inherits clsDraCtrl

    ''' <summary>
    ''' Raised from QDTCommand_WithEvent with the single-reading payload after the 4-byte prefix has
    ''' been removed.
    ''' </summary>
    Event evtRetByte_QDT(sender As Object, ByRef bytData() As Byte)
    Dim m_cDraBuf As clsDraBuf

    ''' <summary>
    ''' File saving and monitoring each keep their own position in m_cDraBuf, so each consumer only
    ''' sees bytes it has not read yet and neither disturbs the other.
    ''' </summary>
    Dim m_nIndex_ReadDraBuf As Integer
    Dim m_nIndex_ReadMoniDraBuf As Integer

    ''' <summary>
    ''' One-based number of the data file being written; it names both the data file and its mark
    ''' file.
    ''' </summary>
    Dim m_nCount_File As Integer = 1
    Dim m_sPath As String
    Dim m_sMarkExtn As String
    Dim m_sExtn As String
    Dim m_sF_MeasFDT As String
    Dim m_nNumOfCh As Integer
    Dim m_nSize_OneScanFDT As Integer
    Dim m_nSize_OneScan As Integer
    Dim m_nSize_DirectDAT As Integer
    Dim m_nCount_DirectDAT As Integer
    ''' <summary>
    ''' One scan of hole data with every 16-bit word set to Short.MaxValue, built by SetHoleData and
    ''' given to both assemblers.
    ''' </summary>
    Dim m_bytHole_OneScan() As Byte
    Dim m_cSetArrayMultiple As clsSetArrayMultiple
    ''' <summary>
    ''' The save path and the monitor path each get their own assembler, so partial scans left over
    ''' by one never mix with the other's.
    ''' </summary>
    Dim m_cData_SetArray As clsSetArray
    Dim m_cMoni_SetArray As clsSetArray
    Dim m_sngSampleClockMilliSec As Single
    Dim m_sF_BaseMark As String
    Dim m_cCheckFDT As clsCheckFDT
    ''' <summary>
    ''' Reports the instrument name as DRA-162B, replaces any previous interface with a fresh socket
    ''' interface, and sets the initial parameters for 16.
    ''' </summary>
    Public Overrides Sub SetCond(ByVal c As MyIfCtrl.clsSocketCond)
        c.sInstrumentName = "DRA-162B"
        m_cIF = Nothing
        m_cIF = New MyDraLibrary.clsDra_SOCKET
        m_cIF.cCond = c
        m_cIF.SetCond()
        SetInitParam(16)
    End Sub

    ''' <summary>
    ''' If the lock is already held, Lock_Once fails and the call returns without sending anything.
    ''' </summary>
    Public Overrides Sub QDTCommand_WithEvent(ByVal nRecvByteSize As Integer)
        Dim bytRet(nRecvByteSize - 1) As Byte
        Try
            If m_cThreadLock.Lock_Once() Then
                ' The response buffer is sized for a 4-byte prefix plus the payload, and only the
                ' payload is copied out at offset 4.
                ReDim m_cIF.bytResponse(4 + nRecvByteSize - 1)
                m_cIF.SendCommand("FDT 1")
                m_cIF.ReadBinary()
                Array.Copy(m_cIF.bytResponse, 4, bytRet, 0, nRecvByteSize)
                SwapByteArray(bytRet)
                RaiseEvent_RetByte_QDT(Me, bytRet)
                Call m_cThreadLock.UnLock()
            End If
        Catch ex As Exception
            Call m_cThreadLock.UnLock()
            Throw
        End Try
    End Sub

    Public Property cCheckFDT As clsCheckFDT
        Get
            Return m_cCheckFDT
        End Get
        Set(c As clsCheckFDT)
            m_cCheckFDT = c
        End Set
    End Property

    Event evtTempFileEnd(ByVal sender As Object, nIndex As Integer)
    ''' <summary>
    ''' Must run before any FDT_DataStart call, because it creates the buffer, the assemblers and
    ''' the first open file that the acquisition and read methods rely on.
    ''' </summary>
    Public Overrides Sub PreFDT(ByVal cDraCond As clsDraCond, ByVal sPath As String, ByVal sExtn As String, ByVal sMarkExtn As String)
        Dim cChConds As clsDraChCondCollection = cDraCond.cDraChConds
        Dim cCommonCond As clsDraCommonCond = cDraCond.cCommonCond

        m_nCount_File = 1
        m_sPath = sPath
        m_sExtn = sExtn
        m_sMarkExtn = sMarkExtn
        m_nNumOfCh = cChConds.GetCount_OnOff
        ' An FDT scan carries two extra 16-bit words before the channel words, while a stored scan
        ' keeps only the channels; with 4 channels on, that is (2+4)*2 = 12 bytes received and 4*2
        ' = 8 bytes stored per scan.
        m_nSize_OneScanFDT = (2 + m_nNumOfCh) * 2
        m_nSize_OneScan = m_nNumOfCh * 2
        ' Capacity of one data file in bytes; with 8-byte scans and nFreeRunMemory 1000 it is 8000
        ' bytes, and FDT_GetData rolls over when exactly that many have been written.
        m_nSize_DirectDAT = m_nSize_OneScan * cCommonCond.nFreeRunMemory
        m_nCount_DirectDAT = 0
        Call SetHoleData(m_nSize_OneScan)
        Call Open_TempFile_ForSaveDirectDAT()

        If Not m_cDraBuf Is Nothing Then
            Call m_cDraBuf.ResetBuf()
            m_cDraBuf = Nothing
        End If
        m_cDraBuf = New clsDraBuf
        ' The ring holds room for one million received scans.
        Call m_cDraBuf.SetBuf(1000000 * m_nSize_OneScanFDT)
        m_nIndex_ReadDraBuf = 0
        m_nIndex_ReadMoniDraBuf = 0

        m_cCheckFDT = New clsCheckFDT

        ' Both assemblers get the same hole pattern and the same clsCheckFDT, so hole detection
        ' from either path lands in one object.
        m_cData_SetArray = New clsSetArray
        With m_cData_SetArray
            .nSize_DirectDAT = m_nSize_DirectDAT
            .nSize_OneScanFDT = m_nSize_OneScanFDT
            .nSize_OneScan = m_nSize_OneScan
            .bytHole_OneScan = m_bytHole_OneScan
            .cCheckFDT = m_cCheckFDT
        End With
        m_cMoni_SetArray = New clsSetArray
        With m_cMoni_SetArray
            .nSize_DirectDAT = m_nSize_DirectDAT
            .nSize_OneScanFDT = m_nSize_OneScanFDT
            .nSize_OneScan = m_nSize_OneScan
            .bytHole_OneScan = m_bytHole_OneScan
            .cCheckFDT = m_cCheckFDT
        End With
        m_sngSampleClockMilliSec = cCommonCond.sngSampleClockMilliSec
        Call Create_BaseMarkFile()
    End Sub

    ''' <summary>
    ''' Closes the last data file, whose length is cut to the bytes actually written, then writes
    ''' its mark and the END mark before releasing the buffer and resetting the interface timeout.
    ''' </summary>
    Public Overrides Sub PostFDT()
        Call Close_TempFile_ForSaveDirectDAT()
        Call Create_MarkTempFile()
        Call Create_EndTempFile()
        ' The file count is only recorded when a hole was detected.
        If m_cCheckFDT.blnDetectHole = True Then m_cCheckFDT.nCount_File = m_nCount_File
        RaiseEvent evtTempFileEnd(Me, 1)
        Call m_cDraBuf.ResetBuf()
        m_cDraBuf = Nothing

        m_cData_SetArray = Nothing
        m_cMoni_SetArray = Nothing

        m_cIF.SetTimeout()
    End Sub
    ''' <summary>
    ''' The file is closed before m_nCount_DirectDAT is reset, because closing trims the file to
    ''' that count; resetting it first would cut the file to zero length.
    ''' </summary>
    Private Sub NextFDT()
        Call Close_TempFile_ForSaveDirectDAT()
        Call Create_MarkTempFile()
        If m_cCheckFDT.blnDetectHole = True Then m_cCheckFDT.nCount_File = m_nCount_File
        RaiseEvent evtTempFileEnd(Me, 1)
        m_nCount_DirectDAT = 0
        m_nCount_File += 1
        Call Open_TempFile_ForSaveDirectDAT()
    End Sub

    ''' <summary>
    ''' nSize is the stored scan size, which is always channels*2 and so even; each 2-byte step
    ''' receives one copy of the value.
    ''' </summary>
    Private Sub SetHoleData(ByVal nSize As Integer)
        Dim nCount As Integer

        ReDim m_bytHole_OneScan(nSize - 1)

        Dim bytHole() As Byte
        ' BitConverter gives the bytes in the platform's byte order.
        bytHole = BitConverter.GetBytes(Short.MaxValue)
        For nCount = 0 To m_bytHole_OneScan.Length - 1 Step 2
            Array.Copy(bytHole, 0, m_bytHole_OneScan, nCount, 2)
        Next
    End Sub

    ''' <summary>
    ''' Longer sample clocks allow longer waits for data; for example, 1.0 ms falls in the second
    ''' band and gives 5000 ms, while 3.0 ms gives 40000 ms.
    ''' </summary>
    Private Function GetTimeoutMilliSec(ByVal sngSampleClockMilliSec As Single) As Integer
        If sngSampleClockMilliSec < 0.15F Then
            Return 3200
        ElseIf sngSampleClockMilliSec < 1.5F Then
            Return 5000
        ElseIf sngSampleClockMilliSec < 2.5F Then
            Return 20000
        Else
            Return 40000
        End If
    End Function

    Private Sub Create_BaseMarkFile()
        ' The base mark is named from the mark extension with its dots turned into underscores, so
        ' ".mrk" in m_sPath becomes "_mrk"; it is copied, not rewritten, for every later mark
        ' file.
        m_sF_BaseMark = System.IO.Path.Combine(m_sPath, m_sMarkExtn.Replace(".", "_"))

        Dim cSw As System.IO.StreamWriter = Nothing
        Try
            ' Encoding.GetEncoding(0) selects the system default encoding, and the False argument
            ' overwrites any existing base mark.
            cSw = New System.IO.StreamWriter(m_sF_BaseMark, False, System.Text.Encoding.GetEncoding(0))
        Catch ex As Exception
            Throw
        End Try

        Try
            cSw.Write("MARK")
        Catch ex As Exception
            Throw
        Finally
            cSw.Close()
            cSw = Nothing
        End Try
    End Sub
    Event evtFDT_Cancel(ByVal sender As Object, ByRef blnCancel As Boolean)
    Dim m_sError_FDT_DataStart As String
    Public Overrides ReadOnly Property sError_FDT_DataStart As String
        Get
            Return m_sError_FDT_DataStart
        End Get
    End Property


    ''' <summary>
    ''' Blocking variant of acquisition: the loop ends only on cancel or on an exception, and errors
    ''' are reported through sError_FDT_DataStart rather than thrown.
    ''' </summary>
    Public Overrides Sub FDT_DataStart_HighSpeed()
        Dim nNumOfBytes As Integer
        Dim bytSize(0) As Byte
        Dim blnCancel As Boolean
        Dim bytRecvSwap(0) As Byte

        m_cSetArrayMultiple = New clsSetArrayMultiple(2)

        ' The interface timeout follows the sample clock, so a slow clock does not trigger a false
        ' zero-length read.
        m_cIF.SetTimeout(GetTimeoutMilliSec(m_sngSampleClockMilliSec))
        m_sError_FDT_DataStart = String.Empty
        m_cIF.SendCommand("FDT")
        Try
            Do
                ' Handlers set blnCancel to stop; the device is then sent HLT and its remaining
                ' output is drained, and the Finally block still runs after Exit Sub.
                RaiseEvent evtFDT_Cancel(Me, blnCancel)
                If blnCancel = True Then
                    Call m_cIF.SendCommand("HLT")
                    Call FDT_KaraYomi()
                    Exit Sub
                End If

                Call m_cIF.ReadBinary(nNumOfBytes, bytSize)
                ' A read that returns no bytes is treated as a lost link and ends the loop through
                ' the Catch block.
                If nNumOfBytes = 0 Then
                    Throw New Exception("COMMUNICATION_ERROR")
                End If
                ' m_cSetArrayMultiple is given the received chunk, and only its output array
                ' bytRecvSwap is stored in the buffer.
                Call m_cSetArrayMultiple.SetArrayLength(bytSize, nNumOfBytes, bytRecvSwap)
                SwapByteArray(bytRecvSwap)
                Call m_cDraBuf.SetData(bytRecvSwap)

            Loop
        Catch ex As Exception
            m_sError_FDT_DataStart = ex.Message
        Finally
            m_cSetArrayMultiple = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Discards whatever the device still sends after HLT, so stale bytes do not reach the next
    ''' command's response.
    ''' </summary>
    Private Sub FDT_KaraYomi()
        Dim nNumOfBytes As Integer
        Dim bytSize(0) As Byte
        Dim sLine As String
        Dim nCount As Integer


        ' A short 100 ms timeout makes the drain finish soon after the device goes quiet, either
        ' on a zero-length read or on a read exception.
        m_cIF.SetTimeout(100)
        Do
            Try
                Call m_cIF.ReadBinary(nNumOfBytes, bytSize)
                If nNumOfBytes = 0 Then
                    Exit Sub
                Else
                    sLine = "--START--:" & nNumOfBytes.ToString() & System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString

                    sLine &= bytSize(0).ToString("000")
                    If nNumOfBytes > 1 Then
                        For nCount = 1 To nNumOfBytes - 1
                            sLine &= "," & bytSize(nCount).ToString("000")
                        Next
                    End If
                    sLine &= System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString

                    sLine &= "--END  --" & System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString
                End If
            Catch ex As Exception
                'ちゃんと受信に失敗するまで空読みをする
                Exit Do

            End Try
        Loop
    End Sub

    '_s FDT中のキャンセル対応
    Event evtFDT_DataEnd(ByVal sender As Object)
    ''' <summary>
    ''' Asynchronous variant: it returns at once, data then arrives through FDT_Data, and
    ''' evtFDT_DataEnd reports the end.
    ''' </summary>
    Public Overrides Sub FDT_DataStart()
        Dim bytSize(0) As Byte

        m_cSetArrayMultiple = New clsSetArrayMultiple(2)

        m_blnCancel_ForFDT = False
        m_sError_FDT_DataStart = String.Empty
        m_blnSendHLT_ForFDT_Stop = False
        m_blnSendCLK_ForFDT_Stop = False

        ' The handler and the pending read are set up before the FDT command goes out, so the
        ' first reply already has a reader waiting.
        AddHandler CType(m_cIF, MyIfCtrl.clsSocketCtrl).evtOnAsyncReadComplete, _
                    AddressOf FDT_Data
        ' The read is asked for one FDT scan size at a time, with the same clock-based timeout as
        ' the blocking variant.
        CType(m_cIF, MyIfCtrl.clsSocketCtrl).ReadBinary_AsyncStart(m_nSize_OneScanFDT, GetTimeoutMilliSec( _
                                    m_sngSampleClockMilliSec))
        m_cIF.SendCommand("FDT")

    End Sub

    Dim m_blnCancel_ForFDT As Boolean
    Dim m_blnSendCLK_ForFDT_Stop As Boolean
    Dim m_blnSendHLT_ForFDT_Stop As Boolean
    ''' <summary>
    ''' Runs for each asynchronous read; a positive nCount carries data, and zero or less marks the
    ''' end of the read sequence.
    ''' </summary>
    Private Sub FDT_Data(ByVal sender As Object, ByVal nCount As Integer, _
                            ByRef bytRecv() As Byte, ByRef blnCancel As Boolean)
        Dim bytSize(0) As Byte
        Try
            If nCount > 0 Then
                If m_blnCancel_ForFDT = False Then
                    ' Fragments are assembled by m_cSetArrayMultiple, and its output goes through
                    ' SwapByteArray before being stored in m_cDraBuf.
                    Call m_cSetArrayMultiple.SetArrayLength(bytRecv, nCount, bytSize)
                    SwapByteArray(bytSize)
                    Call m_cDraBuf.SetData(bytSize)
                Else
                    ' Each flag lets HLT and CLK 1 be sent once per run, however many callbacks
                    ' arrive after cancellation.
                    If m_blnSendHLT_ForFDT_Stop = False Then
                        m_blnSendHLT_ForFDT_Stop = True
                        Call m_cIF.SendCommand("HLT")
                    End If
                    If m_blnSendCLK_ForFDT_Stop = False Then
                        m_blnSendCLK_ForFDT_Stop = True
                        Call m_cIF.SendCommand("CLK 1")
                    End If
                    ' Setting the ByRef flag asks the socket reader to stop issuing reads.
                    blnCancel = True
                End If
            Else
                ' Teardown happens here, not in FDT_DataStop, so an in-flight callback never finds
                ' m_cSetArrayMultiple gone.
                RemoveHandler CType(m_cIF, MyIfCtrl.clsSocketCtrl).evtOnAsyncReadComplete, AddressOf FDT_Data
                m_cSetArrayMultiple = Nothing
                RaiseEvent evtFDT_DataEnd(Me)
            End If
        Catch ex As Exception
            ' An error is recorded and turns into a cancel, so the next callback sends the stop
            ' commands.
            m_sError_FDT_DataStart = ex.Message
            m_blnCancel_ForFDT = True
        End Try
    End Sub
    ''' <summary>
    ''' Only raises the cancel flag and sends the stop commands; the callback then sees the flag and
    ''' ends the read.
    ''' </summary>
    Public Overrides Sub FDT_DataStop()
        m_blnCancel_ForFDT = True
        Call m_cIF.SendCommand("HLT")
        Call m_cIF.SendCommand("CLK 1")
        ' A callback already running may still use m_cSetArrayMultiple, so FDT_Data releases it
        ' when the async read ends.
    End Sub
    '_e

    Event evtCheckIF_Cancel(ByVal sender As Object, ByRef blnCancel As Boolean)
    ''' <summary>
    ''' Polls the link once a second until a handler cancels or the socket check returns -1; an
    ''' exception also ends the loop without being rethrown.
    ''' </summary>
    Public Overrides Sub CheckIF()
        Dim blnCancel As Boolean

        Try
            Do
                RaiseEvent evtCheckIF_Cancel(Me, blnCancel)
                If blnCancel = True OrElse CType(m_cIF, MyIfCtrl.clsSocketCtrl).CheckIF = -1 Then Exit Do

                Call System.Threading.Thread.Sleep(1000)
            Loop
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Moves newly buffered bytes into the open data file; when the lock is busy the call does
    ''' nothing and the read position stays where it was.
    ''' </summary>
    Public Overrides Sub FDT_GetData()
        Dim nNumOfBytes As Integer
        Dim bytData(0) As Byte
        Dim bytDirectDAT(0) As Byte
        Dim bytDirectDATtoFile(0) As Byte
        Dim bytDirectDATtoFileSmallDim(0) As Byte

        Try
            If m_cThreadLock.Lock_Once() Then
                Dim nIndexOfData As Integer = m_cDraBuf.nIndexData
                ' Reads from the last saved position up to a snapshot of the write index, so bytes
                ' arriving during processing are left for the next call.
                nNumOfBytes = m_cDraBuf.GetData(bytData, m_nIndex_ReadDraBuf, nIndexOfData)
                m_nIndex_ReadDraBuf = nIndexOfData
                If nNumOfBytes > 0 Then
                    ' Aligns the data to the start of a scan; a result of 0 means there is not yet
                    ' a usable scan to write.
                    nNumOfBytes = m_cData_SetArray.SetArray_CheckAsyncDataTop(bytData)
                    If nNumOfBytes > 0 Then
                        Call m_cData_SetArray.SetArrayLengthMultiple(bytData, nNumOfBytes, bytDirectDAT)
                        Call m_cData_SetArray.GetDirectDatArray_FromRecvFDT(bytDirectDAT, bytDirectDATtoFile)
                        ' The assembler is given m_nCount_DirectDAT, the bytes already in this
                        ' file, together with the converted data, and only the smaller result
                        ' array is written.
                        Call m_cData_SetArray.SetArrayLength(m_nCount_DirectDAT, bytDirectDATtoFile, bytDirectDATtoFileSmallDim)
                        Call m_cBw_ForSaveDirectDAT.Write(bytDirectDATtoFileSmallDim)
                        Call m_cBw_ForSaveDirectDAT.Flush()

                        m_nCount_DirectDAT += bytDirectDATtoFileSmallDim.Length
                        ' The equality test means rollover happens only when the written total
                        ' lands exactly on the file capacity.
                        If m_nCount_DirectDAT = m_nSize_DirectDAT Then
                            Call NextFDT()
                        End If
                    End If
                End If
                Call m_cThreadLock.UnLock()
            End If
        Catch ex As Exception
            Call m_cThreadLock.UnLock()
            ' Any failure is rethrown as a generic FDT_GET_DATA_ERROR, and the original exception
            ' is not kept.
            Throw New Exception("FDT_GET_DATA_ERROR")

        End Try
    End Sub

    ''' <summary>
    ''' Moves the monitor read position to the current write index and resets the monitor assembler,
    ''' so later monitor reads only return newer data.
    ''' </summary>
    Public Overrides Sub FDT_MoniReset()
        m_nIndex_ReadMoniDraBuf = m_cDraBuf.nIndexData
        Call m_cMoni_SetArray.SetInit()
    End Sub

    ''' <summary>
    ''' Returns the most recent scan decoded per channel; the result is 0 on success and -1 when
    ''' there is no buffer, no data or no scan marker.
    ''' </summary>
    Public Overrides Function FDT_GetMoni(ByVal cChConds As clsDraChCondCollection, ByRef iDataNo As Short, ByRef iData() As Short) As Integer
        Dim bytData(0) As Byte
        Dim bytTimeMonitor(m_nSize_OneScanFDT - 1) As Byte
        Dim nOffset As Integer = -1
        If m_cDraBuf Is Nothing Then Return -1
        Try
            Dim nIndexOfData As Integer = m_cDraBuf.nIndexData
            ' Takes the last one-scan-size block up to the write index, which may start partway
            ' through a scan.
            If m_cDraBuf.GetData_Length(bytData, nIndexOfData, m_nSize_OneScanFDT) > 0 Then
                ' A scan's first word is found as a 16-bit word at an even offset whose high byte
                ' is 0x80 and whose low byte is 0 or 1.
                For nCount As Integer = 0 To m_nSize_OneScanFDT - 1 Step 2
                    If bytData(nCount + 1) = &H80 _
                    AndAlso (bytData(nCount) = 0 OrElse bytData(nCount) = &H1) Then
                        nOffset = nCount
                        Exit For
                    End If
                Next
                ' The block is rotated so that the marker word comes first; with a 10-byte scan
                ' and the marker at offset 4, bytes 4..9 come first and bytes 0..3 follow.
                If nOffset = -1 Then Return -1
                If nOffset = 0 Then
                    bytTimeMonitor = bytData
                Else
                    Array.Copy(bytData, nOffset, bytTimeMonitor, 0, m_nSize_OneScanFDT - nOffset)
                    Array.Copy(bytData, 0, bytTimeMonitor, m_nSize_OneScanFDT - nOffset, nOffset)
                End If

                Dim nHead As Short
                ' Word 0 is the marker and word 1 is returned as the data number, so the first
                ' channel value starts at byte 4.
                nHead = BitConverter.ToInt16(bytTimeMonitor, 0)
                iDataNo = BitConverter.ToInt16(bytTimeMonitor, 2)


                Dim nIndex As Integer = 1
                ' On channels take consecutive words in list order, and iData is indexed by nCh-1,
                ' so the caller must size it for the highest channel number.
                For Each c As clsDraChCond In cChConds.GetValueList()
                    If c.nOnOff = 1 Then
                        iData(c.nCh - 1) = BitConverter.ToInt16(bytTimeMonitor, 2 + nIndex * 2)
                        nIndex += 1
                    Else
                        ' Channels that are off get Short.MaxValue, the same value used for hole
                        ' data.
                        iData(c.nCh - 1) = Short.MaxValue
                    End If
                Next

                Return 0
            End If
            Return -1

        Catch ex As Exception
            Throw New Exception("FDT_GET_MONI_ERROR")
        End Try
    End Function

    ''' <summary>
    ''' Monitor counterpart of FDT_GetData that converts the new bytes without writing any file; it
    ''' returns 0 when the lock is busy or no whole scan is ready, and then leaves bytDirectDAT
    ''' unchanged.
    ''' </summary>
    Public Overrides Function FDT_GetMoni(ByRef bytDirectDAT() As Byte) As Integer
        Dim nNumOfBytes As Integer
        Dim bytData(0) As Byte
        Try
            If m_cThreadLock.Lock_Once() Then
                Dim nIndexOfData As Integer = m_cDraBuf.nIndexData
                nNumOfBytes = m_cDraBuf.GetData(bytData, m_nIndex_ReadMoniDraBuf, nIndexOfData)
                m_nIndex_ReadMoniDraBuf = nIndexOfData
                If nNumOfBytes > 0 Then
                    nNumOfBytes = m_cMoni_SetArray.SetArray_CheckAsyncDataTop(bytData)
                    If nNumOfBytes > 0 Then
                        Dim bytDirectDAT_BeforeBit(0) As Byte
                        Call m_cMoni_SetArray.SetArrayLengthMultiple(bytData, nNumOfBytes, bytDirectDAT_BeforeBit)
                        Call m_cMoni_SetArray.GetDirectDatArray_FromRecvFDT(bytDirectDAT_BeforeBit, bytDirectDAT)
                    End If
                End If
                Call m_cThreadLock.UnLock()
            End If
        Catch ex As Exception
            Call m_cThreadLock.UnLock()
            Throw New Exception("FDT_GET_MONI_ERROR")
        End Try
        Return nNumOfBytes
    End Function


    ''' <summary>
    ''' Also reports how many stored scans were returned; for example, 80 bytes with 4 channels (8
    ''' bytes per scan) gives nNumOfScan 10.
    ''' </summary>
    Public Overrides Function FDT_GetMoni(ByRef nNumOfScan As Integer, ByRef bytDirectDAT() As Byte) As Integer
        Dim nNumOfBytes As Integer
        Dim bytData(0) As Byte

        Try
            If m_cThreadLock.Lock_Once() Then
                Dim nIndexOfData As Integer = m_cDraBuf.nIndexData
                nNumOfBytes = m_cDraBuf.GetData(bytData, m_nIndex_ReadMoniDraBuf, nIndexOfData)
                m_nIndex_ReadMoniDraBuf = nIndexOfData
                If nNumOfBytes > 0 Then
                    nNumOfBytes = m_cMoni_SetArray.SetArray_CheckAsyncDataTop(bytData)
                    If nNumOfBytes > 0 Then
                        Dim bytDirectDAT_BeforeBit(0) As Byte
                        Call m_cMoni_SetArray.SetArrayLengthMultiple(bytData, nNumOfBytes, bytDirectDAT_BeforeBit)
                        Call m_cMoni_SetArray.GetDirectDatArray_FromRecvFDT(bytDirectDAT_BeforeBit, bytDirectDAT)
                        nNumOfScan = bytDirectDAT.Length \ m_nSize_OneScan
                    End If
                End If
                Call m_cThreadLock.UnLock()
            End If
        Catch ex As Exception
            ' Unlike the other overloads, errors here are not rethrown; the lock is released and
            ' the count reached so far is returned.
            Call m_cThreadLock.UnLock()
        End Try
        Return nNumOfBytes
    End Function

    Private m_cFs_ForSaveDirectDAT As System.IO.FileStream
    Private m_cBw_ForSaveDirectDAT As System.IO.BinaryWriter
    ''' <summary>
    ''' The file for m_nCount_File is created from scratch and presized to the full file capacity;
    ''' Close_TempFile_ForSaveDirectDAT later trims it.
    ''' </summary>
    Private Sub Open_TempFile_ForSaveDirectDAT()
        ' Files are named from the file count and the extension, so count 3 with ".dat" gives
        ' "3.dat".
        m_sF_MeasFDT = System.IO.Path.Combine(m_sPath, m_nCount_File.ToString & m_sExtn)
        ' A leftover file of the same name is deleted first, because FileMode.CreateNew fails if
        ' the file exists.
        If System.IO.File.Exists(m_sF_MeasFDT) Then System.IO.File.Delete(m_sF_MeasFDT)
        Try
            m_cFs_ForSaveDirectDAT = New System.IO.FileStream(m_sF_MeasFDT, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write)
        Catch ex As Exception
            Throw
        End Try
        Try
            m_cBw_ForSaveDirectDAT = New System.IO.BinaryWriter(m_cFs_ForSaveDirectDAT, System.Text.Encoding.GetEncoding(0))
        Catch ex As Exception
            m_cFs_ForSaveDirectDAT.Close()
            m_cFs_ForSaveDirectDAT = Nothing
            Throw
        End Try
        Try
            Dim nLength As Long
            nLength = m_nSize_DirectDAT
            ' If presizing fails, the file is closed and the error is reported as FDT_SAVE_ERROR.
            m_cBw_ForSaveDirectDAT.BaseStream.SetLength(nLength)
            m_cBw_ForSaveDirectDAT.Flush()
        Catch ex As Exception
            Call Close_TempFile_ForSaveDirectDAT()
            Throw New Exception("FDT_SAVE_ERROR")
        End Try
    End Sub
    Private Sub Close_TempFile_ForSaveDirectDAT()
        If Not m_cBw_ForSaveDirectDAT Is Nothing Then
            ' Cuts the presized file down to the bytes actually written, so a partly filled last
            ' file has no padding at the end.
            m_cBw_ForSaveDirectDAT.BaseStream.SetLength(m_nCount_DirectDAT)
            m_cBw_ForSaveDirectDAT.Flush()
            m_cBw_ForSaveDirectDAT.Close()
            m_cBw_ForSaveDirectDAT = Nothing
        End If
        If Not m_cFs_ForSaveDirectDAT Is Nothing Then
            m_cFs_ForSaveDirectDAT.Close()
            m_cFs_ForSaveDirectDAT = Nothing
        End If
    End Sub
    ''' <summary>
    ''' The numbered mark file shows that the data file of the same number is complete; PostFDT and
    ''' NextFDT create it only after that file is closed.
    ''' </summary>
    Private Sub Create_MarkTempFile()
        Dim sF_MarkTempFile As String
        sF_MarkTempFile = System.IO.Path.Combine(m_sPath, m_nCount_File.ToString & m_sMarkExtn)
        ' File.Copy without overwrite throws if a mark of that name already exists in m_sPath.
        System.IO.File.Copy(m_sF_BaseMark, sF_MarkTempFile)
    End Sub
    Private Sub Create_EndTempFile()
        Dim sF_MarkTempFile As String
        sF_MarkTempFile = System.IO.Path.Combine(m_sPath, "END" & m_sMarkExtn)
        System.IO.File.Copy(m_sF_BaseMark, sF_MarkTempFile)
    End Sub

    ''' <summary>
    ''' Sends the IP and port as "Z-IPPORT-SET address/port" and reads the ASCII reply.
    ''' </summary>
    Public Overrides Sub Z_IPPORT_SET_Command(ByVal sIP As String, ByVal nPort As Integer)
        Try
            ' Uses the blocking Lock, unlike the data paths, so this command waits its turn
            ' instead of being skipped, and the Finally block always releases the lock.
            Call m_cThreadLock.Lock()
            m_cIF.SendCommand("Z-IPPORT-SET " & sIP & "/" & nPort.ToString)
            m_cIF.ReadAscii()
        Catch
            Throw
        Finally
            Call m_cThreadLock.UnLock()
        End Try
    End Sub

End Class
