' Provides the dialog for editing graph axis conditions: one X-axis section set through check
' boxes, text boxes and combo boxes, and a grid with one row per Y axis. Load copies the caller's
' clsGraphTYCond into m_cTempGraphTYCond, and every edit (typed into the floating txtInput box,
' toggled by double-click or Space, chosen from the context menu, or pasted on a worker thread)
' changes only that copy. OK copies the working copy back through SetCond and raises evtChange;
' when no changes were made, the dialog closes without applying anything. When m_blnMoni_MainDlg
' is set, Load also starts one clsProcessM_SetGraphTYAndMoni per monitor control. In that case OK
' only flags those processes, and the conditions are applied once all of them report
' evtChangeReady. The form closes after all of them raise evtEnd, using counters shared between
' the UI thread and the process callbacks.
Imports System.Threading
Imports MyUtility
Imports MyGrid
Imports MyData
Imports MyDraLibrary

Public Class frmGraphTYCond
    ''' <summary>
    ''' Grid data column indexes for a Y-axis row. The members 0 to 7 match the eight columns built
    ''' in SetControlinForm, and nCount (8) is the number of columns.
    ''' </summary>
    Private Enum eDataColIndex
        nOnOff = 0
        nCh
        nName
        nGrid
        nScaleAuto
        nScaleMax
        nScaleMin
        nScaleDiv
        nCount
    End Enum
    ''' <summary>
    ''' Grid header column indexes. The single column nNo shows the row letter, and nCount (1) is
    ''' the header column count.
    ''' </summary>
    Private Enum eHeaderColIndex
        nNo = 0
        nCount
    End Enum

    ''' <summary>
    ''' Looks up localized strings in the resource named after the assembly plus ".resGraphTYCond",
    ''' using the Global_CI culture for every lookup.
    ''' </summary>
    Private m_cLocRM As System.Resources.ResourceManager = _
                New System.Resources.ResourceManager(Me.GetType().Assembly.GetName().Name & ".resGraphTYCond", Me.GetType().Assembly)
    ''' <summary>
    ''' When False, Moni does nothing and OK applies the conditions directly. When True, applying
    ''' and closing wait on the monitor processes.
    ''' </summary>
    Private m_blnMoni_MainDlg As Boolean
    ''' <summary>
    ''' Carriage return (13) and Escape (27), compared against KeyPress characters to commit or
    ''' swallow input.
    ''' </summary>
    Private m_chrCR As Char = Convert.ToChar(13)
    Private m_chrESC As Char = Convert.ToChar(27)
    Private m_sFourHypen As String = "----"
    ''' <summary>
    ''' Kept False while InitSetControlinForm fills the X-axis controls, so the click and
    ''' SelectedIndexChanged handlers do not write back into the working copy during setup.
    ''' </summary>
    Private m_blnInitSetControlinForm As Boolean = False
    Private m_cConst As clsConst
    ''' <summary>
    ''' m_cGraphTYCond is the caller's object and changes only in SetCond. m_cTempGraphTYCond is the
    ''' working copy that every edit handler changes.
    ''' </summary>
    Private m_cGraphTYCond As clsGraphTYCond
    Private m_cTempGraphTYCond As New clsGraphTYCond
    ''' <summary>
    ''' Both collections are read with 1-based keys (ItemByKey(i + 1)). Their Count sets how many
    ''' monitor processes are started.
    ''' </summary>
    Private m_cDraConds As clsDraCondCollection
    Private m_cDraCtrls As clsDraCtrlCollection
    Private m_cHeaders As clsItemCollection
    Private m_cDatas As clsItemCollection
    Private m_cCMenu As ContextMenu
    ''' <summary>
    ''' Declared WithEvents so that EditPaste_evtInputCheck can receive each pasted cell. The copy
    ''' and paste end events are attached with AddHandler for each operation.
    ''' </summary>
    Private WithEvents m_cEditCopyPaste As New clsEditCopyPaste
    ''' <summary>
    ''' Defaults to True in New. When False, InitSetControlinForm hides the X monitor group box.
    ''' </summary>
    Private m_blnXMoniSet As Boolean
    ''' <summary>
    ''' The Boolean is True when the X monitor condition's maximum or division differs between the
    ''' old and the newly applied conditions.
    ''' </summary>
    Friend Event evtChange(ByVal sender As Object, ByVal blnChange_XAxisMoniCond_MaxDiv As Boolean)

    ''' <summary>
    ''' m_nProcessCount counts the processes that have not yet ended. m_nProcessCount_SetGraphTY
    ''' counts the processes that have not yet reported ready after OK. The flag is True while
    ''' processes are running, and the array holds one process per monitor control.
    ''' </summary>
    Private m_nProcessCount As Integer = 0
    Private m_nProcessCount_SetGraphTY As Integer = 0
    Private m_blnProcess_SetGraphTYAndMoni As Boolean = False
    Private m_cProcess_SetGraphTYAndMoni() As clsProcessM_SetGraphTYAndMoni

    ''' <summary>
    ''' Rebuilds both item collections with nHeader and nData string items keyed from 0, then calls
    ''' SetInit(nCount) on each. New uses 1 header and 8 data items with a count of 1, and SetMyData
    ''' later extends them one row at a time.
    ''' </summary>
    Private Sub SetData(ByVal cHeaders As clsItemCollection, ByVal cDatas As clsItemCollection, ByVal nHeader As Integer, ByVal nData As Integer, ByVal nCount As Integer)
        cHeaders.Clear()
        Dim cItem As clsItemString
        For i As Integer = 0 To nHeader - 1
            cItem = New clsItemString
            cHeaders.Add(i, cItem)
            cItem = Nothing
        Next
        cHeaders.SetInit(nCount)
        cDatas.Clear()
        For i As Integer = 0 To nData - 1
            cItem = New clsItemString
            cDatas.Add(i, cItem)
            cItem = Nothing
        Next
        cDatas.SetInit(nCount)
    End Sub

    ''' <summary>
    ''' Creates the item collections and hands them to uMyGrid before any rows exist. Row contents
    ''' come later, from Load through InitSetControlinForm.
    ''' </summary>
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナに必要です。
        InitializeComponent()
        m_cConst = New clsConst
        m_cHeaders = New clsItemCollection
        m_cDatas = New clsItemCollection
        m_cCMenu = New ContextMenu
        ' The 1 and 8 match eHeaderColIndex.nCount and eDataColIndex.nCount, so a column added to
        ' either enum needs its count changed here as well.
        SetData(m_cHeaders, m_cDatas, 1, 8, 1)
        uMyGrid.cHeaderItems = m_cHeaders
        uMyGrid.cDataItems = m_cDatas
        m_blnXMoniSet = True
    End Sub

    Friend Property cGraphTYCond() As clsGraphTYCond
        Get
            Return m_cGraphTYCond
        End Get
        Set(ByVal Value As clsGraphTYCond)
            m_cGraphTYCond = Value
        End Set
    End Property

    Friend WriteOnly Property cDraConds() As clsDraCondCollection
        Set(ByVal Value As clsDraCondCollection)
            m_cDraConds = Value
        End Set
    End Property

    Friend WriteOnly Property cDraCtrls() As clsDraCtrlCollection
        Set(ByVal Value As clsDraCtrlCollection)
            m_cDraCtrls = Value
        End Set
    End Property

    Friend WriteOnly Property blnMoni_MainDlg() As Boolean
        Set(ByVal Value As Boolean)
            m_blnMoni_MainDlg = Value
        End Set
    End Property

    Friend WriteOnly Property blnXMoniSet() As Boolean
        Set(ByVal Value As Boolean)
            m_blnXMoniSet = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns -1 when the working copy differs from the caller's conditions and 0 when they are
    ''' equal. OK uses this to decide whether anything has to be applied.
    ''' </summary>
    Private Function CheckCond() As Integer
        If m_cGraphTYCond.EqualProperties(m_cTempGraphTYCond) = False Then
            CheckCond = -1
        Else
            CheckCond = 0
        End If
    End Function

    ''' <summary>
    ''' Copies the working copy into the caller's object. Because this overwrites m_cGraphTYCond,
    ''' comparisons against the old values must run before it.
    ''' </summary>
    Private Sub SetCond()
        m_cGraphTYCond.CopyProperties(m_cTempGraphTYCond)
    End Sub

    ''' <summary>
    ''' Sets every caption from the resource file. Each resource key has the form
    ''' "&lt;controlName&gt;.Text".
    ''' </summary>
    Private Sub SetFormTitle()
        grpX.Text = m_cLocRM.GetString("grpX.Text", Global_CI)
        grpXG.Text = m_cLocRM.GetString("grpXG.Text", Global_CI)
        chbXGridG.Text = m_cLocRM.GetString("chbXGridG.Text", Global_CI)
        grpXScaleG.Text = m_cLocRM.GetString("grpXScaleG.Text", Global_CI)
        chbXScaleAutoG.Text = m_cLocRM.GetString("chbXScaleAutoG.Text", Global_CI)
        lblXScaleMaxTitleG.Text = m_cLocRM.GetString("lblXScaleMaxTitleG.Text", Global_CI)
        lblXScaleMinTitleG.Text = m_cLocRM.GetString("lblXScaleMinTitleG.Text", Global_CI)
        lblXScaleDivTitleG.Text = m_cLocRM.GetString("lblXScaleDivTitleG.Text", Global_CI)
        lblXUnitScaleMaxG.Text = m_cLocRM.GetString("lblXUnitScaleMaxG.Text", Global_CI)
        lblXUnitScaleMinG.Text = m_cLocRM.GetString("lblXUnitScaleMinG.Text", Global_CI)
        grpXM.Text = m_cLocRM.GetString("grpXM.Text", Global_CI)
        chbXGridM.Text = m_cLocRM.GetString("chbXGridM.Text", Global_CI)
        grpXScaleM.Text = m_cLocRM.GetString("grpXScaleM.Text", Global_CI)
        lblXScaleSpanTitleM.Text = m_cLocRM.GetString("lblXScaleSpanTitleM.Text", Global_CI)
        lblXScaleDivTitleM.Text = m_cLocRM.GetString("lblXScaleDivTitleM.Text", Global_CI)
        lblXUnitScaleSpanG.Text = m_cLocRM.GetString("lblXUnitScaleSpanG.Text", Global_CI)
        lblXScaleMComment.Text = m_cLocRM.GetString("lblXScaleMComment.Text", Global_CI)
        grpY.Text = m_cLocRM.GetString("grpY.Text", Global_CI)
        btnCancel.Text = m_cLocRM.GetString("btnCancel.Text", Global_CI)
        btnOk.Text = m_cLocRM.GetString("btnOk.Text", Global_CI)
    End Sub

    ''' <summary>
    ''' Fills both scale-division combo boxes and defines the grid layout: 1 header column, 8 data
    ''' columns, and nNumOfGraphMax rows. This must run before InitSetControlinForm, which selects
    ''' combo items and writes grid cells.
    ''' </summary>
    Private Sub SetControlinForm()
        Dim nHeight As Integer

        With cboXScaleDivG
            Dim cItems As System.Windows.Forms.ComboBox.ObjectCollection
            .DropDownStyle = ComboBoxStyle.DropDownList
            cItems = .Items
            cItems.Clear()
            ' Offers the division counts 1 to 10 as strings from GetScaleDivString.
            ' GetComboBoxSelectIndex later matches stored values against these same strings.
            For i = 1 To 10
                cItems.Add(m_cConst.GetScaleDivString(i))
            Next
            cItems = Nothing
        End With

        With cboXScaleDivM
            Dim cItems As System.Windows.Forms.ComboBox.ObjectCollection
            .DropDownStyle = ComboBoxStyle.DropDownList
            cItems = .Items
            cItems.Clear()
            For i = 1 To 10
                cItems.Add(m_cConst.GetScaleDivString(i))
            Next
            cItems = Nothing
        End With

        ' Rows are one pixel taller than the edit box, so txtInput fits inside a cell when it is
        ' placed over that cell's rectangle.
        nHeight = txtInput.Height + 1

        With uMyGrid
            .nRowHeight = nHeight
            ' One grid row per Y axis. Grid row r shows cYAxisConds(r + 1) throughout the form.
            .nNumOfRow = m_cTempGraphTYCond.nNumOfGraphMax
            .nHeaderNumOfCol = 1
            .nDataNumOfCol = 8
            '列の構造体を設定する
            With .cHeaderColumnConds
                ' The header column is 40 pixels wide, and its caption comes from resource S001.
                .SetColumn(0, 40, nHeight, 1, True, m_cLocRM.GetString("S001", Global_CI), String.Empty, StringAlignment.Center, StringAlignment.Center)
            End With
            With .cDataColumnConds
                ' The SetColumn calls are in eDataColIndex order: on/off, channel, name, grid,
                ' scale auto, scale maximum, scale minimum and scale division. Their captions come
                ' from resources S002 to S011.
                .SetColumn(0, 54, nHeight, 1, True, m_cLocRM.GetString("S002", Global_CI), String.Empty, StringAlignment.Center, StringAlignment.Center)
                .SetColumn(1, 54, nHeight, 2, True, m_cLocRM.GetString("S003", Global_CI), m_cLocRM.GetString("S004", Global_CI), StringAlignment.Center, StringAlignment.Center)
                .SetColumn(2, 120, nHeight, 1, False, m_cLocRM.GetString("S003", Global_CI), m_cLocRM.GetString("S005", Global_CI), StringAlignment.Center, StringAlignment.Near)
                .SetColumn(3, 54, nHeight, 1, True, m_cLocRM.GetString("S006", Global_CI), String.Empty, StringAlignment.Center, StringAlignment.Center)
                .SetColumn(4, 54, nHeight, 4, True, m_cLocRM.GetString("S007", Global_CI), m_cLocRM.GetString("S008", Global_CI), StringAlignment.Center, StringAlignment.Center)
                .SetColumn(5, 72, nHeight, 3, True, m_cLocRM.GetString("S007", Global_CI), m_cLocRM.GetString("S009", Global_CI), StringAlignment.Center, StringAlignment.Center)
                .SetColumn(6, 72, nHeight, 2, True, m_cLocRM.GetString("S007", Global_CI), m_cLocRM.GetString("S010", Global_CI), StringAlignment.Center, StringAlignment.Center)
                .SetColumn(7, 54, nHeight, 1, True, m_cLocRM.GetString("S007", Global_CI), m_cLocRM.GetString("S011", Global_CI), StringAlignment.Center, StringAlignment.Center)
            End With
            ' CreateItems comes after all SetColumn calls, so the cells are built from the
            ' finished column definitions.
            .CreateItems()
            '列の色を設定する
            .tHeaderFixedBackBaseColor = System.Drawing.SystemColors.Control
            .tHeaderFixedForeBaseColor = System.Drawing.SystemColors.WindowText
            .tDataFixedBackBaseColor = System.Drawing.SystemColors.Control
            .tDataFixedForeBaseColor = System.Drawing.SystemColors.WindowText
            .tHeaderBackBaseColor = System.Drawing.SystemColors.Control
            .tHeaderForeBaseColor = System.Drawing.SystemColors.WindowText
            .tDataBackBaseColor = System.Drawing.SystemColors.Window
            .tDataForeBaseColor = System.Drawing.SystemColors.WindowText
            .blnHScrollBar = True
            .blnVScrollBar = True
        End With
    End Sub

    ''' <summary>
    ''' Copies the working copy into the X-axis controls and fills one grid row per Y axis. It also
    ''' hides the edit box and wires the context menu. The guard flag is False for the whole routine
    ''' and becomes True only at the end.
    ''' </summary>
    Private Sub InitSetControlinForm()
        m_blnInitSetControlinForm = False
        With m_cTempGraphTYCond
            '全体
            chbXGridG.Checked = GetBoolean_FromOnOff(.cXAxisCond.nGridOnOff)
            chbXScaleAutoG.Checked = GetBoolean_FromOnOff(.cXAxisCond.nScaleAutoOnOff)
            txtXScaleMaxG.Text = .cXAxisCond.sngScaleMax.ToString
            txtXScaleMinG.Text = .cXAxisCond.sngScaleMin.ToString
            ' Becomes -1, leaving the combo box with no selection, when the stored division has no
            ' matching entry among the items 1 to 10.
            cboXScaleDivG.SelectedIndex = GetComboBoxSelectIndex(cboXScaleDivG)
            ' The manual maximum, minimum and division controls are enabled only while automatic
            ' scaling is off.
            SetEnabled_XScaleG(chbXScaleAutoG.Checked = False)

            chbXGridM.Checked = GetBoolean_FromOnOff(.cXAxisMoniCond.nGridOnOff)
            ' The monitor span text box shows and edits the X monitor condition's sngScaleMax.
            txtXScaleSpanM.Text = .cXAxisMoniCond.sngScaleMax.ToString
            cboXScaleDivM.SelectedIndex = GetComboBoxSelectIndex(cboXScaleDivM)
            ' Rows are filled with 1-based indexes, from 1 to nNumOfGraphMax.
            For i = 1 To .nNumOfGraphMax
                SetMyData(i)
            Next
        End With
        uMyGrid.SetSelected(0, 0, 0, 0)
        txtInput.Visible = False
        txtInput.BorderStyle = BorderStyle.FixedSingle
        ' Each call adds another Popup handler. Load calls this routine once, so the menu is
        ' rebuilt once per popup.
        AddHandler m_cCMenu.Popup, AddressOf PopupEventHandler
        uMyGrid.ContextMenu = m_cCMenu
        If m_blnXMoniSet = False Then
            grpXM.Visible = False
        End If
        m_blnInitSetControlinForm = True
    End Sub

    ''' <summary>
    ''' Chooses the stored division by the combo box's Name, converts it with the same
    ''' GetScaleDivString used to fill the items, and returns the first matching index. It returns
    ''' -1 when there is no match or when the name is not one of the two shown.
    ''' </summary>
    Private Function GetComboBoxSelectIndex(ByVal cbo As ComboBox) As Integer
        Dim nIndex As Integer = -1
        Dim sScaleDiv As String = String.Empty
        With m_cTempGraphTYCond
            Select Case cbo.Name
                Case "cboXScaleDivG"
                    sScaleDiv = m_cConst.GetScaleDivString(.cXAxisCond.nScaleDiv)
                Case "cboXScaleDivM"
                    sScaleDiv = m_cConst.GetScaleDivString(.cXAxisMoniCond.nScaleDiv)
            End Select
        End With
        For i = 0 To cbo.Items.Count - 1
            If cbo.Items.Item(i).ToString = sScaleDiv Then
                nIndex = i
                Exit For
            End If
        Next
        GetComboBoxSelectIndex = nIndex
    End Function


    '****************************************************************************
    '*【機能】０ or 1 を False or True に変換する
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Function GetBoolean_FromOnOff(ByVal nOnOff As Integer) As Boolean
        ' A value that is neither nOff nor nOn matches no case and falls through to the function's
        ' default, False.
        Select Case nOnOff
            Case clsConst.eOnOff.nOff
                GetBoolean_FromOnOff = False
            Case clsConst.eOnOff.nOn
                GetBoolean_FromOnOff = True
        End Select
    End Function

    '****************************************************************************
    '*【機能】False or True を ０ or 1 に変換する
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Function GetOnOff_FromBoolean(ByVal blnPara As Boolean) As Integer
        Const conOn As Boolean = True
        ' Maps False to nOff and True to nOn. Because the input is Boolean, one of the two cases
        ' always matches.
        Select Case blnPara
            Case False
                GetOnOff_FromBoolean = clsConst.eOnOff.nOff
            Case conOn
                GetOnOff_FromBoolean = clsConst.eOnOff.nOn
        End Select
    End Function

    '****************************************************************************
    '*【機能】 cConditionのデータを、cHeadersとcDatasの内容にセットする
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub SetMyData(ByVal nStep As Integer)
        ' Writes Y axis nStep (1-based) into grid row nStep - 1. The cells are the header letter
        ' and all eight data cells, and the three on/off cells also get their text color.
        Dim cAxisCond As clsAxisCond

        With m_cTempGraphTYCond
            cAxisCond = .cYAxisConds(nStep)
            ' Prepares row nStep in each item collection before any values are written to that
            ' row.
            m_cHeaders.SetInit(nStep, True)
            ' Adds 0x40 to the step to get the row letter: step 1 gives 0x41 "A", step 2 gives
            ' "B", and so on.
            m_cHeaders.SetValueByKey(eHeaderColIndex.nNo, nStep - 1, Convert.ToChar(nStep + &H40).ToString)
            m_cDatas.SetInit(nStep, True)
            m_cDatas.SetValueByKey(eDataColIndex.nOnOff, nStep - 1, m_cConst.GetOnOffString(cAxisCond.nOnOff))
            m_cDatas.SetValueByKey(eDataColIndex.nCh, nStep - 1, cAxisCond.nCh.ToString("000"))
            m_cDatas.SetValueByKey(eDataColIndex.nName, nStep - 1, cAxisCond.sName)
            m_cDatas.SetValueByKey(eDataColIndex.nGrid, nStep - 1, m_cConst.GetOnOffString(cAxisCond.nGridOnOff))
            m_cDatas.SetValueByKey(eDataColIndex.nScaleAuto, nStep - 1, m_cConst.GetOnOffString(cAxisCond.nScaleAutoOnOff))
            m_cDatas.SetValueByKey(eDataColIndex.nScaleMax, nStep - 1, cAxisCond.sngScaleMax.ToString)
            m_cDatas.SetValueByKey(eDataColIndex.nScaleMin, nStep - 1, cAxisCond.sngScaleMin.ToString)
            m_cDatas.SetValueByKey(eDataColIndex.nScaleDiv, nStep - 1, m_cConst.GetScaleDivString(cAxisCond.nScaleDiv))
            'ON/OFF
            SetGridForColor_ByOnOff(uMyGrid, nStep - 1, eDataColIndex.nOnOff, cAxisCond.nOnOff)
            'グリッド
            SetGridForColor_ByOnOff(uMyGrid, nStep - 1, eDataColIndex.nGrid, cAxisCond.nGridOnOff)
            '自動スケール
            SetGridForColor_ByOnOff(uMyGrid, nStep - 1, eDataColIndex.nScaleAuto, cAxisCond.nScaleAutoOnOff)
        End With
    End Sub

    '****************************************************************************
    '*【機能】 ON OFF の内容を表すセルの文字色を設定する
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub SetGridForColor_ByOnOff(ByRef uMyGrid As uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal nOnOff As Integer)
        ' On cells are drawn in blue. Off cells and any other value use the normal window text
        ' color.
        Select Case nOnOff
            Case clsConst.eOnOff.nOff
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
            Case clsConst.eOnOff.nOn
                uMyGrid.SetDataForeColor(nRow, nCol, Color.Blue)
            Case Else
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
        End Select
    End Sub

    '****************************************************************************
    '*【機能】 引数で渡された Col を見て、On Off文字列の色を設定する
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub SetGridForColor_ByOnOff(ByRef uMyGrid As uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal nOnOff As Integer, ByVal nHardOnOff As Integer)
        ' When nHardOnOff is off, or anything other than on, the cell is grayed with ControlDark
        ' whatever nOnOff is. Only when it is on does nOnOff choose between blue and normal text.
        Select Case nHardOnOff
            Case clsConst.eOnOff.nOff
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.ControlDark)
            Case clsConst.eOnOff.nOn
                Select Case nOnOff
                    Case clsConst.eOnOff.nOff
                        uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
                    Case clsConst.eOnOff.nOn
                        uMyGrid.SetDataForeColor(nRow, nCol, Color.Blue)
                    Case Else
                        uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
                End Select
            Case Else
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.ControlDark)
        End Select


    End Sub

    '****************************************************************************
    '*【機能】入力文字列の書式・範囲チェック
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub InputCheck(ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String)
        ' Validates the text s for grid cell (nRow, nCol) and writes an accepted value into the
        ' working copy. The cell is then rewritten from the stored value and the edit box is
        ' hidden. Rejected input therefore shows the previous value again. Commit keys, leaving
        ' the box and pasting all call this routine.
        Dim nTemp As Integer = 0
        Dim sngTemp As Single
        Dim sTemp As String = String.Empty

        Dim cCheck As New clsInputCheck
        ' Grid rows are 0-based and cYAxisConds keys are 1-based, so row 0 edits axis 1.
        Dim cYAxisCond As clsAxisCond = m_cTempGraphTYCond.cYAxisConds(nRow + 1)
        Select Case nCol
            Case eDataColIndex.nOnOff
                nTemp = m_cConst.GetOnOffNumber(s)
                ' GetOnOffNumber must return 0 or 1. Any other result, for example a negative
                ' value for unknown text, restores the current stored string.
                If nTemp < 0 OrElse nTemp > 1 Then
                    s = m_cConst.GetOnOffString(cYAxisCond.nOnOff)
                Else
                    cYAxisCond.nOnOff = nTemp
                    'ON/OFF
                    SetGridForColor_ByOnOff(uMyGrid, nRow, nCol, cYAxisCond.nOnOff)
                End If
            Case eDataColIndex.nCh
                ' The channel is accepted only when it parses as an integer and
                ' m_cDraConds.CheckCh accepts it. The name is then looked up from the channel and
                ' written into the name cell of the same row, so the two cells stay paired.
                If cCheck.Integer32(s, nTemp) = 0 AndAlso m_cDraConds.CheckCh(nTemp) Then
                    cYAxisCond.nCh = nTemp
                    cYAxisCond.sName = m_cDraConds.GetName_FromSeries(cYAxisCond.nCh)
                    uMyGrid.SetText(nRow, eDataColIndex.nName, cYAxisCond.sName)
                End If
                s = cYAxisCond.nCh.ToString("000")
            Case eDataColIndex.nName
                ' The reverse of the channel case: an accepted name sets the channel through
                ' GetChSeries_FromName and refreshes the channel cell as three digits.
                If cCheck.IsString(s, sTemp) = 0 AndAlso m_cDraConds.CheckName(sTemp) Then
                    cYAxisCond.sName = sTemp
                    cYAxisCond.nCh = m_cDraConds.GetChSeries_FromName(cYAxisCond.sName)
                    uMyGrid.SetText(nRow, eDataColIndex.nCh, cYAxisCond.nCh.ToString("000"))
                End If
                s = cYAxisCond.sName
            Case eDataColIndex.nGrid
                nTemp = m_cConst.GetOnOffNumber(s)
                If nTemp < 0 OrElse nTemp > 1 Then
                    s = m_cConst.GetOnOffString(cYAxisCond.nGridOnOff)
                Else
                    cYAxisCond.nGridOnOff = nTemp
                    'ON/OFF
                    SetGridForColor_ByOnOff(uMyGrid, nRow, nCol, cYAxisCond.nGridOnOff)
                End If
            Case eDataColIndex.nScaleAuto
                nTemp = m_cConst.GetOnOffNumber(s)
                If nTemp < 0 OrElse nTemp > 1 Then
                    s = m_cConst.GetOnOffString(cYAxisCond.nScaleAutoOnOff)
                Else
                    cYAxisCond.nScaleAutoOnOff = nTemp
                    'ON/OFF
                    SetGridForColor_ByOnOff(uMyGrid, nRow, nCol, cYAxisCond.nScaleAutoOnOff)
                End If
            Case eDataColIndex.nScaleMax
                ' The maximum and minimum are parsed independently, and their relative order is
                ' not checked.
                If cCheck.Real(s, sngTemp) = 0 Then
                    cYAxisCond.sngScaleMax = sngTemp
                End If
                s = cYAxisCond.sngScaleMax.ToString
            Case eDataColIndex.nScaleMin
                If cCheck.Real(s, sngTemp) = 0 Then
                    cYAxisCond.sngScaleMin = sngTemp
                End If
                s = cYAxisCond.sngScaleMin.ToString
            Case eDataColIndex.nScaleDiv
                ' Integer32 receives 1 and 10 as bounds, matching the ten choices that the combo
                ' boxes and the context menu offer.
                If cCheck.Integer32(s, nTemp, 1, 10) = 0 Then
                    cYAxisCond.nScaleDiv = nTemp
                End If
                s = cYAxisCond.nScaleDiv.ToString
        End Select
        ' Writes back either the accepted value or the old value, already formatted by the branch
        ' above. A column not listed in the Select writes s back unchanged.
        uMyGrid.SetText(nRow, nCol, s)
        cCheck = Nothing
        txtInput.Visible = False
    End Sub

    '****************************************************************************
    '*【機能】X軸の各コントロールのEnableプロパティを設定する
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub SetEnabled_XScaleG(ByVal blnPara As Boolean)
        ' Passed True while automatic scaling is off, so the manual X scale inputs are editable
        ' only in that state.
        txtXScaleMaxG.Enabled = blnPara
        txtXScaleMinG.Enabled = blnPara
        cboXScaleDivG.Enabled = blnPara
    End Sub

    '****************************************************************************
    '*【機能】X軸の各コントロールのEnableプロパティを設定する
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub SetEnabled_XScaleM(ByVal blnPara As Boolean)
        ' Enables or disables the X monitor span and division inputs together.
        txtXScaleSpanM.Enabled = blnPara
        cboXScaleDivM.Enabled = blnPara
    End Sub

    '****************************************************************************
    '*【機能】フォームの初期設定
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub frmGraphTYCond_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'カレントデータのコピー
        m_cTempGraphTYCond.CopyProperties(m_cGraphTYCond)
        ' Refreshes each Y axis name from its channel in the working copy, so the grid shows
        ' m_cDraConds' current names rather than the stored ones.
        For Each cAxisCond As clsAxisCond In m_cTempGraphTYCond.cYAxisConds.GetValueList
            cAxisCond.sName = m_cDraConds.GetName_FromSeries(cAxisCond.nCh)
        Next
        'フォームの表示文字列を設定
        SetFormTitle()
        'コントロールの設定
        SetControlinForm()
        'フォームの初期化
        InitSetControlinForm()
        'フォームのサイズ設定
        Me.Size = New Size(619, 482)
        ' Centers the dialog on its Owner, which must be set before Show. For example, an owner at
        ' Left 100 and 1019 pixels wide gives a form 619 pixels wide a Left of 100 + (1019 - 619)
        ' \ 2 = 300.
        Me.Location = New Point(Me.Owner.Left + (Me.Owner.Width - Me.Width) \ 2, Me.Owner.Top + (Me.Owner.Height - Me.Height) \ 2)
        ' Starts the monitor processes when m_blnMoni_MainDlg is set; otherwise it does nothing.
        Moni()
    End Sub

    ''' <summary>
    ''' A user close while processes are running is cancelled, and Moni then sets blnCanceled on
    ''' every process. The form closes later, from End_Moni_SetForm, after the last process ends and
    ''' the running flag is cleared.
    ''' </summary>
    Private Sub frmGraphTYCond_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Select Case e.CloseReason
            Case System.Windows.Forms.CloseReason.UserClosing
                If m_blnProcess_SetGraphTYAndMoni Then
                    e.Cancel = True
                    Moni()
                End If
        End Select
    End Sub


    '****************************************************************************
    '*【機能】フォームのリサイズを行う
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub frmGraphTYCond_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'X軸フレームの位置設定
        grpX.Location = New Point(4, 4)
        'はずし、キャンセルボタンの位置設定
        With btnCancel
            ' Cancel sits 6 pixels from the right edge and 4 from the bottom of the client area.
            ' OK sits 4 pixels to the left of Cancel.
            .Location = New Point(Me.ClientRectangle.Width - (btnCancel.Width + 6), Me.ClientRectangle.Height - (btnCancel.Height + 4))
        End With
        'ＯＫボタンの位置設定
        With btnOk
            .Location = New Point(Me.ClientRectangle.Width - (.Width + 4 + btnCancel.Width + 6), Me.ClientRectangle.Height - (.Height + 4))
        End With
        'Ｙ軸フレームの位置設定
        With grpY
            ' grpY fills the area from 4 pixels below grpX down to 4 pixels above OK. Its resize
            ' event then sizes pnlY, and pnlY's resize sizes the grid, so one form resize flows
            ' through all three.
            .Location = New Point(4, grpX.Top + grpX.Height + 4)
            .Size = New Size(Me.ClientRectangle.Width - (.Left + 4), btnOk.Top - (.Top + 4))
        End With
    End Sub

    '****************************************************************************
    '*【機能】リサイズ処理：Ｙ軸グリッド用パネル
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub grpY_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpY.Resize
        'フレームのリサイズ処理
        With pnlY
            ' Starts the panel 16 pixels down, leaving room for the group box caption, with a
            ' 4-pixel margin on the other sides.
            .Location = New Point(4, 16)
            .Size = New Size(grpY.ClientRectangle.Width - (.Left + 4), grpY.ClientRectangle.Height - (.Top + 4))
        End With
    End Sub

    '****************************************************************************
    '*【機能】リサイズ処理：Ｙ軸グリッド用GRID
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub pnlY_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlY.Resize
        'フレームのリサイズ処理
        With uMyGrid
            ' The grid fills the whole panel.
            .Location = New Point(0, 0)
            .Size = New Size(pnlY.ClientRectangle.Width, pnlY.ClientRectangle.Height)
        End With
    End Sub

#Region "uctlMyGridイベントハンドラ"
    ''' <summary>
    ''' A grid double-click goes to uMyGrid_DoubleClick, which Space also uses.
    ''' </summary>
    Private Sub uMyGrid_evtDoubleClick(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle) Handles uMyGrid.evtDoubleClick
        uMyGrid_DoubleClick(nRow, nCol, rectI)
    End Sub

    Private Sub uMyGrid_evtKeyDown(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle, ByVal e As System.Windows.Forms.KeyEventArgs) Handles uMyGrid.evtKeyDown
        ' Space works like a double-click on the current cell. Any key other than Space or Tab
        ' hides the edit box.
        If e.KeyCode = Keys.Space Then
            uMyGrid_DoubleClick(nRow, nCol, rectI)

        ElseIf e.KeyCode = Keys.Tab Then
            If (e.Shift) Then
            Else
            End If
        Else
            txtInput.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' On/off columns toggle at once. The other columns open txtInput over the cell rectangle,
    ''' prefilled with the cell text, and the value is committed later by InputCheck.
    ''' </summary>
    Private Sub uMyGrid_DoubleClick(ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle)
        Dim nTemp As Integer
        Dim blnInput As Boolean = False
        Dim cYAxisCond As clsAxisCond

        ' Grid row nRow is axis nRow + 1.
        cYAxisCond = m_cTempGraphTYCond.cYAxisConds(nRow + 1)
        Select Case nCol
            Case eDataColIndex.nOnOff   'ON/OFF
                '1増やして0～1の範囲に対し剰余で表現
                ' (0＋1)‰2　→　1
                ' (1＋1)‰2　→　0
                Math.DivRem(cYAxisCond.nOnOff + 1, 2, nTemp)
                cYAxisCond.nOnOff = nTemp
                ' CondChange redraws the toggled cell's text and color, and Refresh repaints the
                ' grid.
                CondChange(nRow, nCol, cYAxisCond)
                uMyGrid.Refresh()
            Case eDataColIndex.nCh  'CH.
                blnInput = True
            Case eDataColIndex.nName    '名称
                blnInput = True
            Case eDataColIndex.nGrid
                '1増やして0～1の範囲に対し剰余で表現
                ' (0＋1)‰2　→　1
                ' (1＋1)‰2　→　0
                Math.DivRem(cYAxisCond.nGridOnOff + 1, 2, nTemp)
                cYAxisCond.nGridOnOff = nTemp
                CondChange(nRow, nCol, cYAxisCond)
                uMyGrid.Refresh()
            Case eDataColIndex.nScaleAuto   '自動スケール
                '1増やして0～1の範囲に対し剰余で表現
                ' (0＋1)‰2　→　1
                ' (1＋1)‰2　→　0
                Math.DivRem(cYAxisCond.nScaleAutoOnOff + 1, 2, nTemp)
                cYAxisCond.nScaleAutoOnOff = nTemp
                CondChange(nRow, nCol, cYAxisCond)
                uMyGrid.Refresh()
            Case eDataColIndex.nScaleMax
                blnInput = True
            Case eDataColIndex.nScaleMin
                blnInput = True
            Case eDataColIndex.nScaleDiv
                blnInput = True
        End Select
        'インプットボックスの表示
        If blnInput Then
            ' The box is hidden first and then placed, filled, shown, brought to the front and
            ' focused, so it appears on top of the grid over the new cell.
            With txtInput
                .Visible = False
                .Bounds = rectI
                .Text = uMyGrid.GetText(nRow, nCol)
                .Visible = True
                .BringToFront()
                .Focus()
            End With
        End If
    End Sub

    '****************************************************************************
    '*【機能】uctlMyGridのマウスダウンイベントハンドラ
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub uMyGrid_evtMouseDown(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uMyGrid.evtMouseDown
        ' The menu is reassigned on every mouse down, and any open edit is hidden without being
        ' committed.
        uMyGrid.ContextMenu = m_cCMenu
        txtInput.Visible = False
    End Sub

    Private Sub uMyGrid_evtMouseMove(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uMyGrid.evtMouseMove
        If nRow < 0 Then Exit Sub

    End Sub

    ''' <summary>
    ''' Scrolling, moving the splitter, grid focus and resizing all hide the edit box, because its
    ''' position would no longer match the cell.
    ''' </summary>
    Private Sub uMyGrid_evtScroll(ByVal Sender As Object) Handles uMyGrid.evtScroll
        txtInput.Visible = False
    End Sub

    Private Sub uMyGrid_evtSplitMouseDown(ByVal sender As Object) Handles uMyGrid.evtSplitMouseDown
        txtInput.Visible = False
    End Sub

    Private Sub uMyGrid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles uMyGrid.GotFocus
        txtInput.Visible = False
    End Sub

    Private Sub uMyGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles uMyGrid.Leave
    End Sub

    Private Sub uMyGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles uMyGrid.Resize
        txtInput.Visible = False
    End Sub
#End Region

#Region "インプットボックスイベントハンドラ"
    Private Sub txtInput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInput.KeyPress

        ' Enter commits the text to the grid's current cell and returns focus to the grid.
        If e.KeyChar = m_chrCR Then
            e.Handled = True
            InputCheck(uMyGrid.nRow, uMyGrid.nCol, txtInput.Text)
            uMyGrid.Focus()

        ElseIf e.KeyChar = m_chrESC Then
            ' Escape is swallowed, and the box and its text are left as they are.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Leaving the edit box also commits its text to the grid's current cell.
    ''' </summary>
    Private Sub txtInput_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInput.Leave
        InputCheck(uMyGrid.nRow, uMyGrid.nCol, txtInput.Text)
    End Sub
#End Region
    ''' <summary>
    ''' Used by the context-menu handlers to call CondChange through a delegate. Invoke on a
    ''' delegate runs synchronously on the calling thread.
    ''' </summary>
    Private Delegate Sub CondChangeDelegate(ByVal nRow As Integer, ByVal nCol As Integer, ByVal c As clsAxisCond)
    ''' <summary>
    ''' Redraws the cells of one row after its clsAxisCond has changed. For the channel and name
    ''' columns, it also derives the partner field from m_cDraConds and writes it into the condition
    ''' and the other cell, so it updates data as well as display.
    ''' </summary>
    Private Sub CondChange(ByVal nRow As Integer, ByVal nCol As Integer, ByVal c As clsAxisCond)
        Select Case nCol
            Case eDataColIndex.nOnOff
                uMyGrid.SetText(nRow, nCol, m_cConst.GetOnOffString(c.nOnOff))
                SetGridForColor_ByOnOff(uMyGrid, nRow, nCol, c.nOnOff)
            Case eDataColIndex.nCh
                uMyGrid.SetText(nRow, nCol, c.nCh.ToString("000"))
                ' The name follows the new channel and is stored in the condition, not only shown
                ' in the grid.
                c.sName = m_cDraConds.GetName_FromSeries(c.nCh)
                uMyGrid.SetText(nRow, eDataColIndex.nName, c.sName)
            Case eDataColIndex.nName
                uMyGrid.SetText(nRow, nCol, c.sName)
                c.nCh = m_cDraConds.GetChSeries_FromName(c.sName)
                uMyGrid.SetText(nRow, eDataColIndex.nCh, c.nCh.ToString("000"))
            Case eDataColIndex.nGrid
                uMyGrid.SetText(nRow, nCol, m_cConst.GetOnOffString(c.nGridOnOff))
                SetGridForColor_ByOnOff(uMyGrid, nRow, nCol, c.nGridOnOff)
            Case eDataColIndex.nScaleAuto
                uMyGrid.SetText(nRow, nCol, m_cConst.GetOnOffString(c.nScaleAutoOnOff))
                SetGridForColor_ByOnOff(uMyGrid, nRow, nCol, c.nScaleAutoOnOff)
            Case eDataColIndex.nScaleMax
                uMyGrid.SetText(nRow, nCol, c.sngScaleMax.ToString)
            Case eDataColIndex.nScaleMin
                uMyGrid.SetText(nRow, nCol, c.sngScaleMin.ToString)
            Case eDataColIndex.nScaleDiv
                uMyGrid.SetText(nRow, nCol, c.nScaleDiv.ToString)
        End Select
    End Sub

    Private Sub txtAny_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles _
                            txtXScaleMaxG.KeyPress, txtXScaleMinG.KeyPress, txtXScaleSpanM.KeyPress
        ' Enter in an X-axis text box validates it in place. Leaving the box does the same.
        If e.KeyChar = m_chrCR Then
            e.Handled = True
            InputCheckTextBox(sender)
        End If
    End Sub

    Private Sub txtAny_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
                            txtXScaleMaxG.Leave, txtXScaleMinG.Leave, txtXScaleSpanM.Leave
        InputCheckTextBox(sender)
    End Sub

    ''' <summary>
    ''' Parses the sending box's text as a real number and stores it in the matching X-axis field.
    ''' The box is then reset from the stored value, so invalid text reverts. The sender must be a
    ''' TextBox, because the cast comes first.
    ''' </summary>
    Private Sub InputCheckTextBox(ByVal sender As Object)
        Dim sResult As String = String.Empty
        Dim sngTemp As Single
        Dim cText As TextBox = CType(sender, System.Windows.Forms.TextBox)
        ' The span box for the X monitor condition writes its value into sngScaleMax.
        With New clsInputCheck
            If sender Is txtXScaleMaxG Then
                If .Real(cText.Text, sngTemp) = 0 Then
                    'OKの場合
                    m_cTempGraphTYCond.cXAxisCond.sngScaleMax = sngTemp
                End If
                cText.Text = m_cTempGraphTYCond.cXAxisCond.sngScaleMax.ToString
            ElseIf sender Is txtXScaleMinG Then
                If .Real(cText.Text, sngTemp) = 0 Then
                    'OKの場合
                    m_cTempGraphTYCond.cXAxisCond.sngScaleMin = sngTemp
                End If
                cText.Text = m_cTempGraphTYCond.cXAxisCond.sngScaleMin.ToString
            ElseIf sender Is txtXScaleSpanM Then
                If .Real(cText.Text, sngTemp) = 0 Then
                    'OKの場合
                    m_cTempGraphTYCond.cXAxisMoniCond.sngScaleMax = sngTemp
                End If
                cText.Text = m_cTempGraphTYCond.cXAxisMoniCond.sngScaleMax.ToString
            End If
        End With
    End Sub

    Private Sub chbAny_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles chbXGridG.Click, chbXGridM.Click, chbXScaleAutoG.Click
        Dim cChb As CheckBox
        ' Ignored until InitSetControlinForm finishes. Toggling auto scale also enables or
        ' disables the manual X scale inputs.
        If m_blnInitSetControlinForm Then
            cChb = CType(sender, System.Windows.Forms.CheckBox)
            If sender Is chbXGridG Then
                m_cTempGraphTYCond.cXAxisCond.nGridOnOff = GetOnOff_FromBoolean(cChb.Checked)
            ElseIf sender Is chbXScaleAutoG Then
                m_cTempGraphTYCond.cXAxisCond.nScaleAutoOnOff = GetOnOff_FromBoolean(cChb.Checked)
                SetEnabled_XScaleG(cChb.Checked = False)
            ElseIf sender Is chbXGridM Then
                m_cTempGraphTYCond.cXAxisMoniCond.nGridOnOff = GetOnOff_FromBoolean(cChb.Checked)
            End If
        End If
    End Sub

    Private Sub cboAny_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboXScaleDivG.SelectedIndexChanged, cboXScaleDivM.SelectedIndexChanged
        Dim cCbo As ComboBox
        ' Ignored until initialization finishes, so setting SelectedIndex during setup does not
        ' write back. Integer.Parse reads the selected text, which is one of the strings 1 to 10
        ' added in SetControlinForm.
        If m_blnInitSetControlinForm Then
            cCbo = CType(sender, System.Windows.Forms.ComboBox)
            If sender Is cboXScaleDivG Then
                m_cTempGraphTYCond.cXAxisCond.nScaleDiv = Integer.Parse(cCbo.Text)
            ElseIf sender Is cboXScaleDivM Then
                m_cTempGraphTYCond.cXAxisMoniCond.nScaleDiv = Integer.Parse(cCbo.Text)
            End If
        End If
    End Sub

    '****************************************************************************
    '*【機能】 [はずし]ボタンクリック時の処理
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Closes without applying. When processes are running, FormClosing turns this into a
        ' cancellation instead.
        Me.Close()
    End Sub

    '****************************************************************************
    '*【機能】[OK]ボタンクリック時の処理
    '*【戻値】
    '*【注意】
    '****************************************************************************
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim i As Integer
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Closes directly when nothing changed. Without monitoring, the conditions are applied and
        ' the form closes. With monitoring, the ready counter is set to the number of monitor
        ' controls and each process is flagged. The process callbacks finish the work through
        ' SetGraphTYCond_OnMoni.
        If CheckCond() = 0 Then
            Close()
        Else
            If m_blnMoni_MainDlg = False Then
                SetGraphTYCond()
                Close()
                Exit Sub
            End If
            ' Must be set before the flags, so that every evtChangeReady decrements a counter that
            ' starts at the full number of monitor controls.
            m_nProcessCount_SetGraphTY = m_cDraCtrls.Count
            For i = 0 To m_cProcess_SetGraphTYAndMoni.Length - 1
                m_cProcess_SetGraphTYAndMoni(i).nFlagSet = 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies the working copy to the caller's object, refreshes each Y axis name and unit from
    ''' its channel, calls SetYAxisValidConds, and raises evtChange.
    ''' </summary>
    Private Sub SetGraphTYCond()
        Dim blnChange_XAxisMoniCond_MaxDiv As Boolean
        ' Compared before SetCond, because after the copy both objects are equal and this result
        ' would always be False.
        blnChange_XAxisMoniCond_MaxDiv = m_cGraphTYCond.EqualProperties_XAxisMoniCond_MaxDiv(m_cTempGraphTYCond) = False
        SetCond()
        ' Reads through the cGraphTYCond property, which returns the same object as
        ' m_cGraphTYCond.
        For Each cAxisCond As clsAxisCond In cGraphTYCond.cYAxisConds.GetValueList
            cAxisCond.sName = m_cDraConds.GetName_FromSeries(cAxisCond.nCh)
            cAxisCond.sUnit = m_cDraConds.GetUnit_FromSeries(cAxisCond.nCh)
        Next

        With m_cGraphTYCond

            .SetYAxisValidConds()
        End With
        RaiseEvent evtChange(Me, blnChange_XAxisMoniCond_MaxDiv)
    End Sub

    ''' <summary>
    ''' The target of the marshalled call from SetGraphTYCond_OnMoni once all processes are ready.
    ''' </summary>
    Private Sub SetGraphTYCondAndClose()
        SetGraphTYCond()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Rebuilds the context menu for the grid's current column. Each column gets its own value
    ''' choices, followed by Copy and Paste, and the scale maximum and minimum columns get only Copy
    ''' and Paste. When no row is selected (nRow = -1), the menu is not rebuilt.
    ''' </summary>
    Private Sub PopupEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cCMenu As ContextMenu = Me.m_cCMenu
        ' SourceControl is cast to uctlMyGrid before the Is check below, so this handler assumes
        ' the menu was opened over a grid.
        If (CType(cCMenu.SourceControl, MyGrid.uctlMyGrid)).nRow = -1 Then
            Exit Sub
        End If

        If cCMenu.SourceControl Is uMyGrid Then
            cCMenu.MenuItems.Clear()
            Select Case uMyGrid.nCol
                Case eDataColIndex.nOnOff
                    cMenuAddItem_OnOff(cCMenu.MenuItems)
                    cMenuAddItem_CopyPaste(cCMenu.MenuItems)
                Case eDataColIndex.nCh
                    cMenuAddItem_Ch(cCMenu.MenuItems)
                    cMenuAddItem_CopyPaste(cCMenu.MenuItems)
                Case eDataColIndex.nName
                    cMenuAddItem_Name(cCMenu.MenuItems)
                    cMenuAddItem_CopyPaste(cCMenu.MenuItems)
                Case eDataColIndex.nGrid
                    cMenuAddItem_OnOff(cCMenu.MenuItems)
                    cMenuAddItem_CopyPaste(cCMenu.MenuItems)
                Case eDataColIndex.nScaleAuto
                    cMenuAddItem_OnOff(cCMenu.MenuItems)
                    cMenuAddItem_CopyPaste(cCMenu.MenuItems)
                Case eDataColIndex.nScaleMax, eDataColIndex.nScaleMin
                    cMenuAddItem_CopyPaste(cCMenu.MenuItems)
                Case eDataColIndex.nScaleDiv
                    cMenuAddItem_ScaleDiv(cCMenu.MenuItems)
                    cMenuAddItem_CopyPaste(cCMenu.MenuItems)
            End Select
        End If
        cCMenu = Nothing
    End Sub

    ''' <summary>
    ''' Adds Copy and then Paste. Paste, the last item added, is enabled only when the clipboard
    ''' holds text.
    ''' </summary>
    Private Sub cMenuAddItem_CopyPaste(ByVal MenuItems As Menu.MenuItemCollection)
        MenuItems.Add(New MenuItem(m_cLocRM.GetString("CMenuEditCopy", Global_CI), _
                                   New EventHandler(AddressOf CMenuEditCopy)))
        MenuItems.Add(New MenuItem(m_cLocRM.GetString("CMenuEditPaste", Global_CI), _
                                   New EventHandler(AddressOf CMenuEditPaste)))
        If System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.Text) = True Then
            MenuItems.Item(MenuItems.Count - 1).Enabled = True
        Else
            MenuItems.Item(MenuItems.Count - 1).Enabled = False
        End If
    End Sub

#Region "**** ON/OFF ****"
    ''' <summary>
    ''' Adds the on string (1) and then the off string (0), followed by a separator.
    ''' </summary>
    Private Sub cMenuAddItem_OnOff(ByVal MenuItems As Menu.MenuItemCollection)
        For i As Integer = 1 To 0 Step -1
            MenuItems.Add(New MenuItem(m_cConst.GetOnOffString(i), _
                                       New EventHandler(AddressOf CMenuSelectOnOff)))
        Next
        MenuItems.Add(New MenuItem("-"))
    End Sub

    ''' <summary>
    ''' Sets the on/off value named by the clicked item in the current column, for every row from
    ''' nRow to nRowSel. If nRowSel is less than nRow, the loop does not run. Columns other than the
    ''' three on/off columns are left untouched.
    ''' </summary>
    Private Sub CMenuSelectOnOff(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim nOnOff As Integer
        Dim nCol As Integer
        Dim uMyGrid As MyGrid.uctlMyGrid
        Dim cPara As clsAxisCond
        uMyGrid = CType(m_cCMenu.SourceControl, MyGrid.uctlMyGrid)
        nCol = uMyGrid.nCol
        With New CondChangeDelegate(AddressOf CondChange)
            nOnOff = m_cConst.GetOnOffNumber(CType(Sender, MenuItem).Text)
            For nRow As Integer = uMyGrid.nRow To uMyGrid.nRowSel
                cPara = m_cTempGraphTYCond.cYAxisConds(nRow + 1)
                Select Case nCol
                    Case eDataColIndex.nOnOff
                        cPara.nOnOff = nOnOff
                        .Invoke(nRow, nCol, cPara)
                    Case eDataColIndex.nGrid
                        cPara.nGridOnOff = nOnOff
                        .Invoke(nRow, nCol, cPara)
                    Case eDataColIndex.nScaleAuto
                        cPara.nScaleAutoOnOff = nOnOff
                        .Invoke(nRow, nCol, cPara)
                End Select
            Next
        End With
        uMyGrid.Refresh()
    End Sub
#End Region

#Region "**** CH 列 ****"
    ''' <summary>
    ''' Lists every channel returned by GetChSeriesArray, followed by the "CH.連番" command, which
    ''' numbers the selected rows with consecutive channels.
    ''' </summary>
    Private Sub cMenuAddItem_Ch(ByVal MenuItems As Menu.MenuItemCollection)
        Dim nChList() As Integer
        nChList = m_cDraConds.GetChSeriesArray
        With MenuItems
            For i As Integer = 0 To nChList.Length - 1
                .Add(New MenuItem(nChList(i).ToString, _
                                  New EventHandler(AddressOf CMenuSelectCh)))
            Next
            .Add(New MenuItem("-"))
            .Add(New MenuItem("CH.連番", _
                              New EventHandler(AddressOf CMenuSetChSeries)))
            .Add(New MenuItem("-"))
        End With
    End Sub

    ''' <summary>
    ''' Applies the clicked channel to every selected row in the channel column. Through CondChange,
    ''' each row's name follows the new channel.
    ''' </summary>
    Private Sub CMenuSelectCh(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim nCh As Integer
        Dim nCol As Integer
        Dim uMyGrid As MyGrid.uctlMyGrid
        Dim cPara As clsAxisCond
        uMyGrid = CType(m_cCMenu.SourceControl, MyGrid.uctlMyGrid)
        nCol = uMyGrid.nCol
        With New CondChangeDelegate(AddressOf CondChange)
            nCh = Integer.Parse(CType(Sender, MenuItem).Text)
            For nRow As Integer = uMyGrid.nRow To uMyGrid.nRowSel
                cPara = m_cTempGraphTYCond.cYAxisConds(nRow + 1)
                If nCol = eDataColIndex.nCh Then
                    cPara.nCh = nCh
                    .Invoke(nRow, nCol, cPara)
                End If
            Next
        End With
        uMyGrid.Refresh()
    End Sub

    ''' <summary>
    ''' The first selected row keeps its channel. Each later row takes GetNextChSeries of the
    ''' previous one. For example, if the first row is channel 5 and the next channels are 6 and 7,
    ''' three rows become 5, 6 and 7. Numbering stops at the first -1.
    ''' </summary>
    Private Sub CMenuSetChSeries(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim uMyGrid As MyGrid.uctlMyGrid
        Dim cPara As clsAxisCond
        Dim nCh As Integer
        Dim nCol As Integer
        uMyGrid = CType(m_cCMenu.SourceControl, MyGrid.uctlMyGrid)
        nCol = uMyGrid.nCol
        With New CondChangeDelegate(AddressOf CondChange)
            For nRow As Integer = uMyGrid.nRow To uMyGrid.nRowSel
                cPara = m_cTempGraphTYCond.cYAxisConds(nRow + 1)
                If nRow = uMyGrid.nRow Then
                    nCh = cPara.nCh
                Else
                    nCh = m_cDraConds.GetNextChSeries(nCh)
                    If nCh = -1 Then
                        Exit For
                    End If
                    If nCol = eDataColIndex.nCh Then
                        cPara.nCh = nCh
                        .Invoke(nRow, nCol, cPara)
                    End If
                End If
            Next
        End With
        uMyGrid.Refresh()
    End Sub
#End Region

#Region "**** NAME ****"
    ''' <summary>
    ''' Lists every name from GetNameArray. Picking one sets each selected row's name, and through
    ''' CondChange its channel.
    ''' </summary>
    Private Sub cMenuAddItem_Name(ByVal MenuItems As Menu.MenuItemCollection)
        Dim sNameList() As String
        sNameList = m_cDraConds.GetNameArray
        With MenuItems
            For i As Integer = 0 To sNameList.Length - 1
                .Add(New MenuItem(sNameList(i), _
                                  New EventHandler(AddressOf CMenuSelectName)))
            Next
            .Add(New MenuItem("-"))
        End With
    End Sub

    Private Sub CMenuSelectName(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim sName As String
        Dim nCol As Integer
        Dim uMyGrid As MyGrid.uctlMyGrid
        Dim cPara As clsAxisCond
        uMyGrid = CType(m_cCMenu.SourceControl, MyGrid.uctlMyGrid)
        nCol = uMyGrid.nCol
        With New CondChangeDelegate(AddressOf CondChange)
            sName = CType(Sender, MenuItem).Text
            For nRow As Integer = uMyGrid.nRow To uMyGrid.nRowSel
                cPara = m_cTempGraphTYCond.cYAxisConds(nRow + 1)
                If nCol = eDataColIndex.nName Then
                    cPara.sName = sName
                    .Invoke(nRow, nCol, cPara)
                End If
            Next
        End With
        uMyGrid.Refresh()
    End Sub
#End Region

#Region "**** 分割数 ****"
    ''' <summary>
    ''' Offers the divisions 1 to 10, the same range that InputCheck accepts for typed values.
    ''' </summary>
    Private Sub cMenuAddItem_ScaleDiv(ByVal MenuItems As Menu.MenuItemCollection)
        With MenuItems
            For i As Integer = 1 To 10 '分割数
                .Add(New MenuItem(i.ToString, _
                                  New EventHandler(AddressOf CMenuSelectScaleDiv)))
            Next
            .Add(New MenuItem("-"))
        End With
    End Sub

    ''' <summary>
    ''' The menu item's text is parsed as the division and applied to every selected row in the
    ''' division column.
    ''' </summary>
    Private Sub CMenuSelectScaleDiv(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim nDiv As Integer
        Dim nCol As Integer
        Dim uMyGrid As MyGrid.uctlMyGrid
        Dim cPara As clsAxisCond
        uMyGrid = CType(m_cCMenu.SourceControl, MyGrid.uctlMyGrid)
        nCol = uMyGrid.nCol
        With New CondChangeDelegate(AddressOf CondChange)
            nDiv = Integer.Parse(CType(Sender, MenuItem).Text)
            For nRow As Integer = uMyGrid.nRow To uMyGrid.nRowSel
                cPara = m_cTempGraphTYCond.cYAxisConds(nRow + 1)
                If nCol = eDataColIndex.nScaleDiv Then
                    cPara.nScaleDiv = nDiv
                    .Invoke(nRow, nCol, cPara)
                End If
            Next
        End With
        uMyGrid.Refresh()
    End Sub
#End Region

    ''' <summary>
    ''' Runs m_cEditCopyPaste.Copy on a new thread, with the grid as its argument. The end handler
    ''' is attached before the thread starts and removed when it fires, so each copy has exactly one
    ''' subscription.
    ''' </summary>
    Private Sub CMenuEditCopy(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim cCMenu As ContextMenu = Me.m_cCMenu
        If cCMenu.SourceControl Is Me.uMyGrid Then
            Cursor.Current = Cursors.WaitCursor
            AddHandler Me.m_cEditCopyPaste.evtCopyEnd, AddressOf CMenuEditCopy_End
            Dim cThread As Thread = New Thread(AddressOf Me.m_cEditCopyPaste.Copy)
            cThread.Start(CType(cCMenu.SourceControl, uctlMyGrid))
        End If
        cCMenu = Nothing
    End Sub

    ''' <summary>
    ''' evtCopyEnd may be raised on the worker thread, so the finishing step is marshalled to the UI
    ''' thread.
    ''' </summary>
    Private Sub CMenuEditCopy_End(ByVal Sender As Object)
        If Me.InvokeRequired Then
            Me.Invoke(New m_CMenuEditCopyPaste_End_Delegate(AddressOf CMenuEditCopy_End_), New Object() {Sender})
        Else
            Me.CMenuEditCopy_End_(Sender)
        End If
    End Sub

    ''' <summary>
    ''' Detaches the end handler and restores the default cursor.
    ''' </summary>
    Private Sub CMenuEditCopy_End_(ByVal Sender As Object)
        RemoveHandler CType(Sender, clsEditCopyPaste).evtCopyEnd, AddressOf CMenuEditCopy_End
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Runs the paste on a worker thread in the same way as copy. Each pasted cell comes back
    ''' through evtInputCheck and is validated on the UI thread.
    ''' </summary>
    Private Sub CMenuEditPaste(ByVal Sender As Object, ByVal e As System.EventArgs)
        'ページに共通なクリップボード(１つだけ)
        Dim cCMenu As ContextMenu = Me.m_cCMenu
        If cCMenu.SourceControl Is Me.uMyGrid Then
            Cursor.Current = Cursors.WaitCursor
            AddHandler Me.m_cEditCopyPaste.evtPasteEnd, AddressOf CMenuEditPaste_End
            Dim cThread As Thread = New Thread(AddressOf Me.m_cEditCopyPaste.Paste)
            cThread.Start(CType(cCMenu.SourceControl, uctlMyGrid))
        End If
        cCMenu = Nothing
    End Sub

    ''' <summary>
    ''' Marshals the paste completion to the UI thread when it is raised elsewhere.
    ''' </summary>
    Private Sub CMenuEditPaste_End(ByVal Sender As Object)
        If Me.InvokeRequired Then
            Me.Invoke(New m_CMenuEditCopyPaste_End_Delegate(AddressOf CMenuEditPaste_End_), New Object() {Sender})
        Else
            Me.CMenuEditPaste_End_(Sender)
        End If
    End Sub

    ''' <summary>
    ''' Detaches the handler and repaints the grid that received the paste.
    ''' </summary>
    Private Sub CMenuEditPaste_End_(ByVal Sender As Object)
        With CType(Sender, clsEditCopyPaste)
            RemoveHandler .evtPasteEnd, AddressOf CMenuEditPaste_End
            CType(.uMyGrid, uctlMyGrid).Refresh()
            Cursor.Current = Cursors.Default
        End With
    End Sub

    Private Delegate Sub m_CMenuEditCopyPaste_End_Delegate(ByVal obj As Object)
    Private Delegate Sub m_InputCheckFromEditPaste_Delegate(ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String)
    ''' <summary>
    ''' Routes each pasted cell through InputCheck, so pasted values follow the same validation as
    ''' typed ones. Invoke blocks the paste thread until InputCheck has finished on the UI thread.
    ''' </summary>
    Private Sub EditPaste_evtInputCheck(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String) Handles m_cEditCopyPaste.evtInputCheck
        If Me.InvokeRequired Then
            Me.Invoke(New m_InputCheckFromEditPaste_Delegate(AddressOf InputCheck), _
                      New Object() {nRow, nCol, s})
        Else
            Me.InputCheck(nRow, nCol, s)
        End If
    End Sub

#Region "**** データ設定処理 ****"
    Private Delegate Sub m_SetForm_Delegate()
    ''' <summary>
    ''' Disables or enables OK and Cancel together.
    ''' </summary>
    Private Sub Start_Process_SetForm()
        SetEnabled(New Control() {btnOk, btnCancel}, False)
    End Sub

    Private Sub End_Process_SetForm()
        SetEnabled(New Control() {btnOk, btnCancel}, True)
    End Sub

    Private Sub SetCursor(ByVal tCursor As Cursor)
        Me.Cursor = tCursor
        For Each cCtrl As Control In Me.Controls
            cCtrl.Cursor = tCursor
        Next
    End Sub

    Private Sub SetCursor(ByVal ctrlArray() As Control, ByVal tCursor As Cursor)
        For Each cCtrl As Control In ctrlArray
            cCtrl.Cursor = tCursor
        Next
    End Sub

    ''' <summary>
    ''' Sets Enabled on each control in the array.
    ''' </summary>
    Private Sub SetEnabled(ByVal ctrlArray() As Control, ByVal blnEnabled As Boolean)
        For Each cCtrl As Control In ctrlArray
            cCtrl.Enabled = blnEnabled
        Next
    End Sub

    ''' <summary>
    ''' One message per monitor process, indexed by process index - 1, plus the name of the last
    ''' process to end. These are filled in End_Moni.
    ''' </summary>
    Private m_sProcessMsg() As String
    Private m_sProcessName As String
    ''' <summary>
    ''' Counts the processes with a non-empty message and returns that count. When the count is 0,
    ''' no message box is shown.
    ''' </summary>
    Private Function DispMessageBox(ByVal sProcessName As String) As Integer
        Dim sMsg As String
        Dim nErrorCount As Integer = 0

        'エラーの個数を求める。
        For i As Integer = 0 To m_cDraCtrls.Count - 1
            ' The loop runs to m_cDraCtrls.Count - 1 over an array sized from the same count in
            ' Start_Moni.
            If String.IsNullOrEmpty(m_sProcessMsg(i)) = False Then
                nErrorCount = nErrorCount + 1
            End If
        Next
        If nErrorCount = 0 Then
            DispMessageBox = 0
            Exit Function
        End If

        'エラーがあった場合、
        sMsg = String.Empty
        ' With one monitor, the message is shown alone. With several, each failing monitor's line
        ' is prefixed with its condition name from key i and ends with CR LF.
        Select Case m_cDraCtrls.Count
            Case 1  'モニターが1画面
                sMsg = sMsg & m_sProcessMsg(0)
            Case Else 'モニターが複数画面
                For i As Integer = 1 To m_cDraCtrls.Count
                    If String.IsNullOrEmpty(m_sProcessMsg(i - 1)) = False Then
                        sMsg = sMsg & m_cDraConds.ItemByKey(i).cCommonCond.sName & ":" & m_sProcessMsg(i - 1) & Convert.ToChar(13).ToString & Convert.ToChar(10).ToString
                    End If
                Next
        End Select
        'メッセージ・ボックスを出す。
        MessageBox.Show(sMsg, sProcessName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        ' End_Moni_SetForm treats any non-zero count as True.
        DispMessageBox = nErrorCount
    End Function

    ''' <summary>
    ''' Does nothing without monitoring. Otherwise it starts the processes on the first call (from
    ''' Load) and cancels them on a later call (from FormClosing while they run).
    ''' </summary>
    Private Sub Moni()
        If m_blnMoni_MainDlg = False Then Exit Sub
        If m_blnProcess_SetGraphTYAndMoni = False Then
            Start_Moni()
        Else
            Cancel_Moni()
        End If
    End Sub

#Region "**** モニター処理 ****"
    Private m_nProcessCount_MoniValue As Integer
    ''' <summary>
    ''' Creates and starts one process per monitor control, and resets both counters and the message
    ''' array to that count. The owner must be an mdiMain, which is told the count before any
    ''' process starts.
    ''' </summary>
    Private Sub Start_Moni()
        m_nProcessCount_MoniValue = m_cDraCtrls.Count()
        m_blnProcess_SetGraphTYAndMoni = True
        m_nProcessCount = m_cDraCtrls.Count
        ReDim m_sProcessMsg(m_nProcessCount - 1)
        ReDim m_cProcess_SetGraphTYAndMoni(m_nProcessCount - 1)
        CType(Owner, mdiMain).Process_Moni_Data_Setting(m_nProcessCount)
        For i As Integer = 0 To m_cProcess_SetGraphTYAndMoni.Length - 1
            m_cProcess_SetGraphTYAndMoni(i) = New clsProcessM_SetGraphTYAndMoni
            With m_cProcess_SetGraphTYAndMoni(i)
                ' Process indexes are 1-based and select the monitor control and condition with
                ' the same key. They also index the message array and the owner's monitor arrays
                ' after subtracting 1.
                .nProcessIndex = i + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(i + 1)
                .cDraCond = m_cDraConds.ItemByKey(i + 1)
                ' Handlers are attached before Start, so no event from a process can be missed.
                AddHandler .evtEnd, AddressOf End_Moni
                AddHandler .evtChangeReady, AddressOf SetGraphTYCond_OnMoni
                AddHandler .evtSetMoniValue, AddressOf SetMoniValue
                .Start()
            End With
        Next
    End Sub

    ''' <summary>
    ''' Called once per process when it ends. It detaches that process's handlers and records its
    ''' message. When the last one ends, it clears the running flag and, on the UI thread, reports
    ''' errors and closes the form.
    ''' </summary>
    Private Sub End_Moni(ByVal sender As Object)
        With CType(sender, clsProcessM_SetGraphTYAndMoni)
            RemoveHandler .evtEnd, AddressOf End_Moni
            RemoveHandler .evtChangeReady, AddressOf SetGraphTYCond_OnMoni
            RemoveHandler .evtSetMoniValue, AddressOf SetMoniValue
            m_sProcessMsg(.nProcessIndex - 1) = .sProcessMsg
            m_sProcessName = .sProcessName
        End With
        ' Only the call that brings this counter to 0 continues to the finishing step.
        m_nProcessCount = m_nProcessCount - 1
        If m_nProcessCount = 0 Then
            ' Cleared before End_Moni_SetForm calls Close, so FormClosing lets the close go
            ' through instead of cancelling again.
            m_blnProcess_SetGraphTYAndMoni = False
            If Me.InvokeRequired Then
                Me.Invoke(New m_SetForm_Delegate(AddressOf End_Moni_SetForm))
            Else
                End_Moni_SetForm()
            End If
        End If
    End Sub

    Private Sub End_Moni_SetForm()
        ' If any process reported an error, m_cDraCtrls.CloseIf runs after the message box. The
        ' form closes in either case.
        If DispMessageBox(m_sProcessName) Then
            m_cDraCtrls.CloseIf()
        End If
        Me.Close()
    End Sub

    ''' <summary>
    ''' Only sets blnCanceled on each process. Ending happens through their evtEnd callbacks.
    ''' </summary>
    Private Sub Cancel_Moni()
        For i As Integer = 0 To m_cProcess_SetGraphTYAndMoni.Length - 1
            m_cProcess_SetGraphTYAndMoni(i).blnCanceled = True
        Next
    End Sub

    ''' <summary>
    ''' Raised by each process after OK flags it. The interlocked decrement ensures exactly one
    ''' caller sees 0, and that caller applies the conditions and closes on the UI thread.
    ''' </summary>
    Private Sub SetGraphTYCond_OnMoni(ByVal sender As Object)
        If Interlocked.Decrement(m_nProcessCount_SetGraphTY) = 0 Then
            If Me.InvokeRequired Then
                Me.Invoke(New m_SetForm_Delegate(AddressOf SetGraphTYCondAndClose))
            Else
                SetGraphTYCondAndClose()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Stores one process's MDT and ARM arrays in the owner's slot for that process. When all
    ''' processes have reported in a round, the owner's SetMoniValue_ScrollMoni is started on a new
    ''' thread with the process array.
    ''' </summary>
    Private Sub SetMoniValue(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short)
        Dim cProcess As clsProcessM = CType(sender, clsProcessM)
        ' Marks that this process has delivered a monitor value.
        cProcess.nFlagMoni = 1
        With CType(Owner, mdiMain)
            .shortProcess_Moni_MDT(cProcess.nProcessIndex - 1) = shortMDT
            .shortProcess_Moni_ARM(cProcess.nProcessIndex - 1) = shortARM
            ' With three monitors, the counter goes 3, 2, 1, 0. The call that reaches 0 resets it
            ' to 3 for the next round and starts the scroll thread.
            If Interlocked.Decrement(m_nProcessCount_MoniValue) = 0 Then
                m_nProcessCount_MoniValue = m_cDraCtrls.Count()
                Dim cThread As System.Threading.Thread = _
                    New System.Threading.Thread(AddressOf .SetMoniValue_ScrollMoni)
                cThread.Start(m_cProcess_SetGraphTYAndMoni)
            End If
        End With
    End Sub
#End Region

#End Region
End Class
