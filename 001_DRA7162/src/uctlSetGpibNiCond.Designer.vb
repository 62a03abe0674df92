<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uctlSetGpibNiCond
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.cboAddress = New System.Windows.Forms.ComboBox()
        Me.lblAddressTitle = New System.Windows.Forms.Label()
        Me.lblDelim = New System.Windows.Forms.Label()
        Me.cboDelim = New System.Windows.Forms.ComboBox()
        Me.lblDelimTitle = New System.Windows.Forms.Label()
        Me.lblTimeout = New System.Windows.Forms.Label()
        Me.cboTimeout = New System.Windows.Forms.ComboBox()
        Me.lblTimeoutTitle = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'cboAddress
        '
        Me.cboAddress.Location = New System.Drawing.Point(116, 0)
        Me.cboAddress.Name = "cboAddress"
        Me.cboAddress.Size = New System.Drawing.Size(110, 20)
        Me.cboAddress.TabIndex = 0
        '
        'lblAddressTitle
        '
        Me.lblAddressTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblAddressTitle.Name = "lblAddressTitle"
        Me.lblAddressTitle.Size = New System.Drawing.Size(104, 20)
        Me.lblAddressTitle.TabIndex = 16
        Me.lblAddressTitle.Text = "ポートNo."
        Me.lblAddressTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDelim
        '
        Me.lblDelim.BackColor = System.Drawing.SystemColors.Control
        Me.lblDelim.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDelim.Location = New System.Drawing.Point(228, 24)
        Me.lblDelim.Name = "lblDelim"
        Me.lblDelim.Size = New System.Drawing.Size(110, 20)
        Me.lblDelim.TabIndex = 31
        Me.lblDelim.Text = "Label1"
        Me.lblDelim.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDelim.Visible = False
        '
        'cboDelim
        '
        Me.cboDelim.Location = New System.Drawing.Point(116, 24)
        Me.cboDelim.Name = "cboDelim"
        Me.cboDelim.Size = New System.Drawing.Size(110, 20)
        Me.cboDelim.TabIndex = 1
        Me.cboDelim.Text = "ComboBox4"
        '
        'lblDelimTitle
        '
        Me.lblDelimTitle.Location = New System.Drawing.Point(0, 24)
        Me.lblDelimTitle.Name = "lblDelimTitle"
        Me.lblDelimTitle.Size = New System.Drawing.Size(104, 20)
        Me.lblDelimTitle.TabIndex = 30
        Me.lblDelimTitle.Text = "デリミタ"
        Me.lblDelimTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTimeout
        '
        Me.lblTimeout.BackColor = System.Drawing.SystemColors.Control
        Me.lblTimeout.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTimeout.Location = New System.Drawing.Point(228, 48)
        Me.lblTimeout.Name = "lblTimeout"
        Me.lblTimeout.Size = New System.Drawing.Size(110, 20)
        Me.lblTimeout.TabIndex = 34
        Me.lblTimeout.Text = "Label1"
        Me.lblTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTimeout.Visible = False
        '
        'cboTimeout
        '
        Me.cboTimeout.Location = New System.Drawing.Point(116, 48)
        Me.cboTimeout.Name = "cboTimeout"
        Me.cboTimeout.Size = New System.Drawing.Size(110, 20)
        Me.cboTimeout.TabIndex = 2
        Me.cboTimeout.Text = "ComboBox4"
        '
        'lblTimeoutTitle
        '
        Me.lblTimeoutTitle.Location = New System.Drawing.Point(0, 48)
        Me.lblTimeoutTitle.Name = "lblTimeoutTitle"
        Me.lblTimeoutTitle.Size = New System.Drawing.Size(104, 20)
        Me.lblTimeoutTitle.TabIndex = 33
        Me.lblTimeoutTitle.Text = "ﾀｲﾑｱｳﾄﾊﾟﾗﾒｰﾀ"
        Me.lblTimeoutTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'uctlSetGpibNiCond
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.lblTimeout)
        Me.Controls.Add(Me.cboTimeout)
        Me.Controls.Add(Me.lblTimeoutTitle)
        Me.Controls.Add(Me.lblDelim)
        Me.Controls.Add(Me.cboDelim)
        Me.Controls.Add(Me.lblDelimTitle)
        Me.Controls.Add(Me.cboAddress)
        Me.Controls.Add(Me.lblAddressTitle)
        Me.Name = "uctlSetGpibNiCond"
        Me.Size = New System.Drawing.Size(340, 125)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cboAddress As System.Windows.Forms.ComboBox
    Friend WithEvents lblAddressTitle As System.Windows.Forms.Label
    Friend WithEvents lblDelim As System.Windows.Forms.Label
    Friend WithEvents cboDelim As System.Windows.Forms.ComboBox
    Friend WithEvents lblDelimTitle As System.Windows.Forms.Label
    Friend WithEvents lblTimeout As System.Windows.Forms.Label
    Friend WithEvents cboTimeout As System.Windows.Forms.ComboBox
    Friend WithEvents lblTimeoutTitle As System.Windows.Forms.Label

End Class
