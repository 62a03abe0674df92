' Keeps the graph's clsLine objects in a SortedList keyed by text and passes drawing and
' image-buffer calls on to every line. Integer keys go through GetKey, which zero-pads them so
' that sorted position follows number order. The SetLine overloads find a line by its sorted
' position and write that position into the line's nIndex. The array-taking draw and buffer
' methods then use each line's nIndex to pick that line's own coordinates. So each coordinate
' array must reach the largest nIndex, and a line must be added before SetLine or SetLineName
' addresses it.
Imports System.Collections
Imports System.Drawing
Imports MyData

Public Class clsLineCollection
  Implements IDisposable

  Protected m_blnDisposed As Boolean = False

  Private m_sList As New SortedList

  ''' <summary>
  ''' Dispose drops the list reference without disposing the clsLine objects it held.
  ''' </summary>
  Public Sub Dispose() Implements System.IDisposable.Dispose

    If m_blnDisposed = False Then
      m_sList = Nothing
      m_blnDisposed = True
      GC.SuppressFinalize(Me)
    End If

  End Sub

  Public Sub Clear()

    m_sList.Clear()

  End Sub

  Public Function Count() As Integer

    Return m_sList.Count

  End Function

  Public Function GetValueList() As IList
    Return m_sList.GetValueList()
  End Function

  '/// <summary>
  '/// リストにデータを追加
  '/// </summary>
  '/// <param name="aFile">クラスオブジェクト</param>
  Public Sub Add(ByVal nKey As Integer, ByVal aFile As clsLine)
    ' The integer key is stored as its padded text, so Add(3, …) stores under "00003". Adding a
    ' key already present throws ArgumentException.
    m_sList.Add(GetKey(nKey), aFile)
  End Sub
  Public Sub Add(ByVal sKey As String, ByVal aFile As clsLine)
    ' Text keys share the list with padded integer keys and sort among them by string comparison,
    ' so a key "7" sorts after "00010".
    m_sList.Add(sKey, aFile)
  End Sub

  Public Function GetKey(ByVal nKey As Integer) As String
    ' Five-digit padding keeps string order equal to number order for 0 to 99999: 2 becomes
    ' "00002" and sorts before "00010", whereas plain "2" would sort after "10". Above 99999 the
    ' text has six digits, so "123456" sorts before "20000".
    Return nKey.ToString("00000")
  End Function

  Public Sub Remove(ByVal Index As Integer)
    ' Out-of-range indexes do nothing. Later lines shift down one position but keep their old
    ' nIndex until SetLine runs again.
    If Index <= m_sList.Count - 1 AndAlso Index >= 0 Then
      m_sList.RemoveAt(Index)
    End If
  End Sub

  Default Public ReadOnly Property Item(ByVal Index As Integer) As clsLine
    Get
      ' Nothing is caught here, unlike in clsGridCollection, so an index outside 0 to Count-1
      ' throws from GetByIndex.
      Return DirectCast(m_sList.GetByIndex(Index), clsLine)
    End Get
  End Property

  ''' <summary>
  ''' Copies all styling into the line at sorted position nIndex and records that position as its
  ''' nIndex. The mark interval is reset to 1 and the line cap is left as it was.
  ''' </summary>
  Public Sub SetLine(
    ByVal nIndex As Integer,
    ByVal tLineColor As Color,
    ByVal eLineStyle As eLineStyles,
    ByVal nLineWidth As Integer,
    ByVal tLineMarkColor As Color,
    ByVal eLineMarkStyle As eMarkStyles,
    ByVal nLineMarkSize As Integer,
    ByVal nLineMarkOutlineWidth As Integer,
    ByVal tLineEndMarkColor As Color,
    ByVal eLineEndMarkStyle As eMarkStyles,
    ByVal nLineEndMarkSize As Integer,
    ByVal nLineEndMarkOutlineWidth As Integer,
    ByVal tMoniMarkColor As Color,
    ByVal eMoniMarkStyle As eMarkStyles,
    ByVal nMoniMarkSize As Integer,
    ByVal nMoniMarkOutlineWidth As Integer)

    With Me(nIndex)
      .nIndex = nIndex
      .tLineColor = tLineColor
      .eLineStyle = eLineStyle
      .nLineWidth = nLineWidth
      .tLineMarkColor = tLineMarkColor
      .eLineMarkStyle = eLineMarkStyle
      .nLineMarkOutlineWidth = nLineMarkOutlineWidth
      .nLineMarkSize = nLineMarkSize
      .nLineMarkIntv = 1
      .tLineEndMarkColor = tLineEndMarkColor
      .eLineEndMarkStyle = eLineEndMarkStyle
      .nLineEndMarkOutlineWidth = nLineEndMarkOutlineWidth
      .nLineEndMarkSize = nLineEndMarkSize
      .tMoniMarkColor = tMoniMarkColor
      .eMoniMarkStyle = eMoniMarkStyle
      .nMoniMarkOutlineWidth = nMoniMarkOutlineWidth
      .nMoniMarkSize = nMoniMarkSize
    End With

  End Sub

  ''' <summary>
  ''' Same as the first overload but also sets the line cap. The mark interval is again forced to 1.
  ''' </summary>
  Public Sub SetLine(
    ByVal nIndex As Integer,
    ByVal tLineColor As Color,
    ByVal eLineStyle As eLineStyles,
    ByVal nLineWidth As Integer,
    ByVal eLineCap As eLineCaps,
    ByVal tLineMarkColor As Color,
    ByVal eLineMarkStyle As eMarkStyles,
    ByVal nLineMarkSize As Integer,
    ByVal nLineMarkOutlineWidth As Integer,
    ByVal tLineEndMarkColor As Color,
    ByVal eLineEndMarkStyle As eMarkStyles,
    ByVal nLineEndMarkSize As Integer,
    ByVal nLineEndMarkOutlineWidth As Integer,
    ByVal tMoniMarkColor As Color,
    ByVal eMoniMarkStyle As eMarkStyles,
    ByVal nMoniMarkSize As Integer,
    ByVal nMoniMarkOutlineWidth As Integer)

    With Me(nIndex)
      .nIndex = nIndex
      .tLineColor = tLineColor
      .eLineStyle = eLineStyle
      .nLineWidth = nLineWidth
      .eLineCap = eLineCap
      .tLineMarkColor = tLineMarkColor
      .eLineMarkStyle = eLineMarkStyle
      .nLineMarkOutlineWidth = nLineMarkOutlineWidth
      .nLineMarkSize = nLineMarkSize
      .nLineMarkIntv = 1
      .tLineEndMarkColor = tLineEndMarkColor
      .eLineEndMarkStyle = eLineEndMarkStyle
      .nLineEndMarkOutlineWidth = nLineEndMarkOutlineWidth
      .nLineEndMarkSize = nLineEndMarkSize
      .tMoniMarkColor = tMoniMarkColor
      .eMoniMarkStyle = eMoniMarkStyle
      .nMoniMarkOutlineWidth = nMoniMarkOutlineWidth
      .nMoniMarkSize = nMoniMarkSize
    End With

  End Sub


  ''' <summary>
  ''' Takes the mark interval from the caller instead of forcing 1. The line cap is left unchanged.
  ''' </summary>
  Public Sub SetLine(
    ByVal nIndex As Integer,
    ByVal tLineColor As Color,
    ByVal eLineStyle As eLineStyles,
    ByVal nLineWidth As Integer,
    ByVal tLineMarkColor As Color,
    ByVal eLineMarkStyle As eMarkStyles,
    ByVal nLineMarkSize As Integer,
    ByVal nLineMarkOutlineWidth As Integer,
    ByVal nLineMarkIntv As Integer,
    ByVal tLineEndMarkColor As Color,
    ByVal eLineEndMarkStyle As eMarkStyles,
    ByVal nLineEndMarkSize As Integer,
    ByVal nLineEndMarkOutlineWidth As Integer,
    ByVal tMoniMarkColor As Color,
    ByVal eMoniMarkStyle As eMarkStyles,
    ByVal nMoniMarkSize As Integer,
    ByVal nMoniMarkOutlineWidth As Integer)

    With Me(nIndex)
      .nIndex = nIndex
      .tLineColor = tLineColor
      .eLineStyle = eLineStyle
      .nLineWidth = nLineWidth
      .tLineMarkColor = tLineMarkColor
      .eLineMarkStyle = eLineMarkStyle
      .nLineMarkOutlineWidth = nLineMarkOutlineWidth
      .nLineMarkSize = nLineMarkSize
      .nLineMarkIntv = nLineMarkIntv
      .tLineEndMarkColor = tLineEndMarkColor
      .eLineEndMarkStyle = eLineEndMarkStyle
      .nLineEndMarkOutlineWidth = nLineEndMarkOutlineWidth
      .nLineEndMarkSize = nLineEndMarkSize
      .tMoniMarkColor = tMoniMarkColor
      .eMoniMarkStyle = eMoniMarkStyle
      .nMoniMarkOutlineWidth = nMoniMarkOutlineWidth
      .nMoniMarkSize = nMoniMarkSize
    End With

  End Sub

  Public Sub SetLine(
    ByVal Index As Integer,
    ByVal Name As String,
    ByVal LineColor As Color,
    ByVal LineStyle As eLineStyles,
    ByVal nLineWidth As Integer,
    ByVal LineMarkColor As Color,
    ByVal LineMarkStyle As eMarkStyles,
    ByVal LineMarkSize As Integer,
    ByVal LineMarkOutlineWidth As Integer,
    ByVal LineEndMarkColor As Color,
    ByVal LineEndMarkStyle As eMarkStyles,
    ByVal LineEndMarkSize As Integer,
    ByVal LineEndMarkOutlineWidth As Integer,
    ByVal MoniMarkColor As Color,
    ByVal MoniMarkStyle As eMarkStyles,
    ByVal MoniMarkSize As Integer,
    ByVal MoniMarkOutlineWidth As Integer
  )

    ' Styling goes through the unnamed overload, which resets the mark interval to 1, and then the
    ' name is set.
    SetLine(Index, LineColor, LineStyle, nLineWidth, LineMarkColor, LineMarkStyle, LineMarkSize, LineMarkOutlineWidth, LineEndMarkColor, LineEndMarkStyle, LineEndMarkSize, LineEndMarkOutlineWidth, MoniMarkColor, MoniMarkStyle, MoniMarkSize, MoniMarkOutlineWidth)

    SetLineName(Index, Name)

  End Sub

  Public Sub SetLine(
    ByVal Index As Integer,
    ByVal Name As String,
    ByVal LineColor As Color,
    ByVal LineStyle As eLineStyles,
    ByVal nLineWidth As Integer,
    ByVal LineMarkColor As Color,
    ByVal LineMarkStyle As eMarkStyles,
    ByVal LineMarkSize As Integer,
    ByVal LineMarkOutlineWidth As Integer,
    ByVal nLineMarkIntv As Integer,
    ByVal LineEndMarkColor As Color,
    ByVal LineEndMarkStyle As eMarkStyles,
    ByVal LineEndMarkSize As Integer,
    ByVal LineEndMarkOutlineWidth As Integer,
    ByVal MoniMarkColor As Color,
    ByVal MoniMarkStyle As eMarkStyles,
    ByVal MoniMarkSize As Integer,
    ByVal MoniMarkOutlineWidth As Integer
  )

    ' Resolves to the overload that takes nLineMarkIntv, so the given interval is kept.
    SetLine(Index, LineColor, LineStyle, nLineWidth, LineMarkColor, LineMarkStyle, LineMarkSize, LineMarkOutlineWidth, nLineMarkIntv, LineEndMarkColor, LineEndMarkStyle, LineEndMarkSize, LineEndMarkOutlineWidth, MoniMarkColor, MoniMarkStyle, MoniMarkSize, MoniMarkOutlineWidth)

    SetLineName(Index, Name)

  End Sub

  Public Sub SetLineName(ByVal nIndex As Integer, ByVal sName As String)

    ' Index is the sorted position, so an out-of-range value throws from Item.
    Me(nIndex).sName = sName

  End Sub


  ''' <summary>
  ''' Each line takes x and y at its own nIndex, not at its place in the loop. The loop runs in key
  ''' order.
  ''' </summary>
  Public Sub DrawMoniMarkPreCut(ByVal x() As Integer, ByVal y() As Integer)

    Dim nIndex As Integer
    For Each cLine In m_sList.GetValueList
      nIndex = DirectCast(cLine, clsLine).nIndex
      DirectCast(cLine, clsLine).DrawMoniMarkPreCut(x(nIndex), y(nIndex))
    Next

  End Sub

  ''' <summary>
  ''' Asks every line, in key order, to draw its monitor mark on gr.
  ''' </summary>
  Public Sub DrawMoniMark(ByVal gr As Graphics)

    Dim nIndex As Integer
    For Each cLine In m_sList.GetValueList
      nIndex = DirectCast(cLine, clsLine).nIndex
      DirectCast(cLine, clsLine).DrawMoniMark(gr)
    Next

  End Sub

  ''' <summary>
  ''' Gives each line its own segment from (x1, y1) to (x2, y2), with all four values read at that
  ''' line's nIndex.
  ''' </summary>
  Public Sub DrawLinePart(ByVal gr As Graphics, ByVal x1() As Integer, ByVal y1() As Integer, ByVal x2() As Integer, ByVal y2() As Integer)

    Dim nIndex As Integer
    For Each cLine In m_sList.GetValueList
      nIndex = DirectCast(cLine, clsLine).nIndex
      DirectCast(cLine, clsLine).DrawLinePart(gr, x1(nIndex), y1(nIndex), x2(nIndex), y2(nIndex))
    Next

  End Sub

  ''' <summary>
  ''' Same as the overload above, with nPoint passed unchanged to every line.
  ''' </summary>
  Public Sub DrawLinePart(ByVal gr As Graphics, ByVal x1() As Integer, ByVal y1() As Integer, ByVal x2() As Integer, ByVal y2() As Integer, ByVal nPoint As Integer)

    Dim nIndex As Integer
    For Each cLine In m_sList.GetValueList
      nIndex = DirectCast(cLine, clsLine).nIndex
      DirectCast(cLine, clsLine).DrawLinePart(gr, x1(nIndex), y1(nIndex), x2(nIndex), y2(nIndex), nPoint)
    Next

  End Sub

  ''' <summary>
  ''' The same bitmap object goes into both the monitor-mark and end-mark cut buffers of every line,
  ''' so all buffers read from one shared source image.
  ''' </summary>
  Public Sub ImageCutBufSetSourceImage(ByVal imgBase As Bitmap)

    Dim cLine As clsLine
    For Each cTempLine In m_sList.GetValueList
      cLine = DirectCast(cTempLine, clsLine)
      cLine.cMoniMarkImageCutBuf.SourceImage = imgBase
      cLine.cLineEndMarkImageCutBuf.SourceImage = imgBase
    Next

  End Sub

  ''' <summary>
  ''' Passes each line its paste position, read at its nIndex.
  ''' </summary>
  Public Sub MoniMarkImageCutBufPaste(ByVal x() As Integer, ByVal y() As Integer)

    Dim nIndex As Integer
    For Each cLine In m_sList.GetValueList
      nIndex = DirectCast(cLine, clsLine).nIndex
      DirectCast(cLine, clsLine).MoniMarkImageCutBufPaste(x(nIndex), y(nIndex))
    Next

  End Sub

  Public Sub MoniMarkImageCutBufPasteCancel()

    ' Clears the paste flag on every line's monitor-mark buffer. The loop's As clsLine casts each
    ' stored value.
    For Each cLine As clsLine In m_sList.GetValueList
      cLine.cMoniMarkImageCutBuf.blnPasteOk = False
    Next

  End Sub

  ''' <summary>
  ''' nIndex here is the sorted position used by Item, not an index into coordinate arrays.
  ''' </summary>
  Public Sub MoniMarkImageCutBufPasteCancel(ByVal nIndex As Integer)

    Me(nIndex).cMoniMarkImageCutBuf.blnPasteOk = False

  End Sub

  ''' <summary>
  ''' Array form: each line's end-mark point is read at its own nIndex.
  ''' </summary>
  Public Sub LineEndMarkImageCutBufPreCut(ByVal x() As Integer, ByVal y() As Integer)

    Dim nIndex As Integer
    For Each cLine In m_sList.GetValueList
      nIndex = DirectCast(cLine, clsLine).nIndex
      DirectCast(cLine, clsLine).DrawLineEndMarkPreCut(x(nIndex), y(nIndex))
    Next

  End Sub

  ''' <summary>
  ''' Single-line form: nIndex is the sorted position, and x and y are used as given.
  ''' </summary>
  Public Sub LineEndMarkImageCutBufPreCut(ByVal nIndex As Integer, ByVal x As Integer, ByVal y As Integer)

    Me(nIndex).DrawLineEndMarkPreCut(x, y)

  End Sub

  ''' <summary>
  ''' End-mark counterpart of MoniMarkImageCutBufPaste, reading each line's position at its nIndex.
  ''' </summary>
  Public Sub LineEndMarkImageCutBufPaste(ByVal x() As Integer, ByVal y() As Integer)

    Dim nIndex As Integer
    For Each cLine In m_sList.GetValueList
      nIndex = DirectCast(cLine, clsLine).nIndex
      DirectCast(cLine, clsLine).LineEndMarkImageCutBufPaste(x(nIndex), y(nIndex))
    Next

  End Sub

  Public Sub DrawLineEndMark(ByVal gr As Graphics)

    ' Every line draws its end mark on gr, in key order.
    For Each cLine As clsLine In m_sList.GetValueList
      cLine.DrawLineEndMark(gr)
    Next

  End Sub

  Public Sub DrawLineEndMark(ByVal gr As Graphics, ByVal nIndex As Integer)

    ' Draws the end mark of the one line at sorted position nIndex.
    Me(nIndex).DrawLineEndMark(gr)

  End Sub

  Public Sub LineEndMarkImageCutBufPasteCancel()

    ' Clears the paste flag of every line's end-mark buffer.
    For Each cLine As clsLine In m_sList.GetValueList
      cLine.cLineEndMarkImageCutBuf.blnPasteOk = False
    Next

  End Sub

  Public Sub LineEndMarkImageCutBufPasteCancel(ByVal nIndex As Integer)

    ' Same as above for one line, chosen by sorted position.
    Me(nIndex).cLineEndMarkImageCutBuf.blnPasteOk = False

  End Sub


End Class
