' Holds one column of Single values in m_Dat, with -1.0E+38F as the initial missing marker, and
' overrides the Single-facing members of clsItem. Integer, Double, Short and string input and
' output are converted. An array from SetInit or SetDataArray must exist before any other call.
' Single-value writes and the bulk Add, Div and Times operations clear m_blnMaxMin. SetMaxMin and
' GetMaxMin scan the data with missing cells skipped, cache the extremes and their positions in
' base fields and set the flag. Text comes out two ways: GetValueString uses default formatting,
' GetValueStringWithFormat applies m_sFormat, and both give empty strings for missing cells.
Option Strict On
Option Explicit On

Imports System
Imports System.Math

''' <summary>
''' クラス：内容がシングル型の場合のデータセットの要素
''' </summary>
Public Class clsItemSingle
    Inherits clsItem

    ''' <summary>
    ''' 最大値
    ''' </summary>
    Protected m_sngMax As Single

    ''' <summary>
    ''' 最小値
    ''' </summary>
    Protected m_sngMin As Single

    ''' <summary>
    ''' 最大値の初期値
    ''' </summary>
    Protected m_sngMaxDefault As Single

    ''' <summary>
    ''' 最小値の初期値
    ''' </summary>
    Protected m_sngMinDefault As Single

    ''' <summary>
    ''' 欠測の場合の値
    ''' </summary>
    Protected m_sngHoleData As Single = -1.0E+38F

    ''' <summary>
    ''' データを格納する配列
    ''' </summary>
    Protected m_Dat() As Single

#Region "コンストラクタ/デストラクタ"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        ' Type code 1 marks a Single column. The resets start the scans at Single.MinValue and
        ' Single.MaxValue.
        m_nItemType = 1
        ResetMaxDefault()
        ResetMinDefault()
    End Sub
#End Region

    ''' <summary>
    ''' 最大値と最小値を求める
    ''' </summary>
    Protected Friend Overrides Sub SetMaxMin()
        ' Scans the inclusive view range. With the reset defaults, an end below the start leaves
        ' both indexes at -1 and both values at the missing marker, through the checks at the end
        ' of each scan.
        GetMaxValue(Me.m_nMaxIndex, Me.m_sngMax, Me.m_nViewStartPoint, Me.m_nViewEndPoint)
        GetMinValue(Me.m_nMinIndex, Me.m_sngMin, Me.m_nViewStartPoint, Me.m_nViewEndPoint)
        m_blnMaxMin = True
    End Sub

    ''' <summary>
    ''' 最大値と最小値を取得する
    ''' </summary>
    ''' <param name="sngMax">最大値</param>
    ''' <param name="sngMin">最小値</param>
    ''' <param name="nMaxIndex">最大値の位置</param>
    ''' <param name="nMinIndex">最小値の位置</param>
    Protected Friend Overrides Sub GetMaxMin(ByRef sngMax As Single, ByRef sngMin As Single, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer)
        ' A cached result is returned unchanged, whatever range was used to compute it.
        If m_blnMaxMin Then
            sngMax = m_sngMax
            sngMin = m_sngMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
        Else
            ' Writes into the base cache fields first and then copies them out, so the cache and
            ' the outputs stay identical.
            GetMaxValue(Me.m_nMaxIndex, Me.m_sngMax, Me.m_nViewStartPoint, Me.m_nViewEndPoint)
            GetMinValue(Me.m_nMinIndex, Me.m_sngMin, Me.m_nViewStartPoint, Me.m_nViewEndPoint)
            sngMax = Me.m_sngMax
            sngMin = Me.m_sngMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex

            m_blnMaxMin = True
        End If
    End Sub

    ''' <summary>
    ''' 最大値と最小値を取得する
    ''' </summary>
    ''' <param name="sngMax">最大値</param>
    ''' <param name="sngMin">最小値</param>
    ''' <param name="nMaxIndex">最大値の位置</param>
    ''' <param name="nMinIndex">最小値の位置</param>
    ''' <param name="nIndexF">対象となる最初の位置</param>
    ''' <param name="nIndexL">対象となる最後の位置</param>
    Protected Friend Overrides Sub GetMaxMin(ByRef sngMax As Single, ByRef sngMin As Single, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer, _
                                            ByVal nIndexF As Integer, ByVal nIndexL As Integer)
        ' nIndexF and nIndexL matter only on a cache miss. Once cached, their result is also what
        ' the range-less overloads return until a write clears the flag.
        If m_blnMaxMin Then
            sngMax = m_sngMax
            sngMin = m_sngMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
        Else
            GetMaxValue(Me.m_nMaxIndex, Me.m_sngMax, nIndexF, nIndexL)
            GetMinValue(Me.m_nMinIndex, Me.m_sngMin, nIndexF, nIndexL)
            sngMax = Me.m_sngMax
            sngMin = Me.m_sngMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex

            m_blnMaxMin = True
        End If
    End Sub

    ''' <summary>
    ''' 最大値を求める
    ''' </summary>
    ''' <param name="nIndex">求めた最大値の位置</param>
    ''' <param name="sngMax">求めた最大値</param>
    ''' <param name="nIndexF">対象となる最初の位置</param>
    ''' <param name="nIndexL">対象となる最後の位置</param>
    Protected Sub GetMaxValue(ByRef nIndex As Integer, ByRef sngMax As Single, ByVal nIndexF As Integer, ByVal nIndexL As Integer)
        ' An index of -1 means no non-missing value exceeded the starting default.
        nIndex = -1
        sngMax = m_sngMaxDefault
        For i As Integer = nIndexF To nIndexL
            ' Missing cells are matched by exact equality with the marker. NaN fails both
            ' comparisons and is never picked, and ties keep the first index.
            If (m_Dat(i) <> m_sngHoleData) AndAlso (sngMax < m_Dat(i)) Then
                sngMax = m_Dat(i)
                nIndex = i
            End If
        Next i
        ' When nothing beat Single.MinValue, the result is reported as the missing marker, so an
        ' empty or all-missing range gives -1.0E+38F with index -1. The test is against
        ' Single.MinValue, not the current default: after SetMaxDefault(0) with data {-3, -1}, the
        ' result stays 0.
        If sngMax = Single.MinValue Then
            sngMax = m_sngHoleData
        End If
    End Sub

    ''' <summary>
    ''' 最小値を求める
    ''' </summary>
    ''' <param name="nIndex">求めた最小値の位置</param>
    ''' <param name="sngMin">求めた最小値</param>
    ''' <param name="nIndexF">対象となる最初の位置</param>
    ''' <param name="nIndexL">対象となる最後の位置</param>
    Protected Sub GetMinValue(ByRef nIndex As Integer, ByRef sngMin As Single, ByVal nIndexF As Integer, ByVal nIndexL As Integer)
        nIndex = -1
        sngMin = m_sngMinDefault
        For i As Integer = nIndexF To nIndexL
            ' Same skipping and tie rules as GetMaxValue, with the comparison reversed.
            If (m_Dat(i) <> m_sngHoleData) AndAlso (sngMin > m_Dat(i)) Then
                sngMin = m_Dat(i)
                nIndex = i
            End If
        Next i
        ' Mirrors the maximum case: a minimum left at Single.MaxValue becomes the missing marker.
        ' Because the marker is itself a very negative number, only the index of -1 tells this
        ' apart from real data.
        If sngMin = Single.MaxValue Then
            sngMin = m_sngHoleData
        End If
    End Sub

    ''' <summary>
    ''' 最大値の初期値を設定する
    ''' </summary>
    ''' <param name="sngMaxDefault">最大値の初期値</param>
    Protected Friend Overrides Sub SetMaxDefault(ByVal sngMaxDefault As Single)
        ' Used at the next scan; a result already cached is not recomputed.
        m_sngMaxDefault = sngMaxDefault
    End Sub

    ''' <summary>
    ''' 最小値の初期値を設定する
    ''' </summary>
    ''' <param name="sngMinDefault">最小値の初期値</param>
    Protected Friend Overrides Sub SetMinDefault(ByVal sngMinDefault As Single)
        ' Used at the next scan, in the same way as SetMaxDefault.
        m_sngMinDefault = sngMinDefault
    End Sub

    ''' <summary>
    ''' 最大値の初期値を再設定する
    ''' </summary>
    Protected Friend Overrides Sub ResetMaxDefault()
        m_sngMaxDefault = Single.MinValue
    End Sub

    ''' <summary>
    ''' 最小値の初期値を再設定する
    ''' </summary>
    Protected Friend Overrides Sub ResetMinDefault()
        m_sngMinDefault = Single.MaxValue
    End Sub

    ''' <summary>
    ''' 全体のデータをまとめて設定する（読込時に使用）
    ''' </summary>
    ''' <param name="sngPara">値</param>
    Protected Friend Overrides Sub SetDataArray(ByRef sngPara() As Single)
        ' Adopts the caller's array reference, so the two share storage, and later writes through
        ' that array do not clear m_blnMaxMin.
        m_Dat = sngPara
        m_nNumOfData = m_Dat.Length
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' 全体のデータをまとめて取得する（保存時に使用）
    ''' </summary>
    ''' <param name="sngPara">値</param>
    Protected Friend Overrides Sub GetDataArray(ByRef sngPara() As Single)
        ' Returns the live array, not a copy.
        sngPara = m_Dat
    End Sub

    ''' <summary>
    ''' 要素の前データ長さと同時に全データに値を加える
    ''' </summary>
    ''' <param name="sngPara">値</param>
    ''' <returns>成否（0:成功、-1:失敗）</returns>
    Protected Friend Overrides Function AddDataArray(ByRef sngPara() As Single) As Integer
        ' Sums element by element over the length of m_Dat, and missing markers are added to like
        ' any other value, unlike in DivDataArray and TimesDataArray. Single arithmetic does not
        ' throw on overflow, so -1 comes back only when m_Dat or nPara is unset or nPara is
        ' shorter. In that case the earlier positions are already changed.
        m_blnMaxMin = False
        Try
            For i As Integer = 0 To m_Dat.Length() - 1
                m_Dat(i) += sngPara(i)
            Next

            Return 0
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' 要素の前データ長さと同時に全データに値を割る
    ''' </summary>
    ''' <param name="sngPara">値</param>
    ''' <returns>成否（0:成功、-1:失敗）</returns>
    Protected Friend Overrides Function DivDataArray(ByVal sngPara As Single) As Integer
        ' Division by zero does not throw: non-zero values become infinity and zeros become NaN,
        ' so the Catch fires only when m_Dat is unset. Missing positions keep the marker.
        m_blnMaxMin = False
        Try
            For i As Integer = 0 To m_Dat.Length() - 1
                ' Example: {4, marker, 6} divided by 2 becomes {2, marker, 3}.
                If m_Dat(i) <> m_sngHoleData Then m_Dat(i) /= sngPara
            Next

            m_blnMaxMin = False
            Return 0
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' 要素の前データ長さと同時に全データに値を掛ける
    ''' </summary>
    ''' <param name="sngPara">値</param>
    ''' <returns>成否（0:成功、-1:失敗）</returns>
    Protected Friend Overrides Function TimesDataArray(ByVal sngPara As Single) As Integer
        ' Missing positions keep the marker.
        m_blnMaxMin = False
        Try
            For i As Integer = 0 To m_Dat.Length() - 1
                ' Example: {1.5, marker} times 4 becomes {6, marker}. Multiplying by 0 turns every
                ' non-missing value into 0.
                If m_Dat(i) <> m_sngHoleData Then m_Dat(i) *= sngPara
            Next

            m_blnMaxMin = False
            Return 0
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="nPara">値</param>
    Protected Friend Overrides Sub SetValue(ByVal nIndex As Integer, ByVal nPara As Integer)
        Try
            ' Widening to Single does not throw, but integers above 16777216 may round: 16777217
            ' is stored as 16777216.
            m_Dat(nIndex) = nPara
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="sngPara">値</param>
    Protected Friend Overrides Sub SetValue(ByVal nIndex As Integer, ByVal sngPara As Single)
        ' No conversion is done, so an out-of-range index throws to the caller.
        m_Dat(nIndex) = sngPara
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="dblPara">値</param>
    Protected Friend Overrides Sub SetValue(ByVal nIndex As Integer, ByVal dblPara As Double)
        Try
            ' The Double is rounded to Single precision, so 1.23456789 keeps about seven
            ' significant digits.
            m_Dat(nIndex) = CSng(dblPara)
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="sPara">値</param>
    Protected Friend Overrides Sub SetValue(ByVal nIndex As Integer, ByVal sPara As String)
        Try
            ' Single.Parse reads with the current culture. Text it cannot read, or Nothing, stores
            ' 0 rather than the missing marker.
            m_Dat(nIndex) = Single.Parse(sPara)
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="shortPara">値</param>
    Protected Friend Overrides Sub SetValue(ByVal nIndex As Integer, ByVal shortPara As Short)
        Try
            ' Every Short fits exactly in a Single.
            m_Dat(nIndex) = shortPara
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="nPara">値</param>
    Protected Friend Overrides Sub GetValue(ByVal nIndex As Integer, ByRef nPara As Integer)
        Try
            ' CInt rounds halves to even, so 2.5 gives 2. It overflows on the marker -1.0E+38F, so
            ' a missing cell reads back as 0.
            nPara = CInt(m_Dat(nIndex))
        Catch
            nPara = 0
        End Try
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="sngPara">値</param>
    Protected Friend Overrides Sub GetValue(ByVal nIndex As Integer, ByRef sngPara As Single)
        sngPara = m_Dat(nIndex)
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="dblPara">値</param>
    Protected Friend Overrides Sub GetValue(ByVal nIndex As Integer, ByRef dblPara As Double)
        Try
            ' Widening is exact, but the Single's binary value shows through: 0.1F reads back near
            ' 0.100000001.
            dblPara = m_Dat(nIndex)
        Catch
            dblPara = 0
        End Try
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="sPara">値</param>
    Protected Friend Overrides Sub GetValue(ByVal nIndex As Integer, ByRef sPara As String)
        Try
            sPara = m_Dat(nIndex).ToString()
        Catch
            sPara = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="shortPara">値</param>
    Protected Friend Overrides Sub GetValue(ByVal nIndex As Integer, ByRef shortPara As Short)
        Try
            ' Outside -32768 to 32767, including the missing marker, CShort throws and 0 is
            ' returned.
            shortPara = CShort(m_Dat(nIndex))
        Catch
            shortPara = 0
        End Try
    End Sub

    ''' <summary>
    ''' Excel出力する時の要素内の指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="sPara">値</param>
    Protected Sub GetValueWithFormat(ByVal nIndex As Integer, ByRef sPara As String)
        Try
            ' In Visual Basic a Nothing string compares equal to String.Empty, so an unset format
            ' also takes this branch.
            If m_sFormat = String.Empty Then
                sPara = m_Dat(nIndex).ToString() 'NOTE 一旦変換すると精度が落ちるのを避ける
            Else
                ' A format such as "0.00" turns 3.14159 into "3.14".
                sPara = m_Dat(nIndex).ToString(m_sFormat)
            End If
        Catch
            sPara = String.Empty
        End Try
    End Sub

    ''' <summary>
    ''' EDIやCSV出力する時の要素内の指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <returns>値（文字列形式）</returns>
    Protected Friend Overrides Function GetValueString(ByVal nIndex As Integer) As String
        GetValueString = String.Empty

        ' Indexes at or past the array end give an empty string, as missing cells do.
        If nIndex < m_Dat.Length Then
            If m_Dat(nIndex) = m_sngHoleData Then
                GetValueString = String.Empty
            Else
                ' Fills the return variable through the ByRef String overload of GetValue, which
                ' uses plain ToString().
                GetValue(nIndex, GetValueString)
            End If
        Else
            GetValueString = String.Empty
        End If
    End Function

    ''' <summary>
    ''' Excel出力する時の要素内の指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <returns>値（文字列形式）</returns>
    Protected Friend Overrides Function GetValueStringWithFormat(ByVal nIndex As Integer) As String
        GetValueStringWithFormat = String.Empty

        ' Same bounds and missing-cell handling as GetValueString; the only difference is that
        ' m_sFormat is applied through GetValueWithFormat.
        If nIndex < m_Dat.Length Then
            If m_Dat(nIndex) = m_sngHoleData Then
                GetValueStringWithFormat = String.Empty
            Else
                GetValueWithFormat(nIndex, GetValueStringWithFormat)
            End If
        Else
            GetValueStringWithFormat = String.Empty
        End If
    End Function

    ''' <summary>
    ''' 指定された大きさにデータを格納する配列のサイズを変更する
    ''' </summary>
    ''' <param name="n">変更後の大きさ</param>
    ''' <param name="blnPreserve">保持フラグ（true：値を保持、false：初期化）</param>
    Protected Friend Overrides Sub SetInit(ByVal n As Integer, ByVal blnPreserve As Boolean)
        ' The count is updated even when the early exit below keeps a longer array.
        m_nNumOfData = n
        If blnPreserve AndAlso m_Dat IsNot Nothing Then
            If m_Dat.Length > n Then
                Exit Sub
            End If

            ' Grows to the next whole thousand above n. Example: n = 2500 with a 1000-element
            ' array gives 3000 elements, with positions 1000 to 2999 set to the missing marker and
            ' existing values kept.
            Dim newLeng As Integer = (n \ 1000 + 1) * 1000 - 1  'NOTE 古いバージョン（1.40未満）との互換用
            Dim nIndex As Integer = m_Dat.Length
            ReDim Preserve m_Dat(newLeng)
            For i As Integer = nIndex To newLeng
                m_Dat(i) = m_sngHoleData
            Next i
        Else
            ' Rebuilds at exactly n elements, all missing. n = 0 gives an empty array.
            ReDim m_Dat(n - 1)
            For i As Integer = 0 To n - 1
                m_Dat(i) = m_sngHoleData
            Next i
        End If
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' 欠測の場合の値を設定する
    ''' </summary>
    Public Property sngHoleData() As Single
        Get
            Return Me.m_sngHoleData
        End Get
        Set(ByVal Value As Single)
            ' Cells already holding the old marker are not rewritten and then count as data, and
            ' m_blnMaxMin is not cleared.
            Me.m_sngHoleData = Value
        End Set
    End Property
End Class
