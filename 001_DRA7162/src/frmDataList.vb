' A form that shows a data item collection in a grid: a row-number header column, one data column
' per value item, and a hidden text box that serves as the in-place editor. Callers must set
' cDraConds and cDatas before the form loads. Load then sizes the grid and builds its columns,
' numbers the header rows, binds both collections and sets the number format of data key 0 from
' the first condition's sample clock. Grid events hide or feed the editor, and Enter or Esc in it
' commits or cancels. Copy and paste from the context menu run on worker threads, and their end
' events are marshalled back to the UI thread with Invoke.
Imports Util = MyUtility.clsMyUtility
Imports MyGrid
Imports MyIfCtrl

Imports MyData
Imports MyDraLibrary

Public Class frmDataList

#Region "定数"
    ''' <summary>
    ''' Column keys of the header area; only nNo, key 0, is used, for the row number column.
    ''' </summary>
    Private Enum eHeaderColIndex
        nNo = 0
        nCount
    End Enum
#End Region

#Region "メンバー変数"
    ''' <summary>
    ''' Cleared when InitSetControlinForm starts and set True only after it has finished.
    ''' </summary>
    Private m_blnInitSetControlinForm As Boolean = False
    ''' <summary>
    ''' Carriage return and escape are compared with KeyChar to separate commit and cancel keys from
    ''' characters typed into the editor.
    ''' </summary>
    Private m_chrCR As Char = Convert.ToChar(13)
    Private m_chrESC As Char = Convert.ToChar(27)
    Private m_cDraConds As clsDraCondCollection
    ''' <summary>
    ''' Filled by the cDraConds setter; its count plus one gives the number of grid data columns.
    ''' </summary>
    Private m_cDraChConds As clsDraChCondCollection
    Private m_cHeaders As New clsItemCollection
    Private m_cDatas As clsItemCollection
    Private m_cCMenu As New ContextMenu
    ''' <summary>
    ''' Declared WithEvents so EditPaste_evtInputCheck receives evtInputCheck; the copy and paste
    ''' end events are attached per operation with AddHandler.
    ''' </summary>
    Private WithEvents m_cEditCopyPaste As New clsEditCopyPaste
    ''' <summary>
    ''' Set by Esc in the editor so that the following Leave skips InputCheck; reset on Enter and
    ''' after each Leave.
    ''' </summary>
    Private m_blnTextInputKeyPressEsc As Boolean
#End Region

    ''' <summary>
    ''' Rebuilds cHeaders with nHeader string items keyed 0 to nHeader-1, then calls
    ''' SetInit(nCount). From New this gives one item at key 0, the nNo column, initialised with 2.
    ''' </summary>
    Private Sub SetData(ByVal cHeaders As clsItemCollection, ByVal cDatas As clsItemCollection, ByVal nHeader As Integer, ByVal nData As Integer, ByVal nCount As Integer)
        cHeaders.Clear()
        For i As Integer = 0 To nHeader - 1
            Dim cItemString As clsItemString
            cItemString = New clsItemString
            cHeaders.Add(i, cItemString)
            cItemString = Nothing
        Next

        cHeaders.SetInit(nCount)
    End Sub

    Public Sub New()
        InitializeComponent()
        ' Created here so the cDraConds setter has a collection to fill.
        m_cDraChConds = New clsDraChCondCollection
        SetData(m_cHeaders, m_cDatas, 1, 2, 2)
    End Sub

    Friend WriteOnly Property cDraConds() As clsDraCondCollection
        Set(ByVal Value As clsDraCondCollection)
            m_cDraConds = Value
            ' Each assignment refills m_cDraChConds from the new conditions through
            ' GetValidDraChConds.
            m_cDraConds.GetValidDraChConds(m_cDraChConds)
        End Set
    End Property
    Friend WriteOnly Property cDatas() As clsItemCollection
        Set(ByVal Value As clsItemCollection)
            m_cDatas = Value
        End Set
    End Property

    ''' <summary>
    ''' Grid rows are zero-based and steps one-based: row 0 is step 1, and GetRowFromStep(1) returns
    ''' 0.
    ''' </summary>
    Private Function GetStepFromRow(ByVal nRow As Integer) As Integer
        Return nRow + 1
    End Function
    Private Function GetRowFromStep(ByVal nStep As Integer) As Integer
        Return nStep - 1
    End Function

    Private Sub SetFormTitle()

    End Sub

    Private Sub SetControlinForm()
        Dim nRowHeight As Integer
        ' One pixel taller than the text box so the editor fits inside a row.
        nRowHeight = Me.txtInput.Height + 1

        With Me.uMyGrid
            .nRowHeight = nRowHeight
            ' The row count is the inclusive view range: start 10 and end 19 give 10 rows.
            .nNumOfRow = m_cDatas.GetViewEndPoint - m_cDatas.GetViewStartPoint + 1
            .nHeaderNumOfCol = 1
            .nDataNumOfCol = m_cDraChConds.Count + 1

            With .cHeaderColumnConds
                ' One header column titled "NO.", centred both ways.
                .SetColumn(eHeaderColIndex.nNo, 56, 18, 1, True, _
                           "NO.", String.Empty, StringAlignment.Center, StringAlignment.Center)
            End With

            With .cDataColumnConds
                Dim nCol As Integer
                Dim cItem As clsItem
                nCol = 0
                ' One column per item of GetValueList, in list order, captioned with the item name
                ' and its unit in parentheses.
                For Each cItem In m_cDatas.GetValueList()
                    .SetColumn(nCol, 56, 18, 1, True, cItem.sName, "(" & cItem.sUnit & ")", _
                               StringAlignment.Center, StringAlignment.Center)
                    nCol += 1
                Next
            End With

            ' Called after the row and column settings above, since the grid builds its cells from
            ' them.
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

    Private Sub InitSetControlinForm()

        m_blnInitSetControlinForm = False

        InitSetControlinForm_MyGrid()

        ' Selects the top-left cell and keeps the editor hidden until input starts.
        uMyGrid.SetSelected(0, 0, 0, 0)
        txtInput.Visible = False
        txtInput.BorderStyle = BorderStyle.FixedSingle

        ' The popup handler is attached here; mouse down reassigns the same menu to the grid.
        AddHandler m_cCMenu.Popup, AddressOf PopupEventHandler
        Me.uMyGrid.ContextMenu = m_cCMenu
        m_blnInitSetControlinForm = True


    End Sub
    Private Sub InitSetControlinForm_MyGrid()
        Dim cCommonCond As clsDraCommonCond
        Dim cConst As MyDraLibrary.clsConst
        ' For display row i, counting from 1, the header at row key i-1 shows i plus the view
        ' start: with start 0 the rows read 1, 2, 3; with start 10 the first row reads 11.
        For i As Integer = 1 To m_cDatas.GetViewEndPoint - m_cDatas.GetViewStartPoint + 1

            m_cHeaders.SetInit(i, True)
            m_cHeaders.SetValueByKey(eHeaderColIndex.nNo, i - 1, (i + m_cDatas.GetViewStartPoint).ToString)
        Next

        ' Bound after the header values are filled.
        uMyGrid.cHeaderItems = m_cHeaders
        uMyGrid.cDataItems = m_cDatas

        ' Only the condition with key 1 supplies the sample clock.
        cCommonCond = m_cDraConds.ItemByKey(1).cCommonCond
        cConst = New MyDraLibrary.clsConst
        With cConst
            ' When GetDPoint of the sample clock is 0, data key 0 gets an empty format; otherwise
            ' it gets the string GetDPointStringForMoni builds from that same GetDPoint result.
            If .GetDPoint(cCommonCond.GetSampleClockSec) = 0 Then
                m_cDatas.SetFormatByKey(0, String.Empty)
            Else
                m_cDatas.SetFormatByKey(0, .GetDPointStringForMoni(.GetDPoint(cCommonCond.GetSampleClockSec)))
            End If
        End With
        cConst = Nothing

    End Sub

    Private Sub InputCheck(ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String)
    End Sub

    Private Sub frmDataList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Order matters: columns and row count must exist before InitSetControlinForm selects a
        ' cell and binds the collections.
        SetFormTitle()
        SetControlinForm()
        InitSetControlinForm()
    End Sub

    Private Sub frmDataList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' The panel fills the client area, and pnlBase_Resize then stretches the grid over the
        ' panel, so a form resize reaches the grid.
        With pnlBase
            .Location = New Point(0, 0)
            .Size = New Size(ClientRectangle.Width, ClientRectangle.Height)

        End With
    End Sub


    Private Sub pnlBase_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlBase.Resize
        With uMyGrid
            .Location = New Point(0, 0)
            .Size = New Size(pnlBase.ClientRectangle.Width, pnlBase.ClientRectangle.Height)
        End With
    End Sub


    Private Sub uMyGrid_evtDoubleClick(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle) Handles uMyGrid.evtDoubleClick
        uMyGrid_DoubleClick(nRow, nCol, rectI)
    End Sub

    Private Sub uMyGrid_evtKeyDown(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle, ByVal e As System.Windows.Forms.KeyEventArgs) Handles uMyGrid.evtKeyDown
        ' Space acts like a double-click on the current cell; any key other than Space or Tab
        ' hides the editor.
        If e.KeyCode = Keys.Space Then
            uMyGrid_DoubleClick(nRow, nCol, rectI)
        ElseIf e.KeyCode = Keys.Tab Then
            If e.Shift Then
            End If
        Else
            txtInput.Visible = False
        End If
    End Sub
    Private Sub uMyGrid_DoubleClick(ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As Rectangle)

    End Sub


    Private Sub uMyGrid_evtKeyPress(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As System.Drawing.Rectangle, ByVal kpe As System.Windows.Forms.KeyPressEventArgs) Handles uMyGrid.evtKeyPress
        ' Enter and Esc are excluded so that only typed characters start input, and the editor is
        ' seeded with the typed character so that it is kept.
        If kpe.KeyChar <> m_chrCR _
        AndAlso kpe.KeyChar <> m_chrESC Then
            txtInput.Text = Convert.ToChar(kpe.KeyChar)
            uMyGrid_KeyPress(nRow, nCol, rectI, kpe)
        End If
    End Sub
    Private Sub uMyGrid_KeyPress(ByVal nRow As Integer, ByVal nCol As Integer, ByVal rectI As Rectangle, ByVal kpe As KeyPressEventArgs)

    End Sub

    Private Sub txtInput_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInput.Enter
        m_blnTextInputKeyPressEsc = False

    End Sub
    Private Sub txtInputCornM_KeyPress(ByVal sender As System.Object, ByVal kpe As System.Windows.Forms.KeyPressEventArgs) Handles txtInput.KeyPress
        ' Enter checks the text against the grid's current cell, then calls KeyPressEntry and
        ' returns focus to the grid.
        If kpe.KeyChar = m_chrCR Then
            InputCheck(uMyGrid.nRow, uMyGrid.nCol, txtInput.Text)
            uMyGrid.KeyPressEntry()
            uMyGrid.Focus()
        ElseIf kpe.KeyChar = m_chrESC Then
            ' The flag is set before the editor is hidden so that the Leave caused by the focus
            ' change does not check the text.
            m_blnTextInputKeyPressEsc = True
            txtInput.Visible = False
            uMyGrid.Focus()
        End If
    End Sub
    Private Sub txtInputCornM_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtInput.Leave
        ' Leaving the editor any other way, such as by clicking elsewhere, still checks the text.
        If Not m_blnTextInputKeyPressEsc Then
            InputCheck(uMyGrid.nRow, uMyGrid.nCol, txtInput.Text)
        End If
        m_blnTextInputKeyPressEsc = False

    End Sub


    Private Sub uMyGrid_evtMouseDown(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal e As System.Windows.Forms.MouseEventArgs) Handles uMyGrid.evtMouseDown
        Me.uMyGrid.ContextMenu = m_cCMenu
        ' Mouse down, scroll, splitter drag and grid resize all hide the editor so it cannot stay
        ' over a cell that has moved.
        Me.txtInput.Visible = False
    End Sub
    Private Sub uMyGrid_evtScroll(ByVal Sender As Object) Handles uMyGrid.evtScroll
        txtInput.Visible = False
    End Sub
    Private Sub uMyGrid_evtSplitMouseDown(ByVal sender As Object) Handles uMyGrid.evtSplitMouseDown
        Me.txtInput.Visible = False
    End Sub
    Private Sub uMyGrid_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles uMyGrid.Resize
        txtInput.Visible = False
    End Sub

    Private Sub PopupEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        With m_cCMenu
            Dim cCntl As uctlMyGrid
            ' SourceControl is cast to the grid; with no current row (nRow -1) the menu is left as
            ' it is, otherwise it is cleared for the grid.
            cCntl = .SourceControl
            If cCntl.nRow = -1 Then
                Exit Sub
            End If
            If .SourceControl Is uMyGrid Then
                .MenuItems.Clear()
            End If
        End With
    End Sub
    Private Sub CMenuEditBy1Value(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim fVal As Single
        ' Reads key nNo at the current row (GetStepFromRow(r)-1 is r itself), then writes values
        ' rising by 1 into the following rows up to nRowSel: a first value of 3 with rows 0 to 3
        ' selected gives 4, 5, 6.
        m_cDatas.GetValueByKey(eHeaderColIndex.nNo, GetStepFromRow(uMyGrid.nRow) - 1, fVal)
        With uMyGrid
            For nRow As Integer = .nRow + 1 To .nRowSel
                fVal += 1
                m_cDatas.SetValueByIndex(eHeaderColIndex.nNo, GetStepFromRow(nRow) - 1, fVal)
            Next
            .Refresh()
        End With
    End Sub
    Private Sub CMenuEditBy5Value(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim fVal As Single
        ' Same walk with a step of 5: a first value of 3 gives 8, 13, 18.
        m_cDatas.GetValueByKey(eHeaderColIndex.nNo, GetStepFromRow(uMyGrid.nRow) - 1, fVal)
        With uMyGrid
            For nRow As Integer = .nRow + 1 To .nRowSel
                fVal += 5
                m_cDatas.SetValueByIndex(eHeaderColIndex.nNo, GetStepFromRow(nRow) - 1, fVal)
            Next
            .Refresh()
        End With
    End Sub
    Private Sub CMenuEditBy10Value(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim fVal As Single
        ' Same walk with a step of 10: a first value of 3 gives 13, 23, 33.
        m_cDatas.GetValueByKey(eHeaderColIndex.nNo, GetStepFromRow(uMyGrid.nRow) - 1, fVal)
        With uMyGrid
            For nRow As Integer = .nRow + 1 To .nRowSel
                fVal += 10
                m_cDatas.SetValueByIndex(eHeaderColIndex.nNo, GetStepFromRow(nRow) - 1, fVal)
            Next
            .Refresh()
        End With
    End Sub

    Private Sub CMenuEditDelete(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim nOption As Integer
        Dim fVal(0) As Single
        With uMyGrid
            ' Visits every cell of the selection from nRow,nCol to nRowSel,nColSel, fetching that
            ' column's array by key and passing the element at the row to GetHoleData, then
            ' repaints.
            For nRow As Integer = .nRow To .nRowSel
                For nCol As Integer = .nCol To .nColSel
                    m_cDatas.GetDataArrayByKey(nCol, fVal)
                    m_cDatas.GetHoleData(nOption, fVal(GetStepFromRow(nRow) - 1))
                Next
            Next
            .Refresh()
        End With
    End Sub

    Private Sub CMenuEditCopy(ByVal Sender As Object, ByVal e As System.EventArgs)
        With m_cCMenu
            If .SourceControl Is uMyGrid Then
                Cursor.Current = Cursors.WaitCursor
                ' The end handler is attached just before the thread starts and removed in
                ' CMenuEditCopy_End_, so each copy adds exactly one handler.
                AddHandler m_cEditCopyPaste.evtCopyEnd, AddressOf CMenuEditCopy_End
                Dim oThread1 As Threading.Thread
                oThread1 = New Threading.Thread(AddressOf m_cEditCopyPaste.Copy)
                oThread1.Start(CType(.SourceControl, uctlMyGrid))
            End If
        End With

    End Sub
    ''' <summary>
    ''' One delegate type serves both the copy and the paste end callbacks.
    ''' </summary>
    Private Delegate Sub m_CMenuEditCopyPaste_End_Delegate(ByVal obj As Object)
    Private Sub CMenuEditCopy_End(ByVal Sender As Object)
        ' The end event may arrive on the worker thread, so the call is moved to the UI thread
        ' before the cursor and handlers are touched.
        If Me.InvokeRequired Then
            Me.Invoke(New m_CMenuEditCopyPaste_End_Delegate(AddressOf CMenuEditCopy_End_), New Object() {Sender})
        Else
            CMenuEditCopy_End_(Sender)
        End If
    End Sub
    Private Sub CMenuEditCopy_End_(ByVal Sender As Object)
        Dim m_cCopy As clsEditCopyPaste
        m_cCopy = Sender
        ' Detached so that the next copy does not run this callback twice.
        RemoveHandler m_cCopy.evtCopyEnd, AddressOf CMenuEditCopy_End
        Cursor.Current = Cursors.Default
    End Sub
    Private Sub CMenuEditPaste(ByVal Sender As Object, ByVal e As System.EventArgs)
        With m_cCMenu
            If .SourceControl Is uMyGrid Then
                Cursor.Current = Cursors.WaitCursor
                ' Same pattern as copy; its end handler also repaints the grid held by the
                ' copy-paste object.
                AddHandler m_cEditCopyPaste.evtPasteEnd, AddressOf CMenuEditPaste_End
                Dim oThread1 As Threading.Thread
                oThread1 = New Threading.Thread(AddressOf m_cEditCopyPaste.Paste)
                oThread1.Start(CType(.SourceControl, uctlMyGrid))
            End If
        End With

    End Sub
    Private Sub CMenuEditPaste_End(ByVal Sender As Object)
        If Me.InvokeRequired Then
            Me.Invoke(New m_CMenuEditCopyPaste_End_Delegate(AddressOf CMenuEditPaste_End_), New Object() {Sender})
        Else
            CMenuEditPaste_End_(Sender)
        End If
    End Sub
    Private Sub CMenuEditPaste_End_(ByVal Sender As Object)
        Dim m_cPaste As clsEditCopyPaste
        m_cPaste = Sender
        RemoveHandler m_cPaste.evtPasteEnd, AddressOf CMenuEditPaste_End
        m_cPaste.uMyGrid.Refresh()
        Cursor.Current = Cursors.Default
    End Sub

    Private Delegate Sub m_InputCheckFromEditPaste_Delegate(ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String)
    Private Sub EditPaste_evtInputCheck(ByVal Sender As Object, _
                     ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String) _
                     Handles m_cEditCopyPaste.evtInputCheck
        ' Checks raised while pasting may come from the worker thread, so InputCheck is invoked on
        ' the UI thread with the row, column and text.
        If Me.InvokeRequired Then
            Me.Invoke(New m_InputCheckFromEditPaste_Delegate(AddressOf InputCheck), New Object() {nRow, nCol, s})
        Else
            InputCheck(nRow, nCol, s)
        End If

    End Sub

End Class
