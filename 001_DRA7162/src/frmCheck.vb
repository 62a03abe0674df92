''' <summary>
''' Shows each channel in a grid, lets the user choose which channels take part (On/Off column) and
''' which of six checks to run (checkbox columns), then runs one background process per controller
''' in m_cDraCtrls and writes each check's results back into the grid. The mode comes from
''' blnMoni_MainDlg. In standalone mode, the Check button starts clsProcessM_SetCheck workers and
''' the form stays open. In monitoring mode, Load starts clsProcessM_SetCheckAndMoni workers at
''' once, the Check button only raises their blnCheck flags, and monitor readings go to the owning
''' mdiMain. cDraConds and cDraCtrls must be set before the form loads with an mdiMain owner,
''' because Load copies the channel conditions into m_cTempChConds, whose item i backs grid row i.
''' Workers report through events; the shared counters count down until every controller has
''' reported, and only then is the form updated, on its own thread.
''' </summary>
Public Class frmCheck
    '-----------------------------------------------------------------------
    ' ﾒﾝﾊﾞ変数定義
    '-----------------------------------------------------------------------
    '   定数宣言
    '-----------------------------------------------------------------------
    Private Enum eHeaderColIndex
        ''' <summary>
        ''' Header column 0 holds the zero-padded channel number and column 1 the channel name;
        ''' nCount (2) is the header column count used by SetData and SetControlinForm.
        ''' </summary>
        nCh
        nName
        nCount
    End Enum
    ''' <summary>
    ''' Data column indices. Column 0 is the On/Off switch and columns 1 to 6 are the check result
    ''' columns; nCount (7) is the data column count.
    ''' </summary>
    Private Enum eDataColIndex
        nOnOff
        nRom
        nRam
        nInsulate
        nDirect
        nInitial
        nSense
        ''' <summary>
        ''' nCount doubles as the bound for m_nCheckArray: GetCheckNumber_FromCol(7) = 6, so the
        ''' array gets six slots, 0 (nRom) to 5 (nSense).
        ''' </summary>
        nCount
    End Enum
    '-----------------------------------------------------------------------
    '   変数宣言
    '-----------------------------------------------------------------------
    Private m_cLocRM As New System.Resources.ResourceManager(Me.GetType().Assembly.GetName().Name & ".resCheck", Me.GetType().Assembly)
    ''' <summary>
    ''' Selects the operating mode. When True, Load, btnClose and FormClosing route through Moni()
    ''' and the check workers also monitor; when False, checks run only from the Check button and
    ''' Close closes at once.
    ''' </summary>
    Private m_blnMoni_MainDlg As Boolean        ' ﾓﾆﾀ ﾒｲﾝﾀﾞｲｱﾛｸﾞ表示ﾌﾗｸﾞ
    '
    Private m_chrCR As Char = Convert.ToChar(13)
    Private m_chrESC As Char = Convert.ToChar(27)
    ''' <summary>
    ''' Shown in result cells that have no value yet or whose reply could not be interpreted by
    ''' SetCheckData.
    ''' </summary>
    Private m_sFourHypen As String = "----"
    '
    Private m_blnInitSetControlinForm As Boolean = False
    ''' <summary>
    ''' One flag per check column, indexed by check number (column - 1); 1 means the column header
    ''' checkbox is ticked. The same array object is handed to every worker process, so later
    ''' changes to the ticks are seen through the same reference.
    ''' </summary>
    Private m_nCheckArray() As Integer
    Private m_cConst As MyDraLibrary.clsConstDra
    Private m_cDraConds As MyDraLibrary.clsDraCondCollection
    ''' <summary>
    ''' Per-channel conditions filled from m_cDraConds at Load; item i corresponds to grid row i,
    ''' and the double-click and context-menu edits change nCheckOnOff on these items.
    ''' </summary>
    Private m_cTempChConds As MyDraLibrary.clsDraChCondCollection
    Private m_cDraCtrls As MyDraLibrary.clsDraCtrlCollection
    Private m_sToolTip As String
    Private m_cHeaders As MyData.clsItemCollection
    Private m_cDatas As MyData.clsItemCollection
    Private m_cCMenu As ContextMenu
    '
    Private m_fOwner As mdiMain
    ''' <summary>
    ''' One message per worker, at index nProcessIndex - 1; a non-empty entry counts as an error in
    ''' DispMessageBox.
    ''' </summary>
    Private m_sProcessMsg() As String
    ''' <summary>
    ''' Holds the sProcessName of the last worker to finish; used as the caption of the error
    ''' message box.
    ''' </summary>
    Private m_sProcessName As String
    ''' <summary>
    ''' Workers still running; End_Check and End_Moni decrement it, and the form is finalised when
    ''' it reaches zero.
    ''' </summary>
    Private m_nProcessCount As Integer = 0
    ''' <summary>
    ''' Workers that have not yet reported the current check; while it is non-zero FormClosing
    ''' refuses a user close.
    ''' </summary>
    Private m_nProcessCount_Check As Integer = 0
    ''' <summary>
    ''' Workers that have not yet delivered the current round of monitor values; reset to the
    ''' controller count each time a round completes.
    ''' </summary>
    Private m_nProcessCount_MoniValue As Integer
    ''' <summary>
    ''' True from Start_Moni until the last End_Moni; Moni() uses it to decide between starting and
    ''' cancelling.
    ''' </summary>
    Private m_blnProcess_CheckAndMoni As Boolean = False
    ''' <summary>
    ''' Monitoring-mode workers, one per controller, in controller-key order (element i has key i +
    ''' 1).
    ''' </summary>
    Private m_cProcess_CheckAndMoni() As clsProcessM_SetCheckAndMoni
    ''' <summary>
    ''' True while standalone checks run; guards Check() against starting a second batch.
    ''' </summary>
    Private m_blnProcess_Check As Boolean = False
    ''' <summary>
    ''' Standalone-mode workers, one per controller, in controller-key order.
    ''' </summary>
    Private m_cProcess_Check() As clsProcessM_SetCheck
    '-----------------------------------------------------------------------
    ' ﾌﾟﾛｼｰｼﾞｬ
    '-----------------------------------------------------------------------
    '-----------------------------------------------------------------------
    '   各ﾃﾞｰﾀｲﾝﾃﾞｯｸｽに値をｾｯﾄする
    '-----------------------------------------------------------------------
    ' 引数
    '   cHeaders        : ｳｨﾝﾄﾞｳｵﾌﾞｼﾞｪｸﾄ
    '   cDatas          : ｳｨﾝﾄﾞｳｵﾌﾞｼﾞｪｸﾄ
    '   nHeader         : ﾍｯﾀﾞｰ数
    '   nData           : データ数
    '   nCount          : ﾊﾟﾗﾒｰﾀ数
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub SetData(ByVal cHeaders As MyData.clsItemCollection, _
                        ByVal cDatas As MyData.clsItemCollection, _
                        ByVal nHeader As Integer, _
                        ByVal nData As Integer, _
                        ByVal nCount As Integer)
        '--------------------------------------------------
        ' 各ﾃﾞｰﾀｲﾝﾃﾞｯｸｽに値をｾｯﾄする
        '--------------------------------------------------
        Dim cData As MyData.clsItemString
        Dim i As Integer
        '----------------------
        ' ﾍｯﾀﾞｰ
        '----------------------
        cHeaders.Clear()
        ' Creates one empty string item per header column, keyed 0 to nHeader - 1; the collection
        ' is cleared first so a second call does not add duplicate keys.
        For i = 0 To nHeader - 1
            cData = New MyData.clsItemString()
            cHeaders.Add(i, cData)
            cData = Nothing
        Next
        ' nCount is passed on as the row count; the constructor passes 1 before any conditions
        ' exist, and the cDraConds setter passes the real channel count.
        cHeaders.SetInit(nCount)
        '----------------------
        ' ﾃﾞｰﾀ
        '----------------------
        cDatas.Clear()
        ' Same build for the data columns, keyed by eDataColIndex values.
        For i = 0 To nData - 1
            cData = New MyData.clsItemString()
            cDatas.Add(i, cData)
            cData = Nothing
        Next
        cDatas.SetInit(nCount)

    End Sub

    ''' <summary>
    ''' Builds the header and data item collections with a single placeholder row and attaches them
    ''' to the grid; the real row count is applied when cDraConds is assigned.
    ''' </summary>
    Public Sub New()
        '-----------------------------------------------------------------------
        ' ための呼び出し
        '-----------------------------------------------------------------------
        MyBase.New()
        'ﾌｫｰﾑ ﾃﾞｻﾞｲﾅで必要です。
        InitializeComponent()

        ' Supplies the On/Off number-to-text conversions used when filling and editing the On/Off
        ' column.
        m_cConst = New MyDraLibrary.clsConstDra
        m_cHeaders = New MyData.clsItemCollection
        m_cDatas = New MyData.clsItemCollection
        m_cCMenu = New ContextMenu
        ' Columns are created from the enum counts (2 header, 7 data); the row count 1 is a
        ' placeholder.
        SetData(m_cHeaders, m_cDatas, _
                eHeaderColIndex.nCount, _
                eDataColIndex.nCount, _
                1)

        ' The grid is bound to the same collection objects that SetMyData later writes into.
        uMyGrid.cHeaderItems = m_cHeaders
        uMyGrid.cDataItems = m_cDatas

        ' Created empty here; Load fills it from m_cDraConds.GetDraChConds.
        m_cTempChConds = New MyDraLibrary.clsDraChCondCollection()

        ' Sizes the check flags to six elements (indices 0 to 5), one for each check column.
        ReDim m_nCheckArray(GetCheckNumber_FromCol(eDataColIndex.nCount) - 1)

    End Sub

    ''' <summary>
    ''' Stores the channel conditions and rebuilds both item collections with one row per channel,
    ''' then re-binds them to the grid. It must be set before the form loads, since Load and
    ''' SetControlinForm read m_cDraConds.
    ''' </summary>
    Friend WriteOnly Property cDraConds() As MyDraLibrary.clsDraCondCollection
        Set(ByVal value As MyDraLibrary.clsDraCondCollection)
        '-----------------------------------------------------------------------
        '  Ｄ／Ａ変換条件ｾｯﾄ
        '-----------------------------------------------------------------------
        ' 引数
        '   value           :(I/ ) ｾｯﾄする値
        ' 戻り値
        '-----------------------------------------------------------------------
            m_cDraConds = value

            ' GetNumOfCh() becomes the row count of both collections, matching the nNumOfRow set
            ' later in SetControlinForm.
            SetData(m_cHeaders, m_cDatas, _
                    eHeaderColIndex.nCount, _
                    eDataColIndex.nCount, _
                    m_cDraConds.GetNumOfCh())


            uMyGrid.cHeaderItems = m_cHeaders
            uMyGrid.cDataItems = m_cDatas
        End Set
    End Property

    ''' <summary>
    ''' Controller collection; its Count decides how many worker processes are created, and its
    ''' items are paired with conditions by the keys 1 to Count.
    ''' </summary>
    Friend WriteOnly Property cDraCtrls() As MyDraLibrary.clsDraCtrlCollection
        Set(ByVal value As MyDraLibrary.clsDraCtrlCollection)
        '-----------------------------------------------------------------------
        '  Ｄ／Ａ制御ｺﾚｸｼｮﾝ のｾｯﾄ(ﾌﾟﾛﾊﾟﾃｨ)
        '-----------------------------------------------------------------------
        ' 引数
        '   value           :(I/ ) ｾｯﾄする値
        ' 戻り値
        '-----------------------------------------------------------------------
            m_cDraCtrls = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses monitoring mode (True) or standalone mode (False); it must be set before Load,
    ''' because Load calls Moni().
    ''' </summary>
    Friend WriteOnly Property blnMoni_MainDlg() As Boolean
        Set(ByVal value As Boolean)
        '-----------------------------------------------------------------------
        '  ﾓﾆﾀ ﾒｲﾝﾀﾞｲｱﾛｸﾞ表示ﾌﾗｸﾞ の読み込み(ﾌﾟﾛﾊﾟﾃｨ)
        '-----------------------------------------------------------------------
        ' 引数
        '   value           :(I/ ) ｾｯﾄする値
        ' 戻り値
        '-----------------------------------------------------------------------
            m_blnMoni_MainDlg = value
        End Set
    End Property

    ''' <summary>
    ''' Check numbers are column indices shifted down by one, because column 0 (On/Off) is not a
    ''' check. For example, column nRam (2) gives check number 1.
    ''' </summary>
    Private Function GetCheckNumber_FromCol(ByVal nCol As Integer) As Integer
        '-----------------------------------------------------------------------
        '   列番号からﾁｪｯｸ番号を取得する
        '-----------------------------------------------------------------------
        ' 引数
        '   nCol           :( /O) ﾁｪｯｸ項目列番号
        ' 戻り値
        '   ﾁｪｯｸ番号
        '-----------------------------------------------------------------------
        Return nCol - 1
    End Function

    ''' <summary>
    ''' Inverse of GetCheckNumber_FromCol; for example, check number 5 gives column 6 (nSense).
    ''' </summary>
    Private Function GetCol_FromCheckNumber(ByVal nCheck As Integer) As Integer
        '-----------------------------------------------------------------------
        '   ﾁｪｯｸ番号から列番号を取得する
        '-----------------------------------------------------------------------
        ' 引数
        '   nCheck          :(I/ ) ﾁｪｯｸ項目ｲﾝﾃﾞｯｸｽ 
        ' 戻り値
        '   ﾁｪｯｸ項目列番号
        '-----------------------------------------------------------------------
        Return nCheck + 1
    End Function

    ''' <summary>
    ''' Loads the localized form and control captions from resCheck, using the Global_CI culture.
    ''' </summary>
    Private Sub SetFormTitle()
        Me.Text = m_cLocRM.GetString("Me.Text", Global_CI)

        grpComment.Text = m_cLocRM.GetString("grpComment.Text", Global_CI)
        btnClose.Text = m_cLocRM.GetString("btnClose.Text", Global_CI)
        btnCheck.Text = m_cLocRM.GetString("btnCheck.Text", Global_CI)

    End Sub

    ''' <summary>
    ''' Lays out the grid and must run after cDraConds is set and before InitSetControlinForm, which
    ''' writes into the rows and columns created here.
    ''' </summary>
    Private Sub SetControlinForm()
        '-----------------------------------------------------------------------
        '   画面にコントロール配置情報を設定する
        '-----------------------------------------------------------------------
        ' 引数
        '   なし
        ' 戻り値
        '   なし
        '-----------------------------------------------------------------------
        '--------------------------------------------------
        '   ｸﾞﾘｯﾄﾞの整形
        '--------------------------------------------------
        Dim nRowHeight As Integer = 20
        With uMyGrid
            '-------------------------------------
            ' ｸﾞﾘｯﾄﾞの高さ設定
            '-------------------------------------
            .nRowHeight = nRowHeight
            ' One grid row per channel, so row i lines up with m_cTempChConds item i.
            .nNumOfRow = m_cDraConds.GetNumOfCh()
            '-------------------------------------
            ' 列数設定
            '-------------------------------------
            .nHeaderNumOfCol = eHeaderColIndex.nCount
            ' The data column count includes the On/Off column, so check columns begin at index 1.
            .nDataNumOfCol = eDataColIndex.nCount
            '-------------------------------------
            ' 列条件コレクション の設定
            '-------------------------------------
            ' ﾍｯﾀﾞｰ列条件
            With .cHeaderColumnConds
                '**************************************
                ' 列ﾌﾟﾛﾊﾟﾃｨの設定
                '**************************************
                ' ｺｰﾄﾞ列　　　
                .SetColumn(eHeaderColIndex.nCh, 40, nRowHeight, 2, True, m_cLocRM.GetString("S001", Global_CI), m_cLocRM.GetString("S002", Global_CI), StringAlignment.Center, StringAlignment.Center)
                ' 要素名称列
                .SetColumn(eHeaderColIndex.nName, 160, nRowHeight, 1, False, m_cLocRM.GetString("S001", Global_CI), m_cLocRM.GetString("S003", Global_CI), StringAlignment.Center, StringAlignment.Center)
            End With
            ' ﾃﾞｰﾀ列条件
            With .cDataColumnConds
                ' 使用する(On/Off)列　　　
                .SetColumn(eDataColIndex.nOnOff, 60, nRowHeight, 1, True, m_cLocRM.GetString("S004", Global_CI), String.Empty, StringAlignment.Center, StringAlignment.Center)
                ' ROMﾁｪｯｸ列
                .SetColumn(eDataColIndex.nRom, 100, nRowHeight, 1, True, m_cLocRM.GetString("S005", Global_CI), String.Empty, StringAlignment.Center, StringAlignment.Center)
                ' RAMﾁｪｯｸ列
                .SetColumn(eDataColIndex.nRam, 100, nRowHeight, 1, True, m_cLocRM.GetString("S006", Global_CI), String.Empty, StringAlignment.Center, StringAlignment.Center)
                ' 制御電圧確認列
                .SetColumn(eDataColIndex.nInsulate, 100, nRowHeight, 1, True, m_cLocRM.GetString("S007", Global_CI), String.Empty, StringAlignment.Center, StringAlignment.Center)
                ' 制御状態確認列
                .SetColumn(eDataColIndex.nDirect, 100, nRowHeight, 1, True, m_cLocRM.GetString("S008", Global_CI), String.Empty, StringAlignment.Center, StringAlignment.Center)
                ' 初期状態確認列
                .SetColumn(eDataColIndex.nInitial, 100, nRowHeight, 1, True, m_cLocRM.GetString("S009", Global_CI), String.Empty, StringAlignment.Center, StringAlignment.Center)
                ' 切欠き有確認列
                .SetColumn(eDataColIndex.nSense, 100, nRowHeight, 1, True, m_cLocRM.GetString("S010", Global_CI), String.Empty, StringAlignment.Center, StringAlignment.Center)
            End With
            '-------------------------------------
            ' ｸﾞﾘｯﾄﾞｺﾝﾄﾛｰﾙ 作成処理
            '-------------------------------------
            .CreateItems()
            '-------------------------------------
            ' 色の設定
            '-------------------------------------
            .tHeaderFixedBackBaseColor = SystemColors.Control
            ' Fixed and header areas use the control colour; only the data area uses the window
            ' colour.
            .tHeaderFixedForeBaseColor = SystemColors.WindowText
            .tDataFixedBackBaseColor = SystemColors.Control
            .tDataFixedForeBaseColor = SystemColors.WindowText
            .tHeaderBackBaseColor = SystemColors.Control
            .tHeaderForeBaseColor = SystemColors.WindowText
            .tDataBackBaseColor = SystemColors.Window
            .tDataForeBaseColor = SystemColors.WindowText
            '-------------------------------------
            ' ｽｸﾛｰﾙﾊﾞｰの設定
            '-------------------------------------
            .blnHScrollBar = True
            ' Check-box columns are configured after CreateItems because the setup works on the
            ' created columns.
            .blnVScrollBar = True

            ' ==========================================================================
            ' ﾁｪｯｸﾎﾞｯｸｽ列の設定
            ' ==========================================================================
            ' 全ﾁｪｯｸﾎﾞｯｸｽのヘッダーにﾁｪｯｸボックスを表示
            .SetColumnCond_CheckBox(eDataColIndex.nCount)
            ' "使用する"ﾁｪｯｸ列ではﾁｪｯｸボックスを表示しない　チェックボックスでなくｽｲｯチ表示に変更となった
            .SetColumnCond_CheckBox(eDataColIndex.nOnOff, False, 8, 20, "")
            ' ｾｯﾄﾁｪｯｸ列のﾁｪｯｸボックスを表示
            .SetColumnCond_CheckBox(eDataColIndex.nRom, True, 8, 20, m_cLocRM.GetString("S011", Global_CI))
            ' The six check columns (nRom to nSense) all get a visible header checkbox with the
            ' same S011 caption; ticking one raises evtCheckBoxCheckedChanged with that column
            ' index.
            .SetColumnCond_CheckBox(eDataColIndex.nRam, True, 8, 20, m_cLocRM.GetString("S011", Global_CI))
            .SetColumnCond_CheckBox(eDataColIndex.nInsulate, True, 8, 20, m_cLocRM.GetString("S011", Global_CI))
            .SetColumnCond_CheckBox(eDataColIndex.nDirect, True, 8, 20, m_cLocRM.GetString("S011", Global_CI))
            .SetColumnCond_CheckBox(eDataColIndex.nInitial, True, 8, 20, m_cLocRM.GetString("S011", Global_CI))
            .SetColumnCond_CheckBox(eDataColIndex.nSense, True, 8, 20, m_cLocRM.GetString("S011", Global_CI))

        End With

    End Sub

    ''' <summary>
    ''' Fills the grid from m_cTempChConds and wires the context menu. The init flag is held False
    ''' for the whole routine so that checkbox events raised while the grid is filled do not alter
    ''' m_nCheckArray.
    ''' </summary>
    Private Sub InitSetControlinForm()
        '-----------------------------------------------------------------------
        '   初期設定
        '-----------------------------------------------------------------------
        ' 引数
        '   なし
        ' 戻り値
        '   なし
        '-----------------------------------------------------------------------
        m_blnInitSetControlinForm = False

        '-----------------------------------------------
        ' ﾃﾞｰﾀの設定
        '-----------------------------------------------
        SetData()

        '-----------------------------------------------
        ' ｾﾙ選択 初期設定
        '-----------------------------------------------
        uMyGrid.SetSelected(0, 0, 0, 0)
        '-----------------------------------------------
        '   ｺﾝﾄﾛｰﾙ初期設定
        '-----------------------------------------------
        'ｺﾝﾃｷｽﾄﾒﾆｭｰ
        AddHandler m_cCMenu.Popup, AddressOf PopupEventHandler
        ' The menu items are not fixed; PopupEventHandler rebuilds them each time the menu opens.
        uMyGrid.ContextMenu = m_cCMenu
        'comment label
        SetComment_Null()
        'ToolTip
        m_sToolTip = String.Empty

        ' From here on, checkbox changes update m_nCheckArray.
        m_blnInitSetControlinForm = True

    End Sub

    ''' <summary>
    ''' Fills every grid row from m_cTempChConds; steps run from 1 to the channel count and
    ''' SetMyData converts each to a zero-based row.
    ''' </summary>
    Friend Sub SetData()
        Dim i As Integer

        ' Uses the condition collection's channel count, so m_cTempChConds must hold at least that
        ' many items.
        For i = 1 To m_cDraConds.GetNumOfCh()
            SetMyData(i)
        Next

    End Sub
    '-----------------------------------------------------------------------
    '   ｸﾞﾘｯﾄﾞにﾃﾞｰﾀをｾｯﾄする
    '-----------------------------------------------------------------------
    ' 引数
    '   nStep           :(I/ ) ｾｯﾄするｸﾞﾘｯﾄﾞのｽﾃｯﾌﾟ
    ' 戻り値
    '   なし
    '-----------------------------------------------------------------------
    Private Sub SetMyData(ByVal nStep As Integer)
        ' nStep is one-based; the condition item and the grid row are both at nStep - 1.
        Dim c As MyDraLibrary.clsDraChCond
        c = m_cTempChConds.Item(nStep - 1)

        ' Header row: channel number as three digits (series 7 becomes "007") and the channel
        ' name.
        m_cHeaders.SetInit(nStep, True)
        m_cHeaders.SetValueByKey(eHeaderColIndex.nCh, nStep - 1, c.nChSeries.ToString("000"))
        m_cHeaders.SetValueByKey(eHeaderColIndex.nName, nStep - 1, c.sName)

        m_cDatas.SetInit(nStep, True)
        ' The On/Off cell shows the channel's nCheckOnOff as On/Off text, while all six result
        ' cells start at "----" until SetCheckData writes replies.
        m_cDatas.SetValueByKey(eDataColIndex.nOnOff, nStep - 1, m_cConst.GetOnOffString(c.nCheckOnOff))
        m_cDatas.SetValueByKey(eDataColIndex.nRom, nStep - 1, m_sFourHypen)
        m_cDatas.SetValueByKey(eDataColIndex.nRam, nStep - 1, m_sFourHypen)
        m_cDatas.SetValueByKey(eDataColIndex.nInsulate, nStep - 1, m_sFourHypen)
        m_cDatas.SetValueByKey(eDataColIndex.nDirect, nStep - 1, m_sFourHypen)
        m_cDatas.SetValueByKey(eDataColIndex.nInitial, nStep - 1, m_sFourHypen)
        m_cDatas.SetValueByKey(eDataColIndex.nSense, nStep - 1, m_sFourHypen)

        ' The five-argument overload greys the cell when the channel's nOnOff is not 1, and
        ' otherwise colours it by nCheckOnOff.
        SetGridForeColor_ByOnOff(uMyGrid, nStep - 1, _
                                 eDataColIndex.nOnOff, _
                                 c.nOnOff, c.nCheckOnOff)

    End Sub

    ''' <summary>
    ''' Blanks column nCheck across the selected row range, but only for rows whose channel has
    ''' nCheckOnOff = 1. nCheck is used directly as a column index here, not converted through
    ''' GetCol_FromCheckNumber.
    ''' </summary>
    Private Sub SetData(ByVal nCheck As Integer, ByRef sData() As String)
        Dim nDataCol As Integer

        nDataCol = nCheck
        With uMyGrid
            ' Walks from the anchor row to the selection end row; when nRowSel is below nRow, the
            ' For loop does not run.
            For i As Integer = .nRow To .nRowSel
                If m_cTempChConds.Item(i).nCheckOnOff = 1 Then
                    .SetText(i, nDataCol, "")
                End If
            Next
        End With

    End Sub
    '-----------------------------------------------------------------------
    '   On/Off文字色変更(nCheckOnOff考慮なし)
    '-----------------------------------------------------------------------
    ' 引数
    '   uMyGrid         :(I/ ) ｿｰｽｸﾞﾘｯﾄﾞ名 
    '   nRow            :(I/ ) 行 
    '   nCol            :(I/ ) 列 
    '   nOnOff          :(I/ ) On/Off
    ' 戻り値
    '   なし
    '-----------------------------------------------------------------------
    Private Sub SetGridForeColor_ByOnOff(ByRef uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal nOnOff As Integer)

        ' Colours only by nOnOff: 1 gives blue, and 0 or any other value gives the normal text
        ' colour. CondChange uses this overload with nCheckOnOff, since it has already confirmed
        ' that the channel's nOnOff is 1.
        Select Case nOnOff
            Case 0
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
            Case 1
                uMyGrid.SetDataForeColor(nRow, nCol, Color.Blue)
            Case Else
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
        End Select

    End Sub

    '-----------------------------------------------------------------------
    '   On/Off文字色変更(nCheckOnOff考慮あり)
    '-----------------------------------------------------------------------
    ' 引数
    '   uMyGrid         :(I/ ) ｿｰｽｸﾞﾘｯﾄﾞ名 
    '   nRow            :(I/ ) 行 
    '   nCol            :(I/ ) 列 
    '   nOnOff          :(I/ ) On/Off
    '   nCheckOnOff     :(I/ ) チェックOn/Off
    ' 戻り値
    '   なし
    '-----------------------------------------------------------------------
    Private Sub SetGridForeColor_ByOnOff(ByRef uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, _
                                         ByVal nOnOff As Integer, ByVal nCheckOnOff As Integer)

        ' nOnOff other than 1 marks the channel as not selectable, and the text is greyed
        ' (ControlDark). Only when nOnOff is 1 does nCheckOnOff choose between blue (1) and normal
        ' text.
        Select Case nOnOff
            Case 0
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.ControlDark)
            Case 1
                ' Example: nOnOff = 1 and nCheckOnOff = 1 give blue; nOnOff = 0 gives ControlDark
                ' whatever nCheckOnOff holds.
                Select Case nCheckOnOff
                    Case 0
                        uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
                    Case 1
                        uMyGrid.SetDataForeColor(nRow, nCol, Color.Blue)
                    Case Else
                        uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
                End Select
            Case Else
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.ControlDark)
        End Select

    End Sub

    '-----------------------------------------------------------------------
    '   コメント表示
    '-----------------------------------------------------------------------
    ' 引数
    '   uMyGrid         :(I/ ) ｿｰｽｸﾞﾘｯﾄﾞ名 
    '   nRow            :(I/ ) 行 
    '   nCol            :(I/ ) 列 
    ' 戻り値
    '   なし
    '-----------------------------------------------------------------------
    Private Sub SetComment(ByRef uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer)

        ' Shows a two-line localized explanation for the data column under the mouse; the resource
        ' keys are built from the column name.
        Select Case nCol
            Case eDataColIndex.nOnOff
                lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nOnOff", Global_CI)
                lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nOnOff", Global_CI)
            Case eDataColIndex.nRom
                lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nRom", Global_CI)
                lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nRom", Global_CI)
            Case eDataColIndex.nRam
                lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nRam", Global_CI)
                lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nRam", Global_CI)
            Case eDataColIndex.nInsulate
                lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nInsulate", Global_CI)
                lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nInsulate", Global_CI)
            Case eDataColIndex.nDirect
                lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nDirect", Global_CI)
                lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nDirect", Global_CI)
            Case eDataColIndex.nInitial
                lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nInitial", Global_CI)
                lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nInitial", Global_CI)
            Case eDataColIndex.nSense
                lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nSense", Global_CI)
                lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nSense", Global_CI)
            ' Covers negative columns (mouse outside cells) and any index outside the data
            ' columns.
            Case Else
                SetComment_Null()
        End Select

    End Sub

    '-----------------------------------------------------------------------
    '   コメント表示(消し)
    '-----------------------------------------------------------------------
    ' 引数
    '   なし
    ' 戻り値
    '   なし
    '-----------------------------------------------------------------------
    Private Sub SetComment_Null()

        ' Clears both comment lines; used at init, when the grid loses focus, and for columns
        ' without a comment.
        lblComment1.Text = String.Empty
        lblComment2.Text = String.Empty

    End Sub

    '-----------------------------------------------------------------------
    '   ToolTip設定
    '-----------------------------------------------------------------------
    ' 引数
    '   uMyGrid         :(I/ ) ｿｰｽｸﾞﾘｯﾄﾞ名 
    '   nRow            :(I/ ) 行 
    '   nCol            :(I/ ) 列 
    ' 戻り値
    '   なし
    '-----------------------------------------------------------------------
    Private Sub SetToolTipText(ByRef uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer)

        ' Every branch currently yields an empty string, so SetToolTip ends up clearing tooltips;
        ' a column-specific text would be set in its branch here.
        Select Case nCol
            Case eDataColIndex.nOnOff
                m_sToolTip = String.Empty
            Case eDataColIndex.nRom
                m_sToolTip = String.Empty
            Case eDataColIndex.nRam
                m_sToolTip = String.Empty
            Case eDataColIndex.nInsulate
                m_sToolTip = String.Empty
            Case eDataColIndex.nDirect
                m_sToolTip = String.Empty
            Case eDataColIndex.nInitial
                m_sToolTip = String.Empty
            Case eDataColIndex.nSense
                m_sToolTip = String.Empty
            Case Else
                m_sToolTip = String.Empty
        End Select

    End Sub

    '-----------------------------------------------------------------------
    '   ToolTip表示
    '-----------------------------------------------------------------------
    ' 引数
    '   uMyGrid         :(I/ ) ｿｰｽｸﾞﾘｯﾄﾞ名 
    ' 戻り値
    '   なし
    '-----------------------------------------------------------------------
    Private Sub SetToolTip(ByRef uMyGrid As MyGrid.uctlMyGrid)
        Dim c As Control

        ' Reads the current tooltip from the grid's first child control and rewrites all children
        ' only when the text differs, which avoids re-assigning on every mouse move. The grid must
        ' have at least one child control.
        If (ToolTip.GetToolTip(uMyGrid.Controls(0)) <> m_sToolTip) Then
            For Each c In uMyGrid.Controls
                ToolTip.SetToolTip(c, m_sToolTip)
            Next
        End If

    End Sub

    '-----------------------------------------------------------------------
    '   ToolTip非表示
    '-----------------------------------------------------------------------
    ' 引数
    ' 戻り値
    '   なし
    '-----------------------------------------------------------------------
    Private Sub RemoveToolTip()
        Dim c As Control

        ' RemoveAll clears every tooltip registered on the ToolTip component, not only the tooltip
        ' of control c.
        For Each c In Controls
            ToolTip.RemoveAll()
        Next

    End Sub

    '-----------------------------------------------------------------------
    ' ｲﾍﾞﾝﾄﾌﾟﾛｼｰｼﾞｬ
    '-----------------------------------------------------------------------
    '-----------------------------------------------------------------------
    ' ﾌｫｰﾑ関連
    '-----------------------------------------------------------------------
    '-----------------------------------------------------------------------
    '   ﾌｫｰﾑｸﾛｰｼﾞﾝｸﾞ
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   e               :(I/ ) ｲﾍﾞﾝﾄ情報
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub frmCheck_FormClosing(ByVal sender As Object, _
                                     ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        '--------------------------------------------------
        ' 本体ﾌｫｰﾑを閉じるのを止める
        '--------------------------------------------------
        Select Case e.CloseReason
            ' Only closes started by the user are intercepted; closes called from code (such as
            ' End_Moni_SetForm) pass through.
            Case CloseReason.UserClosing
                ' While a check is still awaiting worker replies, a user close (for example with
                ' Esc) is refused outright.
                If m_nProcessCount_Check <> 0 Then
                    '----------------------------------------------
                    ' [Esc]等でのﾕｰｻﾞによるｸﾛｰｽﾞを中止する
                    '----------------------------------------------
                    e.Cancel = True
                Else
                    ' In monitoring mode a user close does not close the form; it asks the workers
                    ' to stop. The form then closes itself from End_Moni_SetForm once the last
                    ' worker ends, by which time m_blnProcess_CheckAndMoni is False.
                    If m_blnProcess_CheckAndMoni = True Then
                        '-------------------------------------------------------
                        ' ﾓﾆﾀ中のｷｬﾝｾﾙは本体をｷｬﾝｾﾙしない(自動ｸﾛｰｽﾞ時の)
                        '-------------------------------------------------------
                        e.Cancel = True
                        ' With monitoring active, Moni() goes to Cancel_Moni.
                        Moni()
                    End If
                End If
        End Select

    End Sub

    '-----------------------------------------------------------------------
    '   ﾌｫｰﾑﾛｰﾄﾞ
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   e               :(I/ ) ｲﾍﾞﾝﾄ情報
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub frmCheck_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The form must be shown with an mdiMain owner; the owner is kept for passing monitor
        ' values and is also used to centre the form.
        m_fOwner = CType(Owner, mdiMain)
        ' Copies the channel conditions into m_cTempChConds; this must happen before
        ' InitSetControlinForm, because SetMyData reads that collection.
        m_cDraConds.GetDraChConds(m_cTempChConds)

        SetFormTitle()
        ' The grid must be laid out before InitSetControlinForm writes cell values into it.
        SetControlinForm()

        InitSetControlinForm()

        ' Centres the form over the owner. Example: owner Left 100 and Width 800 with a form Width
        ' of 400 gives X = 100 + (800 - 400) \ 2 = 300.
        Location = New Point(Owner.Left + (Owner.Width - Width) \ 2, Owner.Top + (Owner.Height - Height) \ 2)

        ' Starts monitoring at once in monitoring mode; in standalone mode Moni() does nothing.
        Moni()

    End Sub

    '-----------------------------------------------------------------------
    '   ﾌｫｰﾑｻｲｽﾞ変更
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   e               :(I/ ) ｲﾍﾞﾝﾄ情報
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub frmCheck_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        With btnClose
            ' Pins Close to the bottom-right corner, 8 px from the right edge and 4 px from the
            ' bottom. Example: client width 600 and button width 75 give X = 600 - 83 = 517.
            .Location = New Point(ClientRectangle.Width - (.Width + 8), ClientRectangle.Height - (.Height + 4))
        End With
        With btnCheck
            ' Check sits 4 px to the left of Close, on the same baseline.
            .Location = New Point(btnClose.Left - (.Width + 4), ClientRectangle.Height - (.Height + 4))
        End With
        ' The comment group runs from the left edge to 4 px short of the Check button, along the
        ' bottom.
        With grpComment
            .Location = New Point(4, ClientRectangle.Height - (.Height + 4))
            .Width = btnCheck.Left - (.Left + 4)
        End With

        ' The panel fills the rest of the form above the comment group, with 4 px margins; its
        ' Resize handler then stretches the grid.
        With pnlBase
            .Location = New Point(4, 4)
            .Size = New Size(ClientRectangle.Width - (.Left + 4), grpComment.Top - (.Top + 4))
        End With

    End Sub

    ''' <summary>
    ''' Keeps the grid filling the panel's whole client area.
    ''' </summary>
    Private Sub pnlBase_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlBase.Resize
        With uMyGrid
            .Location = New Point(0, 0)
            .Size = New Size(pnlBase.ClientRectangle.Width, pnlBase.ClientRectangle.Height)
        End With

    End Sub

    ''' <summary>
    ''' Stacks the two comment labels, 20 px high each, from y = 16, with a 4 px inset on both
    ''' sides.
    ''' </summary>
    Private Sub grpComment_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpComment.Resize

        With lblComment1
            .Location = New Point(4, 16)
            .Size = New Size(grpComment.ClientRectangle.Width - 8, 20)
        End With
        With lblComment2
            .Location = New Point(4, lblComment1.Top + lblComment1.Height)
            .Size = New Size(grpComment.ClientRectangle.Width - 8, 20)
        End With

    End Sub

    '-----------------------------------------------------------------------
    ' ｸﾞﾘｯﾄﾞ関連
    '-----------------------------------------------------------------------
    '-----------------------------------------------------------------------
    '   ｸﾞﾘｯﾄﾞ ﾀﾞﾌﾞﾙｸﾘｯｸ
    '-----------------------------------------------------------------------
    ' 引数
    '   Sender           :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   nRow            :(I/ ) ｸﾘｯｸした行
    '   nCol            :(I/ ) ｸﾘｯｸした列
    '   rectI           :(I/ ) ｲﾝﾊﾞｰﾄ表示矩形
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub uMyGrid_evtDoubleClick(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle) Handles uMyGrid.evtDoubleClick
        ' Double-click and Space share the same edit routine.
        uMyGrid_DoubleClick(nRow, nCol, rectI)
    End Sub

    '-----------------------------------------------------------------------
    '   ｸﾞﾘｯﾄﾞkey down
    '-----------------------------------------------------------------------
    ' 引数
    '   Sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   nRow            :(I/ ) ｸﾘｯｸした行
    '   nCol            :(I/ ) ｸﾘｯｸした列
    '   rectI           :(I/ ) ｲﾝﾊﾞｰﾄ表示矩形
    '   e               :(I/ ) ｷｰﾀﾞｳﾝ情報
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub uMyGrid_evtKeyDown(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, _
                                   ByVal rectI As System.Drawing.Rectangle, _
                                   ByVal e As KeyEventArgs) Handles uMyGrid.evtKeyDown
        ' Space on a cell behaves like a double-click, so the On/Off switch can be toggled from
        ' the keyboard.
        If e.KeyCode = Keys.Space Then
            uMyGrid_DoubleClick(nRow, nCol, rectI)
        ElseIf e.KeyCode = Keys.Tab Then
            If e.Shift = True Then
            Else
            End If
        End If

    End Sub

    '-----------------------------------------------------------------------
    '   ｸﾞﾘｯﾄﾞ ﾀﾞﾌﾞﾙｸﾘｯｸ/ｽﾍﾟｰｽkey down処理
    '-----------------------------------------------------------------------
    ' 引数
    '   nRow            :(I/ ) ｸﾘｯｸした行
    '   nCol            :(I/ ) ｸﾘｯｸした列
    '   rectI           :(I/ ) ｲﾝﾊﾞｰﾄ表示矩形
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub uMyGrid_DoubleClick(ByVal nRow As Integer, ByVal nCol As Integer, _
                                    ByVal rectI As System.Drawing.Rectangle)
        Dim c As MyDraLibrary.clsDraChCond
        Dim nCheckOnOff As Integer
        ' The clicked row indexes m_cTempChConds directly, because grid rows and condition items
        ' share the same order.
        c = m_cTempChConds.Item(nRow)

        Select Case nCol
            Case eDataColIndex.nOnOff  'On/Off
                ' Channels whose nOnOff is not 1 cannot be toggled. The new value is (old + 1) Mod
                ' 2, so 0 becomes 1 and 1 becomes 0.
                If c.nOnOff = 1 Then
                    'On/Off切り替え
                    nCheckOnOff = (c.nCheckOnOff + 1) Mod 2
                    '変更を反映
                    c.nCheckOnOff = nCheckOnOff
                    '画面に反映
                    CondChange(nRow, nCol, c)
                    ' The grid is refreshed after CondChange so the new text and colour are drawn.
                    uMyGrid.Refresh()
                End If
            ' The result columns have no double-click action; their text is written only by
            ' SetCheckData.
            Case eDataColIndex.nRom     ' ROMﾁｪｯｸ列
            Case eDataColIndex.nRam     ' RAMﾁｪｯｸ列
            Case eDataColIndex.nInsulate 'ｾｯﾄﾁｪｯｸ列　制御電圧
            Case eDataColIndex.nDirect  'ｾｯﾄﾁｪｯｸ列　制御状態
            Case eDataColIndex.nInitial 'ｾｯﾄﾁｪｯｸ列　初期状態
            Case eDataColIndex.nSense 'ｾｯﾄﾁｪｯｸ列　切欠き有
        End Select

    End Sub

    '-----------------------------------------------------------------------
    '   ｸﾞﾘｯﾄﾞのﾁｪｯｸボックスがcheckedﾌﾟﾛﾊﾟﾃｨが変更されたときの処理
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   e               :(I/ ) ｲﾍﾞﾝﾄ情報
    '   nCol            :(I/ ) ﾁｪｯｸした列
    ' 戻り値
    '   なし
    '-----------------------------------------------------------------------
    Private Sub uMyGrid_evtCheckBoxCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs, ByVal nCol As Integer) Handles uMyGrid.evtCheckBoxCheckedChanged
        ' Ignores the events raised while InitSetControlinForm fills the grid.
        If Not m_blnInitSetControlinForm Then Exit Sub
        ' Stores the tick under the column's check number; for example, ticking the nInsulate
        ' header (column 3) sets m_nCheckArray(2) = 1. The On/Off column's checkbox is configured
        ' with False, which keeps column 0, whose index -1 is outside the array, out of this path.
        Select Case DirectCast(sender, CheckBox).Checked
            Case True : m_nCheckArray(GetCheckNumber_FromCol(nCol)) = 1
            Case False : m_nCheckArray(GetCheckNumber_FromCol(nCol)) = 0
        End Select

    End Sub

    '-----------------------------------------------------------------------
    '   ｸﾞﾘｯﾄﾞ ﾏｳｽﾑｰﾌﾞ
    '-----------------------------------------------------------------------
    ' 引数
    '   Sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   nRow            :(I/ ) 行
    '   nCol            :(I/ ) 列
    '   e               :(I/ ) ﾏｳｽｲﾍﾞﾝﾄ情報
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub uMyGrid_evtMouseMove(ByVal Sender As System.Object, _
                                     ByVal nRow As System.Int32, _
                                     ByVal nCol As System.Int32, _
                                     ByVal e As System.Windows.Forms.MouseEventArgs) Handles uMyGrid.evtMouseMove
        ' Negative indices mean the pointer is outside the cells, so tooltips are removed; the
        ' comment is still updated below, and SetComment clears it for such columns.
        If (nRow < 0) OrElse (nCol < 0) Then
            'ToolTip非表示
            RemoveToolTip()
        Else
            'ToolTip
            SetToolTipText(uMyGrid, nRow, nCol)
            ' SetToolTipText must run first, since SetToolTip applies the m_sToolTip text that it
            ' sets.
            SetToolTip(uMyGrid)
        End If
        'comment
        SetComment(uMyGrid, nRow, nCol)

    End Sub

    '-----------------------------------------------------------------------
    '   ｸﾞﾘｯﾄﾞ leave
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   e               :(I/ ) ｲﾍﾞﾝﾄ情報
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub uMyGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles uMyGrid.Leave
        ' Clears the column explanation when focus leaves the grid.
        SetComment_Null()

    End Sub

    '-----------------------------------------------------------------------
    '   条件編集時の画面反映処理
    '-----------------------------------------------------------------------
    ' 引数
    '   nRow            :(I/ ) 行 
    '   nCol            :(I/ ) 列 
    '   c               :(I/ ) ﾁｬﾝﾈﾙ条件 
    ' 戻り値
    Private Sub CondChange(ByVal nRow As Integer, ByVal nCol As Integer, ByVal c As MyDraLibrary.clsDraChCond)
        ' 列に応じた処理
        Select Case nCol
            ' Only the On/Off column has a display update; it writes the text for nCheckOnOff and
            ' recolours through the four-argument overload.
            Case eDataColIndex.nOnOff
                ' The same nOnOff = 1 guard as the callers, so a channel that cannot be selected
                ' is never rewritten here.
                If c.nOnOff = 1 Then
                    ' 画面に反映
                    uMyGrid.SetText(nRow, nCol, m_cConst.GetOnOffString(c.nCheckOnOff))
                    SetGridForeColor_ByOnOff(uMyGrid, nRow, nCol, c.nCheckOnOff)
                End If
            Case eDataColIndex.nRom     ' ROMﾁｪｯｸ列
            Case eDataColIndex.nRam     ' RAMﾁｪｯｸ列
            Case eDataColIndex.nInsulate 'ｾｯﾄﾁｪｯｸ列　制御電圧
            Case eDataColIndex.nDirect  'ｾｯﾄﾁｪｯｸ列　制御状態
            Case eDataColIndex.nInitial 'ｾｯﾄﾁｪｯｸ列　初期状態
            Case eDataColIndex.nSense 'ｾｯﾄﾁｪｯｸ列　切欠き有
        End Select

    End Sub

    '-----------------------------------------------------------------------
    ' ﾎﾞﾀﾝ関連
    '-----------------------------------------------------------------------
    '-----------------------------------------------------------------------
    '   閉じる
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   e               :(I/ ) ｲﾍﾞﾝﾄ情報
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        ' Standalone: Close closes at once. Monitoring: Close goes through Moni(), which cancels
        ' the running workers, and the form then closes when the last one ends.
        If Not m_blnMoni_MainDlg Then
            '-----------------------------------
            '   自身単独で開いた場合
            '-----------------------------------
            Close()
        Else
            '-----------------------------------
            '   発生関数で開いた場合
            '-----------------------------------
            Moni()
        End If

    End Sub

    '-----------------------------------------------------------------------
    '   OK
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   e               :(I/ ) ｲﾍﾞﾝﾄ情報
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub btnCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCheck.Click
        '-----------------------------
        ' 有効ﾁｪｯｸ
        '-----------------------------
        '----------------------
        ' ﾁｪｯｸ項目ﾁｪｯｸ
        '----------------------
        Dim nCheckSum As Integer = 0
        ' First check: at least one check column must be ticked; the six 0/1 flags are summed, and
        ' a sum of 0 shows message S012.
        Dim i As Integer
        For i = 0 To m_nCheckArray.Length - 1
            nCheckSum += m_nCheckArray(i)
        Next
        ' Stops before any worker is started when no check item is selected.
        If nCheckSum = 0 Then
            MessageBox.Show(m_cLocRM.GetString("S012", Global_CI), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        '----------------------
        ' 対象ﾁｪｯｸ
        '----------------------
        nCheckSum = 0
        ' Second check: across every condition set, the channels marked for checking are counted;
        ' none at all shows message S013.
        For Each t As MyDraLibrary.clsDraCond In m_cDraConds.GetValueList()
            ' SetCheckOnOffArray is called before GetCount_CheckOnOff so that the count reflects
            ' the current On/Off state.
            t.cDraChConds.SetCheckOnOffArray()
            nCheckSum += t.cDraChConds.GetCount_CheckOnOff()
        Next
        If nCheckSum = 0 Then
            MessageBox.Show(m_cLocRM.GetString("S013", Global_CI), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Standalone mode starts fresh workers; monitoring mode reuses the running ones and only
        ' signals them to run the checks.
        If Not m_blnMoni_MainDlg Then
            '-------------------------------
            ' 単独表示の場合
            '-------------------------------
            Check()
        Else
            '-------------------------------
            ' ﾓﾆﾀﾘﾝｸﾞ表示の場合
            '-------------------------------
            m_nProcessCount_Check = m_cDraCtrls.Count()
            ' Disables Check, Close and the grid and shows the wait cursor; End_Check_SetForm
            ' re-enables them when CheckEnd has counted every worker down.
            Start_Process_SetForm()
            SetCursor(Cursors.WaitCursor)
            ' Each monitoring worker gets blnCheck = True, the signal that starts the checks on
            ' workers that are already running.
            For i = 0 To m_cProcess_CheckAndMoni.Length - 1
                m_cProcess_CheckAndMoni(i).blnCheck = True
            Next

        End If

    End Sub

    '-----------------------------------------------------------------------
    ' ContextMenu関連
    '-----------------------------------------------------------------------
    '-----------------------------------------------------------------------
    '   ContextMenu Popup
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   e               :(I/ ) ｲﾍﾞﾝﾄ情報
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub PopupEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ' Rebuilds the context menu each time it opens, for the cell currently selected in the
        ' grid.
        With m_cCMenu
            ' nRow = -1 means no cell is selected; the old items then stay as they are.
            If CType(.SourceControl, MyGrid.uctlMyGrid).nRow <> -1 Then
                If .SourceControl Is uMyGrid Then
                    'Contextmenu update
                    .MenuItems.Clear()
                    ' Only the On/Off column gets items; for other columns the menu was just
                    ' cleared, so it opens empty.
                    Select Case uMyGrid.nCol
                        Case eDataColIndex.nOnOff
                            'On/Off
                            cMenuAddItem_OnOff(.MenuItems)
                    End Select
                End If
            End If
        End With

    End Sub

    '-----------------------------------------------------------------------
    '   ContextMenu Item生成(On/Off表示)
    '-----------------------------------------------------------------------
    ' 引数
    '   MenuItems       :(I/ ) ｱｲﾃﾑｺﾚｸｼｮﾝ
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub cMenuAddItem_OnOff(ByVal MenuItems As Menu.MenuItemCollection)
        ' Counts down so that the text for 1 is added first and the text for 0 second; both items
        ' share the CMenuSelectOnOff handler.
        For i As Integer = 1 To 0 Step -1
            MenuItems.Add(New MenuItem(m_cConst.GetOnOffString(i), _
                          New EventHandler(AddressOf CMenuSelectOnOff)))
        Next

    End Sub

    '-----------------------------------------------------------------------
    '   ContextMenu on off 選択
    '-----------------------------------------------------------------------
    ' 引数
    '   Sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   e               :(I/ ) ｲﾍﾞﾝﾄ情報
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub CMenuSelectOnOff(ByVal Sender As Object, ByVal e As EventArgs)
        ' The grid that opened the menu supplies the column and the selected row range to change.
        Dim r As System.Object = m_cCMenu.SourceControl()
        Dim s As MyGrid.uctlMyGrid = DirectCast(r, MyGrid.uctlMyGrid)
        Dim nCol As Integer = s.nCol
        Dim nRow As Integer
        Dim nChanged As Integer
        Dim c As MyDraLibrary.clsDraChCond
        Dim f As CondChangeDelegate
        ' The update is made through a CondChangeDelegate that points to CondChange.
        f = AddressOf CondChange

        ' Converts the clicked item's text back to a number; this relies on GetOnOffNumber
        ' reversing GetOnOffString for the texts added in cMenuAddItem_OnOff.
        nChanged = m_cConst.GetOnOffNumber(DirectCast(Sender, MenuItem).Text)
        ' Applies the choice to every row from the anchor row to the selection end row; when
        ' nRowSel is below nRow the loop does not run.
        For nRow = s.nRow To s.nRowSel
            c = m_cTempChConds.Item(nRow)
            ' Rows whose channel has nOnOff other than 1 are skipped, the same rule that
            ' double-click editing follows.
            If c.nOnOff = 1 Then
                Select Case s.nCol
                    Case eDataColIndex.nOnOff           ' 使用する(On/Off)列
                        c.nCheckOnOff = nChanged

                End Select
                ' ﾃﾞｰﾀの設定
                f(nRow, nCol, c)

            End If
        Next

        ' One refresh after the whole range has been updated.
        s.Refresh()

    End Sub

    '-----------------------------------------------------------------------
    ' 処理中のﾌｫｰﾑ設定
    '-----------------------------------------------------------------------
    '-----------------------------------------------------------------------
    '   処理開始時のｺﾝﾄﾛｰﾙ無効化
    '-----------------------------------------------------------------------
    Private Sub Start_Process_SetForm()
        ' Disables the controls that could start another run, close the form or edit conditions
        ' while workers are active.
        Dim ctrlArray() As Control = {btnCheck, btnClose, uMyGrid}
        SetEnabled(ctrlArray, False)

    End Sub

    '-----------------------------------------------------------------------
    '   処理終了時のｺﾝﾄﾛｰﾙ有効化
    '-----------------------------------------------------------------------
    Private Sub End_Process_SetForm()
        Dim ctrlArray() As Control

        ' Check is re-enabled only when controller key 1 reports a connection; otherwise only
        ' Close and the grid come back.
        If m_cDraCtrls.ItemByKey(1).blnConnect Then
            ctrlArray = New Control() {btnCheck, btnClose, uMyGrid}
            SetEnabled(ctrlArray, True)
        Else
            ctrlArray = New Control() {btnClose, uMyGrid}
            SetEnabled(ctrlArray, True)
        End If

    End Sub

    '-----------------------------------------------------------------------
    '   ｶｰｿﾙ設定(ﾌｫｰﾑ全体)
    '-----------------------------------------------------------------------
    ' 引数
    '   tCursor         :(I/ ) ｶｰｿﾙ
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub SetCursor(ByVal tCursor As Cursor)
        ' Sets the cursor on the form and on its top-level child controls.
        Me.Cursor = tCursor
        For Each c As Control In Me.Controls
            c.Cursor = tCursor
        Next

    End Sub

    '-----------------------------------------------------------------------
    '   ｶｰｿﾙ設定(指定ｺﾝﾄﾛｰﾙ)
    '-----------------------------------------------------------------------
    ' 引数
    '   ctrlArray       :(I/ ) ｺﾝﾄﾛｰﾙ配列
    '   tCursor         :(I/ ) ｶｰｿﾙ
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub SetCursor(ByVal ctrlArray() As Control, ByVal tCursor As Cursor)
        ' Sets the cursor only on the given controls.
        For Each c As Control In ctrlArray
            c.Cursor = tCursor
        Next

    End Sub

    '-----------------------------------------------------------------------
    '   有効/無効設定(指定ｺﾝﾄﾛｰﾙ)
    '-----------------------------------------------------------------------
    ' 引数
    '   ctrlArray       :(I/ ) ｺﾝﾄﾛｰﾙ配列
    '   blnEnabled      :(I/ ) 有効ﾌﾗｸﾞ
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub SetEnabled(ByVal ctrlArray() As Control, ByVal blnEnabled As Boolean)
        ' Shared by Start_Process_SetForm and End_Process_SetForm to switch groups of controls on
        ' and off.
        For Each c As Control In ctrlArray
            c.Enabled = blnEnabled
        Next

    End Sub

    '-----------------------------------------------------------------------
    '   処理結果ﾒｯｾｰｼﾞ表示
    '-----------------------------------------------------------------------
    ' 引数
    '   sProcessName    :(I/ ) 処理名
    ' 戻り値
    '   ｴﾗｰ数
    '-----------------------------------------------------------------------
    Private Function DispMessageBox(ByVal sProcessName As String) As Integer
        ' Returns the number of workers that left a non-empty message and shows them in a single
        ' box; a return of 0 means no box was shown.
        Dim nErrCount As Integer = 0
        Dim sMsg As String
        Dim i As Integer

        ' m_sProcessMsg must hold at least m_cDraCtrls.Count entries, which Start_Moni and
        ' Start_Check ensure with ReDim.
        For i = 0 To m_cDraCtrls.Count() - 1
            If Not String.IsNullOrEmpty(m_sProcessMsg(i)) Then
                nErrCount += 1
            End If
        Next
        ' No errors means no message box and a return of 0, so the callers skip CloseIf.
        If nErrCount = 0 Then
            Return 0
        End If

        sMsg = String.Empty
        ' With a single controller its message is shown as is; with several, each error line is
        ' prefixed with its condition set's name.
        Select Case m_cDraCtrls.Count()
            Case 1
                sMsg &= m_sProcessMsg(0)
            Case Else
                ' Keys run from 1 to Count while messages are zero-based. Example: an error from
                ' the second worker becomes the name of condition key 2, then ":", then the
                ' message, then CR LF.
                For i = 1 To m_cDraCtrls.Count()
                    If Not String.IsNullOrEmpty(m_sProcessMsg(i - 1)) Then
                        sMsg = sMsg & m_cDraConds.ItemByKey(i).cCommonCond.sName & ":" & m_sProcessMsg(i - 1) & Convert.ToChar(13).ToString() & Convert.ToChar(10).ToString()
                    End If
                Next
        End Select
        ' Shown with the Hand icon and the worker's process name as caption; the caller decides
        ' what to do with the count.
        MessageBox.Show(sMsg, sProcessName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Return nErrCount

    End Function

    '-----------------------------------------------------------------------
    ' ﾓﾆﾀ関連
    '-----------------------------------------------------------------------
    '-----------------------------------------------------------------------
    '   ﾓﾆﾀ開始/ｷｬﾝｾﾙ
    '-----------------------------------------------------------------------
    Private Sub Moni()
        ' Does nothing in standalone mode. In monitoring mode it starts the workers, or cancels
        ' them if they are already running.
        If m_blnMoni_MainDlg Then
            If Not m_blnProcess_CheckAndMoni Then
                Start_Moni()
            Else
                Cancel_Moni()
            End If
        End If

    End Sub

    '-----------------------------------------------------------------------
    '   ﾓﾆﾀ開始
    '-----------------------------------------------------------------------
    Private Sub Start_Moni()
        ' All three counters start at the controller count. Each worker must later report, or end,
        ' once to bring the matching counter back to zero.
        m_nProcessCount_MoniValue = m_cDraCtrls.Count()
        m_blnProcess_CheckAndMoni = True
        m_nProcessCount = m_cDraCtrls.Count()
        ' One message slot and one worker per controller; the arrays are re-created for every run.
        ReDim m_sProcessMsg(m_nProcessCount - 1)
        ReDim m_cProcess_CheckAndMoni(m_nProcessCount - 1)
        ' Lets the owner prepare storage for one set of monitor values per worker before any
        ' worker can report.
        CType(Owner, mdiMain).Process_Moni_Data_Setting(m_nProcessCount)

        For i As Integer = 0 To m_cProcess_CheckAndMoni.Length - 1
            m_cProcess_CheckAndMoni(i) = New clsProcessM_SetCheckAndMoni()
            With m_cProcess_CheckAndMoni(i)
                .nProcessIndex = i + 1
                ' Every worker gets the same m_nCheckArray object, paired with the controller and
                ' condition set that share key i + 1.
                .nCheckArray = m_nCheckArray
                .cDraCtrl = m_cDraCtrls.ItemByKey(i + 1)
                .cDraCond = m_cDraConds.ItemByKey(i + 1)
                ' Handlers are attached before Start so that no event raised by a worker can be
                ' missed.
                AddHandler .evtEnd, AddressOf End_Moni
                AddHandler .evtSetCheckData, AddressOf SetCheckData
                AddHandler .evtCheckEnd, AddressOf CheckEnd
                AddHandler .evtSetMoniValue, AddressOf SetMoniValue
                ' Workers start one after another inside the loop, so earlier ones may already be
                ' running while later ones are still being set up.
                .Start()
            End With
        Next

    End Sub

    '-----------------------------------------------------------------------
    '   ﾓﾆﾀ終了
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub End_Moni(ByVal sender As Object)
        ' Runs once per worker when it ends. It detaches all four handlers and keeps the worker's
        ' message in its own slot.
        With CType(sender, clsProcessM_SetCheckAndMoni)
            RemoveHandler .evtEnd, AddressOf End_Moni
            RemoveHandler .evtSetCheckData, AddressOf SetCheckData
            RemoveHandler .evtSetMoniValue, AddressOf SetMoniValue
            RemoveHandler .evtCheckEnd, AddressOf CheckEnd
            ' nProcessIndex is one-based, so worker 1 writes slot 0.
            m_sProcessMsg(.nProcessIndex - 1) = .sProcessMsg
            m_sProcessName = .sProcessName
        End With

        ' When the last worker has ended, the running flag is cleared before the form is
        ' finalised, so the Close in End_Moni_SetForm is not cancelled by FormClosing.
        m_nProcessCount -= 1
        If m_nProcessCount = 0 Then
            m_blnProcess_CheckAndMoni = False
            ' The form update is marshalled to the form's thread when this event arrives on
            ' another thread.
            If Me.InvokeRequired Then
                Me.Invoke(New m_SetForm_Delegate(AddressOf End_Moni_SetForm))
            Else
                End_Moni_SetForm()
            End If
        End If

    End Sub

    '-----------------------------------------------------------------------
    '   ﾓﾆﾀ終了時のﾌｫｰﾑ処理
    '-----------------------------------------------------------------------
    Private Sub End_Moni_SetForm()
        ' After reporting errors, CloseIf is called on the controllers only when at least one
        ' worker left a message.
        If DispMessageBox(m_sProcessName) <> 0 Then
            m_cDraCtrls.CloseIf()
        End If
        ' The monitoring form always closes once all workers have ended, whether they were
        ' cancelled or not.
        Close()

    End Sub

    '-----------------------------------------------------------------------
    '   ﾓﾆﾀｷｬﾝｾﾙ
    '-----------------------------------------------------------------------
    Private Sub Cancel_Moni()
        ' Only sets the cancel flag on each worker; the form closes later, when the workers report
        ' evtEnd.
        For i As Integer = 0 To m_cProcess_CheckAndMoni.Length - 1
            m_cProcess_CheckAndMoni(i).blnCanceled = True
        Next

    End Sub

    '-----------------------------------------------------------------------
    '   ﾓﾆﾀ中のﾁｪｯｸ終了
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub CheckEnd(ByVal sender As Object)
        ' In monitoring mode each worker signals evtCheckEnd when it has finished its checks; the
        ' last one to decrement the counter restores the controls.
        If System.Threading.Interlocked.Decrement(m_nProcessCount_Check) = 0 Then
            If Me.InvokeRequired Then
                Me.Invoke(New m_SetForm_Delegate(AddressOf End_Check_SetForm))
            Else
                End_Check_SetForm()
            End If
        End If

    End Sub

    '-----------------------------------------------------------------------
    ' ﾁｪｯｸ関連(単独表示)
    '-----------------------------------------------------------------------
    '-----------------------------------------------------------------------
    '   ﾁｪｯｸ
    '-----------------------------------------------------------------------
    Private Sub Check()
        ' Refuses a second start while a standalone batch is running; the wait cursor is set only
        ' if Start_Check actually marked the batch as running.
        If Not m_blnProcess_Check Then
            Start_Check()
            ' Start_Check has just set m_blnProcess_Check, so this test holds after a normal
            ' start.
            If m_blnProcess_Check Then
                Start_Check_SetForm()
            End If
        End If

    End Sub

    '-----------------------------------------------------------------------
    '   ﾁｪｯｸ開始
    '-----------------------------------------------------------------------
    Private Sub Start_Check()
        ' Controls are disabled and the running flag is set before the workers start, so their end
        ' events see a consistent state.
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Start_Process_SetForm()
        m_blnProcess_Check = True
        m_nProcessCount = m_cDraCtrls.Count()
        ' Both counters start at the controller count: m_nProcessCount counts workers still
        ' running, and m_nProcessCount_Check counts replies still due for the current check.
        m_nProcessCount_Check = m_cDraCtrls.Count()
        ReDim m_sProcessMsg(m_nProcessCount - 1)
        ReDim m_cProcess_Check(m_nProcessCount - 1)

        For i As Integer = 0 To m_cProcess_Check.Length - 1
            m_cProcess_Check(i) = New clsProcessM_SetCheck()
            With m_cProcess_Check(i)
                .nProcessIndex = i + 1
                ' All workers share m_nCheckArray, so they read the same selection of checks.
                .nCheckArray = m_nCheckArray
                .cDraCtrl = m_cDraCtrls.ItemByKey(i + 1)
                .cDraCond = m_cDraConds.ItemByKey(i + 1)
                AddHandler .evtEnd, AddressOf End_Check
                AddHandler .evtSetCheckData, AddressOf SetCheckData
                ' Standalone workers report only check data and their end; monitor values are not
                ' hooked up in this mode.
                .Start()
            End With
        Next

    End Sub

    '-----------------------------------------------------------------------
    '   ﾁｪｯｸ開始時のﾌｫｰﾑ処理
    '-----------------------------------------------------------------------
    Private Sub Start_Check_SetForm()
        ' Applies the wait cursor to the form and its top-level controls while the checks run.
        SetCursor(Cursors.WaitCursor)

    End Sub

    '-----------------------------------------------------------------------
    '   ﾁｪｯｸ終了
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub End_Check(ByVal sender As Object)
        ' Runs once per standalone worker at its end: it detaches the handlers and keeps the
        ' worker's message.
        With CType(sender, clsProcessM_SetCheck)
            RemoveHandler .evtEnd, AddressOf End_Check
            RemoveHandler .evtSetCheckData, AddressOf SetCheckData
            m_sProcessMsg(.nProcessIndex - 1) = .sProcessMsg
            m_sProcessName = .sProcessName
        End With

        m_nProcessCount -= 1
        If m_nProcessCount = 0 Then
            m_blnProcess_Check = False
            ' Resetting the check counter to 0 lets FormClosing accept a user close again.
            m_nProcessCount_Check = 0
            ' Marshals the finishing form work to the form's thread when needed.
            If Me.InvokeRequired Then
                Me.Invoke(New m_SetForm_Delegate(AddressOf End_Check_SetForm))
            Else
                End_Check_SetForm()
            End If
        End If

    End Sub

    '-----------------------------------------------------------------------
    '   ﾁｪｯｸ終了時のﾌｫｰﾑ処理
    '-----------------------------------------------------------------------
    Private Sub End_Check_SetForm()
        ' Controls are re-enabled first, so the form is usable again once the error box is
        ' dismissed.
        End_Process_SetForm()
        ' CloseIf is called on the controllers only if some worker reported an error.
        If DispMessageBox(m_sProcessName) <> 0 Then
            m_cDraCtrls.CloseIf()
        End If
        ' Restores the default cursor that Start_Check_SetForm or the monitoring Check button
        ' replaced.
        SetCursor(Cursors.Default)

    End Sub

    '-----------------------------------------------------------------------
    '   ﾁｪｯｸﾃﾞｰﾀ受信
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   nCheck          :(I/ ) ﾁｪｯｸ番号
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub SetCheckData(ByVal sender As Object, ByVal nCheck As Integer)
        ' Marks this worker as having delivered the current check; the flags are cleared again
        ' below once every worker has reported.
        CType(sender, clsProcessM).nFlagCheck = 1

        ' The results are drawn only when the last worker reports check nCheck. Interlocked keeps
        ' the count correct when workers report from different threads.
        If System.Threading.Interlocked.Decrement(m_nProcessCount_Check) = 0 Then
            If Me.InvokeRequired Then
                ' Invoke runs the display overload on the form's thread and waits for it to
                ' finish, so the grid is written before the counter is reset below.
                Me.Invoke(New m_SetCheckDataDelegate(AddressOf SetCheckData), New Object() {nCheck})
            Else
                SetCheckData(nCheck)
            End If
            ' Re-arms the counter for the next check number, with one reply expected from each
            ' controller.
            m_nProcessCount_Check = m_cDraCtrls.Count()
            ' The nFlagCheck flags are cleared on whichever worker array the current mode uses.
            If m_blnMoni_MainDlg Then
                For i As Integer = 0 To m_cProcess_CheckAndMoni.Length - 1
                    m_cProcess_CheckAndMoni(i).nFlagCheck = 0
                Next
            Else
                For i As Integer = 0 To m_cProcess_Check.Length - 1
                    m_cProcess_Check(i).nFlagCheck = 0
                Next
            End If
        End If

    End Sub

    '-----------------------------------------------------------------------
    '   ﾁｪｯｸ結果をｸﾞﾘｯﾄﾞに表示する
    '-----------------------------------------------------------------------
    ' 引数
    '   nCheck          :(I/ ) ﾁｪｯｸ番号
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub SetCheckData(ByVal nCheck As Integer)
        ' Converts the check number to its grid column; for example, check 0 goes to nRom (1) and
        ' check 3 goes to nInitial (4).
        Dim nCol As Integer = GetCol_FromCheckNumber(nCheck)
        Dim c As MyDraLibrary.clsDraChCond
        Dim sText As String

        ' Walks every channel row, writing only those whose channel is selected for checking
        ' (nCheckOnOff = 1); other rows keep their text.
        For i As Integer = 0 To m_cTempChConds.Count() - 1
            c = m_cTempChConds.Item(i)
            ' The raw reply for each channel is read from the sData field of its condition item.
            If c.nCheckOnOff = 1 Then
                Select Case nCol
                    Case eDataColIndex.nRom     ' ROMﾁｪｯｸ列
                        ' For the ROM and RAM checks the reply strings are mapped to OK or NG; any
                        ' other reply shows "----".
                        Select Case c.sData
                            Case "ROM-OK", "ROM--OK"
                                sText = "OK"
                            Case "ROM-ERR", "ROM--ERR"
                                sText = "NG"
                            Case Else
                                sText = m_sFourHypen
                        End Select
                    Case eDataColIndex.nRam     ' RAMﾁｪｯｸ列
                        Select Case c.sData
                            Case "RAM-OK", "RAM--OK"
                                sText = "OK"
                            Case "RAM-ERR", "RAM--ERR"
                                sText = "NG"
                            Case Else
                                sText = m_sFourHypen
                        End Select
                    ' The other four checks show a number. "ERR-011" is shown as VOLT, and other
                    ' replies are parsed as an integer and written back in plain form (for
                    ' example, "007" becomes "7").
                    Case eDataColIndex.nInsulate, eDataColIndex.nDirect, eDataColIndex.nInitial, eDataColIndex.nSense
                        Try
                            If c.sData = "ERR-011" Then
                                sText = "VOLT"
                            Else
                                sText = Integer.Parse(c.sData).ToString()
                            End If
                        Catch ex As Exception
                            ' A reply that is not an integer, or is Nothing, makes Integer.Parse
                            ' throw, and the cell then shows "----".
                            sText = m_sFourHypen
                        End Try
                    Case Else
                        sText = m_sFourHypen
                End Select
                ' Row i of the grid is m_cTempChConds item i, so the result lands on that
                ' channel's row.
                uMyGrid.SetText(i, nCol, sText)
            End If
        Next

        ' One refresh after every row has been written.
        uMyGrid.Refresh()

    End Sub

    '-----------------------------------------------------------------------
    '   ﾓﾆﾀ値受信
    '-----------------------------------------------------------------------
    ' 引数
    '   sender          :(I/ ) ｲﾍﾞﾝﾄに発生するｵﾌﾞｼﾞｪｸﾄ
    '   shortMDT        :(I/ ) ﾓﾆﾀ値(MDT)
    '   shortARM        :(I/ ) ﾓﾆﾀ値(ARM)
    ' 戻り値
    '-----------------------------------------------------------------------
    Private Sub SetMoniValue(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short)
        ' The worker's one-based index selects its slot in the owner's MDT and ARM arrays.
        Dim p As clsProcessM = CType(sender, clsProcessM)
        p.nFlagMoni = 1
        ' The arrays are stored in the owner's slots sized earlier by Process_Moni_Data_Setting.
        m_fOwner.shortProcess_Moni_MDT(p.nProcessIndex - 1) = shortMDT
        m_fOwner.shortProcess_Moni_ARM(p.nProcessIndex - 1) = shortARM

        ' Once every worker has delivered this round, the counter is re-armed before the owner's
        ' scroll update is started.
        If System.Threading.Interlocked.Decrement(m_nProcessCount_MoniValue) = 0 Then
            m_nProcessCount_MoniValue = m_cDraCtrls.Count()
            ' The owner's scroll update runs on a new thread rather than on the thread of the
            ' reporting worker, and receives the whole monitoring worker array as its argument.
            Dim t As New System.Threading.Thread(New System.Threading.ParameterizedThreadStart(AddressOf m_fOwner.SetMoniValue_ScrollMoni))
            t.Start(m_cProcess_CheckAndMoni)
        End If

    End Sub

    ''' <summary>
    ''' Matches CondChange's signature; CMenuSelectOnOff calls CondChange through it.
    ''' </summary>
    Private Delegate Sub CondChangeDelegate(ByVal nRow As Integer, ByVal nCol As Integer, _
                                            ByVal c As MyDraLibrary.clsDraChCond)
    ''' <summary>
    ''' Used with Invoke to run the one-argument SetCheckData overload on the form's thread;
    ''' AddressOf picks that overload because its signature matches this delegate.
    ''' </summary>
    Private Delegate Sub m_SetCheckDataDelegate(ByVal nCheck As Integer)
    ''' <summary>
    ''' Used with Invoke for the parameterless finishing routines End_Moni_SetForm and
    ''' End_Check_SetForm.
    ''' </summary>
    Private Delegate Sub m_SetForm_Delegate()

End Class
