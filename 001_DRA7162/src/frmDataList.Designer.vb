<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDataList
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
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
        Dim ColumnConds1 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection
        Dim ColumnConds2 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection
        Me.pnlBase = New System.Windows.Forms.Panel
        Me.txtInput = New System.Windows.Forms.TextBox
        Me.uMyGrid = New MyGrid.uctlMyGrid
        Me.pnlBase.SuspendLayout()
        Me.SuspendLayout()
        '
        'pnlBase
        '
        Me.pnlBase.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlBase.Controls.Add(Me.txtInput)
        Me.pnlBase.Controls.Add(Me.uMyGrid)
        Me.pnlBase.Location = New System.Drawing.Point(24, 34)
        Me.pnlBase.Name = "pnlBase"
        Me.pnlBase.Size = New System.Drawing.Size(304, 397)
        Me.pnlBase.TabIndex = 1
        '
        'txtInput
        '
        Me.txtInput.Location = New System.Drawing.Point(32, 348)
        Me.txtInput.Name = "txtInput"
        Me.txtInput.Size = New System.Drawing.Size(77, 19)
        Me.txtInput.TabIndex = 1
        '
        'uMyGrid
        '
        Me.uMyGrid.blnEnabled = True
        Me.uMyGrid.blnHScrollBar = True
        Me.uMyGrid.blnVScrollBar = True
        Me.uMyGrid.cDataColumnConds = ColumnConds1
        Me.uMyGrid.cDataItems = Nothing
        Me.uMyGrid.cHeaderColumnConds = ColumnConds2
        Me.uMyGrid.cHeaderItems = Nothing
        Me.uMyGrid.Location = New System.Drawing.Point(41, 31)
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
        Me.uMyGrid.Size = New System.Drawing.Size(175, 276)
        Me.uMyGrid.TabIndex = 0
        Me.uMyGrid.tDataBackBaseColor = System.Drawing.SystemColors.Window
        Me.uMyGrid.tDataForeBaseColor = System.Drawing.SystemColors.WindowText
        Me.uMyGrid.tDataGridColor = System.Drawing.SystemColors.ControlLight
        Me.uMyGrid.tDataSelectedColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        '
        'frmDataList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(708, 503)
        Me.Controls.Add(Me.pnlBase)
        Me.Name = "frmDataList"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmDataList"
        Me.pnlBase.ResumeLayout(False)
        Me.pnlBase.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pnlBase As System.Windows.Forms.Panel
    Friend WithEvents txtInput As System.Windows.Forms.TextBox
    Friend WithEvents uMyGrid As MyGrid.uctlMyGrid
End Class
