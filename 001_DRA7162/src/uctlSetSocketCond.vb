' A user control for editing a socket condition: a host IPv4 address split over four text boxes, a
' port, a delimiter choice and a timeout in seconds. The caller must assign cSocketCond first,
' which splits the host IP into four integers. It then calls SetForm, which sets the label texts,
' fills the delimiter list and timeout range, and copies the held values into the controls. Text
' boxes are checked and written back to m_cSocketCond on Enter or on leaving the box. Combo and
' numeric changes are written back only once m_blnSetForm is true. SetFix_Delim and SetFix_Timeout
' swap an editable control for a label that shows a fixed value.
Option Explicit On 
Option Strict On

Public Class uctlSetSocketCond
    '       定数定義
    '-------------------------------------------------------------------------------
    ' 文字コード
    Protected m_cLocRM As New Resources.ResourceManager( _
            Me.GetType().Assembly.GetName().Name + ".resSetSocketCond", _
            Me.GetType().Assembly)
    ''' <summary>
    ''' Compared against typed characters in txt_KeyPress to catch Enter and Escape.
    ''' </summary>
    Protected m_chrCR As Char = Convert.ToChar(13)
    Protected m_chrESC As Char = Convert.ToChar(27)

    '       変数定義
    '-------------------------------------------------------------------------------
    Protected m_blnSetForm As Boolean = False
    Protected m_cSocketConst As New MyIfCtrl.clsSocketConst
    Protected m_cSocketCond As MyIfCtrl.clsSocketCond
    ''' <summary>
    ''' One entry per address octet, indexed by the Tag of txtIP1 to txtIP4 in InputCheckTextBox.
    ''' </summary>
    Protected m_nIP() As Integer = New Integer(3) {}


    '-------------------------------------------------------------------------------
    '                       プロパティ
    '-------------------------------------------------------------------------------
    Protected Friend WriteOnly Property cSocketCond() As MyIfCtrl.clsSocketCond
        Set(ByVal Value As MyIfCtrl.clsSocketCond)
            m_cSocketCond = Value
            m_nIP = Array.ConvertAll(Of String, Integer)(m_cSocketCond.sHostIP.Split("."c), AddressOf Integer.Parse)
        End Set
    End Property


    '-------------------------------------------------------------------------------
    '　機能：フォーム設定
    '　引数：なし
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Protected Friend Sub SetForm()
        ' Cleared first so that setting SelectedIndex and Value during initialisation does not
        ' reach m_cSocketCond through the change handlers.
        m_blnSetForm = False

        SetFormTitle()                                                              ' フォームタイトル設定
        ' Must run before InitSetControlinForm: the delimiter list has to exist for the lookup,
        ' and the timeout range has to be set before its Value is assigned.
        SetControlinForm()                                                          ' フォーム内コントロール設定
        InitSetControlinForm()

        m_blnSetForm = True
    End Sub


    '-------------------------------------------------------------------------------
    '　機能：デリミタ固定設定
    '　引数：nDelim - デリミタ
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Protected Friend Sub SetFix_Delim(ByVal nDelim As Integer)
        ' The combo box is hidden, so the user cannot change the delimiter; nDelim is only
        ' displayed here and is not written to m_cSocketCond.
        cboDelim.Visible = False
        With lblDelim
            .Location = New Point(cboDelim.Left, cboDelim.Top)
            .Text = m_cSocketConst.GetDelimString(nDelim)
            .Visible = True
        End With
    End Sub

    '-------------------------------------------------------------------------------
    '　機能：タイムアウト固定設定
    '　引数：nTimeout - タイムアウト
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Protected Friend Sub SetFix_Timeout(ByVal nTimeout As Integer)
        ' Same swap as SetFix_Delim: the label takes the spin box's place, and the value shown is
        ' not stored in m_cSocketCond.
        nudTimeoutSec.Visible = False
        With lblTimeoutSs
            .Location = New Point(nudTimeoutSec.Left, nudTimeoutSec.Top)
            .Text = nTimeout.ToString
            .Visible = True
        End With
    End Sub


    '-------------------------------------------------------------------------------
    '　機能：フォームタイトル設定
    '　引数：なし
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Protected Sub SetFormTitle()
        With lblIpTitle
            ' Texts come from the resSetSocketCond resources of this assembly, looked up by key in
            ' the culture Global_CI.
            .Text = m_cLocRM.GetString("lblIpTitle.Text", Global_CI)
        End With
        With lblIPSplit1
            .Text = "."
        End With
        With lblIPSplit2
            .Text = "."
        End With
        With lblIPSplit3
            .Text = "."
        End With

        With lblPortTitle                                                           ' ローカルポート
            .Text = m_cLocRM.GetString("lblPortTitle.Text", Global_CI)
        End With
        With lblDelimTitle                                                          ' デリミタ
            .Text = m_cLocRM.GetString("lblDelimTitle.Text", Global_CI)
        End With
        With lblTimeoutSsTitle                                                      ' タイムアウト時間
            .Text = m_cLocRM.GetString("lblTimeoutSsTitle.Text", Global_CI)
        End With
    End Sub


    '-------------------------------------------------------------------------------
    '　機能：フォーム内コントロール設定
    '　引数：なし
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Protected Sub SetControlinForm()
        ' [デリミタ]
        cboDelim.DropDownStyle = ComboBoxStyle.DropDownList
        ' Holds the delimiter strings for numbers 0 and 1. Items are later found by text rather
        ' than by position.
        With cboDelim.Items
            .Clear()
            For ii As Integer = 0 To 1
                .Add(m_cSocketConst.GetDelimString(ii))
            Next
        End With

        ' [タイムアウト]
        With nudTimeoutSec
            ' Timeout is limited to 1 to 30 seconds; assigning a Value outside this range to a
            ' NumericUpDown throws ArgumentOutOfRangeException.
            .Maximum = 30
            .Minimum = 1
        End With
    End Sub


    '-------------------------------------------------------------------------------
    '　機能：フォーム内コントロールへの初期値設定
    '　引数：なし
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Protected Sub InitSetControlinForm()
        Dim nIndex As Integer

        txtIP1.Text = m_nIP(0).ToString
        txtIP2.Text = m_nIP(1).ToString
        txtIP3.Text = m_nIP(2).ToString
        txtIP4.Text = m_nIP(3).ToString

        ' The port is shown as held; it is range-checked only when the text box is checked later.
        txtPort.Text = m_cSocketCond.nPortNumber.ToString

        ' [デリミタ]
        nIndex = GetComboIndex(cboDelim, m_cSocketConst.GetDelimString(m_cSocketCond.nDelim))
        ' If the held delimiter's string is not in the list, the combo keeps no selection, because
        ' Items.Clear reset it.
        If nIndex <> -1 Then cboDelim.SelectedIndex = nIndex

        ' [タイムアウト]
        nudTimeoutSec.Value = m_cSocketCond.nTimeOutSec
    End Sub

    ''' <summary>
    ''' Linear search with exact string comparison; returns the first matching index, or -1 when
    ''' nothing matches or the list is empty.
    ''' </summary>
    Protected Function GetComboIndex(ByRef cboObj As ComboBox, ByVal sSet As String) As Integer
        Dim nIndex As Integer = -1
        For ii As Integer = 0 To cboObj.Items.Count - 1
            If CStr(cboObj.Items(ii)) = sSet Then
                nIndex = ii
                Exit For
            End If
        Next

        GetComboIndex = nIndex
    End Function

    Private Function SetHostIPString() As String
        Return _
            m_nIP(0).ToString & "." & _
            m_nIP(1).ToString & "." & _
            m_nIP(2).ToString & "." & _
            m_nIP(3).ToString
    End Function
    '-------------------------------------------------------------------------------
    '　機能：チェック処理（TEXTBOXのキー入力時）
    '　引数：sender - イベント発生オブジェクト
    '　　　：e - イベント引数
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub txt_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPort.KeyPress, txtIP1.KeyPress, txtIP2.KeyPress, txtIP3.KeyPress, txtIP4.KeyPress
        ' Enter is swallowed and checks the box at once; Escape is swallowed without a check.
        If e.KeyChar = m_chrCR Then
            e.Handled = True                                                '×　改行を受け付けない
            InputCheckTextBox(sender)

        ElseIf e.KeyChar = m_chrESC Then
            e.Handled = True                                                ' ESC
        End If
    End Sub

    '-------------------------------------------------------------------------------
    '　機能：チェック処理（TEXTBOXフォーカスOFF）
    '　引数：sender - イベント発生オブジェクト
    '　　　：e - イベント引数
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub txt_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPort.Leave, txtIP1.Leave, txtIP2.Leave, txtIP3.Leave, txtIP4.Leave
        ' Leaving a box runs the same check, so an edit is committed even without Enter.
        InputCheckTextBox(sender)
    End Sub

    '-------------------------------------------------------------------------------
    '　機能：チェック処理（TEXTBOX）
    '　引数：sender - イベント発生オブジェクト
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Private Sub InputCheckTextBox(ByVal sender As Object)
        Dim strMsg As String = String.Empty
        Dim nVal As Integer
        Dim txtObj As TextBox = DirectCast(sender, TextBox)                          ' オブジェクト変換
        Dim InputCheck As New MyUtility.clsInputCheck()

        ' The four IP boxes each carry their octet index 0 to 3 in Tag. A result of 0 from
        ' Integer32 is treated as a valid value in nVal.
        If sender Is txtIP1 OrElse sender Is txtIP2 OrElse sender Is txtIP3 OrElse sender Is txtIP4 Then
            Dim nIdxIP As Integer = Integer.Parse(txtObj.Tag.ToString())
            If (InputCheck.Integer32(txtObj.Text, nVal, 0, 255) = 0) Then                'OK
                ' sHostIP is rebuilt only when the octet actually changes.
                If (m_nIP(nIdxIP) <> Integer.Parse(txtObj.Text)) Then                                      '  値が異なる場合
                    m_nIP(nIdxIP) = nVal
                    m_cSocketCond.sHostIP = SetHostIPString()
                End If
            End If
            ' Shows the stored octet in every case, so invalid text is replaced by the previous
            ' value; e.g. typing 300 into txtIP2 leaves m_nIP(1) unchanged and restores its old
            ' text.
            txtObj.Text = m_nIP(nIdxIP).ToString()
        ElseIf sender Is txtPort Then
            If (InputCheck.Integer32(txtObj.Text, nVal, 1024, 65000) = 0) Then                'OK
                If (m_cSocketCond.nPortNumber <> Int32.Parse(txtObj.Text)) Then                                      '  値が異なる場合
                    m_cSocketCond.nPortNumber = nVal
                End If
            End If
            txtObj.Text = m_cSocketCond.nPortNumber.ToString
        End If

        InputCheck = Nothing
    End Sub

    '-------------------------------------------------------------------------------
    '　機能：コンボボックス値チェック処理（コンボボックス値変更時=IndexChanged）
    '　引数：sender - イベント発生オブジェクト
    '　　　：e - イベント引数
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Protected Sub cbo_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                  Handles cboDelim.SelectedIndexChanged
        Dim cboObj As ComboBox = DirectCast(sender, ComboBox)                       ' オブジェクト変換

        ' Ignored until SetForm has finished. GetDelimNumber turns the shown text back into a
        ' delimiter number.
        If m_blnSetForm Then
            If cboObj Is cboDelim Then
                m_cSocketCond.nDelim = m_cSocketConst.GetDelimNumber(cboObj.Text)

            End If
        End If
    End Sub


    '-------------------------------------------------------------------------------
    '　機能：ナビゲーションアップダウン値チェック処理（値変更時=ValueChanged）
    '　引数：sender - イベント発生オブジェクト
    '　　　：e - イベント引数
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Protected Sub nudTimeoutSec_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                  Handles nudTimeoutSec.ValueChanged
        Dim nudObj As NumericUpDown = DirectCast(sender, NumericUpDown)             ' オブジェクト変換

        If m_blnSetForm Then
            ' Written back only after SetForm, so the initial Value assignment does not count as a
            ' change.
            m_cSocketCond.nTimeOutSec = Convert.ToInt32(nudObj.Value)
        End If
    End Sub


    '-------------------------------------------------------------------------------
    '　機能：コンボボックスチェック処理（キーダウン時）
    '　引数：sender - イベント発生オブジェクト
    '　　　：e - イベント引数
    '　戻値：なし
    '-------------------------------------------------------------------------------
    Protected Sub cboAny_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
                      Handles cboDelim.KeyDown
        Dim cboObj As ComboBox = DirectCast(sender, ComboBox)                       ' オブジェクト変換

        If Me.Visible Then
            If m_blnSetForm Then
                If e.KeyCode = Keys.Space Then
                    ' Space steps to the next item and wraps at the end: with two items, index 1
                    ' goes to (2 Mod 2) = 0, and no selection (-1) goes to 0. The new selection
                    ' then fires cbo_SelectedIndexChanged, which stores nDelim.
                    cboObj.SelectedIndex = (cboObj.SelectedIndex + 1) Mod (cboObj.Items.Count)
                End If
            End If
        End If
    End Sub
End Class
