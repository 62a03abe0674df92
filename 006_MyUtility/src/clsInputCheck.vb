''' <summary>
''' 入力文字列のチェック。各関数は 0:OK、-1:NG を返し、OKのときだけ変換した値を返す
''' </summary>
Public Class clsInputCheck

    ''' <summary>
    ''' Int32の整数かどうかチェックする
    ''' </summary>
    Public Function Integer32(ByVal s As String, ByRef nValue As Integer) As Integer
        ' Passing the full Int32 range as bounds means only the parse itself can fail.
        Return Integer32(s, nValue, Integer.MinValue, Integer.MaxValue)
    End Function

    ''' <summary>
    ''' nMin～nMaxのInt32の整数かどうかチェックする
    ''' </summary>
    Public Function Integer32(ByVal s As String, ByRef nValue As Integer, ByVal nMin As Integer, ByVal nMax As Integer) As Integer
        Dim n As Integer
        ' Bounds are inclusive, so Integer32("5", n, 1, 5) returns 0 and "6" returns -1; on
        ' failure nValue keeps whatever the caller passed in.
        If Not Integer.TryParse(s, n) OrElse n < nMin OrElse n > nMax Then Return -1
        nValue = n
        Return 0
    End Function

    ''' <summary>
    ''' Single型の実数かどうかチェックする
    ''' </summary>
    Public Function Real(ByVal s As String, ByRef sngValue As Single) As Integer
        ' The widest finite Single range is passed as bounds, so the parse decides the result.
        Return Real(s, sngValue, Single.MinValue, Single.MaxValue)
    End Function

    ''' <summary>
    ''' sngMin～sngMaxのSingle型の実数かどうかチェックする
    ''' </summary>
    Public Function Real(ByVal s As String, ByRef sngValue As Single, ByVal sngMin As Single, ByVal sngMax As Single) As Integer
        Dim sng As Single
        ' Inclusive bounds; sngValue is written only when both the parse and the range test pass.
        If Not Single.TryParse(s, sng) OrElse sng < sngMin OrElse sng > sngMax Then Return -1
        sngValue = sng
        Return 0
    End Function

    ''' <summary>
    ''' decMin～decMaxのDecimal型の実数かどうかチェックする
    ''' </summary>
    Public Function Real(ByVal s As String, ByRef decValue As Decimal, ByVal decMin As Decimal, ByVal decMax As Decimal) As Integer
        Dim dec As Decimal
        ' Same pattern for Decimal, whose parse keeps more digits than Single, so exact bounds
        ' such as 0.1 compare without rounding.
        If Not Decimal.TryParse(s, dec) OrElse dec < decMin OrElse dec > decMax Then Return -1
        decValue = dec
        Return 0
    End Function

    ''' <summary>
    ''' 係数のチェック：絶対値がsngNear～sngFarの実数(0は不可)
    ''' </summary>
    Public Function RealCoeff(ByVal s As String, ByRef sngValue As Single, ByVal sngNear As Single, ByVal sngFar As Single) As Integer
        Dim sng As Single
        ' The value must lie within ±sngFar and its size must reach sngNear: with sngNear 0.001
        ' and sngFar 1000, "-2" passes, "-0.0005" fails, and "0" fails whenever sngNear is
        ' positive.
        If Real(s, sng, -sngFar, sngFar) <> 0 OrElse Math.Abs(sng) < sngNear Then Return -1
        sngValue = sng
        Return 0
    End Function

    ''' <summary>
    ''' オプション値のチェック：0、または絶対値がsngNear～sngFarの実数
    ''' </summary>
    Public Function RealOption(ByVal s As String, ByRef sngValue As Single, ByVal sngNear As Single, ByVal sngFar As Single) As Integer
        Dim sng As Single
        ' Zero skips the sngNear test: with sngNear 0.001, "0" returns 0 but "0.0005" returns -1.
        If Real(s, sng, -sngFar, sngFar) <> 0 OrElse (sng <> 0 AndAlso Math.Abs(sng) < sngNear) Then Return -1
        sngValue = sng
        Return 0
    End Function

    ''' <summary>
    ''' 文字列かどうかチェックする(制御文字を含まない)
    ''' </summary>
    Public Function IsString(ByVal s As String, ByRef sValue As String) As Integer
        ' Any non-zero result from clsUtility.IsStrings counts as failure; sValue is set only when
        ' it returns 0.
        If New clsUtility().IsStrings(s) <> 0 Then Return -1
        sValue = s
        Return 0
    End Function

End Class
