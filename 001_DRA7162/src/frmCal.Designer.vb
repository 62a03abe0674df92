<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCal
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
        Me.components = New System.ComponentModel.Container()
        Dim cdataColumnConds1 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection()
        Dim cHeaderColumnConds1 As MyGrid.clsColumnCondCollection = New MyGrid.clsColumnCondCollection()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.grpComment = New System.Windows.Forms.GroupBox()
        Me.lblComment2 = New System.Windows.Forms.Label()
        Me.lblComment1 = New System.Windows.Forms.Label()
        Me.pnlBase = New System.Windows.Forms.Panel()
        Me.txtInput = New System.Windows.Forms.TextBox()
        Me.uMyGrid = New MyGrid.uctlMyGrid()
        Me.grpCal = New System.Windows.Forms.GroupBox()
        Me.btnCalP = New System.Windows.Forms.Button()
        Me.btnCalZero = New System.Windows.Forms.Button()
        Me.btnCalN = New System.Windows.Forms.Button()
        Me.btnCalOff = New System.Windows.Forms.Button()
        Me.grpComment.SuspendLayout()
        Me.pnlBase.SuspendLayout()
        Me.grpCal.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(630, 490)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(80, 24)
        Me.btnClose.TabIndex = 0
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'grpComment
        '
        Me.grpComment.Controls.Add(Me.lblComment2)
        Me.grpComment.Controls.Add(Me.lblComment1)
        Me.grpComment.Location = New System.Drawing.Point(285, 426)
        Me.grpComment.Name = "grpComment"
        Me.grpComment.Size = New System.Drawing.Size(425, 58)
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
        'pnlBase
        '
        Me.pnlBase.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlBase.Controls.Add(Me.txtInput)
        Me.pnlBase.Controls.Add(Me.uMyGrid)
        Me.pnlBase.Location = New System.Drawing.Point(12, 12)
        Me.pnlBase.Name = "pnlBase"
        Me.pnlBase.Size = New System.Drawing.Size(502, 202)
        Me.pnlBase.TabIndex = 1
        '
        'txtInput
        '
        Me.txtInput.Location = New System.Drawing.Point(393, 149)
        Me.txtInput.Name = "txtInput"
        Me.txtInput.Size = New System.Drawing.Size(77, 19)
        Me.txtInput.TabIndex = 1
        '
        'uMyGrid
        '
        Me.uMyGrid.blnEnabled = True
        Me.uMyGrid.blnHScrollBar = True
        Me.uMyGrid.blnVScrollBar = True
        Me.uMyGrid.cDataColumnConds = cdataColumnConds1
        Me.uMyGrid.cDataItems = Nothing
        Me.uMyGrid.cHeaderColumnConds = cHeaderColumnConds1
        Me.uMyGrid.cHeaderItems = Nothing
        Me.uMyGrid.Location = New System.Drawing.Point(63, 28)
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
        Me.uMyGrid.Size = New System.Drawing.Size(271, 140)
        Me.uMyGrid.TabIndex = 0
        Me.uMyGrid.tDataBackBaseColor = System.Drawing.SystemColors.Window
        Me.uMyGrid.tDataForeBaseColor = System.Drawing.SystemColors.WindowText
        Me.uMyGrid.tDataGridColor = System.Drawing.SystemColors.ControlLight
        Me.uMyGrid.tDataSelectedColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(49, Byte), Integer), CType(CType(106, Byte), Integer), CType(CType(197, Byte), Integer))
        '
        'grpCal
        '
        Me.grpCal.Controls.Add(Me.btnCalOff)
        Me.grpCal.Controls.Add(Me.btnCalP)
        Me.grpCal.Controls.Add(Me.btnCalZero)
        Me.grpCal.Controls.Add(Me.btnCalN)
        Me.grpCal.Location = New System.Drawing.Point(2, 426)
        Me.grpCal.Name = "grpCal"
        Me.grpCal.Size = New System.Drawing.Size(260, 58)
        Me.grpCal.TabIndex = 2
        Me.grpCal.TabStop = False
        Me.grpCal.Text = "GroupBox1"
        '
        'btnCalP
        '
        Me.btnCalP.Location = New System.Drawing.Point(128, 16)
        Me.btnCalP.Name = "btnCalP"
        Me.btnCalP.Size = New System.Drawing.Size(52, 36)
        Me.btnCalP.TabIndex = 2
        Me.btnCalP.Text = "+Cal"
        Me.btnCalP.UseVisualStyleBackColor = True
        '
        'btnCalZero
        '
        Me.btnCalZero.Location = New System.Drawing.Point(56, 16)
        Me.btnCalZero.Name = "btnCalZero"
        Me.btnCalZero.Size = New System.Drawing.Size(72, 36)
        Me.btnCalZero.TabIndex = 1
        Me.btnCalZero.Text = "Zero"
        Me.btnCalZero.UseVisualStyleBackColor = True
        '
        'btnCalN
        '
        Me.btnCalN.Location = New System.Drawing.Point(4, 16)
        Me.btnCalN.Name = "btnCalN"
        Me.btnCalN.Size = New System.Drawing.Size(52, 36)
        Me.btnCalN.TabIndex = 0
        Me.btnCalN.Text = "-Cal"
        Me.btnCalN.UseVisualStyleBackColor = True
        '
        'btnCalOff
        '
        Me.btnCalOff.Location = New System.Drawing.Point(184, 16)
        Me.btnCalOff.Name = "btnCalOff"
        Me.btnCalOff.Size = New System.Drawing.Size(72, 36)
        Me.btnCalOff.TabIndex = 3
        Me.btnCalOff.Text = "Zero"
        Me.btnCalOff.UseVisualStyleBackColor = True
        '
        'frmCal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(722, 546)
        Me.Controls.Add(Me.grpCal)
        Me.Controls.Add(Me.pnlBase)
        Me.Controls.Add(Me.grpComment)
        Me.Controls.Add(Me.btnClose)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmCal"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmMeasCond"
        Me.grpComment.ResumeLayout(False)
        Me.pnlBase.ResumeLayout(False)
        Me.pnlBase.PerformLayout()
        Me.grpCal.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents grpComment As System.Windows.Forms.GroupBox
    Friend WithEvents lblComment2 As System.Windows.Forms.Label
    Friend WithEvents lblComment1 As System.Windows.Forms.Label
    Friend WithEvents pnlBase As System.Windows.Forms.Panel
    Friend WithEvents txtInput As System.Windows.Forms.TextBox
    Friend WithEvents uMyGrid As MyGrid.uctlMyGrid
    Friend WithEvents grpCal As System.Windows.Forms.GroupBox
    Friend WithEvents btnCalP As System.Windows.Forms.Button
    Friend WithEvents btnCalZero As System.Windows.Forms.Button
    Friend WithEvents btnCalN As System.Windows.Forms.Button
    Friend WithEvents btnCalOff As System.Windows.Forms.Button
End Class
