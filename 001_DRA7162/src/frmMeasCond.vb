Option Strict On
Option Explicit On 
Imports MyDraLibrary
Imports MyGrid

''' <summary>
''' Edits measurement conditions on working copies, m_cTempDraConds and m_cTempChConds, which Load
''' fills from m_cDraConds. Two grids show one row per channel across all units: the channel grid
''' and the output grid. Typing, double clicks, menus and pastes all change the copies, and derived
''' integer values are recomputed as they go. Ok commits the copies to m_cDraConds and raises
''' evtChange, then either starts one setting process per unit or, while monitoring runs, hands the
''' commit to the monitor processes.
''' </summary>
Public Class frmMeasCond
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Order sets the column index in uMyGrid_Ch; nCount must stay last because it is the column
    ''' count.
    ''' </summary>
    Private Enum eDataColIndex_Ch As Integer
        ''' <summary>
        ''' Data columns start at 0 because these values are used as the item keys in SetData and
        ''' SetValueByKey and as the grid column indices in SetColumn, SetText and the nCol tests. A
        ''' new column must go before nCount, with a matching SetColumn call and matching cases in
        ''' InputCheck, CondChange and SetComment.
        ''' </summary>
        nOnOff = 0
        nName
        nBv
        nCoeffA
        nCoeffB
        nDPoint
        nUnit
        nLpf
        nAve
        nDTrgOnOff
        nDTrgType
        nDTrgLevel
        ''' <summary>
        ''' This derived integer column cannot be edited. Double click has no case for it, the menu
        ''' adds no items for it, and InputCheck replaces any typed or pasted text with the stored
        ''' nDTrgLevelDra.
        ''' </summary>
        nDTrgLevelDra
        ''' <summary>
        ''' Its value is 13, one past nDTrgLevelDra at 12. The constructor and the cDraConds setter
        ''' pass it to SetData, and SetControlinForm passes it to nDataNumOfCol, so the collections
        ''' and the grid agree on the column count.
        ''' </summary>
        nCount
    End Enum
    ''' <summary>
    ''' The Ch grid has only the channel number as its fixed header column.
    ''' </summary>
    Private Enum eHeaderColIndex_Ch As Integer
        nCh = 0
        ''' <summary>
        ''' Its value is 1. The constructor and the setter pass the literal 1 to SetData instead of
        ''' this member, so the two must be changed together.
        ''' </summary>
        nCount
    End Enum
    ''' <summary>
    ''' Order sets the column index in uMyGrid_ChOut; nCount must stay last.
    ''' </summary>
    Private Enum eDataColIndex_ChOut As Integer
        nOutputRange = 0
        nOutputCal
        nOutputCalDra
        nOutputCalVolt
        nOutputSense
        nUpperOnOff
        nUpperLevel
        nUpperLevelDra
        nLowerOnOff
        nLowerLevel
        nLowerLevelDra
        ''' <summary>
        ''' Its value is 11, one past nLowerLevelDra at 10. It sizes both the data collection for
        ''' the output grid and its nDataNumOfCol.
        ''' </summary>
        nCount
    End Enum
    ''' <summary>
    ''' Channel number, On/Off and name are repeated as header columns of the output grid and are
    ''' updated whenever they change in the Ch grid.
    ''' </summary>
    Private Enum eHeaderColIndex_ChOut As Integer
        nCh = 0
        nOnOff
        nName
        ''' <summary>
        ''' Its value is 3. The output grid repeats three columns from the channel grid: channel
        ''' number, On/Off and name.
        ''' </summary>
        nCount
    End Enum

    ''' <summary>
    ''' Texts come from the resource set "&lt;assembly name&gt;.resMeasCond" in this assembly.
    ''' </summary>
    Private m_cLocRM As System.Resources.ResourceManager = _
                        New System.Resources.ResourceManager(Me.GetType.Assembly.GetName.Name & ".resMeasCond", Me.GetType.Assembly)

    ''' <summary>
    ''' CoeffA and CoeffB magnitudes are bounded by these two limits. The comment line shows "-1E+05
    ''' ~ -1E-05, 1E-05 ~ 1E+05", and for CoeffB a 0 between.
    ''' </summary>
    Private m_sngInputZeroFarLimit As Single = 100000
    ''' <summary>
    ''' The F suffix keeps the literal a Single. Both limits go to RealCoeff and RealOption in
    ''' InputCheck and are printed with "0E+00" in SetComment, so changing a value here changes both
    ''' the accepted range and the help text.
    ''' </summary>
    Private m_sngInputZeroNearLimit As Single = 0.00001F

    ''' <summary>
    ''' InitSetControlinForm sets this from the first unit's name, and SetComment appends it to the
    ''' second help line of the sample clock. It stays Nothing when that name matches no case, and
    ''' appending Nothing adds no text.
    ''' </summary>
    Private m_sComment2_uSampleClock As String
    ' Conditions
    Private m_blnMoni_MainDlg As Boolean

    ''' <summary>
    ''' Carriage return (13) commits an overlay edit; escape (27) is swallowed.
    ''' </summary>
    Private m_chrCR As Char = Convert.ToChar(13)
    Private m_chrESC As Char = Convert.ToChar(27)
    ''' <summary>
    ''' Shown instead of a calibration voltage that is infinite or above 10.
    ''' </summary>
    Private m_sFourHypen As String = "----"
    ''' <summary>
    ''' False while InitSetControlinForm sets initial values; guards cboAny_SelectedIndexChanged.
    ''' </summary>
    Private m_blnInitSetControlinForm As Boolean = False
    ' Const
    Private m_cConst As MyDraLibrary.clsConstDra
    ''' <summary>
    ''' One constant table per unit type, created once in New. Load gives each channel the table of
    ''' its own unit's type, and it picks one of the three as m_cConst from the first unit's type.
    ''' </summary>
    Private m_cConstDra101 As MyDraLibrary.clsConstDra101
    Private m_cConstDra107 As MyDraLibrary.clsConstDra107
    Private m_cConstDra162B As MyDraLibrary.clsConstDra162B
    ' Conditions
    Private m_cDraConds As MyDraLibrary.clsDraCondCollection
    ''' <summary>
    ''' The copy that every edit in the dialog changes. Load fills it from m_cDraConds with
    ''' CopyProperties_WithoutIfCond_DraCondCreate, and SetCond copies it back only when Ok commits.
    ''' Cancel leaves m_cDraConds as it was.
    ''' </summary>
    Private m_cTempDraConds As MyDraLibrary.clsDraCondCollection
    ''' <summary>
    ''' Filled in Load from m_cTempDraConds, so its items are the channel objects that the copy
    ''' holds. Grid row n reads and writes Item(n), and the grids are sized with GetNumOfCh, so the
    ''' count of this list and the row count must match.
    ''' </summary>
    Private m_cTempChConds As MyDraLibrary.clsDraChCondCollection
    ' Control
    Private m_cDraCtrls As MyDraLibrary.clsDraCtrlCollection
    ' ToolTip
    Private m_sToolTip As String

    ' Grid of Ch
    Private m_cHeaders_Ch As MyData.clsItemCollection
    ''' <summary>
    ''' The channel grid reads its cells from these items. SetData rebuilds them, and SetMyData_Ch
    ''' writes one row at a time by column key and row index.
    ''' </summary>
    Private m_cDatas_Ch As MyData.clsItemCollection

    ' GridOut of ChOut
    Private m_cHeaders_ChOut As MyData.clsItemCollection
    ''' <summary>
    ''' The output grid's items, filled by SetMyData_ChOut. Its header collection is also updated
    ''' through SetTextHeader when the name or On/Off changes in the channel grid.
    ''' </summary>
    Private m_cDatas_ChOut As MyData.clsItemCollection
    ' ContextMenu
    Private m_cCMenu As System.Windows.Forms.ContextMenu
    ''' <summary>
    ''' One copy and paste helper serves both grids; the grid to work on is passed when its thread
    ''' starts.
    ''' </summary>
    Private WithEvents m_cEditCopyPaste_Ch As MyGrid.clsEditCopyPaste = New MyGrid.clsEditCopyPaste
    ' Calculation
    Private m_cDraCalSet As MyDraLibrary.clsDraCalSet
    ''' <summary>
    ''' These helpers convert a real value and the channel's coefficients and Bv into an integer
    ''' setting. Each is used only through the SetDra... wrapper methods, so the grid display and
    ''' the commit in btnOk_Click and SetDraBegin convert in the same way.
    ''' </summary>
    Private m_cDraTrgLevelSet As MyDraLibrary.clsDraTrgLevelSet
    Private m_cDraUpperLevelSet As MyDraLibrary.clsDraUpperLevelSet
    Private m_cDraCoeffSetForBv As MyDraLibrary.clsDraCoeffSetForBv

    ''' <summary>
    ''' Refills a header and a data collection with one string item per column and sizes each for
    ''' nCount rows.
    ''' </summary>
    Private Sub SetData(ByVal cHeaders As MyData.clsItemCollection, _
                        ByVal cDatas As MyData.clsItemCollection, _
                        ByVal nHeader As Integer, ByVal nData As Integer, ByVal nCount As Integer)

        ' Clearing first lets this run twice: once from New with one row, and again from the
        ' cDraConds setter with the real channel count.
        cHeaders.Clear()
        Dim cHItem As MyData.clsItemString
        ' Keys run 0 to nHeader - 1, the same integers as the enum members. This lets callers pass
        ' CInt of an enum member as the key to SetValueByKey.
        For i As Integer = 0 To nHeader - 1
            cHItem = New MyData.clsItemString
            cHeaders.Add(i, cHItem)
            cHItem = Nothing
        Next
        ' Runs after the loop, once every column item exists, with the row count that SetMyData_Ch
        ' and SetMyData_ChOut later fill row by row.
        cHeaders.SetInit(nCount)

        cDatas.Clear()
        Dim cDItem As MyData.clsItemString
        For i As Integer = 0 To nData - 1
            cDItem = New MyData.clsItemString
            cDatas.Add(i, cDItem)
            cDItem = Nothing
        Next
        cDatas.SetInit(nCount)

    End Sub

    ''' <summary>
    ''' Creates the constant tables, collections, working copies and conversion helpers that the
    ''' rest of the form uses without null checks. Each grid is first bound to one-row collections,
    ''' and the cDraConds setter rebinds them with the real channel count.
    ''' </summary>
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

        ' Const
        m_cConstDra101 = New MyDraLibrary.clsConstDra101
        m_cConstDra107 = New MyDraLibrary.clsConstDra107
        m_cConstDra162B = New MyDraLibrary.clsConstDra162B

        ' Grid of Ch
        m_cHeaders_Ch = New MyData.clsItemCollection
        m_cDatas_Ch = New MyData.clsItemCollection

        ' GridOut of ChOut
        m_cHeaders_ChOut = New MyData.clsItemCollection
        m_cDatas_ChOut = New MyData.clsItemCollection
        ' ContextMenu
        m_cCMenu = New System.Windows.Forms.ContextMenu

        'Init Data
        SetData(m_cHeaders_Ch, m_cDatas_Ch, 1, CInt(eDataColIndex_Ch.nCount), 1)
        ' The grid takes the collections filled by SetData just above. Binding them here lets the
        ' grid exist with valid items before any conditions are set.
        uMyGrid_Ch.cHeaderItems = m_cHeaders_Ch
        uMyGrid_Ch.cDataItems = m_cDatas_Ch

        ' The output grid gets three header columns and eleven data columns, with one row until
        ' the setter sizes it for the channels.
        SetData(m_cHeaders_ChOut, m_cDatas_ChOut, CInt(eHeaderColIndex_ChOut.nCount), CInt(eDataColIndex_ChOut.nCount), 1)
        uMyGrid_ChOut.cHeaderItems = m_cHeaders_ChOut
        uMyGrid_ChOut.cDataItems = m_cDatas_ChOut

        ' These are created here, not in Load, so the working copies exist before Load fills them.
        ' The helpers are reused for every conversion while the form lives.
        m_cTempDraConds = New MyDraLibrary.clsDraCondCollection
        m_cTempChConds = New MyDraLibrary.clsDraChCondCollection
        m_cDraCalSet = New MyDraLibrary.clsDraCalSet
        m_cDraTrgLevelSet = New MyDraLibrary.clsDraTrgLevelSet
        m_cDraUpperLevelSet = New MyDraLibrary.clsDraUpperLevelSet

        m_cDraCoeffSetForBv = New MyDraLibrary.clsDraCoeffSetForBv
    End Sub

    ''' <summary>
    ''' Must be set before the form loads; rebuilds both grids with one row per channel of the given
    ''' conditions.
    ''' </summary>
    Friend WriteOnly Property cDraConds() As MyDraLibrary.clsDraCondCollection
        Set(ByVal Value As MyDraLibrary.clsDraCondCollection)
            ' Only the reference is kept, so SetCond writes straight into the caller's object. The
            ' dialog's edits reach the caller this way, together with evtChange.
            m_cDraConds = Value
            ' Init Data
            SetData(m_cHeaders_Ch, m_cDatas_Ch, 1, CInt(eDataColIndex_Ch.nCount), m_cDraConds.GetNumOfCh)
            ' Rebinding passes the refilled collections to the grid. SetControlinForm later sets
            ' nNumOfRow from the working copy, which Load copies from these same conditions, so
            ' the two counts agree.
            uMyGrid_Ch.cHeaderItems = m_cHeaders_Ch
            uMyGrid_Ch.cDataItems = m_cDatas_Ch

            SetData(m_cHeaders_ChOut, m_cDatas_ChOut, CInt(eHeaderColIndex_ChOut.nCount), CInt(eDataColIndex_ChOut.nCount), m_cDraConds.GetNumOfCh)
            uMyGrid_ChOut.cHeaderItems = m_cHeaders_ChOut
            uMyGrid_ChOut.cDataItems = m_cDatas_ChOut
        End Set
    End Property
    ''' <summary>
    ''' The units' control objects, keyed 1 to Count. Each monitor or setting process gets the item
    ''' with its own key. Their Count sizes the message array, the process counts and the loops in
    ''' DispMessageBox.
    ''' </summary>
    Friend WriteOnly Property cDraCtrls() As clsDraCtrlCollection
        Set(ByVal Value As clsDraCtrlCollection)
            m_cDraCtrls = Value
        End Set
    End Property
    ''' <summary>
    ''' Read in Load through Moni and in btnOk_Click. When True, the dialog starts monitor
    ''' processes, and Ok leaves the commit to them through SetDraBegin instead of sending the
    ''' settings itself.
    ''' </summary>
    Friend WriteOnly Property blnMoni_MainDlg() As Boolean
        Set(ByVal Value As Boolean)
            m_blnMoni_MainDlg = Value
        End Set
    End Property

