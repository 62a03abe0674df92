' Holds a set of clsDraCond unit objects in a SortedList keyed by two-digit strings and answers
' questions across all of their channels. Integer keys pass through GetKey, so unit n is stored
' under n.ToString("00"). Most queries walk GetValueList in key order and then each unit's
' cDraChConds list, so every CSV string, array and search result runs in unit order and then
' channel order. The copy and compare methods pair units by keys 1 to Count, so both collections
' must hold those keys. Dispose drops the list, and any later member that touches m_sList would
' fail.
Option Strict Off
Option Explicit On

Imports System.Collections.Generic
Imports MyIfCtrl
Public Class clsDraCondCollection
    Implements IDisposable


#Region "Implements IDisposable"
    '2回dispose()が呼び出されるのを防ぐフラグ
    Protected m_blnDisposed As Boolean = False

    ''' <summary>
    ''' Only the first call does any work, because m_blnDisposed is set. After this m_sList is
    ''' Nothing, so the collection must not be used again.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            'オブジェクトの後始末をする
            'Disposeメソッドが明示的に呼ばれた時のみ実行する処理
            'ここでマネージオブジェクトの解放も行う

            'コレクションオブジェクトの解放
            m_sList = Nothing

            'Disposeメソッド呼び出し済みに設定
            m_blnDisposed = True

            'ガベージコレクタにデストラクタを呼び出さないように要求
            GC.SuppressFinalize(Me)
        End If
    End Sub
#End Region

#Region "結合メソッド"
    ''' <summary>
    ''' Builds units under keys 1 to nNumOfDra, stored as "01", "02" and so on. A zero or negative
    ''' nNumOfDra leaves the list empty. Every unit gets the same sDraType and nNumOfCh_PerDra,
    ''' and its own position as the unit number.
    ''' </summary>
    Public Sub New(ByVal sDraType As String, ByVal nNumOfDra As Integer, ByVal nNumOfCh_PerDra As Integer, ByVal nIfType As Integer)
        ' The list ends up holding nNumOfDra units under keys "01", "02", and so on, with
        ' positions 0 to nNumOfDra-1 in the same order.
        Dim nLoop As Integer
        Dim c As clsDraCond

        'リスト生成
        m_sList = New SortedList

        For nLoop = 1 To nNumOfDra
            c = New clsDraCond(sDraType, nLoop, nNumOfCh_PerDra)
            'IF制御の設定
            Select Case nIfType
                Case 1 'GPIB
                    c.nIfType = 1
                    c.cIfCond = Nothing
                    c.cIfCond = New clsGpibNiCond
                Case 5 'NET
                    c.nIfType = 5
                    c.cIfCond = Nothing
                    c.cIfCond = New clsSocketCond
            End Select
            'リストに追加
            Me.Add(nLoop, c)
            ' This clears only the local reference. The list still holds the unit.
            c = Nothing
        Next
    End Sub
#End Region

#Region "非結合メソッド"
    Public Sub New()
        'リスト生成
        m_sList = New SortedList
    End Sub
#End Region


