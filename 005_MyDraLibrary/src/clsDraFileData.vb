' Converts between per-channel temporary files and interleaved 16-bit sample files. The temp
' directory and extensions are set through write-only properties. Setting the directory or the
' Int16 extension relists and sorts the matching temp files, and SaveData interleaves that list,
' one Int16 per file per frame, into a single data file. LoadData_ToTempSingleFile goes the other
' way: it splits an interleaved file into one file per valid channel, passing each value through
' the channel's GetPhysicData. JointDat places whole frames of several interleaved files side by
' side. Long runs report their frame count through evtSetCount and let a handler cancel after each
' frame through a ByRef flag.
Imports MyDraLibrary.clsDraFileInfo
Imports MyDraLibrary.clsDraFileInfoCollection
Imports MyDraLibrary.clsDraFileData
Imports System.IO

''' <summary>
''' One instance holds one temp directory and its file listing. SaveData and JointDat share the
''' stream fields below, so a call must finish before another starts on the same instance.
''' </summary>
Public Class clsDraFileData
    Implements IDisposable

    'Disposeされたかどうか
    Protected m_blnDisposed As Boolean = False


    'Tempディレクトリパス
    Private m_sTempPath As String

    'Int16 temp file extension (***.bin)
    Private m_sExtnTempInt16 As String = ".bin"
    ''' <summary>
    ''' Extension of the per-channel files written by LoadData_ToTempSingleFile; the property
    ''' setters never list files with this extension.
    ''' </summary>
    Private m_sExtnTempSingle As String = ".sng"

    ''' <summary>
    ''' Extension forced onto the destination path in SaveData.
    ''' </summary>
    Private m_sExtnData As String = ".dat"

    ''' <summary>
    ''' Directory listing built by the sTempPath and sExtnTempInt16 setters; m_cFis holds the
    ''' ordinally sorted result, which fixes the channel order in SaveData.
    ''' </summary>
    Private m_cDi As System.IO.DirectoryInfo
    Private m_cFis() As System.IO.FileInfo


    'Joint用
    Private m_cFs_Source() As System.IO.FileStream
    ''' <summary>
    ''' The source streams and readers, and the destination stream and writer, live in fields only
    ''' while SaveData or JointDat runs; each method closes them and sets them to Nothing in its
    ''' Finally block.
    ''' </summary>
    Private m_cBr_Source() As System.IO.BinaryReader
    Private m_cFs_Dest As System.IO.FileStream
    Private m_cBw_Dest As System.IO.BinaryWriter


    '******************************************************************
    'Summary: Dispose
    'Argument: 
    'Return: 
    'Explain: 
    ' 
    'History: 2015/02/20 First Written
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Streams are opened and closed inside each method, so disposing drops the cached
        ' directory listing; the flag makes repeat calls do nothing.
        If Not m_blnDisposed Then

            m_cDi = Nothing
            m_cFis = Nothing

            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    '******************************************************************
    'Summary: Set temp directory path
    'Argument: 
    'Return: 
    'Explain: 
    ' 
    'History: 2015/11/17 First Written
    '         
    Public WriteOnly Property sTempPath As String
        Set(ByVal value As String)
            m_sTempPath = value

            m_cDi = Nothing
            m_cDi = New System.IO.DirectoryInfo(m_sTempPath)
            ' Only names ending in the current Int16 extension are picked up, e.g. "*.bin" with
            ' the default.
            m_cFis = m_cDi.GetFiles("*" & m_sExtnTempInt16)
            ' Channel files are named by channel number ("001.bin" ...); Mono lists a folder unsorted.
            Array.Sort(m_cFis, Function(a, b) String.CompareOrdinal(a.Name, b.Name))

        End Set
    End Property


    '******************************************************************
    'Summary: Set temp file extension
    ' 
    'History: 2016/04/16 First Written
    '         
    Public WriteOnly Property sExtnTempInt16 As String
        Set(ByVal value As String)
            m_sExtnTempInt16 = value

            m_cDi = Nothing
            ' Relists using the current temp path, so sTempPath must be set first; a Nothing path
            ' makes the DirectoryInfo constructor throw.
            m_cDi = New System.IO.DirectoryInfo(m_sTempPath)
            m_cFis = m_cDi.GetFiles("*" & m_sExtnTempInt16)
            Array.Sort(m_cFis, Function(a, b) String.CompareOrdinal(a.Name, b.Name))

        End Set
    End Property

    '******************************************************************
    'Summary: Data ext
    ' 
    'History: 2016/04/16 First Written
    '         
    Public WriteOnly Property sExtnData As String
        Set(ByVal value As String)
            ' Stored only; read when SaveData builds the destination name.
            m_sExtnData = value
        End Set
    End Property

    '******************************************************************
    'Summary: Single temp file ext
    ' 
    'History: 2016/04/16 First Written
    '         
    Public WriteOnly Property sExtnTempSingle As String
        Set(ByVal value As String)
            ' Stored only; used for the file names written by LoadData_ToTempSingleFile.
            m_sExtnTempSingle = value
        End Set
    End Property




    '******************************************************************
    'Summary: End of writing
    'Argument: 
    'Return: 
    'Explain: 
    ' 
    'History: 2015/02/20 First Written
    '         
    Public Event evtWriteEnd(sender As Object, ByRef blnCanceled As Boolean)


    '******************************************************************
    'Summary: End of writing (with count arg.)
    'Argument: 
    'Return: 
    'Explain: 
    ' 
    'History: 2015/05/01 First Written
    '         
    Public Event evtWriteEnd_WithCount(sender As Object, nCount As Integer, ByRef blnCanceled As Boolean)
    Public Event evtSetCount(sender As Object, nCount As Integer)
    Public Event evtSetSize(sender As Object, nSize As Integer, nNumOfSamp As Integer)

    '******************************************************************
    'Summary: Save int16 setting data
    'Argument: sF: destination file full path
    'Return: 
    'Explain: Save data
    ' 
    'History: 2016/06/05 First Written
    '         
    Public Sub SaveData(sF As String)
        Dim nN As Integer
        Dim nS As Long
        Dim i As Integer
        Dim sh As Short
        Dim nNumOfSamp As Integer

        Dim blnCanceled As Boolean

        nS = 0
        nN = 0

        ' Every temp file must hold the same number of bytes, because each output frame takes one
        ' Int16 from each file. nS ends as that common size, or 0 when the listing is empty, which
        ' yields an empty data file. m_cFis is Nothing until sTempPath is set, so that property
        ' must be set before this call.
        For Each fi As System.IO.FileInfo In m_cFis
            If nN > 0 AndAlso nS <> fi.Length Then
                Throw New Exception("FileSize does not agree")
            End If
            nS = fi.Length
            nN += 1
        Next

        nN = 0
        'Open sources
        ReDim m_cFs_Source(m_cFis.Length - 1)
        ReDim m_cBr_Source(m_cFis.Length - 1)

        ' Readers are opened in sorted listing order, and that order becomes the column order of
        ' every output frame, e.g. values from 001.bin, then 002.bin, then 003.bin.
        For Each fi As System.IO.FileInfo In m_cFis
            Try
                m_cFs_Source(nN) = New System.IO.FileStream(fi.FullName, FileMode.Open, FileAccess.Read)
            Catch ex As Exception
                ' If a later file fails to open, the streams already opened for earlier files are
                ' closed before the exception is rethrown.
                For ii = 0 To nN - 1
                    m_cFs_Source(ii).Close()
                    m_cBr_Source(ii).Close()
                    m_cFs_Source(ii) = Nothing
                    m_cBr_Source(ii) = Nothing
                Next
                Throw

            End Try

            Try
                ' The encoding only affects string reads and writes, which this class never makes.
                m_cBr_Source(nN) = New System.IO.BinaryReader(m_cFs_Source(nN), System.Text.Encoding.GetEncoding(0))
            Catch ex As Exception
                m_cFs_Source(nN).Close()
                m_cFs_Source(nN) = Nothing
                Throw

            End Try
            nN += 1
        Next


        'Open destination file
        sF = System.IO.Path.ChangeExtension(sF, m_sExtnData)
        ' The destination extension was just replaced with m_sExtnData, so "run.daq" is written as
        ' "run.dat" with the default; FileMode.Create overwrites an existing file.
        Try
            m_cFs_Dest = New System.IO.FileStream(sF, FileMode.Create, FileAccess.Write)
        Catch ex As Exception
            For ii = 0 To m_cFs_Source.Length - 1
                m_cFs_Source(ii).Close()
                m_cBr_Source(ii).Close()
                m_cFs_Source(ii) = Nothing
                m_cBr_Source(ii) = Nothing
            Next
            Throw
        End Try

        Try
            m_cBw_Dest = New System.IO.BinaryWriter(m_cFs_Dest, System.Text.Encoding.GetEncoding(0))
        Catch ex As Exception
            For ii = 0 To m_cFs_Source.Length - 1
                m_cFs_Source(ii).Close()
                m_cBr_Source(ii).Close()
                m_cFs_Source(ii) = Nothing
                m_cBr_Source(ii) = Nothing
            Next
            m_cFs_Dest.Close()
            m_cFs_Dest = Nothing
            Throw
        End Try

        '-------------


        'サンプル数
        nNumOfSamp = nS \ 2

        ' nNumOfSamp is the count of Int16 values per file, e.g. 2000-byte files give 1000 frames;
        ' handlers receive it once, before any frame is written.
        RaiseEvent evtSetCount(Me, nNumOfSamp)


        '------
        blnCanceled = False
        Try

            nN = 0
            ' Each pass writes one frame holding one Int16 from every source in listing order, so
            ' N files of 2000 bytes produce an output of N*2000 bytes.
            Do While nN <> nNumOfSamp

                For i = 0 To m_cFs_Source.Length - 1
                    '１つ読む
                    sh = m_cBr_Source(i).ReadInt16

                    '１つ書く
                    m_cBw_Dest.Write(sh)
                Next

                nN += 1

                ' The handler may set blnCanceled after any frame, including the last. The
                ' exception then passes through the Finally, which still flushes and closes
                ' everything and leaves a partly written file.
                RaiseEvent evtWriteEnd(Me, blnCanceled)
                If blnCanceled Then
                    Throw New Exception("CANCEL")
                End If
            Loop

        Catch ex As Exception
            Throw

        Finally
            'バッファに残っているデータを書き込む
            m_cBw_Dest.Flush()

            'Close dest
            m_cBw_Dest.Close()
            m_cFs_Dest.Close()
            m_cBw_Dest = Nothing
            m_cFs_Dest = Nothing

            'Close source
            For ii = 0 To m_cFs_Source.Length - 1
                m_cFs_Source(ii).Close()
                m_cBr_Source(ii).Close()
                m_cFs_Source(ii) = Nothing
                m_cBr_Source(ii) = Nothing
            Next

        End Try

    End Sub

    '******************************************************************
    'Summary: Load int16 setting data, save each channel as single temp file
    'Argument: sF: source file full path
    '          cDraConds: conditions of channels
    'Return: 
    'Explain: Load and Save data
    ' 
    'History: 2016/04/16 First Written
    '         
    Public Sub LoadData_ToTempSingleFile(sF As String, cDraConds As clsDraCondCollection)
        Dim cFs_Source As System.IO.FileStream
        Dim cBr_Source As System.IO.BinaryReader

        Dim nNumOfSamp As Integer
        Dim nNumOfValidCh As Integer
        Dim sh() As Int16
        Dim cDraChConds As clsDraChCondCollection
        Dim nCount As Integer

        'Open data
        Try
            ' The input is read whole into memory, and then each valid channel is written to its
            ' own file.
            cFs_Source = New System.IO.FileStream(sF, FileMode.Open, FileAccess.Read)
        Catch ex As Exception
            Throw

        End Try

        Try
            cBr_Source = New System.IO.BinaryReader(cFs_Source, System.Text.Encoding.GetEncoding(0))
        Catch ex As Exception
            cFs_Source.Close()
            cFs_Source = Nothing
            Throw

        End Try

        nNumOfValidCh = cDraConds.GetValidNumOfCh
        ' Frames per channel come from integer division of the byte count. For example, 1000 bytes
        ' with 3 valid channels give 1000\2=500 values and 500\3=166 frames, and the trailing 2
        ' values are never read. Zero valid channels makes this division throw.
        nNumOfSamp = cFs_Source.Length \ 2 \ nNumOfValidCh

        ' sh holds the interleaved values frame by frame, nNumOfValidCh values per frame.
        ReDim sh(nNumOfValidCh * nNumOfSamp - 1)
        Try
            For i = 0 To sh.Length - 1
                sh(i) = cBr_Source.ReadInt16
            Next

        Catch ex As Exception
            Throw
        Finally
            cBr_Source.Close()
            cBr_Source = Nothing
            cFs_Source.Close()
            cFs_Source = Nothing
        End Try

        cDraChConds = New clsDraChCondCollection
        ' The valid channels are taken in list order as the columns of each frame; nCount below is
        ' a channel's position in that list.
        cDraConds.GetValidDraChConds(cDraChConds)

        nCount = 0
        For Each cDraChCond As clsDraChCond In cDraChConds.GetValueList
            Dim cBw_Dest As BinaryWriter
            ' Each channel goes to a file named by its zero-padded nChSeries, e.g. series 7
            ' becomes "007.sng" in the temp directory.
            sF = System.IO.Path.Combine(m_sTempPath, cDraChCond.nChSeries.ToString("000") & m_sExtnTempSingle)

            Try
                ' CreateNew makes the open fail if that channel's file already exists, so loading
                ' into a directory that still holds it throws.
                cFs_Source = New System.IO.FileStream(sF, FileMode.CreateNew, FileAccess.Write)
            Catch ex As Exception
                cDraChConds = Nothing
                Throw

            End Try

            Try
                cBw_Dest = New System.IO.BinaryWriter(cFs_Source, System.Text.Encoding.GetEncoding(0))
            Catch ex As Exception
                cDraChConds = Nothing
                cFs_Source.Close()
                cFs_Source = Nothing
                Throw
            End Try


            '------
            Try
                For i = 0 To nNumOfSamp - 1
                    ' The value for frame i of this channel sits at nCount + i*nNumOfValidCh; with
                    ' 3 channels, for example, the second channel reads indexes 1, 4, 7 and so on.
                    ' Each value is converted by the channel's GetPhysicData before it is written.
                    cBw_Dest.Write(cDraChCond.GetPhysicData(sh(nCount + i * nNumOfValidCh)))
                Next
            Catch ex As Exception
                Throw

            Finally
                'Close
                cDraChConds = Nothing

                cBw_Dest.Close()
                cBw_Dest = Nothing
                cFs_Source.Close()
                cFs_Source = Nothing
            End Try

            nCount += 1
        Next


    End Sub


    '******************************************************************
    'Summary: Joint as *.dat
    'Argument: sF_Source(): source files. The order is joint order
    '          nNumOfCh(): Num of ch for source files.
    '          Be aware of number and order are same as sF_Source()
    '          sF_Dest: destination file full path
    'Return: 
    'Explain: Jointed data
    '         Only int16 is correct (*.daq or *.dat)
    '          非同期処理には対応しない（突き合わせヤヤコシイ）
    ' 
    'History: 2016/04/01 First Written
    '         
    Public Sub JointDat(sF_Source() As String, nNumOfCh() As Integer, sF_Dest As String)
        Dim nSizeOfReadByte() As Integer
        Dim nSizeOfFs_Source() As Integer
        Dim nNumOfSamp As Integer
        Dim yy() As Byte

        Dim nSumSizeOfFs_Source As Long

        ' Bytes per frame for each source are two for each of its channels, so a 3-channel file
        ' contributes 6 bytes per frame.
        ReDim nSizeOfReadByte(sF_Source.Length - 1)
        ReDim nSizeOfFs_Source(sF_Source.Length - 1)
        For ii = 0 To sF_Source.Length - 1
            nSizeOfReadByte(ii) = nNumOfCh(ii) * 2
        Next


        'Open sources
        ReDim m_cFs_Source(sF_Source.Length - 1)
        ReDim m_cBr_Source(sF_Source.Length - 1)

        For ii = 0 To sF_Source.Length - 1
            Try
                ' Sources are opened in array order, which is also the order their channel blocks
                ' appear in each output frame.
                m_cFs_Source(ii) = New System.IO.FileStream(sF_Source(ii), FileMode.Open, FileAccess.Read)
            Catch ex As Exception
                For nn = 0 To ii - 1
                    m_cFs_Source(nn).Close()
                    m_cBr_Source(nn).Close()
                    m_cFs_Source(nn) = Nothing
                    m_cBr_Source(nn) = Nothing
                Next
                Throw

            End Try

            Try
                m_cBr_Source(ii) = New System.IO.BinaryReader(m_cFs_Source(ii), System.Text.Encoding.GetEncoding(0))
            Catch ex As Exception
                m_cFs_Source(ii).Close()
                m_cFs_Source(ii) = Nothing
                Throw

            End Try
        Next

        'Open destination file
        Try
            ' FileMode.Create overwrites any existing destination; unlike in SaveData, the path is
            ' used exactly as given.
            m_cFs_Dest = New System.IO.FileStream(sF_Dest, FileMode.Create, FileAccess.Write)
        Catch ex As Exception
            For nn = 0 To m_cFs_Source.Length - 1
                m_cFs_Source(nn).Close()
                m_cBr_Source(nn).Close()
                m_cFs_Source(nn) = Nothing
                m_cBr_Source(nn) = Nothing
            Next
            Throw
        End Try

        Try
            m_cBw_Dest = New System.IO.BinaryWriter(m_cFs_Dest, System.Text.Encoding.GetEncoding(0))
        Catch ex As Exception
            For nn = 0 To m_cFs_Source.Length - 1
                m_cFs_Source(nn).Close()
                m_cBr_Source(nn).Close()
                m_cFs_Source(nn) = Nothing
                m_cBr_Source(nn) = Nothing
            Next
            m_cFs_Dest.Close()
            m_cFs_Dest = Nothing
            Throw
        End Try


        '-------------

        'Size
        nSumSizeOfFs_Source = 0
        For ii = 0 To sF_Source.Length - 1
            nSumSizeOfFs_Source += m_cFs_Source(ii).Length
        Next

        'Num of Sample
        nNumOfSamp = Integer.MaxValue
        For ii = 0 To sF_Source.Length - 1
            ' Each source's frame count is its length divided by its channel count and by 2 bytes,
            ' and the smallest count wins, so longer sources are cut. For example, 2 channels in
            ' 4000 bytes give 1000 frames and 3 channels in 4800 bytes give 800, so 800 frames of
            ' 10 bytes are written, 8000 bytes in all.
            nSizeOfFs_Source(ii) = m_cFs_Source(ii).Length \ nNumOfCh(ii) \ 2
            nNumOfSamp = Math.Min(nSizeOfFs_Source(ii), nNumOfSamp)

        Next


        'During conversion
        RaiseEvent evtSetCount(Me, nNumOfSamp)


        Dim blnCanceled As Boolean = False
        Dim nCurrentCount As Integer = 0

        Try
            '------
            Do While nCurrentCount < nNumOfSamp

                ' Bytes are copied raw, without decoding to Int16, so each source's frame block
                ' lands unchanged next to the previous source's block.
                For ii = 0 To sF_Source.Length - 1
                    '１ch分読む
                    yy = m_cBr_Source(ii).ReadBytes(nSizeOfReadByte(ii))

                    '１ch分書く
                    m_cBw_Dest.Write(yy)
                Next
                nCurrentCount += 1

                'Raise event (returned blnCanceled)
                RaiseEvent evtWriteEnd_WithCount(Me, nCurrentCount, blnCanceled)

                ' The end check runs before the cancel check, so a cancel set on the final frame
                ' does not throw. An earlier cancel aborts with an exception after the Finally
                ' flushes and closes both sides.
                If nCurrentCount >= nNumOfSamp Then Exit Do

                If blnCanceled Then Throw New Exception("CANCEL")

            Loop

        Catch ex As Exception
            Throw

        Finally
            'バッファに残っているデータを書き込む
            m_cBw_Dest.Flush()

            'Close dest
            m_cBw_Dest.Close()
            m_cFs_Dest.Close()
            m_cBw_Dest = Nothing
            m_cFs_Dest = Nothing

            'Close source
            For nn = 0 To m_cFs_Source.Length - 1
                m_cFs_Source(nn).Close()
                m_cBr_Source(nn).Close()
                m_cFs_Source(nn) = Nothing
                m_cBr_Source(nn) = Nothing
            Next

        End Try

    End Sub


End Class
