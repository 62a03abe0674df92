Imports System.Math

''' <summary>
''' Column of Short values. Unset points hold m_shortHoleData; the max/min scan skips them and they
''' show as empty text.
''' </summary>
Public Class clsItemShort
    Inherits clsItem

    ''' <summary>
    ''' m_shortMax, m_shortMin, m_nMaxIndex and m_nMinIndex hold the last scan's results. They are
    ''' trusted only while m_blnMaxMin is True, and every method here that changes m_Dat sets that
    ''' flag to False.
    ''' </summary>
    Protected m_shortMax As Short
    Protected m_shortMin As Short

    ''' <summary>
    ''' The constructor starts these at -32768 and 32767 through ResetMaxDefault and
    ''' ResetMinDefault, and SetMaxDefault and SetMinDefault overwrite them.
    ''' </summary>
    Protected m_shortMaxDefault As Short
    Protected m_shortMinDefault As Short
    ''' <summary>
    ''' Equals Short.MinValue, so a real -32768 cannot be told apart from an unset point.
    ''' </summary>
    Protected m_shortHoleData As Short = -32768

    ''' <summary>
    ''' SetDataArray keeps the caller's array reference, not a copy, and GetDataArray hands back
    ''' that same reference, so writes made through either side change this column.
    ''' </summary>
    Protected m_Dat() As Short

    ''' <summary>
    ''' m_Dat stays Nothing until SetInit or SetDataArray supplies it.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_nItemType = EnumItemType.iTypeShort
        ResetMaxDefault()
        ResetMinDefault()
    End Sub

    ''' <summary>
    ''' This scans the view range m_nViewStartPoint to m_nViewEndPoint every time, even when the
    ''' cache is already valid, and then marks the cache valid.
    ''' </summary>
    Protected Friend Overrides Sub SetMaxMin()
        Call GetMaxValue(m_nMaxIndex, m_shortMax, m_nViewStartPoint, m_nViewEndPoint)
        Call GetMinValue(m_nMinIndex, m_shortMin, m_nViewStartPoint, m_nViewEndPoint)
        m_blnMaxMin = True
    End Sub

    ''' <summary>
    ''' When the cache is valid, its values are returned as they are. The flag does not record which
    ''' range produced them, so results from SetMaxMin or from the ranged overload come back
    ''' unchanged.
    ''' </summary>
    Protected Friend Overrides Sub GetMaxMin(ByRef shortMax As Short, ByRef shortMin As Short, ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer)
        If m_blnMaxMin = True Then
            shortMax = m_shortMax
            shortMin = m_shortMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
        Else
            Call GetMaxValue(m_nMaxIndex, m_shortMax, m_nViewStartPoint, m_nViewEndPoint)
            Call GetMinValue(m_nMinIndex, m_shortMin, m_nViewStartPoint, m_nViewEndPoint)

            shortMax = m_shortMax
            shortMin = m_shortMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
            m_blnMaxMin = True
        End If
    End Sub

    ''' <summary>
    ''' A new scan over nIndexF to nIndexL happens only when the cache is invalid; otherwise the
    ''' cached values are returned whatever range is passed.
    ''' </summary>
    Protected Friend Overrides Sub GetMaxMin(ByRef shortMax As Short, ByRef shortMin As Short, ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer, nIndexF As Integer, nIndexL As Integer)
        If m_blnMaxMin = True Then
            shortMax = m_shortMax
            shortMin = m_shortMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
        Else
            Call GetMaxValue(m_nMaxIndex, m_shortMax, nIndexF, nIndexL)
            Call GetMinValue(m_nMinIndex, m_shortMin, nIndexF, nIndexL)

            shortMax = m_shortMax
            shortMin = m_shortMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
            m_blnMaxMin = True
        End If
    End Sub

    ''' <summary>
    ''' Both bounds are inclusive, and nIndexL must be below m_Dat.Length. For data {5, hole, 9, 9}
    ''' over 0..3, the scan seeds the max with 5 at index 0 and then takes 9 at index 2. The 9 at
    ''' index 3 is not greater, so the result is index 2, the first occurrence.
    ''' </summary>
    Protected Sub GetMaxValue(ByRef nIndex As Integer, ByRef shortMax As Short, ByVal nIndexF As Integer, ByVal nIndexL As Integer)
        Dim ii As Integer

        nIndex = -1

        ' If every point in range is unset, shortMax stays -32768 and nIndex stays -1.
        shortMax = -32768
        For ii = nIndexF To nIndexL
            If m_Dat(ii) <> m_shortHoleData Then
                If nIndex = -1 OrElse m_Dat(ii) > shortMax Then
                    shortMax = m_Dat(ii)
                    nIndex = ii
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' This mirrors GetMaxValue: the first non-hole value seeds the minimum, and on ties the
    ''' earlier index wins.
    ''' </summary>
    Protected Sub GetMinValue(ByRef nIndex As Integer, ByRef shortMin As Short, ByVal nIndexF As Integer, ByVal nIndexL As Integer)
        Dim ii As Integer

        nIndex = -1

        ' If every point in range is unset, shortMin stays 32767 and nIndex stays -1.
        shortMin = 32767
        For ii = nIndexF To nIndexL
            If m_Dat(ii) <> m_shortHoleData Then
                If nIndex = -1 OrElse m_Dat(ii) < shortMin Then
                    shortMin = m_Dat(ii)
                    nIndex = ii
                End If
            End If
        Next
    End Sub

    Protected Friend Overrides Sub SetMaxDefault(shortMaxDefault As Short)
        m_shortMaxDefault = shortMaxDefault
    End Sub

    Protected Friend Overrides Sub SetMinDefault(shortMinDefault As Short)
        m_shortMinDefault = shortMinDefault
    End Sub

    Protected Friend Overrides Sub ResetMaxDefault()
        m_shortMaxDefault = -32768
    End Sub

    Protected Friend Overrides Sub ResetMinDefault()
        m_shortMinDefault = 32767
    End Sub

    ''' <summary>
    ''' The data count comes from the array length, and the cache is invalidated because the
    ''' contents are new.
    ''' </summary>
    Protected Friend Overrides Sub SetDataArray(ByRef shortPara() As Short)
        m_Dat = shortPara
        m_nNumOfData = m_Dat.Length

        m_blnMaxMin = False
    End Sub

    Protected Friend Overrides Sub GetDataArray(ByRef shortPara() As Short)
        shortPara = m_Dat
    End Sub

    ''' <summary>
    ''' The loop runs over m_Dat's length, so shortPara must be at least as long. A shorter array
    ''' throws inside the Try and returns -1 after the leading cells have been summed. Hole cells
    ''' are summed like any other: -32768 + 5 stores -32763, which then counts as a real value.
    ''' </summary>
    Protected Friend Overrides Function AddDataArray(ByRef shortPara() As Short) As Integer
        Dim ii As Integer

        ' The flag is cleared before the loop, so a failure partway through still invalidates the
        ' cache over partly summed data.
        m_blnMaxMin = False

        Try
            For ii = 0 To m_Dat.Length - 1
                ' Short addition is overflow-checked: 30000 + 5000 throws and returns -1, and
                ' elements before it stay summed.
                m_Dat(ii) += shortPara(ii)
            Next

            m_blnMaxMin = False
            Return (0)
        Catch
            Return (-1)
        End Try
    End Function

    Protected Friend Overrides Function DivDataArray(shortPara As Short) As Integer
        ' Division and multiplication are not supported for Short and always return -1.
        Return (-1)
    End Function

    Protected Friend Overrides Function TimesDataArray(shortPara As Short) As Integer
        Return (-1)
    End Function

    Protected Friend Overrides Sub SetValue(nIndex As Integer, nPara As Integer)
        Try
            ' Values outside -32768..32767, such as 40000, store 0. nIndex must be in range,
            ' because the fallback writes to the same cell.
            m_Dat(nIndex) = nPara
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    Protected Friend Overrides Sub SetValue(nIndex As Integer, sngPara As Single)
        Try
            ' Rounds to nearest even (2.5 stores 2); out-of-range values store 0.
            m_Dat(nIndex) = sngPara
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' This uses the same conversion as the Single overload: 70000.0 overflows Short and stores 0.
    ''' </summary>
    Protected Friend Overrides Sub SetValue(nIndex As Integer, dblPara As Double)
        Try
            m_Dat(nIndex) = dblPara
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    Protected Friend Overrides Sub SetValue(nIndex As Integer, sPara As String)
        Try
            ' Short.Parse accepts only whole numbers under the current culture, so "1.5" stores 0.
            m_Dat(nIndex) = Short.Parse(sPara)
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' There is no Try here, so a bad index throws to the caller. Passing the hole value marks the
    ''' point as unset.
    ''' </summary>
    Protected Friend Overrides Sub SetValue(nIndex As Integer, shortPara As Short)
        m_Dat(nIndex) = shortPara
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' Widening Short to Integer cannot fail, so the Catch runs only for a bad index or a Nothing
    ''' array and yields 0.
    ''' </summary>
    Protected Friend Overrides Sub GetValue(nIndex As Integer, ByRef nPara As Integer)
        Try
            nPara = m_Dat(nIndex)
        Catch
            nPara = 0
        End Try
    End Sub

    Protected Friend Overrides Sub GetValue(nIndex As Integer, ByRef sngPara As Single)
        Try
            sngPara = m_Dat(nIndex)
        Catch
            sngPara = 0.0
        End Try
    End Sub

    Protected Friend Overrides Sub GetValue(nIndex As Integer, ByRef dblPara As Double)
        Try
            dblPara = m_Dat(nIndex)
        Catch
            dblPara = 0
        End Try
    End Sub

    ''' <summary>
    ''' Unlike GetValueString, this returns the hole marker's text, "-32768", for an unset point
    ''' instead of an empty string.
    ''' </summary>
    Protected Friend Overrides Sub GetValue(nIndex As Integer, ByRef sPara As String)
        Try
            sPara = m_Dat(nIndex).ToString()
        Catch
            sPara = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' There is no Try, so out-of-range indexes throw to the caller.
    ''' </summary>
    Protected Friend Overrides Sub GetValue(nIndex As Integer, ByRef shortPara As Short)
        shortPara = m_Dat(nIndex)
    End Sub

    ''' <summary>
    ''' An empty string is returned both for an unset point and for an index at or beyond the array
    ''' end.
    ''' </summary>
    Protected Friend Overrides Function GetValueString(nIndex As Integer) As String
        Dim str As String = String.Empty

        ' Only the upper bound is checked; nIndex must not be negative.
        If nIndex < m_Dat.Length Then
            If m_Dat(nIndex) = m_shortHoleData Then
                str = String.Empty
            Else
                Call GetValue(nIndex, str)
            End If
        Else
            str = String.Empty
        End If

        Return (str)
    End Function

    ''' <summary>
    ''' A Short column has no format of its own, so this gives exactly the GetValueString text.
    ''' </summary>
    Protected Friend Overrides Function GetValueStringWithFormat(nIndex As Integer) As String
        Return (GetValueString(nIndex))
    End Function

    ''' <summary>
    ''' m_nNumOfData is set to n even when the preserve path keeps a longer array, so the count can
    ''' be smaller than m_Dat.Length.
    ''' </summary>
    Protected Friend Overrides Sub SetInit(n As Integer, blnPreserve As Boolean)
        Dim ii As Integer

        m_nNumOfData = n

        If blnPreserve = True AndAlso (Not m_Dat Is Nothing) Then
            ' An array already longer than n is never shrunk. This exit skips the flag reset at
            ' the end, so the cached max and min survive.
            If m_Dat.Length > n Then Exit Sub
            ' Block growth: n = 999 gives 1000 cells, and n = 1000 gives 2000.
            Dim nLast As Integer = ((n \ 1000) + 1) * 1000 - 1
            ' Cells are added only from the old length onward, so existing values keep their
            ' indexes and only the new cells become holes.
            Dim nFirstAdd As Integer = m_Dat.Length
            ReDim Preserve m_Dat(nLast)
            For ii = nFirstAdd To nLast
                m_Dat(ii) = m_shortHoleData
            Next
        Else
            ' Exactly n cells, all set to the hole marker.
            ReDim m_Dat(n - 1)
            ' With n = 0, ReDim m_Dat(-1) makes an empty array and this loop runs zero times.
            For ii = 0 To n - 1
                m_Dat(ii) = m_shortHoleData
            Next
        End If

        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' Changing the marker does not rewrite stored cells or clear the cache. Cells holding the old
    ''' marker become ordinary values, and cells equal to the new marker are skipped as unset.
    ''' </summary>
    Public Property shortHoleData As Short
        Get
            Return m_shortHoleData
        End Get
        Set(value As Short)
            m_shortHoleData = value
        End Set
    End Property

End Class
