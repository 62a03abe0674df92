<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uctlSetSocketCond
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
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.lblPortTitle = New System.Windows.Forms.Label()
        Me.lblTimeoutSsTitle = New System.Windows.Forms.Label()
        Me.lblDelimTitle = New System.Windows.Forms.Label()
        Me.nudTimeoutSec = New System.Windows.Forms.NumericUpDown()
        Me.cboDelim = New System.Windows.Forms.ComboBox()
        Me.lblIpTitle = New System.Windows.Forms.Label()
        Me.lblTimeoutSs = New System.Windows.Forms.Label()
        Me.lblPort = New System.Windows.Forms.Label()
        Me.lblDelim = New System.Windows.Forms.Label()
        Me.txtIP1 = New System.Windows.Forms.TextBox()
        Me.lblIPSplit1 = New System.Windows.Forms.Label()
        Me.lblIPSplit2 = New System.Windows.Forms.Label()
        Me.txtIP2 = New System.Windows.Forms.TextBox()
        Me.lblIPSplit3 = New System.Windows.Forms.Label()
        Me.txtIP3 = New System.Windows.Forms.TextBox()
        Me.txtIP4 = New System.Windows.Forms.TextBox()
        CType(Me.nudTimeoutSec, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(116, 24)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(110, 19)
        Me.txtPort.TabIndex = 4
        Me.txtPort.Text = "TextBox2"
        '
        'lblPortTitle
        '
        Me.lblPortTitle.Location = New System.Drawing.Point(0, 24)
        Me.lblPortTitle.Name = "lblPortTitle"
        Me.lblPortTitle.Size = New System.Drawing.Size(104, 20)
        Me.lblPortTitle.TabIndex = 13
        Me.lblPortTitle.Text = "ポート番号"
        Me.lblPortTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTimeoutSsTitle
        '
        Me.lblTimeoutSsTitle.Location = New System.Drawing.Point(0, 72)
        Me.lblTimeoutSsTitle.Name = "lblTimeoutSsTitle"
        Me.lblTimeoutSsTitle.Size = New System.Drawing.Size(110, 20)
        Me.lblTimeoutSsTitle.TabIndex = 17
        Me.lblTimeoutSsTitle.Text = "ﾀｲﾑｱｳﾄﾊﾟﾗﾒｰﾀ(秒)"
        Me.lblTimeoutSsTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDelimTitle
        '
        Me.lblDelimTitle.Location = New System.Drawing.Point(0, 48)
        Me.lblDelimTitle.Name = "lblDelimTitle"
        Me.lblDelimTitle.Size = New System.Drawing.Size(104, 20)
        Me.lblDelimTitle.TabIndex = 15
        Me.lblDelimTitle.Text = "デリミタ"
        Me.lblDelimTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'nudTimeoutSec
        '
        Me.nudTimeoutSec.Location = New System.Drawing.Point(116, 72)
        Me.nudTimeoutSec.Name = "nudTimeoutSs"
        Me.nudTimeoutSec.Size = New System.Drawing.Size(110, 19)
        Me.nudTimeoutSec.TabIndex = 6
        '
        'cboDelim
        '
        Me.cboDelim.Location = New System.Drawing.Point(116, 48)
        Me.cboDelim.Name = "cboDelim"
        Me.cboDelim.Size = New System.Drawing.Size(110, 20)
        Me.cboDelim.TabIndex = 5
        Me.cboDelim.Text = "ComboBox4"
        '
        'lblIpTitle
        '
        Me.lblIpTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblIpTitle.Name = "lblIpTitle"
        Me.lblIpTitle.Size = New System.Drawing.Size(104, 20)
        Me.lblIpTitle.TabIndex = 19
        Me.lblIpTitle.Text = "IPアドレス"
        Me.lblIpTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTimeoutSs
        '
        Me.lblTimeoutSs.BackColor = System.Drawing.SystemColors.Control
        Me.lblTimeoutSs.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblTimeoutSs.Location = New System.Drawing.Point(228, 72)
        Me.lblTimeoutSs.Name = "lblTimeoutSs"
        Me.lblTimeoutSs.Size = New System.Drawing.Size(110, 20)
        Me.lblTimeoutSs.TabIndex = 36
        Me.lblTimeoutSs.Text = "Label1"
        Me.lblTimeoutSs.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblTimeoutSs.Visible = False
        '
        'lblPort
        '
        Me.lblPort.BackColor = System.Drawing.SystemColors.Control
        Me.lblPort.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblPort.Location = New System.Drawing.Point(228, 24)
        Me.lblPort.Name = "lblPort"
        Me.lblPort.Size = New System.Drawing.Size(110, 20)
        Me.lblPort.TabIndex = 35
        Me.lblPort.Text = "Label1"
        Me.lblPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblPort.Visible = False
        '
        'lblDelim
        '
        Me.lblDelim.BackColor = System.Drawing.SystemColors.Control
        Me.lblDelim.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDelim.Location = New System.Drawing.Point(228, 48)
        Me.lblDelim.Name = "lblDelim"
        Me.lblDelim.Size = New System.Drawing.Size(110, 20)
        Me.lblDelim.TabIndex = 34
        Me.lblDelim.Text = "Label1"
        Me.lblDelim.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblDelim.Visible = False
        '
        'txtIP1
        '
        Me.txtIP1.Location = New System.Drawing.Point(116, 0)
        Me.txtIP1.Name = "txtIP1"
        Me.txtIP1.Size = New System.Drawing.Size(25, 19)
        Me.txtIP1.TabIndex = 0
        Me.txtIP1.Tag = "0"
        Me.txtIP1.Text = "000"
        Me.txtIP1.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblIPSplit1
        '
        Me.lblIPSplit1.AutoSize = True
        Me.lblIPSplit1.Location = New System.Drawing.Point(140, 4)
        Me.lblIPSplit1.Name = "lblIPSplit1"
        Me.lblIPSplit1.Size = New System.Drawing.Size(7, 12)
        Me.lblIPSplit1.TabIndex = 38
        Me.lblIPSplit1.Text = "."
        '
        'lblIPSplit2
        '
        Me.lblIPSplit2.AutoSize = True
        Me.lblIPSplit2.Location = New System.Drawing.Point(168, 4)
        Me.lblIPSplit2.Name = "lblIPSplit2"
        Me.lblIPSplit2.Size = New System.Drawing.Size(7, 12)
        Me.lblIPSplit2.TabIndex = 40
        Me.lblIPSplit2.Text = "."
        '
        'txtIP2
        '
        Me.txtIP2.Location = New System.Drawing.Point(144, 0)
        Me.txtIP2.Name = "txtIP2"
        Me.txtIP2.Size = New System.Drawing.Size(25, 19)
        Me.txtIP2.TabIndex = 1
        Me.txtIP2.Tag = "1"
        Me.txtIP2.Text = "001"
        Me.txtIP2.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'lblIPSplit3
        '
        Me.lblIPSplit3.AutoSize = True
        Me.lblIPSplit3.Location = New System.Drawing.Point(196, 4)
        Me.lblIPSplit3.Name = "lblIPSplit3"
        Me.lblIPSplit3.Size = New System.Drawing.Size(7, 12)
        Me.lblIPSplit3.TabIndex = 42
        Me.lblIPSplit3.Text = "."
        '
        'txtIP3
        '
        Me.txtIP3.Location = New System.Drawing.Point(172, 0)
        Me.txtIP3.Name = "txtIP3"
        Me.txtIP3.Size = New System.Drawing.Size(25, 19)
        Me.txtIP3.TabIndex = 2
        Me.txtIP3.Tag = "2"
        Me.txtIP3.Text = "002"
        Me.txtIP3.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'txtIP4
        '
        Me.txtIP4.Location = New System.Drawing.Point(201, 0)
        Me.txtIP4.Name = "txtIP4"
        Me.txtIP4.Size = New System.Drawing.Size(25, 19)
        Me.txtIP4.TabIndex = 3
        Me.txtIP4.Tag = "3"
        Me.txtIP4.Text = "003"
        Me.txtIP4.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'uctlSetSocketCond
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.Controls.Add(Me.txtIP4)
        Me.Controls.Add(Me.txtIP3)
        Me.Controls.Add(Me.txtIP2)
        Me.Controls.Add(Me.txtIP1)
        Me.Controls.Add(Me.lblIPSplit3)
        Me.Controls.Add(Me.lblIPSplit2)
        Me.Controls.Add(Me.lblIPSplit1)
        Me.Controls.Add(Me.lblTimeoutSs)
        Me.Controls.Add(Me.lblPort)
        Me.Controls.Add(Me.lblDelim)
        Me.Controls.Add(Me.lblIpTitle)
        Me.Controls.Add(Me.lblTimeoutSsTitle)
        Me.Controls.Add(Me.lblDelimTitle)
        Me.Controls.Add(Me.nudTimeoutSec)
        Me.Controls.Add(Me.cboDelim)
        Me.Controls.Add(Me.txtPort)
        Me.Controls.Add(Me.lblPortTitle)
        Me.Name = "uctlSetSocketCond"
        Me.Size = New System.Drawing.Size(340, 91)
        CType(Me.nudTimeoutSec, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents lblPortTitle As System.Windows.Forms.Label
    Friend WithEvents lblTimeoutSsTitle As System.Windows.Forms.Label
    Friend WithEvents lblDelimTitle As System.Windows.Forms.Label
    Friend WithEvents nudTimeoutSec As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboDelim As System.Windows.Forms.ComboBox
    Friend WithEvents lblIpTitle As System.Windows.Forms.Label
    Friend WithEvents lblTimeoutSs As System.Windows.Forms.Label
    Friend WithEvents lblPort As System.Windows.Forms.Label
    Friend WithEvents lblDelim As System.Windows.Forms.Label
    Friend WithEvents txtIP1 As System.Windows.Forms.TextBox
    Friend WithEvents lblIPSplit1 As System.Windows.Forms.Label
    Friend WithEvents lblIPSplit2 As System.Windows.Forms.Label
    Friend WithEvents txtIP2 As System.Windows.Forms.TextBox
    Friend WithEvents lblIPSplit3 As System.Windows.Forms.Label
    Friend WithEvents txtIP3 As System.Windows.Forms.TextBox
    Friend WithEvents txtIP4 As System.Windows.Forms.TextBox

End Class
