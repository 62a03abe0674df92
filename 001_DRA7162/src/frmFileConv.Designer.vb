<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmFileConv
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmFileConv))
        Me.btnConv = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.grpSource = New System.Windows.Forms.GroupBox
        Me.lblSourceFileTitle = New System.Windows.Forms.Label
        Me.btnSourcePath = New System.Windows.Forms.Button
        Me.lblSourcePathTitle = New System.Windows.Forms.Label
        Me.lblSourcePath = New System.Windows.Forms.Label
        Me.lvSource = New System.Windows.Forms.ListView
        Me.grpDest = New System.Windows.Forms.GroupBox
        Me.lblDestFileTitle = New System.Windows.Forms.Label
        Me.btnDestPath = New System.Windows.Forms.Button
        Me.lblDestPathTitle = New System.Windows.Forms.Label
        Me.lblDestPath = New System.Windows.Forms.Label
        Me.lvDest = New System.Windows.Forms.ListView
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.lblComment = New System.Windows.Forms.Label
        Me.grpSource.SuspendLayout()
        Me.grpDest.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnConv
        '
        Me.btnConv.Location = New System.Drawing.Point(309, 140)
        Me.btnConv.Name = "btnConv"
        Me.btnConv.Size = New System.Drawing.Size(80, 40)
        Me.btnConv.TabIndex = 3
        Me.btnConv.Text = "変換"
        Me.btnConv.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(618, 450)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(80, 24)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "閉じる"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'grpSource
        '
        Me.grpSource.Controls.Add(Me.lblSourceFileTitle)
        Me.grpSource.Controls.Add(Me.btnSourcePath)
        Me.grpSource.Controls.Add(Me.lblSourcePathTitle)
        Me.grpSource.Controls.Add(Me.lblSourcePath)
        Me.grpSource.Controls.Add(Me.lvSource)
        Me.grpSource.Location = New System.Drawing.Point(12, 66)
        Me.grpSource.Name = "grpSource"
        Me.grpSource.Size = New System.Drawing.Size(291, 384)
        Me.grpSource.TabIndex = 1
        Me.grpSource.TabStop = False
        Me.grpSource.Text = "GroupBox1"
        '
        'lblSourceFileTitle
        '
        Me.lblSourceFileTitle.AutoSize = True
        Me.lblSourceFileTitle.Location = New System.Drawing.Point(19, 88)
        Me.lblSourceFileTitle.Name = "lblSourceFileTitle"
        Me.lblSourceFileTitle.Size = New System.Drawing.Size(38, 12)
        Me.lblSourceFileTitle.TabIndex = 6
        Me.lblSourceFileTitle.Text = "Label1"
        '
        'btnSourcePath
        '
        Me.btnSourcePath.Location = New System.Drawing.Point(218, 21)
        Me.btnSourcePath.Name = "btnSourcePath"
        Me.btnSourcePath.Size = New System.Drawing.Size(38, 33)
        Me.btnSourcePath.TabIndex = 5
        Me.btnSourcePath.Text = "Button1"
        Me.btnSourcePath.UseVisualStyleBackColor = True
        '
        'lblSourcePathTitle
        '
        Me.lblSourcePathTitle.AutoSize = True
        Me.lblSourcePathTitle.Location = New System.Drawing.Point(19, 26)
        Me.lblSourcePathTitle.Name = "lblSourcePathTitle"
        Me.lblSourcePathTitle.Size = New System.Drawing.Size(38, 12)
        Me.lblSourcePathTitle.TabIndex = 3
        Me.lblSourcePathTitle.Text = "Label1"
        '
        'lblSourcePath
        '
        Me.lblSourcePath.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSourcePath.Location = New System.Drawing.Point(82, 15)
        Me.lblSourcePath.Name = "lblSourcePath"
        Me.lblSourcePath.Size = New System.Drawing.Size(108, 40)
        Me.lblSourcePath.TabIndex = 4
        Me.lblSourcePath.Text = "Label1"
        '
        'lvSource
        '
        Me.lvSource.Location = New System.Drawing.Point(31, 154)
        Me.lvSource.Name = "lvSource"
        Me.lvSource.Size = New System.Drawing.Size(192, 208)
        Me.lvSource.TabIndex = 7
        Me.lvSource.UseCompatibleStateImageBehavior = False
        '
        'grpDest
        '
        Me.grpDest.Controls.Add(Me.lblDestFileTitle)
        Me.grpDest.Controls.Add(Me.btnDestPath)
        Me.grpDest.Controls.Add(Me.lblDestPathTitle)
        Me.grpDest.Controls.Add(Me.lblDestPath)
        Me.grpDest.Controls.Add(Me.lvDest)
        Me.grpDest.Location = New System.Drawing.Point(395, 66)
        Me.grpDest.Name = "grpDest"
        Me.grpDest.Size = New System.Drawing.Size(303, 347)
        Me.grpDest.TabIndex = 2
        Me.grpDest.TabStop = False
        Me.grpDest.Text = "GroupBox1"
        '
        'lblDestFileTitle
        '
        Me.lblDestFileTitle.AutoSize = True
        Me.lblDestFileTitle.Location = New System.Drawing.Point(29, 88)
        Me.lblDestFileTitle.Name = "lblDestFileTitle"
        Me.lblDestFileTitle.Size = New System.Drawing.Size(38, 12)
        Me.lblDestFileTitle.TabIndex = 3
        Me.lblDestFileTitle.Text = "Label1"
        '
        'btnDestPath
        '
        Me.btnDestPath.Location = New System.Drawing.Point(228, 18)
        Me.btnDestPath.Name = "btnDestPath"
        Me.btnDestPath.Size = New System.Drawing.Size(38, 33)
        Me.btnDestPath.TabIndex = 2
        Me.btnDestPath.Text = "Button1"
        Me.btnDestPath.UseVisualStyleBackColor = True
        '
        'lblDestPathTitle
        '
        Me.lblDestPathTitle.AutoSize = True
        Me.lblDestPathTitle.Location = New System.Drawing.Point(29, 26)
        Me.lblDestPathTitle.Name = "lblDestPathTitle"
        Me.lblDestPathTitle.Size = New System.Drawing.Size(38, 12)
        Me.lblDestPathTitle.TabIndex = 0
        Me.lblDestPathTitle.Text = "Label1"
        '
        'lblDestPath
        '
        Me.lblDestPath.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblDestPath.Location = New System.Drawing.Point(92, 15)
        Me.lblDestPath.Name = "lblDestPath"
        Me.lblDestPath.Size = New System.Drawing.Size(130, 40)
        Me.lblDestPath.TabIndex = 1
        Me.lblDestPath.Text = "Label1"
        '
        'lvDest
        '
        Me.lvDest.Location = New System.Drawing.Point(37, 138)
        Me.lvDest.Name = "lvDest"
        Me.lvDest.Size = New System.Drawing.Size(213, 203)
        Me.lvDest.TabIndex = 4
        Me.lvDest.UseCompatibleStateImageBehavior = False
        '
        'ImageList16
        '
        Me.ImageList16.ImageStream = CType(resources.GetObject("ImageList16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList16.Images.SetKeyName(0, "TextVert16.ico")
        Me.ImageList16.Images.SetKeyName(1, "TextHori16.ico")
        '
        'lblComment
        '
        Me.lblComment.AutoSize = True
        Me.lblComment.Location = New System.Drawing.Point(12, 481)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(38, 12)
        Me.lblComment.TabIndex = 7
        Me.lblComment.Text = "Label1"
        '
        'frmFileConv
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(732, 502)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblComment)
        Me.Controls.Add(Me.grpDest)
        Me.Controls.Add(Me.grpSource)
        Me.Controls.Add(Me.btnConv)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmFileConv"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmFileConvDlg"
        Me.grpSource.ResumeLayout(False)
        Me.grpSource.PerformLayout()
        Me.grpDest.ResumeLayout(False)
        Me.grpDest.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnConv As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents grpSource As System.Windows.Forms.GroupBox
    Friend WithEvents grpDest As System.Windows.Forms.GroupBox
    Friend WithEvents lvSource As System.Windows.Forms.ListView
    Friend WithEvents lvDest As System.Windows.Forms.ListView
    Friend WithEvents btnSourcePath As System.Windows.Forms.Button
    Friend WithEvents lblSourcePathTitle As System.Windows.Forms.Label
    Friend WithEvents lblSourcePath As System.Windows.Forms.Label
    Friend WithEvents btnDestPath As System.Windows.Forms.Button
    Friend WithEvents lblDestPathTitle As System.Windows.Forms.Label
    Friend WithEvents lblDestPath As System.Windows.Forms.Label
    Friend WithEvents lblDestFileTitle As System.Windows.Forms.Label
    Friend WithEvents lblSourceFileTitle As System.Windows.Forms.Label
    Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
    Friend WithEvents lblComment As System.Windows.Forms.Label
End Class
