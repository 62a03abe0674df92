' Holds a set of typed data series, the clsItem objects, in a SortedList keyed by strings, and
' reaches each series either by key or by sorted position. Integer keys become five-digit
' zero-padded strings through GetKey, so sorted position follows numeric key order. Most members
' find one item and pass the call on to it. The collection-wide members loop over every value to
' keep shared settings the same across series: view range, array length, missing-data marker and
' plot defaults. Typed getters cast the stored item to the subclass that matches the ByRef
' argument type, and the hole-data members branch on nItemType, where 0 to 5 select the Int32,
' Single, Double, String, Date and Short subclasses.
Option Explicit On 

''' <summary>
''' Dispose releases only the list reference; it calls nothing on the contained items.
''' </summary>
Public Class clsItemCollection
    Implements IDisposable

    ''' <summary>
    ''' Makes a second Dispose call do nothing; Protected, so a derived class can read it.
    ''' </summary>
    Protected m_blnDisposed As Boolean = False

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'データ
    Private m_sCR As String = Convert.ToChar(13).ToString
    Private m_sLF As String = Convert.ToChar(10).ToString
    Private m_sTAB As String = Convert.ToChar(9).ToString

    ''' <summary>
    ''' Non-generic System.Collections.SortedList: keys are Strings ordered by the default comparer,
    ''' and values are clsItem objects. Position 0 always holds the smallest key, which is why the
    ''' first-item getters read index 0. Add rejects a duplicate key with an ArgumentException.
    ''' </summary>
    Private m_sList As New SortedList

    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    'ライフタイム
    '破棄処理
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            ' Only the reference is dropped; afterwards Count, Clear and every lookup raise
            ' NullReferenceException because each one dereferences m_sList.
            m_sList = Nothing

            m_blnDisposed = True
            ' Tells the runtime not to run a finalizer for this instance; it has no effect when no
            ' finalizer is declared.
            GC.SuppressFinalize(Me)
        End If
    End Sub

#Region "項目を管理"
    '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '項目を管理
    '消去
    Public Sub Clear()
        ' Empties the list but keeps the list object, unlike Dispose; the removed items are not
        ' disposed.
        m_sList.Clear()
    End Sub
    '個数
    Public Function Count() As Integer
        Return m_sList.Count
    End Function
    '列挙のために新しい配列に全てのデータのコピーを作る
    Public Function GetValueList() As IList
        ' Values come in ascending key order, the same order GetByIndex uses, so entry i here is
        ' the item that the ByIndex members reach with nIndex i.
        Return m_sList.GetValueList
    End Function
    '追加
    Public Overloads Sub Add(ByVal sKey As String, ByVal cCond As clsItem)
        ' The key is stored exactly as given. Mixing raw keys such as "7" with padded ones such as
        ' "00012" upsets numeric order, because "7" sorts after "00012".
        m_sList.Add(sKey, cCond)
    End Sub
    Public Overloads Sub Add(ByVal nKey As Integer, ByVal cCond As clsItem)
        ' Integer keys are padded by GetKey, so key 7 is stored as "00007" and ItemByKey(7) finds
        ' it again.
        m_sList.Add(GetKey(nKey), cCond)
    End Sub
    '除去(Index指定)
    Public Sub Remove(ByVal nIndex As Integer)
        ' Out-of-range positions are ignored without notice. With Count 3, nIndex 3 gives 3 > 2
        ' and the call returns; nIndex -1 also returns. A removal shifts every later position down
        ' by one.
        If nIndex > m_sList.Count - 1 OrElse nIndex < 0 Then Exit Sub

        m_sList.RemoveAt(nIndex)
    End Sub
    '項目(key指定)
    Default Public ReadOnly Property ItemByKey(ByVal sKey As String) As clsItem
        Get
            ' SortedList returns Nothing for an unknown key, so a missing key yields Nothing here
            ' rather than an exception. Callers that chain a member onto the result then raise
            ' NullReferenceException.
            Return CType(m_sList.Item(sKey), clsItem)
        End Get
    End Property
    ''' <summary>
    ''' Same lookup after padding, so ItemByKey(12) reads the item stored under "00012".
    ''' </summary>
    Default Public ReadOnly Property ItemByKey(ByVal nKey As Integer) As clsItem
        Get
            Return CType(m_sList.Item(GetKey(nKey)), clsItem)
        End Get
    End Property
    'ソートに用いるkeyを文字列で設定する時にこれを用いる
    Public Function GetKey(ByVal Ch As Integer) As String
        ' The format "00000" pads to at least five digits so that string order equals numeric
        ' order: 7 gives "00007" and 12 gives "00012", which sort 7 before 12, whereas "7" would
        ' sort after "12". From 100000 up the keys have six digits and no longer follow numeric
        ' order ("100000" sorts before "20000"), and -3 becomes "-00003".
        Return Ch.ToString("00000")
    End Function
#End Region

#Region "関数(項目共通)"
    'ビューポイント
    '取得.NOTE:最初のIndexのものから取得する
    Public Sub GetViewPoint(ByRef nViewStartPoint As Integer, ByRef nViewEndPoint As Integer)
        ' Reads only the item at position 0, the one with the smallest key. That value stands for
        ' every item only while the range was set through the collection-wide setters. With no
        ' items, GetByIndex throws ArgumentOutOfRangeException.
        nViewStartPoint = CType(m_sList.GetByIndex(0), clsItem).nViewStartPoint
        nViewEndPoint = CType(m_sList.GetByIndex(0), clsItem).nViewEndPoint
    End Sub
    '設定.NOTE:共通なので全てに対して設定
    Public Sub SetViewPoint(ByVal nViewStartPoint As Integer, ByVal nViewEndPoint As Integer)
        Dim c As clsItem

        ' Writes the same start and end to every item, so the first-item getters keep describing
        ' the whole collection.
        For Each c In m_sList.GetValueList
            c.nViewStartPoint = nViewStartPoint
            c.nViewEndPoint = nViewEndPoint
        Next
    End Sub
    '設定(ポインタ指定).NOTE:共通なので全てに対して設定
    Public Sub SetViewPoint(ByVal c As clsItem, ByVal nViewStartPoint As Integer, ByVal nViewEndPoint As Integer)
        ' Acts on the passed object alone, whether or not it is stored in this collection; the
        ' other items keep their range.
        c.nViewStartPoint = nViewStartPoint
        c.nViewEndPoint = nViewEndPoint
    End Sub
    'スタートポイント
    '取得.NOTE:最初のIndexのものから取得する
    Public Function GetViewStartPoint() As Integer
        ' Same first-item rule as GetViewPoint; an empty collection throws
        ' ArgumentOutOfRangeException.
        Return CType(m_sList.GetByIndex(0), clsItem).nViewStartPoint
    End Function
    '設定.NOTE:共通なので全てに対して設定
    Public Sub SetViewStartPoint(ByVal nViewStartPoint As Integer)
        Dim c As clsItem

        ' Only the start changes; every item keeps its own end point.
        For Each c In m_sList.GetValueList
            c.nViewStartPoint = nViewStartPoint
        Next
    End Sub
    '設定(ポインタ指定).NOTE:共通なので全てに対して設定
    Public Sub SetViewStartPoint(ByVal c As clsItem, ByVal nViewStartPoint As Integer)
        ' Changes the given item only. Unless that item sits at position 0, GetViewStartPoint will
        ' not report the new value.
        c.nViewStartPoint = nViewStartPoint
    End Sub
    'エンドポイント
    '取得.NOTE:最初のIndexのものから取得する
    Public Function GetViewEndPoint() As Integer
        ' Reads position 0 only; throws ArgumentOutOfRangeException when the collection is empty.
        Return CType(m_sList.GetByIndex(0), clsItem).nViewEndPoint
    End Function
    '設定.NOTE:共通なので全てに対して設定
    Public Sub SetViewEndPoint(ByVal nViewEndPoint As Integer)
        Dim c As clsItem

        ' Only the end point changes on each item; start points stay as they were.
        For Each c In m_sList.GetValueList
            c.nViewEndPoint = nViewEndPoint
        Next
    End Sub
    '設定(ポインタ指定).NOTE:共通なので全てに対して設定
    Public Sub SetViewEndPoint(ByVal c As clsItem, ByVal nViewEndPoint As Integer)
        ' Changes the given item only; GetViewEndPoint still reads position 0.
        c.nViewEndPoint = nViewEndPoint
    End Sub
#End Region


