''' <summary>
''' Holds per-channel condition objects in a SortedList keyed by zero-padded three-digit strings, so
''' channel 1 is stored as "001" and iteration runs in channel order. The two-argument constructor
''' creates the channels and sizes seven Integer flag arrays to the channel count. Each Set*Array
''' method then copies one on/off flag from channel key i into array slot i-1. The arrays are
''' snapshots, so SetOnOffArrayAll must run again after flags change. Lookups by key return Nothing
''' instead of throwing, while CopyProperties, EqualProperties and the Set*Array loops assume keys
''' run from 1 to Count without gaps.
''' </summary>
Public Class clsDraChCondCollection
    Implements IDisposable


#Region "Private and Public Members"
    'Private Members
    Protected m_blnDisposed As Boolean = False
    ''' <summary>
    ''' Each flag array holds one element per channel, with slot i-1 for channel key i; only the
    ''' two-argument constructor allocates them, and otherwise they stay Nothing.
    ''' </summary>
    Private m_nOnOffArray() As Integer
    Private m_nDTrgOnOffArray() As Integer
    Private m_nUpperOnOffArray() As Integer
    Private m_nLowerOnOffArray() As Integer
    Private m_nBalOnOffArray() As Integer
    Private m_nCalOnOffArray() As Integer
    Private m_nCheckOnOffArray() As Integer
    Private m_sList As New SortedList


    ''' <summary>
    ''' Only releases the list reference, so later calls that touch m_sList, such as Count or Add,
    ''' fail with a NullReferenceException; the flag makes repeated calls do nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            m_sList = Nothing
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub


    ''' <summary>
    ''' Leaves the list empty and every flag array Nothing; the Set*Array loops index those arrays
    ''' as soon as Count is above zero, so they throw on an instance built this way once channels
    ''' are added.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(ByVal nDraNo As Integer, ByVal nNumOfCh As Integer)
        Dim c As clsDraChCond

        'Channel(s)
        For i As Integer = 1 To nNumOfCh
            c = New clsDraChCond
            c.nCh = i
            ' Channel numbers are offset by 100 per unit number: nDraNo 2 with i 3 gives
            ' (2-1)*100+3 = 103, so sName is "CH103" and nChSeries is 103, while unit 1 keeps 1 to
            ' nNumOfCh.
            c.sName = "CH" & ((nDraNo - 1) * 100 + i).ToString  'Ver.2.00 for Igor 2.00
            c.nChSeries = ((nDraNo - 1) * 100 + i)
            ' Keyed by the local channel number i, not the series number, so later lookups use
            ' keys 1 to nNumOfCh.
            Call Add(i, c)
            c = Nothing
        Next i

        'Initialize Arrays
        ReDim m_nOnOffArray(nNumOfCh - 1)
        ' ReDim to nNumOfCh-1 gives nNumOfCh elements; with nNumOfCh 0 the arrays are empty and
        ' the fill loops below do nothing.
        ReDim m_nDTrgOnOffArray(nNumOfCh - 1)
        ReDim m_nUpperOnOffArray(nNumOfCh - 1)
        ReDim m_nLowerOnOffArray(nNumOfCh - 1)
        ReDim m_nBalOnOffArray(nNumOfCh - 1)
        ReDim m_nCalOnOffArray(nNumOfCh - 1)
        ReDim m_nCheckOnOffArray(nNumOfCh - 1)
        ' Filling must come after both the Add loop and the ReDim calls, because each Set*Array
        ' reads channels by key and writes into the freshly sized arrays.
        Call SetOnOffArray()
        Call SetDTrgOnOffArray()
        Call SetUpperOnOffArray()
        Call SetLowerOnOffArray()
        Call SetBalOnOffArray()
        Call SetCalOnOffArray()
        Call SetCheckOnOffArray()
    End Sub

    ''' <summary>
    ''' Get returns the stored array itself, so element changes made by a caller alter this
    ''' snapshot; Set replaces it, and later Set*Array calls write into the new array, which needs
    ''' at least Count elements.
    ''' </summary>
    Public Property nOnOffArray() As Integer()
        Get
            Return m_nOnOffArray
        End Get
        Set(ByVal value As Integer())
            m_nOnOffArray = value
        End Set
    End Property

    Public Property nDTrgOnOffArray() As Integer()
        Get
            Return m_nDTrgOnOffArray
        End Get
        Set(ByVal value As Integer())
            m_nDTrgOnOffArray = value
        End Set
    End Property

  
    Public Property nBalOnOffArray() As Integer()
        Get
            Return m_nBalOnOffArray
        End Get
        Set(ByVal value As Integer())
            m_nBalOnOffArray = value
        End Set
    End Property

    Public Property nCalOnOffArray() As Integer()
        Get
            Return m_nCalOnOffArray
        End Get
        Set(ByVal value As Integer())
            m_nCalOnOffArray = value
        End Set
    End Property

    Public Property nCheckOnOffArray() As Integer()
        Get
            Return m_nCheckOnOffArray
        End Get
        Set(ByVal value As Integer())
            m_nCheckOnOffArray = value
        End Set
    End Property

    Public Sub Clear()
        m_sList.Clear()
    End Sub

    Public Function Count() As Integer
        Return m_sList.Count
    End Function


    Public Function GetValueList() As System.Collections.IList
        GetValueList = m_sList.GetValueList
    End Function

    Public Function GetKey(ByVal nKey As Integer) As String
        ' Zero-pads to three digits so that string order in the SortedList matches numeric order:
        ' 7 becomes "007", which sorts before "012". Keys above 999 get four digits and no longer
        ' sort numerically, so "1000" sorts before "101".
        GetKey = nKey.ToString("000")
    End Function


    ''' <summary>
    ''' Looks up by channel key, not by position, and is what Me(i) resolves to inside the loops
    ''' below; a missing key yields Nothing from the SortedList, and a failed cast is caught and
    ''' also returns Nothing.
    ''' </summary>
    Default ReadOnly Property ItemByKey(ByVal nKey As Integer) As clsDraChCond
        Get
            Try
                ItemByKey = CType(m_sList(GetKey(nKey)), clsDraChCond)
            Catch
                ItemByKey = Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Uses the string exactly as given, so callers must pass the padded form such as "003"; a
    ''' Nothing key makes SortedList throw, which is caught and returns Nothing.
    ''' </summary>
    Default ReadOnly Property ItemByKey(ByVal sKey As String) As clsDraChCond
        Get
            Try
                ItemByKey = CType(m_sList(sKey), clsDraChCond)
            Catch
                ItemByKey = Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Takes a zero-based position in sorted key order, unlike the default property, and returns
    ''' Nothing when out of range; in a full collection, position 0 is channel key 1.
    ''' </summary>
    ReadOnly Property Item(ByVal nIndex As Integer) As clsDraChCond
        Get
            If nIndex > (m_sList.Count - 1) OrElse nIndex < 0 Then
                Item = Nothing
            Else
                Item = CType(m_sList.GetByIndex(nIndex), clsDraChCond)
            End If
        End Get
    End Property


    ''' <summary>
    ''' Returns 0 when the channel is stored and -1 when the key already holds a channel, leaving
    ''' the existing entry untouched; the check reads through the indexer, which yields Nothing for
    ''' a missing key.
    ''' </summary>
    Public Function Add(ByVal nKey As Integer, ByVal c As clsDraChCond) As Integer
        Dim cGet As clsDraChCond
        Dim nRet As Integer = 0

        cGet = CType(m_sList(GetKey(nKey)), clsDraChCond)
        If cGet Is Nothing Then
            m_sList.Add(GetKey(nKey), c)
        Else
            nRet = -1
        End If
        Add = nRet
    End Function

    ''' <summary>
    ''' Same contract as the Integer overload, but the key is not padded, so "3" and "003" become
    ''' separate entries.
    ''' </summary>
    Public Function Add(ByVal sKey As String, ByVal c As clsDraChCond) As Integer
        Dim cGet As clsDraChCond
        Dim nRet As Integer = 0

        cGet = CType(m_sList(sKey), clsDraChCond)
        If cGet Is Nothing Then
            m_sList.Add(sKey, c)
        Else
            nRet = -1
        End If
        Add = nRet
    End Function

    ''' <summary>
    ''' Removes by zero-based position and ignores out-of-range values; the flag arrays are neither
    ''' resized nor refreshed here.
    ''' </summary>
    Public Sub Remove(ByVal Index As Integer)
        If Index <= m_sList.Count - 1 AndAlso Index >= 0 Then
            m_sList.RemoveAt(Index)
        End If
    End Sub

    ''' <summary>
    ''' Pairs channels by key 1 to cs.Count and copies each source channel into the channel with the
    ''' same key here; this collection must already hold all those keys, because a missing one
    ''' returns Nothing and the call on it fails.
    ''' </summary>
    Public Sub CopyProperties(ByRef cs As clsDraChCondCollection)
        Dim c As Integer = cs.Count
        For i As Integer = 1 To c
            Me(i).CopyProperties(cs(i))
        Next i
    End Sub

    ''' <summary>
    ''' Different counts return False at once; otherwise channels are compared key by key, and the
    ''' loop stops at the first difference.
    ''' </summary>
    Public Function EqualProperties(ByRef cs As clsDraChCondCollection) As Boolean
        EqualProperties = True
        If Me.Count <> cs.Count Then
            EqualProperties = False
            Exit Function
        End If

        For i As Integer = 1 To cs.Count
            If Me(i).EqualProperties(cs(i)) = False Then
                EqualProperties = False
                Exit For
            End If
        Next i
    End Function

    Public Sub SetOnOffArrayAll()
        Call SetOnOffArray()
        Call SetDTrgOnOffArray()
        Call SetUpperOnOffArray()
        Call SetLowerOnOffArray()
        Call SetBalOnOffArray()
        Call SetCalOnOffArray()
        Call SetCheckOnOffArray()
    End Sub

    ''' <summary>
    ''' Reads by key through the default property, so slot i-1 gets channel key i; keys must run
    ''' from 1 to Count with no gaps, and the array must have at least Count elements.
    ''' </summary>
    Public Sub SetOnOffArray()
        For i As Integer = 1 To Me.Count
            m_nOnOffArray(i - 1) = Me(i).nOnOff
        Next i
    End Sub

    Public Sub SetDTrgOnOffArray()
        For i As Integer = 1 To Me.Count
            m_nDTrgOnOffArray(i - 1) = Me(i).nDTrgOnOff
        Next i
    End Sub

    ' Ver.2.00 for Igor 2.00
    Public Sub SetUpperOnOffArray()
        For i As Integer = 1 To Me.Count
            m_nUpperOnOffArray(i - 1) = Me(i).nUpperOnOff
        Next i
    End Sub

    ' Ver.2.00 for Igor 2.00
    Public Sub SetLowerOnOffArray()
        For i As Integer = 1 To Me.Count
            m_nLowerOnOffArray(i - 1) = Me(i).nLowerOnOff
        Next i
    End Sub

    Public Sub SetBalOnOffArray()
        For i As Integer = 1 To Me.Count
            m_nBalOnOffArray(i - 1) = Me(i).nBalOnOff
        Next i
    End Sub

    Public Sub SetCalOnOffArray()
        For i As Integer = 1 To Me.Count
            m_nCalOnOffArray(i - 1) = Me(i).nCalOnOff
        Next i
    End Sub

    Public Sub SetCheckOnOffArray()
        For i As Integer = 1 To Me.Count
            m_nCheckOnOffArray(i - 1) = Me(i).nCheckOnOff
        Next i
    End Sub

    ''' <summary>
    ''' Adds up the flag values, starting from the function's implicit 0; when the flags hold only 0
    ''' or 1, this is the number of channels switched on, so flags 1,0,1 give 2.
    ''' </summary>
    Public Function GetCount_OnOff() As Integer
        For Each c As clsDraChCond In GetValueList()
            GetCount_OnOff += c.nOnOff
        Next c
    End Function

    Public Function GetCount_DTrgOnOff() As Integer
        For Each c As clsDraChCond In GetValueList()
            GetCount_DTrgOnOff += c.nDTrgOnOff
        Next c
    End Function

    ' Ver.2.00 for Igor 2.00
    Public Function GetCount_UpperOnOff() As Integer
        For Each c As clsDraChCond In GetValueList()
            GetCount_UpperOnOff += c.nUpperOnOff
        Next c
    End Function

    ' Ver.2.00 for Igor 2.00
    Public Function GetCount_LowerOnOff() As Integer
        For Each c As clsDraChCond In GetValueList()
            GetCount_LowerOnOff += c.nLowerOnOff
        Next c
    End Function

    Public Function GetCount_BalOnOff() As Integer
        For Each c As clsDraChCond In GetValueList()
            GetCount_BalOnOff += c.nBalOnOff
        Next c
    End Function

