<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMeasCond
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
        Me.components = New System.ComponentModel.Container
        Dim clsColumnCondCollection1 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection
        Dim clsColumnCondCollection2 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection
        Dim clsColumnCondCollection3 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection
        Dim clsColumnCondCollection4 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpComment = New System.Windows.Forms.GroupBox
        Me.lblComment2 = New System.Windows.Forms.Label
        Me.lblComment1 = New System.Windows.Forms.Label
        Me.grpMeas = New System.Windows.Forms.GroupBox
        Me.grpFreeRun = New System.Windows.Forms.GroupBox
        Me.lblFreeRunMeasTime = New System.Windows.Forms.Label
        Me.cboFreeRunMemory = New System.Windows.Forms.ComboBox
        Me.lblFreeRunMemoryUnit = New System.Windows.Forms.Label
        Me.lblFreeRunMemoryTitle = New System.Windows.Forms.Label
        Me.uSampleClock = New uctlTextboxUpDown
        Me.lblMeasTime = New System.Windows.Forms.Label
        Me.lblPreMemoryUnit = New System.Windows.Forms.Label
        Me.txtPreMemory = New System.Windows.Forms.TextBox
        Me.lblPreMemoryTitle = New System.Windows.Forms.Label
        Me.lblMemoryUnit = New System.Windows.Forms.Label
        Me.txtMemory = New System.Windows.Forms.TextBox
        Me.lblMemoryTitle = New System.Windows.Forms.Label
        Me.lblSampleClockUnit = New System.Windows.Forms.Label
        Me.lblSampleClockTitle = New System.Windows.Forms.Label
        Me.grpCh = New System.Windows.Forms.GroupBox
        Me.tabCh = New System.Windows.Forms.TabControl
        Me.tabChPage1 = New System.Windows.Forms.TabPage
        Me.pnlCh = New System.Windows.Forms.Panel
        Me.txtInput_Ch = New System.Windows.Forms.TextBox
        Me.uMyGrid_Ch = New MyGrid.uctlMyGrid
        Me.tabChPage2 = New System.Windows.Forms.TabPage
        Me.pnlChOut = New System.Windows.Forms.Panel
        Me.txtInput_ChOut = New System.Windows.Forms.TextBox
        Me.uMyGrid_ChOut = New MyGrid.uctlMyGrid
        Me.grpComment.SuspendLayout()
        Me.grpMeas.SuspendLayout()
        Me.grpFreeRun.SuspendLayout()
        Me.grpCh.SuspendLayout()
        Me.tabCh.SuspendLayout()
        Me.tabChPage1.SuspendLayout()
        Me.pnlCh.SuspendLayout()
        Me.tabChPage2.SuspendLayout()
        Me.pnlChOut.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(630, 490)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 24)
        Me.btnCancel.TabIndex = 0
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(546, 490)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(80, 24)
        Me.btnOk.TabIndex = 4
        Me.btnOk.Text = "Ok"
        Me.btnOk.UseVisualStyleBackColor = True
        '
        'grpComment
        '
        Me.grpComment.Controls.Add(Me.lblComment2)
        Me.grpComment.Controls.Add(Me.lblComment1)
        Me.grpComment.Location = New System.Drawing.Point(12, 426)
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
        'grpMeas
        '
        Me.grpMeas.Controls.Add(Me.grpFreeRun)
        Me.grpMeas.Controls.Add(Me.uSampleClock)
        Me.grpMeas.Controls.Add(Me.lblMeasTime)
        Me.grpMeas.Controls.Add(Me.lblPreMemoryUnit)
        Me.grpMeas.Controls.Add(Me.txtPreMemory)
        Me.grpMeas.Controls.Add(Me.lblPreMemoryTitle)
        Me.grpMeas.Controls.Add(Me.lblMemoryUnit)
        Me.grpMeas.Controls.Add(Me.txtMemory)
        Me.grpMeas.Controls.Add(Me.lblMemoryTitle)
        Me.grpMeas.Controls.Add(Me.lblSampleClockUnit)
        Me.grpMeas.Controls.Add(Me.lblSampleClockTitle)
        Me.grpMeas.Location = New System.Drawing.Point(12, 10)
        Me.grpMeas.Name = "grpMeas"
        Me.grpMeas.Size = New System.Drawing.Size(710, 109)
        Me.grpMeas.TabIndex = 1
        Me.grpMeas.TabStop = False
        Me.grpMeas.Text = "GroupBox1"
        '
        'grpFreeRun
        '
        Me.grpFreeRun.Controls.Add(Me.lblFreeRunMeasTime)
        Me.grpFreeRun.Controls.Add(Me.cboFreeRunMemory)
        Me.grpFreeRun.Controls.Add(Me.lblFreeRunMemoryUnit)
        Me.grpFreeRun.Controls.Add(Me.lblFreeRunMemoryTitle)
        Me.grpFreeRun.Location = New System.Drawing.Point(401, 22)
        Me.grpFreeRun.Name = "grpFreeRun"
        Me.grpFreeRun.Size = New System.Drawing.Size(300, 67)
        Me.grpFreeRun.TabIndex = 3
        Me.grpFreeRun.TabStop = False
        Me.grpFreeRun.Text = "GroupBox1"
        '
        'lblFreeRunMeasTime
        '
        Me.lblFreeRunMeasTime.AutoSize = True
        Me.lblFreeRunMeasTime.Location = New System.Drawing.Point(16, 44)
        Me.lblFreeRunMeasTime.Name = "lblFreeRunMeasTime"
        Me.lblFreeRunMeasTime.Size = New System.Drawing.Size(38, 12)
        Me.lblFreeRunMeasTime.TabIndex = 43
        Me.lblFreeRunMeasTime.Text = "Label5"
        '
        'cboFreeRunMemory
        '
        Me.cboFreeRunMemory.FormattingEnabled = True
        Me.cboFreeRunMemory.Location = New System.Drawing.Point(112, 16)
        Me.cboFreeRunMemory.Name = "cboFreeRunMemory"
        Me.cboFreeRunMemory.Size = New System.Drawing.Size(100, 20)
        Me.cboFreeRunMemory.TabIndex = 0
        '
        'lblFreeRunMemoryUnit
        '
        Me.lblFreeRunMemoryUnit.AutoSize = True
        Me.lblFreeRunMemoryUnit.Location = New System.Drawing.Point(236, 20)
        Me.lblFreeRunMemoryUnit.Name = "lblFreeRunMemoryUnit"
        Me.lblFreeRunMemoryUnit.Size = New System.Drawing.Size(38, 12)
        Me.lblFreeRunMemoryUnit.TabIndex = 41
        Me.lblFreeRunMemoryUnit.Text = "Label1"
        '
        'lblFreeRunMemoryTitle
        '
        Me.lblFreeRunMemoryTitle.AutoSize = True
        Me.lblFreeRunMemoryTitle.Location = New System.Drawing.Point(16, 20)
        Me.lblFreeRunMemoryTitle.Name = "lblFreeRunMemoryTitle"
        Me.lblFreeRunMemoryTitle.Size = New System.Drawing.Size(45, 12)
        Me.lblFreeRunMemoryTitle.TabIndex = 40
        Me.lblFreeRunMemoryTitle.Text = "Memory"
        '
        'uSampleClock
        '
        Me.uSampleClock.Location = New System.Drawing.Point(112, 15)
        Me.uSampleClock.Name = "uSampleClock"
        Me.uSampleClock.Size = New System.Drawing.Size(118, 19)
        Me.uSampleClock.sText = "1"
        Me.uSampleClock.TabIndex = 0
        Me.uSampleClock.tPoint_TextBox = New System.Drawing.Point(0, 0)
        Me.uSampleClock.tSize_TextBox = New System.Drawing.Size(100, 19)
        '
        'lblMeasTime
        '
        Me.lblMeasTime.AutoSize = True
        Me.lblMeasTime.Location = New System.Drawing.Point(302, 48)
        Me.lblMeasTime.Name = "lblMeasTime"
        Me.lblMeasTime.Size = New System.Drawing.Size(38, 12)
        Me.lblMeasTime.TabIndex = 42
        Me.lblMeasTime.Text = "Label5"
        '
        'lblPreMemoryUnit
        '
        Me.lblPreMemoryUnit.AutoSize = True
        Me.lblPreMemoryUnit.Location = New System.Drawing.Point(236, 74)
        Me.lblPreMemoryUnit.Name = "lblPreMemoryUnit"
        Me.lblPreMemoryUnit.Size = New System.Drawing.Size(38, 12)
        Me.lblPreMemoryUnit.TabIndex = 41
        Me.lblPreMemoryUnit.Text = "Label1"
        '
        'txtPreMemory
        '
        Me.txtPreMemory.Location = New System.Drawing.Point(112, 70)
        Me.txtPreMemory.Name = "txtPreMemory"
        Me.txtPreMemory.Size = New System.Drawing.Size(100, 19)
        Me.txtPreMemory.TabIndex = 2
        '
        'lblPreMemoryTitle
        '
        Me.lblPreMemoryTitle.AutoSize = True
        Me.lblPreMemoryTitle.Location = New System.Drawing.Point(16, 73)
        Me.lblPreMemoryTitle.Name = "lblPreMemoryTitle"
        Me.lblPreMemoryTitle.Size = New System.Drawing.Size(38, 12)
        Me.lblPreMemoryTitle.TabIndex = 39
        Me.lblPreMemoryTitle.Text = "Label1"
        '
        'lblMemoryUnit
        '
        Me.lblMemoryUnit.AutoSize = True
        Me.lblMemoryUnit.Location = New System.Drawing.Point(236, 49)
        Me.lblMemoryUnit.Name = "lblMemoryUnit"
        Me.lblMemoryUnit.Size = New System.Drawing.Size(38, 12)
        Me.lblMemoryUnit.TabIndex = 38
        Me.lblMemoryUnit.Text = "Label1"
        '
        'txtMemory
        '
        Me.txtMemory.Location = New System.Drawing.Point(112, 45)
        Me.txtMemory.Name = "txtMemory"
        Me.txtMemory.Size = New System.Drawing.Size(100, 19)
        Me.txtMemory.TabIndex = 1
        '
        'lblMemoryTitle
        '
        Me.lblMemoryTitle.AutoSize = True
        Me.lblMemoryTitle.Location = New System.Drawing.Point(16, 48)
        Me.lblMemoryTitle.Name = "lblMemoryTitle"
        Me.lblMemoryTitle.Size = New System.Drawing.Size(45, 12)
        Me.lblMemoryTitle.TabIndex = 36
        Me.lblMemoryTitle.Text = "Memory"
        '
        'lblSampleClockUnit
        '
        Me.lblSampleClockUnit.AutoSize = True
        Me.lblSampleClockUnit.Location = New System.Drawing.Point(236, 24)
        Me.lblSampleClockUnit.Name = "lblSampleClockUnit"
        Me.lblSampleClockUnit.Size = New System.Drawing.Size(42, 12)
        Me.lblSampleClockUnit.TabIndex = 35
        Me.lblSampleClockUnit.Text = "(msec.)"
        '
        'lblSampleClockTitle
        '
        Me.lblSampleClockTitle.AutoSize = True
        Me.lblSampleClockTitle.Location = New System.Drawing.Point(16, 23)
        Me.lblSampleClockTitle.Name = "lblSampleClockTitle"
        Me.lblSampleClockTitle.Size = New System.Drawing.Size(90, 12)
        Me.lblSampleClockTitle.TabIndex = 33
        Me.lblSampleClockTitle.Text = "サンプリングクロック"
        '
        'grpCh
        '
        Me.grpCh.Controls.Add(Me.tabCh)
        Me.grpCh.Location = New System.Drawing.Point(15, 142)
        Me.grpCh.Name = "grpCh"
        Me.grpCh.Size = New System.Drawing.Size(578, 269)
        Me.grpCh.TabIndex = 2
        Me.grpCh.TabStop = False
        Me.grpCh.Text = "GroupBox1"
        '
        'tabCh
        '
        Me.tabCh.Controls.Add(Me.tabChPage1)
        Me.tabCh.Controls.Add(Me.tabChPage2)
        Me.tabCh.Location = New System.Drawing.Point(16, 28)
        Me.tabCh.Name = "tabCh"
        Me.tabCh.SelectedIndex = 0
        Me.tabCh.Size = New System.Drawing.Size(393, 212)
        Me.tabCh.TabIndex = 1
        '
        'tabChPage1
        '
        Me.tabChPage1.Controls.Add(Me.pnlCh)
        Me.tabChPage1.Location = New System.Drawing.Point(4, 21)
        Me.tabChPage1.Name = "tabChPage1"
        Me.tabChPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.tabChPage1.Size = New System.Drawing.Size(385, 187)
        Me.tabChPage1.TabIndex = 0
        Me.tabChPage1.Text = "TabPage1"
        Me.tabChPage1.UseVisualStyleBackColor = True
        '
        'pnlCh
        '
        Me.pnlCh.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlCh.Controls.Add(Me.txtInput_Ch)
        Me.pnlCh.Controls.Add(Me.uMyGrid_Ch)
        Me.pnlCh.Location = New System.Drawing.Point(23, 18)
        Me.pnlCh.Name = "pnlCh"
        Me.pnlCh.Size = New System.Drawing.Size(502, 202)
        Me.pnlCh.TabIndex = 0
        '
        'txtInput_Ch
        '
        Me.txtInput_Ch.Location = New System.Drawing.Point(200, 110)
        Me.txtInput_Ch.Name = "txtInputCh"
        Me.txtInput_Ch.Size = New System.Drawing.Size(77, 19)
        Me.txtInput_Ch.TabIndex = 1
        '
        'uMyGrid_Ch
        '
        Me.uMyGrid_Ch.blnEnabled = True
        Me.uMyGrid_Ch.blnHScrollBar = True
        Me.uMyGrid_Ch.blnVScrollBar = True
        Me.uMyGrid_Ch.cDataColumnConds = clsColumnCondCollection1
        Me.uMyGrid_Ch.cDataItems = Nothing
        Me.uMyGrid_Ch.cHeaderColumnConds = clsColumnCondCollection2
        Me.uMyGrid_Ch.cHeaderItems = Nothing
        Me.uMyGrid_Ch.Location = New System.Drawing.Point(63, 28)
        Me.uMyGrid_Ch.Name = "uMyGrid_Ch"
        Me.uMyGrid_Ch.nCol = -1
        Me.uMyGrid_Ch.nColSel = -1
        Me.uMyGrid_Ch.nDataNumOfCol = 2
        Me.uMyGrid_Ch.nFixedNumOfRow = 2
        Me.uMyGrid_Ch.nHeaderNumOfCol = 1
        Me.uMyGrid_Ch.nNumOfRow = 2
        Me.uMyGrid_Ch.nRow = -1
        Me.uMyGrid_Ch.nRowHeight = 20
        Me.uMyGrid_Ch.nRowSel = -1
        Me.uMyGrid_Ch.Size = New System.Drawing.Size(271, 140)
        Me.uMyGrid_Ch.TabIndex = 0
        Me.uMyGrid_Ch.tDataBackBaseColor = System.Drawing.SystemColors.Window
        Me.uMyGrid_Ch.tDataForeBaseColor = System.Drawing.SystemColors.WindowText
        Me.uMyGrid_Ch.tDataGridColor = System.Drawing.SystemColors.ControlLight
        Me.uMyGrid_Ch.tDataSelectedColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        '
        'tabChPage2
        '
        Me.tabChPage2.Controls.Add(Me.pnlChOut)
        Me.tabChPage2.Location = New System.Drawing.Point(4, 21)
        Me.tabChPage2.Name = "tabChPage2"
        Me.tabChPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.tabChPage2.Size = New System.Drawing.Size(385, 187)
        Me.tabChPage2.TabIndex = 1
        Me.tabChPage2.Text = "TabPage2"
        Me.tabChPage2.UseVisualStyleBackColor = True
        '
        'pnlChOut
        '
        Me.pnlChOut.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlChOut.Controls.Add(Me.txtInput_ChOut)
        Me.pnlChOut.Controls.Add(Me.uMyGrid_ChOut)
        Me.pnlChOut.Location = New System.Drawing.Point(50, 18)
        Me.pnlChOut.Name = "pnlChOut"
        Me.pnlChOut.Size = New System.Drawing.Size(502, 202)
        Me.pnlChOut.TabIndex = 1
        '
        'txtInput_ChOut
        '
        Me.txtInput_ChOut.Location = New System.Drawing.Point(128, 53)
        Me.txtInput_ChOut.Name = "txtInputChOut"
        Me.txtInput_ChOut.Size = New System.Drawing.Size(77, 19)
        Me.txtInput_ChOut.TabIndex = 1
        '
        'uMyGrid_ChOut
        '
        Me.uMyGrid_ChOut.blnEnabled = True
        Me.uMyGrid_ChOut.blnHScrollBar = True
        Me.uMyGrid_ChOut.blnVScrollBar = True
        Me.uMyGrid_ChOut.cDataColumnConds = clsColumnCondCollection3
        Me.uMyGrid_ChOut.cDataItems = Nothing
        Me.uMyGrid_ChOut.cHeaderColumnConds = clsColumnCondCollection4
        Me.uMyGrid_ChOut.cHeaderItems = Nothing
        Me.uMyGrid_ChOut.Location = New System.Drawing.Point(63, 28)
        Me.uMyGrid_ChOut.Name = "uMyGrid_ChOut"
        Me.uMyGrid_ChOut.nCol = -1
        Me.uMyGrid_ChOut.nColSel = -1
        Me.uMyGrid_ChOut.nDataNumOfCol = 2
        Me.uMyGrid_ChOut.nFixedNumOfRow = 2
        Me.uMyGrid_ChOut.nHeaderNumOfCol = 1
        Me.uMyGrid_ChOut.nNumOfRow = 2
        Me.uMyGrid_ChOut.nRow = -1
        Me.uMyGrid_ChOut.nRowHeight = 20
        Me.uMyGrid_ChOut.nRowSel = -1
        Me.uMyGrid_ChOut.Size = New System.Drawing.Size(271, 140)
        Me.uMyGrid_ChOut.TabIndex = 0
        Me.uMyGrid_ChOut.tDataBackBaseColor = System.Drawing.SystemColors.Window
        Me.uMyGrid_ChOut.tDataForeBaseColor = System.Drawing.SystemColors.WindowText
        Me.uMyGrid_ChOut.tDataGridColor = System.Drawing.SystemColors.ControlLight
        Me.uMyGrid_ChOut.tDataSelectedColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        '
        'frmMeasCond
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(852, 546)
        Me.Controls.Add(Me.grpCh)
        Me.Controls.Add(Me.grpMeas)
        Me.Controls.Add(Me.grpComment)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOk)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMeasCond"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmMeasCond"
        Me.grpComment.ResumeLayout(False)
        Me.grpMeas.ResumeLayout(False)
        Me.grpMeas.PerformLayout()
        Me.grpFreeRun.ResumeLayout(False)
        Me.grpFreeRun.PerformLayout()
        Me.grpCh.ResumeLayout(False)
        Me.tabCh.ResumeLayout(False)
        Me.tabChPage1.ResumeLayout(False)
        Me.pnlCh.ResumeLayout(False)
        Me.pnlCh.PerformLayout()
        Me.tabChPage2.ResumeLayout(False)
        Me.pnlChOut.ResumeLayout(False)
        Me.pnlChOut.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents grpComment As System.Windows.Forms.GroupBox
    Friend WithEvents lblComment2 As System.Windows.Forms.Label
    Friend WithEvents lblComment1 As System.Windows.Forms.Label
    Friend WithEvents grpMeas As System.Windows.Forms.GroupBox
    Friend WithEvents lblMeasTime As System.Windows.Forms.Label
    Friend WithEvents lblPreMemoryUnit As System.Windows.Forms.Label
    Friend WithEvents txtPreMemory As System.Windows.Forms.TextBox
    Friend WithEvents lblPreMemoryTitle As System.Windows.Forms.Label
    Friend WithEvents lblMemoryUnit As System.Windows.Forms.Label
    Friend WithEvents txtMemory As System.Windows.Forms.TextBox
    Friend WithEvents lblMemoryTitle As System.Windows.Forms.Label
    Friend WithEvents lblSampleClockUnit As System.Windows.Forms.Label
    Friend WithEvents lblSampleClockTitle As System.Windows.Forms.Label
    Friend WithEvents grpCh As System.Windows.Forms.GroupBox
    Friend WithEvents pnlCh As System.Windows.Forms.Panel
    Friend WithEvents txtInput_Ch As System.Windows.Forms.TextBox
    Friend WithEvents uMyGrid_Ch As MyGrid.uctlMyGrid
    Friend WithEvents uSampleClock As uctlTextboxUpDown
    Friend WithEvents grpFreeRun As System.Windows.Forms.GroupBox
    Friend WithEvents lblFreeRunMemoryUnit As System.Windows.Forms.Label
    Friend WithEvents lblFreeRunMemoryTitle As System.Windows.Forms.Label
    Friend WithEvents cboFreeRunMemory As System.Windows.Forms.ComboBox
    Friend WithEvents lblFreeRunMeasTime As System.Windows.Forms.Label
    Friend WithEvents tabCh As System.Windows.Forms.TabControl
    Friend WithEvents tabChPage1 As System.Windows.Forms.TabPage
    Friend WithEvents tabChPage2 As System.Windows.Forms.TabPage
    Friend WithEvents pnlChOut As System.Windows.Forms.Panel
    Friend WithEvents txtInput_ChOut As System.Windows.Forms.TextBox
    Friend WithEvents uMyGrid_ChOut As MyGrid.uctlMyGrid
End Class
