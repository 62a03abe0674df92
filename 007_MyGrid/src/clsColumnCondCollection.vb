''' <summary>
''' Holds per-column layout settings for a grid and keeps them in a collection ordered by column
''' number. clsColumnCond carries width, row height, header texts and grouping, alignments, an item
''' type, checkbox display and a pixel right edge, with defaults set in its constructor.
''' clsColumnCondCollection stores these in a SortedList under five-digit zero-padded keys, so list
''' positions follow numeric column order, and addresses columns by that position. Callers can reset
''' every right edge to -1, assign new edges, and then map a pixel x back to a column number with
''' SearchColumnRight, while GetWidth totals all column widths.
''' </summary>
Public Class clsColumnCond : Implements IDisposable

    ''' <summary>
    ''' Set by Dispose so repeated calls do nothing; no resources are released.
    ''' </summary>
    Protected m_blnDisposed As Boolean = False

    Public Sub Dispose() Implements System.IDisposable.Dispose
        If Not Me.m_blnDisposed Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' 列情報インデックス変数
    ''' </summary>
    Protected m_nIndex As Integer

    ''' <summary>
    ''' 列の右端座標点データ
    ''' </summary>
    Protected m_nRight As Integer = 0

    ''' <summary>
    ''' 列幅変数
    ''' </summary>
    Protected m_nWidth As Integer = 80

    ''' <summary>
    ''' 行高さ変数
    ''' </summary>
    Protected m_nRowHeight As Integer = 20

    ''' <summary>
    ''' ヘッダー結合列数
    ''' </summary>
    Protected m_nHeaderGroupCols As Integer = 1

    ''' <summary>
    ''' ヘッダーテキストの有無
    ''' </summary>
    Protected m_blnHeaderText As Boolean = True

    ''' <summary>
    ''' ヘッダーテキスト
    ''' </summary>
    Protected m_sHeaderText As String = "Text1"

    ''' <summary>
    ''' 2行目のヘッダーテキスト
    ''' </summary>
    Protected m_sHeader2ndText As String = "Text2"

    ''' <summary>
    ''' ヘッダーテキスト配置方向
    ''' </summary>
    Protected m_eHeaderAlignment As StringAlignment

    ''' <summary>
    ''' データテキスト配置方向
    ''' </summary>
    Protected m_eDataAlignment As StringAlignment

    ''' <summary>
    ''' いわゆる CellStyle.IType
    ''' </summary>
    Protected m_nItemType As Integer

    ''' <summary>
    ''' チェックボックスの表示の有無
    ''' </summary>
    Protected m_blnCheckBox As Boolean

    ''' <summary>
    ''' チェックボックスのクリック判定用亜座標値
    ''' </summary>
    Protected m_tCheckBoxPoint As System.Drawing.Point


    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        'デフォルトの列幅
        Me.m_nWidth = 80

        'デフォルトの行高さ
        Me.m_nRowHeight = 20

        'デフォルトのヘッダー結合列数
        Me.m_nHeaderGroupCols = 1

        'デフォルトのヘッダーテキスト
        Me.m_sHeaderText = "Text1"
        ' Field initializers already give the same width, height, grouping and header texts; the
        ' constructor sets them again and adds the alignment, item type and checkbox defaults,
        ' which have no initializer.
        Me.m_sHeader2ndText = "Text2"

        'デフォルトのヘッダーテキスト配置方向:中央に配置
        Me.m_eHeaderAlignment = StringAlignment.Center

        'デフォルトのデータテキスト配置方向:中央に配置
        Me.m_eDataAlignment = StringAlignment.Center

        'デフォルトのItemType:Edit
        Me.m_nItemType = 3

        'デフォルトのチェックボックス有無:無し
        Me.m_blnCheckBox = False

        'デフォルトのチェックボックス亜座標:X=0, Y=0
        Me.m_tCheckBoxPoint = New System.Drawing.Point(0, 0)
    End Sub


    ''' <summary>
    ''' Column number that SetColumn copies from the collection position; SearchColumnRight returns
    ''' it.
    ''' </summary>
    Public Property nIndex() As Integer

        Get
            Return Me.m_nIndex
        End Get
        Set(ByVal Value As Integer)
            Me.m_nIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' Right-edge pixel x; ResetColumnRight sets it to -1, and SearchColumnRight compares it with a
    ''' given x within one pixel.
    ''' </summary>
    Public Property nRight() As Integer
        Get
            Return Me.m_nRight
        End Get
        Set(ByVal Value As Integer)
            Me.m_nRight = Value
        End Set
    End Property


    ''' <summary>
    ''' Defaults to 80; GetWidth sums this over all columns.
    ''' </summary>
    Public Property nWidth() As Integer

        Get
            Return Me.m_nWidth
        End Get
        Set(ByVal Value As Integer)
            Me.m_nWidth = Value
        End Set
    End Property

    Public Property nRowHeight() As Integer
        Get
            Return Me.m_nRowHeight
        End Get
        Set(ByVal Value As Integer)
            Me.m_nRowHeight = Value
        End Set
    End Property

    ''' <summary>
    ''' Number of columns a header spans; defaults to 1.
    ''' </summary>
    Public Property nHeaderGroupCols() As Integer
        Get
            Return Me.m_nHeaderGroupCols
        End Get
        Set(ByVal Value As Integer)
            Me.m_nHeaderGroupCols = Value
        End Set
    End Property

    Public Property blnHeaderText() As Boolean
        Get
            Return Me.m_blnHeaderText
        End Get
        Set(ByVal Value As Boolean)
            Me.m_blnHeaderText = Value
        End Set
    End Property

    Public Property sHeaderText() As String
        Get
            Return Me.m_sHeaderText
        End Get
        Set(ByVal Value As String)
            Me.m_sHeaderText = Value
        End Set
    End Property

    Public Property sHeader2ndText() As String
        Get
            Return Me.m_sHeader2ndText
        End Get
        Set(ByVal Value As String)
            Me.m_sHeader2ndText = Value
        End Set
    End Property


    Public Property eHeaderAlignment() As StringAlignment
        Get
            Return Me.m_eHeaderAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            Me.m_eHeaderAlignment = Value
        End Set
    End Property


    Public Property eDataAlignment() As StringAlignment
        Get
            Return Me.m_eDataAlignment
        End Get
        Set(ByVal Value As StringAlignment)
            Me.m_eDataAlignment = Value
        End Set
    End Property

    ''' <summary>
    ''' Defaults to 3; the nine-argument SetColumn leaves it unchanged.
    ''' </summary>
    Public Property nItemType() As Integer
        Get
            Return Me.m_nItemType
        End Get
        Set(ByVal Value As Integer)
            Me.m_nItemType = Value
        End Set
    End Property


    Public Property blnCheckBox() As Boolean
        Get
            Return Me.m_blnCheckBox
        End Get
        Set(ByVal value As Boolean)
            Me.m_blnCheckBox = value
        End Set
    End Property

    ''' <summary>
    ''' Point for checkbox click testing; starts at (0, 0) and no SetColumn overload sets it.
    ''' </summary>
    Public Property tCheckBoxPoint() As System.Drawing.Point
        Get
            Return Me.m_tCheckBoxPoint
        End Get
        Set(ByVal value As System.Drawing.Point)
            Me.m_tCheckBoxPoint = value
        End Set
    End Property

End Class

''' <summary>
''' Item, Remove and SetColumn take a position in key order, not a key.
''' </summary>
Public Class clsColumnCondCollection : Implements IDisposable

    Protected m_blnDisposed As Boolean = False

    Public Sub Dispose() Implements System.IDisposable.Dispose
        If Not Me.m_blnDisposed Then
            ' After this every member that touches m_sList throws a NullReferenceException.
            m_sList = Nothing
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' 列情報管理用リスト
    ''' </summary>
    Private m_sList As New Collections.SortedList

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' 消去処理
    ''' </summary>
    Public Sub Clear()
        '列情報管理用リストを消去
        m_sList.Clear()
    End Sub

    ''' <summary>
    ''' 列情報管理用リストのカウント
    ''' </summary>
    Public Function Count() As Integer
        Return m_sList.Count
    End Function

    ''' <summary>
    ''' 列情報管理用リストの値取得
    ''' </summary>
    Public Function GetValueList() As Collections.IList
        ' Values arrive in key order, which is column order when keys come from GetKey.
        Return m_sList.GetValueList()
    End Function

    ''' <summary>
    ''' 列情報追加
    ''' </summary>
    Public Sub Add(ByVal nKey As Integer, _
                   ByVal cCond As clsColumnCond)

        '列情報管理用リストに追加
        m_sList.Add(GetKey(nKey), cCond)

    End Sub

    ''' <summary>
    ''' 列情報追加：オーバーロード
    ''' </summary>
    Public Sub Add(ByVal sKey As String, _
                   ByVal cCond As clsColumnCond)

        '列情報管理用リストに追加
        m_sList.Add(sKey, cCond)

    End Sub

    ''' <summary>
    ''' キー取得
    ''' </summary>
    Friend Function GetKey(ByVal nKey As Integer) As String
        ' Zero padding makes string order match numeric order: 2 gives "00002" and 10 gives
        ' "00010", so column 2 sorts first, whereas plain "10" would sort before "2". This holds
        ' for 0 to 99999; 100000 gives six digits and sorts before "20000".
        Return nKey.ToString("00000")

    End Function

    ''' <summary>
    ''' 列情報削除
    ''' </summary>
    Public Sub Remove(ByVal Index As Integer)
        '列情報管理用リストから削除
        If Index <= m_sList.Count - 1 AndAlso _
            Index >= 0 Then
            ' Index is a position in key order and out-of-range values are ignored; later columns
            ' move down one position, but their nIndex stays as it was.
            m_sList.RemoveAt(Index)
        End If
    End Sub

    ''' <summary>
    ''' インデックス値取得
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As clsColumnCond
        Get
            ' GetByIndex takes a zero-based position in key order and throws
            ' ArgumentOutOfRangeException outside 0 to Count-1.
            Return CType(m_sList.GetByIndex(Index), clsColumnCond)
        End Get
    End Property


    ''' <summary>
    ''' 列情報設定インデックス
    ''' </summary>
    Public Sub SetColumn(ByVal Index As Integer)

        ' Copies the column's position into its nIndex so SearchColumnRight can report it.
        Me.Item(Index).nIndex = Index

    End Sub


    ''' <summary>
    ''' Writes every setting except nRight and the checkbox fields onto the column at position
    ''' Index.
    ''' </summary>
    Public Sub SetColumn(ByVal Index As Integer, _
                         ByVal nWidth As Integer, _
                         ByVal nRowHeight As Integer, _
                         ByVal nHeaderGroupCols As Integer, _
                         ByVal blnHeaderText As Boolean, _
                         ByVal sHeaderText As String, _
                         ByVal sHeader2ndText As String, _
                         ByVal eHeaderAlignment As StringAlignment, _
                         ByVal eDataAlignment As StringAlignment, _
                         ByVal nItemType As Integer)

        With Me.Item(Index)
            .nIndex = Index
            .nWidth = nWidth
            .nRowHeight = nRowHeight
            .nHeaderGroupCols = nHeaderGroupCols
            .blnHeaderText = blnHeaderText
            .sHeaderText = sHeaderText
            .sHeader2ndText = sHeader2ndText
            .eHeaderAlignment = eHeaderAlignment
            .eDataAlignment = eDataAlignment
            .nItemType = nItemType
        End With

    End Sub

    ''' <summary>
    ''' 列情報設定インデックス
    ''' </summary>
    Public Sub SetColumn(ByVal Index As Integer, _
                         ByVal nWidth As Integer, _
                         ByVal nRowHeight As Integer, _
                         ByVal nHeaderGroupCols As Integer, _
                         ByVal blnHeaderText As Boolean, _
                         ByVal sHeaderText As String, _
                         ByVal sHeader2ndText As String, _
                         ByVal eHeaderAlignment As StringAlignment, _
                         ByVal eDataAlignment As StringAlignment)


        ' Same as the ten-argument overload but leaves nItemType as it was.
        With Me.Item(Index)
            .nIndex = Index
            .nWidth = nWidth
            .nRowHeight = nRowHeight
            .nHeaderGroupCols = nHeaderGroupCols
            .blnHeaderText = blnHeaderText
            .sHeaderText = sHeaderText
            .sHeader2ndText = sHeader2ndText
            .eHeaderAlignment = eHeaderAlignment
            .eDataAlignment = eDataAlignment
        End With

    End Sub

    ''' <summary>
    ''' 列幅取得
    ''' </summary>
    Public Function GetWidth() As Integer

        ' Sum of nWidth over all columns, 0 when the list is empty. Example: three columns at the
        ' default 80 give 240.
        GetWidth = 0

        For Each cCond As clsColumnCond In m_sList.GetValueList()
            '列幅の加算
            GetWidth += cCond.nWidth
        Next

    End Function

    ''' <summary>
    ''' 列の右端座標点データのリセット
    ''' </summary>
    Friend Sub ResetColumnRight()
        ' Marks every right edge as unknown before new values are assigned.
        For Each cCond As clsColumnCond In m_sList.GetValueList()
            'リセット
            cCond.nRight = -1
        Next
    End Sub

    ''' <summary>
    ''' 列の右端座標点データの検索
    ''' </summary>
    Friend Function SearchColumnRight(ByVal r As Integer) As Integer

        ' A match is accepted within one pixel either side, e.g. r = 159 matches a column whose
        ' nRight is 160; the first match in key order wins.
        For Each cCond As clsColumnCond In m_sList.GetValueList()
            'データを検索
            If cCond.nRight = r Or _
                cCond.nRight = r + 1 Or _
                cCond.nRight = r - 1 Then

                Return cCond.nIndex
            End If
        Next

        ' No column edge lies near r. Right after ResetColumnRight every nRight is -1, so an r of
        ' -2, -1 or 0 matches the first column instead.
        Return -1

    End Function

End Class
