' Loads measurement conditions from a header file, checks and reads or deletes the free-run
' temporary data, handles startup and shutdown, responds to the toolbar buttons, and manages the
' graph child windows. Graph windows are recognised by the mark stored in their clsChildTag, and
' most helpers here loop over the MDI children and act only on tagged graph windows. Startup
' builds the controls, may connect, creates the monitor data collection and then reopens the saved
' graph windows. Shutdown records each graph window's bounds before the settings and environment
' are saved. While any of the process flags is set, a user close is cancelled.
Option Strict On
Option Explicit On

Imports System.IO
Imports MyUtility
Imports MyData
Imports MyDraLibrary

Partial Public Class mdiMain
    Inherits Form

#Region " 変数 "


#End Region

#Region " サブルーチン(バインド関連) "

#End Region


#Region " サブルーチン(Read) "

    ''' <summary>
    ''' Returns 0 when the file's conditions were applied, -1 for an invalid header, a
    ''' condition-count mismatch or any exception, and -99 when the GetCsvString_HardOnOff strings
    ''' differ. Nothing is copied into the current settings before every check has passed.
    ''' </summary>
    Private Function ReadCondForFile_Sub(ByVal sF As String) As Integer

        Dim sMsg As String = String.Empty
        ' The header check uses the type from the condition with key 1, and any nonzero result
        ' from CheckValidHeaderFile counts as invalid.
        With New clsFileInfo(m_sAppExeName, _
                                       m_cExtns.sHed, _
                                       m_cSetCond.cDraConds.ItemByKey(1).cInfoCond.sType)
            If .CheckValidHeaderFile(sF, sMsg) <> 0 Then

                MessageBox.Show(m_cLocRM.GetString("S020", Global_CI), _
                                m_sMeText, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)

                Return -1

            End If
        End With

        Dim cFileDraCondLoad As clsDraCondCollection = Nothing
        Dim cFileHeader As clsDraFileHeader
        ' The running assembly's file version is handed to the header object.
        With New clsAssemblyAttribute
            cFileHeader = New clsDraFileHeader(m_cExtns.sHed, _
                                               m_sAppExeName, _
                                               .GetFileVersion)
        End With

        Try

            ' cFileDraCondLoad starts as Nothing and is expected to be filled by SetDraCond. If it
            ' stays Nothing, the Count access below throws and the Catch shows S019 and returns
            ' -1.
            cFileHeader.LoadHeader(sF, sMsg)

            cFileHeader.SetDraCond(sMsg, _
                                   cFileDraCondLoad)

            cFileHeader = Nothing

            ' When controller 1 is not connected, the file's conditions are copied and saved at
            ' once. The count and on/off comparisons and SetDra are skipped in this case.
            If m_cDraCtrls.ItemByKey(1).blnConnect = False Then
                m_cSetCond.cDraConds.CopyProperties_WithoutIfCond(cFileDraCondLoad)
                m_cSetCond.SaveXml()
                Return 0
            End If

            ' Example: 2 current conditions and 3 in the file show S016 with both counts (2 and 3)
            ' and return -1, leaving the settings untouched.
            If m_cSetCond.cDraConds.Count <> cFileDraCondLoad.Count Then
                MessageBox.Show(m_cLocRM.GetString("S016", Global_CI) _
                                & Convert.ToChar(13).ToString & Convert.ToChar(10).ToString _
                                & Convert.ToChar(13).ToString & Convert.ToChar(10).ToString _
                                & m_cLocRM.GetString("S017", Global_CI) & m_cSetCond.cDraConds.Count.ToString _
                                & Convert.ToChar(13).ToString & Convert.ToChar(10).ToString _
                                & m_cLocRM.GetString("S018", Global_CI) & cFileDraCondLoad.Count.ToString, _
                                m_sMeText, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
                Return -1
            End If

            ' This mismatch gets its own code, -99, so callers can tell it apart from the other
            ' failures.
            If m_cSetCond.cDraConds.GetCsvString_HardOnOff <> cFileDraCondLoad.GetCsvString_HardOnOff Then
                MessageBox.Show(m_cLocRM.GetString("S051", Global_CI), _
                                m_sMeText, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
                Return -99
            End If

            ' Order matters: the conditions are copied, then SetDra runs, then they are saved. An
            ' exception in SetDra skips SaveXml and returns -1 through the Catch, even though the
            ' in-memory copy has already changed.
            m_cSetCond.cDraConds.CopyProperties_WithoutIfCond(cFileDraCondLoad)

            SetDra()

            m_cSetCond.SaveXml()

            Return 0

        Catch
            MessageBox.Show(m_cLocRM.GetString("S019", Global_CI), _
                            m_sMeText, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
            Return -1
        Finally
            ' Both references are cleared on every exit path, including the early returns inside
            ' the Try.
            cFileDraCondLoad = Nothing
            cFileHeader = Nothing
        End Try
    End Function

#End Region

#Region " FreeRunTemp "

    ''' <summary>
    ''' Three conditions are checked in turn: the folder exists, it holds a matching data file, and
    ''' the header file exists. Any one missing shows the same S045 message and returns False.
    ''' </summary>
    Private Function CheckFreeRunTempFileExists(ByVal blnMssageView As Boolean) As Boolean

        If Directory.Exists(m_sTempPathFDT) = False Then
            MessageBox.Show(m_cLocRM.GetString("S045", Global_CI), _
                            m_sMeText, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
            Return False
        End If

        With New DirectoryInfo(m_sTempPathFDT)
            ' The wildcard on both sides matches any file whose name contains the sFdt text
            ' anywhere, not only names ending with it.
            If .GetFiles("*" & m_cExtns.sFdt & "*").Length = 0 Then
                MessageBox.Show(m_cLocRM.GetString("S045", Global_CI), _
                                m_sMeText, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Exclamation)
                Return False
            End If
        End With

        ' The header file is needed as well, because ReadDataForFreeRunTemp passes it to
        ' ReadCondForFile_Sub.
        If File.Exists(m_sTempHedFDT) = False Then
            MessageBox.Show(m_cLocRM.GetString("S045", Global_CI), _
                            m_sMeText, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
            Return False
        End If

        Return True

    End Function

    Private Sub ReadDataForDra()
        PresetReadDraData()
    End Sub

    ''' <summary>
    ''' Sequence: check the files, ask Yes/No, load the conditions from the temporary header, and
    ''' only then call SetDraDataFDT.
    ''' </summary>
    Private Sub ReadDataForFreeRunTemp()

        If Not CheckFreeRunTempFileExists(True) Then
            Exit Sub
        End If

        Dim dResult As DialogResult
        dResult = MessageBox.Show(m_cLocRM.GetString("S044", Global_CI) _
                                    & Convert.ToChar(13).ToString & Convert.ToChar(10).ToString _
                                        & Convert.ToChar(13).ToString & Convert.ToChar(10).ToString _
                                        & m_cLocRM.GetString("S050", Global_CI), _
                                  m_sMeText, _
                                  MessageBoxButtons.YesNo, _
                                  MessageBoxIcon.Exclamation)
        If dResult = DialogResult.No Then
            Exit Sub
        End If

        Dim nRC As Integer = ReadCondForFile_Sub(m_sTempHedFDT)
        ' Both failure codes stop here. The following check also stops on any other nonzero code,
        ' so SetDraDataFDT runs only when the result is 0.
        If nRC = -99 OrElse nRC = -1 Then
            Exit Sub
        End If

        If nRC <> 0 Then
            Return
        End If

        SetDraDataFDT()

    End Sub

    ''' <summary>
    ''' After the existence check and a Yes/No confirmation, the entire temporary folder is deleted.
    ''' </summary>
    Private Sub ClearFreeRunTempFile()

        If Not CheckFreeRunTempFileExists(True) Then
            Exit Sub
        End If

        Dim dResult As DialogResult
        dResult = MessageBox.Show(m_cLocRM.GetString("S053", Global_CI) _
                                    & Convert.ToChar(13).ToString & Convert.ToChar(10).ToString _
                                        & Convert.ToChar(13).ToString & Convert.ToChar(10).ToString _
                                        & m_cLocRM.GetString("S054", Global_CI), _
                                  m_sMeText, _
                                  MessageBoxButtons.YesNo, _
                                  MessageBoxIcon.Exclamation)
        If dResult = DialogResult.No Then
            Exit Sub
        End If

        Try
            ' The recursive delete removes every file and subfolder. If any item cannot be
            ' removed, for example a file in use, the exception shows S056 instead of S055.
            Directory.Delete(m_sTempPathFDT, True)

            'すぐに作成するとエラー
            System.Threading.Thread.Sleep(1000)

            Dim s As String = m_cLocRM.GetString("S055", Global_CI)

            MessageBox.Show(s, _
                            m_sMeText, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)

        Catch

            MessageBox.Show(m_cLocRM.GetString("S056", Global_CI), _
                            m_sMeText, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Exclamation)
        End Try
    End Sub

