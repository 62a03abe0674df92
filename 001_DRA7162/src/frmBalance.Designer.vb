<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBalance
    Inherits System.Windows.Forms.Form

    'Form はコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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

    'Windows フォーム デザイナに必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナに必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim clsColumnCondCollection2 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection()
        Dim clsColumnCondCollection1 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection()
        Me.pnlBase = New System.Windows.Forms.Panel()
        Me.uMyGrid = New MyGrid.uctlMyGrid()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.btnBal = New System.Windows.Forms.Button()
        Me.grpComment = New System.Windows.Forms.GroupBox()
        Me.lblComment2 = New System.Windows.Forms.Label()
        Me.lblComment1 = New System.Windows.Forms.Label()
        Me.chbBalanceStrainOption = New System.Windows.Forms.CheckBox()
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
        Me.uMyGrid.cDataColumnConds = clsColumnCondCollection2
        Me.uMyGrid.cDataItems = Nothing
        Me.uMyGrid.cHeaderColumnConds = clsColumnCondCollection1
        Me.uMyGrid.cHeaderItems = Nothing
        Me.uMyGrid.Location = New System.Drawing.Point(3, 4)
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
        Me.uMyGrid.Size = New System.Drawing.Size(310, 163)
        Me.uMyGrid.TabIndex = 0
        Me.uMyGrid.tDataBackBaseColor = System.Drawing.SystemColors.Window
        Me.uMyGrid.tDataForeBaseColor = System.Drawing.SystemColors.WindowText
        Me.uMyGrid.tDataGridColor = System.Drawing.SystemColors.ControlLight
        Me.uMyGrid.tDataSelectedColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(755, 368)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(80, 24)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "Cancel"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnBal
        '
        Me.btnBal.Location = New System.Drawing.Point(671, 368)
        Me.btnBal.Name = "btnBal"
        Me.btnBal.Size = New System.Drawing.Size(80, 24)
        Me.btnBal.TabIndex = 4
        Me.btnBal.Text = "Ok"
        Me.btnBal.UseVisualStyleBackColor = True
        '
        'grpComment
        '
        Me.grpComment.Controls.Add(Me.lblComment2)
        Me.grpComment.Controls.Add(Me.lblComment1)
        Me.grpComment.Location = New System.Drawing.Point(15, 336)
        Me.grpComment.Name = "grpComment"
        Me.grpComment.Size = New System.Drawing.Size(581, 58)
        Me.grpComment.TabIndex = 3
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
        'chbBalanceStrainOption
        '
        Me.chbBalanceStrainOption.AutoSize = True
        Me.chbBalanceStrainOption.Location = New System.Drawing.Point(16, 304)
        Me.chbBalanceStrainOption.Name = "chbBalanceStrainOption"
        Me.chbBalanceStrainOption.Size = New System.Drawing.Size(82, 16)
        Me.chbBalanceStrainOption.TabIndex = 2
        Me.chbBalanceStrainOption.Text = "CheckBox1"
        Me.chbBalanceStrainOption.UseVisualStyleBackColor = True
        '
        'frmBalance
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(958, 427)
        Me.Controls.Add(Me.chbBalanceStrainOption)
        Me.Controls.Add(Me.grpComment)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnBal)
        Me.Controls.Add(Me.pnlBase)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBalance"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmBalance"
        Me.pnlBase.ResumeLayout(False)
        Me.grpComment.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pnlBase As System.Windows.Forms.Panel
    Friend WithEvents uMyGrid As MyGrid.uctlMyGrid
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnBal As System.Windows.Forms.Button
    Friend WithEvents grpComment As System.Windows.Forms.GroupBox
    Friend WithEvents lblComment2 As System.Windows.Forms.Label
    Friend WithEvents lblComment1 As System.Windows.Forms.Label
    Friend WithEvents chbBalanceStrainOption As System.Windows.Forms.CheckBox
End Class
