''' <summary>
''' Shows one grid row per entry of m_cDraConds and one column per channel, lets the user set each
''' channel's nBalOnOff flag, and runs one clsProcessM_SetBalAndMoni per entry of m_cDraCtrls for as
''' long as the form is open. The owner must assign cDraConds, cDraCtrls, cEnviron and the two flag
''' properties before the form is shown, because Load builds the grid from them and then calls Moni
''' to start the processes. Each process raises three events, usually off the UI thread.
''' evtSetMoniValue writes values into the grid, evtBalEnd counts down to re-enable the buttons
''' after btnBal, and evtEnd counts down to show collected error messages and close the form. A user
''' close while processes run is cancelled and turned into a cancel request, so the form only closes
''' after every process has reported its end.
''' </summary>
Public Class frmBalance

    ''' <summary>
    ''' Looks up every user-visible text from the "&lt;assembly name&gt;.resBalance" resources,
    ''' always with Global_CI.
    ''' </summary>
    Private m_cLocRM As Resources.ResourceManager
    ''' <summary>
    ''' Read together with m_nMoniOrGraph_ForGrapthTY in SetMoniValueInBalDlg to decide whether
    ''' received values are forwarded to the owner form.
    ''' </summary>
    Private m_blnMoni_MainDlg As Boolean
    Private m_nMoniOrGraph_ForGrapthTY As Int32

    ''' <summary>
    ''' Zero-based grid data column per channel: channel n lives in column n - 1, which is the nCh -
    ''' 1 mapping used throughout; nCount is 16, the widest layout.
    ''' </summary>
    Private Enum eDataColIndex
        nCh1 = 0
        nCh2
        nCh3
        nCh4
        nCh5
        nCh6
        nCh7
        nCh8
        nCh9
        nCh10
        nCh11
        nCh12
        nCh13
        nCh14
        nCh15
        nCh16
        nCount
    End Enum
    ''' <summary>
    ''' The header area has a single column, index 0, holding the condition name.
    ''' </summary>
    Private Enum eHeaderColIndex
        nNo = 0
        nCount
    End Enum

