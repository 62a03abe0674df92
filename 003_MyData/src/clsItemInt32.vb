' Holds one column of 32-bit integers in m_Dat, with a marker value standing for missing
' positions, and overrides the integer-facing members of clsItem. Other numeric types and strings
' are converted on the way in and out. SetInit or SetDataArray must supply the array before any
' value, range or string call, since each of these indexes m_Dat directly. Every single-value
' write clears m_blnMaxMin. SetMaxMin and the GetMaxMin overloads scan for the extremes while
' skipping missing markers, cache them in the base fields and set the flag, so later GetMaxMin
' calls reuse the cache until a write clears it.
Option Strict On
Option Explicit On

Imports System
Imports System.Math

''' <summary>
''' クラス：内容が32bit整数の場合のデータセットの要素
''' </summary>
Public Class clsItemInt32
    Inherits clsItem

    ''' <summary>
    ''' 最大値
    ''' </summary>
    Protected m_nMax As Integer

    ''' <summary>
    ''' 最小値
    ''' </summary>
    Protected m_nMin As Integer

    ''' <summary>
    ''' 最大値の初期値
    ''' </summary>
    Protected m_nMaxDefault As Integer

    ''' <summary>
    ''' 最小値の初期値
    ''' </summary>
    Protected m_nMinDefault As Integer

    ''' <summary>
    ''' 欠測の場合の値
    ''' </summary>
    Protected m_nHoleData As Integer = Integer.MinValue

    ''' <summary>
    ''' データを格納する配列
    ''' </summary>
    Protected m_Dat() As Integer

#Region "コンストラクタ/デストラクタ"

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        ' Type code 0 marks an integer column. The two reset calls put the scan defaults at the
        ' integer extremes, so the first non-missing value beats them.
        m_nItemType = 0
        ResetMaxDefault()
        ResetMinDefault()
    End Sub
#End Region

    ''' <summary>
    ''' 最大値と最小値を求める
    ''' </summary>
    Protected Friend Overrides Sub SetMaxMin()
        ' Scans the inclusive view range m_nViewStartPoint to m_nViewEndPoint. If the end is below
        ' the start, the loops do not run and both indexes come back -1. An index past the array
        ' end throws out of this method.
        GetMaxValue(m_nMaxIndex, m_nMax, m_nViewStartPoint, m_nViewEndPoint)
        GetMinValue(m_nMinIndex, m_nMin, m_nViewStartPoint, m_nViewEndPoint)
        m_blnMaxMin = True
    End Sub

    ''' <summary>
    ''' 最大値と最小値を取得する
    ''' </summary>
    ''' <param name="nMax">最大値</param>
    ''' <param name="nMin">最小値</param>
    ''' <param name="nMaxIndex">最大値の位置</param>
    ''' <param name="nMinIndex">最小値の位置</param>
    Protected Friend Overrides Sub GetMaxMin(ByRef nMax As Integer, ByRef nMin As Integer, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer)
        ' A cached result is returned as it stands, whatever range produced it. The cache is
        ' refreshed only after a write has cleared m_blnMaxMin or a caller has set blnMaxMin to
        ' False.
        If m_blnMaxMin Then
            nMax = m_nMax
            nMin = m_nMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
        Else
            ' Computes into the base fields first and copies out afterwards, so the cache and the
            ' ByRef results agree.
            GetMaxValue(m_nMaxIndex, m_nMax, m_nViewStartPoint, m_nViewEndPoint)
            GetMinValue(m_nMinIndex, m_nMin, m_nViewStartPoint, m_nViewEndPoint)
            nMax = m_nMax
            nMin = m_nMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex

            m_blnMaxMin = True
        End If
    End Sub

    ''' <summary>
    ''' 最大値と最小値を取得する
    ''' </summary>
    ''' <param name="nMax">最大値</param>
    ''' <param name="nMin">最小値</param>
    ''' <param name="nMaxIndex">最大値の位置</param>
    ''' <param name="nMinIndex">最小値の位置</param>
    ''' <param name="nIndexF">対象となる最初の位置</param>
    ''' <param name="nIndexL">対象となる最後の位置</param>
    Protected Friend Overrides Sub GetMaxMin(ByRef nMax As Integer, ByRef nMin As Integer, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer, _
                                            ByVal nIndexF As Integer, ByVal nIndexL As Integer)
        ' The explicit range is used only on a cache miss. On a hit, nIndexF and nIndexL are
        ' ignored and the earlier result is returned.
        If m_blnMaxMin Then
            nMax = m_nMax
            nMin = m_nMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex
        Else
            GetMaxValue(m_nMaxIndex, m_nMax, nIndexF, nIndexL)
            GetMinValue(m_nMinIndex, m_nMin, nIndexF, nIndexL)
            nMax = m_nMax
            nMin = m_nMin
            nMaxIndex = m_nMaxIndex
            nMinIndex = m_nMinIndex

            ' From here on, calls without a range also return the extremes of nIndexF to nIndexL
            ' until a write clears the flag.
            m_blnMaxMin = True
        End If
    End Sub

    ''' <summary>
    ''' 最大値を求める
    ''' </summary>
    ''' <param name="nIndex">求めた最大値の位置</param>
    ''' <param name="nMax">求めた最大値</param>
    ''' <param name="nIndexF">対象となる最初の位置</param>
    ''' <param name="nIndexL">対象となる最後の位置</param>
    Protected Sub GetMaxValue(ByRef nIndex As Integer, ByRef nMax As Integer, ByVal nIndexF As Integer, ByVal nIndexL As Integer)
        ' An index of -1 means no non-missing value exceeded the default, and the output value
        ' then stays at m_nMaxDefault. Example: a default of 100 with data {50, 80} leaves nMax at
        ' 100 and nIndex at -1.
        nIndex = -1
        nMax = m_nMaxDefault
        For i As Integer = nIndexF To nIndexL
            ' The strict comparison keeps the first index on ties, so data {7, 9, 9} gives index
            ' 1. Positions equal to m_nHoleData are skipped.
            If m_Dat(i) <> m_nHoleData AndAlso nMax < m_Dat(i) Then
                nMax = Max(nMax, m_Dat(i))
                nIndex = i
            End If
        Next i
    End Sub

    ''' <summary>
    ''' 最小値を求める
    ''' </summary>
    ''' <param name="nIndex">求めた最小値の位置</param>
    ''' <param name="nMin">求めた最小値</param>
    ''' <param name="nIndexF">対象となる最初の位置</param>
    ''' <param name="nIndexL">対象となる最後の位置</param>
    Protected Sub GetMinValue(ByRef nIndex As Integer, ByRef nMin As Integer, ByVal nIndexF As Integer, ByVal nIndexL As Integer)
        ' Mirrors GetMaxValue: the index is -1 and nMin stays at m_nMinDefault when nothing lies
        ' below the default, and ties keep the earliest index.
        nIndex = -1
        nMin = m_nMinDefault
        For i As Integer = nIndexF To nIndexL
            If m_Dat(i) <> m_nHoleData AndAlso nMin > m_Dat(i) Then
                nMin = Min(nMin, m_Dat(i))
                nIndex = i
            End If
        Next i
    End Sub

    ''' <summary>
    ''' 最大値の初期値を設定する
    ''' </summary>
    ''' <param name="nMaxDefault">最大値の初期値</param>
    Protected Friend Overrides Sub SetMaxDefault(ByVal nMaxDefault As Integer)
        ' Takes effect at the next scan. The cache is not cleared here, so a result already cached
        ' keeps the old default.
        m_nMaxDefault = nMaxDefault
    End Sub

    ''' <summary>
    ''' 最小値の初期値を設定する
    ''' </summary>
    ''' <param name="nMinDefault">最小値の初期値</param>
    Protected Friend Overrides Sub SetMinDefault(ByVal nMinDefault As Integer)
        m_nMinDefault = nMinDefault
    End Sub

    ''' <summary>
    ''' 最大値の初期値を再設定する
    ''' </summary>
    Protected Friend Overrides Sub ResetMaxDefault()
        ' Integer.MinValue lets any larger value become the maximum. A stored Integer.MinValue
        ' equals the initial missing marker and is skipped anyway.
        m_nMaxDefault = Integer.MinValue
    End Sub

    ''' <summary>
    ''' 最小値の初期値を再設定する
    ''' </summary>
    Protected Friend Overrides Sub ResetMinDefault()
        ' Integer.MaxValue lets any smaller non-missing value become the minimum. A stored
        ' Integer.MaxValue is never reported, because the comparison is strict.
        m_nMinDefault = Integer.MaxValue
    End Sub

    ''' <summary>
    ''' 全体のデータをまとめて設定する（読込時に使用）
    ''' </summary>
    ''' <param name="nPara">値</param>
    Protected Friend Overrides Sub SetDataArray(ByRef nPara() As Integer)
        ' Keeps the caller's array reference rather than a copy, so later edits through that array
        ' change this element without clearing m_blnMaxMin. A Nothing argument fails on the Length
        ' read.
        m_Dat = nPara
        m_nNumOfData = m_Dat.Length
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' 全体のデータをまとめて取得する（保存時に使用）
    ''' </summary>
    ''' <param name="nPara">値</param>
    Protected Friend Overrides Sub GetDataArray(ByRef nPara() As Integer)
        ' Hands out the live array, so writes through it bypass the cache flag.
        nPara = m_Dat
    End Sub

    ''' <summary>
    ''' 要素の前データ長さと同時に全データに値を加える
    ''' </summary>
    ''' <param name="nPara">値</param>
    ''' <returns>成否（0:成功、-1:失敗）</returns>
    Protected Friend Overrides Function AddDataArray(ByRef nPara() As Integer) As Integer
        ' Adds nPara(i) to each position over the length of m_Dat, missing markers included. If
        ' nPara is shorter than m_Dat or a sum goes past the Integer range, the loop throws, the
        ' Catch returns -1 and the positions already added stay changed. Extra elements in nPara
        ' are ignored.
        m_blnMaxMin = False
        Try
            For i As Integer = 0 To m_Dat.Length() - 1
                m_Dat(i) += nPara(i)
            Next

            m_blnMaxMin = False
            Return 0
        Catch
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' 要素の前データ長さと同時に全データに値を割る
    ''' </summary>
    ''' <param name="nPara">値</param>
    ''' <returns>成否（0:成功、-1:失敗）</returns>
    Protected Friend Overrides Function DivDataArray(ByVal nPara As Integer) As Integer
        ' Integer columns do not divide: the call returns -1 and leaves both the data and the
        ' cache untouched.
        Return -1
    End Function

    ''' <summary>
    ''' 要素の前データ長さと同時に全データに値を掛ける
    ''' </summary>
    ''' <param name="nPara">値</param>
    ''' <returns>成否（0:成功、-1:失敗）</returns>
    Protected Friend Overrides Function TimesDataArray(ByVal nPara As Integer) As Integer
        ' As with DivDataArray, the call returns -1 and changes nothing.
        Return -1
    End Function

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="nPara">値</param>
    Protected Friend Overrides Sub SetValue(ByVal nIndex As Integer, ByVal nPara As Integer)
        ' No conversion is needed here, so there is no Try, and an out-of-range index throws to
        ' the caller.
        m_Dat(nIndex) = nPara
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="sngPara">値</param>
    Protected Friend Overrides Sub SetValue(ByVal nIndex As Integer, ByVal sngPara As Single)
        Try
            ' CInt rounds halves to even, so 2.5 is stored as 2 and 3.5 as 4. NaN or a value
            ' outside the Integer range overflows, and 0 is stored instead of the missing marker.
            m_Dat(nIndex) = CInt(sngPara)
        Catch
            m_Dat(nIndex) = 0
        End Try
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="dblPara">値</param>
    Protected Friend Overrides Sub SetValue(ByVal nIndex As Integer, ByVal dblPara As Double)
        Try
            ' Same rounding and overflow rule as the Single overload, so 3.0E9 is stored as 0.
            m_Dat(nIndex) = CInt(dblPara)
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
            ' Text that is not a whole number, such as "12.5", or Nothing makes Parse throw, and 0
            ' is stored rather than the missing marker.
            m_Dat(nIndex) = Integer.Parse(sPara)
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
        nPara = m_Dat(nIndex)
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="sngPara">値</param>
    Protected Friend Overrides Sub GetValue(ByVal nIndex As Integer, ByRef sngPara As Single)
        Try
            ' Large integers lose precision as Single: 16777217 comes back as 16777216.
            sngPara = CSng(m_Dat(nIndex))
        Catch
            sngPara = 0
        End Try
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="dblPara">値</param>
    Protected Friend Overrides Sub GetValue(ByVal nIndex As Integer, ByRef dblPara As Double)
        Try
            ' Every Integer fits exactly in a Double.
            dblPara = CDbl(m_Dat(nIndex))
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
            ' CShort throws outside -32768 to 32767, so 40000 and the initial missing marker both
            ' return 0.
            shortPara = CShort(m_Dat(nIndex))
        Catch
            shortPara = 0
        End Try
    End Sub

    ''' <summary>
    ''' EDIやCSV出力する時の要素内の指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <returns>値（文字列形式）</returns>
    Protected Friend Overrides Function GetValueString(ByVal nIndex As Integer) As String
        GetValueString = String.Empty

        ' Only indexes below the array length are read. Anything at or past the end gives an empty
        ' string instead of throwing.
        If nIndex < m_Dat.Length Then
            If m_Dat(nIndex) = m_nHoleData Then
                GetValueString = String.Empty
            Else
                ' The function's own return variable is passed ByRef to the String overload of
                ' GetValue, which fills it with ToString().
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
        ' Integer columns ignore m_sFormat and share the plain text used for CSV.
        Return GetValueString(nIndex)
    End Function

    ''' <summary>
    ''' 指定された大きさにデータを格納する配列のサイズを変更する
    ''' </summary>
    ''' <param name="n">変更後の大きさ</param>
    ''' <param name="blnPreserve">保持フラグ（true：値を保持、false：初期化）</param>
    Protected Friend Overrides Sub SetInit(ByVal n As Integer, ByVal blnPreserve As Boolean)
        ' m_nNumOfData is set to n even when the array is left as it is, so the count can be
        ' smaller than the array length.
        m_nNumOfData = n
        If blnPreserve AndAlso m_Dat IsNot Nothing Then
            ' With preservation, an array already longer than n is kept as is, and m_blnMaxMin is
            ' not cleared.
            If m_Dat.Length > n Then
                Exit Sub
            End If

            ' Growth rounds up to the next whole thousand above n: n = 2500 gives upper bound
            ' 2999, a 3000-element array, and n = 3000 gives 4000 elements. Only the new positions
            ' are filled with the missing marker.
            Dim newLeng As Integer = (n \ 1000 + 1) * 1000 - 1  'NOTE 古いバージョン（1.40未満）との互換用
            Dim nIndex As Integer = m_Dat.Length
            ReDim Preserve m_Dat(newLeng)
            For i As Integer = nIndex To newLeng
                m_Dat(i) = m_nHoleData
            Next i
        Else
            ' Without preservation, or with no array yet, the array is rebuilt at exactly n
            ' elements, all missing. n = 0 gives an empty array.
            ReDim m_Dat(n - 1)
            For i As Integer = 0 To n - 1
                m_Dat(i) = m_nHoleData
            Next i
        End If
        m_blnMaxMin = False
    End Sub

    ''' <summary>
    ''' 欠測の場合の値を設定する
    ''' </summary>
    Public Property nHoleData() As Integer
        Get
            Return Me.m_nHoleData
        End Get
        Set(ByVal Value As Integer)
            ' Changing the marker does not rewrite stored cells, so cells filled with the old
            ' marker then count as data. The cache flag is not cleared either.
            Me.m_nHoleData = Value
        End Set
    End Property
End Class