#Region "関数(項目別)"
    'nIndexの最大値を一度に設定
    Public Sub SetNumOfData(ByVal nNumOfData As Integer, ByVal blnPreserve As Boolean)
        Dim c As clsItem

        ' SetInit sizes every item first, then the view end is set to the last valid array
        ' position. With nNumOfData 100, each item's end becomes 99; with 0, the end becomes -1.
        SetInit(nNumOfData, blnPreserve)
        For Each c In m_sList.GetValueList
            c.nViewEndPoint = nNumOfData - 1 'DATAのポインタをそのまま入れておく
        Next
    End Sub
    Public Sub SetNumOfData(ByVal nKey As Integer, ByVal nNumOfData As Integer, ByVal blnPreserve As Boolean)
        Dim c As clsItem

        ' Only the keyed item is re-sized, yet the loop below sets nViewEndPoint to nNumOfData - 1
        ' on every item, so the other items' view end follows this length too.
        SetInitByKey(nKey, nNumOfData, blnPreserve)
        For Each c In m_sList.GetValueList
            c.nViewEndPoint = nNumOfData - 1 'DATAのポインタをそのまま入れておく
        Next
    End Sub
    '取得.NOTE:取得時、＝最後のデータのポインタ(Index)から＋１した値で返す(空＝0)
    Public Function GetNumOfData() As Integer
        ' An empty collection reports 0 instead of failing on GetByIndex(0).
        If m_sList.Count = 0 Then
            Return 0
        Else
            ' The count comes from the item at position 0 only; after SetInitByKey, other items
            ' may hold a different length.
            Return GetNumOfDataSub(CType(m_sList.GetByIndex(0), clsItem))
        End If
    End Function
    '取得(key指定).NOTE:取得時、＝最後のデータのポインタ(Index)から＋１した値で返す(空＝0)
    Public Function GetNumOfDataByKey(ByVal nKey As Integer) As Integer
        ' The empty check covers only a collection with no items. A key that is absent makes the
        ' lookup return Nothing, and GetNumOfDataSub then raises NullReferenceException.
        If m_sList.Count = 0 Then
            Return 0
        Else
            Return GetNumOfDataSub(CType(m_sList.Item(GetKey(nKey)), clsItem))
        End If
    End Function
    '取得.NOTE:取得時、＝最後のデータのポインタ(Index)から＋１した値で返す(空＝0)
    Public Function GetNumOfDataSub(ByVal c As clsItem) As Integer
        ' Public, so a caller holding an item can read its count directly; there is no Nothing
        ' check.
        Return c.nNumOfData
    End Function
    '最大数設定(Array初期化)
    'NOTE:ItemType統一用
    Public Sub SetInit(ByVal n As Integer)
        ' Always passes False for blnPreserve, so every item takes the non-preserving path of its
        ' own SetInit.
        For Each c As clsItem In m_sList.GetValueList
            c.SetInit(n, False)
        Next
    End Sub
    'NOTE:blnPreserve統一用
    Public Sub SetInit(ByVal n As Integer, ByVal blnPreserve As Boolean)
        ' The same length and preserve flag go to every item, in key order.
        For Each c As clsItem In m_sList.GetValueList
            c.SetInit(n, blnPreserve)
        Next
    End Sub
    'NOTE:blnPreserve統一用
    Public Sub SetInitByKey(ByVal nKey As Integer, ByVal n As Integer, ByVal blnPreserve As Boolean)
        ' Only the keyed item is re-sized. View end points are not touched here, unlike
        ' SetNumOfData.
        CType(m_sList.Item(GetKey(nKey)), clsItem).SetInit(n, blnPreserve)
    End Sub
    '処理の統合のため一度新しいsubに飛ばす
    Private Sub SetValueByAny(ByVal c As clsItem, ByVal nIndexArray As Integer, ByVal nPara As Integer)
        ' Each private overload receives one .NET type and lets overload resolution on
        ' clsItem.SetValue pick the matching typed version, so the public ByIndex and ByKey
        ' members only have to find the item.
        c.SetValue(nIndexArray, nPara)
    End Sub
    Private Sub SetValueByAny(ByVal c As clsItem, ByVal nIndexArray As Integer, ByVal sngPara As Single)
        c.SetValue(nIndexArray, sngPara)
    End Sub
    Private Sub SetValueByAny(ByVal c As clsItem, ByVal nIndexArray As Integer, ByVal dblPara As Double)
        c.SetValue(nIndexArray, dblPara)
    End Sub
    Private Sub SetValueByAny(ByVal c As clsItem, ByVal nIndexArray As Integer, ByVal sPara As String)
        c.SetValue(nIndexArray, sPara)
    End Sub
    Private Sub SetValueByAny(ByVal c As clsItem, ByVal nIndexArray As Integer, ByVal datePara As Date)
        c.SetValue(nIndexArray, datePara)
    End Sub
    Private Sub SetValueByAny(ByVal c As clsItem, ByVal nIndexArray As Integer, ByVal shortPara As Short)
        c.SetValue(nIndexArray, shortPara)
    End Sub
    'Index指定
    '設定(整数・index指定)
    Public Sub SetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByVal nPara As Integer)
        ' nIndex counts from 0 in ascending key order, and a value outside 0 to Count - 1 throws
        ' ArgumentOutOfRangeException. nIndexArray is handed to the item unchanged as the position
        ' inside its data array.
        SetValueByAny(CType(m_sList.GetByIndex(nIndex), clsItem), nIndexArray, nPara)
    End Sub
    '設定(小数点数・index指定)
    Public Sub SetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByVal sngPara As Single)
        ' A literal such as 1.5 is a Double in VB and selects the Double overload below, so a
        ' Single needs a typed variable or the F suffix.
        SetValueByAny(CType(m_sList.GetByIndex(nIndex), clsItem), nIndexArray, sngPara)
    End Sub
    Public Sub SetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByVal dblPara As Double)
        SetValueByAny(CType(m_sList.GetByIndex(nIndex), clsItem), nIndexArray, dblPara)
    End Sub
    '設定(文字列・index指定)
    Public Sub SetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByVal sPara As String)
        SetValueByAny(CType(m_sList.GetByIndex(nIndex), clsItem), nIndexArray, sPara)
    End Sub
    '設定(日付・index指定)
    Public Sub SetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByVal datePara As Date)
        SetValueByAny(CType(m_sList.GetByIndex(nIndex), clsItem), nIndexArray, datePara)
    End Sub
    '設定(短整数・index指定)
    Public Sub SetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByVal shortPara As Short)
        ' A bare integer literal resolves to the Integer overload, so Short values need a Short
        ' variable or the S suffix.
        SetValueByAny(CType(m_sList.GetByIndex(nIndex), clsItem), nIndexArray, shortPara)
    End Sub

    'key指定
    '設定(整数・key指定)
    Public Sub SetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByVal nPara As Integer)
        ' The integer key is padded inside ItemByKey, so SetValueByKey(7, ...) targets "00007". An
        ' absent key gives Nothing, and SetValueByAny then fails with NullReferenceException.
        SetValueByAny(ItemByKey(nKey), nIndexArray, nPara)
    End Sub
    '設定(小数点数・key指定)
    Public Sub SetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByVal sngPara As Single)
        SetValueByAny(ItemByKey(nKey), nIndexArray, sngPara)
    End Sub
    Public Sub SetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByVal dblPara As Double)
        SetValueByAny(ItemByKey(nKey), nIndexArray, dblPara)
    End Sub
    '設定(文字列・key指定)
    Public Sub SetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByVal sPara As String)
        SetValueByAny(ItemByKey(nKey), nIndexArray, sPara)
    End Sub
    '設定(日付・key指定)
    Public Sub SetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByVal datePara As Date)
        SetValueByAny(ItemByKey(nKey), nIndexArray, datePara)
    End Sub
    '設定(短整数・key指定)
    Public Sub SetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByVal shortPara As Short)
        SetValueByAny(ItemByKey(nKey), nIndexArray, shortPara)
    End Sub

    '設定(文字列・key指定)
    Public Sub SetValueByKey(ByVal sKey As String, ByVal nIndexArray As Integer, ByVal nPara As Integer)
        ' String-key overloads use the text exactly as stored, without padding. For an item added
        ' with integer key 7, pass "00007", not "7".
        SetValueByAny(Me.ItemByKey(sKey), nIndexArray, nPara)
    End Sub
    '設定(小数点数・key指定)
    Public Sub SetValueByKey(ByVal sKey As String, ByVal nIndexArray As Integer, ByVal sngPara As Single)
        SetValueByAny(ItemByKey(sKey), nIndexArray, sngPara)
    End Sub
    Public Sub SetValueByKey(ByVal sKey As String, ByVal nIndexArray As Integer, ByVal dblPara As Double)
        SetValueByAny(ItemByKey(sKey), nIndexArray, dblPara)
    End Sub
    '設定(文字列・key指定)
    Public Sub SetValueByKey(ByVal sKey As String, ByVal nIndexArray As Integer, ByVal sPara As String)
        SetValueByAny(ItemByKey(sKey), nIndexArray, sPara)
    End Sub
    '設定(日付・key指定)
    Public Sub SetValueByKey(ByVal sKey As String, ByVal nIndexArray As Integer, ByVal datePara As Date)
        SetValueByAny(ItemByKey(sKey), nIndexArray, datePara)
    End Sub
    '設定(短整数・key指定)
    Public Sub SetValueByKey(ByVal sKey As String, ByVal nIndexArray As Integer, ByVal shortPara As Short)
        SetValueByAny(ItemByKey(sKey), nIndexArray, shortPara)
    End Sub

    '取得(整数・index指定)
    Public Sub GetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByRef nPara As Integer)
        ' Unlike the setters, the getters cast to the concrete subclass chosen by the ByRef
        ' argument's type. The item must really be a clsItemInt32; reading a Single item through
        ' this overload throws InvalidCastException.
        CType(m_sList.GetByIndex(nIndex), clsItemInt32).GetValue(nIndexArray, nPara)
    End Sub
    '取得(小数点数・index指定)
    Public Sub GetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByRef sngPara As Single)
        ' Needs a clsItemSingle at that position; any other subclass throws InvalidCastException.
        CType(m_sList.GetByIndex(nIndex), clsItemSingle).GetValue(nIndexArray, sngPara)
    End Sub
    Public Sub GetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByRef dblPara As Double)
        CType(m_sList.GetByIndex(nIndex), clsItemDouble).GetValue(nIndexArray, dblPara)
    End Sub
    '取得(文字列・index指定)
    Public Sub GetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByRef sPara As String)
        CType(m_sList.GetByIndex(nIndex), clsItemString).GetValue(nIndexArray, sPara)
    End Sub
    '取得(日付・index指定)
    Public Sub GetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByRef datePara As Date)
        CType(m_sList.GetByIndex(nIndex), clsItemDate).GetValue(nIndexArray, datePara)
    End Sub
    '取得(短整数・index指定)
    Public Sub GetValueByIndex(ByVal nIndex As Integer, ByVal nIndexArray As Integer, ByRef shortPara As Short)
        CType(m_sList.GetByIndex(nIndex), clsItemShort).GetValue(nIndexArray, shortPara)
    End Sub

    '取得(整数・key指定)
    Public Sub GetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByRef nPara As Integer)
        ' The key is padded first. A missing key makes the cast yield Nothing and GetValue then
        ' raises NullReferenceException; a type mismatch raises InvalidCastException.
        CType(m_sList.Item(GetKey(nKey)), clsItemInt32).GetValue(nIndexArray, nPara)
    End Sub
    '取得(小数点数・key指定)
    Public Sub GetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByRef sngPara As Single)
        CType(m_sList.Item(GetKey(nKey)), clsItemSingle).GetValue(nIndexArray, sngPara)
    End Sub
    Public Sub GetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByRef dblPara As Double)
        CType(m_sList.Item(GetKey(nKey)), clsItemDouble).GetValue(nIndexArray, dblPara)
    End Sub
    '取得(文字列・key指定)
    Public Sub GetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByRef sPara As String)
        CType(m_sList.Item(GetKey(nKey)), clsItemString).GetValue(nIndexArray, sPara)
    End Sub
    '取得(日付・key指定)
    Public Sub GetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByRef datePara As Date)
        CType(m_sList.Item(GetKey(nKey)), clsItemDate).GetValue(nIndexArray, datePara)
    End Sub
    '取得(短整数・key指定)
    Public Sub GetValueByKey(ByVal nKey As Integer, ByVal nIndexArray As Integer, ByRef shortPara As Short)
        CType(m_sList.Item(GetKey(nKey)), clsItemShort).GetValue(nIndexArray, shortPara)
    End Sub
