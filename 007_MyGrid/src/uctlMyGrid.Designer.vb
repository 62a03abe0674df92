<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class uctlMyGrid
    Inherits System.Windows.Forms.UserControl

    'UserControl はコンポーネント一覧をクリーンアップするために dispose をオーバーライドします。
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
        Me.pictHeaderFixed = New System.Windows.Forms.PictureBox
        Me.pictDataFixed = New System.Windows.Forms.PictureBox
        Me.pictHeader0 = New System.Windows.Forms.PictureBox
        Me.pictHeader1 = New System.Windows.Forms.PictureBox
        Me.pictData0 = New MyGrid.MyPictureBox
        Me.pictData1 = New MyGrid.MyPictureBox
        Me.scrlV0 = New System.Windows.Forms.VScrollBar
        Me.scrlV1 = New System.Windows.Forms.VScrollBar
        Me.scrlH = New System.Windows.Forms.HScrollBar
        Me.pnlSplit = New System.Windows.Forms.Panel
        Me.SuspendLayout()
        '
        'pnlSplit
        '
        Me.pnlSplit.Cursor = System.Windows.Forms.Cursors.HSplit
        Me.pnlSplit.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pnlSplit.Name = "pnlSplit"
        '
        'pictDataFixed
        '
        Me.pictDataFixed.BackColor = System.Drawing.SystemColors.Control
        '
        'pictHeader1, pictData1, scrlV1
        '
        Me.pictHeader1.Visible = False
        Me.pictData1.Visible = False
        Me.scrlV1.Visible = False
        '
        'uctlMyGrid
        '
        Me.BackColor = System.Drawing.SystemColors.AppWorkspace
        Me.Controls.Add(Me.pictHeaderFixed)
        Me.Controls.Add(Me.pictDataFixed)
        Me.Controls.Add(Me.pictHeader0)
        Me.Controls.Add(Me.pictHeader1)
        Me.Controls.Add(Me.pictData0)
        Me.Controls.Add(Me.pictData1)
        Me.Controls.Add(Me.scrlV0)
        Me.Controls.Add(Me.scrlV1)
        Me.Controls.Add(Me.scrlH)
        Me.Controls.Add(Me.pnlSplit)
        Me.Name = "uctlMyGrid"
        Me.Size = New System.Drawing.Size(300, 200)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents pictHeaderFixed As System.Windows.Forms.PictureBox
    Friend WithEvents pictDataFixed As System.Windows.Forms.PictureBox
    Friend WithEvents pictHeader0 As System.Windows.Forms.PictureBox
    Friend WithEvents pictHeader1 As System.Windows.Forms.PictureBox
    Friend WithEvents pictData0 As MyGrid.MyPictureBox
    Friend WithEvents pictData1 As MyGrid.MyPictureBox
    Friend WithEvents scrlV0 As System.Windows.Forms.VScrollBar
    Friend WithEvents scrlV1 As System.Windows.Forms.VScrollBar
    Friend WithEvents scrlH As System.Windows.Forms.HScrollBar
    Friend WithEvents pnlSplit As System.Windows.Forms.Panel

End Class
