Option Strict On
Option Explicit On

Imports System
Imports System.Math

''' <summary>
''' クラス：データセットの要素を表すクラス
''' </summary>
Public Class clsItem
    Implements IDisposable

    ''' <summary>
    ''' 要素が保持するデータの数
    ''' </summary>
    Protected m_nNumOfData As Integer

    ''' <summary>
    ''' 要素のタイプ
    ''' </summary>
    Protected m_nItemType As Integer

    ''' <summary>
    ''' Dispose済みフラグ
    ''' </summary>
    Protected m_blnDisposed As Boolean = False

    ''' <summary>
    ''' 表示範囲開始ポイント
    ''' </summary>
    Protected m_nViewStartPoint As Integer = 0

    ''' <summary>
    ''' 表示範囲終了ポイント
    ''' </summary>
    Protected m_nViewEndPoint As Integer

    ''' <summary>
    ''' 最大値最小値を求めたかどうかを表すフラグ
    ''' </summary>
    Protected m_blnMaxMin As Boolean = False

    ''' <summary>
    ''' 最大値に対応するインデックス
    ''' </summary>
    Protected m_nMaxIndex As Integer

    ''' <summary>
    ''' 最小値に対応するインデックス
    ''' </summary>
    Protected m_nMinIndex As Integer

    ''' <summary>
    ''' 含まれるチャンネル
    ''' </summary>
    Protected m_nChSeries As Integer

    ''' <summary>
    ''' 要素の名称
    ''' </summary>
    Protected m_sName As String

    ''' <summary>
    ''' 要素の単位
    ''' </summary>
    Protected m_sUnit As String

    ''' <summary>
    ''' 要素の形式
    ''' </summary>
    Protected m_sFormat As String

    ''' <summary>
    ''' デストラクタ
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Only the first call does anything; later calls return at once. Nothing beyond the flag
        ' and the finalization request is touched here, and the data array is not cleared.
        If Not m_blnDisposed Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' Each subclass constructor sets this: 0 for clsItemInt32, 1 for clsItemSingle. A plain
    ''' clsItem also reads 0, because the field is never assigned in this class.
    ''' </summary>
    Public ReadOnly Property nItemType() As Integer
        Get
            Return m_nItemType
        End Get
    End Property

    ''' <summary>
    ''' SetInit sets this to n, and SetDataArray sets it to the array length. After SetInit with
    ''' preservation the stored array can be longer than this count, so the two are not
    ''' interchangeable.
    ''' </summary>
    Protected Friend ReadOnly Property nNumOfData() As Integer
        Get
            Return Me.m_nNumOfData
        End Get
    End Property

    ''' <summary>
    ''' First index of the inclusive range that SetMaxMin and the four-argument GetMaxMin scan.
    ''' Changing it does not clear blnMaxMin, so a cached result from the old range stays in force
    ''' until the flag is cleared.
    ''' </summary>
    Protected Friend Property nViewStartPoint() As Integer
        Get
            Return Me.m_nViewStartPoint
        End Get
        Set(ByVal Value As Integer)
            ' Not checked against the array length or against nViewEndPoint.
            Me.m_nViewStartPoint = Value
        End Set
    End Property

    ''' <summary>
    ''' Last index of the scanned range, inclusive. It starts at 0, so until it is set only position
    ''' 0 is scanned. A value below nViewStartPoint scans nothing and yields the defaults with index
    ''' -1. A value past the array end throws during the scan.
    ''' </summary>
    Protected Friend Property nViewEndPoint() As Integer
        Get
            Return Me.m_nViewEndPoint
        End Get
        Set(ByVal Value As Integer)
            Me.m_nViewEndPoint = Value
        End Set
    End Property

    ''' <summary>
    ''' True while the stored max, min and their indices match the data. Every subclass mutator
    ''' clears it, and clearing it by hand forces the next GetMaxMin to rescan. Setting it True
    ''' without a scan makes GetMaxMin return whatever was last stored, which is zeros on a new
    ''' item.
    ''' </summary>
    Public Property blnMaxMin() As Boolean
        Get
            Return Me.m_blnMaxMin
        End Get
        Set(ByVal Value As Boolean)
            Me.m_blnMaxMin = Value
        End Set
    End Property

    ''' <summary>
    ''' 含まれるのチャンネル
    ''' </summary>
    Public Property nChSeries() As Integer
        Get
            Return Me.m_nChSeries
        End Get
        Set(ByVal Value As Integer)
            Me.m_nChSeries = Value
        End Set
    End Property

    ''' <summary>
    ''' 要素の名前
    ''' </summary>
    Public Property sName() As String
        Get
            Return Me.m_sName
        End Get
        Set(ByVal Value As String)
            Me.m_sName = Value
        End Set
    End Property

    ''' <summary>
    ''' 要素の単位
    ''' </summary>
    Public Property sUnit() As String
        Get
            Return Me.m_sUnit
        End Get
        Set(ByVal Value As String)
            Me.m_sUnit = Value
        End Set
    End Property

    ''' <summary>
    ''' 要素の形式
    ''' </summary>
    Public Property sFormat() As String
        Get
            Return Me.m_sFormat
        End Get
        Set(ByVal Value As String)
            ' clsItemSingle passes this to Single.ToString for spreadsheet text. An empty or unset
            ' format gives the plain ToString form instead. clsItemInt32 never reads it.
            Me.m_sFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' 指定された大きさにデータを格納する配列のサイズを変更する
    ''' </summary>
    ''' <param name="n">変更後の大きさ</param>
    ''' <param name="blnPreserve">保持フラグ（true：値を保持、false：初期化）</param>
    Protected Friend Overridable Sub SetInit(ByVal n As Integer, ByVal blnPreserve As Boolean)
    End Sub

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="nPara">値</param>
    Protected Friend Overridable Sub SetValue(ByVal nIndex As Integer, ByVal nPara As Integer)
    End Sub

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="sngPara">値</param>
    Protected Friend Overridable Sub SetValue(ByVal nIndex As Integer, ByVal sngPara As Single)
    End Sub

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="dblPara">値</param>
    Protected Friend Overridable Sub SetValue(ByVal nIndex As Integer, ByVal dblPara As Double)
    End Sub

    ''' <summary>
    ''' 指定された位置の値を設定する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="sPara">値</param>
    Protected Friend Overridable Sub SetValue(ByVal nIndex As Integer, ByVal sPara As String)
    End Sub

    ''' <summary>
    ''' The base does nothing with a Date. Neither clsItemInt32 nor clsItemSingle overrides this
    ''' overload, so on them a Date is not stored.
    ''' </summary>
    Protected Friend Overridable Sub SetValue(ByVal nIndex As Integer, ByVal datePara As Date)
    End Sub

    ''' <summary>
    ''' The base ignores the value. clsItemSingle overrides this overload but clsItemInt32 does not.
    ''' With Option Strict, a caller holding a Short binds here by exact match rather than widening
    ''' to the Integer overload.
    ''' </summary>
    Protected Friend Overridable Sub SetValue(ByVal nIndex As Integer, ByVal shortPara As Short)
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="nPara">値</param>
    Protected Friend Overridable Sub GetValue(ByVal nIndex As Integer, ByRef nPara As Integer)
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="sngPara">値</param>
    Protected Friend Overridable Sub GetValue(ByVal nIndex As Integer, ByRef sngPara As Single)
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="dblPara">値</param>
    Protected Friend Overridable Sub GetValue(ByVal nIndex As Integer, ByRef dblPara As Double)
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="sPara">値</param>
    Protected Friend Overridable Sub GetValue(ByVal nIndex As Integer, ByRef sPara As String)
    End Sub

    ''' <summary>
    ''' The base leaves datePara as the caller passed it. Neither subclass overrides this overload.
    ''' </summary>
    Protected Friend Overridable Sub GetValue(ByVal nIndex As Integer, ByRef datePara As Date)
    End Sub

    ''' <summary>
    ''' 指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <param name="shortPara">値</param>
    Protected Friend Overridable Sub GetValue(ByVal nIndex As Integer, ByRef shortPara As Short)
    End Sub

    ''' <summary>
    ''' 最大値と最小値を求める
    ''' </summary>
    Protected Friend Overridable Sub SetMaxMin()
    End Sub

    ''' <summary>
    ''' 最大値と最小値を取得する
    ''' </summary>
    ''' <param name="nMax">最大値</param>
    ''' <param name="nMin">最小値</param>
    ''' <param name="nMaxIndex">最大値の位置</param>
    ''' <param name="nMinIndex">最小値の位置</param>
    Protected Friend Overridable Sub GetMaxMin(ByRef nMax As Integer, ByRef nMin As Integer, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer)
    End Sub

    ''' <summary>
    ''' 最大値と最小値を取得する
    ''' </summary>
    ''' <param name="sngMax">最大値</param>
    ''' <param name="sngMin">最小値</param>
    ''' <param name="nMaxIndex">最大値の位置</param>
    ''' <param name="nMinIndex">最小値の位置</param>
    Protected Friend Overridable Sub GetMaxMin(ByRef sngMax As Single, ByRef sngMin As Single, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer)
    End Sub

    ''' <summary>
    ''' 最大値と最小値を取得する
    ''' </summary>
    ''' <param name="dblMax">最大値</param>
    ''' <param name="dblMin">最小値</param>
    ''' <param name="nMaxIndex">最大値の位置</param>
    ''' <param name="nMinIndex">最小値の位置</param>
    Protected Friend Overridable Sub GetMaxMin(ByRef dblMax As Double, ByRef dblMin As Double, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer)
    End Sub

    ''' <summary>
    ''' 最大値と最小値を取得する
    ''' </summary>
    ''' <param name="shortMax">最大値</param>
    ''' <param name="shortMin">最小値</param>
    ''' <param name="nMaxIndex">最大値の位置</param>
    ''' <param name="nMinIndex">最小値の位置</param>
    Protected Friend Overridable Sub GetMaxMin(ByRef shortMax As Short, ByRef shortMin As Short, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer)
    End Sub

    ''' <summary>
    ''' 最大値と最小値を取得する
    ''' </summary>
    ''' <param name="nMax">最大値</param>
    ''' <param name="nMin">最小値</param>
    ''' <param name="nMaxIndex">最大値の位置</param>
    ''' <param name="nMinIndex">最小値の位置</param>
    Protected Friend Overridable Sub GetMaxMin(ByRef nMax As Integer, ByRef nMin As Integer, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer, _
                                            ByVal nIndexF As Integer, ByVal nIndexL As Integer)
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
    Protected Friend Overridable Sub GetMaxMin(ByRef sngMax As Single, ByRef sngMin As Single, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer, _
                                            ByVal nIndexF As Integer, ByVal nIndexL As Integer)
    End Sub

    ''' <summary>
    ''' 最大値と最小値を取得する
    ''' </summary>
    ''' <param name="dblMax">最大値</param>
    ''' <param name="dblMin">最小値</param>
    ''' <param name="nMaxIndex">最大値の位置</param>
    ''' <param name="nMinIndex">最小値の位置</param>
    ''' <param name="nIndexF">対象となる最初の位置</param>
    ''' <param name="nIndexL">対象となる最後の位置</param>
    Protected Friend Overridable Sub GetMaxMin(ByRef dblMax As Double, ByRef dblMin As Double, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer, _
                                            ByVal nIndexF As Integer, ByVal nIndexL As Integer)
    End Sub

    ''' <summary>
    ''' 最大値と最小値を取得する
    ''' </summary>
    ''' <param name="shortMax">最大値</param>
    ''' <param name="shortMin">最小値</param>
    ''' <param name="nMaxIndex">最大値の位置</param>
    ''' <param name="nMinIndex">最小値の位置</param>
    ''' <param name="nIndexF">対象となる最初の位置</param>
    ''' <param name="nIndexL">対象となる最後の位置</param>
    Protected Friend Overridable Sub GetMaxMin(ByRef shortMax As Short, ByRef shortMin As Short, _
                                            ByRef nMaxIndex As Integer, ByRef nMinIndex As Integer, _
                                            ByVal nIndexF As Integer, ByVal nIndexL As Integer)
    End Sub

    ''' <summary>
    ''' 最大値の初期値を設定する
    ''' </summary>
    ''' <param name="nMaxDefault">最大値の初期値</param>
    Protected Friend Overridable Sub SetMaxDefault(ByVal nMaxDefault As Integer)
    End Sub

    ''' <summary>
    ''' 最大値の初期値を設定する
    ''' </summary>
    ''' <param name="sngMaxDefault">最大値の初期値</param>
    Protected Friend Overridable Sub SetMaxDefault(ByVal sngMaxDefault As Single)
    End Sub

    ''' <summary>
    ''' 最大値の初期値を設定する
    ''' </summary>
    ''' <param name="dblMaxDefault">最大値の初期値</param>
    Protected Friend Overridable Sub SetMaxDefault(ByVal dblMaxDefault As Double)
    End Sub

    ''' <summary>
    ''' 最大値の初期値を設定する
    ''' </summary>
    ''' <param name="shortMaxDefault">最大値の初期値</param>
    Protected Friend Overridable Sub SetMaxDefault(ByVal shortMaxDefault As Short)
    End Sub

    ''' <summary>
    ''' 最小値の初期値を設定する
    ''' </summary>
    ''' <param name="nMinDefault">最小値の初期値</param>
    Protected Friend Overridable Sub SetMinDefault(ByVal nMinDefault As Integer)
    End Sub

    ''' <summary>
    ''' 最小値の初期値を設定する
    ''' </summary>
    ''' <param name="sngMinDefault">最小値の初期値</param>
    Protected Friend Overridable Sub SetMinDefault(ByVal sngMinDefault As Single)
    End Sub

    ''' <summary>
    ''' 最小値の初期値を設定する
    ''' </summary>
    ''' <param name="dblMinDefault">最小値の初期値</param>
    Protected Friend Overridable Sub SetMinDefault(ByVal dblMinDefault As Double)
    End Sub

    ''' <summary>
    ''' 最小値の初期値を設定する
    ''' </summary>
    ''' <param name="shortMinDefault">最小値の初期値</param>
    Protected Friend Overridable Sub SetMinDefault(ByVal shortMinDefault As Short)
    End Sub

    ''' <summary>
    '''  最大値の初期値を再設定する
    ''' </summary>
    Protected Friend Overridable Sub ResetMaxDefault()
    End Sub

    ''' <summary>
    ''' 最小値の初期値を再設定する
    ''' </summary>
    Protected Friend Overridable Sub ResetMinDefault()
    End Sub

    ''' <summary>
    ''' EDIやCSV出力する時の要素内の指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <returns>値（文字列形式）</returns>
    Protected Friend Overridable Function GetValueString(ByVal nIndex As Integer) As String
        ' Subclasses return this same empty text for a missing reading or an index past the end. A
        ' plain clsItem therefore exports every position as blank.
        Return String.Empty
    End Function

    ''' <summary>
    ''' Excel出力する時の要素内の指定された位置の値を取得する
    ''' </summary>
    ''' <param name="nIndex">位置</param>
    ''' <returns>値（文字列形式）</returns>
    Protected Friend Overridable Function GetValueStringWithFormat(ByVal nIndex As Integer) As String
        ' Gives the same blank result as GetValueString. clsItemInt32 forwards to that method,
        ' while clsItemSingle applies sFormat.
        Return String.Empty
    End Function

    ''' <summary>
    ''' DBテーブルから取得した結果を格納する変数を設定する
    ''' </summary>
    ''' <param name="nPara">値</param>
    Protected Friend Overridable Sub SetDataArray(ByRef nPara() As Integer)
    End Sub

    ''' <summary>
    ''' DBテーブルから取得した結果を格納する変数を設定する
    ''' </summary>
    ''' <param name="sngPara">値</param>
    Protected Friend Overridable Sub SetDataArray(ByRef sngPara() As Single)
    End Sub

    ''' <summary>
    ''' DBテーブルから取得した結果を格納する変数を設定する
    ''' </summary>
    ''' <param name="dblPara">値</param>
    Protected Friend Overridable Sub SetDataArray(ByRef dblPara() As Double)
    End Sub

    ''' <summary>
    ''' DBテーブルから取得した結果を格納する変数を設定する
    ''' </summary>
    ''' <param name="sPara">値</param>
    Protected Friend Overridable Sub SetDataArray(ByRef sPara() As String)
    End Sub

    ''' <summary>
    ''' DBテーブルから取得した結果を格納する変数を設定する
    ''' </summary>
    ''' <param name="datePara">値</param>
    Protected Friend Overridable Sub SetDataArray(ByRef datePara() As Date)
    End Sub

    ''' <summary>
    ''' DBテーブルから取得した結果を格納する変数を設定する
    ''' </summary>
    ''' <param name="shortPara">値</param>
    Protected Friend Overridable Sub SetDataArray(ByRef shortPara() As Short)
    End Sub

    ''' <summary>
    '''  DBテーブルから取得した結果を格納する変数を返す
    ''' </summary>
    ''' <param name="nPara">値</param>
    Protected Friend Overridable Sub GetDataArray(ByRef nPara() As Integer)
    End Sub

    ''' <summary>
    ''' DBテーブルから取得した結果を格納する変数を返す
    ''' </summary>
    ''' <param name="sngPara">値</param>
    Protected Friend Overridable Sub GetDataArray(ByRef sngPara() As Single)
    End Sub

    ''' <summary>
    ''' DBテーブルから取得した結果を格納する変数を返す
    ''' </summary>
    ''' <param name="dblPara">値</param>
    Protected Friend Overridable Sub GetDataArray(ByRef dblPara() As Double)
    End Sub

    ''' <summary>
    ''' DBテーブルから取得した結果を格納する変数を返す
    ''' </summary>
    ''' <param name="sPara">値</param>
    Protected Friend Overridable Sub GetDataArray(ByRef sPara() As String)
    End Sub

    ''' <summary>
    ''' DBテーブルから取得した結果を格納する変数を返す
    ''' </summary>
    ''' <param name="datePara">値</param>
    Protected Friend Overridable Sub GetDataArray(ByRef datePara() As Date)
    End Sub

    ''' <summary>
    ''' DBテーブルから取得した結果を格納する変数を返す
    ''' </summary>
    ''' <param name="shortPara">値</param>
    Protected Friend Overridable Sub GetDataArray(ByRef shortPara() As Short)
    End Sub

    ''' <summary>
    ''' 全ての値に値を加える
    ''' </summary>
    ''' <param name="nPara">値</param>
    Protected Friend Overridable Function AddDataArray(ByRef nPara() As Integer) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を加える
    ''' </summary>
    ''' <param name="sngPara">値</param>
    Protected Friend Overridable Function AddDataArray(ByRef sngPara() As Single) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を加える
    ''' </summary>
    ''' <param name="dblPara">値</param>
    Protected Friend Overridable Function AddDataArray(ByRef dblPara() As Double) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を加える
    ''' </summary>
    ''' <param name="sPara">値</param>
    Protected Friend Overridable Function AddDataArray(ByRef sPara() As String) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を加える
    ''' </summary>
    ''' <param name="datePara">値</param>
    Protected Friend Overridable Function AddDataArray(ByRef datePara() As Date) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を加える
    ''' </summary>
    ''' <param name="shortPara">値</param>
    Protected Friend Overridable Function AddDataArray(ByRef shortPara() As Short) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を割る
    ''' </summary>
    ''' <param name="nPara">値</param>
    Protected Friend Overridable Function DivDataArray(ByVal nPara As Integer) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を割る
    ''' </summary>
    ''' <param name="sngPara">値</param>
    Protected Friend Overridable Function DivDataArray(ByVal sngPara As Single) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を割る
    ''' </summary>
    ''' <param name="dblPara">値</param>
    Protected Friend Overridable Function DivDataArray(ByVal dblPara As Double) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を割る
    ''' </summary>
    ''' <param name="sPara">値</param>
    Protected Friend Overridable Function DivDataArray(ByVal sPara As String) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を割る
    ''' </summary>
    ''' <param name="datePara">値</param>
    Protected Friend Overridable Function DivDataArray(ByVal datePara As Date) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を割る
    ''' </summary>
    ''' <param name="shortPara">値</param>
    Protected Friend Overridable Function DivDataArray(ByVal shortPara As Short) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を掛ける
    ''' </summary>
    ''' <param name="nPara">値</param>
    Protected Friend Overridable Function TimesDataArray(ByVal nPara As Integer) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を掛ける
    ''' </summary>
    ''' <param name="sngPara">値</param>
    Protected Friend Overridable Function TimesDataArray(ByVal sngPara As Single) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を掛ける
    ''' </summary>
    ''' <param name="dblPara">値</param>
    Protected Friend Overridable Function TimesDataArray(ByVal dblPara As Double) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を掛ける
    ''' </summary>
    ''' <param name="sPara">値</param>
    Protected Friend Overridable Function TimesDataArray(ByVal sPara As String) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を掛ける
    ''' </summary>
    ''' <param name="datePara">値</param>
    Protected Friend Overridable Function TimesDataArray(ByVal datePara As Date) As Integer
    End Function

    ''' <summary>
    ''' 全ての値に値を掛ける
    ''' </summary>
    ''' <param name="shortPara">値</param>
    Protected Friend Overridable Function TimesDataArray(ByVal shortPara As Short) As Integer
    End Function
End Class
