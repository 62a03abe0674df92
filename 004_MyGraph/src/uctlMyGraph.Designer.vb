<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uctlMyGraph
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pictGraph = New System.Windows.Forms.PictureBox()
        Me.pictCursorN = New System.Windows.Forms.PictureBox()
        Me.pictCursorS = New System.Windows.Forms.PictureBox()
        Me.pictCursorMoveS = New System.Windows.Forms.PictureBox()
        Me.pictCursorMoveN = New System.Windows.Forms.PictureBox()
        Me.pictCursorWLine = New System.Windows.Forms.PictureBox()
        Me.pictCursorELine = New System.Windows.Forms.PictureBox()
        CType(Me.pictGraph, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictCursorN, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictCursorS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictCursorMoveS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictCursorMoveN, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictCursorWLine, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pictCursorELine, System.ComponentModel.ISupportInitialize).BeginInit()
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
        'pictCursorN
        '
        Me.pictCursorN.Location = New System.Drawing.Point(120, 143)
        Me.pictCursorN.Name = "pictCursorN"
        Me.pictCursorN.Size = New System.Drawing.Size(10, 10)
        Me.pictCursorN.TabIndex = 1
        Me.pictCursorN.TabStop = False
        '
        'pictCursorS
        '
        Me.pictCursorS.Location = New System.Drawing.Point(120, 191)
        Me.pictCursorS.Name = "pictCursorS"
        Me.pictCursorS.Size = New System.Drawing.Size(10, 10)
        Me.pictCursorS.TabIndex = 2
        Me.pictCursorS.TabStop = False
        '
        'pictCursorMoveS
        '
        Me.pictCursorMoveS.Location = New System.Drawing.Point(256, 191)
        Me.pictCursorMoveS.Name = "pictCursorMoveS"
        Me.pictCursorMoveS.Size = New System.Drawing.Size(10, 10)
        Me.pictCursorMoveS.TabIndex = 6
        Me.pictCursorMoveS.TabStop = False
        '
        'pictCursorMoveN
        '
        Me.pictCursorMoveN.Location = New System.Drawing.Point(256, 143)
        Me.pictCursorMoveN.Name = "pictCursorMoveN"
        Me.pictCursorMoveN.Size = New System.Drawing.Size(10, 10)
        Me.pictCursorMoveN.TabIndex = 5
        Me.pictCursorMoveN.TabStop = False
        '
        'pictCursorWLine
        '
        Me.pictCursorWLine.Location = New System.Drawing.Point(59, 166)
        Me.pictCursorWLine.Name = "pictCursorNW_SW"
        Me.pictCursorWLine.Size = New System.Drawing.Size(8, 95)
        Me.pictCursorWLine.TabIndex = 9
        Me.pictCursorWLine.TabStop = False
        '
        'pictCursorELine
        '
        Me.pictCursorELine.Location = New System.Drawing.Point(221, 166)
        Me.pictCursorELine.Name = "pictCursorNE_SE"
        Me.pictCursorELine.Size = New System.Drawing.Size(8, 95)
        Me.pictCursorELine.TabIndex = 10
        Me.pictCursorELine.TabStop = False
        '
        'uctlMyGraph
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.pictCursorELine)
        Me.Controls.Add(Me.pictCursorWLine)
        Me.Controls.Add(Me.pictCursorMoveS)
        Me.Controls.Add(Me.pictCursorMoveN)
        Me.Controls.Add(Me.pictCursorS)
        Me.Controls.Add(Me.pictCursorN)
        Me.Controls.Add(Me.pictGraph)
        Me.Name = "uctlMyGraph"
        Me.Size = New System.Drawing.Size(435, 323)
        CType(Me.pictGraph, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictCursorN, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictCursorS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictCursorMoveS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictCursorMoveN, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictCursorWLine, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pictCursorELine, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pictGraph As System.Windows.Forms.PictureBox
    Friend WithEvents pictCursorN As System.Windows.Forms.PictureBox
    Friend WithEvents pictCursorS As System.Windows.Forms.PictureBox
    Friend WithEvents pictCursorMoveS As System.Windows.Forms.PictureBox
    Friend WithEvents pictCursorMoveN As System.Windows.Forms.PictureBox
    Friend WithEvents pictCursorWLine As System.Windows.Forms.PictureBox
    Friend WithEvents pictCursorELine As System.Windows.Forms.PictureBox

End Class
