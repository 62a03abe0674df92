''' <summary>
''' Tracks per-cell foreground and background colours for a grid, storing an entry only for cells
''' whose colour differs from the collection's defaults. A row-major byte array holds one flag byte
''' per cell saying which colours that cell overrides: 1 for fore, 2 for back, 3 for both. A
''' SortedList keyed "R{row}C{col}" holds a clsCellStatus with the actual colours for those cells.
''' CreateStatus must size the flag array before any colour is set or read. The setters keep the
''' flags and the list in step, adding an entry on a cell's first override and removing it when its
''' last flag clears, while the getters test the flag and otherwise fall back to the defaults.
''' </summary>
Public Class clsCellStatus : Implements IDisposable

    Protected m_blnDisposed As Boolean = False

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' The guard makes repeated Dispose calls harmless; nothing is released because the class
        ' holds only two Color values.
        If Not Me.m_blnDisposed Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' フォアカラー
    ''' </summary>
    Private m_tForeColor As Drawing.Color

    ''' <summary>
    ''' バックカラー
    ''' </summary>
    Private m_tBackColor As Drawing.Color

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
        ' New entries start with the system window colours, not the owning collection's
        ' tDefBackColor or tDefForeColor; the flag byte in clsCellStatusCollection decides whether
        ' either value is ever read.
        m_tBackColor = SystemColors.Window
        m_tForeColor = SystemColors.WindowText
    End Sub

    ''' <summary>
    ''' フォアカラープロパティ
    ''' </summary>
    Public Property tForeColor() As Color
        Get
            Return Me.m_tForeColor
        End Get
        Set(ByVal Value As Color)
            Me.m_tForeColor = Value
        End Set
    End Property

    ''' <summary>
    ''' バックカラープロパティ
    ''' </summary>
    Public Property tBackColor() As Color
        Get
            Return Me.m_tBackColor
        End Get
        Set(ByVal Value As Color)
            Me.m_tBackColor = Value
        End Set
    End Property

End Class

''' <summary>
''' Keys come from SetKey, e.g. row 2, column 3 gives "R2C3"; SortedList orders them as strings, so
''' "R10C0" sorts before "R2C0", and that is the order seen by Remove(Index) and GetValueList.
''' </summary>
Public Class clsCellStatusCollection : Implements IDisposable

    Protected m_blnDisposed As Boolean = False

    Public Sub Dispose() Implements System.IDisposable.Dispose
        If Not Me.m_blnDisposed Then
            ' Once the list reference is dropped, every member that touches m_sList throws a
            ' NullReferenceException.
            m_sList = Nothing
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    ''' <summary>
    ''' セルの状態管理用リスト
    ''' </summary>
    Private m_sList As New Collections.SortedList

    ''' <summary>
    ''' セルのステータス
    ''' </summary>
    Private m_nNumOfRow As Integer
    ''' <summary>
    ''' Column count from the last CreateStatus call; it is the row stride in GetStatusIndex and
    ''' decides whether CreateStatus can keep old flags.
    ''' </summary>
    Private m_nNumOfCol As Integer
    ''' <summary>
    ''' One flag byte per cell in row-major order, made of eId values: 0 no override, 1 fore, 2
    ''' back, 3 both; a nonzero byte means the list holds an entry under the cell's key.
    ''' </summary>
    Private m_bytStatus() As Byte

    ''' <summary>
    ''' ID
    ''' </summary>
    Private Enum eId As Byte
        ''' <summary>
        ''' Values act as bit flags; their sum 3 is handled in BitAnd as both colours overridden.
        ''' </summary>
        bytNull = &H0
        bytForeColor = &H1
        bytBackColor = &H2
    End Enum

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' 消去処理
    ''' </summary>
    Friend Sub Clear()
        'ステータス管理用リストを消去
        m_sList.Clear()

    End Sub

    ''' <summary>
    ''' ステータス管理用リストのカウント
    ''' </summary>
    Friend Function Count() As Integer
        ' Counts only cells with at least one override, not the grid size.
        Return m_sList.Count
    End Function

    ''' <summary>
    ''' リストの値取得
    ''' </summary>
    Friend Function GetValueList() As Collections.IList
        ' Values come back in the string order of the R/C keys.
        Return m_sList.GetValueList()
    End Function

    ''' <summary>
    ''' 追加
    ''' </summary>
    Public Sub Add(ByVal sKey As String, ByVal cCond As clsCellStatus)
        'ステータス管理用リストに追加
        m_sList.Add(sKey, cCond)
    End Sub

    ''' <summary>
    ''' 削除
    ''' </summary>
    Public Sub Remove(ByVal Index As Integer)
        'ステータス管理用リストから削除
        If Index <= m_sList.Count - 1 AndAlso _
            Index >= 0 Then
            ' Index is a position in key order, not a row or column; out-of-range values are
            ' ignored and the flag array is left as it is.
            m_sList.RemoveAt(Index)
        End If
    End Sub

    ''' <summary>
    ''' SortedList.Remove does nothing for a missing key; only the list changes, never the flag
    ''' bytes.
    ''' </summary>
    Public Sub Remove(ByVal sKey As String)
        'ステータス管理用リストから削除
        m_sList.Remove(sKey)
    End Sub

    ''' <summary>
    ''' コレクション設定
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal sKey As String) As clsCellStatus
        Get
            '正しいキーはSetKey(Row, Col)
            Return CType(m_sList(sKey), clsCellStatus)
        End Get
    End Property

    ''' <summary>
    ''' ステータス配列作成
    ''' </summary>
    Public Sub CreateStatus(ByVal Rows As Integer, ByVal Cols As Integer)

        ' Adding rows while the column count stays the same keeps every flag at its index, because
        ' old rows come first in row-major order. Example: 3x4 to 5x4 keeps the first 12 bytes and
        ' adds 8 zero bytes, while 3x4 to 3x5 or 5x4 to 3x4 takes the Else branch.
        If Rows > m_nNumOfRow And m_nNumOfCol = Cols Then
            ReDim Preserve m_bytStatus(Rows * Cols - 1)
        Else
            ' A fresh array is all zero, so the list is cleared too, leaving no entry without a
            ' nonzero flag.
            ReDim m_bytStatus(Rows * Cols - 1)

            Call Clear()
        End If

        ' Stored only after the ReDim because the test above needs the previous size.
        Me.m_nNumOfRow = Rows
        Me.m_nNumOfCol = Cols

    End Sub

    ''' <summary>
    ''' ステータス配列のインデックス算出
    ''' </summary>
    Private Function GetStatusIndex(ByVal nRow As Integer, _
                                    ByVal nCol As Integer) As Integer

        ' Example: with 4 columns, row 2, column 3 maps to 2*4+3 = 11; nCol must be below the
        ' column count or it reaches the next row's slot.
        Return (nRow * Me.m_nNumOfCol + nCol)

    End Function

    ''' <summary>
    ''' セルのキーセット
    ''' </summary>
    Private Function SetKey(ByVal nRow As Integer, _
                            ByVal nCol As Integer) As String
        ' SetForeColor, SetBackColor and both getters build this same key, which Item expects.
        Return "R" & nRow.ToString & "C" & nCol.ToString()

    End Function

    ''' <summary>
    ''' デフォルトテキストカラー
    ''' </summary>
    Private m_tDefForeColor As System.Drawing.Color = SystemColors.WindowText

    ''' <summary>
    ''' デフォルトバックカラー
    ''' </summary>
    Private m_tDefBackColor As System.Drawing.Color = SystemColors.Window


    ''' <summary>
    ''' デフォルトテキストカラー変更プロパティ
    ''' </summary>
    Public Property tDefForeColor() As System.Drawing.Color
        Get
            Return Me.m_tDefForeColor
        End Get
        Set(ByVal Value As Color)
            ' Cells without a fore flag show the new default at once, while flagged cells keep
            ' their stored colour even if it now equals the default.
            Me.m_tDefForeColor = Value
        End Set
    End Property

    ''' <summary>
    ''' デフォルトバックカラー変更プロパティ
    ''' </summary>
    Public Property tDefBackColor() As System.Drawing.Color
        Get
            Return Me.m_tDefBackColor
        End Get
        Set(ByVal Value As Color)
            ' Same effect as tDefForeColor: only cells without a back flag follow the new value.
            Me.m_tDefBackColor = Value
        End Set
    End Property

    '----テキストカラー--------------------------------------------------------------------

    ''' <summary>
    ''' 入力可能状態プロパティ
    ''' </summary>
    Private m_blnEnabled As Boolean = True

    ''' <summary>
    ''' デフォルトテキストカラー変更プロパティ（入力不可のとき）
    ''' </summary>
    Private m_tDefForeColor_EnabledFalse As Drawing.Color = SystemColors.ControlDark

    ''' <summary>
    ''' 入力可能状態設定プロパティ
    ''' </summary>
    Friend WriteOnly Property blnEnabled() As Boolean
        Set(ByVal Value As Boolean)
            ' Only GetForeColor reads this; GetBackColor ignores it.
            m_blnEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' デフォルトテキストカラー表示プロパティ（入力不可のとき）
    ''' </summary>
    Friend WriteOnly Property tDefForeColor_EnabledFalse() As Drawing.Color
        Set(ByVal Value As Drawing.Color)
            ' While m_blnEnabled is False, GetForeColor returns this for every cell, ahead of any
            ' per-cell colour.
            m_tDefForeColor_EnabledFalse = Value
        End Set
    End Property


    ''' <summary>
    ''' ステータスのビット判定
    ''' </summary>
    Private Function BitAnd(ByVal Status As Byte, ByVal id As Byte) As Byte

        ' Stays 0 for a Status outside 0 to 3, so such a byte reads as no override.
        Dim b As Byte

        ' Returns id when Status contains that flag, else 0. Example: Status 3 with id 2 gives 2,
        ' and Status 1 with id 2 gives 0.
        Select Case Status
            Case eId.bytNull
                b = eId.bytNull

            Case eId.bytForeColor
                If id = eId.bytForeColor Then
                    b = eId.bytForeColor
                Else
                    b = eId.bytNull
                End If

            Case eId.bytBackColor
                If id = eId.bytBackColor Then
                    b = eId.bytBackColor
                Else
                    b = eId.bytNull
                End If

            ' eId.bytForeColor Or eId.bytBackColor evaluates to 3, where both colours are
            ' overridden, so whichever flag is asked for is present.
            Case Is = eId.bytForeColor Or eId.bytBackColor
                b = id
        End Select

        Return b

    End Function

    ''' <summary>
    ''' 前景色を設定
    ''' </summary>
    Friend Sub SetForeColor(ByVal nRow As Integer, _
                            ByVal nCol As Integer, _
                            ByVal fColor As Color)

        ' Four outcomes follow: flag set with the default colour clears the flag and may drop the
        ' entry; flag set with another colour updates the entry; flag clear with the default
        ' colour does nothing; flag clear with another colour sets the flag and adds an entry or
        ' reuses the back-colour one.
        Dim sKey As String = SetKey(nRow, nCol)
        Dim nIndex As Integer = GetStatusIndex(nRow, nCol)

        'フォアカラーの指定があれば
        If BitAnd(m_bytStatus(nIndex), eId.bytForeColor) = eId.bytForeColor Then

            'フォアカラーがデフォルトならフォアカラー　off
            If fColor = Me.m_tDefForeColor Then

                ' The flag is known to be set, so the Byte subtraction cannot go below zero.
                ' Example: status 3 becomes 2 and the entry stays for the back colour, still
                ' holding a fore colour that GetForeColor no longer reads.
                m_bytStatus(nIndex) -= eId.bytForeColor

                'ステータスが0ならリストから削除
                If m_bytStatus(nIndex) = eId.bytNull Then
                    ' With no flag left, the entry is dropped so the list holds overridden cells
                    ' only.
                    Call Me.Remove(sKey)
                End If

            Else
                'フォアカラーを設定
                Me.Item(sKey).tForeColor = fColor

            End If

        Else
            ' A default colour on a cell with no fore override needs no entry, so nothing is
            ' stored.
            If fColor = Me.m_tDefForeColor Then


            Else
                'フォアカラーの指定がなく、フォアカラーがデフォルトでなければ
                If m_bytStatus(nIndex) = eId.bytNull Then

                    'ステータスが0ならフォアカラーをオン
                    m_bytStatus(nIndex) = eId.bytForeColor

                    'リストにフォアカラーを設定したものを追加
                    Dim cCond As New clsCellStatus
                    cCond.tForeColor = fColor

                    ' SortedList.Add throws on a duplicate key; a zero status means no entry
                    ' exists for this cell as long as flags and list stay in step.
                    Call Me.Add(sKey, cCond)

                Else
                    'フォアカラーのon
                    m_bytStatus(nIndex) += eId.bytForeColor

                    'リスト上のフォアカラーを設定
                    Me.Item(sKey).tForeColor = fColor
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' 前景色を取得
    ''' </summary>
    Friend Function GetForeColor(ByVal nRow As Integer, _
                                 ByVal nCol As Integer) As Color

        ' The disabled state takes precedence over any per-cell fore colour.
        If Not m_blnEnabled Then
            'レコードが編集不可なら
            Return m_tDefForeColor_EnabledFalse

        Else
            If BitAnd(m_bytStatus(GetStatusIndex(nRow, nCol)), eId.bytForeColor) = eId.bytForeColor Then
                ' The entry exists whenever the flag is set, because the setters change both
                ' together.
                Return CType(m_sList.Item(SetKey(nRow, nCol)), clsCellStatus).tForeColor
            Else
                Return m_tDefForeColor
            End If
        End If

    End Function

    ''' <summary>
    ''' 背景色を設定
    ''' </summary>
    Friend Sub SetBackColor(ByVal nRow As Integer, _
                            ByVal nCol As Integer, _
                            ByVal bColor As Color)

        ' Same four-way logic as SetForeColor, using flag 2 and the back-colour default.
        Dim sKey As String = SetKey(nRow, nCol)
        Dim nIndex As Integer = GetStatusIndex(nRow, nCol)

        If BitAnd(m_bytStatus(nIndex), eId.bytBackColor) = eId.bytBackColor Then

            '背景色の指定があれば
            If bColor = Me.m_tDefBackColor Then

                'デフォルトのバックカラーと一致すれば

                m_bytStatus(nIndex) -= eId.bytBackColor

                'ステータス　off

                'ステータスが0ならリストから削除
                If m_bytStatus(nIndex) = eId.bytNull Then
                    ' The entry goes only when no fore flag remains: status 2 drops to 0 and is
                    ' removed, while status 3 drops to 1 and keeps it.
                    Call Me.Remove(sKey)
                End If
            Else
                Me.Item(sKey).tBackColor = bColor
            End If

        Else
            '背景色の指定がなければ
            If bColor = Me.m_tDefBackColor Then


            ElseIf m_bytStatus(nIndex) = eId.bytNull Then
                'ステータスが0ならバックカラーをオン

                m_bytStatus(nIndex) = eId.bytBackColor

                'リストにバックカラーを設定したものを追加
                Dim cCond As New clsCellStatus
                cCond.tBackColor = bColor
                ' The new entry's fore colour is SystemColors.WindowText, which is not read while
                ' the fore flag is clear.
                Call Me.Add(sKey, cCond)
            Else
                'バックカラーのon
                m_bytStatus(nIndex) += eId.bytBackColor

                'リスト上のバックカラーを設定
                Me.Item(sKey).tBackColor = bColor
            End If
        End If

    End Sub

    ''' <summary>
    ''' 背景色を取得
    ''' </summary>
    Friend Function GetBackColor(ByVal nRow As Integer, _
                                 ByVal nCol As Integer) As Color

        ' Unlike GetForeColor, the enabled state plays no part here.
        If BitAnd(m_bytStatus(GetStatusIndex(nRow, nCol)), eId.bytBackColor) = eId.bytBackColor Then
            Return CType(m_sList.Item(SetKey(nRow, nCol)), clsCellStatus).tBackColor
        Else
            Return m_tDefBackColor
        End If

    End Function

End Class
