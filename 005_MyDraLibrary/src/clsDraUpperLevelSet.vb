' Converts a physical upper level into an integer setting code using offset B, scale A and range
' value Bv. It clamps the code to -32752..32751 and writes the physical value of that code back
' through the ByRef argument. The public method gets the range value for a range index from
' clsConstDra before the private overload does the conversion.
Option Strict On
Option Explicit On

Public Class clsDraUpperLevelSet
    Implements IDisposable
#Region " IDisposable Support "
    ' 重複する呼び出しを検出するには

    Protected m_blnDisposed As Boolean = False

#Region " IDisposable Support "

    Public Sub Dispose() Implements IDisposable.Dispose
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

    Private m_nUpperLimit As Integer = 32751    'UL設定上限値
    Private m_nLowerLimit As Integer = -32752   'UL設定下限値

    Public Sub New()
        m_cConst = New clsConstDra()
    End Sub

#Region " 公開メソッド "
    Public Function GetDraUpperLevelSet(ByRef sngUpperLevelPhysic As Single,
                  ByVal sngCoeffA As Single, ByVal sngCoeffB As Single, ByVal nBvNum As Integer) As Integer
        GetDraUpperLevelSet = GetDraUpperLevelSet(sngUpperLevelPhysic, sngCoeffA, sngCoeffB, m_cConst.GetBv_ForTrgLevel(nBvNum))
    End Function

    Private Function GetDraUpperLevelSet(ByRef sngUpperLevelPhysic As Single, _
                  ByVal sngCoeffA As Single, ByVal sngCoeffB As Single, ByVal sngBv As Single) As Integer

        sngUpperLevelPhysic = sngUpperLevelPhysic - sngCoeffB
        sngUpperLevelPhysic = sngUpperLevelPhysic / sngCoeffA
        sngUpperLevelPhysic = sngUpperLevelPhysic / (2.0F / sngBv)

        Dim nRet As Integer
        ' The limits are asymmetric and are checked on each side separately, rather than by
        ' absolute value as for trigger levels.
        If sngUpperLevelPhysic > m_nUpperLimit Then
            nRet = m_nUpperLimit
        ElseIf sngUpperLevelPhysic < m_nLowerLimit Then
            nRet = m_nLowerLimit
        Else
            nRet = CInt(sngUpperLevelPhysic)
        End If

        ' Example: level 5, A 1, B 1, Bv 10 gives (5 - 1) / 0.2 = 20, and 20 * 0.2 + 1 restores 5.
        sngUpperLevelPhysic = nRet * sngCoeffA * (2.0F / sngBv) + sngCoeffB
        Return nRet
    End Function

#End Region

End Class
