' User control for editing a condition object's address, delimiter and timeout through three
' drop-down lists. The caller assigns the object through cGpibCond and then calls SetForm. SetForm
' fills the lists and selects the entries that match the object's current values. Selection
' changes are written back into that same object, and the m_blnSetForm flag blocks write-back
' while the form is being filled. SetFix_ methods swap a list for a read-only label, and the space
' key steps through a list.
Imports MyIfCtrl

Public Class uctlSetGpibNiCond
    '================================================================================
    '   ①共通定数、変数宣言
    '================================================================================
    Protected m_cLocRM As New System.Resources.ResourceManager(Me.GetType.Assembly.GetName.Name & ".resSetGpibNiCond", Me.GetType.Assembly) '''''20110111 리소스 추가
    ''' <summary>
    ''' Gate for the event handlers. It stays False until SetForm finishes, so the selections made
    ''' during filling do not write back into the condition.
    ''' </summary>
    Protected m_blnSetForm As Boolean = False
    Protected m_cGpibConst As New clsGpibNiConst
    ''' <summary>
    ''' Never created here. It must be assigned before SetForm, because InitSetControlinForm reads
    ''' its fields.
    ''' </summary>
    Protected m_cGpibCond As clsGpibNiCond

    '''''End up --------------------------------------

#Region "内部関数"
#Region "フォーム表示準備関数"
    '	表示するフォーム変数は1回SetForm関数を必ず実行する。
    Protected Friend Sub SetForm()
        'フォームイベント発行は一時中断する。
        m_blnSetForm = False
        'Title
        SetFormTitle()
        'Control
        SetControlinForm()
        'InitControl
        InitSetControlinForm()
        '発行状態に移行する。
        m_blnSetForm = True
    End Sub
    Protected Friend WriteOnly Property cGpibCond() As clsGpibNiCond
        Set(ByVal Value As clsGpibNiCond)
            ' Later combo selections are written to whatever object is held here.
            m_cGpibCond = Value
        End Set
    End Property

#Region "■Fix関数"
    ''' <summary>
    ''' Hides the list and shows a label in its place with the text for the given code. The stored
    ''' delimiter value is left unchanged.
    ''' </summary>
    Protected Friend Sub SetFix_Delim(ByVal nDelim As Integer)
        cboDelim.Visible = False
        With lblDelim
            .Location = New Point(cboDelim.Left, cboDelim.Top)
            .Text = m_cGpibConst.GetDelimString(nDelim)
            .Visible = True
        End With
    End Sub
    Protected Friend Sub SetFix_Timeout(ByVal nTimeout As Integer)
        cboTimeout.Visible = False
        With lblTimeout
            .Location = New Point(cboTimeout.Left, cboTimeout.Top)
            .Text = nTimeout.ToString
            .Visible = True
        End With
    End Sub
#End Region

#Region "フォーム初期化セット関数"
    Protected Sub SetFormTitle()
        lblAddressTitle.Text = m_cLocRM.GetString("lblAddressTitle.Text", Global_CI)
        lblDelimTitle.Text = m_cLocRM.GetString("lblDelimTitle.Text", Global_CI)
        lblTimeoutTitle.Text = m_cLocRM.GetString("lblTimeoutTitle", Global_CI)
    End Sub
    Protected Sub SetControlinForm()
        'ポート
        '変更 20081030
        cboAddress.DropDownStyle = ComboBoxStyle.DropDownList
        With cboAddress.Items
            .Clear()
            Dim i As Integer
            ' Addresses offered are 1 through 31.
            For i = 1 To 31
                .Add(i.ToString)
            Next
        End With

        'デリミタ
        cboDelim.DropDownStyle = ComboBoxStyle.DropDownList
        With cboDelim.Items
            .Clear()
            Dim i As Integer
            ' Only delimiter codes 0 and 1 are offered. A condition holding any other code finds
            ' no match during initialisation and gets no selection.
            For i = 0 To 1
                .Add(m_cGpibConst.GetDelimString(i))
            Next
        End With

        'タイムアウト
        cboTimeout.DropDownStyle = ComboBoxStyle.DropDownList
        With cboTimeout.Items
            .Clear()
            Dim i As Integer
            ' Each entry is the display text of one value in nTimeoutValueArray. GetTimeOutNumber
            ' turns the chosen text back into a number.
            For i = 0 To m_cGpibConst.nTimeoutValueArray.Length - 1
                .Add(m_cGpibConst.GetTimeOutString(m_cGpibConst.nTimeoutValueArray(i)))
            Next
        End With
    End Sub
    Protected Sub InitSetControlinForm()
        Dim nIndex As Integer
        'ポート
        nIndex = GetComboIndex(cboAddress, m_cGpibCond.nAddress.ToString)
        If nIndex <> -1 Then
            cboAddress.SelectedIndex = nIndex
        End If
        'デリミタ
        nIndex = GetComboIndex(cboDelim, m_cGpibConst.GetDelimString(m_cGpibCond.nDelim))
        If nIndex <> -1 Then
            cboDelim.SelectedIndex = nIndex
        End If
        'タイムアウト
        nIndex = GetComboIndex(cboTimeout, m_cGpibConst.GetTimeOutString(m_cGpibCond.nTimeOut))
        If nIndex <> -1 Then
            cboTimeout.SelectedIndex = nIndex
        End If
    End Sub
    ''' <summary>
    ''' Linear search that returns the first item whose text equals sSet exactly, or -1 when none
    ''' does.
    ''' </summary>
    Protected Function GetComboIndex(ByRef cboObj As ComboBox, ByVal sSet As String) As Integer
        Dim nRtn As Integer = -1
        For i As Integer = 0 To cboObj.Items.Count - 1
            If CStr(cboObj.Items(i)) = sSet Then
                nRtn = i
                Exit For
            End If
        Next
        Return nRtn
    End Function

#End Region

#End Region
#Region "イベント"
    Protected Sub cbo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboAddress.SelectedIndexChanged, cboDelim.SelectedIndexChanged, cboTimeout.SelectedIndexChanged
        Dim cboObj As ComboBox = CType(sender, ComboBox)
        ' Ignored until SetForm has finished, so filling the lists cannot overwrite the condition.
        If m_blnSetForm Then
            If cboObj Is cboAddress Then
                'ポート
                m_cGpibCond.nAddress = Integer.Parse(cboObj.Text)
            ElseIf cboObj Is cboDelim Then
                'デリミタ
                m_cGpibCond.nDelim = m_cGpibConst.GetDelimNumber(cboObj.Text)
            ElseIf cboObj Is cboTimeout Then
                'タイムアウト
                m_cGpibCond.nTimeOut = m_cGpibConst.GetTimeOutNumber(cboObj.Text)
            End If
        End If

    End Sub
#End Region


#Region "キー操作からのイベント"
    Protected Sub cboAny_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cboAddress.KeyDown, cboDelim.KeyDown, cboTimeout.KeyDown
        ' Only while visible and initialised, so a hidden or half-filled control ignores keys.
        If Me.Visible Then
            If m_blnSetForm Then
                If e.KeyCode = Keys.Space Then
                    With CType(sender, ComboBox)
                        ' The remainder goes back into SelectedIndex, so space advances one item
                        ' and wraps around. For example, with 31 items at index 30, (30+1) mod 31
                        ' = 0 selects the first item, and an index of -1 becomes 0.
                        Math.DivRem((.SelectedIndex + 1), .Items.Count, .SelectedIndex)
                    End With
                End If
            End If
        End If
    End Sub
#End Region
#End Region

End Class