#End Region


    'Max/Min設定
    Public Sub SetBoolean_MaxMin(ByVal blnPara As Boolean)
        Dim c As clsItem

        ' The same flag goes onto every item; what it switches is decided inside clsItem.
        For Each c In m_sList.GetValueList
            c.blnMaxMin = blnPara
        Next
    End Sub
    Public Sub SetMaxMin()
        Dim c As clsItem

        ' Runs SetMaxMin on each item in key order; the items do the work.
        For Each c In m_sList.GetValueList
            c.SetMaxMin()
        Next
    End Sub

    '数値の大小チェック用変数に値を入れる(最大・最小サーチ)
    'nIndex指定
    '取得(整数・index指定)
    '取得(小数点数・nIndex指定)
    Public Sub GetMaxValueByIndex(ByVal nIndex As Integer, ByRef nIndexArray As Integer, ByRef nPara As Integer)
        ' GetMaxMin takes four slots in the order max value, min value, max position, min
        ' position, the same order SetDatasMaxMinDefault reads them in. Here the maximum and its
        ' array position come back through nPara and nIndexArray. Nothing is passed for the two
        ' min slots, so those results are dropped.
        CType(m_sList.GetByIndex(nIndex), clsItem).GetMaxMin(nPara, Nothing, nIndexArray, Nothing)
    End Sub
    Public Sub GetMaxValueByIndex(ByVal nIndex As Integer, ByRef nIndexArray As Integer, ByRef sngPara As Single)
        ' Same slot layout; the value type selects which GetMaxMin overload the item runs.
        CType(m_sList.GetByIndex(nIndex), clsItem).GetMaxMin(sngPara, Nothing, nIndexArray, Nothing)
    End Sub
    Public Sub GetMaxValueByIndex(ByVal nIndex As Integer, ByRef nIndexArray As Integer, ByRef dblPara As Double)
        CType(m_sList.GetByIndex(nIndex), clsItem).GetMaxMin(dblPara, Nothing, nIndexArray, Nothing)
    End Sub
    Public Sub GetMaxValueByIndex(ByVal nIndex As Integer, ByRef nIndexArray As Integer, ByRef shortPara As Short)
        CType(m_sList.GetByIndex(nIndex), clsItem).GetMaxMin(shortPara, Nothing, nIndexArray, Nothing)
    End Sub
    'nKey指定
    '取得(整数・nKey指定)
    Public Sub GetMaxValueByKey(ByVal nKey As Integer, ByRef nIndexArray As Integer, ByRef nPara As Integer)
        ' Key form of the same call; ItemByKey pads the key and returns Nothing for an absent one.
        ItemByKey(nKey).GetMaxMin(nPara, Nothing, nIndexArray, Nothing)
    End Sub
    '取得(小数点数・nKey指定)
    Public Sub GetMaxValueByKey(ByVal nKey As Integer, ByRef nIndexArray As Integer, ByRef sngPara As Single)
        ItemByKey(nKey).GetMaxMin(sngPara, Nothing, nIndexArray, Nothing)
    End Sub
    Public Sub GetMaxValueByKey(ByVal nKey As Integer, ByRef nIndexArray As Integer, ByRef dblPara As Double)
        ItemByKey(nKey).GetMaxMin(dblPara, Nothing, nIndexArray, Nothing)
    End Sub
    Public Sub GetMaxValueByKey(ByVal nKey As Integer, ByRef nIndexArray As Integer, ByRef shortPara As Short)
        ItemByKey(nKey).GetMaxMin(shortPara, Nothing, nIndexArray, Nothing)
    End Sub

    'Index指定
    '取得(整数・index指定)
    '取得(小数点数・nIndex指定)
    Public Sub GetMinValueByIndex(ByVal nIndex As Integer, ByRef nIndexArray As Integer, ByRef nPara As Integer)
        ' Mirror of the max getters: Nothing fills the max slots, and nPara and nIndexArray
        ' receive the minimum and its array position.
        CType(m_sList.GetByIndex(nIndex), clsItem).GetMaxMin(Nothing, nPara, Nothing, nIndexArray)
    End Sub
    Public Sub GetMinValueByIndex(ByVal nIndex As Integer, ByRef nIndexArray As Integer, ByRef sngPara As Single)
        CType(m_sList.GetByIndex(nIndex), clsItem).GetMaxMin(Nothing, sngPara, Nothing, nIndexArray)
    End Sub
    Public Sub GetMinValueByIndex(ByVal nIndex As Integer, ByRef nIndexArray As Integer, ByRef dblPara As Double)
        CType(m_sList.GetByIndex(nIndex), clsItem).GetMaxMin(Nothing, dblPara, Nothing, nIndexArray)
    End Sub
    Public Sub GetMinValueByIndex(ByVal nIndex As Integer, ByRef nIndexArray As Integer, ByRef shortPara As Short)
        CType(m_sList.GetByIndex(nIndex), clsItem).GetMaxMin(Nothing, shortPara, Nothing, nIndexArray)
    End Sub
    'Key指定
    '取得(整数・Key指定)
    '取得(小数点数・Key指定)
    Public Sub GetMinValueByKey(ByVal nKey As Integer, ByRef nIndexArray As Integer, ByRef nPara As Integer)
        ' Key form; an absent key gives NullReferenceException.
        ItemByKey(nKey).GetMaxMin(Nothing, nPara, Nothing, nIndexArray)
    End Sub
    Public Sub GetMinValueByKey(ByVal nKey As Integer, ByRef nIndexArray As Integer, ByRef sngPara As Single)
        ItemByKey(nKey).GetMaxMin(Nothing, sngPara, Nothing, nIndexArray)
    End Sub
    Public Sub GetMinValueByKey(ByVal nKey As Integer, ByRef nIndexArray As Integer, ByRef dblPara As Double)
        ItemByKey(nKey).GetMaxMin(Nothing, dblPara, Nothing, nIndexArray)
    End Sub
    Public Sub GetMinValueByKey(ByVal nKey As Integer, ByRef nIndexArray As Integer, ByRef shortPara As Short)
        ItemByKey(nKey).GetMaxMin(Nothing, shortPara, Nothing, nIndexArray)
    End Sub

    '数値の書式設定を行った後の内容の取得
    'Index指定
    Public Function GetValueStringByIndex(ByVal nIndex As Integer, _
                                              ByVal nIndexArray As Integer) As String
        ' Text for one array element, produced by the item itself; the WithFormat variants ask the
        ' item for its formatted text instead.
        Return CType(m_sList.GetByIndex(nIndex), clsItem).GetValueString(nIndexArray)
    End Function
    'Key指定
    Public Function GetValueStringByKey(ByVal nKey As Integer, _
                                              ByVal nIndexArray As Integer) As String
        Return ItemByKey(nKey).GetValueString(nIndexArray)
    End Function
    'Key指定
    Public Function GetValueStringByKey(ByVal sKey As String, _
                                              ByVal nIndexArray As Integer) As String
        ' String key used as stored, without padding.
        Return ItemByKey(sKey).GetValueString(nIndexArray)
    End Function
    'Index指定
    Public Function GetValueStringByIndex(ByVal nIndex As Integer, _
                                              ByVal nIndexArray As Integer, _
                                              ByVal nIndexSel As Integer, _
                                              ByVal nIndexArraySel As Integer) As String
        Dim i As Integer, j As Integer
        Dim sRet As String = String.Empty

        ' Builds a tab-separated block in which the outer loop walks array positions (rows) and
        ' the inner loop walks items (columns). Items 0 to 1 and positions 5 to 6 give v(0,5) TAB
        ' v(1,5) CR v(0,6) TAB v(1,6) CR. Rows end with CR alone, not CR LF. If nIndexSel < nIndex
        ' or nIndexArraySel < nIndexArray, the result is an empty string.
        For j = nIndexArray To nIndexArraySel
            For i = nIndex To nIndexSel
                sRet &= GetValueStringByIndex(i, j)
                ' The last column gets the row end instead of a tab, so no tab is left before CR.
                If i = nIndexSel Then
                    sRet &= m_sCR
                Else
                    sRet &= m_sTAB
                End If
            Next
        Next
        Return sRet
    End Function

    'Indexによる取り出し
    'Index指定
    Public Function GetValueStringWithFormatByIndex(ByVal nIndex As Integer, _
                                              ByVal nIndexArray As Integer) As String
        ' Passes one array position to the item's GetValueStringWithFormat.
        Return CType(m_sList.GetByIndex(nIndex), clsItem).GetValueStringWithFormat(nIndexArray)
    End Function
    'Key指定
    Public Function GetValueStringWithFormatByKey(ByVal nKey As Integer, _
                                              ByVal nIndexArray As Integer) As String
        Return ItemByKey(nKey).GetValueStringWithFormat(nIndexArray)
    End Function
    'Key指定
    Public Function GetValueStringWithFormatByKey(ByVal sKey As String, _
                                              ByVal nIndexArray As Integer) As String
        ' String key used as stored.
        Return ItemByKey(sKey).GetValueStringWithFormat(nIndexArray)
    End Function
    'Index指定
    Public Function GetValueStringWithFormatByIndex(ByVal nIndex As Integer, _
                                              ByVal nIndexArray As Integer, _
                                              ByVal nIndexSel As Integer, _
                                              ByVal nIndexArraySel As Integer, _
                                              ByVal sLineDelim As String) As String
        Dim i As Integer, j As Integer
        Dim sRet As String = String.Empty

        ' Same row and column layout as the plain range builder, but each row ends with the
        ' caller's sLineDelim. If sLineDelim is Nothing, the &= appends nothing and the rows run
        ' together.
        For j = nIndexArray To nIndexArraySel
            For i = nIndex To nIndexSel
                sRet &= GetValueStringWithFormatByIndex(i, j)
                If i = nIndexSel Then
                    sRet &= sLineDelim
                Else
                    sRet &= m_sTAB
                End If
            Next
        Next
        Return sRet
    End Function

    'Array関連
    '設定.NOTE:項目(key指定).百項型による区分無し
    Public Sub SetDataArrayByKey(ByVal nKey As Integer, ByRef nPara() As Integer)
        ' The array is passed ByRef straight into the item's SetDataArray. Any element type is
        ' accepted here, because the call goes through the clsItem base and overload resolution
        ' picks the typed version.
        CType(m_sList.Item(GetKey(nKey)), clsItem).SetDataArray(nPara)
    End Sub
    Public Sub SetDataArrayByKey(ByVal nKey As Integer, ByRef sngPara() As Single)
        CType(m_sList.Item(GetKey(nKey)), clsItem).SetDataArray(sngPara)
    End Sub
    Public Sub SetDataArrayByKey(ByVal nKey As Integer, ByRef dblPara() As Double)
        CType(m_sList.Item(GetKey(nKey)), clsItem).SetDataArray(dblPara)
    End Sub
    Public Sub SetDataArrayByKey(ByVal nKey As Integer, ByRef sPara() As String)
        CType(m_sList.Item(GetKey(nKey)), clsItem).SetDataArray(sPara)
    End Sub
    Public Sub SetDataArrayByKey(ByVal nKey As Integer, ByRef datePara() As Date)
        CType(m_sList.Item(GetKey(nKey)), clsItem).SetDataArray(datePara)
    End Sub
    Public Sub SetDataArrayByKey(ByVal nKey As Integer, ByRef shortPara() As Short)
        CType(m_sList.Item(GetKey(nKey)), clsItem).SetDataArray(shortPara)
    End Sub
    '取得.NOTE:項目(key指定).百項型による区分無し
    Public Sub GetDataArrayByIndex(ByVal nIndex As Integer, ByRef nPara() As Integer)
        ' ByRef lets the item's GetDataArray assign a new array to the caller's variable; the item
        ' is found by sorted position.
        CType(m_sList.GetByIndex(nIndex), clsItem).GetDataArray(nPara)
    End Sub
    Public Sub GetDataArrayByIndex(ByVal nIndex As Integer, ByRef sngPara() As Single)
        CType(m_sList.GetByIndex(nIndex), clsItem).GetDataArray(sngPara)
    End Sub
    Public Sub GetDataArrayByIndex(ByVal nIndex As Integer, ByRef dblPara() As Double)
        CType(m_sList.GetByIndex(nIndex), clsItem).GetDataArray(dblPara)
    End Sub
    Public Sub GetDataArrayByIndex(ByVal nIndex As Integer, ByRef sPara() As String)
        CType(m_sList.GetByIndex(nIndex), clsItem).GetDataArray(sPara)
    End Sub
    Public Sub GetDataArrayByIndex(ByVal nIndex As Integer, ByRef datePara() As Date)
        CType(m_sList.GetByIndex(nIndex), clsItem).GetDataArray(datePara)
    End Sub
    Public Sub GetDataArrayByIndex(ByVal nIndex As Integer, ByRef shortPara() As Short)
        CType(m_sList.GetByIndex(nIndex), clsItem).GetDataArray(shortPara)
    End Sub
    '取得.NOTE:項目(key指定).百項型による区分無し
    Public Sub GetDataArrayByKey(ByVal nKey As Integer, ByRef nPara() As Integer)
        ' Key form; an absent key gives Nothing from ItemByKey, and the call raises
        ' NullReferenceException.
        ItemByKey(nKey).GetDataArray(nPara)
    End Sub
    Public Sub GetDataArrayByKey(ByVal nKey As Integer, ByRef sngPara() As Single)
        ItemByKey(nKey).GetDataArray(sngPara)
    End Sub
    Public Sub GetDataArrayByKey(ByVal nKey As Integer, ByRef dblPara() As Double)
        ItemByKey(nKey).GetDataArray(dblPara)
    End Sub
    Public Sub GetDataArrayByKey(ByVal nKey As Integer, ByRef sPara() As String)
        ItemByKey(nKey).GetDataArray(sPara)
    End Sub
    Public Sub GetDataArrayByKey(ByVal nKey As Integer, ByRef datePara() As Date)
        ItemByKey(nKey).GetDataArray(datePara)
    End Sub
    Public Sub GetDataArrayByKey(ByVal nKey As Integer, ByRef shortPara() As Short)
        ItemByKey(nKey).GetDataArray(shortPara)
    End Sub
    '加算
    '数値項目
    '整数
    Public Function AddDataArrayByKey(ByVal nKey As Integer, ByRef nPara() As Integer) As Integer
        ' The arithmetic members cast to the subclass that matches the array's element type, so
        ' the keyed item must be of that type or InvalidCastException is thrown. AddDataArray's
        ' Integer result is returned unchanged.
        Return CType(m_sList.Item(GetKey(nKey)), clsItemInt32).AddDataArray(nPara)
    End Function
    '小数点数
    Public Function AddDataArrayByKey(ByVal nKey As Integer, ByRef sngPara() As Single) As Integer
        Return CType(m_sList.Item(GetKey(nKey)), clsItemSingle).AddDataArray(sngPara)
    End Function
    Public Function AddDataArrayByKey(ByVal nKey As Integer, ByRef dblPara() As Double) As Integer
        Return CType(m_sList.Item(GetKey(nKey)), clsItemDouble).AddDataArray(dblPara)
    End Function
    '文字列
    Public Function AddDataArrayByKey(ByVal nKey As Integer, ByRef sPara() As String) As Integer
        Return CType(m_sList.Item(GetKey(nKey)), clsItemString).AddDataArray(sPara)
    End Function
    '日付
    Public Function AddDataArrayByKey(ByVal nKey As Integer, ByRef datePara() As Date) As Integer
        Return CType(m_sList.Item(GetKey(nKey)), clsItemDate).AddDataArray(datePara)
    End Function
    '短整数
    Public Function AddDataArrayByKey(ByVal nKey As Integer, ByRef shortPara() As Short) As Integer
        Return CType(m_sList.Item(GetKey(nKey)), clsItemShort).AddDataArray(shortPara)
    End Function
    '除算
    '数値項目
    '小数点数
    Public Function DivDataArrayByKey(ByVal nKey As Integer, ByVal sngPara As Single) As Integer
        ' Division and multiplication exist only for Single and Double items. An Integer argument
        ' such as 2 resolves to this Single overload, because Single widens to Double, so a Double
        ' item needs 2.0 or a Double variable.
        Return CType(m_sList.Item(GetKey(nKey)), clsItemSingle).DivDataArray(sngPara)
    End Function
    Public Function DivDataArrayByKey(ByVal nKey As Integer, ByVal dblPara As Double) As Integer
        Return CType(m_sList.Item(GetKey(nKey)), clsItemDouble).DivDataArray(dblPara)
    End Function
    '乗算
    '数値項目
    '小数点数
    Public Function TimesDataArrayByKey(ByVal nKey As Integer, ByVal sngPara As Single) As Integer
        ' Same overload rule as division: this overload requires a clsItemSingle.
        Return CType(m_sList.Item(GetKey(nKey)), clsItemSingle).TimesDataArray(sngPara)
    End Function
    Public Function TimesDataArrayByKey(ByVal nKey As Integer, ByVal dblPara As Double) As Integer
        Return CType(m_sList.Item(GetKey(nKey)), clsItemDouble).TimesDataArray(dblPara)
    End Function