Public Function GetCount_CheckOnOff() As Integer
        For Each c As clsDraChCond In GetValueList()
            GetCount_CheckOnOff += c.nCheckOnOff
        Next c
    End Function

    Public Function GetCount_CalOnOff() As Integer
        For Each c As clsDraChCond In GetValueList()
            GetCount_CalOnOff += c.nCalOnOff
        Next c
    End Function

    ''' <summary>
    ''' A single clsDraTrgLevelSet instance serves every channel, turning each channel's trigger
    ''' level, trigger type number, coefficients A and B, and nBvNum into the value stored in
    ''' nDTrgLevelDra.
    ''' </summary>
    Public Sub SetDTrgLevelDra()
        Dim c As New clsDraTrgLevelSet
        For Each ch As clsDraChCond In GetValueList()
            ch.nDTrgLevelDra = c.GetDraTrgLevelSet(ch.sngDTrgLevel, ch.nDTrgTypeNum, ch.sngCoeffA, ch.sngCoeffB, ch.nBvNum)
        Next ch
        c = Nothing
    End Sub

    ''' <summary>
    ''' The upper-level helper converts both the upper and the lower level, so both use the
    ''' channel's same coefficients and nBvNum.
    ''' </summary>
    Public Sub SetUpperLevelDra()
        Dim c As New clsDraUpperLevelSet
        For Each ch As clsDraChCond In GetValueList()
            ch.nUpperLevelDra = c.GetDraUpperLevelSet(ch.sngUpperLevel, ch.sngCoeffA, ch.sngCoeffB, ch.nBvNum)
            ch.nLowerLevelDra = c.GetDraUpperLevelSet(ch.sngLowerLevel, ch.sngCoeffA, ch.sngCoeffB, ch.nBvNum)
        Next ch
        c = Nothing
    End Sub

    ''' <summary>
    ''' Writes the same shortARM value to every channel, in key order.
    ''' </summary>
    Public Sub SetAlarmCancel(ByVal shortARM As Short)
        For Each c As clsDraChCond In GetValueList()
            c.shortARM = shortARM
        Next c
    End Sub
#End Region


End Class
