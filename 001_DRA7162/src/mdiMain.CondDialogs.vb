' Wires the main window's startup setup and its condition dialogs together. Values assigned
' through the write-only properties (conditions, environment, paths, extensions) fill fields that
' SetDraCtrl uses to build one controller per configured unit, and that the file-name helpers use
' to choose the next data file base name. The modeless dialogs follow one pattern: an Open method
' records whether monitoring was running and either calls Moni(False) or opens the dialog through
' its Sub method. The dialog's FormClosed handler then re-enables the form and either calls
' Moni(False) again or calls End_Process_SetForm. Change events save conditions with SaveXml and
' reset the file name, title and monitor data through Settting_ByChangeCond.
Option Explicit On

Imports MyUtility.clsUtility
Imports MyUtility.clsWindows
Imports MyUtility.clsSetIcon
Imports MyDraLibrary.clsDraUtility
Imports MyDraLibrary.clsDra101Utility
Imports MyDraLibrary.clsDra162BUtility
Imports MyDraLibrary.clsDraCommon
Imports MyDraLibrary.clsDraCommon.enumDraControlType
Imports MyGraph.clsGraphCondRegular
Imports MyGraph.clsGraphCondTY
Imports MyGrid.clsGridData
Imports MyGrid.clsGridCondForGridData
Imports MyGraph.clsGraphData