#Region "欠損データ関連"
    '同型が複数になった場合は番号を指示する
    '欠損データ用変数関連 SET
    Public Sub SetHoleData(ByVal nKey As Integer, ByVal nHoleData As Integer)
        Dim c As clsItem

        ' The key is padded here, and ItemByKey then receives a String, so its String overload
        ' runs; the result equals ItemByKey(nKey).
        c = ItemByKey(GetKey(nKey))
        ' The marker is stored only for type 0, the clsItemInt32 case. For any other type the call
        ' does nothing and reports nothing, instead of raising InvalidCastException.
        If c.nItemType = 0 Then
            CType(c, clsItemInt32).nHoleData = nHoleData
        End If
    End Sub
    Public Sub SetHoleData(ByVal nKey As Integer, ByVal sngHoleData As Single)
        Dim c As clsItem

        c = ItemByKey(GetKey(nKey))
        ' Stored only for type 1, the Single subclass.
        If c.nItemType = 1 Then
            CType(c, clsItemSingle).sngHoleData = sngHoleData
        End If
    End Sub
    Public Sub SetHoleData(ByVal nKey As Integer, ByVal dblHoleData As Double)
        Dim c As clsItem

        c = ItemByKey(GetKey(nKey))
        ' Stored only for type 2, the Double subclass.
        If c.nItemType = 2 Then
            CType(c, clsItemDouble).dblHoleData = dblHoleData
        End If
    End Sub
    Public Sub SetHoleData(ByVal nKey As Integer, ByVal sHoleData As String)
        Dim c As clsItem

        c = ItemByKey(GetKey(nKey))
        ' The text overload accepts every item type and parses the string to the item's own type,
        ' so "-999" becomes Integer -999 for type 0 or Double -999 for type 2. Parse follows the
        ' current culture and throws FormatException on text it cannot read; Integer.Parse and
        ' Short.Parse also throw OverflowException out of range. A type outside 0 to 5 is ignored.
        Select Case c.nItemType
            Case 0
                CType(c, clsItemInt32).nHoleData = Integer.Parse(sHoleData)
            Case 1
                CType(c, clsItemSingle).sngHoleData = Single.Parse(sHoleData)
            Case 2
                CType(c, clsItemDouble).dblHoleData = Double.Parse(sHoleData)
            Case 3
                ' Type 3 keeps the text unchanged, Nothing included.
                CType(c, clsItemString).sHoleData = sHoleData
            Case 4
                CType(c, clsItemDate).dateHoleData = Date.Parse(sHoleData)
            Case 5
                CType(c, clsItemShort).shortHoleData = Short.Parse(sHoleData)
        End Select
    End Sub
    Public Sub SetHoleData(ByVal nKey As Integer, ByVal dateHoleData As Date)
        Dim c As clsItem

        c = ItemByKey(GetKey(nKey))
        ' Stored only for type 4, the Date subclass.
        If c.nItemType = 4 Then
            CType(c, clsItemDate).dateHoleData = dateHoleData
        End If
    End Sub
    Public Sub SetHoleData(ByVal nKey As Integer, ByVal shortHoleData As Short)
        Dim c As clsItem

        c = ItemByKey(GetKey(nKey))
        ' Stored only for type 5, the Short subclass.
        If c.nItemType = 5 Then
            CType(c, clsItemShort).shortHoleData = shortHoleData
        End If
    End Sub

    '同型しかない場合は省略可能
    Public Sub SetHoleData(ByVal nHoleData As Integer)
        Dim c As clsItem

        ' Writes to every type-0 item and skips the rest. There is no collection-wide String or
        ' Date overload, so those types must be set per key.
        For Each c In m_sList.GetValueList
            If c.nItemType = 0 Then
                CType(c, clsItemInt32).nHoleData = nHoleData
            End If
        Next
    End Sub
    Public Sub SetHoleData(ByVal sngHoleData As Single)
        Dim c As clsItem

        For Each c In m_sList.GetValueList
            ' Every type-1 item receives the Single marker.
            If c.nItemType = 1 Then
                CType(c, clsItemSingle).sngHoleData = sngHoleData
            End If
        Next
    End Sub
    Public Sub SetHoleData(ByVal dblHoleData As Double)
        Dim c As clsItem

        For Each c In m_sList.GetValueList
            ' Every type-2 item receives the Double marker.
            If c.nItemType = 2 Then
                CType(c, clsItemDouble).dblHoleData = dblHoleData
            End If
        Next
    End Sub
    Public Sub SetHoleData(ByVal shortHoleData As Short)
        Dim c As clsItem

        For Each c In m_sList.GetValueList
            ' Every type-5 item receives the Short marker.
            If c.nItemType = 5 Then
                CType(c, clsItemShort).shortHoleData = shortHoleData
            End If
        Next
    End Sub
    '欠損データ用変数関連 GET
    Public Sub GetHoleData(ByVal nKey As Integer, ByRef nHoleData As Integer)
        Dim c As clsItem

        ' Per-key getters leave the ByRef argument untouched when the type differs, so the caller
        ' gets back whatever it passed in.
        c = ItemByKey(GetKey(nKey))
        If c.nItemType = 0 Then
            nHoleData = CType(c, clsItemInt32).nHoleData
        End If
    End Sub
    Public Sub GetHoleData(ByVal nKey As Integer, ByRef sngHoleData As Single)
        Dim c As clsItem

        c = ItemByKey(GetKey(nKey))
        If c.nItemType = 1 Then
            sngHoleData = CType(c, clsItemSingle).sngHoleData
        End If
    End Sub
    Public Sub GetHoleData(ByVal nKey As Integer, ByRef dblHoleData As Double)
        Dim c As clsItem

        c = ItemByKey(GetKey(nKey))
        If c.nItemType = 2 Then
            dblHoleData = CType(c, clsItemDouble).dblHoleData
        End If
    End Sub
    Public Sub GetHoleData(ByVal nKey As Integer, ByRef sHoleData As String)
        Dim c As clsItem

        c = ItemByKey(GetKey(nKey))
        ' Turns the stored marker into text with ToString under the current culture, so Double and
        ' Date markers can read differently between cultures. An unknown type leaves sHoleData
        ' unchanged.
        Select Case c.nItemType
            Case 0
                sHoleData = CType(c, clsItemInt32).nHoleData.ToString
            Case 1
                sHoleData = CType(c, clsItemSingle).sngHoleData.ToString
            Case 2
                sHoleData = CType(c, clsItemDouble).dblHoleData.ToString
            Case 3
                sHoleData = CType(c, clsItemString).sHoleData
            Case 4
                sHoleData = CType(c, clsItemDate).dateHoleData.ToString
            Case 5
                sHoleData = CType(c, clsItemShort).shortHoleData.ToString
        End Select
    End Sub
    Public Sub GetHoleData(ByVal nKey As Integer, ByRef dateHoleData As Date)
        Dim c As clsItem

        c = ItemByKey(GetKey(nKey))
        If c.nItemType = 4 Then
            dateHoleData = CType(c, clsItemDate).dateHoleData
        End If
    End Sub
    Public Sub GetHoleData(ByVal nKey As Integer, ByRef shortHoleData As Short)
        Dim c As clsItem

        c = ItemByKey(GetKey(nKey))
        If c.nItemType = 5 Then
            shortHoleData = CType(c, clsItemShort).shortHoleData
        End If
    End Sub

    '同型しかない場合は省略可能
    Public Sub GetHoleData(ByRef nHoleData As Integer)
        Dim c As clsItem

        ' Takes the marker from the first type-0 item in key order and stops; later items of that
        ' type are never read. If there is none, nHoleData keeps its input value.
        For Each c In m_sList.GetValueList
            If c.nItemType = 0 Then
                nHoleData = CType(c, clsItemInt32).nHoleData
                Exit Sub
            End If
        Next
    End Sub
    Public Sub GetHoleData(ByRef sngHoleData As Single)
        Dim c As clsItem

        For Each c In m_sList.GetValueList
            ' First type-1 item in key order wins; otherwise the argument is unchanged.
            If c.nItemType = 1 Then
                sngHoleData = CType(c, clsItemSingle).sngHoleData
                Exit Sub
            End If
        Next
    End Sub
    Public Sub GetHoleData(ByRef dblHoleData As Double)
        Dim c As clsItem

        For Each c In m_sList.GetValueList
            ' First type-2 item in key order wins; otherwise the argument is unchanged.
            If c.nItemType = 2 Then
                dblHoleData = CType(c, clsItemDouble).dblHoleData
                Exit Sub
            End If
        Next
    End Sub
    Public Sub GetHoleData(ByRef shortHoleData As Short)
        Dim c As clsItem

        For Each c In m_sList.GetValueList
            ' First type-5 item in key order wins; otherwise the argument is unchanged.
            If c.nItemType = 5 Then
                shortHoleData = CType(c, clsItemShort).shortHoleData
                Exit Sub
            End If
        Next
    End Sub
