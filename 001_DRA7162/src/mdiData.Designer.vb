<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class mdiData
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiData))
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.StatusStrip = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel()
        Me.pnlMenuButton = New System.Windows.Forms.Panel()
        Me.btnPrint = New System.Windows.Forms.Button()
        Me.btnEdit = New System.Windows.Forms.Button()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.splitTestDatas = New System.Windows.Forms.Splitter()
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList32 = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusStrip.SuspendLayout()
        Me.pnlMenuButton.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(724, 24)
        Me.MenuStrip.TabIndex = 5
        Me.MenuStrip.Text = "MenuStrip"
        '
        'StatusStrip
        '
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 501)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(724, 22)
        Me.StatusStrip.TabIndex = 7
        Me.StatusStrip.Text = "StatusStrip"
        '
        'ToolStripStatusLabel
        '
        Me.ToolStripStatusLabel.Name = "ToolStripStatusLabel"
        Me.ToolStripStatusLabel.Size = New System.Drawing.Size(29, 17)
        Me.ToolStripStatusLabel.Text = "状態"
        '
        'pnlMenuButton
        '
        Me.pnlMenuButton.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlMenuButton.Controls.Add(Me.btnPrint)
        Me.pnlMenuButton.Controls.Add(Me.btnEdit)
        Me.pnlMenuButton.Controls.Add(Me.btnOpen)
        Me.pnlMenuButton.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMenuButton.Location = New System.Drawing.Point(0, 24)
        Me.pnlMenuButton.Name = "pnlMenuButton"
        Me.pnlMenuButton.Size = New System.Drawing.Size(724, 60)
        Me.pnlMenuButton.TabIndex = 0
        '
        'btnPrint
        '
        Me.btnPrint.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnPrint.Location = New System.Drawing.Point(84, 1)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(80, 55)
        Me.btnPrint.TabIndex = 4
        Me.btnPrint.Text = "印刷"
        Me.btnPrint.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnPrint.UseVisualStyleBackColor = True
        '
        'btnEdit
        '
        Me.btnEdit.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnEdit.Location = New System.Drawing.Point(191, 1)
        Me.btnEdit.Name = "btnEdit"
        Me.btnEdit.Size = New System.Drawing.Size(80, 55)
        Me.btnEdit.TabIndex = 1
        Me.btnEdit.Text = "編集"
        Me.btnEdit.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnEdit.UseVisualStyleBackColor = True
        '
        'btnOpen
        '
        Me.btnOpen.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnOpen.Location = New System.Drawing.Point(4, 1)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(80, 55)
        Me.btnOpen.TabIndex = 0
        Me.btnOpen.Text = "表示"
        Me.btnOpen.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'splitTestDatas
        '
        Me.splitTestDatas.Location = New System.Drawing.Point(0, 84)
        Me.splitTestDatas.Name = "splitTestDatas"
        Me.splitTestDatas.Size = New System.Drawing.Size(2, 417)
        Me.splitTestDatas.TabIndex = 9
        Me.splitTestDatas.TabStop = False
        '
        'ImageList16
        '
        Me.ImageList16.ImageStream = CType(resources.GetObject("ImageList16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList16.Images.SetKeyName(0, "SINEWAVE16.ICO")
        Me.ImageList16.Images.SetKeyName(1, "ReportPrint16.ico")
        Me.ImageList16.Images.SetKeyName(2, "CDROM01_16.ICO")
        Me.ImageList16.Images.SetKeyName(3, "GraphTY16.ico")
        Me.ImageList16.Images.SetKeyName(4, "GraphTYCond.ico")
        Me.ImageList16.Images.SetKeyName(5, "TextHori16.ico")
        Me.ImageList16.Images.SetKeyName(6, "NOTE16_16.ICO")
        Me.ImageList16.Images.SetKeyName(7, "PT_Edit16.ICO")
        Me.ImageList16.Images.SetKeyName(8, "CRDFLE06N16.ICO")
        '
        'ImageList32
        '
        Me.ImageList32.ImageStream = CType(resources.GetObject("ImageList32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList32.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList32.Images.SetKeyName(0, "")
        Me.ImageList32.Images.SetKeyName(1, "ReportPrint32.ico")
        Me.ImageList32.Images.SetKeyName(2, "CDROM01_32.ICO")
        Me.ImageList32.Images.SetKeyName(3, "NOTE16_32.ICO")
        Me.ImageList32.Images.SetKeyName(4, "GraphTYCond32.ico")
        Me.ImageList32.Images.SetKeyName(5, "TextHori32.ico")
        Me.ImageList32.Images.SetKeyName(6, "PT_Edit32.ICO")
        Me.ImageList32.Images.SetKeyName(7, "CRDFLE06N32.ICO")
        '
        'mdiData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(724, 523)
        Me.Controls.Add(Me.splitTestDatas)
        Me.Controls.Add(Me.pnlMenuButton)
        Me.Controls.Add(Me.MenuStrip)
        Me.Controls.Add(Me.StatusStrip)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip
        Me.Name = "mdiData"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "mdiData"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.pnlMenuButton.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents pnlMenuButton As System.Windows.Forms.Panel
    Friend WithEvents btnOpen As System.Windows.Forms.Button
    Friend WithEvents splitTestDatas As System.Windows.Forms.Splitter
    Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
    Friend WithEvents ImageList32 As System.Windows.Forms.ImageList
    Friend WithEvents btnEdit As System.Windows.Forms.Button
    Friend WithEvents btnPrint As System.Windows.Forms.Button
End Class
