<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSetMeterIP
    Inherits System.Windows.Forms.Form

    'Form はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnSet = New System.Windows.Forms.Button
        Me.grpNow = New System.Windows.Forms.GroupBox
        Me.lblCommentNow = New System.Windows.Forms.Label
        Me.btnSetIP_Default = New System.Windows.Forms.Button
        Me.uSetNetIP_Now = New DRA7162.uctlSetSocketCond
        Me.grpNext = New System.Windows.Forms.GroupBox
        Me.uSetNetIP_Next = New DRA7162.uctlSetSocketCond
        Me.grpNow.SuspendLayout()
        Me.grpNext.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(301, 244)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(80, 24)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "Cancel"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnSet
        '
        Me.btnSet.Location = New System.Drawing.Point(219, 244)
        Me.btnSet.Name = "btnSet"
        Me.btnSet.Size = New System.Drawing.Size(80, 24)
        Me.btnSet.TabIndex = 3
        Me.btnSet.Text = "OK"
        Me.btnSet.UseVisualStyleBackColor = True
        '
        'grpNow
        '
        Me.grpNow.Controls.Add(Me.lblCommentNow)
        Me.grpNow.Controls.Add(Me.btnSetIP_Default)
        Me.grpNow.Controls.Add(Me.uSetNetIP_Now)
        Me.grpNow.Location = New System.Drawing.Point(7, 12)
        Me.grpNow.Name = "grpNow"
        Me.grpNow.Size = New System.Drawing.Size(374, 149)
        Me.grpNow.TabIndex = 1
        Me.grpNow.TabStop = False
        Me.grpNow.Text = "GroupBox1"
        '
        'lblCommentNow
        '
        Me.lblCommentNow.Location = New System.Drawing.Point(12, 73)
        Me.lblCommentNow.Name = "lblCommentNow"
        Me.lblCommentNow.Size = New System.Drawing.Size(350, 73)
        Me.lblCommentNow.TabIndex = 2
        Me.lblCommentNow.Text = "Label1"
        '
        'btnSetIP_Default
        '
        Me.btnSetIP_Default.Location = New System.Drawing.Point(271, 18)
        Me.btnSetIP_Default.Name = "btnSetIP_Default"
        Me.btnSetIP_Default.Size = New System.Drawing.Size(80, 24)
        Me.btnSetIP_Default.TabIndex = 1
        Me.btnSetIP_Default.Text = "出荷時設定"
        Me.btnSetIP_Default.UseVisualStyleBackColor = True
        '
        'uSetNetIP_Now
        '
        Me.uSetNetIP_Now.Location = New System.Drawing.Point(26, 18)
        Me.uSetNetIP_Now.Name = "uSetNetIP_Now"
        Me.uSetNetIP_Now.Size = New System.Drawing.Size(228, 44)
        Me.uSetNetIP_Now.TabIndex = 0
        '
        'grpNext
        '
        Me.grpNext.Controls.Add(Me.uSetNetIP_Next)
        Me.grpNext.Location = New System.Drawing.Point(7, 167)
        Me.grpNext.Name = "grpNext"
        Me.grpNext.Size = New System.Drawing.Size(374, 69)
        Me.grpNext.TabIndex = 2
        Me.grpNext.TabStop = False
        Me.grpNext.Text = "GroupBox1"
        '
        'uSetNetIP_Next
        '
        Me.uSetNetIP_Next.Location = New System.Drawing.Point(26, 19)
        Me.uSetNetIP_Next.Name = "uSetNetIP_Next"
        Me.uSetNetIP_Next.Size = New System.Drawing.Size(228, 44)
        Me.uSetNetIP_Next.TabIndex = 0
        '
        'frmSetMeterIP
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(388, 272)
        Me.Controls.Add(Me.grpNext)
        Me.Controls.Add(Me.grpNow)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnSet)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSetMeterIP"
        Me.ShowInTaskbar = False
        Me.Text = "frmSetMeterIP"
        Me.grpNow.ResumeLayout(False)
        Me.grpNext.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents uSetNetIP_Now As DRA7162.uctlSetSocketCond
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnSet As System.Windows.Forms.Button
    Friend WithEvents uSetNetIP_Next As DRA7162.uctlSetSocketCond
    Friend WithEvents grpNow As System.Windows.Forms.GroupBox
    Friend WithEvents btnSetIP_Default As System.Windows.Forms.Button
    Friend WithEvents grpNext As System.Windows.Forms.GroupBox
    Friend WithEvents lblCommentNow As System.Windows.Forms.Label
End Class
