' Turns raw FDT sample files left in a temporary folder into finished header and data file pairs
' in the output folder, one pair per source file, on a BackgroundWorker. For each source file the
' data is copied under the current output name, and a header is built from a template with the
' dataset name, the source's creation date and time, and the sample count. Both files are then
' moved out and stamped with that date, and the shared naming state is advanced to the next output
' name. The first class makes one pass when Start is called; the second keeps polling while
' measuring, runs a pass whenever the first controller reports a finished temporary file, and
' stops after an END marker. In both, the setters must be used before Start, and evtEnd closes the
' run with the worker's result text, or "NG" if the worker could not be started.
Imports System.ComponentModel
Imports System.IO
Imports MyDraLibrary

Public Class clsProcessM_SetDraDataFDT
    Inherits clsProcessM

    Private m_cDraCtrls As clsDraCtrlCollection
    Private m_cDraConds As clsDraCondCollection
    Private m_cEnvironPersonal As clsEnvironPersonal
    ''' <summary>
    ''' Working copy of the caller's settings, taken in Start. Its sFileName and sPath_ForWrite name
    ''' the output pair being written; after each file the caller's object receives that name and
    ''' this copy moves on to the next one.
    ''' </summary>
    Private m_cTempEnvironPersonal As clsEnvironPersonal
    Private m_sAppExeName As String
    ''' <summary>
    ''' Folder scanned for source files, which also holds the intermediate header and data files
    ''' before they are moved.
    ''' </summary>
    Private m_sTempPathFDT As String
    ''' <summary>
    ''' Header template loaded afresh for every output header.
    ''' </summary>
    Private m_sTempHedFDT As String
    Private m_cExtns As clsExtns

    Friend Event evtEnd(ByVal sender As Object, ByVal sMsg As String)
    ''' <summary>
    ''' Progress report: 1-based index of the current file, total files in the pass, and sample
    ''' count, or -1 when the count was taken from the file size.
    ''' </summary>
    Friend Event evtSetCount(ByVal sender As Object, ByVal nCount_File As Integer, _
                             ByVal nFile As Integer, ByVal nCount As Integer)
    ''' <summary>
    ''' Raised after each data copy; a handler that sets blnCanceled to True stops the pass with
    ''' "CANCEL".
    ''' </summary>
    Friend Event evtWriteData(ByVal sender As Object, ByRef blnCanceled As Boolean)

    '2017/07/10 for FDT Nave
    Private m_nNumOfSamp_SetDraFDT As Integer
    ''' <summary>
    ''' Total source files in the current pass and the 1-based index of the one being processed,
    ''' read by the progress events.
    ''' </summary>
    Private m_nFile_SetDraFDT As Integer
    Private m_nCount_FileSetDraFDT As Integer

    Sub New()
        MyBase.New()
        Me.m_sProcessName = m_cLocRM.GetString("clsProcessM_SetDraDataFDT.001", Global_CI)
        Me.m_cTempEnvironPersonal = New clsEnvironPersonal
    End Sub

    Friend WriteOnly Property cDraCtrls() As clsDraCtrlCollection
        Set(ByVal value As clsDraCtrlCollection)
            m_cDraCtrls = value
        End Set
    End Property

    Friend WriteOnly Property cDraConds() As clsDraCondCollection
        Set(ByVal value As clsDraCondCollection)
            m_cDraConds = value
        End Set
    End Property

    Friend WriteOnly Property cEnvironPersonal() As clsEnvironPersonal
        Set(ByVal value As clsEnvironPersonal)
            m_cEnvironPersonal = value
        End Set
    End Property

    Friend WriteOnly Property sAppExeName() As String
        Set(ByVal value As String)
            m_sAppExeName = value
        End Set
    End Property

    Friend WriteOnly Property sTempPathFDT() As String
        Set(ByVal value As String)
            m_sTempPathFDT = value
        End Set
    End Property

    Friend WriteOnly Property sTempHedFDT() As String
        Set(ByVal value As String)
            m_sTempHedFDT = value
        End Set
    End Property

    Friend WriteOnly Property cExtns() As clsExtns
        Set(ByVal value As clsExtns)
            m_cExtns = value
        End Set
    End Property

    ''' <summary>
    ''' The settings are copied before the worker starts, so the pass uses the values current at
    ''' this call. Any failure to start ends at once with evtEnd "NG".
    ''' </summary>
    Friend Sub Start()
        Try
            m_blnCanceled = False
            Me.m_cTempEnvironPersonal.CopyProperties(Me.m_cEnvironPersonal)
            Me.m_BGW = New BackgroundWorker
            Me.m_BGW.RunWorkerAsync()
        Catch ex As Exception
            Me.m_BGW = Nothing
            RaiseEvent evtEnd(Me, "NG")
        End Try
    End Sub

    ''' <summary>
    ''' Runs the pass on the worker thread. Any exception, including the "CANCEL" thrown on request,
    ''' becomes the result text instead of leaving the worker.
    ''' </summary>
    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        Try
            Me.SetDraDataFDT()
            e.Result = "OK"
        Catch ex As Exception
            e.Result = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Only a result other than "OK" or "CANCEL" is turned into an error text in m_sProcessMsg. The
    ''' worker is disposed and released before evtEnd is raised.
    ''' </summary>
    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_BGW.RunWorkerCompleted
        Select Case e.Result.ToString
            Case "OK", "CANCEL"
            Case Else
                m_sProcessMsg = Me.SetText_Error(e.Result.ToString)
        End Select
        Me.m_BGW.Dispose()
        Me.m_BGW = Nothing
        RaiseEvent evtEnd(Me, e.Result.ToString)
    End Sub

    ''' <summary>
    ''' Processes the source files in name order. An exception stops the pass: pairs already moved
    ''' stay in the output folder, and the remaining sources stay in the temporary folder.
    ''' </summary>
    Private Sub SetDraDataFDT()
        Dim sF1 As String
        Dim sF2 As String
        Dim nCh As Integer

        'Setter
        '2020/12/07
        Dim dateCreated As Date = Date.Now
        Dim sTempFDTHedFile As String = String.Empty
        Dim sTempFDTDatFile As String = String.Empty
        Dim sNextHedFile As String = String.Empty
        Dim sNextDatFile As String = String.Empty

        'For File Write Event
        Dim cData As clsDraFileData = New clsDraFileData
        ' These handlers forward cData's counts and cancel requests as this class's own events;
        ' the Finally block detaches them whatever the outcome.
        AddHandler cData.evtSetCount, AddressOf SetDraDataFDT_SetCount
        AddHandler cData.evtWriteEnd_WithCount, AddressOf SetDraDataFDT_WriteEnd

        Try
            Dim cDir As New DirectoryInfo(m_sTempPathFDT)
            Dim cFiles() As FileInfo

            '2017/07/10 for FDT Value Naive
            cFiles = cDir.GetFiles("*" & m_cExtns.sFdt & 1.ToString("00"))
            ' Name order as NTFS gives it, so the files are read in the order they were written under Mono too.
            Array.Sort(cFiles, Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))

            ' With no source files the pass ends with "OK" and nothing is written.
            If cFiles.Length = 0 Then Exit Sub
            m_nFile_SetDraFDT = cFiles.Length

            For Loop_File As Integer = 0 To cFiles.Length - 1

                '2017/07/10
                m_nCount_FileSetDraFDT = Loop_File + 1

                sF2 = Path.Combine(m_sTempPathFDT, cFiles(Loop_File).Name)
                ' The source's creation time becomes the measuring date and time in the header,
                ' and the time stamps of both output files.
                dateCreated = System.IO.File.GetCreationTime(sF2)

                '2017/07/10
                nCh = m_cDraConds.ItemByKey(1).cDraChConds.GetCount_OnOff

                ' The intermediate pair in the temporary folder and the final pair in the output
                ' folder share the current output name and differ only in folder.
                sTempFDTHedFile = Path.Combine(m_sTempPathFDT, m_cTempEnvironPersonal.sFileName & m_cExtns.sHed)
                sTempFDTDatFile = Path.Combine(m_sTempPathFDT, m_cTempEnvironPersonal.sFileName & m_cExtns.sDat)

                sNextHedFile = Path.Combine(m_cTempEnvironPersonal.sPath_ForWrite, m_cTempEnvironPersonal.sFileName & m_cExtns.sHed)
                sNextDatFile = Path.Combine(m_cTempEnvironPersonal.sPath_ForWrite, m_cTempEnvironPersonal.sFileName & m_cExtns.sDat)


                ' The source is copied as the data file, and sized, only when exactly one
                ' controller is present.
                If Me.m_cDraCtrls.Count() = 1 Then
                    If File.Exists((sTempFDTDatFile)) = True Then File.Delete(sTempFDTDatFile)
                    File.Copy(sF2, (sTempFDTDatFile))

                    'Setter
                    '2020/12/07
                    Dim fileInfo As New System.IO.FileInfo(sF2)
                    ' Samples per channel at two bytes each. A 96000-byte file with 4 channels on
                    ' gives 96000 \ 4 = 24000, then 24000 \ 2 = 12000 samples. Integer division
                    ' drops any partial sample, and nCh of 0 throws DivideByZeroException, which
                    ' ends the pass with its message.
                    m_nNumOfSamp_SetDraFDT = CInt(fileInfo.Length \ nCh \ 2)
                    fileInfo = Nothing

                    ' Progress is sent with -1 as the count, then listeners may ask to cancel. The
                    ' "CANCEL" exception leaves the current source and its intermediate copy in
                    ' the temporary folder.
                    RaiseEvent evtSetCount(Me, m_nCount_FileSetDraFDT, m_nFile_SetDraFDT, -1)
                    RaiseEvent evtWriteData(Me, m_blnCanceled)
                    If m_blnCanceled Then Throw New Exception("CANCEL")
                End If

                Dim sTempHedFile As String = String.Empty
                Dim cAssemblyAttribute As New clsAssemblyAttribute

                'Setter
                '2020/12/07
                Dim cHedDic As New MyDraLibrary.clsDraFileHeader( _
                                        m_cExtns.sHed, m_sAppExeName, cAssemblyAttribute.GetFileVersion)
                cAssemblyAttribute = Nothing

                ' The template text passes through each change in turn, each call taking the
                ' previous call's result: dataset name set to the output name, then date, time and
                ' sample count.
                cHedDic.LoadHeader(m_sTempHedFDT, sTempHedFile)
                'Change Dataset
                '2025/10/20
                sTempHedFile = cHedDic.GetHeaderString_ChangeDataset(sTempHedFile, _
                                Path.GetFileNameWithoutExtension(sTempFDTDatFile))

                'Change Measuring Data
                sTempHedFile = cHedDic.GetHeaderString_ChangeDate(sTempHedFile, dateCreated)
                sTempHedFile = cHedDic.GetHeaderString_ChangeTime(sTempHedFile, dateCreated)
                sTempHedFile = cHedDic.GetHeaderString_ChangeNumOfSamps(sTempHedFile, _
                                        m_nNumOfSamp_SetDraFDT)

                If File.Exists((sTempFDTHedFile)) = True Then File.Delete(sTempFDTHedFile)
                cHedDic.SaveHeader(sTempFDTHedFile, sTempHedFile)

                ' Moving rather than copying empties the temporary folder of the intermediate
                ' pair. File.Move throws if a file of that name already exists in the output
                ' folder, which stops the pass.
                File.Move(sTempFDTHedFile, sNextHedFile)
                File.Move(sTempFDTDatFile, sNextDatFile)
                ' Both output files get the source's creation time as their creation, write and
                ' access times.
                SetFileTime(sNextHedFile, dateCreated)
                SetFileTime(sNextDatFile, dateCreated)

                ' The caller's settings receive the name just written. The working copy then takes
                ' the name returned by GetNextFile_WithoutDirectoryInfoGetFiles, so the next
                ' source file gets a new pair.
                Me.m_cEnvironPersonal.CopyProperties(Me.m_cTempEnvironPersonal)
                sF1 = Path.Combine(m_cTempEnvironPersonal.sPath_ForWrite, m_cTempEnvironPersonal.sFileName & m_cExtns.sHed)
                sF1 = New clsFileInfo(m_sAppExeName, m_cExtns.sHed, m_cDraConds.ItemByKey(1).cInfoCond.sType). _
                                                        GetNextFile_WithoutDirectoryInfoGetFiles(sF1)
                m_cTempEnvironPersonal.sPath_ForWrite = Path.GetDirectoryName(sF1)
                m_cTempEnvironPersonal.sFileName = Path.GetFileNameWithoutExtension(sF1)

                ' The source is deleted only after its pair is in place. The two intermediate
                ' files were already moved, and File.Delete on a missing path does not throw.
                File.Delete(sF2)
                File.Delete(sTempFDTHedFile)
                File.Delete(sTempFDTDatFile)
            Next

        Catch ex As Exception
            Throw
        Finally
            ' Detaching here prevents cData from keeping this object's handlers after the pass.
            RemoveHandler cData.evtSetCount, AddressOf SetDraDataFDT_SetCount
            RemoveHandler cData.evtWriteEnd_WithCount, AddressOf SetDraDataFDT_WriteEnd
            cData = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the sample count reported by cData for the header and forwards it as progress with the
    ''' current file numbers.
    ''' </summary>
    Private Sub SetDraDataFDT_SetCount( _
            ByVal sender As Object, ByVal nNumOfSamp As Integer)
        m_nNumOfSamp_SetDraFDT = nNumOfSamp
        RaiseEvent evtSetCount(Me, m_nCount_FileSetDraFDT, m_nFile_SetDraFDT, nNumOfSamp)
    End Sub

    ''' <summary>
    ''' blnCanceled is ByRef on both events, so a cancel request set by a listener of evtWriteData
    ''' is passed back to whatever raised evtWriteEnd_WithCount.
    ''' </summary>
    Private Sub SetDraDataFDT_WriteEnd(ByVal sender As Object, ByVal nCount As Integer, _
                                       ByRef blnCanceled As Boolean)
        RaiseEvent evtWriteData(Me, blnCanceled)
    End Sub

    ''' <summary>
    ''' Gives a file one creation, last-write and last-access time.
    ''' </summary>
    Private Sub SetFileTime(ByVal sF As String, ByVal dateDate As Date)
        System.IO.File.SetCreationTime(sF, dateDate)
        System.IO.File.SetLastWriteTime(sF, dateDate)
        System.IO.File.SetLastAccessTime(sF, dateDate)
    End Sub

End Class

'---2015/12/30 NewData在中で検索に引っかかるデータがある場合、すぐにSetDraDataFDTを実行する---
Public Class clsProcessM_SetDraDataFDT_OnMeasFDT
    Inherits clsProcessM

    Private m_cDraCtrls As clsDraCtrlCollection
    Private m_cDraConds As clsDraCondCollection
    Private m_cEnvironPersonal As clsEnvironPersonal
    ''' <summary>
    ''' Working copy of the caller's settings. It names the next output pair and is advanced after
    ''' each converted file, as in the one-pass class.
    ''' </summary>
    Private m_cTempEnvironPersonal As clsEnvironPersonal
    Private m_sAppExeName As String
    Private m_sTempPathFDT As String
    Private m_sTempHedFDT As String
    Private m_cExtns As clsExtns
    ''' <summary>
    ''' Pass request holding an eFlagSetDraDataFDT value. It is set by the evtTempFileEnd handler on
    ''' the raiser's thread and cleared by the worker loop.
    ''' </summary>
    Private nFlagSetDraDataFDT As Integer


    Friend Event evtEnd(ByVal sender As Object, ByVal sMsg As String)

    '--- 2015/11/02 FDT Motion Stop Read Now!を作成して、FDT2個の場合ならデータが変わったのかをチェックできる。
    Friend Event evtFileCreated(ByVal sender As Object)

    '2017/07/10
    Private m_nNumOfSamp_SetDraFDT As Integer
    Private m_nFile_SetDraFDT As Integer
    Private m_nCount_FileSetDraFDT As Integer

    '# SetDraDataFDTの実行ステータス。
    Private Enum eFlagSetDraDataFDT As Integer
        nNone = 0
        nWait = 1
    End Enum


    Sub New()
        MyBase.New()
        Me.m_sProcessName = m_cLocRM.GetString("clsProcessM_SetDraDataFDT.001", Global_CI)
        Me.m_cTempEnvironPersonal = New clsEnvironPersonal
    End Sub

    Friend WriteOnly Property cDraCtrls() As clsDraCtrlCollection
        Set(ByVal value As clsDraCtrlCollection)
            m_cDraCtrls = value
        End Set
    End Property

    Friend WriteOnly Property cDraConds() As clsDraCondCollection
        Set(ByVal value As clsDraCondCollection)
            m_cDraConds = value
        End Set
    End Property

    Friend WriteOnly Property cEnvironPersonal() As clsEnvironPersonal
        Set(ByVal value As clsEnvironPersonal)
            m_cEnvironPersonal = value
        End Set
    End Property

    Friend WriteOnly Property sAppExeName() As String
        Set(ByVal value As String)
            m_sAppExeName = value
        End Set
    End Property

    Friend WriteOnly Property sTempPathFDT() As String
        Set(ByVal value As String)
            m_sTempPathFDT = value
        End Set
    End Property

    Friend WriteOnly Property sTempHedFDT() As String
        Set(ByVal value As String)
            m_sTempHedFDT = value
        End Set
    End Property

    Friend WriteOnly Property cExtns() As clsExtns
        Set(ByVal value As clsExtns)
            m_cExtns = value
        End Set
    End Property

    ''' <summary>
    ''' Same start-up as the one-pass class, but here the worker keeps running until it is cancelled
    ''' or an END marker has been processed.
    ''' </summary>
    Friend Sub Start()
        Try
            m_blnCanceled = False
            Me.m_cTempEnvironPersonal.CopyProperties(Me.m_cEnvironPersonal)
            Me.m_BGW = New BackgroundWorker
            Me.m_BGW.RunWorkerAsync()
        Catch ex As Exception
            Me.m_BGW = Nothing
            RaiseEvent evtEnd(Me, "NG")
        End Try
    End Sub

    ''' <summary>
    ''' Subscribes to the first controller's evtTempFileEnd only while the worker runs, then polls
    ''' the request flag. The handler is removed whether the loop ends by cancellation or by an
    ''' exception. The first controller must be a clsDra162BCtrl for the cast to succeed.
    ''' </summary>
    Private Sub BGW_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles m_BGW.DoWork
        AddHandler DirectCast(Me.m_cDraCtrls.ItemByKey(1), clsDra162BCtrl).evtTempFileEnd, AddressOf SetDraDataFDT
        Try
            While True
                ' Cancellation, set from outside or by SetDraDataFDT after an END marker, ends the
                ' worker with "OK" rather than "CANCEL".
                If m_blnCanceled = True Then
                    e.Result = "OK"
                    Exit While
                End If
                Select Case Me.nFlagSetDraDataFDT
                    Case eFlagSetDraDataFDT.nNone
                    Case eFlagSetDraDataFDT.nWait
                        ' The flag is cleared before the pass, so events that arrive during a pass
                        ' request another pass and later files are still handled.
                        Me.nFlagSetDraDataFDT = eFlagSetDraDataFDT.nNone
                        Me.SetDraDataFDT()
                    Case Else
                End Select
                ' The 10 ms sleep bounds how long a request waits before the worker sees it.
                Threading.Thread.Sleep(10)
            End While
        Catch ex As Exception
            e.Result = ex.Message
        End Try
        RemoveHandler DirectCast(Me.m_cDraCtrls.ItemByKey(1), clsDra162BCtrl).evtTempFileEnd, AddressOf SetDraDataFDT
    End Sub

    ''' <summary>
    ''' Unlike the one-pass class, no error text is stored in m_sProcessMsg; every result goes to
    ''' evtEnd unchanged.
    ''' </summary>
    Private Sub BGW_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles m_BGW.RunWorkerCompleted
        Select Case e.Result.ToString
            Case "OK", "CANCEL"
            Case Else
        End Select
        Me.m_BGW.Dispose()
        Me.m_BGW = Nothing
        RaiseEvent evtEnd(Me, e.Result.ToString)
    End Sub

    ''' <summary>
    ''' Only marks that a pass is wanted. Several events that arrive before the worker looks become
    ''' a single pass, and that pass still finds every file because it lists the folder afresh.
    ''' </summary>
    Private Sub SetDraDataFDT(ByVal sender As Object, ByVal nIndex As Integer)
        If Me.nFlagSetDraDataFDT = eFlagSetDraDataFDT.nNone Then
            Me.nFlagSetDraDataFDT = eFlagSetDraDataFDT.nWait
        End If
    End Sub

    ''' <summary>
    ''' Each marker file names a data file in the same folder, which is turned into an output pair.
    ''' The listing repeats until an END marker has been seen or no markers are left.
    ''' </summary>
    Private Sub SetDraDataFDT()
        Dim sF1 As String
        Dim sFDTFile As String
        Dim nCh As Integer

        'Setter
        '2020/12/07
        Dim dateCreated As Date = Date.Now
        Dim sTempFDTHedFile As String = String.Empty
        Dim sTempFDTDatFile As String = String.Empty
        Dim sNextHedFile As String = String.Empty
        Dim sNextDatFile As String = String.Empty

        ' Set to 1 once the END marker is listed and never cleared within the call. It both
        ' shortens the processing loop by one and ends the Do loop.
        Dim nFileTypeEnd As Integer

        Try
            Do
                Dim cDir As New DirectoryInfo(m_sTempPathFDT)
                Dim cFiles() As FileInfo

                '2017/07/10 for FDT Naive
                cFiles = cDir.GetFiles("*" & m_cExtns.sMarkFdt & 1.ToString("00"))
                ' Name order as NTFS gives it, so the END marker comes last under Mono too.
                Array.Sort(cFiles, Function(a, b) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))

                ' When no markers are left, the method returns without stopping the worker, which
                ' keeps waiting for the next event.
                If cFiles.Length = 0 Then Exit Do

                For Loop_File As Integer = 0 To cFiles.Length - 1

                    ' Only a file named exactly END followed by sMarkFdt and 01 counts as the end
                    ' marker.
                    If cFiles(Loop_File).Name = "END" & Me.m_cExtns.sMarkFdt & 1.ToString("00") Then

                        nFileTypeEnd = 1

                    End If

                Next

                ' With markers a, b and END listed in that order, nFileTypeEnd is 1 and the loop
                ' runs over indexes 0 to 3 - 1 - 1 = 1. So a and b are converted, and END is
                ' neither converted nor deleted.
                For Loop_File As Integer = 0 To cFiles.Length - 1 - nFileTypeEnd

                    Dim sF2 As String = Path.Combine(m_sTempPathFDT, cFiles(Loop_File).Name)
                    sFDTFile = cFiles(Loop_File).Name

                    '2020/08/21
                    sFDTFile = sFDTFile.Replace(m_cExtns.sMarkFdt, m_cExtns.sFdt)

                    ' The data file has the marker's name with sMarkFdt replaced by sFdt, in the
                    ' temporary folder. Its creation time dates the header and the output files.
                    sFDTFile = Path.Combine(m_sTempPathFDT, sFDTFile)
                    dateCreated = System.IO.File.GetCreationTime(sFDTFile)

                    nCh = m_cDraConds.ItemByKey(1).cDraChConds.GetCount_OnOff

                    sTempFDTHedFile = Path.Combine(m_sTempPathFDT, m_cTempEnvironPersonal.sFileName & m_cExtns.sHed)
                    sTempFDTDatFile = Path.Combine(m_sTempPathFDT, m_cTempEnvironPersonal.sFileName & m_cExtns.sDat)
                    sNextHedFile = Path.Combine(m_cTempEnvironPersonal.sPath_ForWrite, m_cTempEnvironPersonal.sFileName & m_cExtns.sHed)
                    sNextDatFile = Path.Combine(m_cTempEnvironPersonal.sPath_ForWrite, m_cTempEnvironPersonal.sFileName & m_cExtns.sDat)

                    ' Only with a single controller is the data file copied and sized. Unlike the
                    ' one-pass class, no progress or cancel events are raised here.
                    If Me.m_cDraCtrls.Count() = 1 Then
                        If File.Exists((sTempFDTDatFile)) = True Then File.Delete(sTempFDTDatFile)
                        File.Copy(sFDTFile, (sTempFDTDatFile))

                        'Setter
                        '2020/12/07
                        Dim fileInfo As New System.IO.FileInfo(sFDTFile)
                        ' Same sample rule as the one-pass class: file length divided by the
                        ' channel count, then by 2 bytes per sample.
                        m_nNumOfSamp_SetDraFDT = CInt(fileInfo.Length \ nCh \ 2)
                        fileInfo = Nothing

                    End If

                    Dim sTempHedFile As String = String.Empty
                    Dim cAssemblyAttribute As New clsAssemblyAttribute

                    'Setter
                    '2020/12/07
                    Dim cHedDic As New MyDraLibrary.clsDraFileHeader( _
                                            m_cExtns.sHed, m_sAppExeName, cAssemblyAttribute.GetFileVersion)
                    cAssemblyAttribute = Nothing

                    ' The header is built from the template in the same order as the one-pass
                    ' class, each change taking the previous text.
                    cHedDic.LoadHeader(m_sTempHedFDT, sTempHedFile)
                    'Change Dataset
                    '2025/10/20
                    sTempHedFile = cHedDic.GetHeaderString_ChangeDataset(sTempHedFile, _
                                    Path.GetFileNameWithoutExtension(sTempFDTDatFile))

                    'Change Measuring Data
                    sTempHedFile = cHedDic.GetHeaderString_ChangeDate(sTempHedFile, dateCreated)
                    sTempHedFile = cHedDic.GetHeaderString_ChangeTime(sTempHedFile, dateCreated)
                    sTempHedFile = cHedDic.GetHeaderString_ChangeNumOfSamps(sTempHedFile, _
                                            m_nNumOfSamp_SetDraFDT)
                    If File.Exists((sTempFDTHedFile)) = True Then File.Delete(sTempFDTHedFile)
                    cHedDic.SaveHeader(sTempFDTHedFile, sTempHedFile)

                    ' The intermediate pair is moved into the output folder and stamped with the
                    ' data file's creation time.
                    File.Move(sTempFDTHedFile, sNextHedFile)
                    File.Move(sTempFDTDatFile, sNextDatFile)
                    SetFileTime(sNextHedFile, dateCreated)
                    SetFileTime(sNextDatFile, dateCreated)

                    ' The caller's settings receive the name just written, and the working copy
                    ' advances to the next output name.
                    Me.m_cEnvironPersonal.CopyProperties(Me.m_cTempEnvironPersonal)
                    sF1 = Path.Combine(m_cTempEnvironPersonal.sPath_ForWrite, m_cTempEnvironPersonal.sFileName & m_cExtns.sHed)
                    sF1 = New clsFileInfo(m_sAppExeName, m_cExtns.sHed, m_cDraConds.ItemByKey(1).cInfoCond.sType). _
                                                            GetNextFile_WithoutDirectoryInfoGetFiles(sF1)
                    m_cTempEnvironPersonal.sPath_ForWrite = Path.GetDirectoryName(sF1)
                    m_cTempEnvironPersonal.sFileName = Path.GetFileNameWithoutExtension(sF1)

                    ' Both the marker and its data file are deleted, so a later listing cannot
                    ' convert the same data twice.
                    File.Delete(sF2)
                    File.Delete(sFDTFile)

                    File.Delete(sTempFDTHedFile)
                    File.Delete(sTempFDTDatFile)

                    ' evtFileCreated follows every converted file except the last one before an
                    ' END marker; for a, b, END it is raised after a only.
                    If Loop_File <> cFiles.Length - 1 - nFileTypeEnd OrElse nFileTypeEnd <> 1 Then
                        RaiseEvent evtFileCreated(Me)
                    End If

                Next

            Loop Until nFileTypeEnd = 1

            ' Setting m_blnCanceled after the END marker makes the worker loop stop with "OK".
            If nFileTypeEnd = 1 Then
                m_blnCanceled = True
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Gives a file one creation, last-write and last-access time, here the data file's creation
    ''' time.
    ''' </summary>
    Private Sub SetFileTime(ByVal sF As String, ByVal dateDate As Date)
        System.IO.File.SetCreationTime(sF, dateDate)
        System.IO.File.SetLastWriteTime(sF, dateDate)
        System.IO.File.SetLastAccessTime(sF, dateDate)
    End Sub

End Class
