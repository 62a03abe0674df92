<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uctlMyGraphNTY
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デ ザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(uctlMyGraphNTY))
        Me.pictGraph = New System.Windows.Forms.PictureBox()
        Me.ImageListAlarm = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.pictGraph, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pictGraph
        '
        Me.pictGraph.Location = New System.Drawing.Point(29, 24)
        Me.pictGraph.Name = "pictGraph"
        Me.pictGraph.Size = New System.Drawing.Size(376, 267)
        Me.pictGraph.TabIndex = 0
        Me.pictGraph.TabStop = False
        '
        'ImageListAlarm
        '
        Me.ImageListAlarm.ImageStream = CType(resources.GetObject("ImageListAlarm.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageListAlarm.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageListAlarm.Images.SetKeyName(0, "Lower0.bmp")
        Me.ImageListAlarm.Images.SetKeyName(1, "Lower1.bmp")
        Me.ImageListAlarm.Images.SetKeyName(2, "Upper0.bmp")
        Me.ImageListAlarm.Images.SetKeyName(3, "Upper1.bmp")
        '
        'uctlMyGraphNTY
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pictGraph)
        Me.Name = "uctlMyGraphNTY"
        Me.Size = New System.Drawing.Size(435, 323)
        CType(Me.pictGraph, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pictGraph As System.Windows.Forms.PictureBox
    Friend WithEvents ImageListAlarm As System.Windows.Forms.ImageList

End Class
