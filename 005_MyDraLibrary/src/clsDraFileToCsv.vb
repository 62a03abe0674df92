' Converts a binary capture, stored as a header file and a raw data file that share one base name,
' into one or more CSV files. Convert reads the header through clsDraFileHeader and picks the
' constants table that matches the type string read from it. It builds the settings header once
' with GetCsvString_Header, then for each slice of up to 65000 rows calls SetDestFile for a
' numbered name and WriteData to stream the samples. One BinaryReader is shared by all slices and
' never repositioned, so slices must be written in order. Listeners get evtSetCount once with the
' row count and evtWriteEnd after every row, and the handler for evtWriteEnd can cancel the run.
Option Strict On
Option Explicit On

Imports System.Text

Public Class clsDraFileToCsv : Implements IDisposable
    Protected m_blnDisposed As Boolean = False
    ''' <summary>
    ''' Formatting table for the current conversion. Convert points it at one of the four instances
    ''' below according to the type string, and the header and data writers take every label and
    ''' format through it.
    ''' </summary>
    Private m_cConst As clsConstDra
    Private m_cConstDra162B As New clsConstDra162B
    Private m_cConstDra101 As New clsConstDra101
    Private m_cConstDra107 As New clsConstDra107
    Private m_cConstDra10X As New clsConstDra10X

    Private m_sSourceFile As String
    Private m_sDestFile As String
    Private m_sTimeFormat As String
    Private m_sAppExeName As String
    ''' <summary>
    ''' These extensions replace the source file's extension to find the two inputs. For example,
    ''' source run.bin gives run.hed for the header and run.dat for the samples.
    ''' </summary>
    Private m_sExtnHeader As String = ".hed"
    Private m_sExtnData As String = ".dat"
    ''' <summary>
    ''' Cell separator used in every header and data row.
    ''' </summary>
    Private m_sComma As String = ","

    ''' <summary>
    ''' リソースの開放();
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' The flag makes repeated calls do nothing. Only references are dropped here, because
        ' Convert opens and closes its own files within a single call.
        If (m_blnDisposed = False) Then
            m_cConst = Nothing
            m_cConstDra162B = Nothing
            m_cConstDra101 = Nothing
            m_cConstDra107 = Nothing
            m_cConstDra10X = Nothing

            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="sSourceFile">バイナリファイル名</param>
    ''' <param name="sDestFile">変換後のCSVファイル名</param>
    Sub New(ByVal sSourceFile As String, ByVal sDestFile As String)
        m_sSourceFile = sSourceFile
        m_sDestFile = sDestFile
    End Sub

    ''' <summary>
    ''' Passed to clsDraFileHeader when Convert loads the header, so set it before calling Convert.
    ''' </summary>
    Friend WriteOnly Property sAppExeName() As String
        Set(ByVal value As String)
            m_sAppExeName = value
        End Set
    End Property

    ''' <summary>
    ''' Also passed to clsDraFileHeader, so the header reader and the path built in Convert use the
    ''' same extension.
    ''' </summary>
    Friend WriteOnly Property sExtnHeader() As String
        Set(ByVal value As String)
            m_sExtnHeader = value
        End Set
    End Property

    Friend WriteOnly Property sExtnData() As String
        Set(ByVal value As String)
            m_sExtnData = value
        End Set
    End Property

    ''' <summary>
    ''' Raised after every data row. A handler sets blnCanceled to True to stop, which makes
    ''' WriteData throw an exception with message CANCEL that leaves Convert through its catch
    ''' block.
    ''' </summary>
    Public Event evtWriteEnd(ByVal sender As Object, ByRef blnCanceled As Boolean)
    ''' <summary>
    ''' Raised once per Convert with the total number of data rows, before any file is opened for
    ''' writing, so a listener can size its progress display.
    ''' </summary>
    Public Event evtSetCount(ByVal sender As Object, ByVal nCount As Integer)

    Public Sub Convert()
        Dim nIndexF As Integer
        Dim nIndexL As Integer
        ' Both input paths swap the source extension for the configured ones. If the source name
        ' has no dot, LastIndexOf returns -1 and Substring throws.
        Dim sSrcFillPath As String = m_sSourceFile.Substring(0, m_sSourceFile.LastIndexOf("."c)) & m_sExtnHeader
        Dim sSrcDatPath As String = m_sSourceFile.Substring(0, m_sSourceFile.LastIndexOf("."c)) & m_sExtnData

        Dim cFs_SourceDat As IO.FileStream
        Try
            cFs_SourceDat = New IO.FileStream(sSrcDatPath, IO.FileMode.Open, IO.FileAccess.Read)
        Catch ex As Exception
            Throw
        End Try
        Dim cBr_SourceDat As IO.BinaryReader

        Try
            ' GetEncoding(0) takes the system default code page. If creating the reader fails, the
            ' stream opened above is closed before the exception is passed on.
            cBr_SourceDat = New IO.BinaryReader(cFs_SourceDat, System.Text.Encoding.GetEncoding(0))
        Catch ex As Exception
            cFs_SourceDat.Close()
            cFs_SourceDat = Nothing
            Throw
        End Try
        Dim cChConds As New clsDraChCondCollection
        Dim cSw_Dest As IO.StreamWriter = Nothing  '書き込み先
        Try

        '********************************************
        'DRAファイルの場合 RAWファイルヘッダーの読み込み
        '********************************************
        Dim cDraCondCollection As clsDraCondCollection = Nothing
        Dim cClsDraFileHd As New clsDraFileHeader(m_sExtnHeader, m_sAppExeName, String.Empty)
        Dim sDraFileType As String = String.Empty
        cClsDraFileHd.LoadHeader(sSrcFillPath, sDraFileType)
        '********************************************
        cClsDraFileHd.SetDraCond(sDraFileType, cDraCondCollection)
        '********************************************
        Select Case cDraCondCollection(1).cInfoCond.sType
            Case "DRA-162B"
                m_cConst = m_cConstDra162B
            Case "DRA-101C"
                m_cConst = m_cConstDra101
            Case "DRA-107A"
                m_cConst = m_cConstDra107
            Case "DRA-107X"
                m_cConst = m_cConstDra10X
        End Select

        Dim nNumOfCh As Integer = cDraCondCollection.GetValidNumOfCh ' 162B=有効なch分---> 10Xの場合 =17? <--10Xは常に17しか読み込まない
        ' Each row holds one 16-bit value per valid channel, so rows = bytes / 2 / channels. For
        ' example, a 4000-byte file with 4 channels gives 2000 words and 500 rows. Integer
        ' division drops any trailing partial row, and zero channels makes the division throw.
        Dim nCountData As Integer = CInt((cFs_SourceDat.Length \ 2) \ nNumOfCh)  '10Xの場合、Lengthは常にData数17--> 実際のサンプル点数を計算できない
        Dim cCommonCond As clsDraCommonCond = cDraCondCollection(1).cCommonCond
        Dim cInfoCond As clsDraInfoCond = cDraCondCollection(1).cInfoCond
        RaiseEvent evtSetCount(Me, nCountData)

        cDraCondCollection.GetValidDraChConds(cChConds)

        '(ゾーンで分割) 
        Dim sMonitorToCH_DPoint As String
        ' The decimal-point setting for the sample clock decides the time column format. Zero
        ' gives an empty format string, which WriteData passes to Single.ToString, so the default
        ' formatting is used.
        If m_cConst.GetDPoint(cCommonCond.GetSampleClockSec) = 0 Then
            sMonitorToCH_DPoint = String.Empty
        Else
            sMonitorToCH_DPoint = m_cConst.GetDPointStringForMoni(m_cConst.GetDPoint(cCommonCond.GetSampleClockSec))
        End If
        '======================================================''===================================
        '周波数に対して分割 ただし書き確認関連は一切なし。（確認などはすべてポップアップなので）
        '分割して書き込み（お絵かきを鑑みる）  当然書き込み先もループ
        '======================================================================================
        Dim nNumOfDiviedIndexFL As Integer
        Dim nDiviedCount As Integer = 65000
        Dim sDestFile As String
        ' Built once and reused as the top block of every split file.
        Dim sHeader As String = GetCsvString_Header(cInfoCond, cCommonCond, cChConds)

        '65000v 行を超える場合に 書き込み先を変更（１ファイル　６５０００行/v<--１分割数の行数は今後変更するかも）
            ' Data rows per file, not counting header rows. For example, 130,001 rows give 2 files
            ' with remainder 1, so 3 files. Zero rows give no files at all.
            Dim nDivNum As Integer = System.Math.DivRem(nCountData, nDiviedCount, nNumOfDiviedIndexFL)  '余りがあるときは分割数＋１
            If nNumOfDiviedIndexFL > 0 Then
                nDivNum += 1
            End If

            For nDiviedIndex As Integer = 1 To nDivNum
                ' A single slice keeps the requested file name. With two or more slices, every
                ' file, the first included, gets an _N suffix from SetDestFile.
                If nDiviedIndex = 1 AndAlso nDiviedIndex = nDivNum Then
                    sDestFile = m_sDestFile  'そのままのファイル名
                    nIndexF = 0
                    nIndexL = nCountData - 1
                Else
                    '=====================================
                    'FILEの変更（題名_連番.csv)
                    sDestFile = SetDestFile(nDiviedIndex, nDiviedCount, nCountData, m_sDestFile, nIndexF, nIndexL)
                    '=====================================
                End If
                'ファイル開く
                Try
                    ' False overwrites any existing file of the same name.
                    cSw_Dest = New IO.StreamWriter(sDestFile, False, Encoding.GetEncoding(0))
                Catch ex As Exception
                    Throw
                End Try
                'ヘッダー書き込み 
                cSw_Dest.WriteLine(sHeader)
                cSw_Dest.Flush()  '漏れがないように
                'データ書き込み(実行委＾＾） 64KB以下なら１度で書き込みが可能です
                WriteData(cSw_Dest, cCommonCond, cChConds, cBr_SourceDat, nIndexF, nIndexL, sMonitorToCH_DPoint)
                cSw_Dest.Flush()
                cSw_Dest.Close()
                cSw_Dest = Nothing
            Next

        Catch ex As Exception
            ' On any failure, including a cancel, the current file is flushed and closed with the
            ' rows already written, and the exception is passed on.
            If cSw_Dest IsNot Nothing Then
                cSw_Dest.Flush()  '漏れがないように
                cSw_Dest.Close()
            End If
            Throw   '抜けた場合キャンセルされたということ？
        Finally
            cChConds = Nothing
            ' Runs on success and on failure alike, so the data file is released either way.
            cFs_SourceDat.Close()
            cBr_SourceDat.Close()
            cFs_SourceDat = Nothing
            cBr_SourceDat = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' ファイルヘッダーの書き込みとDest用ファイルの変更
    ''' </summary>
    Private Function SetDestFile(ByVal nDiviedIndex As Integer, _
                              ByVal nDiviedCount As Integer, _
                              ByVal nCount As Integer, _
                              ByVal sDestFile As String, _
                              ByRef nIndexF As Integer, _
                              ByRef nIndexL As Integer) As String

        Dim sExt As String = IO.Path.GetExtension(sDestFile)
        ' Appends _N before the extension and sets the inclusive row range. With 65000 rows per
        ' slice and 130001 rows in total, slice 2 becomes name_2.csv with rows 65000 to 129999.
        ' Slice 3 would reach row 130064, so it is clipped to row 130000.
        sDestFile = sDestFile.Substring(0, sDestFile.LastIndexOf("."c)) & "_" & nDiviedIndex.ToString & sExt
        nIndexF = (nDiviedCount * (nDiviedIndex - 1))
        nIndexL = nIndexF + nDiviedCount - 1
        If nIndexL > (nCount - 1) Then
            nIndexL = (nCount - 1)
        End If

        Return sDestFile

    End Function

    Private Function GetCsvString_Header(ByVal cInfoCond As clsDraInfoCond, _
                                         ByVal cCommonCond As clsDraCommonCond, _
                                         ByVal cChConds As clsDraChCondCollection) As String
        Dim sReturnString As String
        ' Every header line ends in an explicit CRLF, whatever the platform's newline is.
        Dim sCr_Lf As String = CStr(Chr(13)) & CStr(Chr(10))
        Try
            'Header
            sReturnString = String.Empty
            sReturnString &= "TRG TIME," & cCommonCond.dateDT.ToString("yyyy/MM/dd HH:mm:ss") & sCr_Lf
            sReturnString &= "TRG TYPE," & m_cConst.GetTriggerTypeString(cCommonCond.nTriggerType) & sCr_Lf
            sReturnString &= "SMP CLK," & cCommonCond.sngSampleClockMilliSec.ToString & ",(" & "msec" & ".)" & sCr_Lf
            sReturnString &= "MRY," & cCommonCond.nMemory.ToString & ",(" & "Word" & ")" & sCr_Lf
            sReturnString &= "PRE-MRY," & cCommonCond.nPreMemory.ToString & ",(" & "Word" & ")" & sCr_Lf
            sReturnString &= "REC.-MRY," & cCommonCond.nMeasMemory.ToString & ",(" & "Word" & ")" & sCr_Lf

            ' DRA-162B adds one free-run memory line. Other types get three lines for partition
            ' and continuous triggering instead. Both branches end with an empty line.
            If cInfoCond.sType = "DRA-162B" Then
                sReturnString &= "FREERUN-MRY," & cCommonCond.nFreeRunMemory.ToString & ",(" & "Word" & ")" & sCr_Lf
                sReturnString &= sCr_Lf
            Else
                sReturnString &= "DIV-TRG," & m_cConst.GetOnOffString(cCommonCond.nOnOffMemoryPartitionTrigger) & sCr_Lf
                sReturnString &= "CONT.-TRG-MRY," & cCommonCond.nContinuousTriggerScope.ToString & ",(" & "Word" & ")" & sCr_Lf
                sReturnString &= "CONT.-TRG-LVL," & cCommonCond.nContinuousTriggerLevelPercent.ToString & ",(" & "%" & ")" & sCr_Lf
                sReturnString &= sCr_Lf
            End If

            Dim sHead As String = "COND."
            ' Each row from here on is a label plus one cell per channel, in the order
            ' GetValueList returns. WriteData reads samples in that same order, so header columns
            ' and data columns line up.
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & "CH." & cChCond.nChSeries.ToString
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "NAME"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & cChCond.sName
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "MODE"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & m_cConst.GetBvString(cChCond.nBvNum)
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "COEFF.-A"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & cChCond.sngCoeffA.ToString
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "COEFF.-B"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & cChCond.sngCoeffB.ToString
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "DPOINT"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & m_cConst.GetDPointString(cChCond.nDPoint)
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "UNIT"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & cChCond.sUnit
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "L.P.F."
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & m_cConst.GetLpfString(cChCond.nLpfNum)
            Next
            sReturnString &= (sHead & sCr_Lf)

            '-------------------------
            'Av.(MEMO)の場合はAve.Num-->Av.
            '-------------------------
            sHead = "AVE."
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & m_cConst.GetAveString(cChCond.nAveNum)
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "DTG ON/OFF"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & m_cConst.GetOnOffString(cChCond.nDTrgOnOff)
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "DTG TYPE"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & m_cConst.GetDTrgTypeString(cChCond.nDTrgTypeNum)
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "DTG LVL"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & cChCond.sngDTrgLevel.ToString
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "RANGE"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & m_cConst.GetRangeString(cChCond.nRangeNum)
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "CAL"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & cChCond.sngCal.ToString
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "SENSE"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & cChCond.sngSense.ToString
            Next
            sReturnString &= (sHead & sCr_Lf)

            ' Limit settings come in pairs: an on/off flag turned into text by the constants
            ' table, followed by the raw level value.
            sHead = "UPPER ON/OFF"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & m_cConst.GetOnOffString(cChCond.nUpperOnOff)
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "UPPER"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & cChCond.sngUpperLevel.ToString
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "LOWER ON/OFF"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & m_cConst.GetOnOffString(cChCond.nLowerOnOff)
            Next
            sReturnString &= (sHead & sCr_Lf)

            sHead = "LOWER"
            For Each cChCond As clsDraChCond In cChConds.GetValueList
                sHead &= m_sComma & cChCond.sngLowerLevel.ToString
            Next
            sReturnString &= (sHead & sCr_Lf)

        Catch
            Throw
        End Try
        Return sReturnString

    End Function

    ''' <summary>
    ''' Writes two column-title rows, then rows nIndexF through nIndexL inclusive. The indexes only
    ''' set the time values and how many rows are written; the samples come from wherever the reader
    ''' currently stands.
    ''' </summary>
    Private Sub WriteData(ByVal cSw_Dest As IO.StreamWriter, _
                          ByVal cCommonCond As clsDraCommonCond, _
                          ByVal cChConds As clsDraChCondCollection, _
                          ByVal cBr_SourceDat As IO.BinaryReader, _
                          ByVal nIndexF As Integer, _
                          ByVal nIndexL As Integer, _
                          ByVal sFormatTime As String)

        Dim sLine As String
        Dim i As Integer = 0 'ミニッツプログレスバー関連
        Dim blnCancel As Boolean = False
        Try
            '------------------------------------
            'Headerの書き込み前に変数定義
            '------------------------------------
            'Header書き込み 
            sLine = "TIME"
            For Each clsDraChCondT As clsDraChCond In cChConds.GetValueList()
                sLine &= (m_sComma + "CH.") + clsDraChCondT.nChSeries.ToString
            Next
            cSw_Dest.WriteLine(sLine)
            '-----------------------------
            sLine = "(" & "Sec" & ".)"
            For Each clsDraChCondH As clsDraChCond In cChConds.GetValueList
                sLine &= m_sComma & clsDraChCondH.sName
            Next
            cSw_Dest.WriteLine(sLine)

            '------------------------------------
            'データの書き込み  ※sngに変換するのはこちらで
            '------------------------------------

            Dim sngSampleClockSec As Single = cCommonCond.GetSampleClockSec
            ' Time is the absolute row index times the sample period, so it runs on across split
            ' files. For example, with a 0.001 s clock, the first row of the second slice (i =
            ' 65000) shows 65.
            For i = nIndexF To nIndexL
                sLine = (sngSampleClockSec * i).ToString(sFormatTime)
                For Each cChCond As clsDraChCond In cChConds.GetValueList
                    ' Reads exactly one little-endian Int16 per channel for each row and converts
                    ' it to text through the channel's own settings.
                    sLine &= m_sComma & cChCond.GetPhysicString(cBr_SourceDat.ReadInt16(), String.Empty, Single.PositiveInfinity)
                Next
                cSw_Dest.WriteLine(sLine)

                'イベント発生でプログレスバーを進める
                RaiseEvent evtWriteEnd(Me, blnCancel)
                If blnCancel = True Then
                    Throw New Exception("CANCEL")
                End If
            Next
        Catch
            Throw
        End Try
    End Sub

End Class
