' Converts a physical trigger level into an integer setting code and writes back, through the
' ByRef argument, the physical level that code actually represents. The public overloads take
' either a range index, turned into a range value by clsConstDra, or the range value itself, then
' choose a formula by trigger type. Type 0 only scales, and types 1 and 2 also subtract offset B
' first. Both formulas compute code = level / A / (2 / Bv), clamp it to ±32767 and rebuild the
' level from the code.
Option Strict On
Option Explicit On

Public Class clsDraTrgLevelSet
    Implements IDisposable
#Region " IDisposable Support "
    ' 重複する呼び出しを検出するには

    Protected m_blnDisposed As Boolean = False

#Region " IDisposable Support "

    Public Sub Dispose() Implements IDisposable.Dispose

        ' The flag makes a second Dispose call do nothing.
        If Me.m_blnDisposed = False Then
            'ここに解放処理を記述
            Me.m_cConst = Nothing

            Me.m_blnDisposed = True

            GC.SuppressFinalize(Me)
        End If

    End Sub
#End Region

#End Region
    Private m_cConst As clsConstDra             '定数集クラス

    Private m_nUpperLimit As Integer = 32767    'TL設定上限値

    Public Sub New()
        m_cConst = New clsConstDra()
    End Sub

#Region " 公開メソッド "
    Public Function GetDraTrgLevelSet(ByRef sngTrgLevelPhysic As Single, ByVal nDataTrgType As Integer, _
                                       ByVal sngCoeffA As Single, ByVal sngCoeffB As Single, ByVal nBvNum As Integer) As Integer
        ' The value clsConstDra returns for nBvNum is passed on as sngBv, so the Single overload
        ' below does the conversion.
        GetDraTrgLevelSet = GetDraTrgLevelSet(sngTrgLevelPhysic, nDataTrgType, sngCoeffA, sngCoeffB, m_cConst.GetBv_ForTrgLevel(nBvNum))
    End Function

    Public Function GetDraTrgLevelSet(ByRef sngTrgLevelPhysic As Single, ByVal nDataTrgType As Integer, _
                                       ByVal sngCoeffA As Single, ByVal sngCoeffB As Single, ByVal sngBv As Single) As Integer

        ' A trigger type other than 0, 1 or 2 matches no case, so the function returns 0 and the
        ' level is left unchanged.
        Select Case nDataTrgType
            Case 0  'DataTrgType.Absolute
                Return GetDraTrgLevelSet(sngTrgLevelPhysic, sngCoeffA, sngBv)
            Case 1  'DataTrgType.Region1Between_Triangle
                Return GetDraTrgLevelSet(sngTrgLevelPhysic, sngCoeffA, sngCoeffB, sngBv)
            Case 2  'DataTrgType.Region2OutSide_Quadrangle
                Return GetDraTrgLevelSet(sngTrgLevelPhysic, sngCoeffA, sngCoeffB, sngBv)
        End Select

    End Function

    Private Function GetDraTrgLevelSet(ByRef sngTrgLevelPhysic As Single, _
                                       ByVal sngCoeffA As Single, ByVal sngBv As Single) As Integer
        Dim nPlusMinus As Integer

        ' The sign is taken from the input so that a level rounding to code 0 still becomes +1 or
        ' -1. An input of exactly 0 gives +1, and 0.05 with A 1 and Bv 10 scales to 0.25, becomes
        ' 1, and is written back as 0.2.
        If sngTrgLevelPhysic < 0 Then
            nPlusMinus = -1
        Else
            nPlusMinus = 1
        End If

        sngTrgLevelPhysic = sngTrgLevelPhysic / sngCoeffA
        sngTrgLevelPhysic = sngTrgLevelPhysic / (2.0F / sngBv)

        Dim nRet As Integer
        ' Example: level 10, A 1, Bv 10 gives 10 / 0.2 = 50. Level 10000 gives 50000, which is
        ' clamped to 32767, and the level written back becomes 6553.4.
        If Math.Abs(sngTrgLevelPhysic) > m_nUpperLimit Then
            nRet = m_nUpperLimit * Math.Sign(sngTrgLevelPhysic)
        Else
            nRet = CInt(sngTrgLevelPhysic)
            If nRet = 0 Then
                nRet = 1 * nPlusMinus
            End If

        End If
        sngTrgLevelPhysic = nRet * sngCoeffA * (2.0F / sngBv)
        Return nRet
    End Function

    Private Function GetDraTrgLevelSet(ByRef sngTrgLevelPhysic As Single, _
                  ByVal sngCoeffA As Single, ByVal sngCoeffB As Single, ByVal sngBv As Single) As Integer

        sngTrgLevelPhysic = sngTrgLevelPhysic - sngCoeffB
        sngTrgLevelPhysic = sngTrgLevelPhysic / sngCoeffA
        sngTrgLevelPhysic = sngTrgLevelPhysic / (2.0F / sngBv)

        Dim nRet As Integer
        ' Unlike the absolute-type formula, a code of 0 is kept here and not forced to ±1.
        If Math.Abs(sngTrgLevelPhysic) > m_nUpperLimit Then
            nRet = m_nUpperLimit * Math.Sign(sngTrgLevelPhysic)
        Else
            nRet = CInt(sngTrgLevelPhysic)
        End If

        sngTrgLevelPhysic = nRet * sngCoeffA * (2.0F / sngBv) + sngCoeffB
        Return nRet
    End Function

#End Region
End Class
