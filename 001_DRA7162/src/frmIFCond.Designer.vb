<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmIFCond
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmIFCond))
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.chbConnectOnStart = New System.Windows.Forms.CheckBox()
        Me.btnSetMeterIP = New System.Windows.Forms.Button()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList32 = New System.Windows.Forms.ImageList(Me.components)
        Me.uGpibNiCond = New DRA7162.uctlSetGpibNiCond()
        Me.uSocketCond = New DRA7162.uctlSetSocketCond()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(225, 142)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(60, 24)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(162, 142)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(60, 24)
        Me.btnOk.TabIndex = 5
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'chbConnectOnStart
        '
        Me.chbConnectOnStart.AutoSize = True
        Me.chbConnectOnStart.Location = New System.Drawing.Point(32, 116)
        Me.chbConnectOnStart.Name = "chbConnectOnStart"
        Me.chbConnectOnStart.Size = New System.Drawing.Size(82, 16)
        Me.chbConnectOnStart.TabIndex = 3
        Me.chbConnectOnStart.Text = "CheckBox1"
        Me.chbConnectOnStart.UseVisualStyleBackColor = True
        '
        'btnSetMeterIP
        '
        Me.btnSetMeterIP.Location = New System.Drawing.Point(3, 142)
        Me.btnSetMeterIP.Name = "btnSetMeterIP"
        Me.btnSetMeterIP.Size = New System.Drawing.Size(156, 24)
        Me.btnSetMeterIP.TabIndex = 4
        Me.btnSetMeterIP.Text = "測定器の設定を変更する。"
        Me.btnSetMeterIP.UseVisualStyleBackColor = True
        '
        'ImageList16
        '
        Me.ImageList16.ImageStream = CType(resources.GetObject("ImageList16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList16.Images.SetKeyName(0, "DRA7162_16.ICO")
        '
        'ImageList32
        '
        Me.ImageList32.ImageStream = CType(resources.GetObject("ImageList32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList32.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList32.Images.SetKeyName(0, "DRA7162_32.ICO")
        '
        'uGpibNiCond
        '
        Me.uGpibNiCond.Location = New System.Drawing.Point(148, 26)
        Me.uGpibNiCond.Name = "uGpibNiCond"
        Me.uGpibNiCond.Size = New System.Drawing.Size(207, 117)
        Me.uGpibNiCond.TabIndex = 2
        '
        'uSocketCond
        '
        Me.uSocketCond.Location = New System.Drawing.Point(32, 12)
        Me.uSocketCond.Name = "uSocketCond"
        Me.uSocketCond.Size = New System.Drawing.Size(230, 94)
        Me.uSocketCond.TabIndex = 1
        '
        'frmIFCond
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(290, 173)
        Me.Controls.Add(Me.btnSetMeterIP)
        Me.Controls.Add(Me.uGpibNiCond)
        Me.Controls.Add(Me.chbConnectOnStart)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.uSocketCond)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmIFCond"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmIFCond"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents uSocketCond As uctlSetSocketCond
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents chbConnectOnStart As System.Windows.Forms.CheckBox
    Friend WithEvents uGpibNiCond As uctlSetGpibNiCond
    Friend WithEvents btnSetMeterIP As System.Windows.Forms.Button
    Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList32 As System.Windows.Forms.ImageList
End Class