#Region "定数／変数／構造体"
    Private m_chrCR As Char
    Private m_chrESC As Char

    ''' <summary>
    ''' Text shown in the cells of channels whose nOnOff is 0.
    ''' </summary>
    Private m_sFourHypen As String
    ''' <summary>
    ''' Stays False until InitSetControlinForm has finished, so the strain-option checkbox only
    ''' writes to cEnviron after setup is complete.
    ''' </summary>
    Private m_blnInitSetControlinForm As Boolean
    '-----------------------------------------------

    Private m_cConst As MyDraLibrary.clsConst

    '-----------------------------------------------

    Private m_cDraConds As MyDraLibrary.clsDraCondCollection
    Private m_cDraCtrls As MyDraLibrary.clsDraCtrlCollection
    Private m_cEnviron As clsEnviron

    '----------------------------------------------------------
    Private m_cHeaders As MyData.clsItemCollection
    Private m_cDatas As MyData.clsItemCollection

    '----------------------------------------------------------
    Private m_cCMenu As System.Windows.Forms.ContextMenu

    ''' <summary>
    ''' Set in Load from Owner; used to hand received values to the owner form.
    ''' </summary>
    Private m_fOwner As DRA7162.mdiMain

    ''' <summary>
    ''' One message slot per process, indexed by nProcessIndex - 1; filled in End_Moni and read by
    ''' DispMessageBox.
    ''' </summary>
    Private m_sProcessMsg() As String
    Private m_sProcessName As String
    ''' <summary>
    ''' Number of started processes that have not yet raised evtEnd; reaching 0 ends the run.
    ''' </summary>
    Private m_nProcessCount As Integer
    ''' <summary>
    ''' Countdown of value deliveries in the current round; it is reset to m_cDraCtrls.Count each
    ''' time it hits 0.
    ''' </summary>
    Private m_nProcessCount_MoniValue As Integer

    ''' <summary>
    ''' Processes still owing an evtBalEnd after btnBal; while it is non-zero the user cannot close
    ''' the form.
    ''' </summary>
    Private m_nProcessCount_Bal As Integer
    ''' <summary>
    ''' True from Start_Moni until the last End_Moni, and it decides whether Moni starts or cancels.
    ''' </summary>
    Private m_blnProcess As Boolean
    Private m_cProcess As clsProcessM_SetBalAndMoni()

    ''' <summary>
    ''' Carries one evtSetMoniValue delivery (process index and both arrays) onto the helper thread
    ''' started in SetMoniValue.
    ''' </summary>
    Private Class clsInfo_MoniValueInBalDlg

        Public nIndex As Integer

        Public shortMDT() As Short
        Public shortARM() As Short

        Public Sub New()

        End Sub
    End Class

    ''' <summary>
    ''' Empties both collections and refills them with nHeader and nData empty string items keyed 0
    ''' to n - 1, then calls SetInit(nCount) on each. The constructor passes 1, 16, 1: one header
    ''' column and 16 data columns, matching eDataColIndex.nCount.
    ''' </summary>
    Private Sub SetData(ByVal cHeaders As MyData.clsItemCollection, _
                    ByVal cDatas As MyData.clsItemCollection, _
                    ByVal nHeader As Integer, _
                    ByVal nData As Integer, _
                    ByVal nCount As Integer)

        Dim clsItemString As MyData.clsItemString

        cHeaders.Clear()
        For i As Integer = 0 To nHeader - 1
            clsItemString = New MyData.clsItemString()
            cHeaders.Add(i, clsItemString)
            clsItemString = Nothing
        Next i
        cHeaders.SetInit(nCount)

        cDatas.Clear()
        For i As Integer = 0 To nData - 1
            clsItemString = New MyData.clsItemString()
            cDatas.Add(i, clsItemString)
            clsItemString = Nothing
        Next i
        cDatas.SetInit(nCount)

    End Sub

#End Region

#Region "公開プロパティ"

    ''' <summary>
    ''' Required before the form is shown: SetControlinForm, SetData and Start_Moni all read it on
    ''' Load.
    ''' </summary>
    Friend WriteOnly Property cDraConds() As MyDraLibrary.clsDraCondCollection
        Set(ByVal Value As MyDraLibrary.clsDraCondCollection)
            m_cDraConds = Value
        End Set
    End Property

    Friend WriteOnly Property cDraCtrls() As MyDraLibrary.clsDraCtrlCollection
        Set(ByVal Value As MyDraLibrary.clsDraCtrlCollection)
            m_cDraCtrls = Value
        End Set
    End Property

    Friend WriteOnly Property cEnviron() As clsEnviron
        Set(ByVal Value As clsEnviron)
            m_cEnviron = Value
        End Set
    End Property

    Friend WriteOnly Property blnMoni_MainDlg() As Boolean
        Set(ByVal Value As Boolean)
            m_blnMoni_MainDlg = Value
        End Set
    End Property

    Friend WriteOnly Property nMoniOrGraph_ForGrapthTY() As Int32
        Set(ByVal Value As Int32)
            m_nMoniOrGraph_ForGrapthTY = Value
        End Set
    End Property

#End Region

#Region "共有メソッド"

    ''' <summary>
    ''' Resource base name is the executing assembly's name plus ".resBalance", so the lookup
    ''' follows whatever the assembly is called.
    ''' </summary>
    Public Sub New()

        Dim sAsmName As String = Me.GetType.Assembly.GetName().Name()
        Dim sBaseName As String = sAsmName + ".resBalance"

        m_cLocRM = New Resources.ResourceManager(sBaseName, Me.GetType.Assembly())

        m_chrCR = Convert.ToChar(13)
        m_chrESC = Convert.ToChar(27)

        m_sFourHypen = "----"

        m_blnInitSetControlinForm = False

        m_nProcessCount = 0

        m_nProcessCount_Bal = 0
        m_blnProcess = False

        InitializeComponent()

        ' Created after InitializeComponent because lines below bind the item collections to
        ' uMyGrid, which the designer code creates.
        m_cConst = New MyDraLibrary.clsConst()

        m_cHeaders = New MyData.clsItemCollection()
        m_cDatas = New MyData.clsItemCollection()

        m_cCMenu = New System.Windows.Forms.ContextMenu()

        SetData(m_cHeaders, m_cDatas, 1, 16, 1)
        uMyGrid.cHeaderItems = m_cHeaders
        uMyGrid.cDataItems = m_cDatas

    End Sub

#End Region

#Region "非公開メソッド"

#Region "セットアップ"

    ''' <summary>
    ''' Applies localized captions, then the default hint texts through SetComment.
    ''' </summary>
    Private Sub SetFormTitle()

        Me.Text = m_cLocRM.GetString("Me.Text", Global_CI)
        grpComment.Text = m_cLocRM.GetString("grpComment.Text", Global_CI)
        chbBalanceStrainOption.Text = m_cLocRM.GetString("chbBalanceStrainOption.Text", Global_CI)

        btnClose.Text = m_cLocRM.GetString("btnClose.Text", Global_CI)
        btnBal.Text = m_cLocRM.GetString("btnBal.Text", Global_CI)

        SetComment()

    End Sub


    ''' <summary>
    ''' Default two-line hint; btnBal_MouseLeave calls this again to undo the hover text set in
    ''' btnBal_MouseMove.
    ''' </summary>
    Private Sub SetComment()

        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text", Global_CI)
        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text", Global_CI)

    End Sub

    ''' <summary>
    ''' Configures the grid from the largest nNumOfCh found across all conditions, with one row per
    ''' condition. Only 10 and 16 are handled; any other maximum, including an empty m_cDraConds
    ''' where the maximum stays at Integer.MinValue, leaves the grid unconfigured.
    ''' </summary>
    Private Sub SetControlinForm()

        Dim nHeaderColWidth, nDataColWidth, nRowHeight As Integer

        Dim nMaxNumOfCh As Integer

        nRowHeight = 20
        nMaxNumOfCh = Integer.MinValue
        ' m_cDraConds is keyed from 1, so the loop runs 1 to Count.
        For i As Integer = 1 To m_cDraConds.Count()
            nMaxNumOfCh = Math.Max(m_cDraConds.ItemByKey(i).cInfoCond.nNumOfCh, nMaxNumOfCh)
        Next i

        Select Case nMaxNumOfCh
            Case 10
                With Me.uMyGrid
                    .nRowHeight = nRowHeight
                    .nNumOfRow = m_cDraConds.Count()
                    .nHeaderNumOfCol = 1
                    .nDataNumOfCol = nMaxNumOfCh
                    '-----------------------------------------------------------------------------------
                    nHeaderColWidth = 120
                    nDataColWidth = 60
                    ' One header column, 120 wide, captioned from resource "S001".
                    .cHeaderColumnConds.SetColumn( _
                        0, nHeaderColWidth, nRowHeight, 1, True, m_cLocRM.GetString("S001", Global_CI), String.Empty, _
                        StringAlignment.Center, StringAlignment.Center _
                    )
                    With .cDataColumnConds
                        ' In each call the fourth numeric argument counts down from the channel
                        ' count to 1 while the caption runs 1 up to 10, and only the first column
                        ' passes True; the 16-channel branch repeats the same pattern.
                        .SetColumn(eDataColIndex.nCh1, nDataColWidth, nRowHeight, 10, True, "CH. NO.", "1", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh2, nDataColWidth, nRowHeight, 9, False, "CH. NO.", "2", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh3, nDataColWidth, nRowHeight, 8, False, "CH. NO.", "3", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh4, nDataColWidth, nRowHeight, 7, False, "CH. NO.", "4", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh5, nDataColWidth, nRowHeight, 6, False, "CH. NO.", "5", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh6, nDataColWidth, nRowHeight, 5, False, "CH. NO.", "6", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh7, nDataColWidth, nRowHeight, 4, False, "CH. NO.", "7", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh8, nDataColWidth, nRowHeight, 3, False, "CH. NO.", "8", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh9, nDataColWidth, nRowHeight, 2, False, "CH. NO.", "9", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh10, nDataColWidth, nRowHeight, 1, False, "CH. NO.", "10", StringAlignment.Center, StringAlignment.Center)
                    End With
                    ' Called once all header and data columns are defined, before the colors are
                    ' set.
                    .CreateItems()
                    '-----------------------------------------------------------------------------------
                    .tHeaderFixedBackBaseColor = System.Drawing.SystemColors.Control
                    .tHeaderFixedForeBaseColor = System.Drawing.SystemColors.WindowText
                    .tDataFixedBackBaseColor = System.Drawing.SystemColors.Control
                    .tDataFixedForeBaseColor = System.Drawing.SystemColors.WindowText
                    '-----------------------------------------------------------------------------------
                    .tHeaderBackBaseColor = System.Drawing.SystemColors.Control
                    .tHeaderForeBaseColor = System.Drawing.SystemColors.WindowText

                    .tDataBackBaseColor = System.Drawing.SystemColors.Window
                    .tDataForeBaseColor = System.Drawing.SystemColors.WindowText

                    .blnHScrollBar = True
                    .blnVScrollBar = True
                End With

            ' Same layout as the 10-channel case, with columns for channels 11 to 16 added.
            Case 16
                With Me.uMyGrid
                    .nRowHeight = nRowHeight
                    .nNumOfRow = m_cDraConds.Count()
                    .nHeaderNumOfCol = 1
                    .nDataNumOfCol = nMaxNumOfCh
                    '-----------------------------------------------------------------------------------
                    nHeaderColWidth = 120
                    nDataColWidth = 60
                    .cHeaderColumnConds.SetColumn( _
                        0, nHeaderColWidth, nRowHeight, 1, True, m_cLocRM.GetString("S001", Global_CI), String.Empty, _
                        StringAlignment.Center, StringAlignment.Center _
                    )
                    With .cDataColumnConds
                        .SetColumn(eDataColIndex.nCh1, nDataColWidth, nRowHeight, 16, True, "CH. NO.", "1", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh2, nDataColWidth, nRowHeight, 15, False, "CH. NO.", "2", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh3, nDataColWidth, nRowHeight, 14, False, "CH. NO.", "3", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh4, nDataColWidth, nRowHeight, 13, False, "CH. NO.", "4", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh5, nDataColWidth, nRowHeight, 12, False, "CH. NO.", "5", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh6, nDataColWidth, nRowHeight, 11, False, "CH. NO.", "6", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh7, nDataColWidth, nRowHeight, 10, False, "CH. NO.", "7", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh8, nDataColWidth, nRowHeight, 9, False, "CH. NO.", "8", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh9, nDataColWidth, nRowHeight, 8, False, "CH. NO.", "9", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh10, nDataColWidth, nRowHeight, 7, False, "CH. NO.", "10", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh11, nDataColWidth, nRowHeight, 6, False, "CH. NO.", "11", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh12, nDataColWidth, nRowHeight, 5, False, "CH. NO.", "12", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh13, nDataColWidth, nRowHeight, 4, False, "CH. NO.", "13", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh14, nDataColWidth, nRowHeight, 3, False, "CH. NO.", "14", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh15, nDataColWidth, nRowHeight, 2, False, "CH. NO.", "15", StringAlignment.Center, StringAlignment.Center)
                        .SetColumn(eDataColIndex.nCh16, nDataColWidth, nRowHeight, 1, False, "CH. NO.", "16", StringAlignment.Center, StringAlignment.Center)
                    End With

                    .CreateItems()
                    '-----------------------------------------------------------------------------------
                    .tHeaderFixedBackBaseColor = System.Drawing.SystemColors.Control
                    .tHeaderFixedForeBaseColor = System.Drawing.SystemColors.WindowText
                    .tDataFixedBackBaseColor = System.Drawing.SystemColors.Control
                    .tDataFixedForeBaseColor = System.Drawing.SystemColors.WindowText
                    '-----------------------------------------------------------------------------------
                    .tHeaderBackBaseColor = System.Drawing.SystemColors.Control
                    .tHeaderForeBaseColor = System.Drawing.SystemColors.WindowText

                    .tDataBackBaseColor = System.Drawing.SystemColors.Window
                    .tDataForeBaseColor = System.Drawing.SystemColors.WindowText

                    .blnHScrollBar = True
                    .blnVScrollBar = True
                End With

        End Select

    End Sub

    ''' <summary>
    ''' Fills the grid with every condition, selects the top-left cell, loads the checkbox from
    ''' cEnviron and attaches the context menu. The guard flag is raised last.
    ''' </summary>
    Private Sub InitSetControlinForm()

        m_blnInitSetControlinForm = False

        SetData()
        uMyGrid.SetSelected(0, 0, 0, 0)

        chbBalanceStrainOption.Checked = m_cEnviron.blnBalanceStrainOption

        ' Attached once per Load; the menu items are rebuilt in PopupEventHandler every time the
        ' menu opens.
        AddHandler m_cCMenu.Popup, AddressOf PopupEventHandler
        uMyGrid.ContextMenu = m_cCMenu

        m_blnInitSetControlinForm = True

    End Sub
    ''' <summary>
    ''' Refreshes every row, keys 1 to m_cDraConds.Count; Friend so other forms can trigger a redraw
    ''' of the conditions.
    ''' </summary>
    Friend Sub SetData()

        For nIndex As Integer = 1 To m_cDraConds.Count()
            SetMyData(nIndex)
        Next nIndex

    End Sub

    ''' <summary>
    ''' nStep is the 1-based condition key, so its row is nStep - 1. For example, nStep 3 with a
    ''' channel whose nCh is 5 lands in row 2, column 4. The header cell gets the condition's sName.
    ''' </summary>
    Private Sub SetMyData(ByVal nStep As Integer)

        Dim nRow As Integer
        Dim nCol As Integer

        m_cHeaders.SetInit(nStep, True)

        m_cHeaders.SetValueByKey(0, nStep - 1, m_cDraConds.ItemByKey(nStep).cCommonCond.sName)

        nRow = nStep - 1

        For Each cDraChCond As MyDraLibrary.clsDraChCond In m_cDraConds.ItemByKey(nStep).cDraChConds.GetValueList()

            ' Switched-off channels show "----"; text for switched-on channels is left alone here
            ' and is written later by SetMoniValueInBalDlg.
            If cDraChCond.nOnOff = 0 Then
                nCol = cDraChCond.nCh - 1
                m_cDatas.SetValueByKey(nCol, nRow, m_sFourHypen)
            End If

            ' Colors are applied to every channel, on or off, so a row always reflects the current
            ' flags.
            nCol = cDraChCond.nCh - 1
            SetGridForeColor_ByOnOff(nRow, nCol, cDraChCond.nOnOff, cDraChCond.nBalOnOff)
            SetGridBackColor_ByOnOff(nRow, nCol, cDraChCond.nOnOff)

        Next cDraChCond

    End Sub

    ''' <summary>
    ''' Single-flag coloring: 1 gives blue, anything else gives WindowText. CondChange calls this
    ''' with nBalOnOff.
    ''' </summary>
    Private Sub SetGridForeColor_ByOnOff(ByVal nRow As Integer, _
                                        ByVal nCol As Integer, _
                                        ByVal nOnOff As Integer)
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
    ''' Two-flag coloring used when a row is built. An off channel is ControlDark whatever its
    ''' nBalOnOff. An on channel is blue only when nBalOnOff is 1. For example, (1, 1) gives Blue,
    ''' (1, 0) gives WindowText and (0, 1) gives ControlDark.
    ''' </summary>
    Private Sub SetGridForeColor_ByOnOff(ByVal nRow As Integer, _
                                         ByVal nCol As Integer, _
                                         ByVal nOnOff As Integer, _
                                         ByVal nBalOnOff As Integer)
        Select Case nOnOff
            Case 0
                uMyGrid.SetDataForeColor(nRow, nCol, SystemColors.ControlDark)
            Case 1
                Select Case nBalOnOff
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

    Private Sub SetGridBackColor_ByOnOff(ByVal nRow As Integer, _
                                        ByVal nCol As Integer, _
                                        ByVal nOnOff As Integer)


    End Sub


#End Region

#Region "イベント デリゲード"

    ''' <summary>
    ''' Wraps CondChange for the per-cell updates in CMenuSelectOnOff.
    ''' </summary>
    Private Delegate Sub CondChangeDelegate( _
        ByVal nRow As Integer, _
        ByVal nCol As Integer, _
        ByVal c As MyDraLibrary.clsDraChCond _
    )

    Private Delegate Sub m_BalEndDelegate(ByVal nDra As Integer)

    ''' <summary>
    ''' Used with Invoke to run the end-of-run and end-of-Bal form updates on the UI thread.
    ''' </summary>
    Private Delegate Sub m_SetForm_Delegate()

    ''' <summary>
    ''' Matches the three-argument SetMoniValueInBalDlg so helper threads can marshal a delivery to
    ''' the UI thread.
    ''' </summary>
    Private Delegate Sub m_SetMoniValueInBalDlgDelegate( _
        ByVal nDra As Integer, _
        ByRef shortData1() As Short, _
        ByRef shortData2() As Short _
    )

#End Region

#Region "フォームイベント"

    ''' <summary>
    ''' Only user-initiated closes are checked. While Bal is outstanding the close is refused. While
    ''' processes are running it is refused and turned into a cancel, and the actual close then
    ''' comes from End_Moni_SetForm once m_blnProcess is False.
    ''' </summary>
    Private Sub frmBalance_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Select Case e.CloseReason
            Case CloseReason.UserClosing
                If m_nProcessCount_Bal <> 0 Then
                    e.Cancel = True
                    Exit Sub
                End If

                If m_blnProcess Then
                    e.Cancel = True
                    ' m_blnProcess is True here, so Moni routes to Cancel_Moni.
                    Call Moni()
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Order matters: texts, then the grid layout from m_cDraConds, then the data, then centering,
    ''' and last Moni. m_blnProcess is still False at that point, so Moni starts the processes.
    ''' </summary>
    Private Sub frmBalance_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_fOwner = CType(Owner, DRA7162.mdiMain)

        SetFormTitle()
        SetControlinForm()
        InitSetControlinForm()

        ' Centers over the owner; for example, an owner 800 wide and a form 400 wide gives Left =
        ' Owner.Left + 200.
        Location = New Point( _
            Owner.Left + (Owner.Width - Width) \ 2, _
            Owner.Top + (Owner.Height - Height) \ 2 _
        )

        Call Moni()

    End Sub

    ''' <summary>
    ''' Lays out from the bottom-right corner. With a client height of 500, buttons 23 high and
    ''' grpComment 60 high: btnClose top is 473, grpComment top is 500 - (23 + 4 + 60 + 4) = 409,
    ''' and pnlBase gets height 409 - 4 - 4 = 401.
    ''' </summary>
    Private Sub frmBalance_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        With Me.btnClose
            .Location = New Point( _
                Me.ClientRectangle.Width - ( .Width + 6), _
                Me.ClientRectangle.Height - ( .Height + 4) _
            )
        End With

        ' btnBal sits 4 pixels left of btnClose, so it must be placed after btnClose.
        With Me.btnBal
            .Location = New Point( _
                Me.btnClose.Left - (.Width + 4), _
                Me.ClientRectangle.Height - (.Height + 4) _
            )
        End With

        With Me.grpComment
            .Location = New Point( _
                4, _
                Me.ClientRectangle.Height - (btnClose.Height + 4 + .Height + 4) _
            )
            .Width = Me.ClientRectangle.Width - ( .Left + 4)
        End With

        With Me.chbBalanceStrainOption
            .Location = New Point( _
                4, _
                Me.ClientRectangle.Height - ( .Height + 4) _
            )
        End With

        ' The panel fills what is left above grpComment, so it must come after grpComment is
        ' placed.
        With Me.pnlBase
            .Location = New Point(4, 4)
            .Size = New Size( _
                Me.ClientRectangle.Width - (.Left + 4), _
                Me.grpComment.Top - 4 - .Top )
        End With


    End Sub

#End Region

#Region "コントロールイベント"

    ''' <summary>
    ''' Stacks the two hint labels, each 20 high, across the group's width less 4 on each side.
    ''' </summary>
    Private Sub grpComment_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grpComment.Resize

        With Me.lblComment1
            .Location = New Point(4, 16)
            .Size = New Size(Me.grpComment.ClientRectangle.Width - 8, 20)
        End With


        With Me.lblComment2
            .Location = New System.Drawing.Point(4, Me.lblComment1.Top + Me.lblComment1.Height)
            .Size = New System.Drawing.Size(Me.grpComment.ClientRectangle.Width - 8, 20)
        End With

    End Sub
  
    ''' <summary>
    ''' The grid always fills the panel; its resize follows from the form's Resize through pnlBase.
    ''' </summary>
    Private Sub pnlBase_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlBase.Resize
        With Me.uMyGrid
            .Location = New Point(0, 0)
            .Size = New Size(Me.pnlBase.ClientRectangle.Width, Me.pnlBase.ClientRectangle.Height)
        End With
    End Sub

    Private Sub uMyGrid_evtDoubleClick(ByVal Sender As System.Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle) Handles uMyGrid.evtDoubleClick
        uMyGrid_DoubleClick(nRow, nCol, rectI)
    End Sub

    ''' <summary>
    ''' Space acts like a double-click, so the keyboard can toggle the selected cell.
    ''' </summary>
    Private Sub uMyGrid_evtKeyDown(ByVal Sender As System.Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle, ByVal e As System.Windows.Forms.KeyEventArgs) Handles uMyGrid.evtKeyDown

        Select Case e.KeyCode
            Case Keys.Space
                uMyGrid_DoubleClick(nRow, nCol, rectI)
            Case Keys.Tab
                If e.Shift Then
                Else
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Toggles nBalOnOff for the channel shown in column nCol of condition nRow + 1. Switched-off
    ''' channels are skipped, so their cells never change.
    ''' </summary>
    Private Sub uMyGrid_DoubleClick(ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle)

        Dim nBalOnOff As Integer

        For Each cDraChCond As MyDraLibrary.clsDraChCond In m_cDraConds.ItemByKey(nRow + 1).cDraChConds.GetValueList()

            If cDraChCond.nCh <> nCol + 1 OrElse cDraChCond.nOnOff = 0 Then
                Continue For
            End If

            ' The remainder of (value + 1) / 2 flips 0 to 1 and 1 to 0; any other value v becomes
            ' (v + 1) mod 2, for example 2 becomes 1.
            Math.DivRem(cDraChCond.nBalOnOff + 1, 2, nBalOnOff)

            cDraChCond.nBalOnOff = nBalOnOff

            CondChange(nRow, nCol, cDraChCond)
            uMyGrid.Refresh()

        Next cDraChCond

    End Sub

    ''' <summary>
    ''' Saves the option to cEnviron's XML at once, but only after initialization has finished.
    ''' </summary>
    Private Sub chbStrainOption_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chbBalanceStrainOption.Click
        If m_blnInitSetControlinForm Then
            m_cEnviron.blnBalanceStrainOption = chbBalanceStrainOption.Checked
            m_cEnviron.SaveXml()
        End If
    End Sub

    Private Sub btnBal_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBal.MouseLeave

        Call SetComment()

    End Sub

    ''' <summary>
    ''' Hovering over btnBal swaps the hints to its own texts; MouseLeave restores the defaults.
    ''' </summary>
    Private Sub btnBal_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnBal.MouseMove

        lblComment1.Text = m_cLocRM.GetString("lblComment1.Text_btnBal", Global_CI)
        lblComment2.Text = m_cLocRM.GetString("lblComment2.Text_btnBal", Global_CI)

    End Sub
    ''' <summary>
    ''' Only switched-on channels are recolored, by their nBalOnOff through the single-flag
    ''' overload, so 1 shows blue.
    ''' </summary>
    Private Sub CondChange(ByVal nRow As Integer, _
                           ByVal nCol As Integer, _
                           ByVal c As MyDraLibrary.clsDraChCond)

        If c.nOnOff = 1 Then

            SetGridForeColor_ByOnOff(nRow, nCol, c.nBalOnOff)
            SetGridBackColor_ByOnOff(nRow, nCol, c.nBalOnOff)
        End If


    End Sub
    ''' <summary>
    ''' Goes through Moni: during a run it requests cancellation, and the form closes once every
    ''' process has ended.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Call Moni()
    End Sub
    ''' <summary>
    ''' Rebuilds each condition's Bal array and totals the channels marked for Bal. If there are
    ''' none, it warns with "S002" and starts nothing. Otherwise the controls are disabled and every
    ''' running process created in Start_Moni receives the strain option and blnBal = True.
    ''' </summary>
    Private Sub btnBal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBal.Click

        Dim nCount_BalOnOff As Integer = 0
        For Each cDraCond As MyDraLibrary.clsDraCond In m_cDraConds.GetValueList
            cDraCond.cDraChConds.SetBalOnOffArray()

            nCount_BalOnOff = nCount_BalOnOff + cDraCond.cDraChConds.GetCount_BalOnOff()

        Next cDraCond

        If nCount_BalOnOff = 0 Then
            MessageBox.Show(m_cLocRM.GetString("S002", Global_CI), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Loaded before any process gets blnBal, so every evtBalEnd that SetBalData counts down
        ' finds the counter already set; it equals m_cProcess.Length because both come from
        ' m_cDraCtrls.Count.
        m_nProcessCount_Bal = m_cDraCtrls.Count()

        Call Start_Process_SetForm()
        Call SetCursor(Cursors.WaitCursor)

        For i As Integer = 0 To m_cProcess.Length - 1

            m_cProcess(i).blnStarinOption = m_cEnviron.blnBalanceStrainOption
            m_cProcess(i).blnBal = True
        Next i

    End Sub

#End Region

#Region "コンテキストメニュー"

    ''' <summary>
    ''' Rebuilds the menu each time it opens. When the grid reports nRow = -1, the items from the
    ''' previous popup are left as they are.
    ''' </summary>
    Private Sub PopupEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        With m_cCMenu
            If CType(.SourceControl, MyGrid.uctlMyGrid).nRow = -1 Then
                Exit Sub
            End If
            If .SourceControl Is uMyGrid Then
                .MenuItems.Clear()
                Call cMenuAddItem_OnOff(.MenuItems)
            End If
        End With
    End Sub
    Private Sub cMenuAddItem_OnOff(ByVal MenuItems As System.Windows.Forms.Menu.MenuItemCollection)
        ' Counts down from 1 to 0, so the item for value 1 comes first, followed by the item for
        ' value 0.
        For i As Integer = 1 To 0 Step -1
            MenuItems.Add(New MenuItem(m_cConst.GetOnOffString(i), AddressOf CMenuSelectOnOff))
        Next i
    End Sub
    ''' <summary>
    ''' Maps the clicked item's text back to a number and applies it to every switched-on channel in
    ''' the selected rectangle, rows nRow to nRowSel and columns nCol to nColSel. For example, rows
    ''' 0 to 2 and columns 3 to 4 cover 6 cells; if nRowSel is below nRow, the loop does nothing.
    ''' </summary>
    Private Sub CMenuSelectOnOff(ByVal Sender As Object, ByVal e As System.EventArgs)

        ' Local variable that hides the form's uMyGrid field inside this method.
        Dim uMyGrid As MyGrid.uctlMyGrid
        Dim m_CondChange As CondChangeDelegate
        Dim nOnOff As Integer
        With CType(m_cCMenu.SourceControl, MyGrid.uctlMyGrid)
            uMyGrid = CType(m_cCMenu.SourceControl, MyGrid.uctlMyGrid)
            m_CondChange = New CondChangeDelegate(AddressOf CondChange)
            nOnOff = m_cConst.GetOnOffNumber(CType(Sender, MenuItem).Text)
            For i As Integer = .nRow To .nRowSel
                For j As Integer = .nCol To .nColSel
                    For Each cDraChCond As MyDraLibrary.clsDraChCond In m_cDraConds.ItemByKey(i + 1).cDraChConds.GetValueList()

                        If cDraChCond.nCh <> j + 1 OrElse cDraChCond.nOnOff = 0 Then
                            Continue For
                        End If


                        cDraChCond.nBalOnOff = nOnOff

                        m_CondChange.Invoke(i, j, cDraChCond)
                    Next cDraChCond
                Next j
            Next i
            ' Redrawn once after all cells have changed, not once per cell.
            uMyGrid.Refresh()
        End With

    End Sub
#End Region

#End Region

#Region "基本メソッド"

    ''' <summary>
    ''' Paired with End_Process_SetForm; both act on the same three controls, so the grid panel is
    ''' locked while Bal runs.
    ''' </summary>
    Private Sub Start_Process_SetForm()
        Dim ctrlArray() As System.Windows.Forms.Control = {btnBal, btnClose, pnlBase}
        SetEnabled(ctrlArray, False)
    End Sub

    Private Sub End_Process_SetForm()
        Dim ctrlArray() As System.Windows.Forms.Control = {btnBal, btnClose, pnlBase}
        SetEnabled(ctrlArray, True)
    End Sub

    ''' <summary>
    ''' Sets the cursor on the form and its direct child controls only; controls nested inside
    ''' pnlBase or grpComment keep their own setting.
    ''' </summary>
    Private Sub SetCursor(ByVal tCursor As System.Windows.Forms.Cursor)
        Me.Cursor = tCursor
        For Each Ctrl As System.Windows.Forms.Control In Me.Controls
            Ctrl.Cursor = tCursor
        Next Ctrl
    End Sub

    Private Sub SetCursor(ByVal ctrlArray() As System.Windows.Forms.Control, ByVal tCursor As System.Windows.Forms.Cursor)
        For Each Ctrl As System.Windows.Forms.Control In ctrlArray
            Ctrl.Cursor = tCursor
        Next Ctrl
    End Sub


    Private Sub SetEnabled(ByVal ctrlArray() As System.Windows.Forms.Control, ByVal blnEnabled As Boolean)
        For Each Ctrl As System.Windows.Forms.Control In ctrlArray
            Ctrl.Enabled = blnEnabled
        Next Ctrl
    End Sub
    ''' <summary>
    ''' Counts the non-empty process messages and returns 0 without a dialog if there are none. With
    ''' one controller the message is shown as is. Otherwise each failing entry becomes a line
    ''' "condition name:message" plus CR LF, using the condition with the same 1-based key. For
    ''' example, three controllers with messages at indexes 0 and 2 give two lines and a return
    ''' value of 2.
    ''' </summary>
    Private Function DispMessageBox(ByVal sProcessName As String) As Integer

        Dim sMessage As String

        Dim nCount As Integer
        nCount = 0

        For i As Integer = 0 To m_cDraCtrls.Count() - 1
            If (Not String.IsNullOrEmpty(m_sProcessMsg(i))) Then
                nCount = nCount + 1
            End If
        Next i

        If nCount = 0 Then
            Return 0
        End If

        sMessage = String.Empty
        Select Case m_cDraCtrls.Count()
            Case 1
                sMessage = sMessage + m_sProcessMsg(0)
            Case Else
                For i As Integer = 1 To m_cDraCtrls.Count()
                    If (Not String.IsNullOrEmpty(m_sProcessMsg(i - 1))) Then
                        sMessage = sMessage + m_cDraConds.ItemByKey(i).cCommonCond.sName + ":" + m_sProcessMsg(i - 1) + System.Convert.ToChar(13).ToString() + System.Convert.ToChar(10).ToString()
                    End If
                Next i
        End Select

        MessageBox.Show(sMessage, sProcessName, MessageBoxButtons.OK, MessageBoxIcon.Error)

        Return nCount

    End Function

#End Region

#Region "非同期処理"

#Region "Moni"
    ''' <summary>
    ''' A single entry point for start and cancel, chosen by m_blnProcess.
    ''' </summary>
    Private Sub Moni()

        If Not m_blnProcess Then
            Call Start_Moni()
        Else
            Call Cancel_Moni()
        End If

    End Sub
    ''' <summary>
    ''' Sizes the counters and arrays to m_cDraCtrls.Count and prepares the owner for that many
    ''' processes. It then starts one process per controller, pairing controller and condition of
    ''' the same 1-based key. Handlers are attached before Start so that no event raised early is
    ''' missed.
    ''' </summary>
    Private Sub Start_Moni()
        m_nProcessCount_MoniValue = m_cDraCtrls.Count()

        m_blnProcess = True
        m_nProcessCount = m_cDraCtrls.Count()

        ReDim m_sProcessMsg(m_nProcessCount - 1)
        ReDim m_cProcess(m_nProcessCount - 1)

        CType(Owner, DRA7162.mdiMain).Process_Moni_Data_Setting(m_nProcessCount) ' 仮

        For nIndex As Integer = 0 To m_cProcess.Length - 1
            m_cProcess(nIndex) = New clsProcessM_SetBalAndMoni()
            With m_cProcess(nIndex)
                .nProcessIndex = nIndex + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(nIndex + 1)
                .cDraCond = m_cDraConds.ItemByKey(nIndex + 1)


                AddHandler .evtEnd, AddressOf Me.End_Moni
                AddHandler .evtBalEnd, AddressOf Me.SetBalData
                AddHandler .evtSetMoniValue, AddressOf SetMoniValue


                .Start()

            End With
        Next nIndex

    End Sub
    ''' <summary>
    ''' May run on a process thread. It detaches this process's handlers, stores its message, and
    ''' keeps the process name from whichever process ends last.
    ''' </summary>
    Private Sub End_Moni(ByVal sender As Object)

        With CType(sender, clsProcessM_SetBalAndMoni)

            RemoveHandler .evtEnd, AddressOf Me.End_Moni
            RemoveHandler .evtBalEnd, AddressOf Me.SetBalData
            RemoveHandler .evtSetMoniValue, AddressOf SetMoniValue

            m_sProcessMsg(.nProcessIndex - 1) = .sProcessMsg
            m_sProcessName = .sProcessName

        End With

        m_nProcessCount -= 1

        ' Only the last ending process clears m_blnProcess and moves the final form work onto the
        ' UI thread.
        If m_nProcessCount = 0 Then
            m_blnProcess = False
            If InvokeRequired Then
                Invoke(New m_SetForm_Delegate(AddressOf End_Moni_SetForm))
            Else
                Call End_Moni_SetForm()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Any error message leads to CloseIf on the controllers before the form closes. Because
    ''' m_blnProcess is already False, FormClosing does not route back into Moni.
    ''' </summary>
    Private Sub End_Moni_SetForm()

        If DispMessageBox(m_sProcessName) Then
            m_cDraCtrls.CloseIf()
        End If

        Me.Close()

    End Sub

    ''' <summary>
    ''' Only sets the flags; the run still ends through each process's evtEnd.
    ''' </summary>
    Private Sub Cancel_Moni()

        For i As Int32 = 0 To m_cProcess.Length - 1
            m_cProcess(i).blnCanceled = True
        Next i

    End Sub

#End Region

#Region "Bal"

    ''' <summary>
    ''' Reverses Start_Process_SetForm and the wait cursor set in btnBal_Click.
    ''' </summary>
    Private Sub End_Bal_SetForm()

        Call End_Process_SetForm()
        Call SetCursor(Cursors.Default)
    End Sub
    Private Sub SetBalData(ByVal sender As Object)

        ' Interlocked, because evtBalEnd can arrive from several process threads at once; exactly
        ' one caller sees 0 and restores the form.
        If Threading.Interlocked.Decrement(m_nProcessCount_Bal) = 0 Then
            If InvokeRequired Then
                Invoke(New m_SetForm_Delegate(AddressOf End_Bal_SetForm))
            Else
                Call End_Bal_SetForm()
            End If
        End If

    End Sub

#End Region

#Region "MoniValue(in BalDlg)"

    ''' <summary>
    ''' Marks the sender with nFlagMoni = 1, then hands the arrays to a new thread. That thread does
    ''' the blocking Invoke, so the process raising the event does not wait on the UI thread.
    ''' </summary>
    Private Sub SetMoniValue(ByVal sender As Object, ByRef shortMDT() As Short, ByRef shortARM() As Short)

        With CType(sender, clsProcessM)

            .nFlagMoni = 1

            ' Each delivery gets its own info object, held in a local variable, so concurrent
            ' deliveries do not share it.
            Dim cInfo As New clsInfo_MoniValueInBalDlg
            cInfo.nIndex = .nProcessIndex
            cInfo.shortMDT = shortMDT
            cInfo.shortARM = shortARM

            With New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf SetMoniValueInBalDlg))
                .Start(cInfo)
            End With

        End With

    End Sub

    ''' <summary>
    ''' Entry point of the helper thread: when called off the UI thread it re-enters through Invoke
    ''' with the three-argument overload.
    ''' </summary>
    Private Sub SetMoniValueInBalDlg(ByVal sender As Object)

        With CType(sender, clsInfo_MoniValueInBalDlg)

            If InvokeRequired Then
                Invoke( _
                    New m_SetMoniValueInBalDlgDelegate(AddressOf SetMoniValueInBalDlg), _
                    New Object() {.nIndex, .shortMDT, .shortARM} _
                )

            Else
                SetMoniValueInBalDlg(.nIndex, .shortMDT, .shortARM)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Runs on the UI thread, so the countdown below is only changed there. The k-th valid channel
    ''' of condition nDra takes shortMDT(k) and writes it into row nDra - 1, column nCh - 1. For
    ''' example, valid channels 1, 3 and 4 fill columns 0, 2 and 3 from shortMDT(0), (1) and (2).
    ''' shortARM is not displayed here, only forwarded.
    ''' </summary>
    Private Sub SetMoniValueInBalDlg(ByVal nDra As Integer, ByRef shortMDT() As Short, ByRef shortARM() As Short)

        Dim nRow As Integer
        Dim nCol As Integer
        nRow = nDra - 1

        Dim sDPointString As String
        Dim nIndex As Integer

        nIndex = 0
        For Each ChCond As MyDraLibrary.clsDraChCond In m_cDraConds.ItemByKey(nDra).cDraValidChConds.GetValueList()
            nCol = ChCond.nCh - 1
            sDPointString = m_cConst.GetDPointStringForMoni(ChCond.nDPoint)
            uMyGrid.SetText(nRow, nCol, ChCond.GetPhysicString(shortMDT(nIndex), sDPointString, Single.PositiveInfinity))
            nIndex += 1
        Next ChCond

        uMyGrid.Refresh()

        ' When the owner wants values in nMoni mode, each delivery is stored in the owner's slot
        ' nDra - 1. After m_cDraCtrls.Count deliveries, for example 3 → 2 → 1 → 0 with three
        ' controllers, the countdown resets and a new thread passes the process array to the
        ' owner.
        If m_blnMoni_MainDlg AndAlso m_nMoniOrGraph_ForGrapthTY = frmGraphTY.eMoniOrGraph.nMoni Then
            m_fOwner.shortProcess_Moni_MDT(nDra - 1) = shortMDT
            m_fOwner.shortProcess_Moni_ARM(nDra - 1) = shortARM

            m_nProcessCount_MoniValue -= 1

            If m_nProcessCount_MoniValue = 0 Then
                m_nProcessCount_MoniValue = m_cDraCtrls.Count
                Dim threadDialogShow As New Threading.Thread( _
                                New Threading.ParameterizedThreadStart(AddressOf m_fOwner.SetMoniValue_ScrollMoni))
                threadDialogShow.Start(m_cProcess)
            End If

        Else
            ' In every other mode, a completed round clears nFlagMoni on each process, undoing the
            ' 1 set in SetMoniValue.
            m_nProcessCount_MoniValue -= 1
            If m_nProcessCount_MoniValue = 0 Then
                m_nProcessCount_MoniValue = m_cDraCtrls.Count
                For i As Int32 = 0 To m_cProcess.Length - 1
                    m_cProcess(i).nFlagMoni = 0
                Next i
            End If
        End If
    End Sub

#End Region
#End Region

End Class
