<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGraphTY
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

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim cLabels1 As MyGraph.clsLabelCollection = New MyGraph.clsLabelCollection()
        Me.uMyGraphAnyTY = New MyGraph.uctlMyGraphNTY()
        Me.SuspendLayout()
        '
        'uMyGraphAnyTY
        '
        Me.uMyGraphAnyTY.BackColor = System.Drawing.SystemColors.Control
        Me.uMyGraphAnyTY.cLabels = cLabels1
        Me.uMyGraphAnyTY.Location = New System.Drawing.Point(34, 27)
        Me.uMyGraphAnyTY.Name = "uMyGraphAnyTY"
        Me.uMyGraphAnyTY.nEndPoint = -1
        Me.uMyGraphAnyTY.nGridDashStyle = System.Drawing.Drawing2D.DashStyle.Solid
        Me.uMyGraphAnyTY.nNChart = 1
        Me.uMyGraphAnyTY.nStartPoint = 0
        Me.uMyGraphAnyTY.Size = New System.Drawing.Size(672, 507)
        Me.uMyGraphAnyTY.sngHoleData = Single.PositiveInfinity
        Me.uMyGraphAnyTY.TabIndex = 0
        Me.uMyGraphAnyTY.tBoxColor = System.Drawing.SystemColors.ControlText
        Me.uMyGraphAnyTY.tColorTransparent = System.Drawing.Color.White
        Me.uMyGraphAnyTY.tGridColor = System.Drawing.SystemColors.ControlText
        Me.uMyGraphAnyTY.tOutAreaBackColor = System.Drawing.SystemColors.Control
        Me.uMyGraphAnyTY.tPlotAreaBackColor = System.Drawing.Color.White
        Me.uMyGraphAnyTY.tTickColor = System.Drawing.SystemColors.ControlText
        '
        'frmGraphTY
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(708, 503)
        Me.Controls.Add(Me.uMyGraphAnyTY)
        Me.Name = "frmGraphTY"
        Me.ShowInTaskbar = False
        Me.Text = "frmGraphTY"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents uMyGraphAnyTY As MyGraph.uctlMyGraphNTY
End Class