#Region "非公開変数"
    ''' <summary>
    ''' Values are clsDraCond. Keys come either from GetKey or from callers of the string overloads.
    ''' SortedList orders them as strings, and that order defines every positional index used by
    ''' Item, Remove and GetValueList.
    ''' </summary>
    Private m_sList As SortedList
#End Region


    ''' <summary>
    ''' This empties the list but keeps it usable, unlike Dispose.
    ''' </summary>
    Public Sub Clear()
        m_sList.Clear()
    End Sub

    Public Function Count() As Integer
        'Count プロパティ - 列挙可能集合内の要素の数を取得します。 
        Count = m_sList.Count
    End Function

    ''' <summary>
    ''' SortedList.GetValueList returns a read-only view of the values in key order, not a snapshot.
    ''' The loops in this class enumerate it directly, so the list must not change while they run.
    ''' </summary>
    Public Function GetValueList() As System.Collections.IList
        GetValueList = m_sList.GetValueList
    End Function

    ''' <summary>
    ''' For example, 1 gives "01" and 12 gives "12". Values of 100 or more keep all their digits, so
    ''' 100 gives "100".
    ''' </summary>
    Public Function GetKey(ByVal nKey As Integer) As String
        'キーから"00"表記に変換
        GetKey = nKey.ToString("00")
    End Function


    'キー値からアイテム取得メソッド
    Public Default ReadOnly Property ItemByKey(ByVal nKey As Integer) As clsDraCond
        Get
            ' SortedList returns Nothing for a missing key without throwing. The Catch therefore
            ' covers a failing lookup or a value that cannot be cast, and both cases also end as
            ' Nothing.
            Dim c As clsDraCond
            Try
                c = CType(Me.m_sList.Item(GetKey(nKey)), clsDraCond)
            Catch
                c = Nothing
            End Try
            Return c
        End Get
    End Property
    Public Default ReadOnly Property ItemByKey(ByVal sKey As String) As clsDraCond
        Get
            ' The string is used exactly as given, with no padding. "1" does not find a unit added
            ' under integer key 1, which is stored as "01".
            Dim c As clsDraCond
            Try
                c = CType(Me.m_sList.Item(sKey), clsDraCond)
            Catch
                c = Nothing
            End Try
            Return c
        End Get
    End Property

    ' Get the item at position Index. If the SortedList is empty or a
    ' bogus index was given, return Nothing.
    ' mItem を GetByIndexメソッドに置き換え   
    Public ReadOnly Property Item(ByVal nIndex As Integer) As clsDraCond
        Get
            ' Indexes are zero-based positions in sorted key order, not unit numbers. Index 0 is
            ' the unit under the lowest key.
            If nIndex > (m_sList.Count - 1) OrElse nIndex < 0 Then
                Item = Nothing
            Else
                Item = CType(m_sList.GetByIndex(nIndex), clsDraCond)
            End If
        End Get
    End Property


    ' Add a new member at the end of the list.
    'キーが既に存在していれば-1返す
    Public Function Add(ByVal nKey As Integer, ByVal c As clsDraCond) As Integer
        ' Returns 0 after adding and -1 when the key already holds a unit. In the -1 case the
        ' existing unit is kept and c is not stored.
        Dim nRet As Integer = 0

        ' The indexer gives Nothing for an absent key, so this test both detects a duplicate and
        ' lets a new key through without an exception.
        If CType(Me.m_sList.Item(GetKey(nKey)), clsDraCond) Is Nothing Then
            Me.m_sList.Add(GetKey(nKey), c)
        Else
            nRet = -1
        End If
        Return nRet

    End Function
    Public Function Add(ByVal sKey As String, ByVal c As clsDraCond) As Integer
        Dim nRet As Integer = 0

        ' This works like the integer overload, but sKey is stored unpadded.
        If CType(Me.m_sList.Item(sKey), clsDraCond) Is Nothing Then
            Me.m_sList.Add(sKey, c)
        Else
            nRet = -1
        End If
        Return nRet
    End Function


    ' Remove the Index'th member from this List, if there is a member at that
    ' position. If not, ignore the call.
    ' mList.Remove を mList.RemoveAt メソッドに置き換え
    Public Sub Remove(ByVal Index As Integer)

        ' This removes by position, not by key. The units after Index then move down one position,
        ' while their keys stay the same.
        If Index <= (m_sList.Count - 1) AndAlso Index >= 0 Then
            m_sList.RemoveAt(Index)
        End If
    End Sub


    'プロパティのコピー
    Public Sub CopyProperties(ByRef cs As clsDraCondCollection)
        Dim d As clsDraCond
        Dim ds As clsDraCond
        Dim nLoop As Integer

        ' Units are paired by key from 1 to cs.Count. This collection must already hold a unit
        ' under each of those keys, because d is used without a Nothing check.
        For nLoop = 1 To cs.Count
            d = Me.ItemByKey(nLoop)
            ds = cs.ItemByKey(nLoop)
            d.CopyProperties(ds)
            d = Nothing
            ds = Nothing
        Next

    End Sub

    '条件をコピー
    Public Sub CopyProperties_WithoutIfCond(ByRef cs As clsDraCondCollection)
        Dim d As clsDraCond
        Dim ds As clsDraCond
        Dim nLoop As Integer

        ' This pairs units the same way as CopyProperties, but delegates to
        ' clsDraCond.CopyProperties_WithoutIfCond.
        For nLoop = 1 To cs.Count
            d = Me.ItemByKey(nLoop)
            ds = cs.ItemByKey(nLoop)
            d.CopyProperties_WithoutIfCond(ds)
            d = Nothing
            ds = Nothing
        Next

    End Sub


    ''' <summary>
    ''' Unlike the two methods above, this one builds new units instead of updating existing ones.
    ''' Each new unit takes the source unit's sType and nNumOfCh and its key number, then copies the
    ''' remaining conditions without the interface part.
    ''' </summary>
    Public Sub CopyProperties_WithoutIfCond_DraCondCreate(ByRef cs As clsDraCondCollection)
        Dim d As clsDraCond
        Dim ds As clsDraCond
        Dim nLoop As Integer

        For nLoop = 1 To cs.Count
            'コレクションの要素にオブジェクトを追加
            d = New clsDraCond(cs.ItemByKey(nLoop).cInfoCond.sType, nLoop, cs.ItemByKey(nLoop).cInfoCond.nNumOfCh)
            ds = cs.ItemByKey(nLoop)
            d.CopyProperties_WithoutIfCond(ds)
            ' If this collection already holds that key, Add returns -1 and the new unit is
            ' dropped. Callers normally start from an empty collection.
            Me.Add(nLoop, d)
            d = Nothing
        Next

    End Sub

    '一致判定
    Public Function EqualProperties(ByRef cs As clsDraCondCollection) As Boolean
        Dim d As clsDraCond
        Dim ds As clsDraCond
        Dim nLoop As Integer
        Dim blnEqual As Boolean = True

        ' Collections of different size are unequal without any element check. Two empty
        ' collections compare equal.
        If Me.Count <> cs.Count Then
            EqualProperties = False
            Exit Function
        End If

        ' The loop stops at the first unit that differs. Units are matched by keys 1 to Count, so
        ' both sides must use those keys.
        For nLoop = 1 To cs.Count
            d = Me.ItemByKey(nLoop)
            ds = cs.ItemByKey(nLoop)
            If d.EqualProperties(ds) = False Then
                blnEqual = False
                Exit For
            End If
            d = Nothing
            ds = Nothing
        Next

        EqualProperties = blnEqual
    End Function

    '一致判定
    Public Function EqualProperties_WithoutIfCond(ByRef cs As clsDraCondCollection) As Boolean
        Dim d As clsDraCond
        Dim ds As clsDraCond
        Dim nLoop As Integer
        Dim blnEqual As Boolean = True

        ' This follows the same size-then-per-unit scheme as EqualProperties, but uses the
        ' comparison that leaves out the interface conditions.
        If Me.Count <> cs.Count Then
            EqualProperties_WithoutIfCond = False
            Exit Function
        End If

        For nLoop = 1 To cs.Count
            d = Me.ItemByKey(nLoop)
            ds = cs.ItemByKey(nLoop)
            If d.EqualProperties_WithoutIfCond(ds) = False Then
                blnEqual = False
                Exit For
            End If
            d = Nothing
            ds = Nothing
        Next

        EqualProperties_WithoutIfCond = blnEqual
    End Function


    'チャンネル数取得
    Public Function GetNumOfCh() As Integer
        ' This counts every channel whether switched on or off. GetValidNumOfCh counts only the
        ' switched-on ones.
        Dim nLoop As Integer
        Dim nRet As Integer = 0

        ' Units are read by keys 1 to Count(), so this relies on the keys being contiguous from
        ' "01".
        For nLoop = 1 To Count()
            nRet += Me.ItemByKey(nLoop).cDraChConds.Count
        Next

        GetNumOfCh = nRet
    End Function

    'チャンネル数取得
    Public Function GetValidNumOfCh() As Integer
        ' This counts channels with nOnOff = 1, through GetNumSeries.
        GetValidNumOfCh = GetNumSeries()
    End Function

    'データ取込に使用するチャンネルを調べる
    Public Function GetDataTrgOnOff() As Integer

        ' The outer loop stops once a match is found. The result is the first qualifying
        ' channel in unit order, or -1 when no switched-on
        ' channel has data trigger on.
        Dim c As clsDraCond
        Dim ch As clsDraChCond
        Dim nRet As Integer = -1
        For Each c In Me.GetValueList
            For Each ch In c.cDraChConds.GetValueList
                If ch.nOnOff = 1 AndAlso ch.nDTrgOnOff = 1 Then
                    ' The result is the channel's nChSeries value, not its position in the list.
                    nRet = ch.nChSeries
                    Exit For
                End If
            Next
            If nRet <> -1 Then
                Exit For
            End If
        Next
        GetDataTrgOnOff = nRet

    End Function


    'Channel ON/OFF
    'チャンネル選択状態を、CH名で表すCSV文字列取得
    Public Function GetCsvString_Series() As String
        ' This builds a leading comma before each item and strips it at the end. For example,
        ' switched-on series 1 and 3 build ",CH_1,CH_3", and Substring(1) turns that into
        ' "CH_1,CH_3".
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    If ch.nOnOff = 1 Then
                        sRet = sRet & ",CH_" & ch.nChSeries.ToString
                    End If
                Next
            Next

            ' With no switched-on channels sRet is empty, so Substring(1) throws. The Catch turns
            ' that into an empty result, and the same holds in each CSV getter below.
            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_Series = sRet

    End Function

    '単位文字列のCSV文字列取得
    Public Function GetCsvString_Unit() As String
        ' This lists switched-on channels only, in the same order as GetCsvString_Series, so the
        ' two strings line up column by column.
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    If ch.nOnOff = 1 Then
                        sRet = sRet & "," & ch.sUnit
                    End If
                Next
            Next

            sRet = sRet.Substring(1)


        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_Unit = sRet

    End Function


    'シリーズ数取得
    Public Function GetNumSeries() As Integer
        ' This counts channels with nOnOff = 1. GetValidNumOfCh and the array getters size their
        ' results from this count.
        Dim c As clsDraCond
        Dim ch As clsDraChCond
        Dim nRet As Integer = 0

        Try
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    If ch.nOnOff = 1 Then
                        nRet += 1
                    End If
                Next
            Next
        Catch ex As Exception
            nRet = 0
        End Try

        GetNumSeries = nRet

    End Function


    '係数A文字列のCSV文字列取得
    Public Function GetCsvString_Slope() As String
        Dim sRet As String = String.Empty
        Dim sngRet As Single
        Dim cDraConst As New clsConstDra

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    If ch.nOnOff = 1 Then
                        '傾きを求める
                        sngRet = ch.sngCoeffA / (2 / cDraConst.GetBv_ForTrgLevel(ch.nBvNum))
                        sRet = sRet & "," & sngRet.ToString
                    End If
                Next
            Next

            sRet = sRet.Substring(1)


        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_Slope = sRet
        cDraConst = Nothing

    End Function


    'Y切片
    Public Function GetCsvString_YOffset() As String
        ' This lists switched-on channels only, so it aligns with the Series, Unit and Slope
        ' strings.
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    If ch.nOnOff = 1 Then
                        sRet = sRet & "," & ch.sngCoeffB.ToString
                    End If
                Next
            Next

            sRet = sRet.Substring(1)


        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_YOffset = sRet

    End Function



    'Model
    Public Function GetCsvString_DraType() As String
        ' This gives one entry per unit, not per channel, so it does not line up with the channel
        ' CSV strings.
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                sRet = sRet & "," & c.cInfoCond.sType
            Next

            sRet = sRet.Substring(1)


        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_DraType = sRet

    End Function

    'Channels
    Public Function GetCsvString_NumOfCh() As String
        Dim sRet As String = String.Empty

        Try
            Dim c As clsDraCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                sRet = sRet & "," & c.cInfoCond.nNumOfCh.ToString
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_NumOfCh = sRet

    End Function

    'Hardware
    Public Function GetCsvString_DraVersion() As String
        Dim sRet As String = String.Empty

        Try
            Dim c As clsDraCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                sRet = sRet & "," & c.cInfoCond.sVer
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_DraVersion = sRet

    End Function

    'Name
    Public Function GetCsvString_DraName() As String
        Dim sRet As String = String.Empty

        Try
            Dim c As clsDraCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                sRet = sRet & "," & c.cCommonCond.sName
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_DraName = sRet

    End Function


    'ON/OFF文字列のCSV文字列取得
    Public Function GetCsvString_ChOnOff() As String
        ' From here on, the Ch-named getters list every channel, whether switched on or off, so
        ' their columns match each other but not the switched-on-only strings above.
        Dim sRet As String = String.Empty
        Dim cDraConst As New clsConstDra

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    ' The number is turned into text by clsConstDra.GetOnOffString rather than
                    ' written out directly.
                    sRet = sRet & "," & cDraConst.GetOnOffString(ch.nOnOff)
                Next
            Next

            sRet = sRet.Substring(1)


        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChOnOff = sRet
        cDraConst = Nothing

    End Function


    'Name
    Public Function GetCsvString_ChName() As String
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & ch.sName
                Next
            Next

            sRet = sRet.Substring(1)


        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChName = sRet

    End Function


    '[Eu減衰係数A]のCSV文字列取得
    Public Function GetCsvString_ChCoeffA() As String
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & ch.sngCoeffA.ToString
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChCoeffA = sRet

    End Function

    '[Eu減衰係数B]のCSV文字列取得
    Public Function GetCsvString_ChCoeffB() As String
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & ch.sngCoeffB.ToString
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChCoeffB = sRet

    End Function

    '[小数点位置]のCSV文字列取得
    Public Function GetCsvString_ChDPoint() As String
        Dim sRet As String = String.Empty
        Dim cDraConst As New clsConstDra

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & cDraConst.GetDPointString(ch.nDPoint)
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChDPoint = sRet
        cDraConst = Nothing

    End Function

    '[単位]のCSV文字列取得
    Public Function GetCsvString_ChUnit() As String
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & ch.sUnit
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChUnit = sRet

    End Function


    ''' <summary>
    ''' The per-type constant objects are built once and chosen for each unit by its sType, so each
    ''' unit's channels are formatted with the table for that unit's type.
    ''' </summary>
    Public Function GetCsvString_ChBv() As String
        Dim sRet As String = String.Empty
        Dim cDraConst As clsConstDra = Nothing
        Dim cConst162B As New clsConstDra162B
        Dim cConst101 As New clsConstDra101
        Dim cConst107 As New clsConstDra107
        Dim cConst10X As New clsConstDra10X

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                ' A type matching none of the cases keeps the object chosen for the previous unit.
                ' For the first unit, cDraConst is still Nothing, the call below throws, and the
                ' whole result becomes empty.
                Select Case c.cInfoCond.sType
                    Case "DRA-162B"
                        cDraConst = cConst162B
                    Case "DRA-101C"
                        cDraConst = cConst101
                    Case "DRA-107A"
                        cDraConst = cConst107
                    Case "DRA-107X"
                        cDraConst = cConst10X
                End Select

                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & cDraConst.GetBvString(ch.nBvNum)
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChBv = sRet
        cDraConst = Nothing
        cConst162B = Nothing
        cConst101 = Nothing
        cConst107 = Nothing
        cConst10X = Nothing

    End Function


    ''' <summary>
    ''' This selects per unit the same way as GetCsvString_ChBv, but formats nLpfNum through
    ''' GetLpfString.
    ''' </summary>
    Public Function GetCsvString_ChLpf() As String
        Dim sRet As String = String.Empty
        Dim cDraConst As clsConstDra = Nothing
        Dim cConst162B As New clsConstDra162B
        Dim cConst101 As New clsConstDra101
        Dim cConst107 As New clsConstDra107
        Dim cConst10X As New clsConstDra10X

        Try

            Dim src As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each src In Me.GetValueList
                ' This has the same fall-through rule as the Bv getter: an unmatched first unit
                ' leaves cDraConst as Nothing, and the result becomes empty.
                Select Case src.cInfoCond.sType
                    Case "DRA-162B"
                        cDraConst = cConst162B
                    Case "DRA-101C"
                        cDraConst = cConst101
                    Case "DRA-107A"
                        cDraConst = cConst107
                    Case "DRA-107X"
                        cDraConst = cConst10X
                End Select

                '各チャンネル分繰り返し
                For Each ch In src.cDraChConds.GetValueList
                    sRet = sRet & "," & cDraConst.GetLpfString(ch.nLpfNum)
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChLpf = sRet
        cDraConst = Nothing
        cConst162B = Nothing
        cConst101 = Nothing
        cConst107 = Nothing
        cConst10X = Nothing

    End Function

    '[Average]のCSV文字列取得
    Public Function GetCsvString_ChAve() As String
        Dim sRet As String = String.Empty
        Dim cDraConst As New clsConstDra

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    ' The average number is turned into text by the shared clsConstDra, with no
                    ' per-type choice.
                    sRet = sRet & "," & cDraConst.GetAveString(ch.nAveNum)
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChAve = sRet
        cDraConst = Nothing

    End Function

    '[データ取込]のCSV文字列取得
    Public Function GetCsvString_ChDataTrgOnOff() As String
        Dim sRet As String = String.Empty
        Dim cDraConst As New clsConstDra

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & cDraConst.GetOnOffString(ch.nDTrgOnOff)
                Next
            Next

            sRet = sRet.Substring(1)


        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChDataTrgOnOff = sRet
        cDraConst = Nothing

    End Function

    '[データトリガタイプ]のCSV文字列取得
    Public Function GetCsvString_ChDataTrgType() As String
        Dim sRet As String = String.Empty
        Dim cDraConst As New clsConstDra

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    ' The trigger type number is formatted by clsConstDra.GetDTrgTypeString.
                    sRet = sRet & "," & cDraConst.GetDTrgTypeString(ch.nDTrgTypeNum)
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChDataTrgType = sRet
        cDraConst = Nothing

    End Function

    '[トリガレベル]のCSV文字列取得
    Public Function GetCsvString_ChDataTrgLevel() As String
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & ch.sngDTrgLevel.ToString
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChDataTrgLevel = sRet

    End Function

    'レンジ文字列のCSV文字列取得
    Public Function GetCsvString_ChRange() As String
        Dim sRet As String = String.Empty
        Dim cDraConst As New clsConstDra

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    ' The range number is formatted by clsConstDra.GetRangeString, with one entry
                    ' per channel.
                    sRet = sRet & "," & cDraConst.GetRangeString(ch.nRangeNum)
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChRange = sRet
        cDraConst = Nothing

    End Function

    '[キャリブレータ]のCSV文字列取得
    Public Function GetCsvString_ChCal() As String
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & ch.sngCal.ToString
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChCal = sRet

    End Function

    'センス文字列のCSV文字列取得
    Public Function GetCsvString_ChSense() As String
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & ch.sngSense.ToString
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChSense = sRet

    End Function

    'アッパー文字列のCSV文字列取得
    Public Function GetCsvString_ChUpperOnOff() As String
        Dim sRet As String = String.Empty
        Dim cDraConst As New clsConstDra

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    ' The upper alarm switch is written with the same on/off wording as the
                    ' channel switch.
                    sRet = sRet & "," & cDraConst.GetOnOffString(ch.nUpperOnOff)
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChUpperOnOff = sRet
        cDraConst = Nothing

    End Function

    '[アラームトリガレベル]のCSV文字列取得
    Public Function GetCsvString_ChUpperLevel() As String
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & ch.sngUpperLevel.ToString
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChUpperLevel = sRet

    End Function

    'アンダー文字列のCSV文字列取得
    Public Function GetCsvString_ChLowerOnOff() As String
        Dim sRet As String = String.Empty
        Dim cDraConst As New clsConstDra

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & cDraConst.GetOnOffString(ch.nLowerOnOff)
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChLowerOnOff = sRet
        cDraConst = Nothing

    End Function

    '[アラームアンダー]のCSV文字列取得
    Public Function GetCsvString_ChLowerLevel() As String
        Dim sRet As String = String.Empty

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    sRet = sRet & "," & ch.sngLowerLevel.ToString
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_ChLowerLevel = sRet

    End Function

    'ハードOnOff文字列のCSV文字列取得
    Public Function GetCsvString_HardOnOff() As String
        Dim sRet As String = String.Empty
        Dim cDraConst As New clsConstDra

        Try

            Dim c As clsDraCond
            Dim ch As clsDraChCond

            '各DRAのチャンネル数分繰り返し
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    ' This includes every channel, even those with nOnOff not equal to 1.
                    sRet = sRet & "," & cDraConst.GetOnOffString(ch.nHardOnOff)
                Next
            Next

            sRet = sRet.Substring(1)

        Catch ex As Exception
            sRet = String.Empty
        End Try

        GetCsvString_HardOnOff = sRet
        cDraConst = Nothing

    End Function

    'チャンネル存在チェック
    Public Function CheckCh(ByVal nChSeries As Integer) As Boolean
        ' The function result starts as False, so a series with no switched-on match returns False
        ' without any explicit assignment.
        Dim c As clsDraCond
        Dim ch As clsDraChCond

        Try
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    ' A channel that is switched off never matches, even when its series number is
                    ' equal.
                    If ch.nOnOff = 1 AndAlso ch.nChSeries = nChSeries Then
                        CheckCh = True
                        Exit For
                    End If
                Next
                ' Exit For above leaves only the channel loop. This test also ends the unit loop.
                If CheckCh = True Then
                    Exit For
                End If
            Next

        Catch ex As Exception
            CheckCh = False
        End Try

    End Function

    '[チャンネル名称]存在チェック
    Public Function CheckName(ByVal sName As String) As Boolean
        ' Names are compared with =, which in VB is case-sensitive unless Option Compare Text is
        ' set. Only switched-on channels count.
        Dim c As clsDraCond
        Dim ch As clsDraChCond


        Try
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    If ch.nOnOff = 1 AndAlso ch.sName = sName Then
                        CheckName = True
                        Exit For
                    End If
                Next
                If CheckName = True Then
                    Exit For
                End If
            Next

        Catch ex As Exception
            CheckName = False
        End Try

    End Function

    Public Function GetChSeries_FromName(ByVal sName As String) As Integer
        Dim c As clsDraCond
        Dim ch As clsDraChCond

        ' -1 marks "not found" and also serves as the stop signal for the unit loop below.
        GetChSeries_FromName = -1

        Try
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    If ch.nOnOff = 1 AndAlso ch.sName = sName Then
                        GetChSeries_FromName = ch.nChSeries
                        Exit For
                    End If
                Next
                If GetChSeries_FromName <> -1 Then
                    Exit For
                End If
            Next

        Catch ex As Exception
            GetChSeries_FromName = -1
        End Try

    End Function

    ''' <summary>
    ''' A separate flag ends the unit loop because the name found may itself be empty, so the result
    ''' cannot serve as the sentinel.
    ''' </summary>
    Public Function GetName_FromSeries(ByVal nChSeries As Integer) As String
        Dim c As clsDraCond
        Dim ch As clsDraChCond
        Dim blnExit As Boolean

        GetName_FromSeries = String.Empty
        blnExit = False

        Try
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    If ch.nOnOff = 1 AndAlso ch.nChSeries = nChSeries Then
                        GetName_FromSeries = ch.sName
                        blnExit = True
                        Exit For
                    End If
                Next
                If blnExit = True Then
                    Exit For
                End If
            Next

        Catch ex As Exception
            GetName_FromSeries = String.Empty
        End Try

    End Function


    ''' <summary>
    ''' This uses the same search as GetName_FromSeries, with the flag for the same reason, but
    ''' returns sUnit.
    ''' </summary>
    Public Function GetUnit_FromSeries(ByVal nChSeries As Integer) As String
        Dim c As clsDraCond
        Dim ch As clsDraChCond
        Dim blnExit As Boolean

        GetUnit_FromSeries = String.Empty
        blnExit = False

        Try
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    If ch.nOnOff = 1 AndAlso ch.nChSeries = nChSeries Then
                        GetUnit_FromSeries = ch.sUnit
                        blnExit = True
                        Exit For
                    End If
                Next
                If blnExit = True Then
                    Exit For
                End If
            Next

        Catch ex As Exception
            GetUnit_FromSeries = String.Empty
        End Try

    End Function


    'チャンネル系列配列を取得
    Public Function GetChSeriesArray() As Integer()
        Dim nRet() As Integer = Nothing
        ' The array size comes from the same nOnOff = 1 test used in the loop, so nCount never
        ' passes the last index. With no switched-on channels, ReDim to -1 gives an empty array.
        ReDim nRet(GetValidNumOfCh() - 1)
        Dim nCount As Integer
        Dim c As clsDraCond
        Dim ch As clsDraChCond

        Try
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    If ch.nOnOff = 1 Then
                        nRet(nCount) = ch.nChSeries
                        nCount += 1
                    End If
                Next
            Next
        Catch ex As Exception
            ' If the loop throws, the caller gets Nothing rather than a partly filled array.
            nRet = Nothing
        End Try

        Return nRet

    End Function


    'チャンネル名称配列を取得
    Public Function GetNameArray() As String()
        Dim sRet() As String = {String.Empty}
        ' This ReDim replaces the one-element initial array straight away. The sizing rule and the
        ' empty case are the same as in GetChSeriesArray.
        ReDim sRet(GetValidNumOfCh() - 1)
        Dim nCount As Integer
        Dim c As clsDraCond
        Dim ch As clsDraChCond

        Try
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    If ch.nOnOff = 1 Then
                        sRet(nCount) = ch.sName
                        nCount += 1
                    End If
                Next
            Next
        Catch ex As Exception
            sRet = Nothing
        End Try

        Return sRet

    End Function


    'チャンネル再設定
    Public Function GetNextChSeries(ByVal nChSeries As Integer) As Integer
        ' Series numbers are bounded by the unit count. For example, 2 units give nMaxSeries = 2 *
        ' 100 - 1 = 199.
        Dim nMaxSeries As Integer = Me.Count * 100 - 1
        Dim c As clsDraCond
        Dim ch As clsDraChCond

        Try
            For Each c In Me.GetValueList
                For Each ch In c.cDraChConds.GetValueList
                    ' If no channel has this series, no branch runs and the function returns its
                    ' default of 0.
                    If ch.nChSeries = nChSeries Then
                        If ch.nCh = c.cInfoCond.nNumOfCh Then
                            ' The last channel of a unit jumps to the next hundred. For example,
                            ' with nNumOfCh 8, series 8 becomes 8 - 8 + 100 = 100, and series 108
                            ' becomes 200, which is over 199 for 2 units, so the result is -1.
                            GetNextChSeries = nChSeries - c.cInfoCond.nNumOfCh + 100
                            If GetNextChSeries <= nMaxSeries Then
                                Exit For
                            Else
                                GetNextChSeries = -1
                                Exit For
                            End If
                        Else
                            ' Any channel other than the last simply moves to the next series
                            ' number.
                            GetNextChSeries = nChSeries + 1
                            Exit For
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            GetNextChSeries = -1
        End Try

    End Function

    'DRA設定値を求めるメソッドを呼出し（計測条件設定）
    Public Sub SetDTrgLevelDra_CalDra_CoeffAForBv()
        Dim DraCalSetClass As New clsDraCalSet
        Dim DraTrgLevelClass As New clsDraTrgLevelSet
        Dim cUpperLevelSet As New clsDraUpperLevelSet
        Dim DraCoeffSetClass As New clsDraCoeffSetForBv
        Dim c As clsDraCond
        Dim ch As clsDraChCond

        '選択されたDRAのチャンネル数分繰り返し
        For Each c In Me.GetValueList
            ' DRA設定値を求めるメソッドを呼出し（計測条件設定）
            For Each ch In c.cDraChConds.GetValueList
                ' Each setting value is worked out from the channel's engineering values together
                ' with its sngCoeffA, sngCoeffB and nBvNum.
                ch.nDTrgLevelDra = DraTrgLevelClass.GetDraTrgLevelSet(ch.sngDTrgLevel, ch.nDTrgTypeNum, ch.sngCoeffA, ch.sngCoeffB, ch.nBvNum)

                ' The order matters. nCalDra is computed from sngCal first, then sngCal is
                ' recomputed from nCalDra, so it holds the value that setting yields, and
                ' sngCalVolt is derived from the same nCalDra with the range.
                ch.nCalDra = DraCalSetClass.GetDraCalSet(ch.sngCal, ch.sngCoeffA, ch.nBvNum)
                ch.sngCal = DraCalSetClass.GetCalValue(ch.nCalDra, ch.sngCoeffA, ch.nBvNum)
                ch.sngCalVolt = DraCalSetClass.GetDraCalVoltFromDraCalSet(ch.nCalDra, ch.nRangeNum)

                ch.nUpperLevelDra = cUpperLevelSet.GetDraUpperLevelSet(ch.sngUpperLevel, ch.sngCoeffA, ch.sngCoeffB, ch.nBvNum)
                ' The lower level goes through the same GetDraUpperLevelSet calculation as the
                ' upper level.
                ch.nLowerLevelDra = cUpperLevelSet.GetDraUpperLevelSet(ch.sngLowerLevel, ch.sngCoeffA, ch.sngCoeffB, ch.nBvNum)

                ch.sngCoeffAForBv = DraCoeffSetClass.DraCoeffSet(ch.sngCoeffA, ch.nBvNum)
                ch = Nothing
            Next
        Next

        DraCalSetClass = Nothing
        DraTrgLevelClass = Nothing
        cUpperLevelSet = Nothing
        DraCoeffSetClass = Nothing

    End Sub

    '有効なチャンネルのみコピー
    Public Sub GetValidDraChConds(ByRef cConds As clsDraChCondCollection)
        ' Every switched-on channel is added to cConds under its nChSeries, in unit then channel
        ' order. cConds must already exist.
        Dim c As clsDraCond
        Dim ch As clsDraChCond

        For Each c In Me.GetValueList
            For Each ch In c.cDraChConds.GetValueList
                If ch.nOnOff = 1 Then
                    cConds.Add(ch.nChSeries, ch)
                End If
            Next
        Next
    End Sub

    '全チャンネルコピー
    Public Sub GetDraChConds(ByRef cConds As clsDraChCondCollection)
        ' This works like GetValidDraChConds but adds all channels, whatever their nOnOff value.
        Dim c As clsDraCond
        Dim ch As clsDraChCond

        For Each c In Me.GetValueList
            For Each ch In c.cDraChConds.GetValueList
                cConds.Add(ch.nChSeries, ch)
            Next
        Next

    End Sub

    'アラームキャンセル設定用
    Public Sub SetAlarmCancel(ByVal shortARM As Short)
        ' shortARM is written to every channel of every unit, including channels that are switched
        ' off.
        Dim c As clsDraCond
        Dim ch As clsDraChCond
        For Each c In Me.GetValueList
            For Each ch In c.cDraChConds.GetValueList
                ch.shortARM = shortARM
            Next
        Next

    End Sub


End Class
