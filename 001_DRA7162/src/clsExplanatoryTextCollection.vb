''' <summary>
''' Keeps one legend row per channel in a SortedList keyed by the channel series number, zero-padded
''' to four digits. It fills each row with the channel number, name, unit, and monitor, maximum and
''' minimum texts. A CreateExplanatoryText overload first rebuilds the rows from either a
''' channel-condition collection or an item collection. The matching SetInitExplanatoryText or
''' SetExplanatoryText call then looks rows up by the same series numbers, so every series must
''' already have a row. A value that fails to format falls back to the caller's placeholder string.
''' </summary>
Public Class clsExplanatoryTextCollection
  Implements IDisposable
  '****************************************************************************************************
  Protected m_blnDisposed As Boolean = False

  Private m_sList As SortedList

  '****************************************************************************************************
  'Constructor
  Public Sub New()
    m_sList = New SortedList
  End Sub
  '****************************************************************************************************
  'Destructor
  Public Sub Dispose() Implements IDisposable.Dispose
    If (m_blnDisposed = False) Then
      m_sList = Nothing
      m_blnDisposed = True

      GC.SuppressFinalize(Me)
    End If

  End Sub
  '****************************************************************************************************
  Friend Sub Clear()
    m_sList.Clear()
  End Sub

  Friend Function Count() As Integer
    Return m_sList.Count
  End Function

  Friend Function GetValueList() As System.Collections.IList
    Return m_sList.GetValueList()
  End Function

  ''' <summary>
  ''' The "0000" format makes string order match numeric order: 7 gives "0007", which sorts before
  ''' "0012". Numbers of five or more digits keep all their digits, so "10000" sorts before "2000".
  ''' </summary>
  Friend Function GetKey(ByVal nKey As Integer) As String
    Return nKey.ToString("0000")
  End Function

  Friend Overloads Sub Add(ByVal nKey As Integer, ByVal aFile As clsExplanatoryText)
    ' SortedList.Add throws ArgumentException on an existing key, so a repeated series number
    ' stops the build.
    m_sList.Add(GetKey(nKey), aFile)
  End Sub

  Friend Overloads Sub Add(ByVal sKey As String, ByVal aFile As clsExplanatoryText)
    m_sList.Add(sKey, aFile)
  End Sub

  ''' <summary>
  ''' A missing key yields Nothing. The callers below dereference the result directly, so the row
  ''' must have been created first.
  ''' </summary>
  Default Friend ReadOnly Property ItemByKey(ByVal nKey As Integer) As clsExplanatoryText
    Get
      Try
        Return m_sList.Item(GetKey(nKey))
      Catch
        Return Nothing
      End Try
    End Get
  End Property

  ''' <summary>
  ''' Index is a position in sorted key order, not a series number; out-of-range values are ignored.
  ''' </summary>
  Friend Sub Remove(ByVal Index As Integer)
    If (Index > (m_sList.Count - 1)) Then
      Exit Sub
    ElseIf (Index < 0) Then
      Exit Sub
    Else
      m_sList.RemoveAt(Index)
    End If
  End Sub

#Region "create"
  Friend Sub CreateExplanatoryText(ByVal cDraConds As MyDraLibrary.clsDraCondCollection)
    ' Clearing first drops rows of channels that are no longer present. If an nChSeries repeats,
    ' Add throws after the clear, leaving only the rows added so far.
    Clear()
    For Each f As MyDraLibrary.clsDraCond In cDraConds.GetValueList()
      For Each c As MyDraLibrary.clsDraChCond In f.cDraChConds.GetValueList()
        With c
          ' Six slots, one for each eText member.
          Dim a As New clsExplanatoryText(6)
          Add(.nChSeries, a)
          a = Nothing
        End With
      Next
    Next
  End Sub

  Friend Sub CreateExplanatoryText(ByVal cDatas As MyData.clsItemCollection)
    Clear()

    For Each c As MyData.clsItem In cDatas.GetValueList()
      Dim a As New clsExplanatoryText(6)
      With c
        Add(.nChSeries, a)
      End With
      a = Nothing
    Next
  End Sub
#End Region

  ''' <summary>
  ''' Slot indices into sText and shortFlag, running from 0 to 5.
  ''' </summary>
  Friend Enum eText As Integer
    nCh = 0 : nName : nUnit : nMoni : nMax : nMin
  End Enum

  Friend Sub SetInitExplanatoryText(ByVal cDraConds As MyDraLibrary.clsDraCondCollection, ByVal sFourHypen As String)
    For Each f As MyDraLibrary.clsDraCond In cDraConds.GetValueList()
      For Each c As MyDraLibrary.clsDraChCond In f.cDraChConds.GetValueList()
        With c
          Dim a As clsExplanatoryText = ItemByKey(.nChSeries)
          ' The channel column shows nCh here while the row is keyed by nChSeries; the item
          ' overload below shows nChSeries instead.
          a.sText(eText.nCh) = .nCh.ToString()
          a.sText(eText.nName) = .sName
          a.sText(eText.nUnit) = .sUnit
          ' Monitor, maximum and minimum hold the placeholder until data are filled in.
          a.sText(eText.nMoni) = sFourHypen
          a.sText(eText.nMax) = sFourHypen
          a.sText(eText.nMin) = sFourHypen
          ' Resetting the flag to 0 returns the row to its default colour.
          a.shortFlag(eText.nCh) = 0
        End With
      Next
    Next
  End Sub

  '(2006/9/5呼び出し元)
  Friend Sub SetInitExplanatoryText(ByVal cDatas As MyData.clsItemCollection, ByVal sFourHypen As String)
    For Each c As MyData.clsItem In cDatas.GetValueList()
      With c
        Dim a As clsExplanatoryText = ItemByKey(.nChSeries)
        a.sText(eText.nCh) = .nChSeries.ToString()
        a.sText(eText.nName) = .sName
        a.sText(eText.nUnit) = .sUnit
        a.sText(eText.nMoni) = sFourHypen
        a.sText(eText.nMax) = sFourHypen
        a.sText(eText.nMin) = sFourHypen
        a.shortFlag(eText.nCh) = 0
      End With
    Next
  End Sub

  Friend Sub SetExplanatoryText_Moni(ByVal cDraConds As MyDraLibrary.clsDraCondCollection, ByVal cDatas As MyData.clsItemCollection, ByVal sFourHypen As String)
    Dim sngMoni, sngMax, sngMin As Single
    Dim nIndex As Integer
    Dim cConst As New clsConst
    Dim sDPoint As String

    For Each f As MyDraLibrary.clsDraCond In cDraConds.GetValueList()
      For Each c As MyDraLibrary.clsDraChCond In f.cDraChConds.GetValueList()
        With c
          With ItemByKey(.nChSeries)
            .sText(eText.nCh) = c.nCh.ToString()
            .sText(eText.nName) = c.sName
            .sText(eText.nUnit) = c.sUnit

            'data
            cDatas.GetLastValueByKey(c.nCh, sngMoni)
            cDatas.GetMaxValueByKey(c.nCh, nIndex, sngMax)
            cDatas.GetMinValueByKey(c.nCh, nIndex, sngMin)

            ' The decimal-place setting is turned into a format string once and used for all three
            ' values.
            sDPoint = cConst.MoniDPointString(c.nDPoint)
            ' Each value is formatted in its own Try, so one failure, such as an invalid format,
            ' replaces only that cell with the placeholder.
            Try
              .sText(eText.nMoni) = GetString_SingleData(sngMoni, sDPoint, Single.PositiveInfinity)
            Catch
              .sText(eText.nMoni) = sFourHypen
            End Try

            Try
              .sText(eText.nMax) = GetString_SingleData(sngMax, sDPoint, Single.PositiveInfinity)
            Catch
              .sText(eText.nMax) = sFourHypen
            End Try

            Try
              .sText(eText.nMin) = GetString_SingleData(sngMin, sDPoint, Single.PositiveInfinity)
            Catch
              .sText(eText.nMin) = sFourHypen
            End Try

            'flag
            .shortFlag(eText.nCh) = c.shortARM

          End With
        End With
      Next
    Next

    cConst = Nothing

  End Sub

  Friend Sub SetExplanatoryText_Graph(ByVal cDraConds As MyDraLibrary.clsDraCondCollection, ByVal cMeasDatas As MyData.clsItemCollection, ByVal sFourHypen As String)
    Dim sngMax, sngMin As Single
    Dim nIndex As Integer
    Dim sDPoint As String
    Dim cConst As New clsConst

    For Each f As MyDraLibrary.clsDraCond In cDraConds.GetValueList()
      For Each c As MyDraLibrary.clsDraChCond In f.cDraChConds.GetValueList()
        With c
          With ItemByKey(.nChSeries)
            .sText(eText.nCh) = c.nChSeries.ToString()
            .sText(eText.nName) = c.sName
            .sText(eText.nUnit) = c.sUnit

            ' nOnOff 0 sets both extremes to positive infinity. GetString_SingleData turns that
            ' into an empty string, so a switched-off channel shows blank max and min rather than
            ' the placeholder.
            Select Case (c.nOnOff)
              Case 0  'invalid
                sngMax = Single.PositiveInfinity
                sngMin = Single.PositiveInfinity
              Case 1   'value
                cMeasDatas.GetMaxValueByKey(c.nChSeries, nIndex, sngMax)
                cMeasDatas.GetMinValueByKey(c.nChSeries, nIndex, sngMin)
            End Select

            'moni, max, min
            sDPoint = cConst.MoniDPointString(c.nDPoint)
            ' In graph mode the monitor column always shows the placeholder.
            .sText(eText.nMoni) = sFourHypen
            Try
              .sText(eText.nMax) = GetString_SingleData(sngMax, sDPoint, Single.PositiveInfinity)
            Catch
              .sText(eText.nMax) = sFourHypen
            End Try

            Try
              .sText(eText.nMin) = GetString_SingleData(sngMin, sDPoint, Single.PositiveInfinity)
            Catch
              .sText(eText.nMin) = sFourHypen
            End Try

            .shortFlag(eText.nCh) = 0  'flag on/off => color gray
          End With
        End With
      Next
    Next

    cConst = Nothing
  End Sub

  Friend Sub SetExplanatoryText_Graph(ByVal cDatas As MyData.clsItemCollection, ByVal sFourHypen As String)
    Dim sngMax, sngMin As Single
    Dim nIndex As Integer
    Dim cConst As New clsConst

    For Each c As MyData.clsItem In cDatas.GetValueList()
      With c
        ' Items with series 0 are skipped and keep whatever text they already have.
        If (.nChSeries = 0) Then Continue For
        With ItemByKey(.nChSeries)
          .sText(eText.nCh) = c.nChSeries.ToString()
          .sText(eText.nName) = c.sName
          .sText(eText.nUnit) = c.sUnit

          '-------
          cDatas.GetMaxValueByKey(c.nChSeries, nIndex, sngMax)
          cDatas.GetMinValueByKey(c.nChSeries, nIndex, sngMin)

          'moni, max, min
          .sText(eText.nMoni) = sFourHypen
          Try
            ' The item's own sFormat string is applied directly, with no decimal-place lookup.
            .sText(eText.nMax) = GetString_SingleData(sngMax, c.sFormat, Single.PositiveInfinity)
          Catch
            .sText(eText.nMax) = sFourHypen
          End Try

          Try
            .sText(eText.nMin) = GetString_SingleData(sngMin, c.sFormat, Single.PositiveInfinity)
          Catch
            .sText(eText.nMin) = sFourHypen
          End Try

          .shortFlag(eText.nCh) = 0  'flag on/off => color gray

        End With
      End With
    Next

  End Sub
  '----------------------------------------
  Private Function GetString_SingleData(ByVal sngData As Single, ByVal sFormat As String, ByVal sngHoleData As Single) As String
    'set data to text
    If (sngData = sngHoleData) Then
      Return String.Empty
    Else
      Return sngData.ToString(sFormat)
    End If
  End Function

End Class
