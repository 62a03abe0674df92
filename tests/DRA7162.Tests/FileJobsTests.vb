Imports System.IO
Imports System.Drawing.Printing
Imports System.Reflection
Imports DRA7162
Imports MyDraLibrary

''' <summary>File, view, print and window jobs of the program (issue 10).</summary>
Public Class FileJobsTests

    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public

    Private Shared Function CallPrivate(o As Object, sName As String, ParamArray args As Object()) As Object
        Return o.GetType().GetMethod(sName, Flags).Invoke(o, args)
    End Function

    ''' <summary>
    ''' Writes rec.hed / rec.dat into a new folder the way a measurement does: the header from
    ''' clsDraFileHeader, the data merged by clsDraFileData from the channel file 001.bin
    ''' (only CH1 on; CH1 named "LOAD" in kN).
    ''' </summary>
    Private Shared Function WriteRecording(ByVal nValues As Short(), Optional cConds As clsDraCondCollection = Nothing) As String
        modMain.Global_CI = New Globalization.CultureInfo("ja-JP")
        If cConds Is Nothing Then
            cConds = New clsSetCond().cDraConds
            With cConds(1)
                For ch As Integer = 2 To 16
                    .cDraChConds(ch).nOnOff = 0
                Next
                .cDraChConds(1).sName = "LOAD" : .cDraChConds(1).sUnit = "kN"
                .cCommonCond.nMeasMemory = nValues.Length
                .SetValidChConds()
            End With
        End If
        Dim sDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Dim sTmp As String = Path.Combine(sDir, "tmp")
        Directory.CreateDirectory(sTmp)
        Dim b(nValues.Length * 2 - 1) As Byte
        Buffer.BlockCopy(nValues, 0, b, 0, b.Length)
        File.WriteAllBytes(Path.Combine(sTmp, "001.bin"), b)
        Dim sDat As String = Path.Combine(sDir, "rec.dat")
        Dim h As New clsDraFileHeader(".hed", "DRA7162", "1.0.0.0")
        h.SaveHeader(sDat, h.GetHeaderString(sDat, cConds))
        Dim d As New clsDraFileData With {.sTempPath = sTmp, .sExtnTempInt16 = ".bin", .sExtnData = ".dat"}
        d.SaveData(sDat)
        Directory.Delete(sTmp, True)
        Return sDat
    End Function

    ''' <summary>File > data: mdiData reads a recording (SetDataInfo) as its graph and list show it.</summary>
    Private Shared Function LoadDataInfo(sDat As String) As clsDataInfo
        Dim f As New mdiData With {.sTempPath = Path.Combine(Path.GetDirectoryName(sDat), "tmp"), .cExtns = New clsExtns()}
        Dim c As clsDataInfo = Nothing
        Dim args As Object() = {c, sDat}
        CallPrivate(f, "SetDataInfo", args)
        f.Dispose()
        Return CType(args(0), clsDataInfo)
    End Function

    <Fact>
    Public Sub DataWindowReadsTheRecordedValues()
        Dim sDat As String = WriteRecording(New Short() {100, -200, 300})
        Try
            Dim c As clsDataInfo = LoadDataInfo(sDat)
            Dim sng() As Single = Nothing
            c.cDatas.GetDataArrayByKey(1, sng)
            Assert.Equal(New Single() {100, -200, 300}, sng.Take(3))
            Assert.Equal("LOAD", c.cDraConds(1).cDraChConds(1).sName)
        Finally
            Directory.Delete(Path.GetDirectoryName(sDat), True)
        End Try
    End Sub

    <Fact>
    Public Sub PrintTestDataRendersOnePagePerShownYAxis()
        Dim sDat As String = WriteRecording(New Short() {100, -200, 300})
        Try
            Dim cGraph As New clsGraphTYCond()
            For i As Integer = 1 To 3
                cGraph.cYAxisConds(i).nOnOff = 1
                cGraph.cYAxisConds(i).nCh = 1
            Next
            cGraph.SetYAxisValidConds()
            Dim cPrint As New clsPrintTestData With {.cDataInfo = LoadDataInfo(sDat), .cGraphTYCond = cGraph}
            Dim ctl As New PreviewPrintController()
            Using pd As New PrintDocument With {.PrintController = ctl}
                pd.DefaultPageSettings.Landscape = True
                AddHandler pd.PrintPage, AddressOf cPrint.pd_PreviewTestData
                pd.Print()
            End Using
            Assert.Equal(3, ctl.GetPreviewPageInfo().Length)
        Finally
            Directory.Delete(Path.GetDirectoryName(sDat), True)
        End Try
    End Sub

End Class
