Imports MyData
Imports MyDraLibrary

Public Class frmCal
    ''' <summary>
    ''' Frozen header columns on the left of the grid. Count is the number of header columns and is
    ''' passed to SetData and the grid.
    ''' </summary>
    Private Enum eHeaderColIndex
        nCh
        nName
        nUnit
        Count
    End Enum

    ''' <summary>
    ''' Editable data columns in grid order. The Select Case blocks below branch on these values,
    ''' and Count is the number of data columns.
    ''' </summary>
    Private Enum eDataColIndex
        nRange
        nCalOnOff
        nCal
        nCalDra
        nCalVolt
        nSense
        Count
    End Enum

    ''' <summary>
    ''' Loads localized texts from the assembly's resCal resources. Calls with Global_CI pick the
    ''' text for that culture.
    ''' </summary>
    Private m_cLocRM As System.Resources.ResourceManager = New System.Resources.ResourceManager(Me.GetType().Assembly.GetName().Name & ".resCal", Me.GetType().Assembly)

    ''' <summary>
    ''' Monitoring mode. It decides whether calibration runs as separate clsProcessM_SetCal jobs or
    ''' through the monitoring processes, and how FormClosing treats a user close.
    ''' </summary>
    Private m_blnMoni_MainDlg As Boolean

    Private m_chrCR As Char = Convert.ToChar(13)
    Private m_chrESC As Char = Convert.ToChar(27)
    ''' <summary>
    ''' Shown in place of a calibration voltage that is infinite or greater than 10.
    ''' </summary>
    Private m_sFourHypen As String = "----"

    ''' <summary>
    ''' False while InitSetControlinForm fills the grid. It is set to True once that finishes.
    ''' </summary>
    Private m_blnInitSetControlinForm As Boolean = False

    Private m_cConst As clsConstDra

    Private m_cDraConds As clsDraCondCollection
    ''' <summary>
    ''' Working copies that the dialog edits. Only SetCond copies them back into m_cDraConds.
    ''' </summary>
    Private m_cTempDraConds As clsDraCondCollection
    Private m_cTempChConds As clsDraChCondCollection
    Private m_cDraCtrls As clsDraCtrlCollection

    Private m_sToolTip As String

    Private m_cHeaders As clsItemCollection
    Private m_cDatas As clsItemCollection

    Private m_cCMenu As System.Windows.Forms.ContextMenu
    Private WithEvents m_cEditCopyPaste As New MyGrid.clsEditCopyPaste()

    Private m_cDraCalSet As clsDraCalSet
    ''' <summary>
    ''' Calibration mode handed to the processes: -1, 0 and 1 come from the -, zero and + buttons, 9
    ''' means calibration off, and 99 means calibration off followed by closing the form.
    ''' </summary>
    Private m_nFlagCal As Integer

    Private m_fOwner As mdiMain

    Friend Event evtChange(ByVal sender As Object)

    ''' <summary>
    ''' Set only after a flag-99 calibration pass ends. Until then, FormClosing cancels a user close
    ''' in non-monitoring mode, and also in monitoring mode while a monitoring run is active.
    ''' </summary>
    Private m_blnClosePermission As Boolean = False

    ''' <summary>
    ''' One message per controller, indexed by process index minus one. Each end handler fills its
    ''' slot, and DispMessageBox reads them.
    ''' </summary>
    Private m_sProcessMsg() As String
    Private m_sProcessName As String
    ''' <summary>
    ''' Number of processes still running. Each end handler decrements it, and the one that reaches
    ''' zero restores or closes the form.
    ''' </summary>
    Private m_nProcessCount As Integer = 0

    ''' <summary>
    ''' Rebuilds both item collections with one clsItemString per column and sizes them for nCount
    ''' rows. The constructor calls this with one row; the cDraConds setter calls it again with the
    ''' real channel count.
    ''' </summary>
    Private Sub SetData(ByVal cHeaders As clsItemCollection, _
                 ByVal cDatas As clsItemCollection, _
                 ByVal nHeader As Integer, _
                 ByVal nData As Integer, _
                 ByVal nCount As Integer)
        cHeaders.Clear()
        Dim tHeaderString As clsItemString
        For Item As Integer = 0 To nHeader - 1
            tHeaderString = New clsItemString()
            cHeaders.Add(Item, tHeaderString)
            tHeaderString = Nothing
        Next Item
        cHeaders.SetInit(nCount)

        cDatas.Clear()
        Dim tDataString As clsItemString
        For Item As Integer = 0 To nData - 1
            tDataString = New clsItemString()
            cDatas.Add(Item, tDataString)
            tDataString = Nothing
        Next Item
        cDatas.SetInit(nCount)
    End Sub
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_cConst = New clsConstDra()

        m_cHeaders = New clsItemCollection()
        m_cDatas = New clsItemCollection()
        m_cCMenu = New ContextMenu()
        ' Starts with a single placeholder row until cDraConds supplies the channel count.
        SetData(m_cHeaders, m_cDatas, eHeaderColIndex.Count, _
                eDataColIndex.Count, 1)
        Me.uMyGrid.cHeaderItems = m_cHeaders
        Me.uMyGrid.cDataItems = m_cDatas

        m_cTempDraConds = New clsDraCondCollection()
        m_cTempChConds = New clsDraChCondCollection()
        m_cDraCalSet = New clsDraCalSet()

    End Sub

    ''' <summary>
    ''' Must be set before the form loads, because frmCal_Load copies these conditions into the
    ''' working copy. Setting it resizes the grid collections to GetNumOfCh and replaces any earlier
    ''' working copy with an empty one.
    ''' </summary>
    Friend WriteOnly Property cDraConds() As clsDraCondCollection
        Set(ByVal Value As clsDraCondCollection)
            m_cDraConds = Value
            SetData(m_cHeaders, m_cDatas, eHeaderColIndex.Count, _
                        eDataColIndex.Count, m_cDraConds.GetNumOfCh())
            Me.uMyGrid.cHeaderItems = m_cHeaders
            Me.uMyGrid.cDataItems = m_cDatas
            m_cTempDraConds = New clsDraCondCollection()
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

    '^^^^^^^^^^^^^^^^^^  Condition  ^^^^^^^^^^^^^^^^^^
    Private Function CheckCond() As Integer
        ' Returns -1 when the working copy differs from the shared conditions (If conditions are
        ' not compared) and 0 when they match.
        If m_cDraConds.EqualProperties_WithoutIfCond(m_cTempDraConds) = False Then
            Return -1
        Else
            Return 0
        End If
    End Function
    Private Sub SetCond()
        ' Pushes the working copy into the shared conditions, leaving If conditions as they are.
        ' It is called only when a calibration button commits the edits.
        m_cDraConds.CopyProperties_WithoutIfCond(m_cTempDraConds)
    End Sub
    '______________________________________________


    '******************** Control set ***************
    Private Sub SetFormTitle()

        ' Form and group captions come from resources; the - and + button captions are fixed
        ' symbols.
        Me.Text = m_cLocRM.GetString("Me.Text", Global_CI)

        Me.grpCal.Text = m_cLocRM.GetString("grpCal.Text", Global_CI)

        Me.btnCalN.Text = "-"
        'ZeroSetting
        Me.btnCalZero.Text = m_cLocRM.GetString("btnCalZero.Text", Global_CI)

        Me.btnCalP.Text = "+"

        'OffSetting
        Me.btnCalOff.Text = m_cLocRM.GetString("btnCalOff.Text", Global_CI)

        Me.grpComment.Text = m_cLocRM.GetString("grpComment.Text", Global_CI)

        Me.btnClose.Text = m_cLocRM.GetString("btnClose.Text", Global_CI)
    End Sub
    Private Sub SetControlinForm()
        Dim nItemHeight As Integer
        ' Rows are one pixel taller than the edit box, so the box fits over a cell when it is
        ' shown for editing.
        nItemHeight = Me.txtInput.Height + 1

        With Me.uMyGrid
            .nRowHeight = nItemHeight
            ' One grid row per channel in the working copy.
            .nNumOfRow = m_cTempDraConds.GetNumOfCh()
            .nHeaderNumOfCol = eHeaderColIndex.Count
            .nDataNumOfCol = eDataColIndex.Count

            Dim tColumns As MyGrid.clsColumnCondCollection
            tColumns = .cHeaderColumnConds
            ' The three header columns share caption S001. In the data columns, the four
            ' calibration columns share the first caption S006 and differ only in the second.
            tColumns.SetColumn(eHeaderColIndex.nCh, 40, nItemHeight, 3, _
                                True, m_cLocRM.GetString("S001", Global_CI), m_cLocRM.GetString("S002", Global_CI), _
                                StringAlignment.Center, StringAlignment.Center)
            tColumns.SetColumn(eHeaderColIndex.nName, 160, nItemHeight, 2, _
                                False, m_cLocRM.GetString("S001", Global_CI), m_cLocRM.GetString("S003", Global_CI), _
                                StringAlignment.Center, StringAlignment.Center)
            tColumns.SetColumn(eHeaderColIndex.nUnit, 80, nItemHeight, 1, _
                                False, m_cLocRM.GetString("S001", Global_CI), m_cLocRM.GetString("S004", Global_CI), _
                                 StringAlignment.Center, StringAlignment.Center)

            tColumns = .cDataColumnConds
            tColumns.SetColumn(eDataColIndex.nRange, 80, nItemHeight, 1, _
                                True, m_cLocRM.GetString("S005", Global_CI), String.Empty, _
                                StringAlignment.Center, StringAlignment.Center)
            tColumns.SetColumn(eDataColIndex.nCalOnOff, 80, nItemHeight, 4, _
                                True, m_cLocRM.GetString("S006", Global_CI), m_cLocRM.GetString("S007", Global_CI), _
                                StringAlignment.Center, StringAlignment.Center)
            tColumns.SetColumn(eDataColIndex.nCal, 80, nItemHeight, 3, _
                                True, m_cLocRM.GetString("S006", Global_CI), m_cLocRM.GetString("S008", Global_CI), _
                                StringAlignment.Center, StringAlignment.Center)
            tColumns.SetColumn(eDataColIndex.nCalDra, 80, nItemHeight, 2, _
                                True, m_cLocRM.GetString("S006", Global_CI), m_cLocRM.GetString("S009", Global_CI), _
                                StringAlignment.Center, StringAlignment.Center)
            tColumns.SetColumn(eDataColIndex.nCalVolt, 80, nItemHeight, 1, _
                                True, m_cLocRM.GetString("S006", Global_CI), m_cLocRM.GetString("S010", Global_CI), _
                                StringAlignment.Center, StringAlignment.Center)
            tColumns.SetColumn(eDataColIndex.nSense, 80, nItemHeight, 1, _
                                True, m_cLocRM.GetString("S011", Global_CI), String.Empty, _
                                StringAlignment.Center, StringAlignment.Center)
            ' Built once all columns are defined; the colours and scroll bars are applied
            ' afterwards.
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

    End Sub
    ''' <summary>
    ''' Fills every row from the working channels, selects the first cell, hides the edit box, wires
    ''' the context menu and clears the comment labels. Calibration off stays disabled until a
    ''' calibration has been started.
    ''' </summary>
    Private Sub InitSetControlinForm()
        m_blnInitSetControlinForm = False

        Dim nItemCount As Integer
        nItemCount = m_cTempDraConds.GetNumOfCh()
        ' Row numbers here are 1-based; SetMyData converts them to 0-based grid and list indexes.
        For nRow As Integer = 1 To nItemCount
            SetMyData(nRow)
        Next nRow
        Me.uMyGrid.SetSelected(0, 0, 0, 0)

        With Me.txtInput
            .Visible = False
            .BorderStyle = BorderStyle.FixedSingle
        End With

        ' The popup handler rebuilds the menu items each time the menu opens, based on the current
        ' column.
        AddHandler m_cCMenu.Popup, AddressOf Me.PopupEventHandler
        Me.uMyGrid.ContextMenu = m_cCMenu

        SetComment_Null()

        m_sToolTip = String.Empty

        ' Calibration off is enabled again only after -, zero or + succeeds in btnCalAny_Click.
        Me.btnCalOff.Enabled = False
        m_blnInitSetControlinForm = True
    End Sub
    ''' <summary>
    ''' Writes one working channel into both item collections. nStep is 1-based, so the row and
    ''' channel index is nStep - 1. SetDraCal runs first so the value, setting and voltage columns
    ''' are consistent with each other.
    ''' </summary>
    Private Sub SetMyData(ByVal nStep As Integer)
        Dim cDraChCond As MyDraLibrary.clsDraChCond
        cDraChCond = m_cTempChConds.Item(nStep - 1)
        SetDraCal(cDraChCond)

        m_cHeaders.SetInit(nStep, True)
        m_cHeaders.SetValueByKey(eHeaderColIndex.nCh, nStep - 1, _
                                 cDraChCond.nChSeries.ToString("000"))
        m_cHeaders.SetValueByKey(eHeaderColIndex.nName, nStep - 1, _
                                cDraChCond.sName)
        m_cHeaders.SetValueByKey(eHeaderColIndex.nUnit, nStep - 1, _
                                cDraChCond.sUnit)

        m_cDatas.SetInit(nStep, True)
        m_cDatas.SetValueByKey(eDataColIndex.nRange, nStep - 1, _
                                m_cConst.GetRangeString(cDraChCond.nRangeNum))
        m_cDatas.SetValueByKey(eDataColIndex.nCalOnOff, nStep - 1, _
                                m_cConst.GetOnOffString(cDraChCond.nCalOnOff))
        m_cDatas.SetValueByKey(eDataColIndex.nCal, nStep - 1, cDraChCond.sngCal.ToString)
        m_cDatas.SetValueByKey(eDataColIndex.nCalDra, nStep - 1, cDraChCond.nCalDra.ToString)
        m_cDatas.SetValueByKey(eDataColIndex.nCalVolt, nStep - 1, GetString_CalVolt(cDraChCond.sngCalVolt))
        m_cDatas.SetValueByKey(eDataColIndex.nSense, nStep - 1, cDraChCond.sngSense.ToString(m_cConst.GetSenseFormat()))
        ' This five-argument overload greys the on/off cell when the channel itself is off. The
        ' four-argument overload used after edits only switches between blue and normal text.
        SetGridForeColor_ByOnOff(Me.uMyGrid, nStep - 1, eDataColIndex.nCalOnOff, cDraChCond.nOnOff, cDraChCond.nCalOnOff)

    End Sub
    ''' <summary>
    ''' Colours the cell blue when nOnOff is On, and uses the normal window text colour for Off or
    ''' any other value.
    ''' </summary>
    Private Sub SetGridForeColor_ByOnOff(ByRef uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal nOnOff As Integer)
        Select Case nOnOff
            Case clsConstDra.eOnOff.Off
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
            Case clsConstDra.eOnOff.On
                uMyGrid.SetDataForeColor(nRow, nCol, Color.Blue)
            Case Else
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.WindowText)
        End Select
    End Sub
    ''' <summary>
    ''' A channel that is off, or has an unknown state, gets grey text. A channel that is on gets
    ''' blue for calibration on/off value 1 and normal text for 0 or any other value.
    ''' </summary>
    Private Sub SetGridForeColor_ByOnOff(ByRef uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer, ByVal nOnOff As Integer, ByVal nCalOnOff As Integer)
        Select Case nOnOff
            Case clsConstDra.eOnOff.Off
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.ControlDark)
            Case clsConstDra.eOnOff.On
                Select Case nCalOnOff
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
    ''' <summary>
    ''' Derives the setting nCalDra from the requested sngCal, coefficient and nBvNum. It then
    ''' overwrites sngCal with the value computed back from that setting, so the displayed value
    ''' follows the setting. The voltage comes from the setting and the channel range. It must be
    ''' called again after sngCal or nRangeNum changes.
    ''' </summary>
    Private Sub SetDraCal(ByVal c As MyDraLibrary.clsDraChCond)
        c.nCalDra = m_cDraCalSet.GetDraCalSet(c.sngCal, c.sngCoeffA, c.nBvNum)
        c.sngCal = m_cDraCalSet.GetCalValue(c.nCalDra, c.sngCoeffA, c.nBvNum)

        c.sngCalVolt = m_cDraCalSet.GetDraCalVoltFromDraCalSet(c.nCalDra, c.nRangeNum)
    End Sub
    ''' <summary>
    ''' Infinity of either sign, or anything above 10, becomes "----". For example, 12.5 shows
    ''' "----", while 2.5 shows "2.5" and -20 shows "-20".
    ''' </summary>
    Private Function GetString_CalVolt(ByVal sngCalVolt As Single) As String
        If Single.IsInfinity(sngCalVolt) Then
            Return m_sFourHypen
        Else
            If sngCalVolt > 10.0F Then
                Return m_sFourHypen
            End If
        End If
        Return sngCalVolt.ToString()
    End Function
    ''' <summary>
    ''' Fills the two comment labels with help for the control under the mouse. For the grid, the
    ''' help depends on the column, and the range and sense help append lists from clsConstDra. An
    ''' exception while loading the text is swallowed, leaving the labels with whatever was set
    ''' before it.
    ''' </summary>
    Private Sub SetComment(ByRef objCtrl As Control, ByVal nRow As Integer, ByVal nCol As Integer)
        Try
            If Object.ReferenceEquals(objCtrl, Me.btnCalN) Then
                Me.lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_btnCalN", Global_CI)
                Me.lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_btnCalN", Global_CI)
            ElseIf Object.ReferenceEquals(objCtrl, Me.btnCalZero) Then
                Me.lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_btnCalZero", Global_CI)
                Me.lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_btnCalZero", Global_CI)
            ElseIf Object.ReferenceEquals(objCtrl, Me.btnCalP) Then
                Me.lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_btnCalP", Global_CI)
                Me.lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_btnCalP", Global_CI)
            ElseIf Object.ReferenceEquals(objCtrl, Me.btnCalOff) Then
                Me.lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_btnCalOff", Global_CI)
                Me.lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_btnCalOff", Global_CI)
            ElseIf Object.ReferenceEquals(objCtrl, Me.btnClose) Then
                Me.lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_btnClose", Global_CI)
                Me.lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_btnClose", Global_CI)
            ElseIf Object.ReferenceEquals(objCtrl, Me.uMyGrid) Then
                Select Case nCol
                    Case eDataColIndex.nRange
                        Me.lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nRange", Global_CI)
                        Me.lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nRange", Global_CI)
                        Me.lblComment2.Text += m_cConst.GetRangeString()
                    Case eDataColIndex.nCalOnOff
                        Me.lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nCalOnOff", Global_CI)
                        Me.lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nCalOnOff", Global_CI)
                    Case eDataColIndex.nCal
                        Me.lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nCal", Global_CI)
                        Me.lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nCal", Global_CI)
                    Case eDataColIndex.nCalDra
                        Me.lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nCalDra", Global_CI)
                        Me.lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nCalDra", Global_CI)
                    Case eDataColIndex.nCalVolt
                        Me.lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nCalVolt", Global_CI)
                        Me.lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nCalVolt", Global_CI)
                    Case eDataColIndex.nSense
                        Me.lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_nSense", Global_CI)
                        Me.lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_nSense", Global_CI)
                        Me.lblComment2.Text += m_cConst.GetSenseString()
                    Case Else
                        ' Header columns and positions outside the data columns clear the help.
                        Me.SetComment_Null()
                End Select
            End If
        Catch

        End Try

    End Sub
    Private Sub SetComment_Null()
        Me.lblComment1.Text = String.Empty
        Me.lblComment2.Text = String.Empty
    End Sub
    ''' <summary>
    ''' Every branch assigns an empty string, so the grid tooltip text is empty for all columns.
    ''' Header and data enum values overlap, so the first matching Case wins.
    ''' </summary>
    Private Sub SetToolTipText(ByRef uMyGrid As MyGrid.uctlMyGrid, ByVal nRow As Integer, ByVal nCol As Integer)
        Select Case nCol
            Case eHeaderColIndex.nCh
                m_sToolTip = String.Empty
            Case eHeaderColIndex.nName
                m_sToolTip = String.Empty
            Case eHeaderColIndex.nUnit
                m_sToolTip = String.Empty
            Case eDataColIndex.nRange
                m_sToolTip = String.Empty
            Case eDataColIndex.nCalOnOff
                m_sToolTip = String.Empty
            Case eDataColIndex.nCal
                m_sToolTip = String.Empty
            Case eDataColIndex.nCalDra
                m_sToolTip = String.Empty
            Case eDataColIndex.nCalVolt
                m_sToolTip = String.Empty
            Case eDataColIndex.nSense
                m_sToolTip = String.Empty
            Case Else
                m_sToolTip = String.Empty
        End Select
    End Sub
    ''' <summary>
    ''' Validates text for one cell, given as a 0-based row and column, and stores it in the working
    ''' channel. It writes back the text the channel now holds, or skips the write when bChange is
    ''' False. Called for typed input and, through EditPaste_evtInputCheck, for each pasted cell; it
    ''' always hides the edit box at the end.
    ''' </summary>
    Private Sub InputCheck(ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String)
        Dim bChange As Boolean = True
        Dim nNum As Integer = 0
        Dim sValue As String = String.Empty
        Dim sngValue As Single
        Dim cInputCheck As New MyUtility.clsInputCheck()

        Dim cDraChCond As MyDraLibrary.clsDraChCond = Me.m_cTempChConds.Item(nRow)
        Select Case nCol
            Case eDataColIndex.nRange
                nNum = m_cConst.GetRangeNumber(s)
                ' Range numbers outside 0..6 are rejected, and the cell is reset to the channel's
                ' current range text.
                If nNum < 0 OrElse nNum > 6 Then
                    s = m_cConst.GetRangeString(cDraChCond.nRangeNum)
                Else
                    cDraChCond.nRangeNum = nNum
                    ' A new range changes the derived voltage, so value, setting and voltage are
                    ' recomputed and rewritten.
                    SetDraCal(cDraChCond)
                    uMyGrid.SetText(nRow, eDataColIndex.nCal, cDraChCond.sngCal.ToString)
                    uMyGrid.SetText(nRow, eDataColIndex.nCalDra, cDraChCond.nCalDra.ToString)
                    uMyGrid.SetText(nRow, eDataColIndex.nCalVolt, GetString_CalVolt(cDraChCond.sngCalVolt))
                End If
            Case eDataColIndex.nCalOnOff
                ' Calibration on/off can be changed only while the channel is on. Otherwise
                ' bChange stays False and the cell keeps its text.
                If cDraChCond.nOnOff = clsConstDra.eOnOff.On Then
                    nNum = m_cConst.GetOnOffNumber(s)
                    If nNum < 0 OrElse nNum > 1 Then
                        s = m_cConst.GetOnOffString(cDraChCond.nCalOnOff)
                    Else
                        cDraChCond.nCalOnOff = nNum
                        SetGridForeColor_ByOnOff(Me.uMyGrid, nRow, nCol, cDraChCond.nCalOnOff)
                    End If
                Else
                    bChange = False
                End If
            Case eDataColIndex.nCal
                ' Real returns 0 for a valid number. In every case s is replaced by the stored
                ' value, so invalid text reverts the cell and valid text shows the value
                ' recomputed by SetDraCal.
                If cInputCheck.Real(s, sngValue) = 0 Then
                    cDraChCond.sngCal = sngValue
                    SetDraCal(cDraChCond)
                    uMyGrid.SetText(nRow, eDataColIndex.nCal, cDraChCond.sngCal.ToString)
                    uMyGrid.SetText(nRow, eDataColIndex.nCalDra, cDraChCond.nCalDra.ToString)
                    uMyGrid.SetText(nRow, eDataColIndex.nCalVolt, GetString_CalVolt(cDraChCond.sngCalVolt))
                End If
                s = cDraChCond.sngCal.ToString
            Case eDataColIndex.nCalDra
                ' The setting and voltage columns are derived; typed or pasted text for them is
                ' dropped.
                bChange = False
            Case eDataColIndex.nCalVolt
                bChange = False
            Case eDataColIndex.nSense
                ' Sense is accepted only between the two limits from GetSenceLimit. The cell
                ' always shows the stored value in the sense format.
                If cInputCheck.Real(s, sngValue, m_cConst.GetSenceLimit(0), m_cConst.GetSenceLimit(1)) = 0 Then
                    cDraChCond.sngSense = sngValue
                End If
                s = cDraChCond.sngSense.ToString(m_cConst.GetSenseFormat())
        End Select

        If bChange Then
            uMyGrid.SetText(nRow, nCol, s)
        End If

        cInputCheck = Nothing

        Me.txtInput.Visible = False
    End Sub
    ''' <summary>
    ''' Reapplies the tooltip to every child control of the grid, but only when the first child's
    ''' text differs, so an unchanged text is not set again on each mouse move.
    ''' </summary>
    Private Sub SetToolTip(ByRef uMyGrid As MyGrid.uctlMyGrid)
        If Me.ToolTip.GetToolTip(uMyGrid.Controls(0)) <> m_sToolTip Then
            Dim ctrl As Control
            For Each ctrl In uMyGrid.Controls
                Me.ToolTip.SetToolTip(ctrl, m_sToolTip)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Removes every tooltip registered with the form's ToolTip component.
    ''' </summary>
    Private Sub RemoveToolTip()
        Dim ctrl As Control
        For Each ctrl In Me.Controls
            Me.ToolTip.RemoveAll()
        Next
    End Sub

    '******************** Form ***************
    Private Sub frmCal_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Only user closes are intercepted. In monitoring mode, a close is cancelled only while
        ' monitoring runs; otherwise it is always cancelled. A cancelled close is turned into
        ' Cal_OFF_AndClose, and the form closes later once m_blnClosePermission is set or
        ' monitoring has ended.
        Select Case e.CloseReason
            Case CloseReason.UserClosing
                If Me.m_blnMoni_MainDlg Then
                    If Me.m_blnProcess_CalAndMoni Then
                        If Me.m_blnClosePermission Then
                        Else
                            e.Cancel = True
                            Cal_OFF_AndClose()
                        End If
                    End If
                Else
                    If Me.m_blnClosePermission Then
                    Else
                        e.Cancel = True
                        Cal_OFF_AndClose()
                    End If
                End If
        End Select

    End Sub


    Private Sub frmCal_Load(ByVal sender As Object, _
                            ByVal e As System.EventArgs) _
                            Handles MyBase.Load
        ' The owner must be the main MDI window; SetMoniValue later writes monitoring data into
        ' it.
        m_fOwner = Me.Owner

        ' The working copy is created from the shared conditions here, so edits stay local until a
        ' calibration button commits them.
        m_cTempDraConds.CopyProperties_WithoutIfCond_DraCondCreate(m_cDraConds)
        ' Fills m_cTempChConds with the channels of the working copy; grid rows index directly
        ' into this list.
        m_cTempDraConds.GetDraChConds(m_cTempChConds)

        SetFormTitle()
        SetControlinForm()

        InitSetControlinForm()

        ' Centres the form on its owner. For example, an owner at left 100 and 800 wide, with a
        ' form 400 wide, gives left 100 + 400 \ 2 = 300.
        Me.Location = New System.Drawing.Point( _
                            Me.Owner.Left + (Me.Owner.Width - Me.Width) \ 2, _
                            Me.Owner.Top + (Me.Owner.Height - Me.Height) \ 2 _
                            )

        ' In monitoring mode, this starts monitoring as soon as the form is shown.
        Moni()


    End Sub
    ''' <summary>
    ''' Lays out from the bottom up. Close sits at the bottom right and the calibration group at the
    ''' bottom left, and the comment group fills the gap between them. The base panel takes
    ''' everything above the comment group. The order matters, because each step reads positions set
    ''' by the earlier ones.
    ''' </summary>
    Private Sub frmCal_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        'btnClose
        With Me.btnClose
            .Location = New Point(Me.ClientRectangle.Width - (.Width + 6), Me.ClientRectangle.Height - (.Height + 4))
        End With
        'grpCal
        With Me.grpCal
            .Location = New Point(6, Me.ClientRectangle.Height - (.Height + 4))
        End With
        'grpComment
        With Me.grpComment
            .Location = New Point(Me.grpCal.Left + Me.grpCal.Width + 4, Me.ClientRectangle.Height - (.Height + 4))

            .Width = Me.btnClose.Left - (.Left + 4)
        End With
        'base
        With Me.pnlBase
            .Location = New Point(4, 4)
            .Size = New Size(Me.ClientRectangle.Width - (.Left + 4), Me.grpComment.Top - (.Top + 4))

        End With
    End Sub

    '******************** grpComment ***************
    Private Sub grpComment_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpComment.Resize
        ' Two comment lines, each 20 pixels high, stacked inside the group with a 4-pixel margin.
        With Me.lblComment1
            .Location = New Point(4, 16)
            .Size = New Size(Me.grpComment.ClientRectangle.Width - 8, 20)
        End With

        With Me.lblComment2
            .Location = New Point(4, Me.lblComment1.Top + Me.lblComment1.Height)
            .Size = New Size(Me.grpComment.ClientRectangle.Width - 8, 20)
        End With
    End Sub

    '******************** pnlChCond ***************
    Private Sub pnlChCond_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlBase.Resize
        ' The grid always fills the base panel.
        With Me.uMyGrid
            .Location = New Point(0, 0)
            .Size = New Size(Me.pnlBase.ClientRectangle.Width, Me.pnlBase.ClientRectangle.Height)
        End With
    End Sub

    '******************** Grid ***************
    Private Sub uMyGrid_evtDoubleClick(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle) Handles uMyGrid.evtDoubleClick
        uMyGrid_DoubleClick(nRow, nCol, rectI)
    End Sub
    ''' <summary>
    ''' Space acts like a double-click on the current cell, and Tab does nothing. Any other key
    ''' hides the edit box without committing.
    ''' </summary>
    Private Sub uMyGrid_evtKeyDown(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle, ByVal e As System.Windows.Forms.KeyEventArgs) Handles uMyGrid.evtKeyDown
        If e.KeyCode = Keys.Space Then
            uMyGrid_DoubleClick(nRow, nCol, rectI)
        ElseIf e.KeyCode = Keys.Tab Then
            If e.Shift = False Then
            Else
            End If
        Else
            Me.txtInput.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' nRow is a 0-based index into the working channels. Range and calibration on/off are stepped
    ''' in place and pushed through CondChange; the value and sense columns open the edit box
    ''' instead.
    ''' </summary>
    Private Sub uMyGrid_DoubleClick(ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle)
        Dim bTxtShow As Boolean = False

        Dim nNextValue As Integer

        Dim cDraChCond As MyDraLibrary.clsDraChCond = Me.m_cTempChConds.Item(nRow)

        Select Case nCol
            Case eDataColIndex.nRange
                ' Cycles to the next range and wraps to 0 after the last one. For example, range
                ' nCount - 1 becomes (nCount) mod nCount = 0.
                Math.DivRem(cDraChCond.nRangeNum + 1, MyDraLibrary.clsConstDra.eRange.nCount, nNextValue)

                cDraChCond.nRangeNum = nNextValue
                Me.CondChange(nRow, nCol, cDraChCond)

                Me.uMyGrid.Refresh()
            Case eDataColIndex.nCalOnOff
                If cDraChCond.nOnOff = clsConstDra.eOnOff.On Then
                    ' Toggles between 0 and 1, for example 1 + 1 = 2 mod 2 = 0. Nothing changes
                    ' when the channel itself is off.
                    Math.DivRem(cDraChCond.nCalOnOff + 1, 2, nNextValue)

                    cDraChCond.nCalOnOff = nNextValue
                    Me.CondChange(nRow, nCol, cDraChCond)

                    Me.uMyGrid.Refresh()
                End If
            Case eDataColIndex.nCal
                bTxtShow = True
            Case eDataColIndex.nSense
                bTxtShow = True
            Case Else

        End Select

        ' Places the edit box exactly over the cell with the cell's current text. Enter or leaving
        ' the box commits it through InputCheck.
        If bTxtShow Then
            With Me.txtInput
                .Visible = False
                .Bounds = rectI
                .Text = uMyGrid.GetText(nRow, nCol)
                .Visible = True
                .BringToFront()
                .Focus()
            End With
        End If
    End Sub
    ''' <summary>
    ''' Any click in the grid abandons an open edit without committing and restores the grid's
    ''' context menu.
    ''' </summary>
    Private Sub uMyGrid_evtMouseDown(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uMyGrid.evtMouseDown
        Me.uMyGrid.ContextMenu = m_cCMenu

        Me.txtInput.Visible = False
    End Sub
    Private Sub uMyGrid_evtMouseMove(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uMyGrid.evtMouseMove
        ' Negative row or column means the pointer is outside the cells, so the tooltips are
        ' removed.
        If nRow >= 0 AndAlso nCol >= 0 Then
            SetToolTipText(Me.uMyGrid, nRow, nCol)
            SetToolTip(Me.uMyGrid)
        Else
            RemoveToolTip()
        End If

        SetComment(Sender, nRow, nCol)

    End Sub
    Private Sub uMyGrid_evtScroll(ByVal Sender As Object) Handles uMyGrid.evtScroll
        Me.txtInput.Visible = False
    End Sub
    Private Sub uMyGrid_evtSplitMouseDown(ByVal sender As Object) Handles uMyGrid.evtSplitMouseDown
        Me.txtInput.Visible = False
    End Sub
    Private Sub uMyGrid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles uMyGrid.GotFocus
        Me.txtInput.Visible = False
    End Sub
    Private Sub uMyGrid_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles uMyGrid.Leave
        SetComment_Null()
    End Sub
    Private Sub uMyGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles uMyGrid.Resize
        Me.txtInput.Visible = False
    End Sub

    '******************** txtInput ***************
    Private Sub txtInput_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtInput.KeyPress
        ' Enter commits the edit and returns focus to the grid. Handled stops the key from
        ' reaching the text box.
        If e.KeyChar = m_chrCR Then
            e.Handled = True

            InputCheck(Me.uMyGrid.nRow, Me.uMyGrid.nCol, Me.txtInput.Text)
            Me.uMyGrid.Focus()

        ElseIf e.KeyChar = m_chrESC Then
            ' Escape is swallowed; the edit box stays open with its text.
            e.Handled = True
        Else

        End If
    End Sub
    Private Sub txtInput_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtInput.Leave
        ' Losing focus also commits, so clicking elsewhere keeps the typed value.
        InputCheck(Me.uMyGrid.nRow, Me.uMyGrid.nCol, Me.txtInput.Text)
    End Sub

    '******************** Mouse Movement  ***************
    Private Sub ctrl_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalOff.MouseLeave, btnCalN.MouseLeave, btnCalZero.MouseLeave, btnCalP.MouseLeave, btnClose.MouseLeave
        SetComment_Null()
    End Sub
    ''' <summary>
    ''' Buttons have no cell, so row and column are passed as -1; SetComment picks the text by the
    ''' control alone.
    ''' </summary>
    Private Sub ctrl_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnCalOff.MouseMove, btnCalN.MouseMove, btnCalZero.MouseMove, btnCalP.MouseMove, btnClose.MouseMove
        Dim objCtrl As Control
        objCtrl = sender
        SetComment(objCtrl, -1, -1)
    End Sub

    '******************** Change Condition ***************
    Private Delegate Sub CondChangeDelegate(ByVal nRow As Integer, ByVal nCol As Integer, ByVal c As MyDraLibrary.clsDraChCond)
    ''' <summary>
    ''' Shows a changed working channel in the grid for one 0-based row. For range and value
    ''' columns, it also reruns SetDraCal and refreshes the dependent columns. Used by double-click
    ''' and, through a delegate, by the context menu; the caller refreshes the grid afterwards.
    ''' </summary>
    Private Sub CondChange(ByVal nRow As Integer, ByVal nCol As Integer, ByVal c As MyDraLibrary.clsDraChCond)
        Select Case nCol
            Case eDataColIndex.nRange
                uMyGrid.SetText(nRow, nCol, m_cConst.GetRangeString(c.nRangeNum))
                SetDraCal(c)
                uMyGrid.SetText(nRow, eDataColIndex.nCal, c.sngCal.ToString)
                uMyGrid.SetText(nRow, eDataColIndex.nCalDra, c.nCalDra.ToString)
                uMyGrid.SetText(nRow, eDataColIndex.nCalVolt, GetString_CalVolt(c.sngCalVolt))
            Case eDataColIndex.nCalOnOff
                ' The on/off cell is updated only for channels that are on, which matches the
                ' guards in the callers.
                If c.nOnOff = clsConstDra.eOnOff.On Then
                    uMyGrid.SetText(nRow, nCol, m_cConst.GetOnOffString(c.nCalOnOff))
                    SetGridForeColor_ByOnOff(Me.uMyGrid, nRow, nCol, c.nCalOnOff)
                End If
            Case eDataColIndex.nCal
                ' The value is written before and after SetDraCal; the second write shows the
                ' value recomputed from the setting.
                uMyGrid.SetText(nRow, nCol, c.sngCal.ToString)
                SetDraCal(c)
                uMyGrid.SetText(nRow, eDataColIndex.nCal, c.sngCal.ToString)
                uMyGrid.SetText(nRow, eDataColIndex.nCalDra, c.nCalDra.ToString)
                uMyGrid.SetText(nRow, eDataColIndex.nCalVolt, GetString_CalVolt(c.sngCalVolt))
            Case eDataColIndex.nSense
                uMyGrid.SetText(nRow, nCol, c.sngSense.ToString(m_cConst.GetSenseFormat()))
            Case Else

        End Select
    End Sub

    '******************** Cal OFF and Close Routine ***************
    Private Sub Cal_OFF_AndClose()
        ' Flag 99 asks for calibration off and then closing. Without monitoring, a separate
        ' calibration run is started. With monitoring, the running monitoring processes receive
        ' the flag. Their evtCalEnd calls count m_nProcessCount_Cal down to End_Cal_SetForm, which
        ' grants close permission.
        m_nFlagCal = 99
        If m_blnMoni_MainDlg = False Then
            Cal()
        Else
            ' The countdown is set before any process gets blnCal, so a CalEnd that arrives
            ' quickly still finds the full count.
            m_nProcessCount_Cal = m_cDraCtrls.Count
            Start_Process_SetForm()
            Me.SetCursor(System.Windows.Forms.Cursors.WaitCursor)
            For nProcIndex As Integer = 0 To m_cProcess_CalAndMoni.Length - 1
                m_cProcess_CalAndMoni(nProcIndex).nFlagCal = m_nFlagCal
                m_cProcess_CalAndMoni(nProcIndex).blnCal = True
            Next nProcIndex
        End If

    End Sub
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Cal_OFF_AndClose()

    End Sub
    ' ------------------------------------------------------------------------
    '   Cal off
    ' ------------------------------------------------------------------------
    Private Sub btnCalOff_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalOff.Click
        ' Flag 9 is calibration off. With btnCalOff as the sender, SetBackColor_btnCalAny gives
        ' all four buttons the inactive colour, because that branch never uses the active colour.
        m_nFlagCal = 9
        Me.SetBackColor_btnCalAny(sender, Color.Red, SystemColors.Control)

        If Me.m_blnMoni_MainDlg = False Then
            Cal()
        Else
            m_nProcessCount_Cal = m_cDraCtrls.Count
            Start_Process_SetForm()
            Me.SetCursor(System.Windows.Forms.Cursors.WaitCursor)
            For nProcIndex As Integer = 0 To m_cProcess_CalAndMoni.Length - 1
                m_cProcess_CalAndMoni(nProcIndex).nFlagCal = m_nFlagCal
                m_cProcess_CalAndMoni(nProcIndex).blnCal = True
            Next nProcIndex
        End If
    End Sub
    ' ------------------------------------------------------------------------
    '   Cal Any
    ' ------------------------------------------------------------------------
    Private Sub btnCalAny_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCalN.Click, btnCalP.Click, btnCalZero.Click

        ' Set Cal OnOff Array
        Dim nCalNum As Integer = 0
        ' Rebuilds each condition's calibration on/off array and counts the channels switched on
        ' for calibration across all conditions in the working copy.
        For Each cond As MyDraLibrary.clsDraCond In Me.m_cTempDraConds.GetValueList()
            cond.cDraChConds.SetCalOnOffArray()
            nCalNum += cond.cDraChConds.GetCount_CalOnOff
        Next cond
        ' With no channel switched on, the user is warned and nothing is committed or started.
        If nCalNum = 0 Then
            System.Windows.Forms.MessageBox.Show(m_cLocRM.GetString("S012"), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' Maps the pressed button to the calibration mode: - is -1, + is 1 and zero is 0.
        If Object.ReferenceEquals(sender, Me.btnCalN) Then
            m_nFlagCal = -1
        ElseIf Object.ReferenceEquals(sender, Me.btnCalP) Then
            m_nFlagCal = 1
        ElseIf Object.ReferenceEquals(sender, Me.btnCalZero) Then
            m_nFlagCal = 0
        End If
        Me.SetBackColor_btnCalAny(sender, Color.Red, SystemColors.Control)
        Me.btnCalOff.Enabled = True


        ' Set Cal
        Me.SetCond()
        ' The working copy was committed just above. Every channel of the shared conditions is
        ' then recalculated, so the processes receive consistent values, and evtChange tells
        ' listeners that the shared conditions changed.
        Dim ch_Temp As MyDraLibrary.clsDraChCond
        For Each cond As MyDraLibrary.clsDraCond In Me.m_cDraConds.GetValueList()
            cond.cDraChConds.SetCalOnOffArray()
            For Each ch_Temp In cond.cDraChConds.GetValueList
                SetDraCal(ch_Temp)
            Next ch_Temp
        Next cond
        RaiseEvent evtChange(Me)


        ' Without monitoring, the calibration runs as its own processes. Otherwise it is handed to
        ' the running monitoring processes, as in Cal_OFF_AndClose.
        If Me.m_blnMoni_MainDlg = False Then
            Cal()
        Else
            m_nProcessCount_Cal = m_cDraCtrls.Count
            Start_Process_SetForm()
            Me.SetCursor(System.Windows.Forms.Cursors.WaitCursor)
            For nProcIndex As Integer = 0 To m_cProcess_CalAndMoni.Length - 1
                m_cProcess_CalAndMoni(nProcIndex).nFlagCal = m_nFlagCal
                m_cProcess_CalAndMoni(nProcIndex).blnCal = True
            Next nProcIndex
        End If

    End Sub
    ''' <summary>
    ''' Highlights the pressed calibration button and resets the others. Passing btnCalOff resets
    ''' all four buttons.
    ''' </summary>
    Private Sub SetBackColor_btnCalAny(ByVal btnAny As Button, ByVal tActiveColor As Color, ByVal tNonActiveColor As Color)
        If Object.ReferenceEquals(btnAny, Me.btnCalN) Then
            Me.btnCalN.BackColor = tActiveColor
            Me.btnCalP.BackColor = tNonActiveColor
            Me.btnCalZero.BackColor = tNonActiveColor
            Me.btnCalOff.BackColor = tNonActiveColor
        ElseIf Object.ReferenceEquals(btnAny, Me.btnCalP) Then
            Me.btnCalN.BackColor = tNonActiveColor
            Me.btnCalP.BackColor = tActiveColor
            Me.btnCalZero.BackColor = tNonActiveColor
            Me.btnCalOff.BackColor = tNonActiveColor
        ElseIf Object.ReferenceEquals(btnAny, Me.btnCalZero) Then
            Me.btnCalN.BackColor = tNonActiveColor
            Me.btnCalP.BackColor = tNonActiveColor
            Me.btnCalZero.BackColor = tActiveColor
            Me.btnCalOff.BackColor = tNonActiveColor
        ElseIf Object.ReferenceEquals(btnAny, Me.btnCalOff) Then
            Me.btnCalN.BackColor = tNonActiveColor
            Me.btnCalP.BackColor = tNonActiveColor
            Me.btnCalZero.BackColor = tNonActiveColor
            Me.btnCalOff.BackColor = tNonActiveColor
        End If

    End Sub


    '******************** CMenu ***************
    Private Sub PopupEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        With m_cCMenu
            ' The menu is rebuilt only when the grid has a current row. Otherwise, the items from
            ' the previous popup stay in place.
            If DirectCast(.SourceControl, MyGrid.uctlMyGrid).nRow <> -1 Then
                If System.Object.ReferenceEquals(.SourceControl, Me.uMyGrid) Then
                    .MenuItems.Clear()
                    ' Range and on/off get value choices followed by copy and paste; the value and
                    ' sense columns get only copy and paste. Any other column leaves the menu
                    ' empty.
                    Select Case Me.uMyGrid.nCol
                        Case eDataColIndex.nRange
                            cMenuAddItem_Range(.MenuItems)
                            cMenuAddItem_CopyPaste(.MenuItems)
                        Case eDataColIndex.nCalOnOff
                            cMenuAddItem_OnOff(.MenuItems)
                            cMenuAddItem_CopyPaste(.MenuItems)
                        Case eDataColIndex.nCal
                            cMenuAddItem_CopyPaste(.MenuItems)
                        Case eDataColIndex.nSense
                            cMenuAddItem_CopyPaste(.MenuItems)
                    End Select
                End If
            End If
        End With
    End Sub

    'CopyPaste
    Private Sub cMenuAddItem_CopyPaste(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection)
        MenuItems.Add(New MenuItem(m_cLocRM.GetString("CMenuEditCopy", Global_CI), New EventHandler(AddressOf Me.CMenuEditCopy)))
        MenuItems.Add(New MenuItem(m_cLocRM.GetString("CMenuEditPaste", Global_CI), New EventHandler(AddressOf Me.CMenuEditPaste)))
        ' Paste, the last item just added, is enabled only when the clipboard holds text.
        If System.Windows.Forms.Clipboard.ContainsText(TextDataFormat.Text) Then
            MenuItems(MenuItems.Count - 1).Enabled = True
        Else
            MenuItems(MenuItems.Count - 1).Enabled = False
        End If
    End Sub

    Private Sub cMenuAddItem_OnOff(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection)
        ' Counts down from On to Off, so On is listed first. A separator follows before copy and
        ' paste.
        For index As Integer = clsConstDra.eOnOff.On To clsConstDra.eOnOff.Off Step -1

            MenuItems.Add(New MenuItem(m_cConst.GetOnOffString(index), New EventHandler(AddressOf Me.CMenuSelectOnOff)))
        Next
        MenuItems.Add(New MenuItem("-"))
    End Sub
    ''' <summary>
    ''' Applies the chosen on/off text to every selected row from nRow through nRowSel. Rows whose
    ''' channel is off (nOnOff not 1) are skipped, matching the double-click and InputCheck guards.
    ''' </summary>
    Private Sub CMenuSelectOnOff(ByVal Sender As Object, ByVal e As EventArgs)
        Dim uGrid As MyGrid.uctlMyGrid = DirectCast(m_cCMenu.SourceControl, MyGrid.uctlMyGrid)
        Dim nCol As Integer = uGrid.nCol
        Dim CondChange As New CondChangeDelegate(AddressOf Me.CondChange)
        Dim sValue As Integer
        sValue = m_cConst.GetOnOffNumber(DirectCast(Sender, System.Windows.Forms.MenuItem).Text)
        Dim cChCond As MyDraLibrary.clsDraChCond
        ' The loop runs upward from the current row, so it covers the selection only when nRowSel
        ' is not below nRow.
        For nRow As Integer = uGrid.nRow To uGrid.nRowSel
            cChCond = Me.m_cTempChConds.Item(nRow)

            If cChCond.nOnOff = 1 Then
                Select Case uGrid.nCol
                    Case eDataColIndex.nCalOnOff
                        cChCond.nCalOnOff = sValue
                End Select
                CondChange.Invoke(nRow, nCol, cChCond)
            End If
        Next nRow
        uGrid.Refresh()
    End Sub

    'Range
    Private Sub cMenuAddItem_Range(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection)
        For index As Integer = 0 To MyDraLibrary.clsConstDra.eRange.nCount - 1
            MenuItems.Add(New MenuItem(m_cConst.GetRangeString(index), New EventHandler(AddressOf Me.CMenuSelectRange)))
        Next
        MenuItems.Add(New MenuItem("-"))
    End Sub
    ''' <summary>
    ''' Sets the chosen range on every selected row, whether the channel is on or off. CondChange
    ''' then recomputes each row's derived columns.
    ''' </summary>
    Private Sub CMenuSelectRange(ByVal Sender As Object, ByVal e As EventArgs)
        Dim uGrid As MyGrid.uctlMyGrid = DirectCast(m_cCMenu.SourceControl, MyGrid.uctlMyGrid)
        Dim nCol As Integer = uGrid.nCol
        Dim CondChange As New CondChangeDelegate(AddressOf Me.CondChange)
        Dim sValue As Integer
        sValue = m_cConst.GetRangeNumber(DirectCast(Sender, System.Windows.Forms.MenuItem).Text)
        Dim cChCond As MyDraLibrary.clsDraChCond
        For nRow As Integer = uGrid.nRow To uGrid.nRowSel
            cChCond = Me.m_cTempChConds.Item(nRow)
            cChCond.nRangeNum = sValue
            CondChange.Invoke(nRow, nCol, cChCond)
        Next nRow

        uGrid.Refresh()
    End Sub

    ''' <summary>
    ''' Signatures used with Invoke to run end and input-check callbacks on the form's thread.
    ''' </summary>
    Private Delegate Sub m_CMenuEditCopyPaste_End_Delegate(ByVal obj As Object)
    Private Delegate Sub m_InputCheckFromEditPaste_Delegate(ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String)

    'Copy
    Private Sub CMenuEditCopy(ByVal Sender As Object, ByVal e As EventArgs)
        ' Copies the selected grid cells on a worker thread. The end handler is attached before
        ' the thread starts, so the end event cannot be missed, and it is detached in
        ' CMenuEditCopy_End_ so repeated copies do not stack handlers.
        With m_cCMenu
            If Object.ReferenceEquals(.SourceControl, Me.uMyGrid) Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                AddHandler m_cEditCopyPaste.evtCopyEnd, AddressOf CMenuEditCopy_End
                Dim th As New System.Threading.Thread(AddressOf m_cEditCopyPaste.Copy)
                th.Start(DirectCast(.SourceControl, MyGrid.uctlMyGrid))
            End If
        End With
    End Sub
    Private Sub CMenuEditCopy_End(ByVal Sender As Object)
        ' evtCopyEnd may arrive on the worker thread, so the cleanup is marshalled to the UI
        ' thread before the cursor is touched.
        If Me.InvokeRequired Then
            Me.Invoke(New m_CMenuEditCopyPaste_End_Delegate(AddressOf Me.CMenuEditCopy_End_), New Object() {Sender})
        Else
            CMenuEditCopy_End_(Sender)
        End If
    End Sub
    Private Sub CMenuEditCopy_End_(ByVal Sender As Object)
        Dim cEditCopyPaste As MyGrid.clsEditCopyPaste = DirectCast(Sender, MyGrid.clsEditCopyPaste)
        RemoveHandler cEditCopyPaste.evtCopyEnd, AddressOf CMenuEditCopy_End
        Cursor.Current = Cursors.Default
    End Sub

    'Paste
    Private Sub CMenuEditPaste(ByVal Sender As Object, ByVal e As EventArgs)
        With m_cCMenu
            ' Paste runs on a worker thread like copy. Each pasted cell comes back through
            ' evtInputCheck, and the end event refreshes the grid.
            If Object.ReferenceEquals(.SourceControl, Me.uMyGrid) Then
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                AddHandler m_cEditCopyPaste.evtPasteEnd, AddressOf CMenuEditPaste_End
                Dim th As New System.Threading.Thread(AddressOf m_cEditCopyPaste.Paste)
                th.Start(DirectCast(.SourceControl, MyGrid.uctlMyGrid))
            End If
        End With
    End Sub
    Private Sub CMenuEditPaste_End(ByVal Sender As Object)
        If Me.InvokeRequired Then
            Me.Invoke(New m_CMenuEditCopyPaste_End_Delegate(AddressOf Me.CMenuEditPaste_End_), New Object() {Sender})
        Else
            CMenuEditPaste_End_(Sender)
        End If
    End Sub
    Private Sub CMenuEditPaste_End_(ByVal Sender As Object)
        Dim cEditCopyPaste As MyGrid.clsEditCopyPaste = DirectCast(Sender, MyGrid.clsEditCopyPaste)
        RemoveHandler cEditCopyPaste.evtPasteEnd, AddressOf CMenuEditPaste_End
        ' The grid is redrawn once after all pasted cells have been validated.
        cEditCopyPaste.uMyGrid.Refresh()
        Cursor.Current = Cursors.Default
    End Sub
    ''' <summary>
    ''' Pasted values are validated by the same InputCheck as typed input. Invoke runs it on the UI
    ''' thread because it writes to the grid and the edit box.
    ''' </summary>
    Private Sub EditPaste_evtInputCheck(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String) Handles m_cEditCopyPaste.evtInputCheck
        If Me.InvokeRequired Then
            Me.Invoke(New m_InputCheckFromEditPaste_Delegate(AddressOf Me.InputCheck), New Object() {nRow, nCol, s})
        Else
            InputCheck(nRow, nCol, s)
        End If
    End Sub


    '******************** Process0406 ***************
    Private m_nProcessCount_MoniValue As Integer
    ''' <summary>
    ''' Outstanding calibration acknowledgements from monitoring processes, decremented with
    ''' Interlocked in CalEnd.
    ''' </summary>
    Private m_nProcessCount_Cal As Integer = 0

    ''' <summary>
    ''' True while monitoring processes run. Moni uses it to choose between starting and cancelling,
    ''' and FormClosing reads it.
    ''' </summary>
    Private m_blnProcess_CalAndMoni As Boolean = False
    Private m_cProcess_CalAndMoni() As clsProcessM_SetCalAndMoni
    ''' <summary>
    ''' True while separate calibration processes run. Cal uses it to ignore a second start.
    ''' </summary>
    Private m_blnProcess_Cal As Boolean = False
    Private m_cProcess_Cal() As clsProcessM_SetCal

    ''' <summary>
    ''' Disables the calibration buttons, Close and the grid panel while processes run.
    ''' </summary>
    Private Sub Start_Process_SetForm()
        Dim cControls_ALL() As Control = New Control() {Me.btnCalN, Me.btnCalZero, Me.btnCalP, Me.btnClose, Me.pnlBase}
        SetEnabled(cControls_ALL, False)
    End Sub
    Private Sub End_Process_SetForm()
        ' Re-enables the calibration buttons only if the controller with key 1 is connected;
        ' otherwise only Close and the grid panel come back.
        If m_cDraCtrls.ItemByKey(1).blnConnect Then
            Dim cControls_ALL() As Control = New Control() {Me.btnCalN, Me.btnCalZero, Me.btnCalP, Me.btnClose, Me.pnlBase}
            SetEnabled(cControls_ALL, True)
        Else
            Dim cControls_ALL() As Control = New Control() {Me.btnClose, Me.pnlBase}
            SetEnabled(cControls_ALL, True)
        End If
    End Sub
    ''' <summary>
    ''' Sets the cursor on the form and its direct child controls.
    ''' </summary>
    Private Sub SetCursor(ByVal tCursor As Cursor)
        Me.Cursor = tCursor
        For Each ctrl As Control In Me.Controls
            ctrl.Cursor = tCursor
        Next
    End Sub
    Private Sub SetCursor(ByVal ctrlArray() As Control, ByVal tCursor As Cursor)
        For Each ctrl As Control In ctrlArray
            ctrl.Cursor = tCursor
        Next
    End Sub
    Private Sub SetEnabled(ByVal ctrlArray() As Control, ByVal blnEnabled As Boolean)
        For Each ctrl As Control In ctrlArray
            ctrl.Enabled = blnEnabled
        Next
    End Sub
    ''' <summary>
    ''' Returns the number of controllers that reported a message, and shows them when there are
    ''' any. With one controller, its message is shown alone. With several, each message is prefixed
    ''' by its condition's name and a colon and ends with CR LF; for example, only controller 2
    ''' reporting gives one line, "&lt;name of condition 2&gt;:&lt;message&gt;". Callers treat a
    ''' nonzero result as True.
    ''' </summary>
    Private Function DispMessageBox(ByVal sProcessName As String) As Integer
        Dim nCountMsg As Integer = 0
        For nProcIndex As Integer = 0 To m_cDraCtrls.Count - 1
            If Not String.IsNullOrEmpty(m_sProcessMsg(nProcIndex)) Then
                nCountMsg = nCountMsg + 1
            End If
        Next nProcIndex
        If nCountMsg = 0 Then
            Return 0
        Else
            Dim sMessage As String = String.Empty

            Dim nProcessCount As Integer = m_cDraCtrls.Count
            If nProcessCount = 1 Then
                sMessage &= m_sProcessMsg(0)
            Else
                ' Condition keys are 1-based, while message slots are 0-based, hence nProcIndex -
                ' 1.
                For nProcIndex As Integer = 1 To m_cDraCtrls.Count
                    If Not String.IsNullOrEmpty(m_sProcessMsg(nProcIndex - 1)) Then

                        sMessage &= Me.m_cDraConds.ItemByKey(nProcIndex).cCommonCond.sName & ":" & m_sProcessMsg(nProcIndex - 1) & Convert.ToChar(13).ToString() & Convert.ToChar(10).ToString()
                    End If
                Next
            End If
            '------------------------

            System.Windows.Forms.MessageBox.Show(sMessage, sProcessName, MessageBoxButtons.OK, MessageBoxIcon.Error)

            Return nCountMsg
        End If
    End Function

    ''' <summary>
    ''' Has effect only in monitoring mode. It starts monitoring when none is running and otherwise
    ''' asks the running processes to cancel.
    ''' </summary>
    Private Sub Moni()
        If Me.m_blnMoni_MainDlg Then
            If Me.m_blnProcess_CalAndMoni Then
                Cancel_Moni()
            Else
                Start_Moni()
            End If
        End If
    End Sub
    '.'...................... Moni Start
    Private Sub Start_Moni()
        ' Monitoring values are collected once per controller per round; SetMoniValue counts this
        ' down and resets it.
        m_nProcessCount_MoniValue = m_cDraCtrls.Count

        m_blnProcess_CalAndMoni = True
        m_nProcessCount = m_cDraCtrls.Count
        ReDim m_sProcessMsg(m_nProcessCount - 1)
        ReDim m_cProcess_CalAndMoni(m_nProcessCount - 1)
        ' The owner prepares its per-process monitoring storage before any process can report.
        CType(Me.Owner, mdiMain).Process_Moni_Data_Setting(m_nProcessCount)
        For nProcIndex As Integer = 0 To m_cProcess_CalAndMoni.Length - 1
            m_cProcess_CalAndMoni(nProcIndex) = New clsProcessM_SetCalAndMoni()
            With m_cProcess_CalAndMoni(nProcIndex)
                ' Process indexes and controller and condition keys are 1-based and paired by
                ' position, so process i works on controller i and condition i.
                .nProcessIndex = nProcIndex + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(nProcIndex + 1)
                .cDraCond = m_cDraConds.ItemByKey(nProcIndex + 1)
                AddHandler .evtEnd, AddressOf Me.End_Moni
                AddHandler .evtCalEnd, AddressOf Me.CalEnd
                AddHandler .evtSetMoniValue, AddressOf SetMoniValue
                .Start()
            End With
        Next nProcIndex
    End Sub
    '.'......................Moni End
    Private Sub End_Moni(ByVal sender As Object)
        ' Runs once per monitoring process when it ends. The handlers are detached, its message is
        ' stored in its slot, and the last process to finish clears the running flag and hands
        ' over to End_Moni_SetForm on the UI thread.
        Dim cProcessM As clsProcessM_SetCalAndMoni = sender
        RemoveHandler cProcessM.evtEnd, AddressOf Me.End_Moni
        RemoveHandler cProcessM.evtCalEnd, AddressOf Me.CalEnd
        RemoveHandler cProcessM.evtSetMoniValue, AddressOf SetMoniValue

        m_sProcessMsg(cProcessM.nProcessIndex - 1) = cProcessM.sProcessMsg
        m_sProcessName = cProcessM.sProcessName
        cProcessM = Nothing

        m_nProcessCount -= 1
        If m_nProcessCount = 0 Then
            m_blnProcess_CalAndMoni = False
            If Me.InvokeRequired Then
                Me.Invoke(New m_SetForm_Delegate(AddressOf Me.End_Moni_SetForm))
            Else
                End_Moni_SetForm()
            End If
        End If
    End Sub
    Private Delegate Sub m_SetForm_Delegate()
    ''' <summary>
    ''' Shows any collected errors, calling CloseIf when there were some, and then closes the form.
    ''' Because the running flag is already False, FormClosing lets this close through in monitoring
    ''' mode.
    ''' </summary>
    Private Sub End_Moni_SetForm()
        If Me.DispMessageBox(Me.m_sProcessName) Then
            m_cDraCtrls.CloseIf()
        End If
        Me.Close()
    End Sub
    ''' <summary>
    ''' Cancellation is only requested through blnCanceled; each process reports its end through
    ''' End_Moni.
    ''' </summary>
    Private Sub Cancel_Moni()
        For nProcIndex As Integer = 0 To m_cProcess_CalAndMoni.Length - 1
            m_cProcess_CalAndMoni(nProcIndex).blnCanceled = True
        Next nProcIndex
    End Sub
    ''' <summary>
    ''' Called by each monitoring process after it applies a calibration request. The last
    ''' acknowledgement runs End_Cal_SetForm on the UI thread; Interlocked keeps the count exact
    ''' when processes report concurrently.
    ''' </summary>
    Private Sub CalEnd(ByVal sender As Object)
        If System.Threading.Interlocked.Decrement(m_nProcessCount_Cal) = 0 Then
            If Me.InvokeRequired Then
                Me.Invoke(New m_SetForm_Delegate(AddressOf Me.End_Cal_SetForm))
            Else
                End_Cal_SetForm()
            End If
        End If
    End Sub

    Private Sub Cal()
        ' A calibration already running makes this call do nothing.
        If Me.m_blnProcess_Cal Then
        Else
            Me.Start_Cal()
            If Me.m_blnProcess_Cal Then
                Me.Start_Cal_SetForm()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Starts one clsProcessM_SetCal per controller, with the current m_nFlagCal and the matching
    ''' 1-based controller and condition. The form is disabled first, and each process reports back
    ''' through End_Cal.
    ''' </summary>
    Private Sub Start_Cal()
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Start_Process_SetForm()

        Me.m_blnProcess_Cal = True
        m_nProcessCount = m_cDraCtrls.Count
        ReDim m_sProcessMsg(m_nProcessCount - 1)

        ReDim m_cProcess_Cal(m_nProcessCount - 1)

        For nProcIndex As Integer = 0 To m_cProcess_Cal.Length - 1
            m_cProcess_Cal(nProcIndex) = New clsProcessM_SetCal()
            With m_cProcess_Cal(nProcIndex)
                .nProcessIndex = nProcIndex + 1
                .nFlagCal = m_nFlagCal
                .cDraCtrl = m_cDraCtrls.ItemByKey(nProcIndex + 1)
                .cDraCond = m_cDraConds.ItemByKey(nProcIndex + 1)
                AddHandler .evtEnd, AddressOf Me.End_Cal
                .Start()
            End With
        Next nProcIndex

    End Sub
    Private Sub Start_Cal_SetForm()
        Me.SetCursor(System.Windows.Forms.Cursors.WaitCursor)

    End Sub
    ''' <summary>
    ''' Runs once per calibration process. It stores the process's message and name, and the last
    ''' process to finish clears m_blnProcess_Cal and runs End_Cal_SetForm on the UI thread.
    ''' </summary>
    Private Sub End_Cal(ByVal sender As Object)
        Dim cProcessM As clsProcessM_SetCal = sender
        RemoveHandler cProcessM.evtEnd, AddressOf Me.End_Cal

        m_sProcessMsg(cProcessM.nProcessIndex - 1) = cProcessM.sProcessMsg

        m_sProcessName = cProcessM.sProcessName

        cProcessM = Nothing

        m_nProcessCount -= 1
        If m_nProcessCount = 0 Then
            Me.m_blnProcess_Cal = False
            If Me.InvokeRequired Then
                Me.Invoke(New m_SetForm_Delegate(AddressOf Me.End_Cal_SetForm))
            Else
                End_Cal_SetForm()
            End If
        End If
    End Sub
    Private Sub End_Cal_SetForm()

        ' After a calibration off meant for closing, permission is granted. Without monitoring the
        ' form closes now; with monitoring, Moni cancels the running processes and
        ' End_Moni_SetForm closes the form later.
        If m_nFlagCal = 99 Then
            Me.m_blnClosePermission = True

            If Me.m_blnMoni_MainDlg = False Then
                Me.Close()
            Else
                Moni()
            End If
        Else
            ' For other modes, the controls come back, errors are shown, and focus returns to the
            ' button that started the run.
            End_Process_SetForm()

            If Me.DispMessageBox(Me.m_sProcessName) Then
                m_cDraCtrls.CloseIf()
            End If

            Me.SetCursor(System.Windows.Forms.Cursors.Default)
            Select Case m_nFlagCal
                Case -1
                    Me.btnCalN.Focus()
                Case 1
                    Me.btnCalP.Focus()
                Case 0
                    Me.btnCalZero.Focus()
                Case 9
                    Me.btnCalOff.Focus()
                Case Else

            End Select
        End If
    End Sub


    ''' <summary>
    ''' Receives one controller's monitoring data and stores it in the owner under the process's
    ''' 0-based slot. When every controller has reported in this round, the counter is reset for the
    ''' next round, and a thread passes the whole process array to the owner's
    ''' SetMoniValue_ScrollMoni.
    ''' </summary>
    Private Sub SetMoniValue(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short)
        Dim cProcM As clsProcessM = sender
        cProcM.nFlagMoni = 1

        m_fOwner.shortProcess_Moni_MDT(cProcM.nProcessIndex - 1) = shortMDT
        m_fOwner.shortProcess_Moni_ARM(cProcM.nProcessIndex - 1) = shortARM

        If System.Threading.Interlocked.Decrement(m_nProcessCount_MoniValue) = 0 Then
            m_nProcessCount_MoniValue = m_cDraCtrls.Count
            Dim th As New System.Threading.Thread(AddressOf m_fOwner.SetMoniValue_ScrollMoni)
            th.Start(m_cProcess_CalAndMoni)
        End If
    End Sub

End Class
