' A dialog that changes the network address and port a meter listens on. On load it copies the
' caller's socket settings into two working copies: the "Now" copy describes where the meter is
' reached today and is handed to the device control object, while the "Next" copy holds the edited
' target settings. Pressing Set checks both ports, rejects unchanged settings and asks for
' confirmation. It then opens the interface, sends the new IP and port as a command, closes the
' interface, writes the new settings back to the caller's object and raises evtChange. The caller
' must assign cSocketCond before the form loads.
Imports MyIfCtrl
Imports MyDraLibrary
Public Class frmSetMeterIP
    ''' <summary>
    ''' Localized texts come from the resSetMeterIP resource embedded in this assembly and are
    ''' looked up in the modMain.Global_CI culture.
    ''' </summary>
    Private m_cLocRM As System.Resources.ResourceManager = New System.Resources.ResourceManager _
(Me.GetType().Assembly.GetName().Name & ".resSetMeterIP", Me.GetType().Assembly)

    ''' <summary>
    ''' InitSetControlinForm clears this first and sets it True only after both panels have been
    ''' sized and had SetForm called.
    ''' </summary>
    Private m_blnInitSetControlinForm As Boolean = False

    ''' <summary>
    ''' The caller's settings object, overwritten only after the command succeeds, so the caller
    ''' sees the new values by the time evtChange fires.
    ''' </summary>
    Private m_cSocketCond As clsSocketCond
    ''' <summary>
    ''' The settings passed to SetCond on the device control object; the Now panel and the default
    ''' button edit this copy.
    ''' </summary>
    Private m_cNowSocketCond As clsSocketCond
    ''' <summary>
    ''' The target settings edited in the Next panel and sent as the command's arguments.
    ''' </summary>
    Private m_cTempSocketCond As clsSocketCond
    Private m_cDraCtrl As clsDraCtrl

    Private m_sIP_Default As String = "192.168.10.10"
    Private m_nPort_Default As Integer = 50000

    ''' <summary>
    ''' Load copies from this object, so it must be assigned before the form is shown.
    ''' </summary>
    Friend WriteOnly Property cSocketCond() As clsSocketCond
        Set(ByVal value As clsSocketCond)
            Me.m_cSocketCond = value
        End Set
    End Property

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        Me.m_cNowSocketCond = New clsSocketCond()
        Me.m_cTempSocketCond = New clsSocketCond()


    End Sub
    ''' <summary>
    ''' Raised only after the command has succeeded and the caller's settings have been updated.
    ''' </summary>
    Friend Event evtChange(ByVal sender As Object)

    Private Sub SetFormTitle()

        Me.Text = m_cLocRM.GetString("Me.Text", modMain.Global_CI)

        Me.grpNow.Text = m_cLocRM.GetString("grpNow.Text", modMain.Global_CI)
        Me.btnSetIP_Default.Text = m_cLocRM.GetString("btnSetIP_Default.Text", modMain.Global_CI)
        Me.grpNext.Text = m_cLocRM.GetString("grpNext.Text", modMain.Global_CI)
        Dim sBuff As String
        sBuff = m_cLocRM.GetString("S011", modMain.Global_CI)
        ' Character codes 13 and 10 form a CR LF line break inside the label text.
        sBuff &= System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString
        sBuff &= m_cLocRM.GetString("S012", modMain.Global_CI)
        ' The default IP and port are built into the help text, so changing the default fields
        ' updates the label as well.
        sBuff &= "(" & Me.m_sIP_Default & ")"
        sBuff &= ","
        sBuff &= m_cLocRM.GetString("S013", modMain.Global_CI)
        sBuff &= "(" & Me.m_nPort_Default.ToString & ")"
        sBuff &= m_cLocRM.GetString("S014", modMain.Global_CI)
        sBuff &= System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString
        sBuff &= m_cLocRM.GetString("S015", modMain.Global_CI)
        Me.lblCommentNow.Text = sBuff

        Me.btnClose.Text = m_cLocRM.GetString("btnClose.Text", modMain.Global_CI)
        Me.btnSet.Text = m_cLocRM.GetString("btnSet.Text", modMain.Global_CI)

    End Sub

    Private Sub SetControlinForm()

        ' Each panel is bound to its own copy, so edits in the Next panel leave the Now settings
        ' untouched.
        Me.uSetNetIP_Now.cSocketCond = m_cNowSocketCond
        Me.uSetNetIP_Next.cSocketCond = m_cTempSocketCond


    End Sub

    ''' <summary>
    ''' SetForm runs after the location and size are set and after SetControlinForm has bound each
    ''' panel's settings object.
    ''' </summary>
    Private Sub InitSetControlinForm()

        Me.m_blnInitSetControlinForm = False
        With Me.uSetNetIP_Now
            .Location = New System.Drawing.Point(26, 18)
            .Size = New System.Drawing.Size(228, 44)

            .SetForm()

        End With

        With Me.uSetNetIP_Next
            .Location = New System.Drawing.Point(26, 18)
            .Size = New System.Drawing.Size(228, 44)

            .SetForm()

        End With

        Me.m_blnInitSetControlinForm = True

    End Sub

    Private Sub SetDraCtrl()

        Me.m_cDraCtrl = Nothing
        ' A fresh control object is built on each load; it starts unconnected and gets its
        ' constants object here.
        Me.m_cDraCtrl = New clsDra162BCtrl()
        Me.m_cDraCtrl.SetCond(Me.m_cNowSocketCond)
        Me.m_cDraCtrl.blnConnect = False
        Me.m_cDraCtrl.cConstDra = New clsConstDra162B()
    End Sub

    Private Sub frmSetMeterIP_Load(ByVal sender As System.Object, _
                                ByVal e As System.EventArgs) Handles MyBase.Load
        ' Both copies start equal to the caller's values, so pressing Set without any edits hits
        ' the unchanged-settings warning.
        Me.m_cNowSocketCond.CopyProperties(Me.m_cSocketCond)
        Me.m_cTempSocketCond.CopyProperties(Me.m_cSocketCond)

        ' SetControlinForm must come before InitSetControlinForm because SetForm works on the
        ' settings object bound to each panel.
        Me.SetDraCtrl()


        Me.SetFormTitle()
        Me.SetControlinForm()
        Me.InitSetControlinForm()


        ' Centers the dialog on its owner using integer division. For example, owner Left 100 and
        ' Width 800 with a form Width of 300 gives 100 + 250 = 350.
        Me.Location = New Point(Me.Owner.Left + (Me.Owner.Width - Me.Width) \ 2, _
                                     Me.Owner.Top + (Me.Owner.Height - Me.Height) \ 2)

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()

    End Sub

    Private Sub btnSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSet.Click
        ' Both ports must lie in 50000..50999 inclusive, so 49999 or 51000 in either copy is
        ' rejected.
        If Me.m_cNowSocketCond.nPortNumber < 50000 OrElse Me.m_cNowSocketCond.nPortNumber > 50999 OrElse _
            Me.m_cTempSocketCond.nPortNumber < 50000 OrElse Me.m_cTempSocketCond.nPortNumber > 50999 Then
            MessageBox.Show(m_cLocRM.GetString("S001", modMain.Global_CI), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        If Me.m_cNowSocketCond.sHostIP = Me.m_cTempSocketCond.sHostIP AndAlso _
            Me.m_cNowSocketCond.nPortNumber = Me.m_cTempSocketCond.nPortNumber Then
            MessageBox.Show(m_cLocRM.GetString("S002", modMain.Global_CI), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        Dim sBuff As String
        sBuff = m_cLocRM.GetString("S003", modMain.Global_CI)
        sBuff &= System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString
        sBuff &= System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString
        sBuff &= m_cLocRM.GetString("S004", modMain.Global_CI)
        sBuff &= ":" & Me.m_cNowSocketCond.sHostIP & " -> " & Me.m_cTempSocketCond.sHostIP
        sBuff &= System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString
        sBuff &= m_cLocRM.GetString("S005", modMain.Global_CI)
        sBuff &= ":" & Me.m_cNowSocketCond.nPortNumber.ToString & " -> " & Me.m_cTempSocketCond.nPortNumber.ToString
        sBuff &= System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString
        sBuff &= System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString
        sBuff &= m_cLocRM.GetString("S006", modMain.Global_CI)

        ' Any answer other than No goes ahead with the change.
        If MessageBox.Show(sBuff, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) <> Windows.Forms.DialogResult.No Then
            Try

                ' The connection uses the Now settings, while the command carries the Next IP and
                ' port.
                Me.m_cDraCtrl.OpenIf()
                Me.m_cDraCtrl.Z_IPPORT_SET_Command(Me.m_cTempSocketCond.sHostIP, Me.m_cTempSocketCond.nPortNumber)
                Me.m_cDraCtrl.CloseIf()
                ' The caller's object is updated only after the command and CloseIf have returned
                ' without an exception.
                Me.m_cSocketCond.CopyProperties(Me.m_cTempSocketCond)
                RaiseEvent evtChange(Me)
                sBuff = m_cLocRM.GetString("S007", modMain.Global_CI)
                sBuff &= System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString
                sBuff &= System.Convert.ToChar(13).ToString & System.Convert.ToChar(10).ToString
                sBuff &= m_cLocRM.GetString("S008", modMain.Global_CI)
                MessageBox.Show(sBuff, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

                Me.Close()
            Catch ex As Exception


                ' The failure message names the current address, because that is where the
                ' connection was aimed.
                sBuff = m_cLocRM.GetString("S004", modMain.Global_CI)
                sBuff &= " [ " & Me.m_cNowSocketCond.sHostIP & " ] "
                sBuff &= m_cLocRM.GetString("S010", modMain.Global_CI)


                MessageBox.Show(sBuff, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' CloseIf is called here as well, because the failure may have happened after
                ' OpenIf succeeded.
                Me.m_cDraCtrl.CloseIf()
            End Try


        End If


    End Sub

    ''' <summary>
    ''' Only the Now settings and panel are reset to the defaults and redrawn, so the connection
    ''' targets the default address while the Next values are kept.
    ''' </summary>
    Private Sub btnSetIP_Default_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSetIP_Default.Click
        Me.m_cNowSocketCond.sHostIP = Me.m_sIP_Default
        Me.m_cNowSocketCond.nPortNumber = Me.m_nPort_Default

        Me.uSetNetIP_Now.cSocketCond = m_cNowSocketCond
        Me.uSetNetIP_Now.SetForm()

    End Sub
End Class
