' Works out axis scales. clsAutoScale turns a data range plus either a division count or a step
' size into a scale minimum, maximum and tick step. When divisions are given, the step is rounded
' up to 1, 2, 3, 4, 5 or 10 times a power of ten. XY_GetScale is the entry point; it calls
' XY_GetStep, which reads the mantissa digits through GetValue_PointToE. clsExplanatoryNote
' bundles an index, a position, a size, a label and a line, and clsExplanatoryNoteCollection keeps
' notes sorted by zero-padded numeric keys.
Imports System.Math

Public Class clsAutoScale
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False
    Public Sub New()

    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub

    '=========================================
    '指定最数値から目盛間隔を求めます
    '=========================================
    Private Function XY_GetStep(ByVal nDiv As Integer, ByVal sngMax As Single, ByVal sngMin As Single) As Single
        ' Divides the span, taken in either direction, by nDiv. The raw step is then rounded to a
        ' tidy value from its scientific-notation mantissa, using the leading digit and whether
        ' any digits follow it.
        Dim sngStep, sngBufStep As Single
        Dim s, ss As String
        Dim ni As Integer
        Dim idx As Integer

        '目盛間隔の算出
        If (sngMax = sngMin) Or (nDiv <= 0) Then
            ' Equal bounds or no divisions give a raw step of 0. That formats as 0.000000000e+0,
            ' falls to Case Else and comes back as 1.
            sngStep = 0
        ElseIf sngMax > sngMin Then
            sngStep = (sngMax - sngMin) / nDiv
        Else
            sngStep = (sngMin - sngMax) / nDiv
        End If

        ' Ten significant digits in scientific form, so 3.5 becomes 3.500000000e+0. The code below
        ' relies on one leading digit, a point and an e.
        s = sngStep.ToString("0.000000000e+0")

        '整数部と小数点第1位を取得
        ni = GetValue_PointToE(s)

        idx = CInt(s.Substring(0, 1))
        ' Worked example: a span of 35 over 10 divisions gives 3.5, leading digit 3 with a
        ' remainder, so 5.0 is chosen. A span of 30 gives exactly 3.000000000e+0, so ni is 0 and
        ' 3.0 is kept. Digits 6 to 9 always go to 10.
        Select Case idx
            Case 1
                ss = "2.0"
                If ni = 0 Then
                    ss = "1.0"
                End If
            Case 2
                ss = "5.0"
                If ni = 0 Then
                    ss = "2.0"
                End If
            Case 3
                ss = "5.0"
                If ni = 0 Then
                    ss = "3.0"
                End If
            Case 4
                ss = "5.0"
                If ni = 0 Then
                    ss = "4.0"
                End If
            Case 5
                ss = "10.0"
                If ni = 0 Then
                    ss = "5.0"
                End If
            Case 6 To 9
                ss = "10.0"
            Case Else
                ss = "1.0"
        End Select

        ' Reattaches the original exponent, so 5.0 with e-1 parses as 0.5 and 10.0 with e+2 as
        ' 1000.
        ss = ss & s.Substring(s.LastIndexOf("e"c))
        sngBufStep = Single.Parse(ss)

        Return sngBufStep
    End Function
    ''' <summary>
    ''' Returns the digits between the point and the e as an integer, which is 0 exactly when the
    ''' mantissa is whole. A string without that shape yields 1, so XY_GetStep rounds up.
    ''' </summary>
    Private Function GetValue_PointToE(ByVal s As String) As Integer
        Dim idx As Integer = s.IndexOf("."c)
        Dim idxE As Integer = s.LastIndexOf("e"c)
        Dim nRtn As Integer

        Try
            s = s.Substring(idx + 1, idxE - idx - 1)
            nRtn = Integer.Parse(s)
        Catch ex As Exception
            nRtn = 1
        End Try
        Return nRtn
    End Function

    '=========================================
    '指定最数値から目盛情報を求めます
    '=========================================
    Public Function XY_GetScale(ByVal nScaleDivStep As Integer, ByVal blnMax As Boolean, ByVal blnMin As Boolean, ByVal sngDivStep As Single, ByVal sngMax As Single, ByVal sngMin As Single) As clsScale
        ' nScaleDivStep 0 reads sngDivStep as a division count, and 1 reads it as a step size. Any
        ' other value skips both branches and returns 0 for max, min and step. A True blnMax or
        ' blnMin lets that bound be recalculated; False keeps the given value.
        Dim sngBufMin, sngBufMax, sngBufStep As Single
        Dim sngBufMax2, sngBufMin2, sngBufStep2 As Single
        Dim ni As Integer

        Dim cRtn As New clsScale
        Try
            ' Puts the larger value in sngMax and swaps the flags along with the values, so each
            ' flag still governs the bound it was given for.
            If sngMax < sngMin Then
                Dim sngtmp As Single
                Dim blntmp As Boolean

                sngtmp = sngMax
                sngMax = sngMin
                sngMin = sngtmp

                blntmp = blnMax
                blnMax = blnMin
                blnMin = blntmp
            End If

            Select Case nScaleDivStep
                Case 0
                    Select Case blnMax
                        Case True
                            Select Case blnMin
                                Case True
                                    ' CInt rounds halves to even, so 2.5 divisions becomes 2.
                                    ' Fewer than two divisions falls back to 10.
                                    ni = CInt(sngDivStep)
                                    sngBufMax2 = sngMax
                                    If ni <= 0 Or ni = 1 Then
                                        ni = 10
                                    End If

                                    ' Centres ni steps on the midpoint of the range. While the
                                    ' result still ends below sngMax, the upper value fed to
                                    ' XY_GetStep grows by one step, which can raise the tidy step,
                                    ' and the fit is tried again.
                                    Do While True
                                        sngBufStep = XY_GetStep(ni, sngBufMax2, sngMin)
                                        If sngBufStep < 0.00001 Then
                                            sngBufStep = 0.00001
                                        End If
                                        ' Worked example: max 35, min 0 and ten divisions give
                                        ' step 5. Truncate(17.5 / 5) * 5 = 15, and 15 - 25 = -10.
                                        ' -10 is not above 0, so max is -10 + 50 = 40, which
                                        ' covers 35 and ends the loop.
                                        sngBufMin2 = CSng(Truncate((sngBufMax2 + sngMin) / 2 / sngBufStep) * sngBufStep) - (sngBufStep * CSng(Truncate(ni / 2)))
                                        If sngBufMin2 > sngMin Then
                                            sngBufMin2 -= sngBufStep
                                        End If
                                        sngBufMax = sngBufMin2 + (sngBufStep * ni)
                                        If sngBufMax >= sngMax Then
                                            Exit Do
                                        Else
                                            sngBufMax2 += sngBufStep
                                        End If
                                    Loop

                                    ' Without a usable division count, the returned step is the
                                    ' whole span, so the scale has a single interval.
                                    If sngDivStep <= 0 OrElse sngDivStep = 1 Then
                                        sngBufStep = sngBufMax - sngBufMin2
                                    End If

                                Case False
                                    ' Minimum kept, maximum set to min plus ni tidy steps. For
                                    ' example, 0 to 35 in ten divisions gives step 5 and max 50.
                                    ni = CInt(sngDivStep)
                                    If ni <= 0 Then
                                        ni = 1
                                    End If
                                    sngBufStep = XY_GetStep(ni, sngMax, sngMin)
                                    If sngBufStep < 0.00001 Then
                                        sngBufStep = 0.00001
                                    End If
                                    sngBufMax = sngMin + (sngBufStep * ni)
                                    sngBufMin2 = sngMin

                            End Select
                        Case False
                            Select Case blnMin
                                Case True
                                    ' Maximum kept, minimum set to max minus ni tidy steps. For
                                    ' example, 0 to 35 in ten divisions gives min -15.
                                    ni = CInt(sngDivStep)
                                    If ni <= 0 Then
                                        ni = 1
                                    End If
                                    sngBufStep = XY_GetStep(ni, sngMax, sngMin)
                                    If sngBufStep < 0.00001 Then
                                        sngBufStep = 0.00001
                                    End If
                                    sngBufMax = sngMax
                                    sngBufMin2 = sngBufMax - (sngBufStep * ni)

                                Case False
                                    ' Both bounds are kept, and the step is the plain span divided
                                    ' by ni, not a tidy value. Equal bounds get a max one step
                                    ' above min.
                                    ni = CInt(sngDivStep)
                                    If ni <= 0 Then
                                        ni = 1
                                    End If
                                    sngBufMax = sngMax
                                    sngBufMin2 = sngMin
                                    sngBufStep = (sngBufMax - sngBufMin2) / ni
                                    If sngBufStep < 0.00001 Then
                                        sngBufStep = 0.00001
                                    End If
                                    If sngBufMax = sngBufMin2 Then
                                        sngBufMax = sngBufMin2 + sngBufStep
                                    End If
                            End Select
                    End Select

                Case 1
                    Select Case blnMax
                        Case True
                            Select Case blnMin
                                Case True
                                    ' The step is used as given, floored at 0.00001 so the
                                    ' divisions below never divide by zero. Both bounds snap
                                    ' outward to multiples of it.
                                    sngBufStep = sngDivStep
                                    If sngBufStep < 0.00001 Then
                                        sngBufStep = 0.00001
                                    End If

                                    ' Truncate moves toward zero, so a negative min can land above
                                    ' the data and is pushed down one step. For example, min -3,
                                    ' max 17 and step 5 give 0, then -5, and 15, then 20.
                                    ni = CInt(Truncate(sngMin / sngBufStep))
                                    sngBufMin2 = sngBufStep * ni
                                    If sngBufMin2 > sngMin Then
                                        sngBufMin2 -= sngBufStep
                                    End If

                                    ni = CInt(Truncate(sngMax / sngBufStep))
                                    sngBufMax = sngBufStep * ni
                                    If sngBufMax < sngMax Then
                                        sngBufMax = sngBufMax + sngBufStep
                                    End If

                                    If sngBufMax = sngBufMin2 Then
                                        sngBufMax = sngBufMin2 + sngBufStep
                                    End If

                                Case False
                                    sngBufStep = sngDivStep
                                    If sngBufStep < 0.00001 Then
                                        sngBufStep = 0.00001
                                    End If

                                    ' Min kept; max becomes min plus whole steps, raised one step
                                    ' if short. For example, min 3, max 17 and step 5 give 13,
                                    ' then 18.
                                    ni = CInt(Truncate((sngMax - sngMin) / sngBufStep))
                                    sngBufMax = sngMin + (sngBufStep * ni)
                                    If sngBufMax < sngMax Then
                                        sngBufMax = sngBufMax + sngBufStep
                                    End If
                                    sngBufMin2 = sngMin

                                    If sngBufMax = sngBufMin2 Then
                                        sngBufMax = sngBufMin2 + sngBufStep
                                    End If
                            End Select

                        Case False
                            Select Case blnMin
                                Case True
                                    sngBufStep = sngDivStep
                                    If sngBufStep < 0.00001 Then
                                        sngBufStep = 0.00001
                                    End If

                                    sngBufMax = sngMax
                                    ' Mirror image of the previous case: max kept, min lowered in
                                    ' whole steps from it. For example, max 17, min 3 and step 5
                                    ' give 7, then 2.
                                    ni = CInt(Truncate((sngBufMax - sngMin) / sngBufStep))
                                    sngBufMin2 = sngBufMax - (sngBufStep * ni)
                                    If sngBufMin2 > sngMin Then
                                        sngBufMin2 = sngBufMin2 - sngBufStep
                                    End If

                                    If sngBufMax = sngBufMin2 Then
                                        sngBufMax = sngBufMin2 + sngBufStep
                                    End If

                                Case False
                                    sngBufStep = sngDivStep
                                    If sngBufStep < 0.00001 Then
                                        sngBufStep = 0.00001
                                    End If

                                    sngBufMax = sngMax
                                    sngBufMin2 = sngMin

                                    If sngBufMax = sngBufMin2 Then
                                        sngBufMax = sngBufMin2 + sngBufStep
                                    End If
                            End Select
                    End Select
            End Select

            cRtn.sngMax = sngBufMax
            cRtn.sngMin = sngBufMin2
            cRtn.sngStep = sngBufStep
        Catch
            ' Any exception, such as a quotient too large for CInt, returns a fixed scale of
            ' -10000 to 10000 in steps of 1000.
            cRtn.sngMax = 10000
            cRtn.sngMin = -10000
            cRtn.sngStep = 1000
        End Try

        Return cRtn
    End Function