#Region "Cond"
    ''' <summary>
    ''' Returns 0 when the edited copy equals the stored conditions, -1 otherwise.
    ''' </summary>
    Private Function CheckCond() As Integer
        ' Compares with the same _WithoutIfCond pair that SetCond copies with, so "equal" here
        ' means SetCond would change nothing. btnOk_Click then closes at once.
        If m_cDraConds.EqualProperties_WithoutIfCond(m_cTempDraConds) = False Then
            Return -1
        Else
            Return 0
        End If
    End Function
    Private Sub SetCond()
        ' The working copy goes into the stored conditions. Callers then rebuild the per-unit
        ' arrays and derived values on m_cDraConds and raise evtChange once.
        m_cDraConds.CopyProperties_WithoutIfCond(m_cTempDraConds)
    End Sub
#End Region
#Region "Init Set Control in Form"
    Private Sub SetFormTitle()
        ' Every caption is looked up in m_cLocRM under its control's name with the culture in
        ' Global_CI. The resource set must hold a string for each of these keys.
        Me.Text = m_cLocRM.GetString("Me.Text", Global_CI)
        grpMeas.Text = m_cLocRM.GetString("grpMeas.Text", Global_CI)
        lblSampleClockTitle.Text = m_cLocRM.GetString("lblSampleClockTitle.Text", Global_CI)
        lblSampleClockUnit.Text = m_cLocRM.GetString("lblSampleClockUnit.Text", Global_CI)
        lblMemoryTitle.Text = m_cLocRM.GetString("lblMemoryTitle.Text", Global_CI)
        lblMemoryUnit.Text = m_cLocRM.GetString("lblMemoryUnit.Text", Global_CI)
        lblPreMemoryTitle.Text = m_cLocRM.GetString("lblPreMemoryTitle.Text", Global_CI)
        lblPreMemoryUnit.Text = m_cLocRM.GetString("lblPreMemoryUnit.Text", Global_CI)
        lblMeasTime.Text = m_cLocRM.GetString("lblMeasTime.Text", Global_CI)


        grpCh.Text = m_cLocRM.GetString("grpCh.Text", Global_CI)

        tabChPage1.Text = m_cLocRM.GetString("tabChPage1.Text", Global_CI)
        tabChPage2.Text = m_cLocRM.GetString("tabChPage2.Text", Global_CI)

        grpComment.Text = m_cLocRM.GetString("grpComment.Text", Global_CI)
        btnCancel.Text = m_cLocRM.GetString("btnCancel.Text", Global_CI)
        btnOk.Text = m_cLocRM.GetString("btnOk.Text", Global_CI)

        grpFreeRun.Text = m_cLocRM.GetString("grpFreeRun.Text", Global_CI)
        lblFreeRunMemoryTitle.Text = m_cLocRM.GetString("lblFreeRunMemoryTitle.Text", Global_CI)
        lblFreeRunMemoryUnit.Text = m_cLocRM.GetString("lblFreeRunMemoryUnit.Text", Global_CI)
        ' Filled later by SetLabelText_FreeRunMeasTime, which must run after this.
        lblFreeRunMeasTime.Text = ""
    End Sub

    ''' <summary>
    ''' Builds the column layout of both grids and the free-run choices. m_cConst must be set first.
    ''' </summary>
    Private Sub SetControlinForm()
        ' One pixel taller than the overlay text box, so the box fits a cell.
        Dim nRowHeight As Integer = txtInput_Ch.Height + 1
        ' Every column uses the same row height, so the overlay text box placed on a cell
        ' rectangle fits any cell.
        With uMyGrid_Ch
            .nRowHeight = nRowHeight
            ' Row count must equal the count the collections were sized for in the cDraConds
            ' setter.
            .nNumOfRow = m_cTempDraConds.GetNumOfCh

            .nHeaderNumOfCol = CInt(eHeaderColIndex_Ch.nCount)
            .nDataNumOfCol = CInt(eDataColIndex_Ch.nCount)

            ' The channel grid's one header column uses the same S001 and S002 titles as the
            ' output grid's channel column, so both pages label channels the same way.
            .cHeaderColumnConds.SetColumn(CInt(eHeaderColIndex_Ch.nCh), 40, nRowHeight, 1, True, m_cLocRM.GetString("S001", Global_CI), m_cLocRM.GetString("S002", Global_CI), _
            System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
            '
            With .cDataColumnConds
                ' Columns that have only one title pass String.Empty as the second one.
                .SetColumn(CInt(eDataColIndex_Ch.nOnOff), 54, nRowHeight, 1, True, m_cLocRM.GetString("S003", Global_CI), String.Empty, _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_Ch.nName), 94, nRowHeight, 1, True, m_cLocRM.GetString("S004", Global_CI), String.Empty, _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_Ch.nBv), 54, nRowHeight, 1, True, m_cLocRM.GetString("S005", Global_CI), m_cLocRM.GetString("S006", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                ' Columns sharing a group title count down their group width: CoeffA 2 with True,
                ' CoeffB 1 with False. Keep this when a column joins or leaves a group.
                .SetColumn(CInt(eDataColIndex_Ch.nCoeffA), 72, nRowHeight, 2, True, m_cLocRM.GetString("S007", Global_CI), m_cLocRM.GetString("S008", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_Ch.nCoeffB), 72, nRowHeight, 1, False, m_cLocRM.GetString("S007", Global_CI), m_cLocRM.GetString("S009", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_Ch.nDPoint), 54, nRowHeight, 1, True, m_cLocRM.GetString("S010", Global_CI), String.Empty, _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_Ch.nUnit), 54, nRowHeight, 1, True, m_cLocRM.GetString("S011", Global_CI), String.Empty, _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_Ch.nLpf), 54, nRowHeight, 1, True, m_cLocRM.GetString("S012", Global_CI), String.Empty, _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_Ch.nAve), 54, nRowHeight, 1, True, m_cLocRM.GetString("S013", Global_CI), m_cLocRM.GetString("S014", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                ' The trigger group shares one title and counts 4, 3, 2, 1, with True only on the
                ' first column.
                .SetColumn(CInt(eDataColIndex_Ch.nDTrgOnOff), 54, nRowHeight, 4, True, m_cLocRM.GetString("S015", Global_CI), m_cLocRM.GetString("S016", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_Ch.nDTrgType), 54, nRowHeight, 3, False, m_cLocRM.GetString("S015", Global_CI), m_cLocRM.GetString("S017", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_Ch.nDTrgLevel), 72, nRowHeight, 2, False, m_cLocRM.GetString("S015", Global_CI), m_cLocRM.GetString("S018", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_Ch.nDTrgLevelDra), 54, nRowHeight, 1, False, m_cLocRM.GetString("S015", Global_CI), m_cLocRM.GetString("S019", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
            End With
            ' Column descriptions must all be given before CreateItems. The colours and scroll
            ' bars are set after it, and the output grid below follows the same order.
            .CreateItems()
            .tHeaderFixedBackBaseColor = SystemColors.Control
            .tHeaderFixedForeBaseColor = SystemColors.WindowText
            .tDataFixedBackBaseColor = SystemColors.Control
            .tDataFixedForeBaseColor = SystemColors.WindowText
            .tHeaderBackBaseColor = SystemColors.Control
            .tHeaderForeBaseColor = SystemColors.WindowText
            .tDataBackBaseColor = SystemColors.Window
            .tDataForeBaseColor = SystemColors.WindowText
            .blnHScrollBar = True
            .blnVScrollBar = True
        End With

        'DRA需要のParameterに関する設定
        With uMyGrid_ChOut
            ' The output grid also takes its row height from txtInput_Ch, so txtInput_ChOut needs
            ' the same height to fit an output cell when it opens there.
            .nRowHeight = nRowHeight
            .nNumOfRow = m_cTempDraConds.GetNumOfCh

            ' Three header columns let each output row show which channel it belongs to. The
            ' header enum above fixes their order.
            .nHeaderNumOfCol = CInt(eHeaderColIndex_ChOut.nCount)
            .nDataNumOfCol = CInt(eDataColIndex_ChOut.nCount)


            With .cHeaderColumnConds
                .SetColumn(CInt(eHeaderColIndex_ChOut.nCh), 40, nRowHeight, 1, True, m_cLocRM.GetString("S001", Global_CI), m_cLocRM.GetString("S002", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eHeaderColIndex_ChOut.nOnOff), 54, nRowHeight, 1, True, m_cLocRM.GetString("S003", Global_CI), String.Empty, _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                ' The name is wider here than in the channel grid, 120 against 94 pixels, because
                ' on this page it is a header column.
                .SetColumn(CInt(eHeaderColIndex_ChOut.nName), 120, nRowHeight, 1, True, m_cLocRM.GetString("S004", Global_CI), String.Empty, _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
            End With

            With .cDataColumnConds

                ' The groups run range, calibration (three columns), sense, upper limit (three)
                ' and lower limit (three). In each group the first column carries True and the
                ' group width, and the later columns count down with False, as in the channel
                ' grid.
                .SetColumn(CInt(eDataColIndex_ChOut.nOutputRange), 54, nRowHeight, 1, True, m_cLocRM.GetString("S020", Global_CI), m_cLocRM.GetString("S021", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_ChOut.nOutputCal), 72, nRowHeight, 3, True, m_cLocRM.GetString("S022", Global_CI), m_cLocRM.GetString("S023", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_ChOut.nOutputCalDra), 54, nRowHeight, 2, False, m_cLocRM.GetString("S022", Global_CI), m_cLocRM.GetString("S024", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_ChOut.nOutputCalVolt), 54, nRowHeight, 1, False, m_cLocRM.GetString("S022", Global_CI), m_cLocRM.GetString("S025", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)

                .SetColumn(CInt(eDataColIndex_ChOut.nOutputSense), 54, nRowHeight, 1, True, m_cLocRM.GetString("S026", Global_CI), m_cLocRM.GetString("S027", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)

                .SetColumn(CInt(eDataColIndex_ChOut.nUpperOnOff), 54, nRowHeight, 3, True, m_cLocRM.GetString("S032", Global_CI), m_cLocRM.GetString("S016", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_ChOut.nUpperLevel), 72, nRowHeight, 2, False, m_cLocRM.GetString("S032", Global_CI), m_cLocRM.GetString("S018", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_ChOut.nUpperLevelDra), 54, nRowHeight, 1, False, m_cLocRM.GetString("S032", Global_CI), m_cLocRM.GetString("S019", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)

                .SetColumn(CInt(eDataColIndex_ChOut.nLowerOnOff), 54, nRowHeight, 3, True, m_cLocRM.GetString("S033", Global_CI), m_cLocRM.GetString("S016", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_ChOut.nLowerLevel), 72, nRowHeight, 2, False, m_cLocRM.GetString("S033", Global_CI), m_cLocRM.GetString("S018", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)
                .SetColumn(CInt(eDataColIndex_ChOut.nLowerLevelDra), 54, nRowHeight, 1, False, m_cLocRM.GetString("S033", Global_CI), m_cLocRM.GetString("S019", Global_CI), _
                System.Drawing.StringAlignment.Center, System.Drawing.StringAlignment.Center)

            End With
            .CreateItems()
            .tHeaderFixedBackBaseColor = SystemColors.Control
            .tHeaderFixedForeBaseColor = SystemColors.WindowText
            .tDataFixedBackBaseColor = SystemColors.Control
            .tDataFixedForeBaseColor = SystemColors.WindowText
            .tHeaderBackBaseColor = SystemColors.Control
            .tHeaderForeBaseColor = SystemColors.WindowText
            .tDataBackBaseColor = SystemColors.Window
            .tDataForeBaseColor = SystemColors.WindowText
            .blnHScrollBar = True
            .blnVScrollBar = True
        End With

        ' DropDownList restricts the value to the listed items, which cboAny_SelectedIndexChanged
        ' parses as integers.
        cboFreeRunMemory.DropDownStyle = ComboBoxStyle.DropDownList

        ' Indices 0 to 4 of the constant table fill the list. GetComboBoxSelectIndex later matches
        ' the stored free-run memory against these texts, and cboAny_SelectedIndexChanged parses
        ' the chosen one as an integer.
        With cboFreeRunMemory.Items
            .Clear()
            For i As Integer = 0 To 4
                .Add(m_cConst.GetFreeRunMemoryString(i))
            Next
        End With


    End Sub
    ''' <summary>
    ''' Fills every control from the working copy. SetControlinForm must have built the grid layout
    ''' and the combo items first. The common settings in the upper box come only from the first
    ''' unit, key 1.
    ''' </summary>
    Private Sub InitSetControlinForm()
        ' Keeps cboAny_SelectedIndexChanged inactive until every control holds its initial value.
        m_blnInitSetControlinForm = False
        ' [Ch]
        For nStep As Integer = 1 To m_cTempDraConds.GetNumOfCh
            SetMyData_Ch(nStep)
            SetMyData_ChOut(nStep)
        Next

        ' Select 1st Cell
        uMyGrid_Ch.SetSelected(0, 0, 0, 0)
        uMyGrid_ChOut.SetSelected(0, 0, 0, 0)
        ' txtInput
        txtInput_Ch.Visible = False
        txtInput_Ch.BorderStyle = BorderStyle.FixedSingle
        txtInput_ChOut.Visible = False
        txtInput_ChOut.BorderStyle = BorderStyle.FixedSingle
        ' Popup
        AddHandler m_cCMenu.Popup, AddressOf PopupEventHandler
        uMyGrid_Ch.ContextMenu = m_cCMenu
        uMyGrid_ChOut.ContextMenu = m_cCMenu
        ' Init Data of Memory
        txtMemory.Text = m_cTempDraConds.ItemByKey(1).cCommonCond.nMemory.ToString
        txtPreMemory.Text = m_cTempDraConds.ItemByKey(1).cCommonCond.nPreMemory.ToString
        ' uSampleClock
        Select Case m_cTempDraConds.ItemByKey(1).cCommonCond.sName
            Case "DRA-162B" 'Date 2020
                uSampleClock.NumericUpDown1.Minimum = -8
                m_sComment2_uSampleClock = "0.1 ~ 0.9, 1 ~ 32767 (msec.)"
            Case "DRA-101", "DRA-107", "DRA-10X"
                uSampleClock.NumericUpDown1.Minimum = -9
                m_sComment2_uSampleClock = "0.05, 0.1 ~ 0.9, 1 ~ 32767 (msec.)"
        End Select
        ' The text is set before SetForm, which is given the finished value.
        uSampleClock.sText = m_cTempDraConds.ItemByKey(1).cCommonCond.sngSampleClockMilliSec.ToString
        uSampleClock.SetForm()

        ' Label
        SetLabelText_MeasTime()
        ' The free-run label was cleared by SetFormTitle and gets its text here.
        SetLabelText_FreeRunMeasTime()
        ' Combo
        cboFreeRunMemory.SelectedIndex = GetComboBoxSelectIndex(cboFreeRunMemory)
        ' Comment
        SetComment_Null()
        'ToolTip
        m_sToolTip = String.Empty
        ' InputCheck
        m_blnInitSetControlinForm = True
    End Sub
    ''' <summary>
    ''' Finds the item whose text equals the stored free-run memory value, or returns -1 when none
    ''' matches, which leaves the combo box with no selection.
    ''' </summary>
    Private Function GetComboBoxSelectIndex(ByVal cbo As System.Windows.Forms.ComboBox) As Integer
        ' A value that matches no item leaves -1, which means no selection.
        Dim nReturn As Integer = -1
        Dim sDataText As String = String.Empty
        ' The match uses the control's Name. Only cboFreeRunMemory has a case, so a box with
        ' another name keeps sDataText as String.Empty.
        Select Case cbo.Name
            Case "cboFreeRunMemory"
                sDataText = m_cTempDraConds.ItemByKey(1).cCommonCond.nFreeRunMemory.ToString

        End Select
        For i As Integer = 0 To cbo.Items.Count - 1
            ' The texts must match exactly: a stored value of 1000 selects only an item whose text
            ' is exactly "1000", not "1,000".
            If cbo.Items(i).ToString = sDataText Then
                nReturn = i
                Exit For
            End If
        Next
        Return nReturn
    End Function


    ''' <summary>
    ''' Fills row nStep - 1 of the Ch grid; nStep counts from 1.
    ''' </summary>
    Private Sub SetMyData_Ch(ByVal nStep As Integer)
        ' Row nStep - 1 of the grid and item nStep - 1 of the flat channel list are the same
        ' channel: nStep 1 reads Item(0).
        Dim cChCond As clsDraChCond = m_cTempChConds.Item(nStep - 1)

        ' Derived values are recomputed before display, so the integer columns match the real
        ' values shown.
        SetDraCal(cChCond)
        ' Every derived value is recomputed here, not only calibration. This keeps values that
        ' were saved with other coefficients from showing stale integer settings.
        SetDraDataTrgLevel(cChCond)
        SetDraUpperLevel(cChCond)
        SetDraLowerLevel(cChCond)

        SetDraCoeffForBv(cChCond)

        With m_cHeaders_Ch
            .SetInit(nStep, True)
            ' Three digits with leading zeros: 7 shows as "007".
            .SetValueByKey(CInt(eHeaderColIndex_Ch.nCh), nStep - 1, cChCond.nChSeries.ToString("000"))
        End With

        With m_cDatas_Ch
            .SetInit(nStep, True)

            ' Enumerated values are shown as their table's text. InputCheck and the menus map that
            ' same text back with the Get...Number methods, so display and parsing must use the
            ' same table.
            .SetValueByKey(CInt(eDataColIndex_Ch.nOnOff), nStep - 1, m_cConst.GetOnOffString(cChCond.nOnOff))
            .SetValueByKey(CInt(eDataColIndex_Ch.nName), nStep - 1, cChCond.sName)
            ' Bv and Lpf take their text from the channel's own cConstDra, which Load sets by unit
            ' type. DPoint, Ave and trigger type use m_cConst, which comes from the first unit.
            .SetValueByKey(CInt(eDataColIndex_Ch.nBv), nStep - 1, cChCond.cConstDra.GetBvString(cChCond.nBvNum))
            .SetValueByKey(CInt(eDataColIndex_Ch.nCoeffA), nStep - 1, cChCond.sngCoeffA.ToString)
            .SetValueByKey(CInt(eDataColIndex_Ch.nCoeffB), nStep - 1, cChCond.sngCoeffB.ToString)
            .SetValueByKey(CInt(eDataColIndex_Ch.nDPoint), nStep - 1, m_cConst.GetDPointString(cChCond.nDPoint))
            .SetValueByKey(CInt(eDataColIndex_Ch.nUnit), nStep - 1, cChCond.sUnit)
            .SetValueByKey(CInt(eDataColIndex_Ch.nLpf), nStep - 1, cChCond.cConstDra.GetLpfString(cChCond.nLpfNum))
            .SetValueByKey(CInt(eDataColIndex_Ch.nAve), nStep - 1, m_cConst.GetAveString(cChCond.nAveNum))
            .SetValueByKey(CInt(eDataColIndex_Ch.nDTrgOnOff), nStep - 1, m_cConst.GetOnOffString(cChCond.nDTrgOnOff))
            .SetValueByKey(CInt(eDataColIndex_Ch.nDTrgType), nStep - 1, m_cConst.GetDTrgTypeString(cChCond.nDTrgTypeNum))
            .SetValueByKey(CInt(eDataColIndex_Ch.nDTrgLevel), nStep - 1, cChCond.sngDTrgLevel.ToString)
            .SetValueByKey(CInt(eDataColIndex_Ch.nDTrgLevelDra), nStep - 1, cChCond.nDTrgLevelDra.ToString)
        End With

        Dim uMyGrid As MyGrid.uctlMyGrid
        uMyGrid = uMyGrid_Ch
        ' SetGridForColor_ByOnOff does not reassign its ByRef argument, so the grid written back
        ' is the same object.
        SetGridForColor_ByOnOff(uMyGrid, nStep - 1, CInt(eDataColIndex_Ch.nOnOff), cChCond.nOnOff, cChCond.nHardOnOff)
        uMyGrid_Ch = uMyGrid
        uMyGrid = uMyGrid_Ch
        ' Trigger On/Off uses the overload without a hardware flag, so a channel that is off in
        ' hardware can still show its trigger switch in blue.
        SetGridForColor_ByOnOff(uMyGrid, nStep - 1, CInt(eDataColIndex_Ch.nDTrgOnOff), cChCond.nDTrgOnOff)
        uMyGrid_Ch = uMyGrid

    End Sub

    ''' <summary>
    ''' Fills row nStep - 1 of the output grid; its derived values were computed by SetMyData_Ch,
    ''' which runs first.
    ''' </summary>
    Private Sub SetMyData_ChOut(ByVal nStep As Integer)
        Dim cChCond As clsDraChCond = m_cTempChConds.Item(nStep - 1)
        With m_cHeaders_ChOut
            .SetInit(nStep, True)
            ' The same "000" channel label as the channel grid, so the two pages number rows the
            ' same way.
            .SetValueByKey(CInt(eHeaderColIndex_ChOut.nCh), nStep - 1, cChCond.nChSeries.ToString("000"))
            .SetValueByKey(CInt(eHeaderColIndex_ChOut.nOnOff), nStep - 1, m_cConst.GetOnOffString(cChCond.nOnOff))
            .SetValueByKey(CInt(eHeaderColIndex_ChOut.nName), nStep - 1, cChCond.sName)

        End With
        With m_cDatas_ChOut
            .SetInit(nStep, True)

            .SetValueByKey(CInt(eDataColIndex_ChOut.nOutputRange), nStep - 1, m_cConst.GetRangeString(cChCond.nRangeNum))
            ' SetMyData_Ch already ran SetDraCal for this channel, so this is the real value
            ' recomputed from nCalDra, not necessarily the value first stored.
            .SetValueByKey(CInt(eDataColIndex_ChOut.nOutputCal), nStep - 1, cChCond.sngCal.ToString)
            .SetValueByKey(CInt(eDataColIndex_ChOut.nOutputCalDra), nStep - 1, cChCond.nCalDra.ToString)
            .SetValueByKey(CInt(eDataColIndex_ChOut.nOutputCalVolt), nStep - 1, GetString_CalVolt(cChCond.sngCalVolt))
            ' Sense is always formatted with GetSenseFormat: here, in InputCheck and in
            ' CondChange. A new place that shows it should do the same.
            .SetValueByKey(CInt(eDataColIndex_ChOut.nOutputSense), nStep - 1, cChCond.sngSense.ToString(m_cConst.GetSenseFormat))
            .SetValueByKey(CInt(eDataColIndex_ChOut.nUpperOnOff), nStep - 1, m_cConst.GetOnOffString(cChCond.nUpperOnOff))
            .SetValueByKey(CInt(eDataColIndex_ChOut.nUpperLevel), nStep - 1, cChCond.sngUpperLevel.ToString)
            .SetValueByKey(CInt(eDataColIndex_ChOut.nUpperLevelDra), nStep - 1, cChCond.nUpperLevelDra.ToString)
            .SetValueByKey(CInt(eDataColIndex_ChOut.nLowerOnOff), nStep - 1, m_cConst.GetOnOffString(cChCond.nLowerOnOff))
            .SetValueByKey(CInt(eDataColIndex_ChOut.nLowerLevel), nStep - 1, cChCond.sngLowerLevel.ToString)
            .SetValueByKey(CInt(eDataColIndex_ChOut.nLowerLevelDra), nStep - 1, cChCond.nLowerLevelDra.ToString)


        End With

        Dim uMyGrid As MyGrid.uctlMyGrid
        uMyGrid = uMyGrid_ChOut
        ' Each limit switch is coloured from its own flag only, with no hardware check.
        SetGridForColor_ByOnOff(uMyGrid, nStep - 1, CInt(eDataColIndex_ChOut.nUpperOnOff), cChCond.nUpperOnOff)
        uMyGrid_ChOut = uMyGrid
        uMyGrid = uMyGrid_ChOut
        SetGridForColor_ByOnOff(uMyGrid, nStep - 1, CInt(eDataColIndex_ChOut.nLowerOnOff), cChCond.nLowerOnOff)
        uMyGrid_ChOut = uMyGrid

    End Sub

    ''' <summary>
    ''' 1 shows blue; 0 and any other value show normal text.
    ''' </summary>
    Private Sub SetGridForColor_ByOnOff(ByRef uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal nOnOff As Integer)
        Select Case nOnOff
            Case 0
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
            Case 1
                uMyGrid.SetDataForeColor(nRow, nCol, Color.Blue)
            Case Else
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
        End Select
    End Sub
    ''' <summary>
    ''' A channel whose hardware flag is not 1 is greyed whatever its On/Off value.
    ''' </summary>
    Private Sub SetGridForColor_ByOnOff(ByRef uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal nOnOff As Integer, ByVal nHardOnOff As Integer)
        ' For example, nHardOnOff 0 with nOnOff 1 still gives ControlDark, not blue. Only a
        ' hardware flag of exactly 1 lets the On/Off value pick the colour.
        Select Case nHardOnOff
            Case 0
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.ControlDark)
            Case 1
                Select Case nOnOff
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

    Private Sub SetDraCal(ByVal c As clsDraChCond)
        ' Order matters: nCalDra comes from the typed sngCal, then sngCal is overwritten with the
        ' value recomputed from nCalDra, and the voltage uses nCalDra and the range. A typed value
        ' can therefore come back changed in the grid.
        c.nCalDra = CInt(m_cDraCalSet.GetDraCalSet(c.sngCal, c.sngCoeffA, c.nBvNum))
        c.sngCal = m_cDraCalSet.GetCalValue(c.nCalDra, c.sngCoeffA, c.nBvNum)
        '
        c.sngCalVolt = m_cDraCalSet.GetDraCalVoltFromDraCalSet(c.nCalDra, c.nRangeNum)
    End Sub
    Private Sub SetDraDataTrgLevel(ByVal c As clsDraChCond)
        ' Only nDTrgLevelDra is assigned here. The trigger type, both coefficients and Bv all feed
        ' the conversion, so each of them recomputes this value when it changes.
        c.nDTrgLevelDra = m_cDraTrgLevelSet.GetDraTrgLevelSet(c.sngDTrgLevel, c.nDTrgTypeNum, c.sngCoeffA, c.sngCoeffB, c.nBvNum)
    End Sub

    Private Sub SetDraCoeffForBv(ByVal c As clsDraChCond)
        ' sngCoeffAForBv has no grid column. It is recomputed whenever CoeffA or Bv changes, and
        ' again for every channel on commit.
        c.sngCoeffAForBv = m_cDraCoeffSetForBv.DraCoeffSet(c.sngCoeffA, c.nBvNum)
    End Sub

    ''' <summary>
    ''' Both infinities and values above 10 show "----": 12.5 gives "----", 9.8 gives "9.8". NaN
    ''' passes both tests and prints as NaN.
    ''' </summary>
    Private Function GetString_CalVolt(ByVal sngCalVolt As Single) As String
        If Single.IsInfinity(sngCalVolt) = True Then
            Return m_sFourHypen
        ElseIf sngCalVolt > 10 Then
            Return m_sFourHypen
        Else
            Return sngCalVolt.ToString
        End If
    End Function
    Private Sub SetDraUpperLevel(ByVal c As clsDraChCond)
        ' Only the integer upper level is assigned. The real value stays as it was typed.
        c.nUpperLevelDra = m_cDraUpperLevelSet.GetDraUpperLevelSet(c.sngUpperLevel, c.sngCoeffA, c.sngCoeffB, c.nBvNum)

    End Sub
    Private Sub SetDraLowerLevel(ByVal c As clsDraChCond)
        ' The lower limit goes through the same conversion object as the upper limit,
        ' m_cDraUpperLevelSet.
        c.nLowerLevelDra = m_cDraUpperLevelSet.GetDraUpperLevelSet(c.sngLowerLevel, c.sngCoeffA, c.sngCoeffB, c.nBvNum)

    End Sub

    ''' <summary>
    ''' Refreshed after memory and sample clock edits. The value comes from the first unit's common
    ''' condition in the working copy.
    ''' </summary>
    Private Sub SetLabelText_MeasTime()
        lblMeasTime.Text = "[" & m_cLocRM.GetString("S028", Global_CI) & ": " & _
                            m_cTempDraConds.ItemByKey(1).cCommonCond.GetMeasTime_Sec.ToString & " (" & m_cLocRM.GetString("S029", Global_CI) & ")]"
    End Sub
    Private Sub SetLabelText_FreeRunMeasTime()
        ' Format "0" rounds to a whole number: 12.6 shows as 13.
        Dim sTime As String = m_cTempDraConds.ItemByKey(1).cCommonCond.GetFreeRunMeasTime_Sec_About.ToString("0")
        lblFreeRunMeasTime.Text = "[" & m_cLocRM.GetString("S031", Global_CI) & ": およそ " & sTime & " (" & m_cLocRM.GetString("S029", Global_CI) & ")]"
    End Sub

    ''' <summary>
    ''' Fills the two help lines for the control or grid column under the pointer; nRow and nCol are
    ''' -1 for controls outside the grids. Any exception is caught, leaving whatever was already
    ''' assigned.
    ''' </summary>
    Private Sub SetComment(ByRef objCtrl As System.Windows.Forms.Control, ByVal nRow As Integer, ByVal nCol As Integer)
        Try
            ' Controls are matched by reference with Is. The generic mouse handlers and the sample
            ' clock's own events therefore reach the same branch.
            If objCtrl Is uSampleClock Then
                lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_uSampleClock", Global_CI)
                lblComment1.Text &= "  " ' Date2020
                lblComment1.Text &= m_cLocRM.GetString("lblComment.Text_uSampleClock_txtMemory", Global_CI) 'Date 2020
                lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_uSampleClock", Global_CI)
                lblComment2.Text &= m_sComment2_uSampleClock
                lblComment2.Text &= "  " ' Date2020
                lblComment2.Text &= m_cLocRM.GetString("lblComment2b.Text_uSampleClock", Global_CI)

            ElseIf objCtrl Is txtMemory Then
                ' Same choice as the memory limit in InputCheckTextBox: a reported maximum above
                ' zero is shown.
                If m_cDraConds.ItemByKey(1).cCommonCond.nMaxMemory > 0 Then
                    lblComment1.Text = m_cLocRM.GetString("lblComment1a.Text_txtMemory", Global_CI)
                    lblComment1.Text &= "  "
                    lblComment1.Text &= m_cLocRM.GetString("lblComment.Text_uSampleClock_txtMemory", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_txtMemory", Global_CI)
                    lblComment2.Text &= m_cDraConds.ItemByKey(1).cCommonCond.nMaxMemory.ToString
                Else
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_txtMemory", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment.Text_uSampleClock_txtMemory", Global_CI) 'Date2020
                End If
            ElseIf objCtrl Is txtPreMemory Then
                lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_txtPreMemory", Global_CI)
                lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_txtPreMemory", Global_CI)
            ElseIf objCtrl Is cboFreeRunMemory Then
                lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_cboFreeRunMemory", Global_CI)
                lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_cboFreeRunMemory", Global_CI)
                lblComment2.Text &= m_cConst.GetFreeRunMemoryString()
            ElseIf objCtrl Is btnOk Then
                lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_btnOk", Global_CI)
                lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_btnOk", Global_CI)
            ElseIf objCtrl Is uMyGrid_Ch Then
                ' nCol is the grid's data column. A value that matches no data column goes to Case
                ' Else and clears both lines.
                Select Case nCol
                    Case CInt(eDataColIndex_Ch.nOnOff)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nOnOff", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nOnOff", Global_CI)
                    Case CInt(eDataColIndex_Ch.nName)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nName", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nName", Global_CI)
                    Case CInt(eDataColIndex_Ch.nBv)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nBv", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nBv", Global_CI)
                        ' The choices are listed from the hovered row's own table.
                        lblComment2.Text &= m_cTempChConds.Item(nRow).cConstDra.GetBvString()
                    Case CInt(eDataColIndex_Ch.nCoeffA)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nCoeffA", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nCoeffA", Global_CI)
                        lblComment2.Text &= (-m_sngInputZeroFarLimit).ToString("0E+00")
                        lblComment2.Text &= " ~ " & (-m_sngInputZeroNearLimit).ToString("0E+00")
                        lblComment2.Text &= ", " & m_sngInputZeroNearLimit.ToString("0E+00")
                        lblComment2.Text &= " ~ " & m_sngInputZeroFarLimit.ToString("0E+00")
                    Case CInt(eDataColIndex_Ch.nCoeffB)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nCoeffB", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nCoeffB", Global_CI)
                        lblComment2.Text &= (-m_sngInputZeroFarLimit).ToString("0E+00")
                        lblComment2.Text &= " ~ " & (-m_sngInputZeroNearLimit).ToString("0E+00")
                        lblComment2.Text &= ", 0"
                        lblComment2.Text &= ", " & m_sngInputZeroNearLimit.ToString("0E+00")
                        lblComment2.Text &= " ~ " & m_sngInputZeroFarLimit.ToString("0E+00")

                    Case CInt(eDataColIndex_Ch.nDPoint)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nDPoint", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nDPoint", Global_CI)
                        lblComment2.Text &= m_cConst.GetDPointString()
                    Case CInt(eDataColIndex_Ch.nUnit)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nUnit", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nUnit", Global_CI)
                    Case CInt(eDataColIndex_Ch.nLpf)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nLpf", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nLpf", Global_CI)
                        ' Lpf choices, like Bv, are listed from the hovered row's own table, so
                        ' units of different types can show different lists.
                        lblComment2.Text &= m_cTempChConds.Item(nRow).cConstDra.GetLpfString()
                    Case CInt(eDataColIndex_Ch.nAve)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nAve", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nAve", Global_CI)
                        lblComment2.Text &= m_cConst.GetAveString()
                    Case CInt(eDataColIndex_Ch.nDTrgOnOff)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nDTrgOnOff", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nDTrgOnOff", Global_CI)
                    Case CInt(eDataColIndex_Ch.nDTrgType)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nDTrgType", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nDTrgType", Global_CI)
                        lblComment2.Text &= m_cConst.GetDTrgTypeString()
                    Case CInt(eDataColIndex_Ch.nDTrgLevel)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nDTrgLevel", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nDTrgLevel", Global_CI)
                    Case CInt(eDataColIndex_Ch.nDTrgLevelDra)
                        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nDTrgLevelDra", Global_CI)
                        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nDTrgLevelDra", Global_CI)
                    Case Else
                        SetComment_Null()
                End Select
            ElseIf objCtrl Is uMyGrid_ChOut Then
                ' The output grid has its own help keys, one for each data column of
                ' eDataColIndex_ChOut.
                Select Case nCol
                Case CInt(eDataColIndex_ChOut.nOutputRange)
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nOutputRange", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nOutputRange", Global_CI)
                    lblComment2.Text &= m_cConst.GetRangeString()
                Case CInt(eDataColIndex_ChOut.nOutputCal)
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nOutputCal", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nOutputCal", Global_CI)
                Case CInt(eDataColIndex_ChOut.nOutputCalDra)
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nOutputCalDra", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nOutputCalDra", Global_CI)
                Case CInt(eDataColIndex_ChOut.nOutputCalVolt)
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nOutputCalVolt", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nOutputCalVolt", Global_CI)
                Case CInt(eDataColIndex_ChOut.nOutputSense)
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nOutputSense", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nOutputSense", Global_CI)
                    lblComment2.Text &= m_cConst.GetSenseString()
                Case CInt(eDataColIndex_ChOut.nUpperOnOff)
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nUpperOnOff", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nUpperOnOff", Global_CI)
                Case CInt(eDataColIndex_ChOut.nUpperLevel)
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nUpperLevel", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nUpperLevel", Global_CI)
                Case CInt(eDataColIndex_ChOut.nUpperLevelDra)
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nUpperLevelDra", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nUpperLevelDra", Global_CI)
                Case CInt(eDataColIndex_ChOut.nLowerOnOff)
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nLowerOnOff", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nLowerOnOff", Global_CI)
                Case CInt(eDataColIndex_ChOut.nLowerLevel)
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nLowerLevel", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nLowerLevel", Global_CI)
                Case CInt(eDataColIndex_ChOut.nLowerLevelDra)
                    lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nLowerLevelDra", Global_CI)
                    lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nLowerLevelDra", Global_CI)
                Case Else
                    SetComment_Null()
                End Select
            Else
                SetComment_Null()
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Used when the pointer leaves a control or grid, for columns with no help, and at the end of
    ''' initialisation.
    ''' </summary>
    Private Sub SetComment_Null()
        lblComment1.Text = String.Empty
        lblComment2.Text = String.Empty
    End Sub


    Private Sub SetToolTipText(ByRef uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer)
        If uMyGrid Is uMyGrid_Ch Then
            Select Case nCol
                Case CInt(eDataColIndex_Ch.nOnOff)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nName)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nBv)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nCoeffA)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nCoeffB)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nDPoint)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nUnit)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nLpf)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nAve)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nDTrgOnOff)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nDTrgType)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nDTrgLevel)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_Ch.nDTrgLevelDra)
                    m_sToolTip = String.Empty
                Case Else
                    m_sToolTip = String.Empty
            End Select
        ElseIf uMyGrid Is uMyGrid_ChOut Then
            Select Case nCol
                Case CInt(eDataColIndex_ChOut.nOutputRange)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_ChOut.nOutputCal)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_ChOut.nOutputCalDra)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_ChOut.nOutputCalVolt)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_ChOut.nOutputSense)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_ChOut.nUpperOnOff)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_ChOut.nUpperLevel)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_ChOut.nUpperLevelDra)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_ChOut.nLowerOnOff)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_ChOut.nLowerLevel)
                    m_sToolTip = String.Empty
                Case CInt(eDataColIndex_ChOut.nLowerLevelDra)
                    m_sToolTip = String.Empty
                Case Else
                    m_sToolTip = String.Empty
            End Select
        Else
            m_sToolTip = String.Empty
        End If
    End Sub
    ''' <summary>
    ''' Validates one cell value, stores it in the channel condition and writes the result back into
    ''' the cell. Callers are Enter and Leave of the overlay text boxes and every pasted cell.
    ''' Invalid input never changes the stored value; s is reset so the cell shows what is stored.
    ''' nRow indexes m_cTempChConds from zero.
    ''' </summary>
    Private Sub InputCheck(ByVal uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String)
        ' Holds the index parsed by the Get...Number methods. The code treats a result outside the
        ' valid range, including a negative one, as no match.
        Dim nInput As Integer = 0
        Dim sngInput As Single
        Dim sInput As String = String.Empty
        ' A new checker for each call. Each of its checks returns 0 on success and writes the
        ' parsed value into its second argument, which the cases read only after that test.
        Dim cInputChecker As New MyUtility.clsInputCheck
        ' The channel is looked up before the grid is known, so nRow must be a valid channel index
        ' in either grid. Both grids have one row per channel.
        Dim cChCond As MyDraLibrary.clsDraChCond = m_cTempChConds.Item(nRow)

        ' Grids are told apart by reference. A grid that is neither one skips both Select blocks,
        ' and only the final SetText runs with s unchanged.
        If uMyGrid Is uMyGrid_Ch Then
            Select Case nCol
                Case CInt(eDataColIndex_Ch.nOnOff)
                    ' On/Off can change only on channels whose hardware flag is 1.
                    If cChCond.nHardOnOff = 1 Then
                        ' Input Check
                        nInput = m_cConst.GetOnOffNumber(s)
                        ' Only 0 and 1 are accepted. Any other text puts back the current On/Off
                        ' text before the cell is written.
                        If nInput < 0 OrElse nInput > 1 Then
                            ' Exception
                            s = m_cConst.GetOnOffString(cChCond.nOnOff)
                        Else
                            ' Update
                            cChCond.nOnOff = nInput
                            Dim uMyGrid2 As MyGrid.uctlMyGrid
                            uMyGrid2 = uMyGrid_Ch
                            ' The new colour is applied without the hardware flag. This is safe
                            ' because this branch runs only when nHardOnOff is 1.
                            SetGridForColor_ByOnOff(uMyGrid2, nRow, nCol, cChCond.nOnOff)
                            uMyGrid_Ch = uMyGrid2
                            ' Change
                            uMyGrid_ChOut.SetTextHeader(nRow, CInt(eDataColIndex_ChOut.nOutputCal), s)
                        End If
                    End If
                Case CInt(eDataColIndex_Ch.nName)
                    ' A name containing a comma is rejected and the previous name is shown again.
                    ' The unit text below has no such rule.
                    If cInputChecker.IsString(s, sInput) = 0 AndAlso sInput.IndexOf(","c) < 0 Then
                        ' Update
                        cChCond.sName = sInput
                    End If
                    ' Exception
                    s = cChCond.sName
                    ' Change
                    uMyGrid_ChOut.SetTextHeader(nRow, CInt(eHeaderColIndex_ChOut.nName), s)
                ' The Bv index must lie in 0 to GetBvCount - 1 of this channel's own constant
                ' table, which can differ per unit type.
                Case CInt(eDataColIndex_Ch.nBv)
                    ' Input Check
                    nInput = cChCond.cConstDra.GetBvNumber(s)
                    ' Example: with a table of four Bv entries, indices 0 to 3 pass and 4 is
                    ' rejected.
                    If nInput < 0 OrElse nInput > cChCond.cConstDra.GetBvCount - 1 Then
                        ' Exception
                        s = cChCond.cConstDra.GetBvString(cChCond.nBvNum)
                    Else
                        ' Update
                        cChCond.nBvNum = nInput
                        ' Bv feeds every derived value: coefficient for Bv, calibration, trigger
                        ' level, upper and lower limits. Keep this list equal to the nCoeffA case
                        ' here and in CondChange.
                        SetDraCoeffForBv(cChCond)
                        ' SetDraCal may rewrite sngCal as well as nCalDra and the voltage, so all
                        ' three calibration cells in the output grid are rewritten.
                        SetDraCal(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCal), cChCond.sngCal.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalDra), cChCond.nCalDra.ToString)

                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalVolt), GetString_CalVolt(cChCond.sngCalVolt))
                        ' Trigger, upper and lower conversions each take Bv. Each integer value is
                        ' recomputed and its cell rewritten, and the real levels are written back
                        ' beside them.
                        SetDraDataTrgLevel(cChCond)
                        uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevel), cChCond.sngDTrgLevel.ToString)
                        uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevelDra), cChCond.nDTrgLevelDra.ToString)

                        SetDraUpperLevel(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevel), cChCond.sngUpperLevel.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevelDra), cChCond.nUpperLevelDra.ToString)

                        SetDraLowerLevel(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevel), cChCond.sngLowerLevel.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevelDra), cChCond.nLowerLevelDra.ToString)

                    End If
                Case CInt(eDataColIndex_Ch.nCoeffA)
                    ' Accepted magnitudes lie between m_sngInputZeroNearLimit and
                    ' m_sngInputZeroFarLimit on either sign. Outside that, the old coefficient is
                    ' shown again.
                    If cInputChecker.RealCoeff(s, sngInput, m_sngInputZeroNearLimit, m_sngInputZeroFarLimit) = 0 Then
                        ' Update
                        cChCond.sngCoeffA = sngInput
                        ' CoeffA feeds the Bv coefficient, the calibration and all three levels,
                        ' the same chain as the Bv case above.
                        SetDraCoeffForBv(cChCond)
                        SetDraCal(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCal), cChCond.sngCal.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalDra), cChCond.nCalDra.ToString)

                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalVolt), GetString_CalVolt(cChCond.sngCalVolt))
                        SetDraDataTrgLevel(cChCond)
                        uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevel), cChCond.sngDTrgLevel.ToString)
                        uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevelDra), cChCond.nDTrgLevelDra.ToString)

                        SetDraUpperLevel(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevel), cChCond.sngUpperLevel.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevelDra), cChCond.nUpperLevelDra.ToString)

                        SetDraLowerLevel(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevel), cChCond.sngLowerLevel.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevelDra), cChCond.nLowerLevelDra.ToString)

                    End If
                    ' Written after the If, so the cell shows either the accepted coefficient or
                    ' the old one again. Typing "abc" leaves the previous value in the cell.
                    s = cChCond.sngCoeffA.ToString
                Case CInt(eDataColIndex_Ch.nCoeffB)
                    ' CoeffB does not enter the calibration, so only trigger, upper and lower
                    ' levels are recomputed.
                    If cInputChecker.RealOption(s, sngInput, m_sngInputZeroNearLimit, m_sngInputZeroFarLimit) = 0 Then
                        ' Update
                        cChCond.sngCoeffB = sngInput
                        SetDraDataTrgLevel(cChCond)
                        uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevel), cChCond.sngDTrgLevel.ToString)
                        uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevelDra), cChCond.nDTrgLevelDra.ToString)

                        SetDraUpperLevel(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevel), cChCond.sngUpperLevel.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevelDra), cChCond.nUpperLevelDra.ToString)

                        SetDraLowerLevel(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevel), cChCond.sngLowerLevel.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevelDra), cChCond.nLowerLevelDra.ToString)

                    End If
                    ' As with CoeffA, rejected text is replaced by the stored coefficient.
                    s = cChCond.sngCoeffB.ToString
                Case CInt(eDataColIndex_Ch.nDPoint)
                    ' Input Check
                    nInput = m_cConst.GetDPointNumber(s)
                    ' The bound 5 must match the double-click cycle of 6 and the menu loop 0 To 5.
                    If nInput < 0 OrElse nInput > 5 Then
                        ' Exception
                        s = m_cConst.GetDPointString(cChCond.nDPoint)
                    Else
                        ' Update
                        cChCond.nDPoint = nInput
                    End If
                Case CInt(eDataColIndex_Ch.nUnit)
                    ' Unlike the name, no character is refused here. A failed IsString keeps the
                    ' old unit.
                    If cInputChecker.IsString(s, sInput) = 0 Then
                        ' Update
                        cChCond.sUnit = sInput
                    End If
                    ' Exception
                    s = cChCond.sUnit
                Case CInt(eDataColIndex_Ch.nLpf)
                    ' Input Check
                    nInput = cChCond.cConstDra.GetLpfNumber(s)
                    ' The Lpf bound comes from the channel's own table, the same way as Bv.
                    If nInput < 0 OrElse nInput > cChCond.cConstDra.GetLpfCount - 1 Then
                        ' Exception
                        s = cChCond.cConstDra.GetLpfString(cChCond.nLpfNum)
                    Else
                        ' Update
                        cChCond.nLpfNum = nInput
                    End If
                Case CInt(eDataColIndex_Ch.nAve)
                    ' Input Check
                    nInput = m_cConst.GetAveNumber(s)
                    ' The bound 10 must match the double-click cycle of 11 and the menu loop 0 To
                    ' 10.
                    If nInput < 0 OrElse nInput > 10 Then
                        ' Exception
                        s = m_cConst.GetAveString(cChCond.nAveNum)
                    Else
                        ' Update
                        cChCond.nAveNum = nInput
                    End If
                Case CInt(eDataColIndex_Ch.nDTrgOnOff)
                    ' Input Check
                    nInput = m_cConst.GetOnOffNumber(s)
                    ' Trigger On/Off accepts 0 and 1 with no hardware check, unlike the channel
                    ' On/Off.
                    If nInput < 0 OrElse nInput > 1 Then
                        ' Exception
                        s = m_cConst.GetOnOffString(cChCond.nDTrgOnOff)
                    Else
                        ' Update
                        cChCond.nDTrgOnOff = nInput
                        ' Color of Grid 
                        Dim uMyGrid2 As MyGrid.uctlMyGrid
                        uMyGrid2 = uMyGrid_Ch
                        SetGridForColor_ByOnOff(uMyGrid2, nRow, nCol, cChCond.nDTrgOnOff)
                        uMyGrid_Ch = uMyGrid2
                    End If
                Case CInt(eDataColIndex_Ch.nDTrgType)
                    ' Input Check
                    nInput = m_cConst.GetDTrgTypeNumber(s)
                    ' The bound 2 must match the double-click cycle of 3 and the menu loop 0 To 2.
                    If nInput < 0 OrElse nInput > 2 Then
                        ' Exception
                        s = m_cConst.GetDTrgTypeString(cChCond.nDTrgTypeNum)
                    Else
                        ' Update
                        cChCond.nDTrgTypeNum = nInput
                        ' The trigger type changes only the integer level; the real level stays as
                        ' typed.
                        SetDraDataTrgLevel(cChCond)
                        uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevelDra), cChCond.nDTrgLevelDra.ToString)
                    End If
                Case CInt(eDataColIndex_Ch.nDTrgLevel)
                    ' Any real number passes here. Only the integer trigger level depends on it,
                    ' so only that cell is rewritten besides this one.
                    If cInputChecker.Real(s, sngInput) = 0 Then
                        ' Update
                        cChCond.sngDTrgLevel = sngInput
                        SetDraDataTrgLevel(cChCond)
                        uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevelDra), cChCond.nDTrgLevelDra.ToString)
                    End If
                    ' Exception
                    s = cChCond.sngDTrgLevel.ToString
                ' The integer level column is read-only; any typed or pasted text is replaced by
                ' the stored value.
                Case CInt(eDataColIndex_Ch.nDTrgLevelDra)
                    ' Exception
                    s = cChCond.nDTrgLevelDra.ToString
            End Select
            ' The overlay box is hidden after every check on this grid, including pasted cells,
            ' where it was never shown.
            txtInput_Ch.Visible = False

        ElseIf uMyGrid Is uMyGrid_ChOut Then
            Select Case nCol

                Case CInt(eDataColIndex_ChOut.nOutputRange)
                    ' Input Check
                    nInput = m_cConst.GetRangeNumber(s)
                    ' The bound 6 must match the double-click cycle of 7 and the menu loop 0 To 6.
                    If nInput < 0 OrElse nInput > 6 Then
                        ' Exception
                        s = m_cConst.GetRangeString(cChCond.nRangeNum)
                    Else
                        ' Update
                        cChCond.nRangeNum = nInput
                        ' Range feeds only the voltage step of SetDraCal, but the whole
                        ' calibration is recomputed and all three cells are rewritten.
                        SetDraCal(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCal), cChCond.sngCal.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalDra), cChCond.nCalDra.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalVolt), GetString_CalVolt(cChCond.sngCalVolt))

                    End If
                ' sngCal is stored before SetDraCal so the conversion uses the new value. The cell
                ' then shows the value recomputed from nCalDra, which can differ from the text
                ' typed.
                Case CInt(eDataColIndex_ChOut.nOutputCal)
                    ' Update
                    If cInputChecker.Real(s, sngInput) = 0 Then
                        cChCond.sngCal = sngInput
                        SetDraCal(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCal), cChCond.sngCal.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalDra), cChCond.nCalDra.ToString)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalVolt), GetString_CalVolt(cChCond.sngCalVolt))
                    End If
                    ' Exception
                    s = cChCond.sngCal.ToString

                ' Read-only like the other derived columns.
                Case CInt(eDataColIndex_ChOut.nOutputCalDra)
                    ' Exception
                    s = cChCond.nCalDra.ToString

                ' The voltage is derived. Any input is replaced by "----" or by the stored number,
                ' as GetString_CalVolt decides.
                Case CInt(eDataColIndex_ChOut.nOutputCalVolt)
                    ' Exception
                    s = GetString_CalVolt(cChCond.sngCalVolt)

                ' Sense must lie between GetSenceLimit(0) and GetSenceLimit(1). No other value in
                ' this form depends on it, so only this cell changes.
                Case CInt(eDataColIndex_ChOut.nOutputSense)
                    ' Update
                    If cInputChecker.Real(s, sngInput, m_cConst.GetSenceLimit(0), m_cConst.GetSenceLimit(1)) = 0 Then
                        cChCond.sngSense = sngInput
                    End If

                    ' Exception
                    s = cChCond.sngSense.ToString(m_cConst.GetSenseFormat)

                ' Like trigger On/Off, limit switches take 0 or 1 with no hardware check and then
                ' change colour.
                Case CInt(eDataColIndex_ChOut.nUpperOnOff)
                    ' Input Check
                    nInput = m_cConst.GetOnOffNumber(s)
                    If nInput < 0 OrElse nInput > 1 Then
                        ' Exception
                        s = m_cConst.GetOnOffString(cChCond.nUpperOnOff)
                    Else
                        ' Update
                        cChCond.nUpperOnOff = nInput
                        ' Color of Grid 
                        Dim uMyGrid2 As MyGrid.uctlMyGrid
                        uMyGrid2 = uMyGrid_ChOut
                        SetGridForColor_ByOnOff(uMyGrid2, nRow, nCol, cChCond.nUpperOnOff)
                        uMyGrid_ChOut = uMyGrid2
                    End If

                ' Only the integer upper level is recomputed. The real cell shows the stored value
                ' whether the input was taken or not.
                Case CInt(eDataColIndex_ChOut.nUpperLevel)
                    ' Update
                    If cInputChecker.Real(s, sngInput) = 0 Then
                        cChCond.sngUpperLevel = sngInput
                        SetDraUpperLevel(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevelDra), cChCond.nUpperLevelDra.ToString)
                    End If
                    ' Exception
                    s = cChCond.sngUpperLevel.ToString

                Case CInt(eDataColIndex_ChOut.nUpperLevelDra)
                    ' Exception
                    s = cChCond.nUpperLevelDra.ToString

                Case CInt(eDataColIndex_ChOut.nLowerOnOff)
                    ' Input Check
                    nInput = m_cConst.GetOnOffNumber(s)
                    If nInput < 0 OrElse nInput > 1 Then
                        ' Exception
                        s = m_cConst.GetOnOffString(cChCond.nLowerOnOff)
                    Else
                        ' Update
                        cChCond.nLowerOnOff = nInput
                        ' Color of Grid 
                        Dim uMyGrid2 As MyGrid.uctlMyGrid
                        uMyGrid2 = uMyGrid_ChOut
                        SetGridForColor_ByOnOff(uMyGrid2, nRow, nCol, cChCond.nLowerOnOff)
                        uMyGrid_ChOut = uMyGrid2

                    End If

                ' This mirrors the upper limit case and uses SetDraLowerLevel.
                Case CInt(eDataColIndex_ChOut.nLowerLevel)
                    ' Update
                    If cInputChecker.Real(s, sngInput) = 0 Then
                        cChCond.sngLowerLevel = sngInput
                        SetDraLowerLevel(cChCond)
                        uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevelDra), cChCond.nLowerLevelDra.ToString)
                    End If
                    ' Exception
                    s = cChCond.sngLowerLevel.ToString

                Case CInt(eDataColIndex_ChOut.nLowerLevelDra)
                    ' Exception
                    s = cChCond.nLowerLevelDra.ToString
            End Select

            ' Hidden for the same reason as txtInput_Ch above.
            txtInput_ChOut.Visible = False

        End If
        ' Runs for every column, so after this the cell always holds either the accepted value or
        ' the restored one.
        uMyGrid.SetText(nRow, nCol, s)

        cInputChecker = Nothing
    End Sub
    ''' <summary>
    ''' m_sToolTip is applied to every child control of the grid. The grid must have at least one
    ''' child control.
    ''' </summary>
    Private Sub SetToolTip(ByRef uMyGrid As MyGrid.uctlMyGrid)
        ' Skips the work when the text is already set, since this runs on every mouse move.
        If ToolTip.GetToolTip(uMyGrid.Controls.Item(0)) = m_sToolTip Then Return

        For Each objCtrl As System.Windows.Forms.Control In uMyGrid.Controls
            ToolTip.SetToolTip(objCtrl, m_sToolTip)
        Next
    End Sub
    Private Sub RemoveToolTip()
        For Each objCtrl As System.Windows.Forms.Control In Me.Controls
            ToolTip.RemoveAll()
        Next
    End Sub

#End Region

#Region "Ctrl"
    ''' <summary>
    ''' Close requests while units are still being set up are refused. While monitoring runs, a
    ''' close request is turned into a cancel of monitoring, and the form closes itself once every
    ''' process has ended.
    ''' </summary>
    Private Sub frmCal_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Close() called from code also arrives as UserClosing. This is why End_Moni_SetForm and
        ' End_SetDra_SetForm, and the Ok and Cancel buttons, pass only once the counter below is
        ' zero and the monitoring flag is False.
        Select Case e.CloseReason
            Case CloseReason.UserClosing
                ' This counter is above zero while units are still taking settings during
                ' monitoring. SetDraBegin sets it to the unit count, and each SetDraEnd lowers it
                ' by one.
                If m_nProcessCount_SetDra <> 0 Then
                    e.Cancel = True
                ElseIf m_blnProcess_SetDraAndMoni = True Then
                    ' Moni sees the running flag and calls Cancel_Moni, so the close happens later
                    ' from End_Moni_SetForm.
                    e.Cancel = True
                    Moni()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' The owner must be an mdiMain; later steps call into it without a check.
    ''' </summary>
    Private Sub frmMeasCond_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        m_fOwner = CType(Owner, mdiMain)
        ' The dialog edits a copy; m_cDraConds stays unchanged until Ok commits.
        m_cTempDraConds.CopyProperties_WithoutIfCond_DraCondCreate(m_cDraConds)
        ' The grid rows are the items of m_cTempChConds in order, across all units.
        m_cTempDraConds.GetDraChConds(m_cTempChConds)

        ' Const
        For Each c As clsDraCond In m_cTempDraConds.GetValueList
            Select Case c.cInfoCond.sType
                Case "DRA-162B"
                    For Each cChCond As clsDraChCond In c.cDraChConds.GetValueList
                        cChCond.cConstDra = m_cConstDra162B
                    Next
                Case "DRA-101C"
                    For Each cChCond As clsDraChCond In c.cDraChConds.GetValueList
                        cChCond.cConstDra = m_cConstDra101
                    Next
                Case "DRA-107A"
                    For Each cChCond As clsDraChCond In c.cDraChConds.GetValueList
                        cChCond.cConstDra = m_cConstDra107
                    Next
            End Select
        Next


        ' Only the first unit's type picks m_cConst. It must be one of these three types, because
        ' SetControlinForm and everything after use m_cConst without a check.
        Select Case m_cDraConds.ItemByKey(1).cInfoCond.sType
            Case "DRA-162B"
                m_cConst = m_cConstDra162B
            Case "DRA-101C"
                m_cConst = m_cConstDra101
            Case "DRA-107A"
                m_cConst = m_cConstDra107
        End Select


        ' Order matters: SetFormTitle clears the free-run label and InitSetControlinForm fills it;
        ' SetControlinForm builds the combo items that InitSetControlinForm then selects.
        SetFormTitle()
        SetControlinForm()
        InitSetControlinForm()
        ' The size is fixed here. Setting it raises Resize, and the layout handlers place the
        ' groups from the new client area.
        Me.Size = New System.Drawing.Size(800, 624)
        ' Centres on the owner with integer division: for an owner of 1024 x 768 at (0, 0), the
        ' dialog sits at (112, 72).
        Me.Location = New System.Drawing.Point(Owner.Left + (Owner.Width - Me.Width) \ 2, _
                                                Owner.Top + (Owner.Height - Me.Height) \ 2)
        ' Starts monitoring only when the main dialog was monitoring.
        Moni()
    End Sub
    ''' <summary>
    ''' Lays out the main blocks: grpMeas at a fixed place at the top, Cancel, Ok and the comment
    ''' box along the bottom, and grpCh filling the space between them.
    ''' </summary>
    Private Sub frmMeasCond_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        With grpMeas
            .Location = New System.Drawing.Point(4, 4)
            .Size = New System.Drawing.Size(780, 90)
        End With
        ' Order matters: Ok is placed from Cancel's width, the comment box from Ok's left edge,
        ' and the channel box from the comment box's top.
        With btnCancel
            ' Cancel sits 6 pixels from the right edge of the client area and 4 from the bottom.
            .Location = New System.Drawing.Point(Me.ClientRectangle.Width - (.Width + 6), Me.ClientRectangle.Height - (.Height + 4))
        End With
        With btnOk
            ' For a client width of 784 with 80-pixel buttons: Cancel at x 698, Ok at 784 - (80 +
            ' 4 + 80 + 6) = 614, comment box width 614 - 10 = 604.
            .Location = New System.Drawing.Point(Me.ClientRectangle.Width - (.Width + 4 + btnCancel.Width + 6), Me.ClientRectangle.Height - (.Height + 4))
        End With
        With grpComment
            ' The comment box keeps its designer height. Only its top and width are set, so it
            ' ends 4 pixels left of Ok.
            .Location = New System.Drawing.Point(6, Me.ClientRectangle.Height - (.Height + 4))
            .Width = btnOk.Left - 10

        End With
        With grpCh
            .Location = New System.Drawing.Point(4, grpMeas.Top + grpMeas.Height + 4)
            ' With grpMeas at top 4 and height 90 and the comment box at 523, the channel box
            ' spans from 98 with height 523 - 102 = 421.
            .Size = New System.Drawing.Size(Me.ClientRectangle.Width - (.Left + 4), grpComment.Top - (.Top + 4))
        End With

    End Sub
    ''' <summary>
    ''' Three rows at y offsets 16, 40 and 64. Labels sit 4 pixels below their input controls so
    ''' their text lines up, and the columns start at x 20, 120 and 248.
    ''' </summary>
    Private Sub grpMeas_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpMeas.Resize
        Dim nTopAdd As Integer = 16
        With lblSampleClockTitle
            .Location = New System.Drawing.Point(20, 4 + nTopAdd)
        End With
        With uSampleClock
            .Location = New System.Drawing.Point(120, 0 + nTopAdd)
        End With
        With lblSampleClockUnit
            .Location = New System.Drawing.Point(248, 4 + nTopAdd)
        End With

        nTopAdd = 40

        With lblMemoryTitle
            .Location = New System.Drawing.Point(20, 4 + nTopAdd)
        End With

        With txtMemory
            .Location = New System.Drawing.Point(120, 0 + nTopAdd)
        End With
        With lblMemoryUnit
            .Location = New System.Drawing.Point(248, 4 + nTopAdd)
        End With

        With lblMeasTime
            .Location = New System.Drawing.Point(308, 4 + nTopAdd)
        End With

        nTopAdd = 64

        With lblPreMemoryTitle
            .Location = New System.Drawing.Point(20, 4 + nTopAdd)
        End With

        With txtPreMemory
            .Location = New System.Drawing.Point(120, 0 + nTopAdd)
        End With
        With lblPreMemoryUnit
            .Location = New System.Drawing.Point(248, 4 + nTopAdd)
        End With


        ' Reset to 16 so the free-run box lines up with the first row.
        nTopAdd = 16

        With Me.grpFreeRun
            ' The free-run box stays 10 pixels from the right edge of grpMeas whatever its width.
            .Location = New System.Drawing.Point(grpMeas.Width - (.Width + 10), 4 + nTopAdd)
        End With

    End Sub

    ''' <summary>
    ''' Each container fills its parent in turn: grpCh sizes tabCh, each tab page sizes its panel,
    ''' and each panel sizes its grid. The Resize that these size changes raise carries a window
    ''' resize down to both grids.
    ''' </summary>
    Private Sub grpCh_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpCh.Resize
        With tabCh
            .Location = New System.Drawing.Point(4, 16)
            .Size = New System.Drawing.Size(grpCh.ClientRectangle.Width - (.Left + 4), grpCh.ClientRectangle.Height - (.Top + 4))
        End With
    End Sub
    Private Sub tabChPage1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabChPage1.Resize
        With pnlCh
            .Location = New System.Drawing.Point(0, 0)
            .Size = New System.Drawing.Size(tabChPage1.ClientRectangle.Width - (.Left + 0), tabChPage1.ClientRectangle.Height - (.Top + 0))
        End With
    End Sub

    Private Sub tabChPage2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles tabChPage2.Resize
        With pnlChOut
            .Location = New System.Drawing.Point(0, 0)
            .Size = New System.Drawing.Size(tabChPage2.ClientRectangle.Width - (.Left + 0), tabChPage2.ClientRectangle.Height - (.Top + 0))
        End With
    End Sub

    ''' <summary>
    ''' The grid fills the whole panel, so its scroll bars take over once the columns are wider than
    ''' the page.
    ''' </summary>
    Private Sub pnlCh_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlCh.Resize
        With uMyGrid_Ch
            .Location = New System.Drawing.Point(0, 0)
            .Size = New System.Drawing.Size(pnlCh.ClientRectangle.Width, pnlCh.ClientRectangle.Height)
        End With
    End Sub

    Private Sub pnlChOut_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlChOut.Resize
        With uMyGrid_ChOut
            .Location = New System.Drawing.Point(0, 0)
            .Size = New System.Drawing.Size(pnlChOut.ClientRectangle.Width, pnlChOut.ClientRectangle.Height)
        End With
    End Sub

    ''' <summary>
    ''' Two help lines, each 20 pixels tall, stacked and inset 4 pixels on each side of the box.
    ''' </summary>
    Private Sub grpComment_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpComment.Resize
        With lblComment1
            .Location = New System.Drawing.Point(4, 16)
            .Size = New System.Drawing.Size(grpComment.ClientRectangle.Width - 8, 20)
        End With
        With lblComment2
            .Location = New System.Drawing.Point(4, lblComment1.Top + lblComment1.Height)
            .Size = New System.Drawing.Size(grpComment.ClientRectangle.Width - 8, 20)
        End With

    End Sub
#End Region
#Region "uMyGrid Ch"
    ''' <summary>
    ''' The grid passes the cell's row, column and rectangle. The rectangle becomes the bounds of
    ''' the overlay box.
    ''' </summary>
    Private Sub uMyGrid_evtDoubleClick(ByVal Sender As System.Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle) Handles uMyGrid_Ch.evtDoubleClick
        uMyGrid_DoubleClick(nRow, nCol, rectI)
    End Sub

    Private Sub uMyGrid_evtKeyDown(ByVal Sender As System.Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle, ByVal e As System.Windows.Forms.KeyEventArgs) Handles uMyGrid_Ch.evtKeyDown
        ' Space acts like a double click; Tab leaves the editor as it is; any other key hides it.
        If e.KeyCode = Windows.Forms.Keys.Space Then
            uMyGrid_DoubleClick(nRow, nCol, rectI)
        ElseIf e.KeyCode = Windows.Forms.Keys.Tab Then
        Else
            txtInput_Ch.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Enumerated columns move to their next value in place and are shown again through CondChange.
    ''' Text and number columns set bInput to open the editor. Other columns, such as nDTrgLevelDra,
    ''' do nothing.
    ''' </summary>
    Private Sub uMyGrid_DoubleClick(ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle)
        Dim bInput As Boolean = False
        Dim nInput As Integer
        Dim cChCond As MyDraLibrary.clsDraChCond = m_cTempChConds.Item(nRow)

        Select Case nCol
            Case CInt(eDataColIndex_Ch.nOnOff)
                If cChCond.nHardOnOff = 1 Then
                    ' OnOff
                    Math.DivRem(cChCond.nOnOff + 1, 2, nInput)
                    cChCond.nOnOff = nInput
                    ' CondChange shows the new text and colour and copies the text into the output
                    ' grid's header.
                    CondChange(uMyGrid_Ch, nRow, nCol, cChCond)
                    uMyGrid_Ch.Refresh()
                End If
            Case CInt(eDataColIndex_Ch.nName)
                bInput = True
            Case CInt(eDataColIndex_Ch.nBv)
                ' Cycles through this channel's Bv table: with 4 entries, index 3 goes back to 0.
                ' GetBvCount must be above zero, as DivRem by zero throws.
                Math.DivRem(cChCond.nBvNum + 1, cChCond.cConstDra.GetBvCount, nInput)
                cChCond.nBvNum = nInput
                CondChange(uMyGrid_Ch, nRow, nCol, cChCond)
                uMyGrid_Ch.Refresh()
            Case CInt(eDataColIndex_Ch.nCoeffA)
                bInput = True
            Case CInt(eDataColIndex_Ch.nCoeffB)
                bInput = True
            Case CInt(eDataColIndex_Ch.nDPoint)
                ' DPoint cycles 0 to 5, the same range that InputCheck accepts and the menu lists.
                Math.DivRem(cChCond.nDPoint + 1, 6, nInput)
                cChCond.nDPoint = nInput
                CondChange(uMyGrid_Ch, nRow, nCol, cChCond)
                uMyGrid_Ch.Refresh()
            Case CInt(eDataColIndex_Ch.nUnit)
                bInput = True
            Case CInt(eDataColIndex_Ch.nLpf)
                ' Lpf cycles through this channel's own table. GetLpfCount must be above zero, for
                ' the same reason as Bv.
                Math.DivRem(cChCond.nLpfNum + 1, cChCond.cConstDra.GetLpfCount, nInput)
                cChCond.nLpfNum = nInput
                CondChange(uMyGrid_Ch, nRow, nCol, cChCond)
                uMyGrid_Ch.Refresh()
            Case CInt(eDataColIndex_Ch.nAve)
                ' Example: nAveNum 10 gives 11 mod 11 = 0.
                Math.DivRem(cChCond.nAveNum + 1, 11, nInput)
                cChCond.nAveNum = nInput
                CondChange(uMyGrid_Ch, nRow, nCol, cChCond)
                uMyGrid_Ch.Refresh()
            Case CInt(eDataColIndex_Ch.nDTrgOnOff)
                ' Trigger On/Off toggles like the channel On/Off, but with no hardware check.
                Math.DivRem(cChCond.nDTrgOnOff + 1, 2, nInput)
                cChCond.nDTrgOnOff = nInput
                CondChange(uMyGrid_Ch, nRow, nCol, cChCond)
                uMyGrid_Ch.Refresh()
            Case CInt(eDataColIndex_Ch.nDTrgType)
                ' Trigger type cycles 0, 1, 2 and back to 0. CondChange then recomputes the
                ' integer trigger level.
                Math.DivRem(cChCond.nDTrgTypeNum + 1, 3, nInput)
                cChCond.nDTrgTypeNum = nInput
                CondChange(uMyGrid_Ch, nRow, nCol, cChCond)
                uMyGrid_Ch.Refresh()
            Case CInt(eDataColIndex_Ch.nDTrgLevel)
                bInput = True
        End Select

        ' Text columns open the overlay box on the cell rectangle with the cell's current text. It
        ' is hidden first so the move and text change happen while it is not shown.
        If bInput = True Then
            With txtInput_Ch
                .Visible = False
                .Bounds = rectI
                .Text = uMyGrid_Ch.GetText(nRow, nCol)
                .Visible = True
                .BringToFront()
                .Focus()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Any press in the grid hides the editor and attaches the shared menu to this grid, so its
    ''' next popup has this grid as SourceControl.
    ''' </summary>
    Private Sub uMyGrid_evtMouseDown(ByVal Sender As System.Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uMyGrid_Ch.evtMouseDown
        uMyGrid_Ch.ContextMenu = m_cCMenu
        txtInput_Ch.Visible = False
    End Sub

    ''' <summary>
    ''' A negative row or column means the pointer is not over a data cell, and the tooltips are
    ''' removed. SetComment runs in both cases and clears the help for columns that have none.
    ''' </summary>
    Private Sub uMyGrid_evtMouseMove(ByVal Sender As System.Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uMyGrid_Ch.evtMouseMove
        If nRow < 0 OrElse nCol < 0 Then
            RemoveToolTip()
        Else
            SetToolTipText(uMyGrid_Ch, nRow, nCol)
            SetToolTip(uMyGrid_Ch)
        End If

        SetComment(CType(uMyGrid_Ch, System.Windows.Forms.Control), nRow, nCol)
    End Sub

    ''' <summary>
    ''' The overlay box's bounds came from a cell rectangle, which no longer holds after a scroll, a
    ''' splitter drag or a resize. Each of these handlers therefore hides the box rather than leave
    ''' it over the wrong cell.
    ''' </summary>
    Private Sub uMyGrid_evtScroll(ByVal Sender As System.Object) Handles uMyGrid_Ch.evtScroll
        txtInput_Ch.Visible = False
    End Sub
    Private Sub uMyGrid_evtSplitMouseDown(ByVal sender As System.Object) Handles uMyGrid_Ch.evtSplitMouseDown
        txtInput_Ch.Visible = False
    End Sub

    ''' <summary>
    ''' When the grid gets focus back, for example after Enter in the box, the box is hidden.
    ''' </summary>
    Private Sub uMyGrid_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uMyGrid_Ch.GotFocus
        txtInput_Ch.Visible = False
    End Sub

    ''' <summary>
    ''' Leaving the grid clears the help lines that the mouse move put there.
    ''' </summary>
    Private Sub uMyGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles uMyGrid_Ch.Leave
        SetComment_Null()
    End Sub

    Private Sub uMyGrid_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uMyGrid_Ch.Resize
        txtInput_Ch.Visible = False
    End Sub

    Private Sub txtInput_Ch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInput_Ch.KeyPress
        ' Enter commits and gives focus back to the grid. Leave may run InputCheck again with the
        ' same text, so a repeat must give the same result.
        If e.KeyChar = m_chrCR Then
            e.Handled = True
            InputCheck(uMyGrid_Ch, uMyGrid_Ch.nRow, uMyGrid_Ch.nCol, txtInput_Ch.Text)
            uMyGrid_Ch.Focus()
        ElseIf e.KeyChar = m_chrESC Then
            ' Esc is only swallowed; the text is not discarded and is still checked when the box
            ' loses focus.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Leaving the overlay box commits whatever it holds, so clicking elsewhere counts as
    ''' confirming.
    ''' </summary>
    Private Sub txtInput_Ch_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInput_Ch.Leave
        InputCheck(uMyGrid_Ch, uMyGrid_Ch.nRow, uMyGrid_Ch.nCol, txtInput_Ch.Text)
    End Sub
#End Region
#Region "uMyGrid ChOut"
    ''' <summary>
    ''' Same event pattern as the channel grid, with txtInput_ChOut as the overlay box.
    ''' </summary>
    Private Sub uMyGrid_ChOut_evtDoubleClick(ByVal Sender As System.Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle) Handles uMyGrid_ChOut.evtDoubleClick
        uMyGrid_ChOut_DoubleClick(nRow, nCol, rectI)
    End Sub

    Private Sub uMyGrid_ChOut_evtKeyDown(ByVal Sender As System.Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle, ByVal e As System.Windows.Forms.KeyEventArgs) Handles uMyGrid_ChOut.evtKeyDown
        If e.KeyCode = Windows.Forms.Keys.Space Then
            uMyGrid_ChOut_DoubleClick(nRow, nCol, rectI)
        ElseIf e.KeyCode = Windows.Forms.Keys.Tab Then
        Else
            txtInput_ChOut.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Range and the two limit switches cycle. Calibration, sense and the two levels open the
    ''' editor. The derived integer and voltage columns have empty cases, so a double click there
    ''' does nothing.
    ''' </summary>
    Private Sub uMyGrid_ChOut_DoubleClick(ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle)
        Dim bInput As Boolean = False
        Dim nInput As Integer
        Dim cChCond As MyDraLibrary.clsDraChCond = m_cTempChConds.Item(nRow)

        Select Case nCol
            Case CInt(eDataColIndex_ChOut.nOutputRange)
                ' Range cycles 0 to 6; 6 goes back to 0.
                Math.DivRem(cChCond.nRangeNum + 1, 7, nInput)
                cChCond.nRangeNum = nInput
                CondChange(uMyGrid_ChOut, nRow, nCol, cChCond)
                uMyGrid_ChOut.Refresh()

            Case CInt(eDataColIndex_ChOut.nOutputCal)
                bInput = True
            Case CInt(eDataColIndex_ChOut.nOutputCalDra)

            Case CInt(eDataColIndex_ChOut.nOutputCalVolt)

            Case CInt(eDataColIndex_ChOut.nOutputSense)
                bInput = True

            Case CInt(eDataColIndex_ChOut.nUpperOnOff)
                ' Limit switches toggle between 0 and 1 with no hardware check.
                Math.DivRem(cChCond.nUpperOnOff + 1, 2, nInput)
                cChCond.nUpperOnOff = nInput
                CondChange(uMyGrid_ChOut, nRow, nCol, cChCond)
                uMyGrid_ChOut.Refresh()
            Case CInt(eDataColIndex_ChOut.nUpperLevel)
                bInput = True
            Case CInt(eDataColIndex_ChOut.nUpperLevelDra)

            Case CInt(eDataColIndex_ChOut.nLowerOnOff)
                Math.DivRem(cChCond.nLowerOnOff + 1, 2, nInput)
                cChCond.nLowerOnOff = nInput
                CondChange(uMyGrid_ChOut, nRow, nCol, cChCond)
                uMyGrid_ChOut.Refresh()
            Case CInt(eDataColIndex_ChOut.nLowerLevel)
                bInput = True
            Case CInt(eDataColIndex_ChOut.nLowerLevelDra)

        End Select


        If bInput = True Then
            With txtInput_ChOut
                .Visible = False
                .Bounds = rectI
                .Text = uMyGrid_ChOut.GetText(nRow, nCol)
                .Visible = True
                .BringToFront()
                .Focus()
            End With
        End If
    End Sub

    Private Sub uMyGrid_ChOut_evtMouseDown(ByVal Sender As System.Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uMyGrid_ChOut.evtMouseDown
        uMyGrid_ChOut.ContextMenu = m_cCMenu
        txtInput_ChOut.Visible = False
    End Sub

    ''' <summary>
    ''' Same tooltip and help handling as the channel grid, using the output grid's column numbers.
    ''' </summary>
    Private Sub uMyGrid_ChOut_evtMouseMove(ByVal Sender As System.Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uMyGrid_ChOut.evtMouseMove
        If nRow < 0 OrElse nCol < 0 Then
            RemoveToolTip()
        Else
            SetToolTipText(uMyGrid_ChOut, nRow, nCol)
            SetToolTip(uMyGrid_ChOut)
        End If

        SetComment(CType(uMyGrid_ChOut, System.Windows.Forms.Control), nRow, nCol)
    End Sub

    Private Sub uMyGrid_ChOut_evtScroll(ByVal Sender As System.Object) Handles uMyGrid_ChOut.evtScroll
        txtInput_ChOut.Visible = False
    End Sub
    Private Sub uMyGrid_ChOut_evtSplitMouseDown(ByVal sender As System.Object) Handles uMyGrid_ChOut.evtSplitMouseDown
        txtInput_ChOut.Visible = False
    End Sub

    Private Sub uMyGrid_ChOut_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uMyGrid_ChOut.GotFocus
        txtInput_ChOut.Visible = False
    End Sub

    Private Sub uMyGrid_ChOut_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles uMyGrid_ChOut.Leave
        SetComment_Null()
    End Sub

    Private Sub uMyGrid_ChOut_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles uMyGrid_ChOut.Resize
        txtInput_ChOut.Visible = False
    End Sub

    ''' <summary>
    ''' Same Enter and Esc handling as txtInput_Ch_KeyPress: Enter commits and returns focus to the
    ''' output grid, and Esc is only swallowed.
    ''' </summary>
    Private Sub txtInput_ChOut_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInput_ChOut.KeyPress
        If e.KeyChar = m_chrCR Then
            e.Handled = True
            InputCheck(uMyGrid_ChOut, uMyGrid_ChOut.nRow, uMyGrid_ChOut.nCol, txtInput_ChOut.Text)
            uMyGrid_ChOut.Focus()
        ElseIf e.KeyChar = m_chrESC Then
            e.Handled = True
        End If
    End Sub

    Private Sub txtInput_ChOut_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInput_ChOut.Leave
        InputCheck(uMyGrid_ChOut, uMyGrid_ChOut.nRow, uMyGrid_ChOut.nCol, txtInput_ChOut.Text)
    End Sub
#End Region
#Region "txtAny"
    ''' <summary>
    ''' Enter checks the box at once. Leaving checks it again, but by then the box holds the stored
    ''' value, which passes without change.
    ''' </summary>
    Private Sub txtAny_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPreMemory.KeyPress, txtMemory.KeyPress
        If e.KeyChar = m_chrCR Then
            e.Handled = True
            InputCheckTextBox(sender)
        End If
    End Sub

    Private Sub txtAny_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPreMemory.Leave, txtMemory.Leave
        InputCheckTextBox(sender)
    End Sub
    Private Sub InputCheckTextBox(ByVal sender As Object)
        Dim sInput As String = String.Empty
        Dim nInput As Integer
        ' CType requires a TextBox. Only the two memory boxes are wired to the handlers that call
        ' this.
        Dim txtCtrl As TextBox = CType(sender, TextBox)
        Dim cInputChecker As New MyUtility.clsInputCheck


        ' Memory accepts 1 to the unit's reported maximum, or the table maximum when none is
        ' reported. It is applied only when it stays above pre-memory. Example: with pre-memory
        ' 200, typing 150 passes the range check but the box reverts to the old memory.
        If sender Is txtMemory Then
            Dim nMax As Integer
            If m_cDraConds.ItemByKey(1).cCommonCond.nMaxMemory > 0 Then
                nMax = m_cDraConds.ItemByKey(1).cCommonCond.nMaxMemory
            Else
                nMax = m_cConst.GetMaxMemory
            End If

            If cInputChecker.Integer32(txtCtrl.Text, nInput, _
                                       1, nMax) = 0 Then
                ' An unchanged value skips the pre-memory test and the label refresh.
                If m_cTempDraConds.ItemByKey(1).cCommonCond.nMemory <> nInput Then

                    If nInput > m_cTempDraConds.ItemByKey(1).cCommonCond.nPreMemory Then
                        m_cTempDraConds.ItemByKey(1).cCommonCond.nMemory = nInput
                        SetLabelText_MeasTime()

                    End If
                End If
            End If
            ' The box always ends showing the stored memory, whether the input was taken or not.
            txtCtrl.Text = m_cTempDraConds.ItemByKey(1).cCommonCond.nMemory.ToString

        ElseIf sender Is txtPreMemory Then
            ' Pre-memory must stay below memory: with memory 250 the accepted range is 0 to 249,
            ' and 300 is rejected.
            If cInputChecker.Integer32(txtCtrl.Text, nInput, _
                                       0, m_cTempDraConds.ItemByKey(1).cCommonCond.nMemory - 1) = 0 Then
                ' Equal values are skipped. No label is refreshed after a pre-memory change.
                If m_cTempDraConds.ItemByKey(1).cCommonCond.nPreMemory <> nInput Then
                    m_cTempDraConds.ItemByKey(1).cCommonCond.nPreMemory = nInput
                End If
            End If
            ' The box shows the stored pre-memory, so rejected text disappears at once.
            txtCtrl.Text = m_cTempDraConds.ItemByKey(1).cCommonCond.nPreMemory.ToString
        End If

        cInputChecker = Nothing
    End Sub
#End Region

    ''' <summary>
    ''' Leaving any of these controls clears the help. Moving over them shows it again through
    ''' SetComment, with row and column -1 because they are not grid cells.
    ''' </summary>
    Private Sub ctrl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.MouseLeave, txtPreMemory.MouseLeave, cboFreeRunMemory.MouseLeave, txtMemory.MouseLeave, uSampleClock.MouseLeave
        SetComment_Null()
    End Sub

    Private Sub ctrl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnOk.MouseMove, txtPreMemory.MouseMove, cboFreeRunMemory.MouseMove, txtMemory.MouseMove, uSampleClock.MouseMove
        SetComment(CType(sender, System.Windows.Forms.Control), -1, -1)
    End Sub

    '20200114start
    Private Sub uSampleClock_evtGotFocus(ByVal sender As Object) Handles uSampleClock.evtGotFocus
        ' Giving the sample clock focus shows the same help as hovering over it, so keyboard users
        ' see it too.
        SetComment(CType(Me.uSampleClock, System.Windows.Forms.Control), -1, -1)
    End Sub

    Private Sub uSampleClock_evtMouseMove(ByVal sender As Object) Handles uSampleClock.evtMouseMove
        SetComment(CType(Me.uSampleClock, System.Windows.Forms.Control), -1, -1)
    End Sub

    Private Sub uSampleClock_evtValueChange(ByVal sender As Object) Handles uSampleClock.evtValueChange
        ' Single.Parse uses the current culture and throws on text that is not a number. Both time
        ' labels depend on the clock, so both are refreshed.
        m_cTempDraConds.ItemByKey(1).cCommonCond.sngSampleClockMilliSec = Single.Parse(uSampleClock.sText)
        ' Both labels read the sample clock, so both are refreshed.
        SetLabelText_MeasTime()
        SetLabelText_FreeRunMeasTime()
    End Sub
    '20200114end
    Private Sub cboAny_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboFreeRunMemory.KeyDown
        If e.KeyCode = Windows.Forms.Keys.Space Then
            With CType(sender, ComboBox)

                ' Space moves to the next item and wraps: with 5 items, index 4 goes to 0, and -1
                ' goes to 0. The ByRef property is written back after the call. Items.Count must
                ' be above zero.
                Math.DivRem(.SelectedIndex + 1, .Items.Count, .SelectedIndex)
            End With
        End If
    End Sub

    Private Sub cboAny_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboFreeRunMemory.SelectedIndexChanged
        ' During InitSetControlinForm the flag is False, so setting the initial selection does not
        ' write back into the conditions.
        If m_blnInitSetControlinForm = True Then
            With CType(sender, ComboBox)
                If sender Is cboFreeRunMemory Then
                    ' Integer.Parse needs every item text from GetFreeRunMemoryString to be a
                    ' plain integer; otherwise it throws.
                    m_cTempDraConds.ItemByKey(1).cCommonCond.nFreeRunMemory = Integer.Parse(.Text)
                    ' The free-run label reads the first unit's free-run memory, so it follows the
                    ' new value.
                    SetLabelText_FreeRunMeasTime()
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' The menu handlers call CondChange through this delegate. Calling a delegate is synchronous,
    ''' the same as calling CondChange directly.
    ''' </summary>
    Private Delegate Sub CondChangeDelegate(ByVal uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal c As clsDraChCond)
    ''' <summary>
    ''' Shows one changed value and every value derived from it. Dependencies: Bv and CoeffA feed
    ''' calibration, trigger, upper and lower; CoeffB feeds trigger, upper and lower; range feeds
    ''' calibration only. InputCheck follows the same lists.
    ''' </summary>
    Private Sub CondChange(ByVal uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal c As clsDraChCond)
        ' Unlike InputCheck, this checks nothing. Each caller has already stored the new value in
        ' c, and this only shows it and the values derived from it.
        If uMyGrid Is uMyGrid_Ch Then
            Select Case nCol
                Case CInt(eDataColIndex_Ch.nOnOff)
                    ' Rows with a hardware flag other than 1 are not redrawn. Double click and the
                    ' On/Off menu do not change those rows either.
                    If c.nHardOnOff = 1 Then
                        uMyGrid_Ch.SetText(nRow, nCol, m_cConst.GetOnOffString(c.nOnOff))
                        Dim uMyGrid2 As MyGrid.uctlMyGrid
                        uMyGrid2 = uMyGrid_Ch
                        SetGridForColor_ByOnOff(uMyGrid2, nRow, nCol, c.nOnOff)
                        uMyGrid_Ch = uMyGrid2
                        ' Change
                        uMyGrid_ChOut.SetTextHeader(nRow, CInt(eHeaderColIndex_ChOut.nOnOff), m_cConst.GetOnOffString(c.nOnOff))

                    End If
                Case CInt(eDataColIndex_Ch.nName)
                    uMyGrid_Ch.SetText(nRow, nCol, c.sName)
                    ' Change
                    uMyGrid_ChOut.SetTextHeader(nRow, CInt(eHeaderColIndex_ChOut.nName), c.sName)
                Case CInt(eDataColIndex_Ch.nBv)
                    uMyGrid_Ch.SetText(nRow, nCol, c.cConstDra.GetBvString(c.nBvNum))
                    SetDraCoeffForBv(c)
                    SetDraCal(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCal), c.sngCal.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalDra), c.nCalDra.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalVolt), GetString_CalVolt(c.sngCalVolt))
                    SetDraDataTrgLevel(c)
                    uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevel), c.sngDTrgLevel.ToString)
                    uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevelDra), c.nDTrgLevelDra.ToString)
                    SetDraUpperLevel(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevel), c.sngUpperLevel.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevelDra), c.nUpperLevelDra.ToString)
                    SetDraLowerLevel(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevel), c.sngLowerLevel.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevelDra), c.nLowerLevelDra.ToString)

                Case CInt(eDataColIndex_Ch.nCoeffA)
                    uMyGrid_Ch.SetText(nRow, nCol, c.sngCoeffA.ToString)
                    SetDraCoeffForBv(c)
                    SetDraCal(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCal), c.sngCal.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalDra), c.nCalDra.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalVolt), GetString_CalVolt(c.sngCalVolt))
                    SetDraDataTrgLevel(c)
                    uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevel), c.sngDTrgLevel.ToString)
                    uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevelDra), c.nDTrgLevelDra.ToString)
                    SetDraUpperLevel(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevel), c.sngUpperLevel.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevelDra), c.nUpperLevelDra.ToString)
                    SetDraLowerLevel(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevel), c.sngLowerLevel.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevelDra), c.nLowerLevelDra.ToString)

                Case CInt(eDataColIndex_Ch.nCoeffB)
                    uMyGrid_Ch.SetText(nRow, nCol, c.sngCoeffB.ToString)
                    SetDraDataTrgLevel(c)
                    uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevel), c.sngDTrgLevel.ToString)
                    uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevelDra), c.nDTrgLevelDra.ToString)
                    SetDraUpperLevel(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevel), c.sngUpperLevel.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevelDra), c.nUpperLevelDra.ToString)
                    SetDraLowerLevel(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevel), c.sngLowerLevel.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevelDra), c.nLowerLevelDra.ToString)

                ' DPoint, unit, Lpf and Ave affect no other value in this form, so only their own
                ' cell changes.
                Case CInt(eDataColIndex_Ch.nDPoint)
                    uMyGrid_Ch.SetText(nRow, nCol, m_cConst.GetDPointString(c.nDPoint))
                Case CInt(eDataColIndex_Ch.nUnit)
                    uMyGrid_Ch.SetText(nRow, nCol, c.sUnit)
                Case CInt(eDataColIndex_Ch.nLpf)
                    uMyGrid_Ch.SetText(nRow, nCol, c.cConstDra.GetLpfString(c.nLpfNum))
                Case CInt(eDataColIndex_Ch.nAve)
                    uMyGrid_Ch.SetText(nRow, nCol, m_cConst.GetAveString(c.nAveNum))
                Case CInt(eDataColIndex_Ch.nDTrgOnOff)
                    uMyGrid_Ch.SetText(nRow, nCol, m_cConst.GetOnOffString(c.nDTrgOnOff))
                    Dim uMyGrid2 As MyGrid.uctlMyGrid
                    uMyGrid2 = uMyGrid_Ch
                    SetGridForColor_ByOnOff(uMyGrid2, nRow, nCol, c.nDTrgOnOff)
                    uMyGrid_Ch = uMyGrid2
                Case CInt(eDataColIndex_Ch.nDTrgType)
                    uMyGrid_Ch.SetText(nRow, nCol, m_cConst.GetDTrgTypeString(c.nDTrgTypeNum))
                    SetDraDataTrgLevel(c)
                    uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevel), c.sngDTrgLevel.ToString)
                    uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevelDra), c.nDTrgLevelDra.ToString)
                Case CInt(eDataColIndex_Ch.nDTrgLevel)
                    uMyGrid_Ch.SetText(nRow, nCol, c.sngDTrgLevel.ToString)
                    SetDraDataTrgLevel(c)
                    uMyGrid_Ch.SetText(nRow, CInt(eDataColIndex_Ch.nDTrgLevelDra), c.nDTrgLevelDra.ToString)
            End Select
        ElseIf uMyGrid Is uMyGrid_ChOut Then
            Select Case nCol

                Case CInt(eDataColIndex_ChOut.nOutputRange)
                    uMyGrid_ChOut.SetText(nRow, nCol, m_cConst.GetRangeString(c.nRangeNum))
                    SetDraCal(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCal), c.sngCal.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalDra), c.nCalDra.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalVolt), GetString_CalVolt(c.sngCalVolt))
                ' sngCal is shown, run through SetDraCal, then shown again, so the cell ends on
                ' the value after the conversion round trip.
                Case CInt(eDataColIndex_ChOut.nOutputCal)
                    uMyGrid_ChOut.SetText(nRow, nCol, c.sngCal.ToString)
                    SetDraCal(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCal), c.sngCal.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalDra), c.nCalDra.ToString)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nOutputCalVolt), GetString_CalVolt(c.sngCalVolt))

                Case CInt(eDataColIndex_ChOut.nOutputSense)
                    uMyGrid_ChOut.SetText(nRow, nCol, c.sngSense.ToString(m_cConst.GetSenseFormat))
                Case CInt(eDataColIndex_ChOut.nUpperOnOff)
                    uMyGrid_ChOut.SetText(nRow, nCol, m_cConst.GetOnOffString(c.nUpperOnOff))
                    Dim uMyGrid2 As MyGrid.uctlMyGrid
                    uMyGrid2 = uMyGrid_ChOut
                    SetGridForColor_ByOnOff(uMyGrid2, nRow, nCol, c.nUpperOnOff)
                    uMyGrid_ChOut = uMyGrid2
                Case CInt(eDataColIndex_ChOut.nUpperLevel)
                    uMyGrid_ChOut.SetText(nRow, nCol, c.sngUpperLevel.ToString)
                    SetDraUpperLevel(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nUpperLevelDra), c.nUpperLevelDra.ToString)
                Case CInt(eDataColIndex_ChOut.nUpperLevelDra)

                Case CInt(eDataColIndex_ChOut.nLowerOnOff)
                    uMyGrid_ChOut.SetText(nRow, nCol, m_cConst.GetOnOffString(c.nLowerOnOff))
                    Dim uMyGrid2 As MyGrid.uctlMyGrid
                    uMyGrid2 = uMyGrid_ChOut
                    SetGridForColor_ByOnOff(uMyGrid2, nRow, nCol, c.nLowerOnOff)
                    uMyGrid_ChOut = uMyGrid2
                Case CInt(eDataColIndex_ChOut.nLowerLevel)
                    uMyGrid_ChOut.SetText(nRow, nCol, c.sngLowerLevel.ToString)
                    SetDraLowerLevel(c)
                    uMyGrid_ChOut.SetText(nRow, CInt(eDataColIndex_ChOut.nLowerLevelDra), c.nLowerLevelDra.ToString)

                Case CInt(eDataColIndex_ChOut.nLowerLevelDra)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Ok has three outcomes. With nothing changed it closes at once. With no channel on it shows a
    ''' warning and keeps the dialog. Otherwise it commits, either now or through the monitor
    ''' processes.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        ' Nothing changed against the stored conditions, so the dialog closes without sending
        ' anything to the units.
        If CheckCond() = 0 Then
            Me.Close()
            Return
        End If
        Dim nStopCount As Integer = 0
        ' SetOnOffArray is rebuilt on the working copy before GetCount_OnOff reads it. The sum
        ' covers every unit, so one channel on anywhere is enough.
        For Each cDraCond As clsDraCond In m_cTempDraConds.GetValueList
            cDraCond.cDraChConds.SetOnOffArray()
            nStopCount += cDraCond.cDraChConds.GetCount_OnOff
        Next
        ' With no channel on in any unit, the dialog stays open and enabled, and nothing is
        ' committed.
        If nStopCount = 0 Then
            MessageBox.Show(m_cLocRM.GetString("S030", Global_CI), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return
        End If
        ' The form is disabled from here on. End_Moni_SetForm, End_SetDra_SetForm or the branch
        ' for a unit that is not connected enables it again before closing.
        Me.Enabled = False
        SetCursor(Cursors.WaitCursor)
        ' While monitoring runs, nothing is committed here. Each monitor process is only flagged,
        ' and SetDraBegin, hooked to their evtSetDraBegin, does the commit later. The form stays
        ' disabled until it closes.
        If m_blnMoni_MainDlg = True Then
            For i As Integer = 0 To m_cProcess_SetDraAndMoni.Length - 1
                m_cProcess_SetDraAndMoni(i).nFlagSetDra = 1
            Next
        Else
            ' Edits live only in m_cTempDraConds and m_cTempChConds until this copies them into
            ' m_cDraConds. Everything below works on m_cDraConds.
            SetCond()
            ' Runs over the stored units after SetCond. The working copy is not read again in this
            ' branch.
            For Each cDraCond As clsDraCond In m_cDraConds.GetValueList
                ' Temp --> Base
                cDraCond.cCommonCond.CopyProperties(m_cDraConds.ItemByKey(1).cCommonCond)
                ' The On/Off, trigger, upper and lower arrays are rebuilt from the committed
                ' channel flags, one set per unit.
                cDraCond.cDraChConds.SetOnOffArray()
                cDraCond.cDraChConds.SetDTrgOnOffArray()
                cDraCond.cDraChConds.SetUpperOnOffArray()
                cDraCond.cDraChConds.SetLowerOnOffArray()
                ' Derived integer values are recomputed from the committed real values, so what is
                ' sent matches the grid even for rows never touched.
                For Each cDraChCond As clsDraChCond In cDraCond.cDraChConds.GetValueList

                    SetDraCal(cDraChCond)
                    SetDraDataTrgLevel(cDraChCond)
                    SetDraUpperLevel(cDraChCond)
                    SetDraLowerLevel(cDraChCond)
                    SetDraCoeffForBv(cDraChCond)
                Next
                '2020/1/14
                cDraCond.SetValidChConds()
            Next

            ' Raised once, after every unit is updated and before any setting is sent.
            RaiseEvent evtChange(Me)

            ' Only unit 1's connection flag decides whether settings are sent; when it is not
            ' connected the dialog closes after raising evtChange.
            If m_cDraCtrls.ItemByKey(1).blnConnect = True Then
                SetDra()
            Else
                Me.Enabled = True
                Me.Close()
            End If
        End If
    End Sub
    ''' <summary>
    ''' This repeats the commit steps of btnOk_Click for the monitoring path. Keep the two in step
    ''' when a step is added.
    ''' </summary>
    Private Sub SetDraBegin(ByVal sender As Object)
        ' Raised by a monitor process after btnOk_Click flagged it. It commits m_cDraConds in the
        ' same way as the Ok path that runs without monitoring.
        SetCond()
        For Each cDraCond As clsDraCond In m_cDraConds.GetValueList
            ' Temp --> Base
            cDraCond.cCommonCond.CopyProperties(m_cDraConds.ItemByKey(1).cCommonCond)
            cDraCond.cDraChConds.SetOnOffArray()
            cDraCond.cDraChConds.SetDTrgOnOffArray()
            cDraCond.cDraChConds.SetUpperOnOffArray()
            cDraCond.cDraChConds.SetLowerOnOffArray()
            For Each cDraChCond As clsDraChCond In cDraCond.cDraChConds.GetValueList

                SetDraCal(cDraChCond)
                SetDraDataTrgLevel(cDraChCond)
                SetDraUpperLevel(cDraChCond)
                SetDraLowerLevel(cDraChCond)
                SetDraCoeffForBv(cDraChCond)
            Next
            cDraCond.SetValidChConds()
        Next

        ' Listeners see the committed conditions before the counter below starts and the processes
        ' are flagged again.
        RaiseEvent evtChange(Me)
        ' One SetDraEnd is expected per unit; FormClosing refuses a user close until this count is
        ' back to zero.
        m_nProcessCount_SetDra = m_cDraCtrls.Count
        For i As Integer = 0 To m_cProcess_SetDraAndMoni.Length - 1
            m_cProcess_SetDraAndMoni(i).nFlagSetDra = 2
        Next
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the context menu for the grid and column selected when it opens.
    ''' </summary>
    Private Sub PopupEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Rebuilt for each popup from the source grid and its selected column, so the items always
        ' match the cell under the selection.
        With m_cCMenu
            ' SetMenuText
            If CType(.SourceControl, uctlMyGrid).nRow = -1 Then Return
            If .SourceControl Is uMyGrid_Ch Then
                ' Read before the column switch, because the Bv and Lpf lists are built from this
                ' row's own tables.
                Dim cChCond As clsDraChCond = m_cTempChConds.Item(uMyGrid_Ch.nRow)
                ' Items are rebuilt for each popup from the selected column; columns not listed,
                ' such as the derived integer columns, end with an empty menu.
                .MenuItems.Clear()
                Select Case uMyGrid_Ch.nCol
                    Case CInt(eDataColIndex_Ch.nOnOff)
                        cMenuAddItem_OnOff(.MenuItems)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_Ch.nName)
                        cMenuAddItem_CopyPaste(.MenuItems)

                    Case CInt(eDataColIndex_Ch.nBv)
                        cMenuAddItem_Bv(.MenuItems, cChCond)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_Ch.nCoeffA)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_Ch.nCoeffB)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_Ch.nDPoint)
                        cMenuAddItem_DPoint(.MenuItems)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_Ch.nUnit)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_Ch.nLpf)
                        cMenuAddItem_Lpf(.MenuItems, cChCond)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_Ch.nAve)
                        cMenuAddItem_Ave(.MenuItems)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_Ch.nDTrgOnOff)
                        cMenuAddItem_OnOff(.MenuItems)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_Ch.nDTrgType)
                        cMenuAddItem_DTrgType(.MenuItems)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_Ch.nDTrgLevel)
                        cMenuAddItem_CopyPaste(.MenuItems)

                End Select
            ElseIf .SourceControl Is uMyGrid_ChOut Then

                ' The output grid has no items for the derived columns either: calibration
                ' integer, voltage and the two integer levels.
                .MenuItems.Clear()
                Select Case uMyGrid_ChOut.nCol
                    Case CInt(eDataColIndex_ChOut.nOutputRange)
                        cMenuAddItem_Range(.MenuItems)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_ChOut.nOutputCal)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_ChOut.nOutputSense)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_ChOut.nUpperOnOff)
                        cMenuAddItem_OnOff(.MenuItems)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_ChOut.nUpperLevel)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_ChOut.nLowerOnOff)
                        cMenuAddItem_OnOff(.MenuItems)
                        cMenuAddItem_CopyPaste(.MenuItems)
                    Case CInt(eDataColIndex_ChOut.nLowerLevel)
                        cMenuAddItem_CopyPaste(.MenuItems)

                End Select
            End If


        End With

    End Sub

    ''' <summary>
    ''' Copy and Paste are added under the value items for each column that has a menu. Pasted text
    ''' goes through EditPaste_evtInputCheck to InputCheck, so it follows the same rules as typing.
    ''' </summary>
    Private Sub cMenuAddItem_CopyPaste(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection)
        MenuItems.Add(New MenuItem(m_cLocRM.GetString("CMenuEditCopy", Global_CI), New System.EventHandler(AddressOf CMenuEditCopy)))
        MenuItems.Add(New MenuItem(m_cLocRM.GetString("CMenuEditPaste", Global_CI), New System.EventHandler(AddressOf CMenuEditPaste)))
        ' Paste is the last item added and is enabled only when the clipboard holds text.
        If Clipboard.ContainsText(TextDataFormat.Text) = True Then
            MenuItems.Item(MenuItems.Count - 1).Enabled = True
        Else
            MenuItems.Item(MenuItems.Count - 1).Enabled = False
        End If

    End Sub

    Private Sub cMenuAddItem_OnOff(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection)
        ' Index 1 is listed before 0. The handler maps the item text back with GetOnOffNumber, so
        ' the texts must be distinct.
        For i As Integer = 1 To 0 Step -1
            MenuItems.Add(New MenuItem(m_cConst.GetOnOffString(i), New System.EventHandler(AddressOf CMenuSelectOnOff)))
        Next
        ' A separator between the value items and the Copy and Paste items that callers add next.
        ' Each value list ends with one.
        MenuItems.Add(New MenuItem("-"))

    End Sub
    ''' <summary>
    ''' The source grid and its selected column decide which field changes. The chosen text is
    ''' mapped back to a number once, before the row loop.
    ''' </summary>
    Private Sub CMenuSelectOnOff(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        With CType(m_cCMenu.SourceControl, uctlMyGrid)
            Dim nCol As Integer = .nCol
            Dim dlgCondChange As New CondChangeDelegate(AddressOf CondChange)
            Dim nItemIndex As Integer = m_cConst.GetOnOffNumber(CType(Sender, System.Windows.Forms.MenuItem).Text)
            Dim cChCond As MyDraLibrary.clsDraChCond

            If m_cCMenu.SourceControl Is uMyGrid_Ch Then
                ' Applies to rows nRow through nRowSel; when nRowSel is below nRow the loop body
                ' never runs. Hardware-off rows keep their On/Off state.
                For i As Integer = uMyGrid_Ch.nRow To uMyGrid_Ch.nRowSel
                    cChCond = m_cTempChConds.Item(i)
                    Select Case nCol
                        Case CInt(eDataColIndex_Ch.nOnOff)
                            If cChCond.nHardOnOff = 1 Then
                                cChCond.nOnOff = nItemIndex
                                dlgCondChange(uMyGrid_Ch, i, nCol, cChCond)
                            End If
                        Case CInt(eDataColIndex_Ch.nDTrgOnOff)
                            cChCond.nDTrgOnOff = nItemIndex
                            dlgCondChange(uMyGrid_Ch, i, nCol, cChCond)
                    End Select
                Next
            ElseIf m_cCMenu.SourceControl Is uMyGrid_ChOut Then
                For i As Integer = uMyGrid_ChOut.nRow To uMyGrid_ChOut.nRowSel
                    cChCond = m_cTempChConds.Item(i)
                    Select Case nCol
                        Case CInt(eDataColIndex_ChOut.nUpperOnOff)
                            cChCond.nUpperOnOff = nItemIndex
                            dlgCondChange(uMyGrid_ChOut, i, nCol, cChCond)
                        Case CInt(eDataColIndex_ChOut.nLowerOnOff)
                            cChCond.nLowerOnOff = nItemIndex
                            dlgCondChange(uMyGrid_ChOut, i, nCol, cChCond)

                    End Select
                Next
            End If
            ' The source grid is repainted once after the loop, as the double-click handlers do
            ' after CondChange.
            .Refresh()
        End With

    End Sub

    ''' <summary>
    ''' The list has one item per entry of the clicked row's table, 0 to GetBvCount - 1.
    ''' </summary>
    Private Sub cMenuAddItem_Bv(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection, ByVal c As clsDraChCond)
        For i As Integer = 0 To c.cConstDra.GetBvCount - 1
            MenuItems.Add(New MenuItem(c.cConstDra.GetBvString(i), New System.EventHandler(AddressOf CMenuSelectBv)))
        Next
        MenuItems.Add(New MenuItem("-"))
    End Sub
    Private Sub CMenuSelectBv(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        With CType(m_cCMenu.SourceControl, uctlMyGrid)
            ' The Bv list was built from the clicked row's table; each row maps the text back
            ' through its own table.
            Dim nCol As Integer = uMyGrid_Ch.nCol
            Dim dlgCondChange As New CondChangeDelegate(AddressOf CondChange)
            Dim cChCond As MyDraLibrary.clsDraChCond
            For i As Integer = uMyGrid_Ch.nRow To uMyGrid_Ch.nRowSel
                cChCond = m_cTempChConds.Item(i)
                cChCond.nBvNum = cChCond.cConstDra.GetBvNumber(CType(Sender, System.Windows.Forms.MenuItem).Text)
                dlgCondChange(uMyGrid_Ch, i, nCol, cChCond)
            Next i
            uMyGrid_Ch.Refresh()
        End With

    End Sub

    ''' <summary>
    ''' Six entries, 0 to 5, the range InputCheck accepts.
    ''' </summary>
    Private Sub cMenuAddItem_DPoint(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection)
        For i As Integer = 0 To 5
            MenuItems.Add(New MenuItem(m_cConst.GetDPointString(i), New System.EventHandler(AddressOf CMenuSelectDPoint)))
        Next
        MenuItems.Add(New MenuItem("-"))


    End Sub
    ''' <summary>
    ''' Every selected row gets the same index from m_cConst, unlike Bv and Lpf, which map the text
    ''' through each row's table.
    ''' </summary>
    Private Sub CMenuSelectDPoint(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        With CType(m_cCMenu.SourceControl, uctlMyGrid)

            Dim nCol As Integer = uMyGrid_Ch.nCol
            Dim dlgCondChange As New CondChangeDelegate(AddressOf CondChange)
            Dim nItemIndex As Integer = m_cConst.GetDPointNumber(CType(Sender, System.Windows.Forms.MenuItem).Text)
            Dim cChCond As MyDraLibrary.clsDraChCond
            For i As Integer = uMyGrid_Ch.nRow To uMyGrid_Ch.nRowSel
                cChCond = m_cTempChConds.Item(i)
                cChCond.nDPoint = nItemIndex
                dlgCondChange(uMyGrid_Ch, i, nCol, cChCond)
            Next i
            uMyGrid_Ch.Refresh()
        End With
    End Sub
    ''' <summary>
    ''' Like Bv, the list comes from the clicked row's table, and each selected row maps the text
    ''' through its own table.
    ''' </summary>
    Private Sub cMenuAddItem_Lpf(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection, ByVal c As clsDraChCond)
        For i As Integer = 0 To c.cConstDra.GetLpfCount - 1
            MenuItems.Add(New MenuItem(c.cConstDra.GetLpfString(i), New System.EventHandler(AddressOf CMenuSelectLpf)))
        Next
        MenuItems.Add(New MenuItem("-"))

    End Sub
    Private Sub CMenuSelectLpf(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        With CType(m_cCMenu.SourceControl, uctlMyGrid)


            Dim nCol As Integer = uMyGrid_Ch.nCol
            Dim dlgCondChange As New CondChangeDelegate(AddressOf CondChange)
            Dim cChCond As MyDraLibrary.clsDraChCond
            For i As Integer = uMyGrid_Ch.nRow To uMyGrid_Ch.nRowSel
                cChCond = m_cTempChConds.Item(i)
                cChCond.nLpfNum = cChCond.cConstDra.GetLpfNumber(CType(Sender, System.Windows.Forms.MenuItem).Text)
                dlgCondChange(uMyGrid_Ch, i, nCol, cChCond)
            Next i
            uMyGrid_Ch.Refresh()
        End With
    End Sub
    ''' <summary>
    ''' Eleven entries, 0 to 10, matching the Ave bound in InputCheck.
    ''' </summary>
    Private Sub cMenuAddItem_Ave(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection)

        For i As Integer = 0 To 10
            MenuItems.Add(New MenuItem(m_cConst.GetAveString(i), New System.EventHandler(AddressOf CMenuSelectAve)))
        Next
        MenuItems.Add(New MenuItem("-"))

    End Sub
    Private Sub CMenuSelectAve(ByVal Sender As System.Object, ByVal e As System.EventArgs)

        With CType(m_cCMenu.SourceControl, uctlMyGrid)


            Dim nCol As Integer = uMyGrid_Ch.nCol
            Dim dlgCondChange As New CondChangeDelegate(AddressOf CondChange)
            Dim nItemIndex As Integer = m_cConst.GetAveNumber(CType(Sender, System.Windows.Forms.MenuItem).Text)
            Dim cChCond As MyDraLibrary.clsDraChCond
            For i As Integer = uMyGrid_Ch.nRow To uMyGrid_Ch.nRowSel
                cChCond = m_cTempChConds.Item(i)
                cChCond.nAveNum = nItemIndex
                dlgCondChange(uMyGrid_Ch, i, nCol, cChCond)
            Next i
            uMyGrid_Ch.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Three entries, 0 to 2. A change recomputes the integer trigger level through CondChange.
    ''' </summary>
    Private Sub cMenuAddItem_DTrgType(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection)
        For i As Integer = 0 To 2
            MenuItems.Add(New MenuItem(m_cConst.GetDTrgTypeString(i), New System.EventHandler(AddressOf CMenuSelectDTrgType)))
        Next
        MenuItems.Add(New MenuItem("-"))

    End Sub
    Private Sub CMenuSelectDTrgType(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        With CType(m_cCMenu.SourceControl, uctlMyGrid)


            Dim nCol As Integer = uMyGrid_Ch.nCol
            Dim dlgCondChange As New CondChangeDelegate(AddressOf CondChange)
            Dim nItemIndex As Integer = m_cConst.GetDTrgTypeNumber(CType(Sender, System.Windows.Forms.MenuItem).Text)
            Dim cChCond As MyDraLibrary.clsDraChCond
            For i As Integer = uMyGrid_Ch.nRow To uMyGrid_Ch.nRowSel
                cChCond = m_cTempChConds.Item(i)
                cChCond.nDTrgTypeNum = nItemIndex
                dlgCondChange(uMyGrid_Ch, i, nCol, cChCond)
            Next i
            uMyGrid_Ch.Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Seven entries, 0 to 6. A change recomputes the calibration through CondChange.
    ''' </summary>
    Private Sub cMenuAddItem_Range(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection)
        For i As Integer = 0 To 6
            MenuItems.Add(New MenuItem(m_cConst.GetRangeString(i), New System.EventHandler(AddressOf CMenuSelectRange)))
        Next
        MenuItems.Add(New MenuItem("-"))

    End Sub
    ''' <summary>
    ''' Range lives in the output grid, so the column and the row span come from uMyGrid_ChOut.
    ''' </summary>
    Private Sub CMenuSelectRange(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        With CType(m_cCMenu.SourceControl, uctlMyGrid)


            Dim nCol As Integer = uMyGrid_ChOut.nCol
            Dim dlgCondChange As New CondChangeDelegate(AddressOf CondChange)
            Dim nItemIndex As Integer = m_cConst.GetRangeNumber(CType(Sender, System.Windows.Forms.MenuItem).Text)
            Dim cChCond As MyDraLibrary.clsDraChCond
            For i As Integer = uMyGrid_ChOut.nRow To uMyGrid_ChOut.nRowSel
                cChCond = m_cTempChConds.Item(i)
                cChCond.nRangeNum = nItemIndex
                dlgCondChange(uMyGrid_ChOut, i, nCol, cChCond)
            Next i
            uMyGrid_ChOut.Refresh()
        End With
    End Sub

    ' Copy
    Private Sub CMenuEditCopy(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        With m_cCMenu
            If .SourceControl Is uMyGrid_Ch OrElse .SourceControl Is uMyGrid_ChOut Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                ' The handler is added for each copy and removed in CMenuEditCopy_End_, so one end
                ' event finishes one copy.
                AddHandler m_cEditCopyPaste_Ch.evtCopyEnd, AddressOf CMenuEditCopy_End
                ' Copy runs on a worker thread with the source grid as its argument; its end event
                ' is marshalled back to the UI thread.
                Dim trdCopy As New System.Threading.Thread(AddressOf m_cEditCopyPaste_Ch.Copy)
                ' Start with an argument requires Copy to take one Object parameter. The source
                ' grid is passed so one helper can serve both grids.
                trdCopy.Start(CType(.SourceControl, MyGrid.uctlMyGrid))
            End If
        End With
    End Sub

    Private Sub CMenuEditCopy_End(ByVal Sender As Object)
        ' Invoke blocks the worker thread until the end routine has run on the UI thread.
        If Me.InvokeRequired = True Then
            Me.Invoke(New m_CMenuEditCopyPaste_End_Delegate(AddressOf CMenuEditCopy_End_), New Object() {Sender})
        Else
            CMenuEditCopy_End_(Sender)
        End If
    End Sub
    ''' <summary>
    ''' Shared by the copy and paste end routines. Both take the helper as their one argument.
    ''' </summary>
    Private Delegate Sub m_CMenuEditCopyPaste_End_Delegate(ByVal obj As Object)
    Private Sub CMenuEditCopy_End_(ByVal Sender As Object)
        ' Each copy adds the handler again, so it is removed here. The next copy then runs this
        ' routine once, not twice.
        RemoveHandler CType(Sender, MyGrid.clsEditCopyPaste).evtCopyEnd, AddressOf CMenuEditCopy_End
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    ' Paste
    Private Sub CMenuEditPaste(ByVal Sender As System.Object, ByVal e As System.EventArgs)
        With m_cCMenu
            If .SourceControl Is uMyGrid_Ch OrElse .SourceControl Is uMyGrid_ChOut Then
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                ' Same pattern as copy: the handler lives for one paste only.
                AddHandler m_cEditCopyPaste_Ch.evtPasteEnd, AddressOf CMenuEditPaste_End
                Dim trdPaste As New System.Threading.Thread(AddressOf m_cEditCopyPaste_Ch.Paste)
                ' Runs off the UI thread. Each pasted cell comes back through evtInputCheck, and
                ' the end event through CMenuEditPaste_End.
                trdPaste.Start(CType(.SourceControl, MyGrid.uctlMyGrid))
            End If
        End With
    End Sub

    Private Sub CMenuEditPaste_End(ByVal Sender As Object)
        If Me.InvokeRequired = True Then
            Me.Invoke(New m_CMenuEditCopyPaste_End_Delegate(AddressOf CMenuEditPaste_End_), New Object() {Sender})
        Else
            CMenuEditPaste_End_(Sender)
        End If
    End Sub
    Private Sub CMenuEditPaste_End_(ByVal Sender As Object)
        Dim cEditCopyPaste As MyGrid.clsEditCopyPaste = CType(Sender, MyGrid.clsEditCopyPaste)
        RemoveHandler cEditCopyPaste.evtPasteEnd, AddressOf CMenuEditPaste_End
        ' The grid is repainted on the UI thread after all pasted cells have gone through
        ' InputCheck.
        cEditCopyPaste.uMyGrid.Refresh()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub
    Private Delegate Sub m_InputCheckFromEditPaste_Delegate(ByVal uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String)
    ''' <summary>
    ''' Every pasted cell goes through the same InputCheck as typed input. Invoke is synchronous, so
    ''' the paste thread waits for each cell.
    ''' </summary>
    Private Sub EditPaste_evtInputCheck(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String) Handles m_cEditCopyPaste_Ch.evtInputCheck
        Dim uMyGrid As MyGrid.uctlMyGrid
        ' The helper carries the grid being pasted into, so one handler serves both grids.
        uMyGrid = CType(Sender, MyGrid.clsEditCopyPaste).uMyGrid
        If Me.InvokeRequired = True Then
            Me.Invoke(New m_InputCheckFromEditPaste_Delegate(AddressOf InputCheck), New Object() {uMyGrid, nRow, nCol, s})
        Else
            InputCheck(uMyGrid, nRow, nCol, s)
        End If
    End Sub
#Region "Process"
    ''' <summary>
    ''' Set in Load from Owner. SetMoniValue writes each unit's monitor arrays into it.
    ''' </summary>
    Private m_fOwner As mdiMain
    ' Condition Change
    Friend Event evtChange(ByVal sender As Object)
    ''' <summary>
    ''' m_nProcessCount counts the running processes of whichever kind was started last.
    ''' m_nProcessCount_MoniValue counts the reports left in one monitoring round.
    ''' m_nProcessCount_SetDra counts the units still being set during monitoring.
    ''' </summary>
    Private m_sProcessMsg() As String, m_sProcessName As String, m_nProcessCount As Integer = 0, m_nProcessCount_MoniValue As Integer, m_nProcessCount_SetDra As Integer = 0
    ' Moni
    Private m_blnProcess_SetDraAndMoni As Boolean = False
    ''' <summary>
    ''' One monitor process per unit: index i serves unit key i + 1. btnOk_Click and SetDraBegin set
    ''' their nFlagSetDra through this array.
    ''' </summary>
    Private m_cProcess_SetDraAndMoni() As DRA7162.clsProcessM_SetDraAndMoni
    ''' <summary>
    ''' Disables Ok, Cancel and the channel panel while settings are sent. The memory boxes, sample
    ''' clock and output grid are not in this list.
    ''' </summary>
    Private Sub Start_Process_SetForm()
        Dim ctrls() As System.Windows.Forms.Control = New System.Windows.Forms.Control() {btnOk, btnCancel, pnlCh}
        SetEnabled(ctrls, False)
    End Sub

    Private Sub End_Process_SetForm()
        Dim ctrls() As System.Windows.Forms.Control = New System.Windows.Forms.Control() {btnOk, btnCancel, pnlCh}
        SetEnabled(ctrls, True)
    End Sub

    ''' <summary>
    ''' Sets the cursor on the form and on each of its direct children. Controls nested inside
    ''' groups or panels keep their own cursor.
    ''' </summary>
    Private Sub SetCursor(ByVal tCursor As Cursor)
        Me.Cursor = tCursor

        For Each ctrlX As Control In Me.Controls
            ctrlX.Cursor = tCursor
        Next

    End Sub

    ''' <summary>
    ''' Sets the cursor only on the given controls, unlike the overload above that covers the whole
    ''' form.
    ''' </summary>
    Private Sub SetCursor(ByVal ctrlArray() As Control, ByVal tCursor As Cursor)
        For Each ctrlX As Control In ctrlArray
            ctrlX.Cursor = tCursor
        Next
    End Sub

    Private Sub SetEnabled(ByVal ctrlArray() As System.Windows.Forms.Control, ByVal blnEnabled As Boolean)
        For Each ctrlX As System.Windows.Forms.Control In ctrlArray
            ctrlX.Enabled = blnEnabled
        Next
    End Sub

    ''' <summary>
    ''' Returns how many units reported a message; 0 means every process ended without one.
    ''' m_sProcessMsg must hold at least one entry per unit.
    ''' </summary>
    Private Function DispMessageBox(ByVal sProcessName As String) As Integer
        Dim nReturn As Integer
        Dim nMsgCount As Integer = 0
        ' The loop runs to m_cDraCtrls.Count, so Start_Moni or Start_SetDra must already have
        ' sized m_sProcessMsg for that count.
        For i As Integer = 0 To m_cDraCtrls.Count - 1
            If Not String.IsNullOrEmpty(m_sProcessMsg(i)) Then
                nMsgCount += 1
            End If
        Next
        If nMsgCount = 0 Then
            nReturn = 0
            Return nReturn
        End If
        Dim sMsg As String = String.Empty
        ' A single unit's message is shown alone; with several units each message is prefixed with
        ' its unit name and ends with CR LF.
        Select Case m_cDraCtrls.Count
            ' With two units where only unit 2 reports, the text is unit 2's name, a colon, its
            ' message and CR LF. Unit 1 adds nothing.
            Case 1
                sMsg &= m_sProcessMsg(0)
            Case Else
                For i As Integer = 1 To m_cDraCtrls.Count

                    If Not String.IsNullOrEmpty(m_sProcessMsg(i - 1)) Then
                        sMsg &= m_cDraConds.ItemByKey(i).cCommonCond.sName & _
                                      ":" & m_sProcessMsg(i - 1) & Convert.ToChar(13).ToString & Convert.ToChar(10).ToString

                    End If
                Next
        End Select
        ' The caption is the name from whichever process ended last.
        MessageBox.Show(sMsg, sProcessName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        nReturn = nMsgCount
        Return nReturn
    End Function

#Region "Moni"
    ''' <summary>
    ''' Works only when the main dialog was monitoring. The first call starts the processes, and a
    ''' call while they run asks them to cancel.
    ''' </summary>
    Private Sub Moni()

        If m_blnMoni_MainDlg = True Then
            If m_blnProcess_SetDraAndMoni = False Then
                Start_Moni()
            Else
                Cancel_Moni()
            End If
        End If
    End Sub

    ''' <summary>
    ''' One monitor process per unit, keyed 1 to Count like m_cDraCtrls and m_cDraConds. The owner
    ''' sizes its buffers for the same count first.
    ''' </summary>
    Private Sub Start_Moni()
        ' Each unit reports once per round, and SetMoniValue resets this counter after the last
        ' report.
        m_nProcessCount_MoniValue = m_cDraCtrls.Count
        m_blnProcess_SetDraAndMoni = True
        m_nProcessCount = m_cDraCtrls.Count
        ' Both arrays get one slot per unit, indexed by nProcessIndex - 1.
        ReDim m_sProcessMsg(m_nProcessCount - 1)
        ReDim m_cProcess_SetDraAndMoni(m_nProcessCount - 1)
        CType(Owner, mdiMain).Process_Moni_Data_Setting(m_nProcessCount)
        For i As Integer = 0 To m_cProcess_SetDraAndMoni.Length - 1
            m_cProcess_SetDraAndMoni(i) = New clsProcessM_SetDraAndMoni
            With m_cProcess_SetDraAndMoni(i)
                .nProcessIndex = i + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(i + 1)
                .cDraCond = m_cDraConds.ItemByKey(i + 1)

                ' All four handlers are removed again in End_Moni.
                AddHandler .evtEnd, AddressOf End_Moni
                AddHandler .evtSetDraBegin, AddressOf SetDraBegin
                AddHandler .evtSetDraEnd, AddressOf SetDraEnd
                AddHandler .evtSetMoniValue, AddressOf SetMoniValue

                ' Each process starts right after its handlers are attached, so its first events
                ' already have handlers.
                .Start()
            End With
        Next
    End Sub
    ''' <summary>
    ''' Handlers are removed so a process never calls back after it has ended.
    ''' </summary>
    Private Sub End_Moni(ByVal sender As Object)
        With CType(sender, clsProcessM_SetDraAndMoni)
            RemoveHandler .evtEnd, AddressOf End_Moni
            RemoveHandler .evtSetDraBegin, AddressOf SetDraBegin
            RemoveHandler .evtSetDraEnd, AddressOf SetDraEnd
            RemoveHandler .evtSetMoniValue, AddressOf SetMoniValue

            ' The slot is chosen by the process's own index, so results can arrive in any order.
            m_sProcessMsg(.nProcessIndex - 1) = .sProcessMsg
            m_sProcessName = .sProcessName
        End With
        ' Only the last process to end updates the form.
        m_nProcessCount -= 1
        If m_nProcessCount = 0 Then
            ' The flag is cleared before End_Moni_SetForm calls Close, so FormClosing lets that
            ' close through instead of cancelling it again.
            m_blnProcess_SetDraAndMoni = False

            ' Process events can arrive off the UI thread; form work is marshalled with Invoke.
            If Me.InvokeRequired = True Then
                Me.Invoke(New m_SetForm_Delegate(AddressOf End_Moni_SetForm))
            Else
                End_Moni_SetForm()
            End If
        End If
    End Sub
    Private Delegate Sub m_SetForm_Delegate()
    Private Sub End_Moni_SetForm()
        ' Any reported error closes the interfaces of all units before the dialog closes.
        If DispMessageBox(m_sProcessName) <> 0 Then m_cDraCtrls.CloseIf()
        Me.Enabled = True   ' Mono closes no disabled form (btnOk_Click disabled it)
        Me.Close()
    End Sub

    ''' <summary>
    ''' Cancelling only sets a flag on each process. The form closes later, when their end events
    ''' bring the count in End_Moni down to zero.
    ''' </summary>
    Private Sub Cancel_Moni()
        For i As Integer = 0 To m_cProcess_SetDraAndMoni.Length - 1
            m_cProcess_SetDraAndMoni(i).blnCanceled = True
        Next

    End Sub

    ''' <summary>
    ''' When the last unit reports, monitoring is cancelled, and End_Moni then closes the form.
    ''' </summary>
    Private Sub SetDraEnd(ByVal sender As Object)
        ' Interlocked.Decrement is used because the unit processes may report at the same time.
        ' Only the call that reaches zero cancels monitoring.
        If System.Threading.Interlocked.Decrement(m_nProcessCount_SetDra) = 0 Then
            Cancel_Moni()
        End If
    End Sub

#End Region
#Region "SetDra"
    ''' <summary>
    ''' True from Start_SetDra until the last End_SetDra clears it. While True, SetDra starts
    ''' nothing.
    ''' </summary>
    Private m_blnProcess_SetDra As Boolean = False
    Private m_cProcess_SetDra() As DRA7162.clsProcessM_SetDra

    ''' <summary>
    ''' A second Ok while setting runs starts nothing.
    ''' </summary>
    Private Sub SetDra()
        If m_blnProcess_SetDra = False Then
            Start_SetDra()
            ' Tested again after Start_SetDra has set the flag. The cursor changes only when the
            ' processes were started.
            If m_blnProcess_SetDra = True Then
                Start_SetDra_SetForm()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Disables Ok, Cancel and the channel panel, then starts one setting process per unit, keyed 1
    ''' to Count.
    ''' </summary>
    Private Sub Start_SetDra()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Start_Process_SetForm()
        m_blnProcess_SetDra = True
        ' btnOk_Click sends each commit down one path only, either through monitoring or through
        ' this one.
        m_nProcessCount = m_cDraCtrls.Count
        ReDim m_sProcessMsg(m_nProcessCount - 1)
        ReDim m_cProcess_SetDra(m_nProcessCount - 1)
        For i As Integer = 0 To m_cProcess_SetDra.Length - 1
            m_cProcess_SetDra(i) = New clsProcessM_SetDra
            With m_cProcess_SetDra(i)
                .nProcessIndex = i + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(i + 1)
                .cDraCond = m_cDraConds.ItemByKey(i + 1)

                AddHandler .evtEnd, AddressOf End_SetDra
                .Start(False)
            End With
        Next
    End Sub

    Private Sub Start_SetDra_SetForm()
        SetCursor(Cursors.WaitCursor)
    End Sub

    ''' <summary>
    ''' The last process to end shows the messages and closes the dialog, as in End_Moni.
    ''' </summary>
    Private Sub End_SetDra(ByVal sender As Object, ByRef nMaxMemory As Integer)
        With CType(sender, clsProcessM_SetDra)
            RemoveHandler .evtEnd, AddressOf End_SetDra

            m_sProcessMsg(.nProcessIndex - 1) = .sProcessMsg
            m_sProcessName = .sProcessName
        End With
        m_nProcessCount -= 1
        ' Only the last process to end shows the messages, enables the form and closes it. The
        ' flag is cleared first.
        If m_nProcessCount = 0 Then
            m_blnProcess_SetDra = False

            If Me.InvokeRequired = True Then
                Me.Invoke(New m_SetForm_Delegate(AddressOf End_SetDra_SetForm))
            Else
                End_SetDra_SetForm()
            End If
        End If
    End Sub
    Private Sub End_SetDra_SetForm()
        If DispMessageBox(m_sProcessName) <> 0 Then m_cDraCtrls.CloseIf()
        Me.Enabled = True   ' Mono closes no disabled form (btnOk_Click disabled it)
        Me.Close()
    End Sub

#End Region
    ''' <summary>
    ''' Stores one unit's monitor arrays in the owner. When every unit has reported once, the
    ''' counter is reset for the next round and the owner's update runs on a new thread. Example
    ''' with 3 units: 3, 2, 1, then 0 starts the thread and resets to 3.
    ''' </summary>
    Private Sub SetMoniValue(ByVal sender As Object, _
                             ByRef shortMDT() As Short, _
                             ByRef shortARM() As Short)
        With CType(sender, clsProcessM)
            .nFlagMoni = 1
            ' The arrays are stored by reference in the owner's slots for this unit and replace
            ' the previous round's arrays.
            m_fOwner.shortProcess_Moni_MDT(.nProcessIndex - 1) = shortMDT
            m_fOwner.shortProcess_Moni_ARM(.nProcessIndex - 1) = shortARM
        End With
        If System.Threading.Interlocked.Decrement(m_nProcessCount_MoniValue) = 0 Then
            m_nProcessCount_MoniValue = m_cDraCtrls.Count
            ' The owner's update runs on its own thread with the whole process array, so this
            ' handler returns to the reporting process at once.
            Dim trdMoni As New System.Threading.Thread(AddressOf m_fOwner.SetMoniValue_ScrollMoni)
            trdMoni.Start(m_cProcess_SetDraAndMoni)
        End If
    End Sub

#End Region

End Class