Partial Public Class mdiMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Field initializers run in declaration order, so this manager must stay above the string
    ''' arrays below that call GetString on it. The strings come from the resMain resource set
    ''' embedded in the form's own assembly.
    ''' </summary>
    Private m_cLocRM As System.Resources.ResourceManager = New System.Resources.ResourceManager(Me.GetType().Assembly.GetName().Name & ".resMain", Me.GetType().Assembly)
    ' Local用リソースマネージャー

    Private m_blnInitSetControlinForm As Boolean = False

    Private m_cConst As clsConst = New clsConst()
    ''' <summary>
    ''' Passed to SetInitExplanatoryText each time conditions change in Settting_ByChangeCond.
    ''' </summary>
    Private m_sFourHypen As String = "----"

    Private m_cExpTexts As clsExplanatoryTextCollection = New clsExplanatoryTextCollection()
    Private m_nNumOfMoniData_Max As Integer = 50000

    ''' <summary>
    ''' SetFormTitle puts index 0 of each pair on its button at startup; no other index of these
    ''' arrays is read in this file.
    ''' </summary>
    Private m_sConnect() As String = { _
                                        m_cLocRM.GetString("S001", Global_CI), _
                                        m_cLocRM.GetString("S002", Global_CI)}
    ' コントロールボタン文字列

    Private m_sMoni() As String = { _
                                m_cLocRM.GetString("S003", Global_CI), _
                                m_cLocRM.GetString("S004", Global_CI)}
    Private m_sBal() As String = { _
                                m_cLocRM.GetString("S005", Global_CI), _
                                m_cLocRM.GetString("S006", Global_CI)}

    ' ReadOnlyFormとの共用
    Private m_sManual() As String = { _
                                m_cLocRM.GetString("S007", Global_CI), _
                                m_cLocRM.GetString("S008", Global_CI)}

    Private m_sDataTrg() As String = { _
                                m_cLocRM.GetString("S009", Global_CI), _
                                m_cLocRM.GetString("S010", Global_CI)}
    Private m_sExtTrg() As String = { _
                                m_cLocRM.GetString("S046", Global_CI), _
                                m_cLocRM.GetString("S010", Global_CI)}
    Private m_sFreeRun() As String = { _
                                m_cLocRM.GetString("S041", Global_CI), _
                                m_cLocRM.GetString("S042", Global_CI)}

    ''' <summary>
    ''' In the menu variants, entry 0 is the base string alone and entry 1 joins it with the second
    ''' string (S007 followed by S008, for example), instead of holding the second string alone as
    ''' m_sManual does.
    ''' </summary>
    Private m_sManual_Menu() As String = { _
                                m_cLocRM.GetString("S007", Global_CI), _
                                m_cLocRM.GetString("S007", Global_CI) & _
                                m_cLocRM.GetString("S008", Global_CI)}

    Private m_sDataTrg_Menu() As String = { _
                                m_cLocRM.GetString("S009", Global_CI), _
                                m_cLocRM.GetString("S009", Global_CI) & _
                                m_cLocRM.GetString("S010", Global_CI)}
    Private m_sExtTrg_Menu() As String = { _
                                m_cLocRM.GetString("S046", Global_CI), _
                                m_cLocRM.GetString("S046", Global_CI) & _
                                m_cLocRM.GetString("S010", Global_CI)}

    Private m_sFreeRun_Menu() As String = { _
                                m_cLocRM.GetString("S041", Global_CI), _
                                m_cLocRM.GetString("S041", Global_CI) & _
                                m_cLocRM.GetString("S042", Global_CI)}

    ' ｸﾞﾗﾌ ｸﾞﾗﾌ

    Private m_sngXGraphTimeSecArray(0) As Single

    '現在がモニター中ならば１、ＯＦＦならば０
    ' ｸﾞﾗﾌ ｸﾞﾗﾌ

    Private m_sMark_GraphTY As String = "GRAPHTY"
    ''' <summary>
    ''' The Open_ methods read m_blnProcess_Moni to decide whether to call Moni(False) instead of
    ''' opening a dialog directly.
    ''' </summary>
    Private m_blnProcess_Connect As Boolean = False
    Private m_blnProcess_Moni As Boolean = False
    Private m_blnProcess_Meas As Boolean = False
    Private m_blnProcess_SetDra As Boolean = False
    Private m_blnProcess_ReadDraData As Boolean = False
    Private m_blnProcess_PresetReadDraData As Boolean = False
    Private m_blnProcess_MeasFDT As Boolean = False
    Private m_blnProcess_MoniFDT As Boolean = False
    Private m_blnProcess_SetDraDataFDT As Boolean = False
    Private m_blnProcess_SetDraUpperLower As Boolean = False
    Private m_nScrollMoniStatus As Integer = 0

    ''' <summary>
    ''' The collections are created only after InitializeComponent, before any property setter or
    ''' SetDraCtrl can fill them. m_nMoniOrGraph_ForGraphTY starts at 0, the same value
    ''' Settting_ByChangeCond resets it to.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'この呼び出しは、Windows フォーム デザイナーで必要です。
        InitializeComponent()

        'InitializeComponent() 呼び出しの後で初期化を追加します。
        m_cDraCtrls = New MyDraLibrary.clsDraCtrlCollection()

        m_cMoniDatas = New MyData.clsItemCollection()
        m_cMeasDatas = New MyData.clsItemCollection()

        'ｸﾞﾗﾌ ｸﾞﾗﾌ
        m_nMoniOrGraph_ForGraphTY = 0
        m_cXAxisMoniCondInGraphTY = New clsAxisCond(0, 10, 0, 10)
        'ｸﾞﾗﾌ ｸﾞﾗﾌ
    End Sub

    Friend WriteOnly Property sMeText() As String
        Set(ByVal Value As String)
            m_sMeText = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning the whole condition set also caches its unit conditions and GraphTY conditions,
    ''' which the rest of the form reads through m_cDraConds and m_cGraphTYConds. Set it before
    ''' SetDraCtrl or any Open_ method, because they dereference m_cDraConds.
    ''' </summary>
    Friend WriteOnly Property cSetCond() As clsSetCond
        Set(ByVal Value As clsSetCond)
            m_cSetCond = Value
            m_cDraConds = Value.cDraConds
            m_cGraphTYConds = Value.cGraphTYConds
        End Set
    End Property

    Friend WriteOnly Property cEnviron() As clsEnviron
        Set(ByVal Value As clsEnviron)
            m_cEnviron = Value
        End Set
    End Property

    Friend WriteOnly Property cEnvironPersonal() As clsEnvironPersonal
        Set(ByVal Value As clsEnvironPersonal)
            m_cEnvironPersonal = Value
        End Set
    End Property

    Friend WriteOnly Property sAppPersonalPath() As String
        Set(ByVal Value As String)
            m_sAppPersonalPath = Value
        End Set
    End Property

    Friend WriteOnly Property sAppExeName() As String
        Set(ByVal Value As String)
            m_sAppExeName = Value
        End Set
    End Property

    Friend WriteOnly Property sTempPath() As String
        Set(ByVal Value As String)
            m_sTempPath = Value
        End Set
    End Property

    ''' <summary>
    ''' m_sTempHedFDT needs both this path and m_cExtns, so it is rebuilt here and in the cExtns
    ''' setter. Whichever of the two is assigned second produces the usable value, and the empty
    ''' Catch absorbs the exception raised while the other is still Nothing.
    ''' </summary>
    Friend WriteOnly Property sTempPathFDT() As String
        Set(ByVal Value As String)
            m_sTempPathFDT = Value
            Try
                m_sTempHedFDT = System.IO.Path.Combine(m_sTempPathFDT, "Temp" & m_cExtns.sHed)
            Catch ex As Exception
            End Try
        End Set
    End Property

    Friend WriteOnly Property cExtns() As clsExtns
        Set(ByVal value As clsExtns)
            m_cExtns = value
            Try
                m_sTempHedFDT = System.IO.Path.Combine(m_sTempPathFDT, "Temp" & m_cExtns.sHed)
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds m_cDraCtrls from scratch with one controller per unit condition, keyed 1 to Count
    ''' to match m_cDraConds. Unit 1's device type and interface type decide the controller class
    ''' for every unit. Only DRA-162B with interface 5 and DRA-101C with interface 1 create
    ''' controllers; any other combination leaves the collection empty. New controllers start with
    ''' blnConnect False, so callers must connect afterwards.
    ''' </summary>
    Private Sub SetDraCtrl()
        '159 0306
        m_cDraCtrls.Clear()
        Dim cDraCtrl As MyDraLibrary.clsDraCtrl
        Dim sDraType As String

        sDraType = m_cDraConds.ItemByKey(1).cInfoCond.sType

        Select Case sDraType
            Case "DRA-162B"
                Select Case m_cDraConds.ItemByKey(1).nIfType
                    'MERGE 0907 ｺﾏﾝﾄﾞﾊﾟﾗﾒｰﾀ制御変更
                    ' Socket
                    Case 5
                        For i = 1 To m_cDraConds.Count()
                            cDraCtrl = New MyDraLibrary.clsDra162BCtrl()
                            ' The interface condition is cast to the socket type, so every unit
                            ' must carry a socket condition here or CType throws.
                            cDraCtrl.SetCond(CType(m_cDraConds.ItemByKey(i).cIfCond, MyIfCtrl.clsSocketCond))
                            cDraCtrl.blnConnect = False
                            cDraCtrl.cConstDra = New MyDraLibrary.clsConstDra162B()
                            m_cDraCtrls.Add(i, cDraCtrl)
                        Next
                    Case Else
                        ' 再開発要
                End Select

            Case "DRA-101C"
                Select Case m_cDraConds.ItemByKey(1).nIfType
                    ' GPIB-NI
                    Case 1
                        For i = 1 To m_cDraConds.Count()
                            cDraCtrl = New MyDraLibrary.clsDra101Ctrl()
                            cDraCtrl.SetCond(CType(m_cDraConds.ItemByKey(i).cIfCond, MyIfCtrl.clsGpibNiCond))
                            cDraCtrl.blnConnect = False
                            cDraCtrl.cConstDra = New MyDraLibrary.clsConstDra101()
                            m_cDraCtrls.Add(i, cDraCtrl)
                        Next
                    Case Else
                        ' 再開発要
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Sets the initial captions. Every toggle button takes index 0 of its string pair, the title
    ''' is m_sMeText with no file name yet, and the status label is cleared.
    ''' </summary>
    Private Sub SetFormTitle()
        Me.Text = m_sMeText
        btnConnect.Text = m_sConnect(0)

        btnMoni.Text = m_sMoni(0)
        btnBal.Text = m_sBal(0)
        btnManual.Text = m_sManual(0)

        btnDataTrg.Text() = m_sDataTrg(0)
        btnExtTrg.Text = m_sExtTrg(0)
        btnCheck.Text = m_cLocRM.GetString("btnCheck.Text", Global_CI)
        btnData.Text = m_cLocRM.GetString("btnData.Text", Global_CI)
        btnFreeRun.Text = m_sFreeRun(0)

        ToolStripStatusLabel.Text = String.Empty

    End Sub

    ''' <summary>
    ''' The indices pick fixed entries of ImageList32, so reordering that list changes every button.
    ''' The external trigger button is hidden here even though SetFormTitle gives it a caption.
    ''' </summary>
    Private Sub SetControlinForm()
        btnConnect.Image = ImageList32.Images(1)

        btnMoni.Image = ImageList32.Images(9)
        btnBal.Image = ImageList32.Images(10)
        btnManual.Image = ImageList32.Images(11)

        btnDataTrg.Image = ImageList32.Images(12)
        btnExtTrg.Image = ImageList32.Images(13)
        btnFreeRun.Image = ImageList32.Images(14)
        btnCheck.Image = ImageList32.Images(15)
        btnData.Image = ImageList32.Images(20)

        btnExtTrg.Visible = False

        ' メニュー
        MenuAdd()
        SetEnabled_MenuWindow()
    End Sub

    ''' <summary>
    ''' The flag stays False while the controllers are rebuilt and the Start and End form processing
    ''' runs. It becomes True only after both return, marking that this full setup has completed.
    ''' </summary>
    Private Sub InitSetControlinForm()
        m_blnInitSetControlinForm = False
        SetDraCtrl()
        Start_Process_SetForm()
        End_Process_SetForm()

        m_blnInitSetControlinForm = True
    End Sub

    ''' <summary>
    ''' Chooses the data file base name at start and after a condition change. If the configured
    ''' write folder is missing, it falls back to m_sAppPersonalPath (creating that folder) and
    ''' clears the name, and an empty name becomes the current date in yyyyMMdd form. GetNextFile is
    ''' then asked for a candidate with the header extension and one with the data extension, and
    ''' the candidate with the higher count is kept.
    ''' </summary>
    Private Sub SetFileName_OnStart()
        Dim sFileNameTemp$

        Dim nCounts() As Integer = New Integer(1) {}
        Dim sFileNames() As String = New String(1) {}
        Dim nCountSelIndex As Integer = 0

        '環境設定のサブディレクトリ選択肢は「なし」以外？
        ' No
        If System.IO.Directory.Exists(m_cEnvironPersonal.sPath_ForWrite) = False Then
            If (System.IO.Directory.Exists(m_sAppPersonalPath) = False) Then
                System.IO.Directory.CreateDirectory(m_sAppPersonalPath)
            End If
            m_cEnvironPersonal.sPath_ForWrite = m_sAppPersonalPath
            m_cEnvironPersonal.sFileName = String.Empty
        End If
        ' カレントディレクトリとデータファイル名とファイル名用番号をセット
        ' 環境設定のファイル名はスペース？
        ' Yes
        If (m_cEnvironPersonal.sFileName = String.Empty) Then
            sFileNameTemp = Date.Now.ToString("yyyyMMdd")
            ' No
        Else
            sFileNameTemp = m_cEnvironPersonal.sFileName
        End If
        ' 番号の一番大きいファイル名拡張子を保持  

        Dim cFileInfo As clsFileInfo = New clsFileInfo(m_sAppExeName, m_cExtns.sHed, m_cSetCond.cDraConds.ItemByKey(1).cInfoCond.sType)

        sFileNames(0) = System.IO.Path.Combine(m_cEnvironPersonal.sPath_ForWrite, sFileNameTemp & m_cExtns.sHed)
        cFileInfo.GetNextFile(sFileNames(0), nCounts(0), sFileNames(0))

        sFileNames(1) = System.IO.Path.Combine(m_cEnvironPersonal.sPath_ForWrite, sFileNameTemp & m_cExtns.sDat)
        cFileInfo.GetNextFile(sFileNames(1), nCounts(1), sFileNames(1))

        ' A tie keeps index 0, the header candidate. For example, counts {3, 5} select the
        ' data-extension name at index 1, while {4, 4} keep the header name. Only the folder and
        ' the name without its extension are stored, so either extension can be rebuilt from them.
        nCountSelIndex = 0
        For i As Integer = 0 To nCounts.Length - 1
            If (nCounts(i) > nCounts(nCountSelIndex)) Then
                nCountSelIndex = i
            End If
        Next
        m_cEnvironPersonal.sPath_ForWrite = System.IO.Path.GetDirectoryName(sFileNames(nCountSelIndex))
        m_cEnvironPersonal.sFileName = System.IO.Path.GetFileNameWithoutExtension(sFileNames(nCountSelIndex))
        ' 1 selects the title form in DispDataFileName that appends resource string S011 after the
        ' file name.
        m_cEnvironPersonal.nDataFileNowOrNext = 1

    End Sub

    ''' <summary>
    ''' Stores the mode before redrawing, so later calls to the parameterless overload keep showing
    ''' the same form.
    ''' </summary>
    Private Sub DispDataFileName(ByVal nDataFileNowOrNext As Integer)
        m_cEnvironPersonal.nDataFileNowOrNext = nDataFileNowOrNext
        DispDataFileName()
    End Sub

    Private Sub DispDataFileName()
        ' Mode 1 appends S011 after the name and mode 0 shows the name alone; any other value
        ' leaves the title unchanged.
        Select Case m_cEnvironPersonal.nDataFileNowOrNext
            Case 1
                Me.Text() = m_sMeText & " - " & m_cEnvironPersonal.sFileName() & m_cLocRM.GetString("S011", Global_CI)
            Case 0
                Me.Text() = m_sMeText & " - " & m_cEnvironPersonal.sFileName()
        End Select

    End Sub


    ' 環境ファイル読み込み時は、環境設定データの中に保持されている
    ' ディレクトリ・最終ファイル名から最新のファイル名をセット
    Private Sub SetLastFileName()
        Dim sFileNameTemp$

        Dim nCounts() As Integer = New Integer(1) {}
        Dim sFileNames() As String = New String(1) {}
        Dim nCountSelIndex As Integer = 0

        ' Unlike SetFileName_OnStart, the stored name is used as it is, with no folder check or
        ' date fallback. GetLastFile takes the place of GetNextFile, and nDataFileNowOrNext is
        ' left untouched.
        sFileNameTemp = m_cEnvironPersonal.sFileName

        Dim cFileInfo As clsFileInfo = New clsFileInfo(m_sAppExeName, m_cExtns.sHed, m_cSetCond.cDraConds.ItemByKey(1).cInfoCond.sType)

        sFileNames(0) = System.IO.Path.Combine(m_cEnvironPersonal.sPath_ForWrite, sFileNameTemp & m_cExtns.sHed)
        cFileInfo.GetLastFile(sFileNames(0), nCounts(0), sFileNames(0))

        sFileNames(1) = System.IO.Path.Combine(m_cEnvironPersonal.sPath_ForWrite, sFileNameTemp & m_cExtns.sDat)
        cFileInfo.GetLastFile(sFileNames(1), nCounts(1), sFileNames(1))

        ' The selection rule matches SetFileName_OnStart: the higher count wins and a tie keeps
        ' the header candidate.
        nCountSelIndex = 0
        For i As Integer = 0 To nCounts.Length - 1
            If (nCounts(i) > nCounts(nCountSelIndex)) Then
                nCountSelIndex = i
            End If
        Next
        m_cEnvironPersonal.sPath_ForWrite = System.IO.Path.GetDirectoryName(sFileNames(nCountSelIndex))
        m_cEnvironPersonal.sFileName = System.IO.Path.GetFileNameWithoutExtension(sFileNames(nCountSelIndex))

    End Sub


    ''' <summary>
    ''' Common reset after any condition or file-name change. It rebuilds the explanatory texts from
    ''' the current unit conditions, picks a fresh file name and shows it in mode 1. It then empties
    ''' the monitor data and refreshes the graph from that empty set before applying the display
    ''' setting.
    ''' </summary>
    Private Sub Settting_ByChangeCond()

        m_cExpTexts.SetInitExplanatoryText(m_cDraConds, m_sFourHypen)
        SetFileName_OnStart()
        DispDataFileName(1)


        ' 名称変更によりクリア

        ' 自動ファイル交換実装により クリア
        m_nMoniOrGraph_ForGraphTY = 0

        ' The count is zeroed before SetNumOfData so that the field and the collection agree, and
        ' the graph is then fed the emptied collection.
        m_nNumOfMoniData = 0
        m_cMoniDatas.SetNumOfData(m_nNumOfMoniData, True)
        SetGraph_Data_MoniDatas()

        SetGraph_MoniOrGraph_Setting()

    End Sub

    ''' <summary>
    ''' The interface dialog is modal, so the lines after ShowDialog run only once it has closed.
    ''' Changes are reported through evtChange to Change_IFCond. Dispose runs after Closed_IFCond
    ''' has already removed the FormClosed handler.
    ''' </summary>
    Private Sub Open_IFCond()
        Dim objIFCond As New frmIFCond()
        SetIcon(objIFCond.Icon, ImageList16.Images(2))
        objIFCond.cEnviron = m_cEnviron
        objIFCond.cDraConds = m_cDraConds
        objIFCond.cDraCtrls = m_cDraCtrls

        AddHandler objIFCond.FormClosed, AddressOf Closed_IFCond
        AddHandler objIFCond.evtChange, AddressOf Change_IFCond

        objIFCond.ShowDialog(Me)

        objIFCond.Dispose()
        objIFCond = Nothing

    End Sub

    Private Sub Closed_IFCond(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Dim objIFCond As frmIFCond
        objIFCond = CType(sender, frmIFCond)
        RemoveHandler objIFCond.FormClosed, AddressOf Closed_IFCond

        ResetIcon(objIFCond.Icon)

    End Sub

    ''' <summary>
    ''' Order matters here. Conditions are saved first, then SetDraCtrl replaces every controller
    ''' with a disconnected one, so Connect must follow it. Settings are sent with SetDra only when
    ''' unit 1 reports a connection, and the reset in Settting_ByChangeCond runs either way.
    ''' </summary>
    Private Sub Change_IFCond(ByVal sender As Object)
        m_cSetCond.SaveXml()
        SetDraCtrl()
        Connect()
        If m_cDraCtrls.ItemByKey(1).blnConnect = True Then
            SetDra()
        End If
        Settting_ByChangeCond()

    End Sub

    ' Acquireなどの条件を設定
    Private Sub Open_MeasCond()
        ' The monitoring state is recorded before anything changes, so Closed_MeasCond knows
        ' whether to call Moni(False) again. When monitoring is on, this method only calls
        ' Moni(False) and does not open the dialog itself.
        m_blnMoni_AtOpenMeasCond = m_blnProcess_Moni
        If m_blnProcess_Moni = True Then
            Moni(False)
        Else
            Open_MeasCondSub()
        End If
    End Sub

    Private Sub Open_MeasCondSub()
        ' The dialog is modeless (Show rather than ShowDialog), so the main form is disabled here
        ' and re-enabled only in Closed_MeasCond.
        Me.Enabled = False
        Dim objMeasCond As New frmMeasCond
        SetIcon(objMeasCond.Icon, ImageList16.Images(4))

        objMeasCond.Owner = Me
        objMeasCond.blnMoni_MainDlg = m_blnMoni_AtOpenMeasCond
        objMeasCond.cDraConds = m_cDraConds
        objMeasCond.cDraCtrls = m_cDraCtrls

        AddHandler objMeasCond.FormClosed, AddressOf Closed_MeasCond
        AddHandler objMeasCond.evtChange, AddressOf Change_MeasCond

        objMeasCond.Show(Me)
        objMeasCond = Nothing

    End Sub

    Private Sub Closed_MeasCond(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Dim objMeasCond As frmMeasCond
        objMeasCond = sender
        RemoveHandler objMeasCond.FormClosed, AddressOf Closed_MeasCond
        ResetIcon(objMeasCond.Icon)
        objMeasCond = Nothing

        ' The data trigger state is read again from the conditions, which the dialog may have
        ' changed. The saved flag is cleared before Moni(False), and Me.Enabled is restored last,
        ' after either branch.
        m_nDataTrgOnOff = m_cSetCond.cDraConds.GetDataTrgOnOff()
        If m_blnMoni_AtOpenMeasCond = True Then
            m_blnMoni_AtOpenMeasCond = False
            Moni(False)
        Else
            End_Process_SetForm()
        End If
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Resets the file name and monitor data before saving, the reverse of Change_IFCond, which
    ''' saves first.
    ''' </summary>
    Private Sub Change_MeasCond(ByVal sender As Object)
        Settting_ByChangeCond()
        m_cSetCond.SaveXml()
    End Sub

    Private Sub Open_FileConv()
        Dim objFileConv As frmFileConv = New frmFileConv()

        ' The file conversion dialog is modal like the interface dialog and is handed the shared
        ' environment, extension and condition objects directly. Its icon is reset after Dispose,
        ' through the reference still held.
        With objFileConv
            SetIcon(.Icon, ImageList16.Images(6))
            .cEnvironPersonal = m_cEnvironPersonal
            .cExtns = m_cExtns
            .sAppExeName = m_sAppExeName
            .cSetCond = m_cSetCond
            .ShowDialog()
            .Dispose()
        End With

        ResetIcon(objFileConv.Icon)
        objFileConv = Nothing
    End Sub

    ' Balanceなどの条件を設定
    Private Sub Open_Balance()
        ' MDIでモニター中ならば、モニター中のフラグをＯＮに
        m_blnMoni_AtOpenBalance = m_blnProcess_Moni
        If m_blnProcess_Moni = True Then
            Moni(False)
        Else
            Open_BalanceSub()
        End If
    End Sub

    ''' <summary>
    ''' Before the balance dialog opens, each channel's balance selection is copied from its on/off
    ''' setting and each unit's array is refreshed, so the balance selection matches the channel
    ''' settings at every opening.
    ''' </summary>
    Private Sub Open_BalanceSub()
        Me.Enabled = False

        For Each cDraCond As MyDraLibrary.clsDraCond In m_cDraConds.GetValueList()
            For Each cDraChCond As MyDraLibrary.clsDraChCond In cDraCond.cDraChConds.GetValueList()
                cDraChCond.nBalOnOff = cDraChCond.nOnOff
            Next
            cDraCond.cDraChConds.SetBalOnOffArray()
        Next

        ' Every unit receives a copy of unit 1's common conditions, unit 1 included, so all units
        ' share one common setting whatever was stored before.
        For Each cDraCond As MyDraLibrary.clsDraCond In m_cDraConds.GetValueList()
            cDraCond.cCommonCond.CopyProperties(m_cDraConds.ItemByKey(1).cCommonCond)
        Next

        Dim objBalance As frmBalance = New frmBalance()

        SetIcon(objBalance.Icon, ImageList16.Images(10))

        objBalance.blnMoni_MainDlg = m_blnMoni_AtOpenBalance

        objBalance.nMoniOrGraph_ForGrapthTY = m_nMoniOrGraph_ForGraphTY
        objBalance.cEnviron = m_cEnviron
        objBalance.cDraConds = m_cDraConds
        objBalance.cDraCtrls = m_cDraCtrls

        ' The height comes from the number of units and the width from the largest channel count.
        objBalance.Size() = New System.Drawing.Size(GetWidh_frmBalance, GetHeight_frmBalance)
        AddHandler objBalance.FormClosed, AddressOf Closed_Balance

        objBalance.Show(Me)
        objBalance = Nothing
    End Sub

    Private Sub Closed_Balance(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Dim objBalance As frmBalance
        objBalance = sender
        RemoveHandler objBalance.FormClosed, AddressOf Closed_Balance

        ResetIcon(objBalance.Icon)
        objBalance = Nothing
        ' Of the modeless dialogs here, only the balance dialog saves conditions in its close
        ' handler. The calibration dialog saves through its change event instead.
        m_cSetCond.SaveXml()

        If m_blnMoni_AtOpenBalance = True Then
            m_blnMoni_AtOpenBalance = False
            Moni(False)
        Else
            End_Process_SetForm()
        End If

        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' The height grows by 40 for each pair of units: 3 units give 276 and 10 give 396. A count
    ''' outside 1 to 10 matches no case, so the function returns 0, the default Integer value.
    ''' </summary>
    Private Function GetHeight_frmBalance() As Integer
        Select Case m_cDraConds.Count()
            Case 1, 2
                Return 236
            Case 3, 4
                Return 276
            Case 5, 6
                Return 316
            Case 7, 8
                Return 356
            Case 9, 10
                Return 396
        End Select

    End Function

    ''' <summary>
    ''' The width comes from the largest channel count over all units: 10 channels give 758 and 16
    ''' give 1118. Any other maximum returns 0, including the Integer.MinValue that remains when
    ''' there are no units.
    ''' </summary>
    Private Function GetWidh_frmBalance() As Integer
        Dim nNumOfMax As Integer = Integer.MinValue

        For i = 1 To m_cDraConds.Count()
            nNumOfMax = Math.Max(m_cDraConds.ItemByKey(i).cInfoCond.nNumOfCh, nNumOfMax)
        Next

        Select Case nNumOfMax
            Case 10
                Return 758
            Case 16
                Return 1118
        End Select

    End Function

    ' Checkなどの条件を設定
    Private Sub Open_Check()

        m_blnMoni_AtOpenCheck = m_blnProcess_Moni
        If m_blnProcess_Moni = True Then
            Moni(False)
        Else
            Open_CheckSub()
        End If
    End Sub

    ''' <summary>
    ''' Same preparation as the balance dialog but for the check selection, with no copying of
    ''' common conditions. The window size is fixed rather than derived from the unit and channel
    ''' counts.
    ''' </summary>
    Private Sub Open_CheckSub()

        Me.Enabled = False

        For Each cDraCond As MyDraLibrary.clsDraCond In m_cDraConds.GetValueList()
            For Each cDraChCond As MyDraLibrary.clsDraChCond In cDraCond.cDraChConds.GetValueList()
                cDraChCond.nCheckOnOff = cDraChCond.nOnOff
            Next
            cDraCond.cDraChConds.SetCheckOnOffArray()
        Next
        Dim objCheck As frmCheck = New frmCheck()

        SetIcon(objCheck.Icon, ImageList16.Images(15))
        objCheck.blnMoni_MainDlg = m_blnMoni_AtOpenCheck
        objCheck.cDraConds = m_cDraConds
        objCheck.cDraCtrls = m_cDraCtrls
        objCheck.Size() = New System.Drawing.Size(897, 485)

        AddHandler objCheck.FormClosed, AddressOf Closed_Check

        objCheck.Show(Me)
        objCheck = Nothing

    End Sub

    Private Sub Closed_Check(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Dim objCheck As frmCheck
        objCheck = sender
        RemoveHandler objCheck.FormClosed, AddressOf Closed_Check

        ResetIcon(objCheck.Icon)
        objCheck = Nothing
        If m_blnMoni_AtOpenCheck = True Then
            m_blnMoni_AtOpenCheck = False
            Moni(False)
        Else
            End_Process_SetForm()
        End If
        Me.Enabled = True

    End Sub

    ' Adjustなどの条件を設定
    Private Sub Open_Cal()

        m_blnMoni_AtOpenCal = m_blnProcess_Moni
        If m_blnProcess_Moni = True Then
            Moni(False)
        Else
            Open_CalSub()
        End If
    End Sub

    ''' <summary>
    ''' The calibration selection is copied from each channel's on/off setting before each unit's
    ''' SetCheckOnOffArray call. The dialog also raises evtChange, which Change_Cal handles by
    ''' saving only.
    ''' </summary>
    Private Sub Open_CalSub()
        Me.Enabled = False

        For Each cDraCond As MyDraLibrary.clsDraCond In m_cDraConds.GetValueList()
            For Each cDraChCond As MyDraLibrary.clsDraChCond In cDraCond.cDraChConds.GetValueList()
                cDraChCond.nCalOnOff = cDraChCond.nOnOff
            Next
            cDraCond.cDraChConds.SetCheckOnOffArray()
        Next

        Dim objCal As frmCal = New frmCal()

        SetIcon(objCal.Icon, ImageList16.Images(16))
        objCal.blnMoni_MainDlg = m_blnMoni_AtOpenCal
        objCal.cDraConds = m_cDraConds
        objCal.cDraCtrls = m_cDraCtrls
        objCal.Size() = New System.Drawing.Size(797, 485)

        AddHandler objCal.FormClosed, AddressOf Closed_Cal
        AddHandler objCal.evtChange, AddressOf Change_Cal

        objCal.Show(Me)

        objCal = Nothing
    End Sub

    Private Sub Closed_Cal(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        Dim objCal As frmCal
        objCal = sender
        RemoveHandler objCal.FormClosed, AddressOf Closed_Cal

        ResetIcon(objCal.Icon)
        objCal = Nothing

        If m_blnMoni_AtOpenCal = True Then
            m_blnMoni_AtOpenCal = False
            Moni(False)
        Else
            End_Process_SetForm()
        End If
        Me.Enabled = True

    End Sub

    Private Sub Change_Cal(ByVal sender As Object)
        m_cSetCond.SaveXml()
    End Sub

    ' Saveファイル名設定

    Private Sub FileNameSet()

        ' Lets the user pick a new save name and turns it into the next free base name, using the
        ' same candidate rule as SetFileName_OnStart. The personal environment is saved before the
        ' general reset.
        Dim clsDlg As clsFileDialog = New clsFileDialog()
        Dim sFile As String

        sFile = clsDlg.Save(m_cEnvironPersonal.sPath_ForWrite, _
                                   String.Empty, _
                                    m_cExtns.sDat, _
                                    m_cLocRM.GetString("S012", Global_CI), _
                                    False)

        If sFile <> String.Empty Then

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Dim cFileInfo As clsFileInfo = New clsFileInfo(m_sAppExeName, m_cExtns.sHed, m_cSetCond.cDraConds.ItemByKey(1).cInfoCond.sType)

            Dim nCounts() As Integer = New Integer(1) {}
            Dim sFileNames() As String = New String(1) {}
            Dim nCountSelIndex As Integer = 0

            ' Cuts the text at the last dot, so the dialog must return a name with an extension;
            ' both the header and data extensions are then added to this base. If the name is
            ' rooted, Path.Combine returns it unchanged and the stored write folder is ignored.
            sFile = sFile.Substring(0, sFile.LastIndexOf("."c))
            sFileNames(0) = System.IO.Path.Combine(m_cEnvironPersonal.sPath_ForWrite, sFile & m_cExtns.sHed)
            cFileInfo.GetNextFile(sFileNames(0), nCounts(0), sFileNames(0))

            sFileNames(1) = System.IO.Path.Combine(m_cEnvironPersonal.sPath_ForWrite, sFile & m_cExtns.sDat)
            cFileInfo.GetNextFile(sFileNames(1), nCounts(1), sFileNames(1))

            nCountSelIndex = 0
            For i As Integer = 0 To nCounts.Length - 1
                If (nCounts(i) > nCounts(nCountSelIndex)) Then
                    nCountSelIndex = i
                End If
            Next

            m_cEnvironPersonal.sPath_ForWrite = System.IO.Path.GetDirectoryName(sFileNames(nCountSelIndex))

            m_cEnvironPersonal.sFileName = System.IO.Path.GetFileNameWithoutExtension(sFileNames(nCountSelIndex))

            ' Mode 1 and SaveXml run before Settting_ByChangeCond. That method runs
            ' SetFileName_OnStart again on the folder and name just stored.
            m_cEnvironPersonal.nDataFileNowOrNext = 1
            m_cEnvironPersonal.SaveXml()
            Settting_ByChangeCond()

        End If

    End Sub
    ' Readファイル名設定
    Private Sub ReadCondForFile()
        ' Asks for a header file in the read folder, applies it through ReadCondForFile_Sub and
        ' branches on the result code.
        Dim clsDlg As clsFileDialog = New clsFileDialog()
        Dim sFile As String
        Dim nRet As Integer

        sFile = clsDlg.Open(m_cEnvironPersonal.sPath_ForRead, _
                    String.Empty, m_cExtns.sHed, _
                    m_cLocRM.GetString("S015", Global_CI))


        If sFile <> String.Empty Then

            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            nRet = ReadCondForFile_Sub(sFile)

            ' For -99 only the read folder is remembered. For 0 the folder is remembered and the
            ' new conditions are applied through Settting_ByChangeCond. -1 and any other code
            ' leave everything as it was.
            Select Case nRet

                Case -99
                    m_cEnvironPersonal.sPath_ForRead = System.IO.Path.GetDirectoryName(sFile)

                Case -1
                    '何もしない

                Case 0
                    m_cEnvironPersonal.sPath_ForRead = System.IO.Path.GetDirectoryName(sFile)
                    Settting_ByChangeCond()
            End Select

        End If
    End Sub

End Class