#End Region

#Region " サブルーチン(起動、終了 ) "

    ''' <summary>
    ''' Opens the version dialog modally. Closed_Version releases the icon handle, and Dispose runs
    ''' only after ShowDialog returns.
    ''' </summary>
    Private Sub Open_Version()

        Dim f As New frmVersion
        With f
            SetIcon(.Icon, CType(ImageList16.Images.Item(0), Bitmap))
            .imgIcon = ImageList32.Images.Item(0)
            ' The dialog receives the same m_cDraConds instance the main form uses.
            .cDraConds = m_cDraConds
            AddHandler .FormClosed, AddressOf Me.Closed_Version
            .ShowDialog(Me)
        End With
        f.Dispose()
        f = Nothing

    End Sub

    Private Sub Closed_Version(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        With DirectCast(sender, frmVersion)
            RemoveHandler .FormClosed, AddressOf Me.Closed_Version
            ResetIcon(.Icon)
        End With
    End Sub


    ''' <summary>
    ''' The main form is disabled while the modeless data window is open, and Closed_MdiData
    ''' re-enables it. Whichever way the data window closes, the main form depends on that handler
    ''' to become usable again.
    ''' </summary>
    Private Sub Open_MdiData()

        Me.Enabled = False

        Dim f As New mdiData
        ' The bounds saved by Closed_MdiData are applied before the window is shown.
        m_cEnviron.cRect_Data.SetForm_FromProperties(f)
        With f
            SetIcon(.Icon, CType(ImageList16.Images.Item(20), Bitmap))
            .cEnvironPersonal = m_cEnvironPersonal
            .cEnviron = m_cEnviron
            .sTempPath = m_sTempPath
            .cExtns = m_cExtns
            ' The data window's caption is the main caption followed by " - " and S021.
            .sMeText = m_sMeText & " - " & m_cLocRM.GetString("S021", Global_CI)
            AddHandler .FormClosed, AddressOf Me.Closed_MdiData
            .Show(Me)
        End With

    End Sub

    Private Sub Closed_MdiData(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        With DirectCast(sender, mdiData)

            RemoveHandler .FormClosed, AddressOf Me.Closed_MdiData

            ResetIcon(.Icon)

            ' The data window's bounds are saved into the environment and persisted, so the next
            ' Open_MdiData restores them.
            m_cEnviron.cRect_Data.SetProperties_FromForm(DirectCast(sender, Form))
            m_cEnviron.SaveXml()

            Me.Enabled = True
        End With
    End Sub


    ''' <summary>
    ''' GetHicon creates an unmanaged icon handle, and Icon.FromHandle does not take ownership of
    ''' it, so every SetIcon call must be paired with ResetIcon. ByRef lets a form's Icon property
    ''' be passed in and assigned.
    ''' </summary>
    Private Sub SetIcon(ByRef newIcon As Icon, ByVal bmp As Bitmap)
        Dim IntPtr As IntPtr = bmp.GetHicon
        newIcon = Icon.FromHandle(IntPtr)
    End Sub

    ''' <summary>
    ''' DestroyIcon frees the handle that SetIcon created from the bitmap.
    ''' </summary>
    Private Sub ResetIcon(ByRef newIcon As Icon)
        DestroyIcon(newIcon.Handle)
    End Sub


    ''' <summary>
    ''' Builds a fresh collection with key 0 plus one key for each channel's nChSeries across all
    ''' conditions. Example: conditions whose channels have series 1, 2 and 3 give keys 0, 1, 2 and
    ''' 3. The ByRef argument is replaced with a new instance, not reused.
    ''' </summary>
    Private Sub CreateAnyDatas(ByRef cDatas As clsItemCollection)

        cDatas = Nothing

        cDatas = New clsItemCollection
        cDatas.Clear()

        Dim cItemInit As New clsItemSingle
        cDatas.Add(0, cItemInit)
        cItemInit = Nothing

        Dim cItem As clsItemSingle

        For Each cDraCond As clsDraCond In m_cDraConds.GetValueList
            For Each cDraChCond As clsDraChCond In cDraCond.cDraChConds.GetValueList

                cItem = New clsItemSingle
                cDatas.Add(cDraChCond.nChSeries, cItem)
                cItem = Nothing

            Next
        Next

        'ホールデータ
        cDatas.SetHoleData(Single.PositiveInfinity)

        'サンプリング表示位置
        cDatas.SetInit(0)

        '最大値初期化
        cDatas.ResetDatasMaxMinDefault()

    End Sub

    ''' <summary>
    ''' The Window menu commands are enabled only while at least one tagged graph window exists.
    ''' </summary>
    Private Sub SetEnabled_MenuWindow()

        If GetCount_ChildForm(m_sMark_GraphTY) = 0 Then
            menuWindowCascade.Enabled = False
            menuWindowTileVerticle.Enabled = False
            menuWindowTileHorizontal.Enabled = False
            menuWindowArrangeIcons.Enabled = False
            menuWindowCloseAll.Enabled = False
            Exit Sub
        End If

        menuWindowCascade.Enabled = True
        menuWindowTileVerticle.Enabled = True
        menuWindowTileHorizontal.Enabled = True
        menuWindowArrangeIcons.Enabled = True
        menuWindowCloseAll.Enabled = True

    End Sub

    ''' <summary>
    ''' SetChildFormSize runs first, so each graph window's current bounds and active flag are
    ''' stored in its condition before the settings are saved.
    ''' </summary>
    Private Sub mdiMain_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed

        SetChildFormSize()

        m_cSetCond.SaveXml()

        m_cEnviron.cRect_Main.SetProperties_FromForm(Me)
        m_cEnviron.SaveXml()

        m_cEnvironPersonal.SaveXml()

    End Sub

    ''' <summary>
    ''' Only user-initiated closes are checked; other close reasons skip all of these checks. Any
    ''' running process flag cancels the close without a message, then the user must confirm, and
    ''' only after that is CloseIf called on the controllers.
    ''' </summary>
    Private Sub mdiMain_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Select Case e.CloseReason
            Case CloseReason.UserClosing

                If m_blnProcess_Moni Then
                    e.Cancel = True
                    Exit Sub
                End If

                If m_blnProcess_Meas Then
                    e.Cancel = True
                    Exit Sub
                End If

                If m_blnProcess_PresetReadDraData Then
                    e.Cancel = True
                    Exit Sub
                End If

                If m_blnProcess_MeasFDT Then
                    e.Cancel = True
                    Exit Sub
                End If

                If m_blnProcess_SetDraDataFDT Then
                    e.Cancel = True
                    Exit Sub
                End If

                If m_blnProcess_MoniFDT Then
                    e.Cancel = True
                    Exit Sub
                End If

                If MessageBox.Show(m_cLocRM.GetString("S022", Global_CI), _
                                   m_sMeText, _
                                   MessageBoxButtons.YesNo, _
                                   MessageBoxIcon.Exclamation) = DialogResult.No Then
                    e.Cancel = True
                    Exit Sub
                End If

                m_cDraCtrls.CloseIf()

        End Select
    End Sub

    ''' <summary>
    ''' The startup order matters: controls are built first, then the optional connection, the
    ''' monitor data and explanatory text, and the graph windows last, because Open_GraphTY reads
    ''' the data and X-axis settings prepared here.
    ''' </summary>
    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        SetFormTitle()

        SetControlinForm()
        InitSetControlinForm()

        m_nDataTrgOnOff = m_cSetCond.cDraConds.GetDataTrgOnOff

        If m_cEnviron.blnConnectOnStart Then
            Connect()
            ' SetDra is called only when controller 1 actually reports a connection after Connect.
            If m_cDraCtrls.ItemByKey(1).blnConnect Then
                SetDra()
            End If
        End If

        SetFileName_OnStart()
        DispDataFileName(1)

        '移行
        If m_cGraphTYConds.Count > 0 Then
            ' The first saved graph's monitor X-axis becomes the shared setting that Open_GraphTY
            ' copies into every graph window.
            m_cXAxisMoniCondInGraphTY.CopyProperties(m_cGraphTYConds.Item(0).cXAxisMoniCond)
        End If

        ' The monitor data must exist before the graph windows open, because in mode 0 each window
        ' is handed m_cMoniDatas.
        CreateAnyDatas(m_cMoniDatas)

        m_cMoniDatas.SetViewPoint(0, -1)

        m_cExpTexts.CreateExplanatoryText(m_cDraConds)
        m_cExpTexts.SetInitExplanatoryText(m_cDraConds, m_sFourHypen)

        ' False means the explanatory text is updated without forcing a repaint.
        SetGraph_SetExplanatory(False)

        Open_ChildForm_OnStart()

    End Sub

#End Region

#Region " ボタン(ツールバー) "

    ''' <summary>
    ''' Same connect-then-SetDra sequence as at startup.
    ''' </summary>
    Private Sub btnConnect_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnConnect.Click

        Connect()
        If m_cDraCtrls.ItemByKey(1).blnConnect Then
            SetDra()
        End If

    End Sub

    ''' <summary>
    ''' While a free-run measurement is running, the monitor button goes to MoniFDT instead of Moni.
    ''' </summary>
    Private Sub btnMoni_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoni.Click

        If m_blnProcess_MeasFDT Then
            MoniFDT(True)
            Return
        End If

        Moni(True)

    End Sub

    Private Sub btnBal_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBal.Click
        Open_Balance()
    End Sub

    Private Sub btnManual_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnManual.Click

        ' The trigger buttons write a type into condition 1 before starting: 0 here, 1 for the
        ' data trigger, 2 for the external trigger and 3 for free-run. The matching caption is
        ' stored in m_sCurrentTrg.
        m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType = 0
        m_sCurrentTrg = m_cLocRM.GetString("S007", Global_CI)

        Meas()

    End Sub

    Private Sub btnDataTrg_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDataTrg.Click

        m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType = 1
        m_sCurrentTrg = m_cLocRM.GetString("S009", Global_CI)

        Meas()

    End Sub

    Private Sub btnExtTrg_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExtTrg.Click

        m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType = 2
        m_sCurrentTrg = m_cLocRM.GetString("S046", Global_CI)

        Meas()

    End Sub

    ''' <summary>
    ''' This handler is wired to btnFreeRun. It sets type 3 and starts through MeasFDT_Top instead
    ''' of Meas.
    ''' </summary>
    Private Sub btnFDT_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnFreeRun.Click

        m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType = 3
        m_sCurrentTrg = m_cLocRM.GetString("S041", Global_CI)

        MeasFDT_Top()

    End Sub

    Private Sub btnCheck_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCheck.Click
        Open_Check()
    End Sub

    Private Sub btnData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnData.Click
        Open_MdiData()
    End Sub

#End Region

#Region " サブルーチン(ChildForm) "

    ''' <summary>
    ''' Any exception counts as False: a Nothing form, a Nothing Tag or a Tag of another type. That
    ''' is why a closing graph window with a cleared Tag drops out of every loop.
    ''' </summary>
    Private Function GetViewBoolean(ByVal sMark As String, _
                                    ByVal f As Form) As Boolean

        Try
            If DirectCast(f.Tag, clsChildTag).sMark = sMark Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Function GetCount_ChildForm(ByVal sMark As String) As Integer

        Dim nCount As Integer

        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(sMark, f) Then
                nCount += 1
            End If
        Next

        Return nCount

    End Function

    ''' <summary>
    ''' Returns Nothing when there is no active child, because GetViewBoolean catches the null, or
    ''' when the active child carries another mark.
    ''' </summary>
    Private Function GetActiveMdiChild(ByVal sMark As String) As Form

        Dim f As Form = Me.ActiveMdiChild

        If GetViewBoolean(sMark, f) Then
            Return f
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Stores each graph window's bounds and sets nFlagActiveMdiChild to 1 on the active one, which
    ''' Open_ChildForm_OnStart uses later. Exceptions are swallowed per window, so one failure does
    ''' not stop the rest.
    ''' </summary>
    Private Sub SetChildFormSize()

        Dim fActive As Form = GetActiveMdiChild(m_sMark_GraphTY)

        For Each f As Form In Me.MdiChildren
            Try
                If GetViewBoolean(m_sMark_GraphTY, f) Then

                    DirectCast(f, frmGraphTY).cGraphTYCond.cFormSize.SetProperties_FromForm(f)
                    If f Is fActive Then
                        DirectCast(f, frmGraphTY).cGraphTYCond.cFormSize.nFlagActiveMdiChild = 1
                    End If

                End If

            Catch
            End Try
        Next

    End Sub

    ''' <summary>
    ''' m_nGraphTYCount is restarted and counted up, so the saved graphs get the numbers 1 to n in
    ''' GetValueList order for their titles and tags.
    ''' </summary>
    Private Sub Open_ChildForm_OnStart()

        m_nGraphTYCount = 0

        For Each cGraphTYCond As clsGraphTYCond In m_cGraphTYConds.GetValueList

            m_nGraphTYCount += 1

            Open_GraphTY(cGraphTYCond)

        Next

        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then

                ' Only the first flagged window is activated, and its flag is reset to 0 on the
                ' way.
                If DirectCast(f, frmGraphTY).cGraphTYCond.cFormSize.nFlagActiveMdiChild = 1 Then
                    DirectCast(f, frmGraphTY).cGraphTYCond.cFormSize.nFlagActiveMdiChild = 0
                    f.Activate()
                    Exit For
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' These two helpers switch every graph window between the monitor data and the measurement
    ''' data collections.
    ''' </summary>
    Private Sub SetGraph_Data_MoniDatas()
        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then
                DirectCast(f, frmGraphTY).cDatas = m_cMoniDatas
            End If
        Next
    End Sub

    Private Sub SetGraph_Data_MeasDatas()
        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then
                DirectCast(f, frmGraphTY).cDatas = m_cMeasDatas
            End If
        Next
    End Sub

    Private Sub SetGraph_Moni_SetLineData()
        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then
                DirectCast(f, frmGraphTY).uMyGraphAnyTY.SetLineData()
            End If
        Next
    End Sub

    Private Sub SetGraph_Moni_SetLineDataMass()
        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then
                DirectCast(f, frmGraphTY).uMyGraphAnyTY.SetLineDataMass()
            End If
        Next
    End Sub


    ''' <summary>
    ''' The view start and end points are copied from m_cMoniDatas into each graph before its scale
    ''' check. The result counts windows whose check returned more than 0; for example, three
    ''' windows with two positive results give 2.
    ''' </summary>
    Private Function SetGraph_Moni_SetLineDataScrollMoni_CheckScale() As Integer

        Dim nResult As Integer = 0

        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then
                With DirectCast(f, frmGraphTY)

                    .uMyGraphAnyTY.nStartPoint = m_cMoniDatas.GetViewStartPoint
                    .uMyGraphAnyTY.nEndPoint = m_cMoniDatas.GetViewEndPoint
                    If .uMyGraphAnyTY.SetLineDataScrollMoni_CheckScale() > 0 Then
                        nResult += 1
                    End If

                End With
            End If
        Next

        Return nResult

    End Function
    ''' <summary>
    ''' The next four helpers only forward one scroll-monitor call to the graph control of every
    ''' graph window.
    ''' </summary>
    Private Sub SetGraph_Moni_SetLineData_ScrollMoniReset()
        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then
                DirectCast(f, frmGraphTY).uMyGraphAnyTY.ResetScrollMoni()
            End If
        Next
    End Sub
    Private Sub SetGraph_Moni_SetLineData_ScrollMoniTop()
        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then
                DirectCast(f, frmGraphTY).uMyGraphAnyTY.SetLineDataScrollMoniTop()
            End If
        Next
    End Sub
    Private Sub SetGraph_Moni_SetLineData_ScrollMoniRepeat()
        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then
                DirectCast(f, frmGraphTY).uMyGraphAnyTY.SetLineDataScrollMoniRepeat()
            End If
        Next
    End Sub
    Private Sub SetGraph_Moni_SetLineData_ScrollMoniToRepeat()
        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then
                DirectCast(f, frmGraphTY).uMyGraphAnyTY.SetLineDataScrollMoniToRepeat()
            End If
        Next
    End Sub

    Private Sub SetGraph_SetExplanatory(ByVal blnRefresh As Boolean)
        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then
                With DirectCast(f, frmGraphTY)
                    .uMyGraphAnyTY.SetExplanatory()
                    If blnRefresh Then
                        .Refresh()
                    End If
                End With
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike SetGraph_Moni_Setting, this also pushes the current mode flag into each window before
    ''' calling Setting.
    ''' </summary>
    Private Sub SetGraph_MoniOrGraph_Setting()
        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then

                With DirectCast(f, frmGraphTY)

                    .nFlagMoniOrGraph = m_nMoniOrGraph_ForGraphTY
                    .Setting()

                End With

            End If
        Next
    End Sub

    Private Sub SetGraph_Moni_Setting()
        For Each f As Form In Me.MdiChildren
            If GetViewBoolean(m_sMark_GraphTY, f) = True Then
                DirectCast(f, frmGraphTY).Setting()
            End If
        Next
    End Sub

    ''' <summary>
    ''' For a new window, the incremented counter becomes both the key of the new condition and the
    ''' tag number, so Close_GraphTY can remove the matching entry.
    ''' </summary>
    Private Sub Open_GraphTY()

        m_nGraphTYCount += 1

        Dim cGraphTYCond As New clsGraphTYCond
        m_cGraphTYConds.Add(m_nGraphTYCount, cGraphTYCond)

        Open_GraphTY(cGraphTYCond)

    End Sub

    Private Sub Open_GraphTY(ByVal cGraphTYCond As clsGraphTYCond)


        ' Axis names and units are refreshed from the current conditions by channel series every
        ' time a window opens.
        For Each cYAxisCond As clsAxisCond In cGraphTYCond.cYAxisConds.GetValueList

            cYAxisCond.sName = m_cSetCond.cDraConds.GetName_FromSeries(cYAxisCond.nCh)
            cYAxisCond.sUnit = m_cSetCond.cDraConds.GetUnit_FromSeries(cYAxisCond.nCh)

        Next

        cGraphTYCond.cXAxisMoniCond.CopyProperties(m_cXAxisMoniCondInGraphTY)

        Dim f As New frmGraphTY

        ' The tag carries the graph mark and the window number that GetViewBoolean and
        ' Close_GraphTY rely on.
        Dim cChildTag As New clsChildTag(m_sMark_GraphTY, _
                                         String.Empty, _
                                         m_nGraphTYCount)

        With f

            SetIcon(.Icon, CType(ImageList16.Images.Item(7), Bitmap))
            .MdiParent = Me
            .Text = m_cLocRM.GetString("S023", Global_CI) & "(" & m_nGraphTYCount.ToString & ")"
            .Tag = cChildTag
            .cGraphTYCond = cGraphTYCond
            .cDraConds = m_cDraConds
            .nFlagMoniOrGraph = m_nMoniOrGraph_ForGraphTY
            ' The mode selects the data source: 0 gives the monitor data and 1 the measurement
            ' data; any other value leaves cDatas unset.
            Select Case m_nMoniOrGraph_ForGraphTY

                Case 0
                    .cDatas = m_cMoniDatas

                Case 1
                    .cDatas = m_cMeasDatas

            End Select

            .cExpTexts = m_cExpTexts

            AddHandler .evtDoubleClick, AddressOf DoubleClick_GraphTY
            AddHandler .FormClosed, AddressOf Close_GraphTY

            ' Saved bounds are used only when both height and width are positive, and are applied
            ' only for a saved Normal state. Example: a saved height of 0 falls back to
            ' WindowsDefaultLocation.
            If cGraphTYCond.cFormSize.tRect.Height > 0 Then
                If cGraphTYCond.cFormSize.tRect.Width > 0 Then
                    .StartPosition = FormStartPosition.Manual
                    If cGraphTYCond.cFormSize.nWindowState = FormWindowState.Normal Then
                        .Location = New Point(cGraphTYCond.cFormSize.tRect.X, cGraphTYCond.cFormSize.tRect.Y)
                        .Size = New Size(cGraphTYCond.cFormSize.tRect.Width, cGraphTYCond.cFormSize.tRect.Height)
                    End If
                Else
                    .StartPosition = FormStartPosition.WindowsDefaultLocation
                End If
            Else
                .StartPosition = FormStartPosition.WindowsDefaultLocation
            End If

            .WindowState = CType(cGraphTYCond.cFormSize.nWindowState, FormWindowState)

            .Show()

            ' In monitor mode, opening one window resets the scroll status and data count for all
            ' graph windows and re-applies settings to all of them. The explanatory text is reset
            ' only when neither monitoring mode is running.
            If m_nMoniOrGraph_ForGraphTY = 0 Then

                m_nScrollMoniStatus = 0

                m_cMoniDatas.SetNumOfData(0, False)
                SetGraph_Moni_SetLineData_ScrollMoniReset()

                If m_blnProcess_Moni = False AndAlso m_blnProcess_MoniFDT = False Then
                    m_cExpTexts.SetInitExplanatoryText(m_cDraConds, m_sFourHypen)
                End If

                SetGraph_MoniOrGraph_Setting()

            End If

        End With

        ' The Window menu is refreshed because the graph count has just changed.
        SetEnabled_MenuWindow()

    End Sub

    Private Sub DoubleClick_GraphTY(ByVal sender As Object, _
                                    ByVal sMsg As String)
        ' The message string chooses the action; "GraphTYCond" opens the settings for the window
        ' that raised the event.
        Select Case sMsg
            Case "GraphTYCond"
                Open_GraphTYCond(DirectCast(sender, frmGraphTY))
            Case "DataList"

        End Select
    End Sub

    Private Sub Close_GraphTY(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        With DirectCast(sender, frmGraphTY)

            RemoveHandler .evtDoubleClick, AddressOf DoubleClick_GraphTY
            RemoveHandler .FormClosed, AddressOf Close_GraphTY

            ' The window's condition is removed by the number stored in its tag.
            m_cGraphTYConds.RemoveBykey(DirectCast(.Tag, clsChildTag).nIndex)

            ' The closing window is still among the MDI children, so its tag is cleared to
            ' keep it out of the graph count.
            .Tag = Nothing
            SetEnabled_MenuWindow()

            ResetIcon(.Icon)

        End With
    End Sub

    ''' <summary>
    ''' At least one graph window must exist. Errors, such as having no active child, are swallowed,
    ''' and nothing opens when the active child is not a graph window.
    ''' </summary>
    Private Sub Open_GraphTYCond()

        If GetCount_ChildForm(m_sMark_GraphTY) < 1 Then
            MessageBox.Show(m_cLocRM.GetString("S057", Global_CI), _
                            m_sMeText, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim f As Form = Me.ActiveMdiChild

        Try
            If DirectCast(f.Tag, clsChildTag).sMark = m_sMark_GraphTY Then
                Open_GraphTYCond(DirectCast(f, frmGraphTY))
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' The target window is kept in m_fGraphTY_SetTarget and both monitoring states are recorded.
    ''' If monitoring is running, Moni(False) is called and the method returns without calling
    ''' Open_GraphTYCondSub, leaving the main form disabled at that point.
    ''' </summary>
    Private Sub Open_GraphTYCond(ByVal fGraphTY As frmGraphTY)

        m_fGraphTY_SetTarget = fGraphTY

        Me.Enabled = False

        m_blnMoni_AtOpenGraphTYCond = m_blnProcess_Moni
        m_blnMoniFDT_AtOpenGraphTYCond = m_blnProcess_MoniFDT

        If m_blnProcess_Moni Then
            Moni(False)
            Exit Sub
        End If

        Open_GraphTYCondSub()

    End Sub

#End Region


End Class
