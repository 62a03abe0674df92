<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmGraphTYCond
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim clsColumnCondCollection1 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection()
        Dim clsColumnCondCollection2 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection()
        Me.grpX = New System.Windows.Forms.GroupBox()
        Me.grpXM = New System.Windows.Forms.GroupBox()
        Me.grpXScaleM = New System.Windows.Forms.GroupBox()
        Me.lblXScaleMComment = New System.Windows.Forms.Label()
        Me.lblXUnitScaleSpanG = New System.Windows.Forms.Label()
        Me.cboXScaleDivM = New System.Windows.Forms.ComboBox()
        Me.lblXScaleDivTitleM = New System.Windows.Forms.Label()
        Me.txtXScaleSpanM = New System.Windows.Forms.TextBox()
        Me.lblXScaleSpanTitleM = New System.Windows.Forms.Label()
        Me.chbXGridM = New System.Windows.Forms.CheckBox()
        Me.grpXG = New System.Windows.Forms.GroupBox()
        Me.grpXScaleG = New System.Windows.Forms.GroupBox()
        Me.lblXUnitScaleMinG = New System.Windows.Forms.Label()
        Me.lblXUnitScaleMaxG = New System.Windows.Forms.Label()
        Me.cboXScaleDivG = New System.Windows.Forms.ComboBox()
        Me.txtXScaleMinG = New System.Windows.Forms.TextBox()
        Me.chbXScaleAutoG = New System.Windows.Forms.CheckBox()
        Me.lblXScaleDivTitleG = New System.Windows.Forms.Label()
        Me.txtXScaleMaxG = New System.Windows.Forms.TextBox()
        Me.lblXScaleMinTitleG = New System.Windows.Forms.Label()
        Me.lblXScaleMaxTitleG = New System.Windows.Forms.Label()
        Me.chbXGridG = New System.Windows.Forms.CheckBox()
        Me.grpY = New System.Windows.Forms.GroupBox()
        Me.pnlY = New System.Windows.Forms.Panel()
        Me.txtInput = New System.Windows.Forms.TextBox()
        Me.uMyGrid = New MyGrid.uctlMyGrid()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.grpX.SuspendLayout()
        Me.grpXM.SuspendLayout()
        Me.grpXScaleM.SuspendLayout()
        Me.grpXG.SuspendLayout()
        Me.grpXScaleG.SuspendLayout()
        Me.grpY.SuspendLayout()
        Me.pnlY.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpX
        '
        Me.grpX.Controls.Add(Me.grpXM)
        Me.grpX.Controls.Add(Me.grpXG)
        Me.grpX.Location = New System.Drawing.Point(17, 23)
        Me.grpX.Name = "grpX"
        Me.grpX.Size = New System.Drawing.Size(550, 167)
        Me.grpX.TabIndex = 1
        Me.grpX.TabStop = False
        Me.grpX.Text = "GroupBox1"
        '
        'grpXM
        '
        Me.grpXM.Controls.Add(Me.grpXScaleM)
        Me.grpXM.Controls.Add(Me.chbXGridM)
        Me.grpXM.Location = New System.Drawing.Point(280, 16)
        Me.grpXM.Name = "grpXM"
        Me.grpXM.Size = New System.Drawing.Size(260, 144)
        Me.grpXM.TabIndex = 1
        Me.grpXM.TabStop = False
        Me.grpXM.Text = "GroupBox2"
        '
        'grpXScaleM
        '
        Me.grpXScaleM.Controls.Add(Me.lblXScaleMComment)
        Me.grpXScaleM.Controls.Add(Me.lblXUnitScaleSpanG)
        Me.grpXScaleM.Controls.Add(Me.cboXScaleDivM)
        Me.grpXScaleM.Controls.Add(Me.lblXScaleDivTitleM)
        Me.grpXScaleM.Controls.Add(Me.txtXScaleSpanM)
        Me.grpXScaleM.Controls.Add(Me.lblXScaleSpanTitleM)
        Me.grpXScaleM.Location = New System.Drawing.Point(12, 36)
        Me.grpXScaleM.Name = "grpXScaleM"
        Me.grpXScaleM.Size = New System.Drawing.Size(238, 102)
        Me.grpXScaleM.TabIndex = 1
        Me.grpXScaleM.TabStop = False
        Me.grpXScaleM.Text = "GroupBox1"
        '
        'lblXScaleMComment
        '
        Me.lblXScaleMComment.AutoSize = True
        Me.lblXScaleMComment.Location = New System.Drawing.Point(8, 64)
        Me.lblXScaleMComment.Name = "lblXScaleMComment"
        Me.lblXScaleMComment.Size = New System.Drawing.Size(38, 12)
        Me.lblXScaleMComment.TabIndex = 146
        Me.lblXScaleMComment.Text = "Label1"
        '
        'lblXUnitScaleSpanG
        '
        Me.lblXUnitScaleSpanG.AutoSize = True
        Me.lblXUnitScaleSpanG.Location = New System.Drawing.Point(175, 20)
        Me.lblXUnitScaleSpanG.Name = "lblXUnitScaleSpanG"
        Me.lblXUnitScaleSpanG.Size = New System.Drawing.Size(41, 12)
        Me.lblXUnitScaleSpanG.TabIndex = 145
        Me.lblXUnitScaleSpanG.Text = "最大値"
        '
        'cboXScaleDivM
        '
        Me.cboXScaleDivM.FormattingEnabled = True
        Me.cboXScaleDivM.Location = New System.Drawing.Point(69, 36)
        Me.cboXScaleDivM.Name = "cboXScaleDivM"
        Me.cboXScaleDivM.Size = New System.Drawing.Size(100, 20)
        Me.cboXScaleDivM.TabIndex = 1
        '
        'lblXScaleDivTitleM
        '
        Me.lblXScaleDivTitleM.AutoSize = True
        Me.lblXScaleDivTitleM.Location = New System.Drawing.Point(8, 40)
        Me.lblXScaleDivTitleM.Name = "lblXScaleDivTitleM"
        Me.lblXScaleDivTitleM.Size = New System.Drawing.Size(41, 12)
        Me.lblXScaleDivTitleM.TabIndex = 142
        Me.lblXScaleDivTitleM.Text = "分割数"
        '
        'txtXScaleSpanM
        '
        Me.txtXScaleSpanM.Location = New System.Drawing.Point(69, 16)
        Me.txtXScaleSpanM.Name = "txtXScaleSpanM"
        Me.txtXScaleSpanM.Size = New System.Drawing.Size(100, 19)
        Me.txtXScaleSpanM.TabIndex = 0
        '
        'lblXScaleSpanTitleM
        '
        Me.lblXScaleSpanTitleM.AutoSize = True
        Me.lblXScaleSpanTitleM.Location = New System.Drawing.Point(8, 20)
        Me.lblXScaleSpanTitleM.Name = "lblXScaleSpanTitleM"
        Me.lblXScaleSpanTitleM.Size = New System.Drawing.Size(33, 12)
        Me.lblXScaleSpanTitleM.TabIndex = 141
        Me.lblXScaleSpanTitleM.Text = "スパン"
        '
        'chbXGridM
        '
        Me.chbXGridM.AutoSize = True
        Me.chbXGridM.Location = New System.Drawing.Point(28, 16)
        Me.chbXGridM.Name = "chbXGridM"
        Me.chbXGridM.Size = New System.Drawing.Size(56, 16)
        Me.chbXGridM.TabIndex = 0
        Me.chbXGridM.Text = "グリッド"
        Me.chbXGridM.UseVisualStyleBackColor = True
        '
        'grpXG
        '
        Me.grpXG.Controls.Add(Me.grpXScaleG)
        Me.grpXG.Controls.Add(Me.chbXGridG)
        Me.grpXG.Location = New System.Drawing.Point(12, 16)
        Me.grpXG.Name = "grpXG"
        Me.grpXG.Size = New System.Drawing.Size(260, 144)
        Me.grpXG.TabIndex = 0
        Me.grpXG.TabStop = False
        Me.grpXG.Text = "GroupBox1"
        '
        'grpXScaleG
        '
        Me.grpXScaleG.Controls.Add(Me.lblXUnitScaleMinG)
        Me.grpXScaleG.Controls.Add(Me.lblXUnitScaleMaxG)
        Me.grpXScaleG.Controls.Add(Me.cboXScaleDivG)
        Me.grpXScaleG.Controls.Add(Me.txtXScaleMinG)
        Me.grpXScaleG.Controls.Add(Me.chbXScaleAutoG)
        Me.grpXScaleG.Controls.Add(Me.lblXScaleDivTitleG)
        Me.grpXScaleG.Controls.Add(Me.txtXScaleMaxG)
        Me.grpXScaleG.Controls.Add(Me.lblXScaleMinTitleG)
        Me.grpXScaleG.Controls.Add(Me.lblXScaleMaxTitleG)
        Me.grpXScaleG.Location = New System.Drawing.Point(12, 36)
        Me.grpXScaleG.Name = "grpXScaleG"
        Me.grpXScaleG.Size = New System.Drawing.Size(238, 102)
        Me.grpXScaleG.TabIndex = 1
        Me.grpXScaleG.TabStop = False
        Me.grpXScaleG.Text = "GroupBox1"
        '
        'lblXUnitScaleMinG
        '
        Me.lblXUnitScaleMinG.AutoSize = True
        Me.lblXUnitScaleMinG.Location = New System.Drawing.Point(175, 60)
        Me.lblXUnitScaleMinG.Name = "lblXUnitScaleMinG"
        Me.lblXUnitScaleMinG.Size = New System.Drawing.Size(41, 12)
        Me.lblXUnitScaleMinG.TabIndex = 139
        Me.lblXUnitScaleMinG.Text = "最大値"
        '
        'lblXUnitScaleMaxG
        '
        Me.lblXUnitScaleMaxG.AutoSize = True
        Me.lblXUnitScaleMaxG.Location = New System.Drawing.Point(175, 40)
        Me.lblXUnitScaleMaxG.Name = "lblXUnitScaleMaxG"
        Me.lblXUnitScaleMaxG.Size = New System.Drawing.Size(41, 12)
        Me.lblXUnitScaleMaxG.TabIndex = 138
        Me.lblXUnitScaleMaxG.Text = "最大値"
        '
        'cboXScaleDivG
        '
        Me.cboXScaleDivG.FormattingEnabled = True
        Me.cboXScaleDivG.Location = New System.Drawing.Point(69, 76)
        Me.cboXScaleDivG.Name = "cboXScaleDivG"
        Me.cboXScaleDivG.Size = New System.Drawing.Size(100, 20)
        Me.cboXScaleDivG.TabIndex = 3
        '
        'txtXScaleMinG
        '
        Me.txtXScaleMinG.Location = New System.Drawing.Point(69, 56)
        Me.txtXScaleMinG.Name = "txtXScaleMinG"
        Me.txtXScaleMinG.Size = New System.Drawing.Size(100, 19)
        Me.txtXScaleMinG.TabIndex = 2
        '
        'chbXScaleAutoG
        '
        Me.chbXScaleAutoG.AutoSize = True
        Me.chbXScaleAutoG.Location = New System.Drawing.Point(16, 16)
        Me.chbXScaleAutoG.Name = "chbXScaleAutoG"
        Me.chbXScaleAutoG.Size = New System.Drawing.Size(86, 16)
        Me.chbXScaleAutoG.TabIndex = 0
        Me.chbXScaleAutoG.Text = "自動スケール"
        Me.chbXScaleAutoG.UseVisualStyleBackColor = True
        '
        'lblXScaleDivTitleG
        '
        Me.lblXScaleDivTitleG.AutoSize = True
        Me.lblXScaleDivTitleG.Location = New System.Drawing.Point(8, 80)
        Me.lblXScaleDivTitleG.Name = "lblXScaleDivTitleG"
        Me.lblXScaleDivTitleG.Size = New System.Drawing.Size(41, 12)
        Me.lblXScaleDivTitleG.TabIndex = 134
        Me.lblXScaleDivTitleG.Text = "分割数"
        '
        'txtXScaleMaxG
        '
        Me.txtXScaleMaxG.Location = New System.Drawing.Point(69, 36)
        Me.txtXScaleMaxG.Name = "txtXScaleMaxG"
        Me.txtXScaleMaxG.Size = New System.Drawing.Size(100, 19)
        Me.txtXScaleMaxG.TabIndex = 1
        '
        'lblXScaleMinTitleG
        '
        Me.lblXScaleMinTitleG.AutoSize = True
        Me.lblXScaleMinTitleG.Location = New System.Drawing.Point(8, 60)
        Me.lblXScaleMinTitleG.Name = "lblXScaleMinTitleG"
        Me.lblXScaleMinTitleG.Size = New System.Drawing.Size(41, 12)
        Me.lblXScaleMinTitleG.TabIndex = 133
        Me.lblXScaleMinTitleG.Text = "最小値"
        '
        'lblXScaleMaxTitleG
        '
        Me.lblXScaleMaxTitleG.AutoSize = True
        Me.lblXScaleMaxTitleG.Location = New System.Drawing.Point(8, 40)
        Me.lblXScaleMaxTitleG.Name = "lblXScaleMaxTitleG"
        Me.lblXScaleMaxTitleG.Size = New System.Drawing.Size(41, 12)
        Me.lblXScaleMaxTitleG.TabIndex = 132
        Me.lblXScaleMaxTitleG.Text = "最大値"
        '
        'chbXGridG
        '
        Me.chbXGridG.AutoSize = True
        Me.chbXGridG.Location = New System.Drawing.Point(28, 16)
        Me.chbXGridG.Name = "chbXGridG"
        Me.chbXGridG.Size = New System.Drawing.Size(56, 16)
        Me.chbXGridG.TabIndex = 0
        Me.chbXGridG.Text = "グリッド"
        Me.chbXGridG.UseVisualStyleBackColor = True
        '
        'grpY
        '
        Me.grpY.Controls.Add(Me.pnlY)
        Me.grpY.Location = New System.Drawing.Point(17, 249)
        Me.grpY.Name = "grpY"
        Me.grpY.Size = New System.Drawing.Size(576, 220)
        Me.grpY.TabIndex = 2
        Me.grpY.TabStop = False
        Me.grpY.Text = "GroupBox2"
        '
        'pnlY
        '
        Me.pnlY.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlY.Controls.Add(Me.txtInput)
        Me.pnlY.Controls.Add(Me.uMyGrid)
        Me.pnlY.Location = New System.Drawing.Point(24, 36)
        Me.pnlY.Name = "pnlY"
        Me.pnlY.Size = New System.Drawing.Size(518, 157)
        Me.pnlY.TabIndex = 0
        '
        'txtInput
        '
        Me.txtInput.Location = New System.Drawing.Point(219, 67)
        Me.txtInput.Name = "txtInput"
        Me.txtInput.Size = New System.Drawing.Size(77, 19)
        Me.txtInput.TabIndex = 1
        '
        'uMyGrid
        '
        Me.uMyGrid.blnEnabled = True
        Me.uMyGrid.blnHScrollBar = True
        Me.uMyGrid.blnVScrollBar = True
        Me.uMyGrid.cDataColumnConds = clsColumnCondCollection1
        Me.uMyGrid.cDataItems = Nothing
        Me.uMyGrid.cHeaderColumnConds = clsColumnCondCollection2
        Me.uMyGrid.cHeaderItems = Nothing
        Me.uMyGrid.Location = New System.Drawing.Point(30, 28)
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
        Me.uMyGrid.Size = New System.Drawing.Size(453, 103)
        Me.uMyGrid.TabIndex = 0
        Me.uMyGrid.tDataBackBaseColor = System.Drawing.SystemColors.Window
        Me.uMyGrid.tDataForeBaseColor = System.Drawing.SystemColors.WindowText
        Me.uMyGrid.tDataGridColor = System.Drawing.SystemColors.ControlLight
        Me.uMyGrid.tDataSelectedColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(513, 514)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 24)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(429, 514)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(80, 24)
        Me.btnOk.TabIndex = 3
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'frmGraphTYCond
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(665, 568)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.grpY)
        Me.Controls.Add(Me.grpX)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmGraphTYCond"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmGraphTYCond"
        Me.grpX.ResumeLayout(False)
        Me.grpXM.ResumeLayout(False)
        Me.grpXM.PerformLayout()
        Me.grpXScaleM.ResumeLayout(False)
        Me.grpXScaleM.PerformLayout()
        Me.grpXG.ResumeLayout(False)
        Me.grpXG.PerformLayout()
        Me.grpXScaleG.ResumeLayout(False)
        Me.grpXScaleG.PerformLayout()
        Me.grpY.ResumeLayout(False)
        Me.pnlY.ResumeLayout(False)
        Me.pnlY.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents grpX As System.Windows.Forms.GroupBox
    Friend WithEvents grpY As System.Windows.Forms.GroupBox
    Friend WithEvents pnlY As System.Windows.Forms.Panel
    Friend WithEvents uMyGrid As MyGrid.uctlMyGrid
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents txtInput As System.Windows.Forms.TextBox
    Friend WithEvents grpXM As System.Windows.Forms.GroupBox
    Friend WithEvents grpXG As System.Windows.Forms.GroupBox
    Friend WithEvents chbXGridG As System.Windows.Forms.CheckBox
    Friend WithEvents chbXGridM As System.Windows.Forms.CheckBox
    Friend WithEvents grpXScaleG As System.Windows.Forms.GroupBox
    Friend WithEvents grpXScaleM As System.Windows.Forms.GroupBox
    Friend WithEvents lblXUnitScaleSpanG As System.Windows.Forms.Label
    Friend WithEvents cboXScaleDivM As System.Windows.Forms.ComboBox
    Friend WithEvents lblXScaleDivTitleM As System.Windows.Forms.Label
    Friend WithEvents txtXScaleSpanM As System.Windows.Forms.TextBox
    Friend WithEvents lblXScaleSpanTitleM As System.Windows.Forms.Label
    Friend WithEvents lblXUnitScaleMinG As System.Windows.Forms.Label
    Friend WithEvents lblXUnitScaleMaxG As System.Windows.Forms.Label
    Friend WithEvents cboXScaleDivG As System.Windows.Forms.ComboBox
    Friend WithEvents txtXScaleMinG As System.Windows.Forms.TextBox
    Friend WithEvents chbXScaleAutoG As System.Windows.Forms.CheckBox
    Friend WithEvents lblXScaleDivTitleG As System.Windows.Forms.Label
    Friend WithEvents txtXScaleMaxG As System.Windows.Forms.TextBox
    Friend WithEvents lblXScaleMinTitleG As System.Windows.Forms.Label
    Friend WithEvents lblXScaleMaxTitleG As System.Windows.Forms.Label
    Friend WithEvents lblXScaleMComment As System.Windows.Forms.Label
End Class
