Imports System.Math
Imports System.Runtime.InteropServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class mdiMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' components is only created in InitializeComponent, so the Nothing check covers a form
        ' disposed before that ran. ImageList16 and ImageList32 were built with this container and
        ' are released here, not through Controls.
        If disposing AndAlso components IsNot Nothing Then
            ' The container disposes each component that was created with it. The panel, buttons
            ' and strips are not in it, and the base call below disposes them as child controls.
            components.Dispose()
        End If
        ' This runs on both paths, including when disposing is False, so the base form always gets
        ' its own cleanup.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(mdiMain))
        Me.MenuStrip = New System.Windows.Forms.MenuStrip
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
        Me.ImageList16 = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList32 = New System.Windows.Forms.ImageList(Me.components)
        Me.pnlMenuButton = New System.Windows.Forms.Panel
        Me.btnExtTrg = New System.Windows.Forms.Button
        Me.btnFreeRun = New System.Windows.Forms.Button
        Me.btnData = New System.Windows.Forms.Button
        Me.btnConnect = New System.Windows.Forms.Button
        Me.btnCheck = New System.Windows.Forms.Button
        Me.btnManual = New System.Windows.Forms.Button
        Me.btnDataTrg = New System.Windows.Forms.Button
        Me.btnMoni = New System.Windows.Forms.Button
        Me.btnBal = New System.Windows.Forms.Button
        Me.StatusStrip.SuspendLayout()
        Me.pnlMenuButton.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(1075, 24)
        Me.MenuStrip.TabIndex = 1
        Me.MenuStrip.Text = "MenuStrip"
        '
        'StatusStrip
        '
        Me.StatusStrip.AutoSize = False
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel})
        Me.StatusStrip.Location = New System.Drawing.Point(0, 487)
        Me.StatusStrip.Name = "StatusStrip"
        Me.StatusStrip.Size = New System.Drawing.Size(1075, 22)
        Me.StatusStrip.TabIndex = 2
        Me.StatusStrip.Text = "状態"
        '
        'ToolStripStatusLabel
        '
        Me.ToolStripStatusLabel.Name = "ToolStripStatusLabel"
        Me.ToolStripStatusLabel.Size = New System.Drawing.Size(29, 17)
        Me.ToolStripStatusLabel.Text = "状態"
        '
        'ImageList16
        '
        Me.ImageList16.ImageStream = CType(resources.GetObject("ImageList16.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList16.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList16.Images.SetKeyName(0, "DRA7162_16.ICO")
        Me.ImageList16.Images.SetKeyName(1, "Connect16.ICO")
        Me.ImageList16.Images.SetKeyName(2, "IOIOI_16.ico")
        Me.ImageList16.Images.SetKeyName(3, "FILES02A16.ICO")
        Me.ImageList16.Images.SetKeyName(4, "MeasCond16.ico")
        Me.ImageList16.Images.SetKeyName(5, "ReportPrint16.ico")
        Me.ImageList16.Images.SetKeyName(6, "FileConv16.ico")
        Me.ImageList16.Images.SetKeyName(7, "GraphTY16.ico")
        Me.ImageList16.Images.SetKeyName(8, "GraphTYCond.ico")
        Me.ImageList16.Images.SetKeyName(9, "View1234_16.ICO")
        Me.ImageList16.Images.SetKeyName(10, "Bal_16.ico")
        Me.ImageList16.Images.SetKeyName(11, "KEY04_16.ico")
        Me.ImageList16.Images.SetKeyName(12, "DataTrgC_16.ico")
        Me.ImageList16.Images.SetKeyName(13, "Switch16.ICO")
        Me.ImageList16.Images.SetKeyName(14, "FreeRun16.ICO")
        Me.ImageList16.Images.SetKeyName(15, "CheckB_16.ICO")
        Me.ImageList16.Images.SetKeyName(16, "Cal16.ICO")
        Me.ImageList16.Images.SetKeyName(17, "DRA7162_16.ICO")
        Me.ImageList16.Images.SetKeyName(18, "MSGBOX01.ico")
        Me.ImageList16.Images.SetKeyName(19, "ViewStop_16.ICO")
        Me.ImageList16.Images.SetKeyName(20, "CRDFLE06_16.ICO")
        '
        'ImageList32
        '
        Me.ImageList32.ImageStream = CType(resources.GetObject("ImageList32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList32.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList32.Images.SetKeyName(0, "DRA7162_32.ICO")
        Me.ImageList32.Images.SetKeyName(1, "Connect32.ICO")
        Me.ImageList32.Images.SetKeyName(2, "IOIOI_32.ico")
        Me.ImageList32.Images.SetKeyName(3, "FILES02A32.ICO")
        Me.ImageList32.Images.SetKeyName(4, "MeasCond32.ico")
        Me.ImageList32.Images.SetKeyName(5, "ReportPrint32.ico")
        Me.ImageList32.Images.SetKeyName(6, "FileConv32.ico")
        Me.ImageList32.Images.SetKeyName(7, "GraphTYCond32.ico")
        Me.ImageList32.Images.SetKeyName(8, "GraphTYCond32.ico")
        Me.ImageList32.Images.SetKeyName(9, "View1234_32.ICO")
        Me.ImageList32.Images.SetKeyName(10, "Bal_32.ico")
        Me.ImageList32.Images.SetKeyName(11, "KEY04_32.ico")
        Me.ImageList32.Images.SetKeyName(12, "DataTrgC_32.ico")
        Me.ImageList32.Images.SetKeyName(13, "Switch32.ico")
        Me.ImageList32.Images.SetKeyName(14, "FreeRun32.ICO")
        Me.ImageList32.Images.SetKeyName(15, "CheckC32.ICO")
        Me.ImageList32.Images.SetKeyName(16, "OutputCal32.ico")
        Me.ImageList32.Images.SetKeyName(17, "DRA7162_32.ICO")
        Me.ImageList32.Images.SetKeyName(18, "MSGBOX01.ico")
        Me.ImageList32.Images.SetKeyName(19, "ViewStop_32.ICO")
        Me.ImageList32.Images.SetKeyName(20, "CRDFLE06_32.ICO")
        '
        'pnlMenuButton
        '
        Me.pnlMenuButton.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pnlMenuButton.Controls.Add(Me.btnExtTrg)
        Me.pnlMenuButton.Controls.Add(Me.btnFreeRun)
        Me.pnlMenuButton.Controls.Add(Me.btnData)
        Me.pnlMenuButton.Controls.Add(Me.btnConnect)
        Me.pnlMenuButton.Controls.Add(Me.btnCheck)
        Me.pnlMenuButton.Controls.Add(Me.btnManual)
        Me.pnlMenuButton.Controls.Add(Me.btnDataTrg)
        Me.pnlMenuButton.Controls.Add(Me.btnMoni)
        Me.pnlMenuButton.Controls.Add(Me.btnBal)
        Me.pnlMenuButton.Dock = System.Windows.Forms.DockStyle.Top
        Me.pnlMenuButton.Location = New System.Drawing.Point(0, 24)
        Me.pnlMenuButton.Name = "pnlMenuButton"
        Me.pnlMenuButton.Size = New System.Drawing.Size(1075, 60)
        Me.pnlMenuButton.TabIndex = 0
        '
        'btnExtTrg
        '
        Me.btnExtTrg.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnExtTrg.Location = New System.Drawing.Point(740, 1)
        Me.btnExtTrg.Name = "btnExtTrg"
        Me.btnExtTrg.Size = New System.Drawing.Size(80, 55)
        Me.btnExtTrg.TabIndex = 8
        Me.btnExtTrg.Text = "外部"
        Me.btnExtTrg.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnExtTrg.UseVisualStyleBackColor = True
        '
        'btnFreeRun
        '
        Me.btnFreeRun.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnFreeRun.Location = New System.Drawing.Point(412, 1)
        Me.btnFreeRun.Name = "btnFreeRun"
        Me.btnFreeRun.Size = New System.Drawing.Size(80, 55)
        Me.btnFreeRun.TabIndex = 5
        Me.btnFreeRun.Text = "FDT"
        Me.btnFreeRun.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnFreeRun.UseVisualStyleBackColor = True
        '
        'btnData
        '
        Me.btnData.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnData.Location = New System.Drawing.Point(580, 1)
        Me.btnData.Name = "btnData"
        Me.btnData.Size = New System.Drawing.Size(80, 55)
        Me.btnData.TabIndex = 7
        Me.btnData.Text = "データ"
        Me.btnData.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnData.UseVisualStyleBackColor = True
        '
        'btnConnect
        '
        Me.btnConnect.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnConnect.Location = New System.Drawing.Point(4, 1)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(80, 55)
        Me.btnConnect.TabIndex = 0
        Me.btnConnect.Text = "接続"
        Me.btnConnect.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'btnCheck
        '
        Me.btnCheck.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnCheck.Location = New System.Drawing.Point(496, 1)
        Me.btnCheck.Name = "btnCheck"
        Me.btnCheck.Size = New System.Drawing.Size(80, 55)
        Me.btnCheck.TabIndex = 6
        Me.btnCheck.Text = "チェック"
        Me.btnCheck.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnCheck.UseVisualStyleBackColor = True
        '
        'btnManual
        '
        Me.btnManual.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnManual.Location = New System.Drawing.Point(252, 1)
        Me.btnManual.Name = "btnManual"
        Me.btnManual.Size = New System.Drawing.Size(80, 55)
        Me.btnManual.TabIndex = 3
        Me.btnManual.Text = "マニュアル"
        Me.btnManual.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnManual.UseVisualStyleBackColor = True
        '
        'btnDataTrg
        '
        Me.btnDataTrg.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnDataTrg.Location = New System.Drawing.Point(332, 1)
        Me.btnDataTrg.Name = "btnDataTrg"
        Me.btnDataTrg.Size = New System.Drawing.Size(80, 55)
        Me.btnDataTrg.TabIndex = 4
        Me.btnDataTrg.Text = "データトリガ"
        Me.btnDataTrg.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnDataTrg.UseVisualStyleBackColor = True
        '
        'btnMoni
        '
        Me.btnMoni.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnMoni.Location = New System.Drawing.Point(88, 1)
        Me.btnMoni.Name = "btnMoni"
        Me.btnMoni.Size = New System.Drawing.Size(80, 55)
        Me.btnMoni.TabIndex = 1
        Me.btnMoni.Text = "モニタ"
        Me.btnMoni.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnMoni.UseVisualStyleBackColor = True
        '
        'btnBal
        '
        Me.btnBal.ImageAlign = System.Drawing.ContentAlignment.TopCenter
        Me.btnBal.Location = New System.Drawing.Point(168, 1)
        Me.btnBal.Name = "btnBal"
        Me.btnBal.Size = New System.Drawing.Size(80, 55)
        Me.btnBal.TabIndex = 2
        Me.btnBal.Text = "バランス"
        Me.btnBal.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.btnBal.UseVisualStyleBackColor = True
        '
        'mdiMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1075, 509)
        Me.Controls.Add(Me.pnlMenuButton)
        Me.Controls.Add(Me.MenuStrip)
        Me.Controls.Add(Me.StatusStrip)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.IsMdiContainer = True
        Me.MainMenuStrip = Me.MenuStrip
        Me.Name = "mdiMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmMain"
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.pnlMenuButton.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' These fields are set in InitializeComponent. Because they are WithEvents, any Handles clause
    ''' attaches when a field is assigned, so putting a new control in one of them moves its
    ''' handlers to that control.
    ''' </summary>
    Friend WithEvents ToolStripStatusLabel As System.Windows.Forms.ToolStripStatusLabel
    ''' <summary>
    ''' AutoSize is off, so this strip keeps the 22-pixel height set in InitializeComponent instead
    ''' of sizing to its one label.
    ''' </summary>
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' This strip is also assigned to MainMenuStrip, so menus of MDI child windows merge into it.
    ''' InitializeComponent gives it no items, so the menu fields declared further down have to be
    ''' added to it in code.
    ''' </summary>
    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    ''' <summary>
    ''' SetKeyName only names an image slot that is already loaded from the resource stream.
    ''' Renaming a key does not change the image, and an index past 20 has no image behind it.
    ''' </summary>
    Friend WithEvents ImageList16 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Its 21 slots, indexed 0 to 20, come from a separate resource stream. In most slots the key
    ''' matches the one at the same index in ImageList16, with 32 in place of 16, but the checks and
    ''' calibration slots use different names.
    ''' </summary>
    Friend WithEvents ImageList32 As System.Windows.Forms.ImageList
    ''' <summary>
    ''' Docked to the top, this panel sits under the 24-pixel MenuStrip. It is 60 pixels high, which
    ''' holds the 55-pixel buttons placed at y 1 inside its 3D border.
    ''' </summary>
    Friend WithEvents pnlMenuButton As System.Windows.Forms.Panel
    ''' <summary>
    ''' Every button here is 80 by 55 and aligns its image to the top and its text to the bottom.
    ''' ImageAlign is set, but InitializeComponent assigns no Image, so each button shows only its
    ''' text until an image is set.
    ''' </summary>
    Friend WithEvents btnDataTrg As System.Windows.Forms.Button
    ''' <summary>
    ''' This button sits at x 88 to 168 and btnBal starts at 168, so the two touch with no gap. Most
    ''' other neighbours have a 4-pixel gap.
    ''' </summary>
    Friend WithEvents btnMoni As System.Windows.Forms.Button
    Friend WithEvents btnBal As System.Windows.Forms.Button
    ''' <summary>
    ''' TabIndex runs 0 to 8 from left to right: Connect, Moni, Bal, Manual, DataTrg, FreeRun,
    ''' Check, Data, ExtTrg.
    ''' </summary>
    Friend WithEvents btnManual As System.Windows.Forms.Button
    Friend WithEvents btnCheck As System.Windows.Forms.Button
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnData As System.Windows.Forms.Button
    Friend WithEvents btnFreeRun As System.Windows.Forms.Button
    ''' <summary>
    ''' Placed at x 740, this button leaves an 80-pixel gap after btnData, which ends at 580 + 80 =
    ''' 660. That gap is exactly one button slot.
    ''' </summary>
    Friend WithEvents btnExtTrg As System.Windows.Forms.Button

    '20130528 上詰め処理
    <DllImport("user32.dll")> _
    Private Shared Function DestroyIcon(ByVal handle As IntPtr) As Boolean

    End Function

    '言語リソースマネージャ

    ''' <summary>
    ''' This is an Integer flag rather than a Boolean, and 1 is the only value whose meaning is
    ''' given.
    ''' </summary>
    Private m_nReadDraData_InProcess As Integer             'DRAからデータを読んでいる最中かどうか 1:はい ********************(20220609 ADD)

    ''' <summary>
    ''' The designer sets the form's Text to frmMain, so this string changes the title bar only once
    ''' it is written to Text.
    ''' </summary>
    Private m_sMeText As String                         'フォームの"Text"に表示するための文字列

    ''' <summary>
    ''' These condition and environment objects start as Nothing, so code that reads them before
    ''' they are created gets a null reference.
    ''' </summary>
    Private m_cSetCond As clsSetCond                        '測定設定条件用
    Private m_cDraConds As MyDraLibrary.clsDraCondCollection     'DRA設定条件用
    Private m_cGraphTYConds As clsGraphTYCondCollection      'グラフの条件をNewするための情報
    Private m_cEnviron As clsEnviron                        'mdiEniromからの値
    Private m_cEnvironPersonal As clsEnvironPersonal        'mdiEniromからの値
    ''' <summary>
    ''' This field and m_cMeasDatas share the type MyData.clsItemCollection but are separate fields.
    ''' Filling one leaves the other unchanged.
    ''' </summary>
    Private m_cMoniDatas As MyData.clsItemCollection        'モニタデータクラスモジュールの 2007.07.18
    Private m_cMeasDatas As MyData.clsItemCollection        'モニタデータクラスモジュールの 2008.02.19

    '20120228 説明文**********************************************
    '*******************************************************************

    Private m_nNumOfMoniData As Integer

    ''' <summary>
    ''' This String stays Nothing until it is assigned, so comparing it before then compares against
    ''' Nothing.
    ''' </summary>
    Private m_sCurrentTrg As String


    ''' <summary>
    ''' These menu items are plain fields, not WithEvents, and are not created in
    ''' InitializeComponent. They stay Nothing until built in code, and their clicks can only be
    ''' wired with AddHandler, not Handles.
    ''' </summary>
    Private menuFile As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Like menuFile, every item down to menuVersion has no parent until it is created in code and
    ''' added to MenuStrip or to another item.
    ''' </summary>
    Private menuIFCond As System.Windows.Forms.ToolStripMenuItem
    Private menuFileCond As System.Windows.Forms.ToolStripMenuItem
    Private menuMeasCond As System.Windows.Forms.ToolStripMenuItem
    Private menuFileConv As System.Windows.Forms.ToolStripMenuItem
    Private menuData As System.Windows.Forms.ToolStripMenuItem
    Private menuPrintPreview As System.Windows.Forms.ToolStripMenuItem
    Private menuPrint As System.Windows.Forms.ToolStripMenuItem
    Private menuQuit As System.Windows.Forms.ToolStripMenuItem
    Private menuView As System.Windows.Forms.ToolStripMenuItem
    Private menuGraphTY As System.Windows.Forms.ToolStripMenuItem
    Private menuGraphTYCond As System.Windows.Forms.ToolStripMenuItem
    Private menuMeas As System.Windows.Forms.ToolStripMenuItem
    Private menuMoni As System.Windows.Forms.ToolStripMenuItem
    Private menuBal As System.Windows.Forms.ToolStripMenuItem
    Private menuManual As System.Windows.Forms.ToolStripMenuItem
    Private menuDataTrg As System.Windows.Forms.ToolStripMenuItem
    Private menuExtTrg As System.Windows.Forms.ToolStripMenuItem
    Private menuFreeRun As System.Windows.Forms.ToolStripMenuItem
    Private menuOther As System.Windows.Forms.ToolStripMenuItem
    Private menuCheck As System.Windows.Forms.ToolStripMenuItem
    Private menuCal As System.Windows.Forms.ToolStripMenuItem
    Private menuReadCondForFile As System.Windows.Forms.ToolStripMenuItem
    Private menuReadDataForDra As System.Windows.Forms.ToolStripMenuItem
    Private menuReadDataForFreeRunTemp As System.Windows.Forms.ToolStripMenuItem
    Private menuClearFreeRunTempFile As System.Windows.Forms.ToolStripMenuItem
    Private menuAlarmCancel As System.Windows.Forms.ToolStripMenuItem
    Private menuWindow As System.Windows.Forms.ToolStripMenuItem
    Private menuWindowCascade As System.Windows.Forms.ToolStripMenuItem
    Private menuWindowTileVerticle As System.Windows.Forms.ToolStripMenuItem
    Private menuWindowTileHorizontal As System.Windows.Forms.ToolStripMenuItem
    Private menuWindowArrangeIcons As System.Windows.Forms.ToolStripMenuItem
    Private menuWindowCloseAll As System.Windows.Forms.ToolStripMenuItem
    Private menuHelp As System.Windows.Forms.ToolStripMenuItem
    Private menuVersion As System.Windows.Forms.ToolStripMenuItem

    ''' <summary>
    ''' This is Nothing until assigned, like every other class field here.
    ''' </summary>
    Private m_cDraCtrls As MyDraLibrary.clsDraCtrlCollection

    '2007.08.02 Start ****************************
    '2008.02.07
    'グラフメニュー起動時からグラフの縦軸最大最小をリセットする機能追加
    Private m_cXAxisMoniCondInGraphTY As clsAxisCond
    '*************************************************

    Private m_nMoniOrGraph_ForGraphTY As Integer                 'モニタ中にグラフTYを起動していれば 1 、印刷プレビュー していれば 2 '20121030

    ''' <summary>
    ''' This Integer starts at 0. No other value is given a meaning where it is declared.
    ''' </summary>
    Private m_nDataTrgOnOff As Integer

    ''' <summary>
    ''' All of these path and name strings stay Nothing until they are set, so joining them into a
    ''' path before then gives an incomplete path.
    ''' </summary>
    Private m_sAppPersonalPath As String
    Private m_sAppExeName As String

    Private m_sTempPath As String
    Private m_sTempPathFDT As String
    Private m_sTempHedFDT As String

    ''' <summary>
    ''' This progress form is Nothing until it is created, and each new instance replaces the
    ''' reference held here.
    ''' </summary>
    Private m_fProgress As frmProgress                            '進行状況表示用フォーム '2012.11.21

    '2013.02.06 START ***********************************************................................
    Private m_cExtns As clsExtns
    '****************************************************************************************

    '2013.02.19 Start ***********************************************
    Private m_blnMoni_AtOpenMeasCond As Boolean                  '測定条件設定から戻ってきたモニタ中フラグ
    ''' <summary>
    ''' The four m_blnMoni_AtOpen flags are independent and each starts False. Setting one for one
    ''' screen does not record anything for the others.
    ''' </summary>
    Private m_blnMoni_AtOpenBalance As Boolean                   '測定条件設定から戻ってきたモニタ中フラグ
    Private m_blnMoni_AtOpenCheck As Boolean                     'ch		4/9 既存の機能でTKUを追加’20130925
    Private m_blnMoni_AtOpenCal As Boolean                       'ch		5/22
    '****************************************************************

    '2014.10.05 複数画面処理 Add Start ******************************************************
    Private m_nGraphTYCount As Integer                           'グラフTYが起動されている数 '2014.09.09 Add
    '************************************************************************************

    '2013.06.21 START ******************************
    Private m_blnMoni_AtOpenGraphTYCond As Boolean                        'グラフの条件設定からモニタ中に戻ってきたフラグ
    Private m_blnMoniFDT_AtOpenGraphTYCond As Boolean                        'グラフの条件設定からモニタ中に戻ってきたフラグ
    ''' <summary>
    ''' Only one frmGraphTY reference fits here, while m_nGraphTYCount can count more than one open
    ''' graph, so the other graphs are not reachable through this field.
    ''' </summary>
    Private m_fGraphTY_SetTarget As frmGraphTY                             '上の表示をさせているフォーム

    Private m_sProcessName As String                                       'プロセスのタイトル名称
    ''' <summary>
    ''' This String array is Nothing until it is dimensioned, so indexing it before then fails.
    ''' </summary>
    Private m_sProcessMsg() As String                           'スレッド各プロセスのメッセージ配列 '20140206
    Private m_nProcessCount_Connect As Integer                   'DRAユニット個数ループ用カウンター
    ''' <summary>
    ''' There is one element per unit, matching the unit loop counter m_nProcessCount_Connect.
    ''' </summary>
    Private m_cProcess_Connect() As clsProcessM_Connect          'DRAユニット個数ループ用クラスモジュール配列
    ''' <summary>
    ''' This is a jagged array: the outer array and each inner Int16 array are allocated separately.
    ''' An inner row can be Nothing even after the outer array exists.
    ''' </summary>
    Private m_shortProcess_Moni_MDT As Int16()()                 'FDTモニタ表示データ保存用配列
    ''' <summary>
    ''' This array has the same shape and element type as m_shortProcess_Moni_MDT but is stored
    ''' separately.
    ''' </summary>
    Private m_shortProcess_Moni_ARM As Int16()()                 'FDTモニタ表示データ保存用配列
    ''' <summary>
    ''' This holds Date's default value until a start time is stored, so reading it earlier gives no
    ''' real start time.
    ''' </summary>
    Private m_dateMoniStartTime As Date                                                    '測定開始ボタンのクリックされた時刻
    ''' <summary>
    ''' Two counters, for MoniValue and Moni, sit beside one process array, m_cProcess_Moni.
    ''' </summary>
    Private m_nProcessCount_MoniValue As Integer                 'スレッドのプロセス用カウンター
    Private m_nProcessCount_Moni As Integer                      'スレッドのプロセス用カウンター
    Private m_cProcess_Moni() As clsProcessM_Moni                'スレッドのプロセス用クラスモジュール配列

    Private m_sMsg_EndMeas As String
    Private m_blnEndMeasProcess_AtMoniEnd As Boolean             'モニ+タ中のプロセス終了部分か
    ''' <summary>
    ''' Each counter in this block pairs with the array that follows it. An array declared with ()
    ''' has no elements until it is ReDimmed, so it must be sized before it is indexed.
    ''' </summary>
    Private m_nProcessCount_Meas As Integer                      'モニタ状態データ収集中用プロセスカウンター
    Private m_cProcess_Meas() As clsProcessM_Meas                'モニタ状態データ収集クラスモジュール配列
    ''' <summary>
    ''' These two Integer arrays have no counter of their own and are Nothing until sized.
    ''' </summary>
    Private m_nProcess_MeasMemory() As Integer                   '測定データをあらかじめDRAメモリより読む時に使うカウンター
    Private m_nProcessCount_SetDra As Integer                    'DRAへの設定処理中プロセスカウンター
    Private m_cProcess_SetDra() As clsProcessM_SetDra            'DRAへの設定処理中クラスモジュール配列
    Private m_nProcess_MaxMemory() As Integer                    'データ消去処理用カウンター

    ''' <summary>
    ''' A Private Event can only be raised and handled inside this class.
    ''' </summary>
    Private Event evtGetDataEnd As evtGetDataEndEventHandler
    ''' <summary>
    ''' This counter pairs with m_cProcess_ReadDraData. The 1 held in m_nReadDraData_InProcess is
    ''' stored separately and is not set by this counter.
    ''' </summary>
    Private m_nProcessCount_ReadDraData As Integer                    'DRAメモリよりデータを読みこみ中カウンター
    Private m_cProcess_ReadDraData() As clsProcessM_ReadDraData       'DRAメモリよりデータを読みこみ中クラスモジュール

    '2013.06.21 END ******************************

    '2013.06.24 START *************************************
    Private m_nProcessCount_PresetReadDraData As Integer                    'DRAメモリよりデータを読みこみ前準備中カウンター
    ''' <summary>
    ''' The Preset read array is separate from m_cProcess_ReadDraData, so sizing one does not size
    ''' the other.
    ''' </summary>
    Private m_cProcess_PresetReadDraData() As clsProcessM_PresetReadDraData 'DRAメモリより読み込み前準備中クラスモジュール
    '******************************************************************

    '2013.06.08 START ******************************
    Private m_cProcess_SetDraDataFDT_OnMeasFDT As clsProcessM_SetDraDataFDT_OnMeasFDT  ' '説明枡書 20130614
    ''' <summary>
    ''' This is a single counter paired with a single clsProcessM_SetDraDataFDT_OnMeasFDT, not an
    ''' array per unit like the Connect and Moni process fields.
    ''' </summary>
    Private m_nProcessCount_SetDraDataFDT_OnMeasFDT As Integer                      'DRAへのFDTデータへの設定中カウンター

    ''' <summary>
    ''' This message and the flag after it are the FDT counterparts of m_sMsg_EndMeas and
    ''' m_blnEndMeasProcess_AtMoniEnd and are stored independently of them.
    ''' </summary>
    Private m_sMsg_EndMeasFDT As String
    Private m_blnEndMeasFDTProcess_AtMoniEnd As Boolean             'FDTでのモニタ中のプロセス終了部分処理
    ''' <summary>
    ''' This flag is separate from the four m_blnMoni_AtOpen flags and starts False.
    ''' </summary>
    Private m_blnMoni_AtMeasFDT As Boolean                       '測定条件設定から戻ってきたFDTモニタ中フラグ '20130630 Add

    Private m_nProcessCount_MeasFDT As Integer                      'モニタ状態データ収集中用プロセスカウンター
    Private m_cProcess_MeasFDT() As clsProcessM_MeasFDT                'モニタ状態データ収集クラスモジュール配列
    ''' <summary>
    ''' This counter pairs with m_cProcess_MoniFDT. m_nProcess_MoniFDT_ByteSize_NumOfCh is a third
    ''' array that has to be sized on its own.
    ''' </summary>
    Private m_nProcessCount_MoniFDT As Integer                      'モニタ状態データ収集中用プロセスカウンター
    Private m_cProcess_MoniFDT() As clsProcessM_MoniFDT                'モニタ状態データ収集クラスモジュール配列
    Private m_nProcess_MoniFDT_ByteSize_NumOfCh() As Integer           'モニタ状態データ収集時のByte数

    '******************************************************************

    '2013.06.25 START *************************************
    Private Event evtWriteData As evtWriteDataEventHandler
    ''' <summary>
    ''' This is one object, not an array, although the comment calls it a class array.
    ''' </summary>
    Private m_cProcess_SetDraDataFDT As clsProcessM_SetDraDataFDT       'FDTでの設定中クラス配列

    ''' <summary>
    ''' This counter and its array are declared apart from the other SetDra process fields, so
    ''' resetting those leaves these unchanged.
    ''' </summary>
    Private m_nProcessCount_SetDraUpperLower As Integer         'FDTModeの時draにデータを送る時
    Private m_cProcess_SetDraUpperLower() As clsProcessM_SetDraUpperLower      'FDTModeの時draにデータを送る時
    '******************************************************************

    '2013.06.21 START ******************************
    ''' <summary>
    ''' This flag is separate from m_blnMoni_AtOpenGraphTYCond and m_blnMoniFDT_AtOpenGraphTYCond.
    ''' Changing one does not clear the others.
    ''' </summary>
    Private m_blnChangeGraphCond_OnMoni As Boolean                                              'モニタ中にグラフの条件を変更したか
    ''' <summary>
    ''' As a Single this time value keeps only about 7 significant digits. At 100000, for example,
    ''' the smallest step it can hold is 2^-7, about 0.0078.
    ''' </summary>
    Private m_sngMoniBeforeTime As Single
    ''' <summary>
    ''' This scan count starts at 0 and is declared beside the byte array it is named with.
    ''' </summary>
    Private m_nNumOfScan_SetMoniValueFDT_N_ScrollMoni As Integer        '2013.10.17
    ''' <summary>
    ''' These byte arrays are Nothing until first filled, and their length is not fixed by this
    ''' declaration.
    ''' </summary>
    Private m_bytData_SetMoniValueFDT_N_ScrollMoni() As Byte            '2013.10.17
    ''' <summary>
    ''' This array is Nothing until filled, so code that reads it, such as for a left-arrow step
    ''' back, must handle the case where no earlier screen has been stored.
    ''' </summary>
    Private m_bytDataBefore() As Byte                   'グラフの左矢印を押された際に現在の表示の直前一画面分のデータの先頭を保持


    ''' <summary>
    ''' This is also a Single, so the same precision limit applies: over long runs small time steps
    ''' added to it can round away.
    ''' </summary>
    Private m_sngMoniTime_NextTop As Single                                                 '次の表示の時間の開始点を保持する必要あり
    '******************************************************************

End Class
