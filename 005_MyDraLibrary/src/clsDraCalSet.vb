' Converts between a channel's physical calibration value and the number set on the DRA, and from
' that number to a value for the built-in calibration source. Overloads that take a BV or range
' number look it up through a clsConstDra instance created in the constructor and then call the
' overload that takes Single values. Each calculating overload catches any exception and returns
' Single.PositiveInfinity instead of throwing.
Option Explicit On
Option Strict On

Public Class clsDraCalSet
    Implements IDisposable 'ｲﾝﾀｰﾌｪｰｽの宣言

    Protected m_blnDisposed As Boolean

    Private m_cConst As clsConstDra

    '解放処理
    Public Sub Dispose() Implements IDisposable.Dispose

        ' A second Dispose call does nothing; the first one only drops m_cConst and sets the flag.
        If m_blnDisposed = False Then

            '-----------------

            m_cConst = Nothing

            '-----------------

            m_blnDisposed = True
            'デストラクタの呼び出し抑制
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Public Sub New()
        MyBase.New()

        m_blnDisposed = False

        m_cConst = New clsConstDra

    End Sub

    ''' <summary>
    ''' Reads sngCal, sngCoeffA and the calibration BV for nBvNum from the channel condition.
    ''' </summary>
    Public Function GetDraCalSet(ByVal c As clsDraChCond) As Single
        Return GetDraCalSet( _
        c.sngCal, _
        c.sngCoeffA, _
        m_cConst.GetBv_ForCal(c.nBvNum))

    End Function

    Public Function GetDraCalSet(ByVal sngCalPhysic As Single, _
    ByVal sngCoeffA As Single, ByVal nBvNum As Integer) _
    As Single

        Return GetDraCalSet( _
        sngCalPhysic, _
        sngCoeffA, _
        m_cConst.GetBv_ForCal(nBvNum))

    End Function

    ''' <summary>
    ''' Computes sngCalPhysic * sngBv / (2 * sngCoeffA), rounds it to a whole number, replaces its
    ''' last digit with 0 and caps the result at 10000. For example, 12.347, 0.01 and 2 give 1234.7,
    ''' then "1235", then 1230.
    ''' </summary>
    Public Function GetDraCalSet(ByVal sngCalPhysic As Single, _
    ByVal sngCoeffA As Single, ByVal sngBv As Single) _
    As Single
        Try
            'DRA本体にセットする値を計算する
            Dim sngCalDraSet As Single
            'DRA本体にセットする値
            sngCalDraSet = sngCalPhysic / sngCoeffA
            sngCalDraSet = sngCalDraSet / (2.0F / sngBv)

            '有効数字4桁に丸める．DRA100の仕様
            '四捨五入
            Dim sCalDraSetRound As String = sngCalDraSet.ToString("0")
            ' Zeroing the units digit means a one-digit result such as "7" becomes 0.
            sCalDraSetRound = sCalDraSetRound.Substring(0, sCalDraSetRound.Length - 1) + "0"
            sngCalDraSet = Single.Parse(sCalDraSetRound)

            '最大値を超える場合は最大値に合わせる
            If sngCalDraSet > 10000.0F Then
                sngCalDraSet = 10000.0F
            End If

            Return sngCalDraSet

        Catch ex As Exception
            Return Single.PositiveInfinity

        End Try
    End Function

    Public Function GetCalValue(ByVal sngCalDraSet As Single, _
    ByVal sngCoeffA As Single, ByVal nBvNum As Integer) _
    As Single

        Return GetCalValue( _
        sngCalDraSet, _
        sngCoeffA, _
        m_cConst.GetBv_ForCal(nBvNum))

    End Function

    ''' <summary>
    ''' Reverses the scaling without undoing the rounding: sngCoeffA * sngCalDraSet * 2 / sngBv, so
    ''' 1230, 0.01 and 2 give 12.3.
    ''' </summary>
    Public Function GetCalValue(ByVal sngCalDraSet As Single, _
    ByVal sngCoeffA As Single, ByVal sngBv As Single) _
    As Single
        Try
            'CALセットの値から物理値を計算する
            Dim sngCalPhysic As Single
            'DRA本体にセットした値を逆変換してCALセットに書く
            sngCalPhysic = sngCoeffA * sngCalDraSet
            sngCalPhysic = sngCalPhysic * (2.0F / sngBv)

            Return sngCalPhysic

        Catch ex As Exception
            Return Single.PositiveInfinity

        End Try
    End Function


    Public Function GetDraCalVoltFromDraCalSet(ByVal sngCalDraSet As Single, _
    ByVal nRangeNum As Integer) _
    As Single

        Return GetDraCalVoltFromDraCalSet( _
        sngCalDraSet, _
        m_cConst.GetRange(nRangeNum))

    End Function

    ''' <summary>
    ''' Reduces to sngCalDraSet / sngRange; for example, 1230 with a range of 10 gives 1.23 * 100 =
    ''' 123.
    ''' </summary>
    Public Function GetDraCalVoltFromDraCalSet(ByVal sngCalDraSet As Single, _
    ByVal sngRange As Single) _
    As Single
        Try
            'CALセットの値からDRAに内蔵している標準信号発生器で
            '発生させた電圧を出すための値No.を計算する
            Dim sngCalDraCalVoltSet As Single

            'SDRAに内蔵している標準信号源の電圧値[V]を変換する
            '多分シャント抵抗の読みから計算しているので小数点以下4桁程度出る
            sngCalDraCalVoltSet = sngCalDraSet / 1000.0F
            sngCalDraCalVoltSet = sngCalDraCalVoltSet * (1000.0F / sngRange)

            Return sngCalDraCalVoltSet

        Catch ex As Exception
            Return Single.PositiveInfinity

        End Try

    End Function


End Class
