<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmProgress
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
        Me.PBarRead = New System.Windows.Forms.ProgressBar
        Me.PBarWrite = New System.Windows.Forms.ProgressBar
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblRead = New System.Windows.Forms.Label
        Me.lblWrite = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'PBarRead
        '
        Me.PBarRead.Location = New System.Drawing.Point(12, 33)
        Me.PBarRead.Name = "PBarRead"
        Me.PBarRead.Size = New System.Drawing.Size(375, 19)
        Me.PBarRead.TabIndex = 0
        '
        'PBarWrite
        '
        Me.PBarWrite.Location = New System.Drawing.Point(12, 70)
        Me.PBarWrite.Name = "PBarWrite"
        Me.PBarWrite.Size = New System.Drawing.Size(375, 19)
        Me.PBarWrite.TabIndex = 1
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(157, 106)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 24)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'lblRead
        '
        Me.lblRead.AutoSize = True
        Me.lblRead.Location = New System.Drawing.Point(11, 9)
        Me.lblRead.Name = "lblRead"
        Me.lblRead.Size = New System.Drawing.Size(38, 12)
        Me.lblRead.TabIndex = 9
        Me.lblRead.Text = "Label1"
        '
        'lblWrite
        '
        Me.lblWrite.AutoSize = True
        Me.lblWrite.Location = New System.Drawing.Point(11, 55)
        Me.lblWrite.Name = "lblWrite"
        Me.lblWrite.Size = New System.Drawing.Size(38, 12)
        Me.lblWrite.TabIndex = 10
        Me.lblWrite.Text = "Label1"
        '
        'frmProgress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(394, 148)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblWrite)
        Me.Controls.Add(Me.lblRead)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.PBarWrite)
        Me.Controls.Add(Me.PBarRead)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "frmProgress"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmProgress"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PBarRead As System.Windows.Forms.ProgressBar
    Friend WithEvents PBarWrite As System.Windows.Forms.ProgressBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblRead As System.Windows.Forms.Label
    Friend WithEvents lblWrite As System.Windows.Forms.Label
End Class