#End Region

#Region "書式設定関連"
    Public Sub GetLastValueByIndex(ByVal nIndex As Integer, ByRef nPara As Integer)

        ' The guard uses GetNumOfData, which reads the count of the item at position 0, not of the
        ' item at nIndex. With no items, or an empty first item, the result is 0 and no lookup
        ' happens.
        If GetNumOfData() = 0 Then
            nPara = 0
            Exit Sub
        End If

        ' The last position is the first item's count minus 1: if that item holds 50 values,
        ' position 49 of item nIndex is read. That is item nIndex's own last value only when both
        ' have the same length. The cast requires a clsItemInt32 at nIndex.
        CType(m_sList.GetByIndex(nIndex), clsItemInt32).GetValue(GetNumOfData - 1, nPara)
    End Sub
    Public Sub GetLastValueByIndex(ByVal nIndex As Integer, ByRef sngPara As Single)

        If GetNumOfData() = 0 Then
            sngPara = 0
            Exit Sub
        End If

        ' Same rule; requires a clsItemSingle at nIndex.
        CType(m_sList.GetByIndex(nIndex), clsItemSingle).GetValue(GetNumOfData - 1, sngPara)
    End Sub
    Public Sub GetLastValueByIndex(ByVal nIndex As Integer, ByRef dblPara As Double)

        If GetNumOfData() = 0 Then
            dblPara = 0
            Exit Sub
        End If

        ' Same rule; requires a clsItemDouble at nIndex.
        CType(m_sList.GetByIndex(nIndex), clsItemDouble).GetValue(GetNumOfData - 1, dblPara)
    End Sub
    Public Sub GetLastValueByIndex(ByVal nIndex As Integer, ByRef shortPara As Short)

        If GetNumOfData() = 0 Then
            shortPara = 0
            Exit Sub
        End If

        ' Same rule; requires a clsItemShort at nIndex.
        CType(m_sList.GetByIndex(nIndex), clsItemShort).GetValue(GetNumOfData - 1, shortPara)
    End Sub
    'key指定
    Public Sub GetLastValueByKey(ByVal nKey As Integer, ByRef nPara As Integer)

        ' The keyed form uses the same first-item count; the key is not checked before this guard.
        If GetNumOfData() = 0 Then
            nPara = 0
            Exit Sub
        End If

        ' A missing key makes the cast yield Nothing, and GetValue then raises
        ' NullReferenceException.
        CType(m_sList.Item(GetKey(nKey)), clsItemInt32).GetValue(GetNumOfData - 1, nPara)
    End Sub
    Public Sub GetLastValueByKey(ByVal nKey As Integer, ByRef sngPara As Single)

        If GetNumOfData() = 0 Then
            sngPara = 0
            Exit Sub
        End If

        CType(m_sList.Item(GetKey(nKey)), clsItemSingle).GetValue(GetNumOfData - 1, sngPara)
    End Sub
    Public Sub GetLastValueByKey(ByVal nKey As Integer, ByRef dblPara As Double)

        If GetNumOfData() = 0 Then
            dblPara = 0
            Exit Sub
        End If

        CType(m_sList.Item(GetKey(nKey)), clsItemDouble).GetValue(GetNumOfData - 1, dblPara)
    End Sub
    Public Sub GetLastValueByKey(ByVal nKey As Integer, ByRef shortPara As Short)

        If GetNumOfData() = 0 Then
            shortPara = 0
            Exit Sub
        End If

        CType(m_sList.Item(GetKey(nKey)), clsItemShort).GetValue(GetNumOfData - 1, shortPara)
    End Sub

    '1.Chの番号．
    'キーで指定
    Public Sub SetChNoByKey(ByVal nKey As Integer, ByVal nChNo As Integer)
        ' The channel number goes straight onto the item's nChSeries. A missing key raises
        ' NullReferenceException because ItemByKey returns Nothing.
        ItemByKey(nKey).nChSeries = nChNo
    End Sub
    Public Sub SetChNoByKey(ByVal sKey As String, ByVal nChNo As Integer)
        ' String key used without padding.
        ItemByKey(sKey).nChSeries = nChNo
    End Sub
    Public Function GetChNoByKey(ByVal nKey As Integer) As Integer
        Return ItemByKey(nKey).nChSeries
    End Function
    Public Function GetChNoByKey(ByVal sKey As String) As Integer
        Return ItemByKey(sKey).nChSeries
    End Function
    '2.項目の名前
    'キーで指定
    Public Sub SetNameByKey(ByVal nKey As Integer, ByVal sName As String)
        ' Name, unit and format are plain property writes on the keyed item; the collection adds
        ' no checks.
        ItemByKey(nKey).sName = sName
    End Sub
    Public Sub SetNameByKey(ByVal sKey As String, ByVal sName As String)
        ItemByKey(sKey).sName = sName
    End Sub
    Public Function GetNameByKey(ByVal nKey As Integer) As String
        Return ItemByKey(nKey).sName
    End Function
    Public Function GetNameByKey(ByVal sKey As String) As String
        Return ItemByKey(sKey).sName
    End Function
    '3.項目の単位　unit
    'キーで指定
    Public Sub SetUnitByKey(ByVal nKey As Integer, ByVal sUnit As String)
        ItemByKey(nKey).sUnit = sUnit
    End Sub
    Public Sub SetUnitByKey(ByVal sKey As String, ByVal sUnit As String)
        ItemByKey(sKey).sUnit = sUnit
    End Sub
    Public Function GetUnitByKey(ByVal nKey As Integer) As String
        Return ItemByKey(nKey).sUnit
    End Function
    Public Function GetUnitByKey(ByVal sKey As String) As String
        Return ItemByKey(sKey).sUnit
    End Function
    '出力の際の数値の書式設定
    'キーで指定
    Public Sub SetFormatByKey(ByVal nKey As Integer, ByVal sFormat As String)
        ' The format text is stored on the keyed item as given; nothing here checks that it is a
        ' valid format string.
        ItemByKey(nKey).sFormat = sFormat
    End Sub
    Public Sub SetFormatByKey(ByVal sKey As String, ByVal sFormat As String)
        ItemByKey(sKey).sFormat = sFormat
    End Sub
    Public Function GetFormatByKey(ByVal nKey As Integer) As String
        Return ItemByKey(nKey).sFormat
    End Function
    Public Function GetFormatByKey(ByVal sKey As String) As String
        Return ItemByKey(sKey).sFormat
    End Function
