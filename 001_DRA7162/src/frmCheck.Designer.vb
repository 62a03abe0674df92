<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCheck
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
        Me.components = New System.ComponentModel.Container
        Dim MyColumnCondCollection1 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection
        Dim MyColumnCondCollection2 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection
        Me.pnlBase = New System.Windows.Forms.Panel
        Me.uMyGrid = New MyGrid.uctlMyGridWithCheckBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnCheck = New System.Windows.Forms.Button
        Me.grpComment = New System.Windows.Forms.GroupBox
        Me.lblComment2 = New System.Windows.Forms.Label
        Me.lblComment1 = New System.Windows.Forms.Label
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlBase.SuspendLayout()
        Me.grpComment.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBase
        '
        Me.pnlBase.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlBase.Controls.Add(Me.uMyGrid)
        Me.pnlBase.Location = New System.Drawing.Point(15, 41)
        Me.pnlBase.Name = "pnlBase"
        Me.pnlBase.Size = New System.Drawing.Size(522, 242)
        Me.pnlBase.TabIndex = 1
        '
        'uMyGrid
        '
        Me.uMyGrid.blnEnabled = True
        Me.uMyGrid.blnHScrollBar = True
        Me.uMyGrid.blnVScrollBar = True
        Me.uMyGrid.cDataColumnConds = MyColumnCondCollection1
        Me.uMyGrid.cDataItems = Nothing
        Me.uMyGrid.cHeaderColumnConds = MyColumnCondCollection2
        Me.uMyGrid.cHeaderItems = Nothing
        Me.uMyGrid.Location = New System.Drawing.Point(43, 25)
        Me.uMyGrid.Name = "uMyGrid"
        Me.uMyGrid.nCol = -1
        Me.uMyGrid.nColSel = -1
        Me.uMyGrid.nDataNumOfCol = 2
        Me.uMyGrid.nFixedNumOfRow = 2
        Me.uMyGrid.nHeaderNumOfCol = 1
        Me.uMyGrid.nNumOfRow = 2
        Me.uMyGrid.nRow = -1
        Me.uMyGrid.nRowHeight = 20
        Me.uMyGrid.nRowSel = -1
        Me.uMyGrid.Size = New System.Drawing.Size(209, 122)
        Me.uMyGrid.TabIndex = 0
        Me.uMyGrid.tDataBackBaseColor = System.Drawing.SystemColors.Window
        Me.uMyGrid.tDataForeBaseColor = System.Drawing.SystemColors.WindowText
        Me.uMyGrid.tDataGridColor = System.Drawing.SystemColors.ControlLight
        Me.uMyGrid.tDataSelectedColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(668, 387)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(80, 24)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "Cancel"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnCheck
        '
        Me.btnCheck.Location = New System.Drawing.Point(584, 387)
        Me.btnCheck.Name = "btnCheck"
        Me.btnCheck.Size = New System.Drawing.Size(80, 24)
        Me.btnCheck.TabIndex = 3
        Me.btnCheck.Text = "Ok"
        Me.btnCheck.UseVisualStyleBackColor = True
        '
        'grpComment
        '
        Me.grpComment.Controls.Add(Me.lblComment2)
        Me.grpComment.Controls.Add(Me.lblComment1)
        Me.grpComment.Location = New System.Drawing.Point(15, 289)
        Me.grpComment.Name = "grpComment"
        Me.grpComment.Size = New System.Drawing.Size(581, 58)
        Me.grpComment.TabIndex = 2
        Me.grpComment.TabStop = False
        Me.grpComment.Text = "GroupBox1"
        '
        'lblComment2
        '
        Me.lblComment2.Location = New System.Drawing.Point(16, 36)
        Me.lblComment2.Name = "lblComment2"
        Me.lblComment2.Size = New System.Drawing.Size(264, 20)
        Me.lblComment2.TabIndex = 1
        Me.lblComment2.Text = "Label2"
        Me.lblComment2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblComment1
        '
        Me.lblComment1.Location = New System.Drawing.Point(8, 16)
        Me.lblComment1.Name = "lblComment1"
        Me.lblComment1.Size = New System.Drawing.Size(264, 20)
        Me.lblComment1.TabIndex = 0
        Me.lblComment1.Text = "Label1"
        Me.lblComment1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'frmCheck
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(771, 478)
        Me.Controls.Add(Me.grpComment)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnCheck)
        Me.Controls.Add(Me.pnlBase)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCheck"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmCheck"
        Me.pnlBase.ResumeLayout(False)
        Me.grpComment.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBase As System.Windows.Forms.Panel
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnCheck As System.Windows.Forms.Button
    Friend WithEvents uMyGrid As MyGrid.uctlMyGridWithCheckBox
    Friend WithEvents grpComment As System.Windows.Forms.GroupBox
    Friend WithEvents lblComment2 As System.Windows.Forms.Label
    Friend WithEvents lblComment1 As System.Windows.Forms.Label
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
End Class
