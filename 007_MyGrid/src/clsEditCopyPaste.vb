''' <summary>
''' Copies a grid selection to the clipboard as text, and pastes clipboard text back into the grid
''' one cell at a time. Copy gets text from the grid for the cursor and selection corners and puts
''' it on the clipboard. Paste reads clipboard text into m_sClip, makes sure it ends in a line
''' break, and then walks it character by character, raising evtInputCheck with each cell's row,
''' column and text. The class writes no cell itself. Both operations go through Invoke when called
''' off the grid's thread, and each one ends by raising its end event.
''' </summary>
Public Class clsEditCopyPaste
    Implements IDisposable

    Protected m_blnDisposed As Boolean = False
    ''' <summary>
    ''' In the text that Paste parses, TAB separates cells and CR ends a row. LF is skipped, so CRLF
    ''' and bare CR both end rows, but text that uses only LF line ends stays on one row.
    ''' </summary>
    Protected m_sTAB As String = Convert.ToChar(9).ToString
    Protected m_sLF As String = Convert.ToChar(10).ToString
    Protected m_sCR As String = Convert.ToChar(13).ToString
    Protected m_sCRLF As String = Convert.ToChar(13).ToString & Convert.ToChar(10).ToString

    'Dispose
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' Each Copy or Paste call overwrites this field with the grid that was passed in.
    ''' </summary>
    Protected m_uMyGrid As uctlMyGrid
    Public Property uMyGrid() As uctlMyGrid
        Get
            Return m_uMyGrid
        End Get
        Set(ByVal value As uctlMyGrid)
            m_uMyGrid = value
        End Set
    End Property

    'Declare Event

    Public Event evtInputCheck(ByVal Sender As Object, ByVal nRow As Integer, ByVal nCol As Integer, ByVal s As String)
    Public Event evtCopyEnd(ByVal Sender As Object)
    Public Event evtPasteEnd(ByVal Sender As Object)

    ''' <summary>
    ''' The clipboard text shared by FuncClipBoardPaste and the protected Paste loop. It must be
    ''' filled before the loop runs.
    ''' </summary>
    Protected m_sClip As String
    ''' <summary>
    ''' When True, Paste repeats the clipboard row down every selected row. Copy sets it, and
    ''' reading the clipboard can change it; otherwise the value from the previous call carries
    ''' over.
    ''' </summary>
    Protected m_blnMonoRowCopy As Boolean
    '------------------------------------------------------------------------------------------------------------------------------
    '   Sub Name        :   Copy
    '   Arguments       :   obj             = grid object
    '   Return          :               :   -
    '   Function        : Copy selected cells from the grid to the clipboard as text
    '                    
    '   Date            :   2007/06/26
    '------------------------------------------------------------------------------------------------------------------------------
    Public Sub Copy(ByVal obj As Object)

        ' CType throws InvalidCastException if obj is not a uctlMyGrid.
        m_uMyGrid = CType(obj, uctlMyGrid)

        Dim uGrid As uctlMyGrid = m_uMyGrid
        ' A single-row selection has the cursor row equal to the selection row. This flag makes a
        ' later Paste on this instance fill every selected row with that one row.
        If uGrid.nRow = uGrid.nRowSel Then m_blnMonoRowCopy = True _
        Else m_blnMonoRowCopy = False

        ' The grid builds the text from the cursor (nRow, nCol) to the selection end (nRowSel,
        ' nColSel), with CRLF between rows.
        Dim CopyText As String = uGrid.GetText(uGrid.nRow, uGrid.nCol, uGrid.nRowSel, uGrid.nColSel, m_sCRLF)

        ' The clipboard is used on the control's thread. Invoke is synchronous, so the clipboard
        ' is set before evtCopyEnd is raised.
        If uGrid.InvokeRequired Then

            uGrid.Invoke(New m_Copy_Delegate(AddressOf FuncClipBoardCopy), CopyText)
        Else

            FuncClipBoardCopy(CopyText)
        End If

        uGrid = Nothing

        RaiseEvent evtCopyEnd(Me)
    End Sub

    Private Delegate Sub m_Copy_Delegate(ByVal CopyText As String)
    ''' <summary>
    ''' Copy does not read the Boolean result, so evtCopyEnd is raised whether or not the clipboard
    ''' accepted the text.
    ''' </summary>
    Private Function FuncClipBoardCopy(ByVal CopyText As String) As Boolean

        Try
            ' Passing False for the copy argument means the text is not kept on the clipboard
            ' after the application exits.
            Clipboard.SetDataObject(CopyText, False)
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    '------------------------------------------------------------------------------------------------------------------------------
    '   Sub Name        :   GetTextForTextBoxInsideCopy
    '   Arguments       :   s               = clipboard text
    '   Return          :               :   text ending with a line break
    '   Function        : 
    '   Date            :   2007/08/07
    '------------------------------------------------------------------------------------------------------------------------------
    Protected Function GetTextForTextBoxInsideCopy(ByVal s As String) As String

        ' Text with no CR is a single line. For example, "a<TAB>b" becomes "a<TAB>b<CR><LF>" and
        ' is marked as a single row. Multi-line text such as "x<CR><LF>y" also gets CRLF appended,
        ' because the loop emits a cell only on TAB or CR, so without it "y" would be lost.
        If s.LastIndexOf(m_sCR) = -1 Then
            s += m_sCRLF
            m_blnMonoRowCopy = True
        ElseIf Not (s.EndsWith(m_sCR) OrElse s.EndsWith(m_sLF)) Then
            s += m_sCRLF
        End If

        Return s

    End Function


    '------------------------------------------------------------------------------------------------------------------------------
    '   Sub Name        :   Paste
    '   Arguments       :   obj         = Grid Object
    '   Return          :               :   -
    '   Function        :Copy text from clipboard
    '                    
    '   Date            :   2007/06/27
    '------------------------------------------------------------------------------------------------------------------------------
    Public Sub Paste(ByVal obj As Object)

        m_uMyGrid = CType(obj, uctlMyGrid)
        Dim uGrid As uctlMyGrid = m_uMyGrid

        ' The clipboard is read on the grid's thread, and the text is parsed afterwards on the
        ' caller's thread.
        If uGrid.InvokeRequired Then

            uGrid.Invoke(New m_Paste_Delegate(AddressOf FuncClipBoardPaste))
        Else

            FuncClipBoardPaste()
        End If

        ' Column comes before row here. The cursor is the starting cell, the selection row limits
        ' repetition, and nDataNumOfCol and nNumOfRow bound the grid.
        Paste(uGrid.nCol, uGrid.nRow, uGrid.nColSel, uGrid.nRowSel, uGrid.nDataNumOfCol, uGrid.nNumOfRow)

        uGrid = Nothing
        RaiseEvent evtPasteEnd(Me)

    End Sub
    Private Delegate Sub m_Paste_Delegate()
    Protected Sub FuncClipBoardPaste()
        Dim oData As IDataObject = Clipboard.GetDataObject()
        ' A clipboard with no text gives Nothing. The empty string and False flag make the loop
        ' exit at once, because n = 0 is already at the end of the text.
        m_sClip = If(oData Is Nothing, Nothing, CType(oData.GetData(DataFormats.Text), String))
        If m_sClip Is Nothing Then
            m_sClip = String.Empty
            m_blnMonoRowCopy = False
            Return
        End If
        m_sClip = GetTextForTextBoxInsideCopy(m_sClip)
    End Sub
    '------------------------------------------------------------------------------------------------------------------------------
    '   Sub Name        :   Paste
    '   Arguments       :   nCol,nRow
    '   Return          :               :   -
    '   Function        : paste
    '                    
    '   Date            :   2007/06/27
    '------------------------------------------------------------------------------------------------------------------------------
    Protected Sub Paste(ByVal nCol As Integer, ByVal nRow As Integer, ByVal nSelCol As Integer, ByVal nSelRow As Integer, ByVal nDataNumOfCol As Integer, ByVal nNumOfRow As Integer)

        Dim sChar As String = String.Empty
        Dim s As String = String.Empty
        Dim n As Integer = 0
        ' Remembers the starting column so that each CR returns to it.
        Dim ImCol As Integer = nCol

        Do

            ' check top of data last col
            If n >= m_sClip.Length Then

                ' At the end of the text, the loop stops unless the copy was a single row and the
                ' next row is still within the selection; in that case it restarts from the first
                ' character. For example, with "5<TAB>6<CR><LF>", a cursor on row 2 and a
                ' selection ending at row 4, rows 2, 3 and 4 are filled and the loop stops when
                ' nRow reaches 5. If the selection ends above the cursor, only one pass runs.
                If Not (m_blnMonoRowCopy AndAlso nRow <= nSelRow) Then

                    Exit Do

                Else

                    s = String.Empty
                    n = 0

                End If

            End If

            ' Pasting stops at the grid's last row, and any clipboard text left over is dropped.
            If nRow > nNumOfRow - 1 Then
                Exit Do
            End If
            sChar = m_sClip.Substring(n, 1)

            Select Case sChar
                Case m_sCR
                    ' Cells to the right of nDataNumOfCol raise no event, but the column still
                    ' advances, so later tabs stay aligned.
                    If nCol < nDataNumOfCol Then
                        RaiseEvent evtInputCheck(Me, nRow, nCol, s)
                    End If
                    s = String.Empty
                    nRow += 1
                    nCol = ImCol
                Case m_sTAB
                    If nCol < nDataNumOfCol Then
                        RaiseEvent evtInputCheck(Me, nRow, nCol, s)
                    End If
                    s = String.Empty
                    nCol += 1
                ' The LF of a CRLF pair only clears the pending text, which is already empty after
                ' the CR.
                Case m_sLF

                    s = String.Empty
                Case Else

                    s = s & sChar
            End Select
            n += 1
        Loop

    End Sub

End Class