End Class

''' <summary>
''' Holds one note entry. The frame position and size are stored exactly as given, and nIndex stays
''' 0 until assigned.
''' </summary>
Public Class clsExplanatoryNote
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False

    Private m_nIndex As Integer       '表示位置(数字）
    Private m_tLinePosPer As PointF   '表す枠の開始位置(パーセント）
    Private m_tLineSizePer As SizeF   '表す枠の開始大きさ(パーセント）
    Private m_cLabel As New clsLabel  '文字
    Private m_cLine As New clsLine    '枠

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            ' Assigning Nothing to these structures resets them to their empty values. The label
            ' and line are dropped, not disposed.
            m_tLinePosPer = Nothing
            m_tLineSizePer = Nothing
            m_cLine = Nothing
            m_cLabel = Nothing

            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub

    Public Sub New(ByVal tLinePosPer As PointF, ByVal tLineSizePer As SizeF, ByVal cLine As clsLine, ByVal cLabel As clsLabel)
        m_tLinePosPer = tLinePosPer
        m_tLineSizePer = tLineSizePer
        m_cLine = cLine
        m_cLabel = cLabel

    End Sub

    Public Property nIndex() As Integer
        Get
            Return m_nIndex
        End Get
        Set(ByVal Value As Integer)
            m_nIndex = Value
        End Set
    End Property

    Public Property tLinePosPer() As PointF
        Get
            Return m_tLinePosPer
        End Get
        Set(ByVal Value As PointF)
            m_tLinePosPer = Value
        End Set
    End Property

    Public Property tLineSizePer() As SizeF
        Get
            Return m_tLineSizePer
        End Get
        Set(ByVal Value As SizeF)
            m_tLineSizePer = Value
        End Set
    End Property

    Public Property cLabel() As clsLabel
        Get
            Return m_cLabel
        End Get
        Set(ByVal Value As clsLabel)
            m_cLabel = Value
        End Set
    End Property

    Public Property cLine() As clsLine
        Get
            Return m_cLine
        End Get
        Set(ByVal Value As clsLine)
            m_cLine = Value
        End Set
    End Property

