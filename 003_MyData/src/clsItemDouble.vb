' Holds a column of Double values, using a hole marker for empty positions, and caches a maximum
' and a minimum. The max and min are found by linear scans that skip holes. The results and their
' indexes are kept in fields, and a flag in the base class marks them valid. Each method that
' writes data clears that flag, so the next GetMaxMin call rescans. SetInit sizes or grows storage
' and fills new slots with the hole marker, while the arithmetic methods apply a scalar, or an
' array element by element, to the stored values.
Imports System.Math

Public Class clsItemDouble
    Inherits clsItem

    ''' <summary>
    ''' Results of the last scan, meaningful only while m_blnMaxMin is True.
    ''' </summary>
    Protected m_dblMax As Double
    Protected m_dblMin As Double

    ''' <summary>
    ''' Starting values for the scans. A datum counts only if it beats them, so a min default below
    ''' every datum makes GetMinValue report index -1 and return the default itself.
    ''' </summary>
    Protected m_dblMaxDefault As Double
    Protected m_dblMinDefault As Double
    Protected m_dblHoleData As Double = -1.0E+308

    Protected m_Dat() As Double

    Public Sub New()
        MyBase.New()
        m_nItemType = EnumItemType.iTypeDouble
        ResetMaxDefault()
        ResetMinDefault()
    End Sub

    ''' <summary>
    ''' Scans the view range held by the base class and marks the cache valid.
    ''' </summary>
    Protected Friend Overrides Sub SetMaxMin()
        Call GetMaxValue(m_nMaxIndex, m_dblMax, m_nViewStartPoint, m_nViewEndPoint)
        Call GetMinValue(m_nMinIndex, m_dblMin, m_nViewStartPoint, m_nViewEndPoint)
        m_blnMaxMin = True
    End Sub

    Protected Friend Overrides Sub GetMaxMin(ByRef dblMax As Double, ByRef dblMin As Double, ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer)
        If m_blnMaxMin = True Then
            dblMax = m_dblMax
            dblMin = m_dblMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
        Else
            Call GetMaxValue(m_nMaxIndex, m_dblMax, m_nViewStartPoint, m_nViewEndPoint)
            Call GetMinValue(m_nMinIndex, m_dblMin, m_nViewStartPoint, m_nViewEndPoint)

            dblMax = m_dblMax
            dblMin = m_dblMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
            m_blnMaxMin = True
        End If
    End Sub

    ''' <summary>
    ''' When the cache is valid, the stored results are returned and nIndexF/nIndexL are not
    ''' consulted. A fresh scan covers nIndexF through nIndexL inclusive, and its result then serves
    ''' later calls of either overload until the data changes.
    ''' </summary>
    Protected Friend Overrides Sub GetMaxMin(ByRef dblMax As Double, ByRef dblMin As Double, ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer, nIndexF As Integer, nIndexL As Integer)
        If m_blnMaxMin = True Then
            dblMax = m_dblMax
            dblMin = m_dblMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
        Else
            Call GetMaxValue(m_nMaxIndex, m_dblMax, nIndexF, nIndexL)
            Call GetMinValue(m_nMinIndex, m_dblMin, nIndexF, nIndexL)

            dblMax = m_dblMax
            dblMin = m_dblMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
            m_blnMaxMin = True
        End If
    End Sub

    ''' <summary>
    ''' Worked example: values 3, hole, 7, 7 with the default Double.MinValue give a max of 7 at
    ''' index 2. The index moves only on a strictly greater value, so the first of equal maxima
    ''' wins. If no value exceeds the start value, nIndex stays -1. Both bounds are inclusive and
    ''' must lie inside the array.
    ''' </summary>
    Protected Sub GetMaxValue(ByRef nIndex As Integer, ByRef dblMax As Double, ByVal nIndexF As Integer, ByVal nIndexL As Integer)
        Dim ii As Integer

        nIndex = -1

        dblMax = m_dblMaxDefault
        For ii = nIndexF To nIndexL
            If m_Dat(ii) <> m_dblHoleData Then
                If m_Dat(ii) > dblMax Then nIndex = ii
                dblMax = Math.Max(dblMax, m_Dat(ii))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Mirrors GetMaxValue: only strictly smaller values move the index, so ties keep the earliest
    ''' position.
    ''' </summary>
    Protected Sub GetMinValue(ByRef nIndex As Integer, ByRef dblMin As Double, ByVal nIndexF As Integer, ByVal nIndexL As Integer)
        Dim ii As Integer

        nIndex = -1

        dblMin = m_dblMinDefault
        For ii = nIndexF To nIndexL
            If m_Dat(ii) <> m_dblHoleData Then
                If m_Dat(ii) < dblMin Then nIndex = ii
                dblMin = Math.Min(dblMin, m_Dat(ii))
            End If
        Next
    End Sub

    Protected Friend Overrides Sub SetMaxDefault(dblMaxDefault As Double)
        m_dblMaxDefault = dblMaxDefault
    End Sub

    Protected Friend Overrides Sub SetMinDefault(dblMinDefault As Double)
        m_dblMinDefault = dblMinDefault
    End Sub

    ''' <summary>
    ''' With Double.MinValue as the max default, any non-hole value can become the maximum.
    ''' ResetMinDefault uses Double.MaxValue the same way.
    ''' </summary>
    Protected Friend Overrides Sub ResetMaxDefault()
        m_dblMaxDefault = Double.MinValue
    End Sub

    Protected Friend Overrides Sub ResetMinDefault()
        m_dblMinDefault = Double.MaxValue
    End Sub

    ''' <summary>
    ''' The caller's array becomes the storage itself, so edits made to it from outside do not clear
    ''' the cache flag. The flag is cleared only here.
    ''' </summary>
    Protected Friend Overrides Sub SetDataArray(ByRef dblPara() As Double)
        m_Dat = dblPara
        m_nNumOfData = m_Dat.Length

        m_blnMaxMin = False
    End Sub

    Protected Friend Overrides Sub GetDataArray(ByRef dblPara() As Double)
        dblPara = m_Dat
    End Sub

    ''' <summary>
    ''' Adds dblPara element by element over the stored array's length, holes included. If dblPara
    ''' is shorter, the exception is caught and -1 returned, and the elements before that point stay
    ''' added.
    ''' </summary>
    Protected Friend Overrides Function AddDataArray(ByRef dblPara() As Double) As Integer
        Dim ii As Integer

        m_blnMaxMin = False

        Try
            For ii = 0 To m_Dat.Length - 1
                m_Dat(ii) += dblPara(ii)
            Next

            m_blnMaxMin = False
            Return (0)
        Catch
            Return (-1)
        End Try
    End Function

    Protected Friend Overrides Function DivDataArray(dblPara As Double) As Integer
        Dim ii As Integer

        m_blnMaxMin = False

        Try
            For ii = 0 To m_Dat.Length - 1
                ' Division by zero does not throw for Double. Values become infinity or NaN and 0
                ' is returned. Missing positions keep the marker.
                If m_Dat(ii) <> m_dblHoleData Then m_Dat(ii) /= dblPara
            Next

            m_blnMaxMin = False
            Return (0)
        Catch
            Return (-1)
        End Try
    End Function

    Protected Friend Overrides Function TimesDataArray(dblPara As Double) As Integer
        Dim ii As Integer

        m_blnMaxMin = False

        Try
            ' Holes are skipped so the marker keeps its exact value after scaling.
            For ii = 0 To m_Dat.Length - 1
                If m_Dat(ii) <> m_dblHoleData Then m_Dat(ii) *= dblPara
            Next

            m_blnMaxMin = False
            Return (0)
        Catch
            Return (-1)
        End Try
    End Function

    Protected Friend Overrides Sub SetValue(nIndex As Integer, nPara As Integer)
        Try
            m_Dat(nIndex) = nPara
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    Protected Friend Overrides Sub SetValue(nIndex As Integer, sngPara As Single)
        Try
            m_Dat(nIndex) = sngPara
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    Protected Friend Overrides Sub SetValue(nIndex As Integer, dblPara As Double)
        m_Dat(nIndex) = dblPara
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' Text that Double.Parse rejects is stored as 0.
    ''' </summary>
    Protected Friend Overrides Sub SetValue(nIndex As Integer, sPara As String)
        Try
            m_Dat(nIndex) = Double.Parse(sPara)
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    Protected Friend Overrides Sub SetValue(nIndex As Integer, shortPara As Short)
        Try
            m_Dat(nIndex) = shortPara
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' Narrowing rounds to the nearest even number: 2.5 gives 2 and 3.5 gives 4. Values outside the
    ''' Integer range, the default hole marker among them, overflow and come back as 0.
    ''' </summary>
    Protected Friend Overrides Sub GetValue(nIndex As Integer, ByRef nPara As Integer)
        Try
            nPara = m_Dat(nIndex)
        Catch
            nPara = 0
        End Try
    End Sub

    ''' <summary>
    ''' A Double beyond the Single range becomes infinity without an exception, so the default hole
    ''' marker reads as negative infinity.
    ''' </summary>
    Protected Friend Overrides Sub GetValue(nIndex As Integer, ByRef sngPara As Single)
        Try
            sngPara = m_Dat(nIndex)
        Catch
            sngPara = 0.0
        End Try
    End Sub

    Protected Friend Overrides Sub GetValue(nIndex As Integer, ByRef dblPara As Double)
        dblPara = m_Dat(nIndex)
    End Sub

    Protected Friend Overrides Sub GetValue(nIndex As Integer, ByRef sPara As String)
        Try
            sPara = m_Dat(nIndex).ToString()
        Catch
            sPara = String.Empty
        End Try
    End Sub

    Protected Friend Overrides Sub GetValue(nIndex As Integer, ByRef shortPara As Short)
        Try
            shortPara = m_Dat(nIndex)
        Catch
            shortPara = 0
        End Try
    End Sub

    ''' <summary>
    ''' An empty m_sFormat falls back to the plain ToString. A format that ToString rejects ends in
    ''' the catch and yields an empty string.
    ''' </summary>
    Protected Sub GetValueWithFormat(nIndex As Integer, ByRef sPara As String)
        Try
            If m_sFormat = String.Empty Then
                sPara = m_Dat(nIndex).ToString()
            Else
                sPara = m_Dat(nIndex).ToString(m_sFormat)
            End If
        Catch
            sPara = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' Holes and indexes at or past the end give an empty string. A negative index is not checked
    ''' and must not be passed.
    ''' </summary>
    Protected Friend Overrides Function GetValueString(nIndex As Integer) As String
        Dim str As String = String.Empty

        If nIndex < m_Dat.Length Then
            If m_Dat(nIndex) = m_dblHoleData Then
                str = String.Empty
            Else
                Call GetValue(nIndex, str)
            End If
        Else
            str = String.Empty
        End If

        Return (str)
    End Function

    Protected Friend Overrides Function GetValueStringWithFormat(nIndex As Integer) As String
        Dim str As String = String.Empty

        If nIndex < m_Dat.Length Then
            If m_Dat(nIndex) = m_dblHoleData Then
                str = String.Empty
            Else
                Call GetValueWithFormat(nIndex, str)
            End If
        Else
            str = String.Empty
        End If

        Return (str)
    End Function

    ''' <summary>
    ''' The early exit needs the array to be strictly longer than n. So n = 1000 with an existing
    ''' 1000-slot array still grows it to 2000 slots (upper bound 1999). Without preserve, the array
    ''' is exactly n long.
    ''' </summary>
    Protected Friend Overrides Sub SetInit(n As Integer, blnPreserve As Boolean)
        Dim ii As Integer

        m_nNumOfData = n

        If blnPreserve = True AndAlso (Not m_Dat Is Nothing) Then
            If m_Dat.Length > n Then Exit Sub
            Dim nLast As Integer = ((n \ 1000) + 1) * 1000 - 1
            Dim nFirstAdd As Integer = m_Dat.Length
            ReDim Preserve m_Dat(nLast)
            For ii = nFirstAdd To nLast
                m_Dat(ii) = m_dblHoleData
            Next
        Else
            ReDim m_Dat(n - 1)
            For ii = 0 To n - 1
                m_Dat(ii) = m_dblHoleData
            Next
        End If

        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' Changing the marker does not rewrite slots that already hold the old one, so it should be
    ''' set before SetInit fills storage.
    ''' </summary>
    Protected Friend Property dblHoleData As Double
        Get
            Return m_dblHoleData
        End Get
        Set(value As Double)
            m_dblHoleData = value
        End Set
    End Property

End Class
