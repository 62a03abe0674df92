' Scales a channel's coefficient A by 2 divided by a BV value, using the trigger-level BV table
' from clsConstDra when given a BV number or a channel condition. All three overloads end in the
' Single form.
Option Explicit On
Option Strict On

Public Class clsDraCoeffSetForBv
    Implements IDisposable 'ｲﾝﾀｰﾌｪｰｽの宣言

    Protected m_blnDisposed As Boolean

    Private m_cConst As clsConstDra

    '解放処理
    Public Sub Dispose() Implements IDisposable.Dispose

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
    ''' c is passed ByRef but only read; it supplies sngCoeffA and nBvNum.
    ''' </summary>
    Public Function DraCoeffSet(ByRef c As clsDraChCond) As Single
        Return DraCoeffSet( _
        c.sngCoeffA, _
        m_cConst.GetBv_ForTrgLevel(c.nBvNum))

    End Function


    Public Function DraCoeffSet(ByVal sngCoeffA As Single, _
    ByVal nBvNum As Integer) As Single

        Return DraCoeffSet( _
        sngCoeffA, _
        m_cConst.GetBv_ForTrgLevel(nBvNum))

    End Function

    ''' <summary>
    ''' For example, sngCoeffA 0.5 with sngBv 4 gives 0.5 * 0.5 = 0.25.
    ''' </summary>
    Public Function DraCoeffSet(ByVal sngCoeffA As Single, _
    ByVal sngBv As Single) _
    As Single

        Return sngCoeffA * (2.0F / sngBv)
    End Function

End Class