End Class

''' <summary>
''' Integer keys pass through GetKey, so string order matches numeric order within five digits.
''' </summary>
Public Class clsExplanatoryNoteCollection
    Implements IDisposable
    Protected m_blnDisposed As Boolean = False
    Dim m_sList As New SortedList

    Public Sub New()
    End Sub


    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_sList = Nothing

            m_blnDisposed = True
            System.GC.SuppressFinalize(Me)
        End If
    End Sub

    'Clear the sorted List
    Public Sub Clear()
        m_sList.Clear()
    End Sub

    'Count of the sorted List
    Public Overloads Function Count() As Integer
        Return m_sList.Count
    End Function

    'Add a Object to the List
    Public Overloads Sub Add(ByVal nKey As Integer, ByVal aFile As clsExplanatoryNote)
        m_sList.Add(GetKey(nKey), aFile)
    End Sub
    Public Overloads Sub Add(ByVal sKey As String, ByVal aFile As clsExplanatoryNote)
        ' String keys share the list with padded integer keys and sort among them. A duplicate key
        ' throws.
        m_sList.Add(sKey, aFile)
    End Sub

    ''' <summary>
    ''' For example, 7 and 12 become 00007 and 00012, so 7 sorts first, as numbers would. Beyond
    ''' 99999 the width grows, and 100000 sorts before 99999.
    ''' </summary>
    Friend Function GetKey(ByVal nKey As Integer) As String
        Return nKey.ToString("00000")
    End Function

    Public Overloads Sub Remove(ByVal Index As Integer)
        If Index <= m_sList.Count - 1 = True AndAlso Index >= 0 = True Then
            m_sList.RemoveAt(Index)
        End If
    End Sub

    ''' <summary>
    ''' Unlike the label collections' indexers, a bad index is not caught, so GetByIndex throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As clsExplanatoryNote
        Get
            Return CType(m_sList.GetByIndex(Index), clsExplanatoryNote)
        End Get
    End Property

    'Return the list
    Public Function GetValueList() As System.Collections.IList
        Return m_sList.GetValueList
    End Function
End Class
