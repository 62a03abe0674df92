' Rebuilds a measurement data collection from a folder of per-channel temporary files, each
' holding raw 32-bit floats. Key 0 is created first as the time axis, then one item per channel
' series from the conditions. Channels that are switched off get an empty item only when
' blnMakeHoleCh is set. Each matching file is read whole and stored under the channel number taken
' from its file name. The time axis is then filled at the sample clock, using the sample count of
' the last file read, and the view range is set to cover every point.
Option Strict On
Option Explicit On
Imports System.IO
Imports System.Text

Public Class clsDataTool

    Friend Sub MakeDatas_FromTempSingleFile(ByRef cDatas As MyData.clsItemCollection, _
                    ByVal cDraConds As MyDraLibrary.clsDraCondCollection, ByVal sTempPath As String, ByVal cExtns As clsExtns, ByVal blnMakeHoleCh As Boolean)

        Dim nNumOfData As Integer
        Dim sngMax As Single

        Dim cConst As New MyDraLibrary.clsConst

        '時間クロックを作成する
        Dim cItem As New MyData.clsItemSingle
        cDatas.Add(0, cItem)
        cItem = Nothing

        Dim cDraCommonCond As MyDraLibrary.clsDraCommonCond
        ' The sample clock and its decimal places come from the condition keyed 1, so the
        ' collection must contain that key.
        cDraCommonCond = cDraConds.ItemByKey(1).cCommonCond
        If cConst.GetDPoint(cDraCommonCond.GetSampleClockSec) = 0 Then
            cDatas.SetFormatByKey(0, String.Empty)
        Else
            cDatas.SetFormatByKey(0, cConst.GetDPointStringForMoni(cConst.GetDPoint(cDraCommonCond.GetSampleClockSec)))
        End If

        'その他のＣＨを作成する
        cConst = Nothing

        Dim cConst_Moni As New clsConst

        For Each cDraCond As MyDraLibrary.clsDraCond In cDraConds.GetValueList
            For Each cDraChCond As MyDraLibrary.clsDraChCond In cDraCond.cDraChConds.GetValueList
                ' Only channels with nOnOff = 1 get a name, unit and display format; others are
                ' added as bare items only when blnMakeHoleCh is True.
                If cDraChCond.nOnOff = 1 Then
                    cItem = New MyData.clsItemSingle
                    cDatas.Add(cDraChCond.nChSeries, cItem)
                    cItem.nChSeries = cDraChCond.nChSeries
                    cItem.sName = cDraChCond.sName
                    cItem.sUnit = cDraChCond.sUnit
                    cItem.sFormat = cConst_Moni.MoniDPointString(cDraChCond.nDPoint)
                    cItem = Nothing
                ElseIf blnMakeHoleCh Then
                    cItem = New MyData.clsItemSingle
                    cDatas.Add(cDraChCond.nChSeries, cItem)
                    cItem = Nothing
                End If
            Next
        Next

        '全てIsHoleに設定する
        cDatas.SetHoleData(Single.PositiveInfinity)
        cDatas.SetInit(0)

        cConst_Moni = Nothing

        Dim cDi As New System.IO.DirectoryInfo(sTempPath)
        Dim cFIs() As System.IO.FileInfo
        cFIs = cDi.GetFiles("*" & cExtns.sTempSingle)

        Dim nCh As Integer
        For Each cFI As System.IO.FileInfo In cFIs
            Dim fs As FileStream
            Try
                fs = New FileStream(cFI.FullName, FileMode.Open, FileAccess.Read)
            Catch ex As Exception
                Throw
            End Try
            Dim br As BinaryReader
            Try
                ' The encoding passed here has no effect on ReadSingle, which is the only read
                ' used below.
                br = New BinaryReader(fs, Encoding.GetEncoding(0))
            Catch ex As Exception
                fs.Close()
                fs = Nothing
                Throw
            End Try
            ' Integer division by 4 drops any trailing partial value; for example, a 4002-byte
            ' file gives 1000 samples. nNumOfData is overwritten for each file, so the time axis
            ' below follows the last file read.
            nNumOfData = CInt(cFI.Length \ 4)
            Dim sngData_Read() As Single
            ReDim sngData_Read(nNumOfData - 1)
            Try
                For ncntRead As Integer = 0 To nNumOfData - 1
                    sngData_Read(ncntRead) = br.ReadSingle
                Next
            Catch ex As Exception
                Throw
            Finally
                ' The Finally block closes the stream and the reader whether or not every value
                ' was read.
                fs.Close()
                br.Close()
                fs = Nothing
                br = Nothing
            End Try

            ' The file name without its extension must parse as an integer, for example "3" for
            ' channel key 3. Otherwise CInt throws after the data has already been read.
            nCh = CInt(Path.GetFileNameWithoutExtension(cFI.Name))
            cDatas.SetDataArrayByKey(nCh, sngData_Read)

        Next

        Dim sngSampleClockSec As Single
        sngSampleClockSec = cDraConds.ItemByKey(1).cCommonCond.GetSampleClockSec
        Dim sngData_Time() As Single
        ReDim sngData_Time(nNumOfData - 1)
        For ncnt As Integer = 0 To nNumOfData - 1
            ' Each time is the index times the clock; for example, a 0.001 s clock puts sample 250
            ' at 0.25 s. With no files the array is empty.
            sngData_Time(ncnt) = sngSampleClockSec * ncnt
        Next
        cDatas.SetDataArrayByKey(0, sngData_Time)
        cDatas.SetNameByKey(0, "Time")
        cDatas.SetUnitByKey(0, "Sec.")

        cDatas.SetInit(nNumOfData, True)
        cDatas.SetViewStartPoint(0)

        cDatas.SetViewEndPoint(cDatas.GetNumOfData - 1)

        Dim i As Integer
        For Each cFI As IO.FileInfo In cFIs

            nCh = CInt(Path.GetFileNameWithoutExtension(cFI.Name))

            cDatas.GetMaxValueByKey(nCh, i, sngMax)
        Next


    End Sub

End Class
