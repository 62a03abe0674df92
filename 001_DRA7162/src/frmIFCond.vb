' A modal dialog for editing the measurement interface settings (GPIB or socket, chosen by
' condition item 1) and the connect-on-start option. On load, the live condition objects are
' copied into private temporary copies, and the user controls and the IP sub-dialog edit only
' those copies. OK validates the port, closes the interface, copies the temporary values back into
' the live objects and raises evtChange; Cancel closes without copying anything. The three
' write-only properties must all be set before the form loads, because Load and its helpers
' dereference them.
Option Explicit On
Imports MyGrid.clsGridBase
Imports MyUtility.clsUtility


Public Class frmIFCond

    ''' <summary>
    ''' Localized texts come from the assembly's embedded resource named after the assembly plus
    ''' ".resIFCond".
    ''' </summary>
    Private m_cLocRM As Resources.ResourceManager = New Resources.ResourceManager(Me.GetType().Assembly.GetName().Name & ".resIFCond", Me.GetType().Assembly)
    Private m_blnInitSetControlinForm As Boolean = False        ' フォームがロード中か区別するフラグ：True->ロード済み False->ロード中

    ''' <summary>
    ''' Live objects come from the callers, while the matching m_cTemp fields are the working copies
    ''' the dialog edits until OK.
    ''' </summary>
    Private m_cDraConds As MyDraLibrary.clsDraCondCollection
    Private m_cSocketCond As MyIfCtrl.clsSocketCond
    Private m_cTempSocketCond As MyIfCtrl.clsSocketCond
    Private m_cGpibNiCond As MyIfCtrl.clsGpibNiCond
    Private m_cTempGpibNiCond As MyIfCtrl.clsGpibNiCond

    Private m_cEnviron As clsEnviron
    Private m_cTempEnviron As clsEnviron

    Private m_cDraCtrls As MyDraLibrary.clsDraCtrlCollection

    Private Enum eImageNum As Integer
        nSoft = 0
    End Enum
    <Runtime.InteropServices.DllImport("user32.dll")> Private Overloads Shared Function DestroyIcon(ByVal handle As IntPtr) As Boolean
    End Function

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        m_cTempSocketCond = New MyIfCtrl.clsSocketCond
        ' The temporary copies exist from construction so that Load can copy into them before any
        ' control is bound.
        m_cTempGpibNiCond = New MyIfCtrl.clsGpibNiCond
        m_cTempEnviron = New clsEnviron

    End Sub

    Friend WriteOnly Property cDraConds() As MyDraLibrary.clsDraCondCollection
        Set(ByVal value As MyDraLibrary.clsDraCondCollection)

            ' Condition item 1 decides which interface is in use; the other methods read
            ' ItemByKey(1) directly for the same choice.
            Const cnMeasIndex As Integer = 1

            m_cDraConds = value

            ' Only the GPIB and socket types capture a live condition, and for any other type both
            ' stay Nothing.
            Select Case m_cDraConds.ItemByKey(cnMeasIndex).nIfType
                Case MyIfCtrl.clsIfConst.eIfType.nGpibNi
                    m_cGpibNiCond = CType(m_cDraConds.ItemByKey(cnMeasIndex).cIfCond, MyIfCtrl.clsGpibNiCond)
                Case MyIfCtrl.clsIfConst.eIfType.nSocket
                    m_cSocketCond = CType(m_cDraConds.ItemByKey(cnMeasIndex).cIfCond, MyIfCtrl.clsSocketCond)
            End Select

        End Set
    End Property

    Friend WriteOnly Property cEnviron() As clsEnviron
        Set(ByVal value As clsEnviron)
            m_cEnviron = value
        End Set
    End Property

    Protected Friend WriteOnly Property cDraCtrls() As MyDraLibrary.clsDraCtrlCollection
        Set(ByVal value As MyDraLibrary.clsDraCtrlCollection)
            m_cDraCtrls = value
        End Set
    End Property

    Friend Event evtChange(ByVal sender As Object)

    ''' <summary>
    ''' Returns -1 as soon as the selected interface's temporary copy differs from its live object,
    ''' otherwise -1 or 0 depending on whether the environment copy differs.
    ''' </summary>
    Private Function CheckCond() As Integer

        Dim nRet As Integer

        Select Case m_cDraConds.ItemByKey(1).nIfType

            Case MyIfCtrl.clsIfConst.eIfType.nGpibNi
                If m_cGpibNiCond.EqualProperties(m_cTempGpibNiCond) = False Then
                    Return -1
                End If

            Case MyIfCtrl.clsIfConst.eIfType.nSocket
                If m_cSocketCond.EqualProperties(m_cTempSocketCond) = False Then
                    Return -1
                End If
        End Select

        If m_cEnviron.EqualProperties(m_cTempEnviron) = False Then
            nRet = -1
        Else
            nRet = 0
        End If

        Return nRet

    End Function

    ''' <summary>
    ''' Writes the edited copies back into the live objects, so changes made through the dialog
    ''' reach callers only here.
    ''' </summary>
    Private Sub SetCond()

        Select Case m_cDraConds.ItemByKey(1).nIfType

            Case MyIfCtrl.clsIfConst.eIfType.nGpibNi
                m_cGpibNiCond.CopyProperties(m_cTempGpibNiCond)

            Case MyIfCtrl.clsIfConst.eIfType.nSocket
                m_cSocketCond.CopyProperties(m_cTempSocketCond)

        End Select

        m_cEnviron.CopyProperties(m_cTempEnviron)

    End Sub

    Private Sub SetFormTitle()

        Text = m_cLocRM.GetString("Me.Text", Global_CI)

        chbConnectOnStart.Text = m_cLocRM.GetString("chbConnectOnStart.Text", Global_CI)
        btnCancel.Text = m_cLocRM.GetString("btnCancel.Text", Global_CI)
        btnOk.Text = m_cLocRM.GetString("btnOk.Text", Global_CI)
        ' Unlike the other captions, this one is fixed text rather than a resource lookup.
        btnSetMeterIP.Text = "測定器の設定を変更する。"

    End Sub

    Private Sub SetControlinForm()
        '  コントロールにデータを設定するサブルーチン

        uSocketCond.cSocketCond = m_cTempSocketCond
        ' Both controls are bound to the temporary copies, so their edits never touch the live
        ' objects directly.
        uGpibNiCond.cGpibCond = m_cTempGpibNiCond

        Select Case m_cDraConds.ItemByKey(1).nIfType

            Case MyIfCtrl.clsIfConst.eIfType.nGpibNi

            Case MyIfCtrl.clsIfConst.eIfType.nSocket
                ' For a DRA-162B on a socket connection, the delimiter is fixed to CR+LF.
                If m_cDraConds.ItemByKey(1).cInfoCond.sType = "DRA-162B" Then
                    Dim cSockConst As New MyIfCtrl.clsSocketConst
                    uSocketCond.SetFix_Delim(MyIfCtrl.clsSocketConst.eDelim.nCrLf)
                End If

        End Select

    End Sub

    Private Sub InitSetControlinForm()

        ' Held False while the controls are filled, so that chbConnectOnStart_Click ignores clicks
        ' until setup finishes.
        m_blnInitSetControlinForm = False

        Select Case m_cDraConds.ItemByKey(1).nIfType

            Case MyIfCtrl.clsIfConst.eIfType.nGpibNi
                uSocketCond.Visible = False

                With uGpibNiCond
                    ' Whichever control stays visible is placed at the same position and size, and
                    ' the other one is hidden.
                    .Location = New System.Drawing.Point(32, 12)
                    .Size = New System.Drawing.Size(230, 94)
                    .SetForm()
                End With


            Case MyIfCtrl.clsIfConst.eIfType.nSocket
                uGpibNiCond.Visible = False
                With uSocketCond
                    .Location = New System.Drawing.Point(32, 12)
                    .Size = New System.Drawing.Size(230, 94)
                    .SetForm()
                End With

        End Select

        chbConnectOnStart.Checked = m_cTempEnviron.blnConnectOnStart

        ' While controller item 1 is connected, the meter IP settings cannot be opened.
        If m_cDraCtrls.ItemByKey(1).blnConnect = True Then
            btnSetMeterIP.Enabled = False
        End If

        m_blnInitSetControlinForm = True

    End Sub

    Private Sub Open_MeterIPCond()

        Dim frmIpCond As New frmSetMeterIP
        With frmIpCond
            ' The icon handle made here is unmanaged and is released by Closed_MeterIPCond through
            ' ResetIcon when the sub-dialog closes.
            Call SetIcon(.Icon, CType(ImageList16.Images(eImageNum.nSoft), Bitmap))
            ' The sub-dialog shares the temporary socket copy, so whatever it changes is already
            ' in m_cTempSocketCond when it returns.
            .cSocketCond = m_cTempSocketCond

            'フォームを閉じた後の処理を登録
            AddHandler frmIpCond.FormClosed, AddressOf Closed_MeterIPCond

            'パラメータの更新値取得イベントハンドラを登録
            AddHandler frmIpCond.evtChange, AddressOf Change_MeterIPCond

            .ShowDialog(Me)
            ' ShowDialog blocks until the sub-dialog closes, so Dispose runs only after FormClosed
            ' has released the icon.
            .Dispose()
        End With
        frmIpCond = Nothing

    End Sub

    Private Sub Closed_MeterIPCond(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

        Dim frmIpCond As frmSetMeterIP = CType(sender, frmSetMeterIP)
        RemoveHandler frmIpCond.FormClosed, AddressOf Closed_MeterIPCond
        With frmIpCond
            Call ResetIcon(.Icon)
        End With

    End Sub

    Private Sub Change_MeterIPCond(ByVal sender As Object)

        Dim frmIpCond As frmSetMeterIP = CType(sender, frmSetMeterIP)
        AddHandler frmIpCond.evtChange, AddressOf Change_MeterIPCond

        ' The control is re-bound and redrawn so that it shows the values the sub-dialog wrote
        ' into the shared copy.
        uSocketCond.cSocketCond = m_cTempSocketCond
        uSocketCond.SetForm()

    End Sub

    ' 機能      : 指定されたビットマップからアイコンを作成し、フォームのアイコンに設定する
    Private Sub SetIcon(ByRef newIcon As System.Drawing.Icon, ByVal bmp As System.Drawing.Bitmap)

        Dim iconHandle As System.IntPtr            ' アイコンハンドラ

        ' 指定されたビットマップオブジェクトからアイコンオブジェクト
        ' を作成し, アイコンのハンドラを取得する
        iconHandle = bmp.GetHicon

        ' アイコンオブジェクトの定義
        newIcon = newIcon.FromHandle(iconHandle)

    End Sub

    ' 機能      : フォームのアイコンが設定された後に呼び出され、アイコンのハンドラを
    '              破棄する(GDIリーク対策)
    Private Sub ResetIcon(ByRef newIcon As System.Drawing.Icon)
        ' DestroyIcon(アイコンオブジェクトのアイコンハンドラ取得プロパティ)
        DestroyIcon(newIcon.Handle)
    End Sub

    '---------------------------------------------------
    '　イベント関数
    '---------------------------------------------------

    Private Sub frmMeasCond_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Copies the live values into the working copies first, because the setup steps below read
        ' only the copies.
        Select Case m_cDraConds.ItemByKey(1).nIfType

            Case MyIfCtrl.clsIfConst.eIfType.nGpibNi
                m_cTempGpibNiCond.CopyProperties(m_cGpibNiCond)

            Case MyIfCtrl.clsIfConst.eIfType.nSocket
                m_cTempSocketCond.CopyProperties(m_cSocketCond)

        End Select

        m_cTempEnviron.CopyProperties(m_cEnviron)
        SetFormTitle()
        SetControlinForm()
        InitSetControlinForm()


    End Sub

    Private Sub chbConnectOnStart_Click(sender As Object, e As EventArgs) Handles chbConnectOnStart.Click

        If m_blnInitSetControlinForm = True Then
            m_cTempEnviron.blnConnectOnStart = chbConnectOnStart.Checked
        End If

    End Sub

    Private Sub btnSetMeterIP_Click(sender As Object, e As EventArgs) Handles btnSetMeterIP.Click

        Call Open_MeterIPCond()

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        Me.Close()

    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click

        ' The port is read from the temporary socket copy; for example 50000 and 50999 pass, while
        ' 49999 or 51000 show message S001 and leave the dialog open with nothing saved.
        If m_cTempSocketCond.nPortNumber < 50000 OrElse m_cTempSocketCond.nPortNumber > 50999 Then
            Call MessageBox.Show(m_cLocRM.GetString("S001", Global_CI), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The interface is closed before the new settings are copied into the live objects, and
        ' listeners are notified only after that copy.
        m_cDraCtrls.CloseIf()

        SetCond()

        RaiseEvent evtChange(Me)

        Me.Close()

    End Sub

End Class