#End Region

#Region "プロット設定関連"
    '処理の統合のため一度新しいsubに飛ばす
    Private Sub SetMaxDefaultByAny(ByVal c As clsItem, ByVal nPara As Integer)
        ' Like SetValueByAny, these private overloads let the argument's .NET type pick
        ' clsItem.SetMaxDefault, so one lookup serves each numeric type. There is no String or
        ' Date version.
        c.SetMaxDefault(nPara)
    End Sub
    Private Sub SetMaxDefaultByAny(ByVal c As clsItem, ByVal sngPara As Single)
        c.SetMaxDefault(sngPara)
    End Sub
    Private Sub SetMaxDefaultByAny(ByVal c As clsItem, ByVal dblPara As Double)
        c.SetMaxDefault(dblPara)
    End Sub
    Private Sub SetMaxDefaultByAny(ByVal c As clsItem, ByVal shortPara As Short)
        c.SetMaxDefault(shortPara)
    End Sub
    '設定(その他)
    'Indexによる方法
    Public Sub SetMaxDefaultByIndex(ByVal nIndex As Integer, ByVal nPara As Integer)
        ' Index form; throws ArgumentOutOfRangeException when nIndex is outside the list.
        SetMaxDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), nPara)
    End Sub
    Public Sub SetMaxDefaultByIndex(ByVal nIndex As Integer, ByVal sngPara As Single)
        SetMaxDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), sngPara)
    End Sub
    Public Sub SetMaxDefaultByIndex(ByVal nIndex As Integer, ByVal dblPara As Double)
        SetMaxDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), dblPara)
    End Sub
    Public Sub SetMaxDefaultByIndex(ByVal nIndex As Integer, ByVal shortPara As Short)
        SetMaxDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), shortPara)
    End Sub
    'Keyによる方法
    Public Sub SetMaxDefaultByKey(ByVal nKey As Integer, ByVal nPara As Integer)
        ' Key form; an absent key fails with NullReferenceException.
        SetMaxDefaultByAny(ItemByKey(nKey), nPara)
    End Sub
    Public Sub SetMaxDefaultByKey(ByVal nKey As Integer, ByVal sngPara As Single)
        SetMaxDefaultByAny(ItemByKey(nKey), sngPara)
    End Sub
    Public Sub SetMaxDefaultByKey(ByVal nKey As Integer, ByVal dblPara As Double)
        SetMaxDefaultByAny(ItemByKey(nKey), dblPara)
    End Sub
    Public Sub SetMaxDefaultByKey(ByVal nKey As Integer, ByVal shortPara As Short)
        SetMaxDefaultByAny(ItemByKey(nKey), shortPara)
    End Sub
    ''' <summary>
    ''' String key used as stored, without padding.
    ''' </summary>
    Public Sub SetMaxDefaultByKey(ByVal sKey As String, ByVal nPara As Integer)
        SetMaxDefaultByAny(ItemByKey(sKey), nPara)
    End Sub
    Public Sub SetMaxDefaultByKey(ByVal sKey As String, ByVal sngPara As Single)
        SetMaxDefaultByAny(ItemByKey(sKey), sngPara)
    End Sub
    Public Sub SetMaxDefaultByKey(ByVal sKey As String, ByVal dblPara As Double)
        SetMaxDefaultByAny(ItemByKey(sKey), dblPara)
    End Sub
    Public Sub SetMaxDefaultByKey(ByVal sKey As String, ByVal shortPara As Short)
        SetMaxDefaultByAny(ItemByKey(sKey), shortPara)
    End Sub
    '処理の統合のため一度新しいsubに飛ばす
    Private Sub SetMinDefaultByAny(ByVal c As clsItem, ByVal nPara As Integer)
        ' Min counterpart of SetMaxDefaultByAny, with the same four numeric types.
        c.SetMinDefault(nPara)
    End Sub
    Private Sub SetMinDefaultByAny(ByVal c As clsItem, ByVal sngPara As Single)
        c.SetMinDefault(sngPara)
    End Sub
    Private Sub SetMinDefaultByAny(ByVal c As clsItem, ByVal dblPara As Double)
        c.SetMinDefault(dblPara)
    End Sub
    Private Sub SetMinDefaultByAny(ByVal c As clsItem, ByVal shortPara As Short)
        c.SetMinDefault(shortPara)
    End Sub
    '設定(その他)
    'Indexによる方法
    Public Sub SetMinDefaultByIndex(ByVal nIndex As Integer, ByVal nPara As Integer)
        ' Index form; out-of-range positions throw ArgumentOutOfRangeException.
        SetMinDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), nPara)
    End Sub
    Public Sub SetMinDefaultByIndex(ByVal nIndex As Integer, ByVal sngPara As Single)
        SetMinDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), sngPara)
    End Sub
    Public Sub SetMinDefaultByIndex(ByVal nIndex As Integer, ByVal dblPara As Double)
        SetMinDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), dblPara)
    End Sub
    Public Sub SetMinDefaultByIndex(ByVal nIndex As Integer, ByVal shortPara As Short)
        SetMinDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), shortPara)
    End Sub
    'Keyによる方法
    Public Sub SetMinDefaultByKey(ByVal nKey As Integer, ByVal nPara As Integer)
        ' Key form; an absent key fails with NullReferenceException.
        SetMinDefaultByAny(ItemByKey(nKey), nPara)
    End Sub
    Public Sub SetMinDefaultByKey(ByVal nKey As Integer, ByVal sngPara As Single)
        SetMinDefaultByAny(ItemByKey(nKey), sngPara)
    End Sub
    Public Sub SetMinDefaultByKey(ByVal nKey As Integer, ByVal dblPara As Double)
        SetMinDefaultByAny(ItemByKey(nKey), dblPara)
    End Sub
    Public Sub SetMinDefaultByKey(ByVal nKey As Integer, ByVal shortPara As Short)
        SetMinDefaultByAny(ItemByKey(nKey), shortPara)
    End Sub
    Public Sub SetMinDefaultByKey(ByVal sKey As String, ByVal nPara As Integer)
        SetMinDefaultByAny(ItemByKey(sKey), nPara)
    End Sub
    Public Sub SetMinDefaultByKey(ByVal sKey As String, ByVal sngPara As Single)
        SetMinDefaultByAny(ItemByKey(sKey), sngPara)
    End Sub
    Public Sub SetMinDefaultByKey(ByVal sKey As String, ByVal dblPara As Double)
        SetMinDefaultByAny(ItemByKey(sKey), dblPara)
    End Sub
    Public Sub SetMinDefaultByKey(ByVal sKey As String, ByVal shortPara As Short)
        SetMinDefaultByAny(ItemByKey(sKey), shortPara)
    End Sub
    'MAX/MINデータを適宜変換する
    'データのセット時に呼んでおかないと消える
    Public Sub SetDatasMaxMinDefault()
        ' One pair of locals per numeric type, because the GetMaxMin overload is chosen by
        ' argument type; l and m receive the array positions, which are not used.
        Dim c As clsItem
        Dim sngMax As Single, sngMin As Single
        Dim dblMax As Double, dblMin As Double
        Dim nMax As Integer, nMin As Integer
        Dim shortMax As Short, shortMin As Short

        Dim l As Integer, m As Integer

        ' Copies each numeric item's current max and min into its max and min defaults. Types 1,
        ' 2, 0 and 5 (Single, Double, Int32, Short) are handled; types 3 and 4 (String, Date) are
        ' not, and keep their defaults.
        For Each c In m_sList.GetValueList
            Select Case c.nItemType
                Case 1
                    ' The read comes before the two writes. The locals are reused from item to
                    ' item, so the defaults match this item only if GetMaxMin writes both slots.
                    c.GetMaxMin(sngMax, sngMin, l, m)
                    c.SetMaxDefault(sngMax)
                    c.SetMinDefault(sngMin)
                Case 2
                    c.GetMaxMin(dblMax, dblMin, l, m)
                    c.SetMaxDefault(dblMax)
                    c.SetMinDefault(dblMin)
                Case 0
                    c.GetMaxMin(nMax, nMin, l, m)
                    c.SetMaxDefault(nMax)
                    c.SetMinDefault(nMin)
                Case 5
                    c.GetMaxMin(shortMax, shortMin, l, m)
                    c.SetMaxDefault(shortMax)
                    c.SetMinDefault(shortMin)
            End Select
        Next
    End Sub
    'Maxデータ及びMinデータを一度に設定
    Public Sub SetMaxMinDefaultByIndex(ByVal nIndex As Integer, ByVal nMaxDefault As Integer, ByVal nMinDefault As Integer)
        ' Looks the item up twice by position; both lookups reach the same item because nothing
        ' changes the list in between.
        SetMaxDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), nMaxDefault)
        SetMinDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), nMinDefault)
    End Sub
    Public Sub SetMaxMinDefaultByIndex(ByVal nIndex As Integer, ByVal sngMaxDefault As Single, ByVal sngMinDefault As Single)
        SetMaxDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), sngMaxDefault)
        SetMinDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), sngMinDefault)
    End Sub
    Public Sub SetMaxMinDefaultByIndex(ByVal nIndex As Integer, ByVal dblMaxDefault As Double, ByVal dblMinDefault As Double)
        SetMaxDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), dblMaxDefault)
        SetMinDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), dblMinDefault)
    End Sub
    Public Sub SetMaxMinDefaultByIndex(ByVal nIndex As Integer, ByVal shortMaxDefault As Short, ByVal shortMinDefault As Short)
        SetMaxDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), shortMaxDefault)
        SetMinDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem), shortMinDefault)
    End Sub
    ''' <summary>
    ''' Two ItemByKey lookups, each one padding the key; both fail with NullReferenceException for
    ''' an absent key.
    ''' </summary>
    Public Sub SetMaxMinDefaultByKey(ByVal nKey As Integer, ByVal nMaxDefault As Integer, ByVal nMinDefault As Integer)
        SetMaxDefaultByAny(ItemByKey(nKey), nMaxDefault)
        SetMinDefaultByAny(ItemByKey(nKey), nMinDefault)
    End Sub
    Public Sub SetMaxMinDefaultByKey(ByVal nKey As Integer, ByVal sngMaxDefault As Single, ByVal sngMinDefault As Single)
        SetMaxDefaultByAny(ItemByKey(nKey), sngMaxDefault)
        SetMinDefaultByAny(ItemByKey(nKey), sngMinDefault)
    End Sub
    Public Sub SetMaxMinDefaultByKey(ByVal nKey As Integer, ByVal dblMaxDefault As Double, ByVal dblMinDefault As Double)
        SetMaxDefaultByAny(ItemByKey(nKey), dblMaxDefault)
        SetMinDefaultByAny(ItemByKey(nKey), dblMinDefault)
    End Sub
    Public Sub SetMaxMinDefaultByKey(ByVal nKey As Integer, ByVal shortMaxDefault As Short, ByVal shortMinDefault As Short)
        SetMaxDefaultByAny(ItemByKey(nKey), shortMaxDefault)
        SetMinDefaultByAny(ItemByKey(nKey), shortMinDefault)
    End Sub
    Public Sub SetMaxMinDefaultByKey(ByVal sKey As String, ByVal nMaxDefault As Integer, ByVal nMinDefault As Integer)
        SetMaxDefaultByAny(ItemByKey(sKey), nMaxDefault)
        SetMinDefaultByAny(ItemByKey(sKey), nMinDefault)
    End Sub
    Public Sub SetMaxMinDefaultByKey(ByVal sKey As String, ByVal sngMaxDefault As Single, ByVal sngMinDefault As Single)
        SetMaxDefaultByAny(ItemByKey(sKey), sngMaxDefault)
        SetMinDefaultByAny(ItemByKey(sKey), sngMinDefault)
    End Sub
    Public Sub SetMaxMinDefaultByKey(ByVal sKey As String, ByVal dblMaxDefault As Double, ByVal dblMinDefault As Double)
        SetMaxDefaultByAny(ItemByKey(sKey), dblMaxDefault)
        SetMinDefaultByAny(ItemByKey(sKey), dblMinDefault)
    End Sub
    Public Sub SetMaxMinDefaultByKey(ByVal sKey As String, ByVal shortMaxDefault As Short, ByVal shortMinDefault As Short)
        SetMaxDefaultByAny(ItemByKey(sKey), shortMaxDefault)
        SetMinDefaultByAny(ItemByKey(sKey), shortMinDefault)
    End Sub
    '処理の統合のため一度新しいsubに飛ばす
    Private Sub ResetMaxDefaultByAny(ByVal c As clsItem)
        ' Clears the item's max default; the item decides what the cleared state is.
        c.ResetMaxDefault()
    End Sub
    'Indexによる方法
    Public Sub ResetMaxDefaultByIndex(ByVal nIndex As Integer)
        ResetMaxDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem))
    End Sub
    'Keyによる方法
    Public Sub ResetMaxDefaultByKey(ByVal nKey As Integer)
        ResetMaxDefaultByAny(ItemByKey(nKey))
    End Sub
    Public Sub ResetMaxDefaultByKey(ByVal sKey As String)
        ResetMaxDefaultByAny(ItemByKey(sKey))
    End Sub
    '処理の統合のため一度新しいsubに飛ばす
    Private Sub ResetMinDefaultByAny(ByVal c As clsItem)
        ' Min counterpart of ResetMaxDefaultByAny.
        c.ResetMinDefault()
    End Sub
    'Indexによる方法
    Public Sub ResetMinDefaultByIndex(ByVal nIndex As Integer)
        ResetMinDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem))
    End Sub
    'Keyによる方法
    Public Sub ResetMinDefaultByKey(ByVal nKey As Integer)
        ResetMinDefaultByAny(ItemByKey(nKey))
    End Sub
    Public Sub ResetMinDefaultByKey(ByVal sKey As String)
        ResetMinDefaultByAny(ItemByKey(sKey))
    End Sub
    'Maxメモリ及びMinメモリを一度に解除
    Public Sub ResetDatasMaxMinDefault()
        Dim c As clsItem

        ' Clears both defaults on every item, String and Date items included, even though
        ' SetDatasMaxMinDefault skips those types.
        For Each c In m_sList.GetValueList
            c.ResetMaxDefault()
            c.ResetMinDefault()
        Next
    End Sub
    Public Sub ResetMaxMinDefaultByIndex(ByVal nIndex As Integer)
        ' Max first, then min, on the item at nIndex; an invalid position throws on the first
        ' lookup.
        ResetMaxDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem))
        ResetMinDefaultByAny(CType(m_sList.GetByIndex(nIndex), clsItem))
    End Sub
    Public Sub ResetMaxMinDefaultByKey(ByVal nKey As Integer)
        ' Both resets look the key up separately; an absent key fails on the first one.
        ResetMaxDefaultByAny(ItemByKey(nKey))
        ResetMinDefaultByAny(ItemByKey(nKey))
    End Sub
    Public Sub ResetMaxMinDefaultByKey(ByVal sKey As String)
        ResetMaxDefaultByAny(ItemByKey(sKey))
        ResetMinDefaultByAny(ItemByKey(sKey))
    End Sub
#End Region

End Class
