''' <summary>
''' Rounds a maximum up to a tidy axis top and tick step, and returns both through ByRef arguments;
''' Dispose only sets a flag and stops finalization.
''' </summary>
Public Class xclsOptinalScaleSet
    Implements IDisposable

#Region "Dispose Code"
    ''' <summary>
    ''' Repeated Dispose calls do nothing once this is set.
    ''' </summary>
    Protected m_blnDisposed As Boolean = False
    Public Sub Dispose() Implements IDisposable.Dispose
        If m_blnDisposed = False Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Max is the smallest k*10^i (k 2 to 10, i -5 up to the Single range) above sngMaxValue; 37 gives 40 with step
    ''' 5, and exactly 40 gives 50.
    ''' </summary>
    Public Sub GetMaxDiv(sngMaxValue As Single, ByRef sngMax As Single, ByRef sngStep As Single)
        Const clngMIN As Integer = -5
        Dim i As Integer
        Dim sngValue As Single
        ' Exponents run up to the largest power of ten a Single can hold.
        For i = clngMIN To CInt(Math.Floor(Math.Log10(Single.MaxValue)))
            sngStep = CSng(10 ^ i)
            sngValue = sngMaxValue
            ' Earlier passes ruled out values below 10^i, so multipliers start at 2; zero,
            ' negatives and values under 2e-5 stop at i = -5 with max 2e-5.
            If sngValue < 2 * sngStep Then
                sngMax = 2 * sngStep
                ' Quarter steps give 8 ticks: 1.5 gives max 2, step 0.25.
                sngStep = sngStep / 4
                Exit Sub
            ElseIf sngValue < 3 * sngStep Then
                sngMax = 3 * sngStep
                ' Half steps give 6 ticks here and 8 in the next branch; 25 gives max 30, step 5.
                sngStep = sngStep / 2
                Exit Sub
            ElseIf sngValue < 4 * sngStep Then
                sngMax = 4 * sngStep
                sngStep = sngStep / 2
                Exit Sub
            ElseIf sngValue < 5 * sngStep Then
                ' From here the step stays 10^i, giving 5 to 10 ticks.
                sngMax = 5 * sngStep
                Exit Sub
            ElseIf sngValue < 6 * sngStep Then
                sngMax = 6 * sngStep
                Exit Sub
            ElseIf sngValue < 7 * sngStep Then
                sngMax = 7 * sngStep
                Exit Sub
            ElseIf sngValue < 8 * sngStep Then
                sngMax = 8 * sngStep
                Exit Sub
            ElseIf sngValue < 9 * sngStep Then
                sngMax = 9 * sngStep
                Exit Sub
            ElseIf sngValue < 10 * sngStep Then
                sngMax = 10 * sngStep
                Exit Sub
            End If
        Next
        ' Reached only when no comparison holds, as for NaN or infinity, so sngMax keeps its
        ' passed-in value.
        Exit Sub
    End Sub

End Class
