''' <summary>
''' Displays a time-series chart set in an MDI child form, one chart per enabled Y axis, from a
''' graph condition object, a data collection and explanatory texts that callers assign through
''' properties before Setting runs. Setting moves the work to the UI thread, where Setting_Sub
''' builds an X-axis template for monitor or graph mode, prepares the labels and common look of the
''' graph control, titles each enabled chart and calls SetChart_Part for each chart. The control's
''' own Setting then applies everything. Double-clicks and context-menu items act only by raising
''' evtDoubleClick with a message string such as "GraphTYCond" or "DataList" for the owner to
''' handle. The context menu is rebuilt on every popup, so its items follow the current mode.
''' </summary>
Public Class frmGraphTY
    Inherits System.Windows.Forms.Form

    '''<summary>
    '''リソースマネージャ
    '''</summary>
    Private m_cLocRM As System.Resources.ResourceManager = New System.Resources.ResourceManager(Me.GetType().Assembly.GetName().Name & ".resGraphTY", Me.GetType().Assembly)

    '''<summary>
    '''モニタグラフ・グラフ区分定数
    '''</summary>
    Friend Enum eMoniOrGraph
        '''<summary>モニタグラフ</summary>
        nMoni = 0
        '''<summary>グラフ</summary>
        nGraph = 1
    End Enum

    '''<summary>
    '''モニタグラフ・グラフ区分
    '''</summary>
    Private m_nFlagMoniOrGraph As Integer

    '''<summary>
    '''グラフ個別条件
    '''</summary>
    Private m_cGraphTYCond As clsGraphTYCond

    '''<summary>
    '''データ
    '''</summary>
    Private m_cDatas As MyData.clsItemCollection

    '''<summary>
    '''アナログリレー条件
    '''</summary>
    Private m_cDraConds As MyDraLibrary.clsDraCondCollection

    '''<summary>
    '''説明文
    '''</summary>
    Private m_cExpTexts As clsExplanatoryTextCollection

    '''<summary>
    '''   X軸スケール
    '''</summary>
    '''
    Private m_cXAxis As MyGraph.clsAxisScale = New MyGraph.clsAxisScale
    '''<summary>
    '''   Y軸スケール
    '''</summary>
    Private m_cYAxis As MyGraph.clsAxisScale = New MyGraph.clsAxisScale


    '''<summary>
    '''フォームが初期化されたときに呼ばれる
    '''</summary>
    Public Sub New()

        'フォームは、フォームをサポートするために必要です。
        'フォームの初期化時に 'Windows フォーム デザイナ' で必要です。
        InitializeComponent()

        ' Monitor mode is the default until nFlagMoniOrGraph is set, and the mode is read only
        ' when Setting runs and when the context menu is built.
        m_nFlagMoniOrGraph = frmGraphTY.eMoniOrGraph.nMoni

        ' The menu is created here, but it is attached to the graph control and given its Popup
        ' handler only in the Load handler.
        m_cCMenu = New System.Windows.Forms.ContextMenu()
    End Sub

    '''<summary>
    '''グラフ個別条件プロパティ
    '''</summary>
    Public Property cGraphTYCond() As clsGraphTYCond
        Get
            cGraphTYCond = m_cGraphTYCond
        End Get
        Set(ByVal Value As clsGraphTYCond)
            m_cGraphTYCond = Value
            ' Builds the valid Y-axis conditions from the new object; Setting_Sub and
            ' SetChart_Part read cYAxisValidConds, so this condition must be assigned before
            ' Setting is called.
            m_cGraphTYCond.SetYAxisValidConds()
        End Set
    End Property

    '''<summary>
    ''' データ設定関数
    '''</summary>
    Public WriteOnly Property cDatas() As MyData.clsItemCollection
        Set(ByVal Value As MyData.clsItemCollection)
            m_cDatas = Value
            ' The collection reaches the graph control at once and again at the start of every
            ' Setting_Sub run.
            Me.uMyGraphAnyTY.cDatas = m_cDatas
        End Set
    End Property

    '''<summary>
    '''アナログリレー条件プロパティ
    '''</summary>
    Friend WriteOnly Property cDraConds() As MyDraLibrary.clsDraCondCollection
        Set(ByVal Value As MyDraLibrary.clsDraCondCollection)
            m_cDraConds = Value
        End Set
    End Property

    '''<summary>
    '''説明文プロパティ
    '''</summary>
    Friend WriteOnly Property cExpTexts() As clsExplanatoryTextCollection
        Set(ByVal Value As clsExplanatoryTextCollection)
            m_cExpTexts = Value
        End Set
    End Property

    '''<summary>
    '''モニタグラフ・グラフ区分プロパティ
    '''</summary>
    Public WriteOnly Property nFlagMoniOrGraph() As Integer
        Set(ByVal Value As Integer)
            ' Only stored; the new mode reaches the display on the next Setting call.
            m_nFlagMoniOrGraph = Value
        End Set
    End Property

    '''<summary>
    '''ダブルクリック時に呼ばれるイベント
    '''</summary>
    '''<param name="sender">イベント発生元</param>
    '''<param name="sMsg">メッセージ本文</param>
    Friend Delegate Sub evtDoubleClickEventHandler(ByVal sender As Object, ByVal sMsg As String)

    '''<summary>
    '''ダブルクリック時に呼ばれるイベント
    '''</summary>
    Friend Event evtDoubleClick As evtDoubleClickEventHandler

    '''<summary>
    '''設定関数
    '''</summary>
    '''<remarks>本関数はフォーム初期ロード、グラフ個別Undo・Redo関数から呼ばれる</remarks>
    Friend Sub Setting()
        ' When called off the UI thread, Invoke runs Setting_Sub on the form's thread and waits
        ' for it to finish, because the control properties below must be changed on that thread.
        If Me.InvokeRequired Then
            Me.Invoke(New Setting_Delegate(AddressOf Setting_Sub))
        Else
            Call Setting_Sub()
        End If

    End Sub
    Private Delegate Sub Setting_Delegate()
    ''' <summary>
    ''' m_cXAxis is filled first because SetChart_Part copies it into every chart, nNChart is set
    ''' before the charts are titled and configured, and the control's own Setting is called only
    ''' after all properties are in place.
    ''' </summary>
    Private Sub Setting_Sub()

        Me.uMyGraphAnyTY.cDatas = m_cDatas

        ' グラフステート更新
        Select Case m_nFlagMoniOrGraph
            Case frmGraphTY.eMoniOrGraph.nMoni

                ' Monitor mode always starts the X axis at 0 and divides its maximum evenly: a
                ' maximum of 60 with 6 divisions gives a grid step of 10. The working and fixed
                ' scales get the same range, so neither end moves automatically.
                Dim sngGridInterval As Single

                ' グリッド目盛間隔計算
                sngGridInterval = m_cGraphTYCond.cXAxisMoniCond.sngScaleMax / m_cGraphTYCond.cXAxisMoniCond.nScaleDiv

                With m_cXAxis
                    .cScale.sngMin = 0
                    .cScale.sngMax = m_cGraphTYCond.cXAxisMoniCond.sngScaleMax
                    .cScale.sngStep = sngGridInterval

                    .cScaleFixed.sngMin = 0
                    .cScaleFixed.sngMax = m_cGraphTYCond.cXAxisMoniCond.sngScaleMax
                    .cScaleFixed.sngStep = sngGridInterval

                    .blnMinAuto = False
                    .blnMaxAuto = False
                    .blnScroll = False
                    .nPoint = 2

                    'グリッド
                    Select Case (m_cGraphTYCond.cXAxisMoniCond.nGridOnOff)
                        ' If nGridOnOff holds neither value, blnGrid keeps whatever an earlier
                        ' Setting run left in m_cXAxis.
                        Case clsConst.eOnOff.nOff
                            .blnGrid = False
                        Case clsConst.eOnOff.nOn
                            .blnGrid = True
                    End Select

                End With

                'データクリア連動JUDGE
                Me.uMyGraphAnyTY.blnDataClearAtResize = True

            ' Graph mode takes its range and division count from cXAxisCond, and the step is (max
            ' - min) / divisions in both branches: 100 to 400 in 6 divisions gives 50.
            Case frmGraphTY.eMoniOrGraph.nGraph

                With m_cGraphTYCond.cXAxisCond
                    ' グリッド目盛間隔計算
                    Dim sngGridInterval_Auto As Single
                    If (m_cGraphTYCond.cXAxisCond.nScaleAutoOnOff = clsConst.eOnOff.nOn) Then
                        sngGridInterval_Auto = (m_cGraphTYCond.cXAxisCond.sngScaleMax - m_cGraphTYCond.cXAxisCond.sngScaleMin) / m_cGraphTYCond.cXAxisCond.nScaleDiv

                        With m_cXAxis
                            .cScale.sngMin = m_cGraphTYCond.cXAxisCond.sngScaleMin
                            .cScale.sngMax = m_cGraphTYCond.cXAxisCond.sngScaleMax
                            .cScale.sngStep = sngGridInterval_Auto

                            ' In auto mode the fixed-scale ends are set to positive infinity
                            ' instead of the configured range, which is kept only in cScale.
                            .cScaleFixed.sngMin = Single.PositiveInfinity
                            .cScaleFixed.sngMax = Single.PositiveInfinity
                            .cScaleFixed.sngStep = sngGridInterval_Auto

                            'オートの場合の最小値は、データの開始点を0とした時のみ、
                            'スクロール位置を0とする
                            If (m_cDatas.GetViewStartPoint() = 0) Then
                                ' The minimum is pinned only when the viewed data starts at point
                                ' 0, and any later start point lets the minimum follow
                                ' automatically; the maximum is always automatic in this branch.
                                .blnMinAuto = False
                            Else
                                .blnMinAuto = True
                            End If
                            .blnMaxAuto = True
                            .blnScroll = False
                            .nPoint = 2
                        End With

                    Else

                        Dim sngGridInterval_Fix As Single
                        sngGridInterval_Fix = (m_cGraphTYCond.cXAxisCond.sngScaleMax - m_cGraphTYCond.cXAxisCond.sngScaleMin) / m_cGraphTYCond.cXAxisCond.nScaleDiv

                        With m_cXAxis
                            .cScale.sngMin = m_cGraphTYCond.cXAxisCond.sngScaleMin
                            .cScale.sngMax = m_cGraphTYCond.cXAxisCond.sngScaleMax
                            .cScale.sngStep = sngGridInterval_Fix

                            ' Fixed mode writes the configured range into both cScale and
                            ' cScaleFixed, and neither end is automatic.
                            .cScaleFixed.sngMin = m_cGraphTYCond.cXAxisCond.sngScaleMin
                            .cScaleFixed.sngMax = m_cGraphTYCond.cXAxisCond.sngScaleMax
                            .cScaleFixed.sngStep = sngGridInterval_Fix

                            .blnMinAuto = False
                            .blnMaxAuto = False
                            .blnScroll = False
                            .nPoint = 2
                        End With
                    End If


                    'グリッド
                    Select Case .nGridOnOff
                        ' The grid switch comes from cXAxisCond, the object of the enclosing With
                        ' block.
                        Case clsConst.eOnOff.nOff
                            m_cXAxis.blnGrid = False
                        Case clsConst.eOnOff.nOn
                            m_cXAxis.blnGrid = True
                    End Select
                End With

                'データクリア連動JUDGE
                Me.uMyGraphAnyTY.blnDataClearAtResize = False

        End Select

        ' Six labels are registered under fixed keys. Only XLABELSUB gets a resource string and
        ' the form's font; the rest hold a single space in a shared 9-point font.
        Dim cLabel As MyGraph.clsLabel = Nothing
        Dim cLabels As New MyGraph.clsLabelCollection

        'ラベル（3種類）の指定
        Dim cTitleFont As New System.Drawing.Font("MS UI Gothic", 9, System.Drawing.FontStyle.Regular) '共通９ﾎﾟｲﾝﾄ
        'X軸タイトル
        cLabel = New MyGraph.clsLabel(" ", cTitleFont, Color.Black)
        cLabels.Add("XLABEL", cLabel)
        cLabel = Nothing

        'Y軸タイトル
        cLabel = New MyGraph.clsLabel(" ", cTitleFont, Color.Black)
        cLabels.Add("YLABEL", cLabel)
        cLabel = Nothing

        'X軸タイトル補足
        cLabel = New MyGraph.clsLabel(m_cLocRM.GetString("XLABELSUB", modMain.Global_CI), Me.Font, Color.Black) '本体に依存
        cLabels.Add("XLABELSUB", cLabel)
        cLabel = Nothing

        'Y軸タイトル補足
        cLabel = New MyGraph.clsLabel(" ", cTitleFont, Color.Black)
        cLabels.Add("YLABELSUB", cLabel)
        cLabel = Nothing

        'メモリ
        cLabel = New MyGraph.clsLabel(" ", cTitleFont, 9, Color.Black)
        cLabels.Add("MEMORI", cLabel)
        cLabel = Nothing

        '説明文ラベル
        cLabel = New MyGraph.clsLabel(" ", cTitleFont, Color.Black)
        cLabels.Add("EXPLANATORY", cLabel)
        cLabel = Nothing

        'チャート以外基本情報
        With Me.uMyGraphAnyTY
            .tGraphRectPer = New RectangleF(0, 0, 100, 100)
            ' One chart is created per valid Y-axis condition, and this count also bounds the
            ' chart loop below.
            .nNChart = m_cGraphTYCond.cYAxisValidConds.Count()

            .tBoxColor = System.Drawing.SystemColors.ControlText
            .tGridColor = System.Drawing.SystemColors.ControlText
            .tTickColor = System.Drawing.SystemColors.ControlText
            .nGridDashStyle = Drawing.Drawing2D.DashStyle.Dash
            .tPlotAreaBackColor = System.Drawing.SystemColors.Window
            .tOutAreaBackColor = System.Drawing.SystemColors.Control
            .sngHoleData = Single.PositiveInfinity

            'STOP//ALARM BACKCOLOR設定
            .tAlarmColor = Color.Magenta
            .tStopColor = Color.Red

            'ラベル表示
            .cLabels = cLabels
        End With
        cLabels = Nothing
        '各チャートの表示～非表示設定
        Dim nIndex As Integer = 0
        Dim nAxisNum As Integer
        ' Axes are numbered from 1, and each axis switched On takes the next chart index and a
        ' letter title, since &H40 plus the number is the letter's character code. With axes 1 and
        ' 3 on and 2 off, chart 0 gets "[A]" and chart 1 gets "[C]".
        For nAxisNum = 1 To m_cGraphTYCond.nNumOfGraphMax
            If m_cGraphTYCond.cYAxisConds(nAxisNum).nOnOff = clsConst.eOnOff.nOn Then
                Me.uMyGraphAnyTY.cChart(nIndex).sYTitle = "[" & Convert.ToChar(nAxisNum + &H40).ToString & "]"
                nIndex = nIndex + 1
            End If
        Next

        'グラフタイプ別プロパティ設定
        Select Case m_nFlagMoniOrGraph
            ' Mode-specific presets are applied before the start and end points and the per-chart
            ' settings.
            Case frmGraphTY.eMoniOrGraph.nMoni
                Me.uMyGraphAnyTY.SetGraphType_Moni()
            Case frmGraphTY.eMoniOrGraph.nGraph
                Me.uMyGraphAnyTY.SetGraphType_Graph()
        End Select
        ' The visible range follows whatever start and end points the data collection currently
        ' reports.
        Me.uMyGraphAnyTY.nStartPoint = m_cDatas.GetViewStartPoint() 'サンプリング周期・測定周期
        Me.uMyGraphAnyTY.nEndPoint = m_cDatas.GetViewEndPoint() 'サンプリング周期・測定周期

        '各チャートプロパティ設定
        Dim nIndexCollect As Integer
        ' Chart indexes run from 0, while SetChart_Part reads cYAxisValidConds 1-based at nIndex +
        ' 1.
        For nIndexCollect = 0 To (Me.uMyGraphAnyTY.nNChart - 1)
            Call SetChart_Part(nIndexCollect)
        Next

        ' Applies everything set above to the graph control.
        Call Me.uMyGraphAnyTY.Setting()

    End Sub
    ''' <summary>
    ''' Configures one chart from the valid Y-axis condition at position nIndex + 1. m_cYAxis is a
    ''' shared template rewritten for each chart and then passed into the chart with CopyProperties,
    ''' together with the X-axis template.
    ''' </summary>
    Private Sub SetChart_Part(ByVal nIndex As Integer)

        Dim cChart As MyGraph.clsChartTY = Me.uMyGraphAnyTY.cChart(nIndex)
        Dim cYAxisValidCondTemp As clsAxisCond = m_cGraphTYCond.cYAxisValidConds(nIndex + 1)

        With cChart
            'X軸Y軸設定
            'Y軸スケール
            Dim sngMin As Single = cYAxisValidCondTemp.sngScaleMin
            Dim sngMax As Single = cYAxisValidCondTemp.sngScaleMax
            ' Abs keeps the step positive even when the minimum exceeds the maximum: min 100, max
            ' 0 and 5 divisions give a step of 20.
            Dim sngStep As Single = System.Math.Abs(sngMax - sngMin) / cYAxisValidCondTemp.nScaleDiv

            ' Unlike the X axis, auto mode here makes both ends automatic whatever the data start
            ' point is, and the fixed-scale ends are set to positive infinity.
            If (cYAxisValidCondTemp.nScaleAutoOnOff = clsConst.eOnOff.nOn) Then

                With m_cYAxis
                    .cScale.sngMin = sngMin
                    .cScale.sngMax = sngMax
                    .cScale.sngStep = sngStep

                    .cScaleFixed.sngMin = Single.PositiveInfinity
                    .cScaleFixed.sngMax = Single.PositiveInfinity
                    .cScaleFixed.sngStep = sngStep

                    .blnMinAuto = True
                    .blnMaxAuto = True
                    .blnScroll = False
                    .nPoint = 0
                    .blnMemoriMaxMinOnly = False
                End With

            Else
                With m_cYAxis
                    .cScale.sngMin = sngMin
                    .cScale.sngMax = sngMax
                    .cScale.sngStep = sngStep

                    .cScaleFixed.sngMin = sngMin
                    .cScaleFixed.sngMax = sngMax
                    .cScaleFixed.sngStep = sngStep

                    .blnMinAuto = False
                    .blnMaxAuto = False
                    .blnScroll = False
                    .nPoint = 0
                    .blnMemoriMaxMinOnly = False
                End With
            End If

            'グリッド
            With m_cYAxis
                ' m_cYAxis is reused across charts, so a value that is neither On nor Off leaves
                ' the previous chart's grid setting in place.
                Select Case cYAxisValidCondTemp.nGridOnOff
                    Case clsConst.eOnOff.nOff
                        .blnGrid = False
                    Case clsConst.eOnOff.nOn
                        .blnGrid = True
                End Select
            End With

            ' The scale keys are written after CopyProperties, so they end up as "X" and "Y"
            ' whatever the templates held.
            .cXAxis.CopyProperties(m_cXAxis)
            .cYAxis.CopyProperties(m_cYAxis)
            .cXAxis.cScale.sKey = "X"
            .cYAxis.cScale.sKey = "Y"

            '1チャート1Point
            .nNumOfLine = 1 '本数
            ' Each chart has exactly one line, drawn in red, fed by the channel bound just below.
            .cLines.SetLine(0, Color.Red, MyGraph.eLineStyles.nSolid, 1, Color.Red, MyGraph.eMarkStyles.nRectangleFill, 0, 1, Color.Red, MyGraph.eMarkStyles.nNone, 0, 1, Color.Red, MyGraph.eMarkStyles.nNone, 0, 1)

            '配置チャンネルNo.、チャンネル名、モニタデータ、表示
            .cChs.SetCh(0, 0, cYAxisValidCondTemp.nCh) '1Lineに冗長項目も含めて1つのラインを作成

            '軸説明文設定
            Dim sExplanatoryTitle(5) As String
            ' Six column titles come from resources, in the order channel number, name, unit,
            ' monitor value, maximum and minimum.
            sExplanatoryTitle(0) = m_cLocRM.GetString("sExplanatoryChNo", modMain.Global_CI)
            sExplanatoryTitle(1) = m_cLocRM.GetString("sExplanatoryChName", modMain.Global_CI)
            sExplanatoryTitle(2) = m_cLocRM.GetString("sExplanatoryChUnit", modMain.Global_CI)
            sExplanatoryTitle(3) = m_cLocRM.GetString("sExplanatoryChMoniData", modMain.Global_CI)
            sExplanatoryTitle(4) = m_cLocRM.GetString("sExplanatoryChMaxData", modMain.Global_CI)
            sExplanatoryTitle(5) = m_cLocRM.GetString("sExplanatoryChMinData", modMain.Global_CI)

            .sExplanatoryTitle = sExplanatoryTitle
            ' Text and short flag are looked up by the chart's channel number, the same channel
            ' bound to its single line.
            .sExplanatoryData = m_cExpTexts.ItemByKey(cYAxisValidCondTemp.nCh).sText
            .shortExplanatoryFlag = m_cExpTexts.ItemByKey(cYAxisValidCondTemp.nCh).shortFlag

            'STOP//ALARM設定　テスト値
            .sngAlarmLower = -1.0E+38F
            ' Alarm and stop limits are set to ±1.0E+38, a fixed wide band that no condition
            ' changes.
            .sngAlarmUpper = 1.0E+38F
            .sngStopLower = -1.0E+38F
            .sngStopUpper = 1.0E+38F

        End With

    End Sub

    ''' <summary>
    ''' ウィンドウ位置変更(ﾜｰｸエリア変更)関数
    ''' </summary>
    ''' <param name="nWindowState">ﾜｰｸエリアのｹｰｽ</param>
    Private Sub SetWindowState_OtherForm(ByVal nWindowState As FormWindowState)

        ' Nothing happens without an MDI parent. Select Case takes the first match, so a sibling
        ' changes only when it is Maximized and nWindowState is not. A target of Normal turns
        ' maximized siblings to Normal, while minimized and normal ones stay as they are.
        If (Me.ParentForm IsNot Nothing) Then
            '他のﾌｫｰﾑをウィンドウ状態変更
            Dim colForm() As Form = Me.ParentForm.MdiChildren
            Dim frm As Form
            For Each frm In colForm

                If (Me Is frm) Then Continue For 'ｶﾚﾝﾄ対象外

                Select Case frm.WindowState
                    Case nWindowState
                        '変更無し
                    Case FormWindowState.Minimized
                        '最小化は変更対象外
                    Case FormWindowState.Normal
                        '通常表示は変更対象外
                    Case Else
                        'その他
                        frm.WindowState = nWindowState
                End Select
            Next
        End If
    End Sub

    '''<summary>
    '''フォーム初期化時に呼ばれる
    '''</summary>
    '''<param name="sender">イベント発生元</param>
    '''<param name="e">イベント本文</param>
    Private Sub frmGraphTY_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '基本情報設定
        Call Me.Setting()

        'コンテキストメニュー設定
        AddHandler Me.m_cCMenu.Popup, AddressOf PopupEventHandler
        ' Load runs once for the form, so the Popup handler is added only once.
        Me.uMyGraphAnyTY.ContextMenu = m_cCMenu

    End Sub

    ''' <summary>
    ''' Keeps the graph control filling the whole client area on every resize.
    ''' </summary>
    Private Sub frmGraphTY_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim cTarget As Control

        cTarget = Me.uMyGraphAnyTY
        With cTarget
            .Location = New System.Drawing.Point(0, 0)
            .Size = New System.Drawing.Size(Me.ClientRectangle.Width, Me.ClientRectangle.Height)
        End With

    End Sub

    ''' <summary>
    ''' A double-click on the graph raises the same request as the menu item that opens the graph
    ''' condition settings.
    ''' </summary>
    Private Sub uMyGraphAnyTY_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles uMyGraphAnyTY.evtDoubleClick
        RaiseEvent evtDoubleClick(Me, "GraphTYCond")
    End Sub

    'コンテキストメニュー設定
    Dim m_cCMenu As System.Windows.Forms.ContextMenu

    Private Sub PopupEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim cMenu As System.Windows.Forms.ContextMenu = Me.m_cCMenu
        ' Items are cleared and rebuilt only when the menu opens over the graph control, so each
        ' popup reflects the current mode and parent.
        If cMenu.SourceControl Is Me.uMyGraphAnyTY Then
            cMenu.MenuItems.Clear()
            Call Me.cMenuAddItem(cMenu.MenuItems)
        End If
    End Sub
    Private Sub cMenuAddItem(ByVal MenuItems As Menu.MenuItemCollection)

        MenuItems.Add(New MenuItem(m_cLocRM.GetString("Open_GraphTYCond", modMain.Global_CI), AddressOf Me.Open_GraphTYCond))

        ' The condition entry is always added, but the data-list entry appears only in graph mode
        ' and only when the MDI parent form is named "mdiData".
        If (m_nFlagMoniOrGraph = frmGraphTY.eMoniOrGraph.nGraph) Then                                            'ｸﾞﾗﾌ画面の場合
            If (Me.MdiParent.Name = "mdiData") Then MenuItems.Add(New MenuItem(m_cLocRM.GetString("Open_DataList", modMain.Global_CI), AddressOf Me.Open_DataList))      'ﾃﾞｰﾀ一覧を開く
        End If

    End Sub
    Private Sub Open_GraphTYCond(ByVal Sender As Object, ByVal e As EventArgs)          'ｸﾞﾗﾌ詳細設定を開く

        ' The owner tells requests apart by this message string, and the same string is used for a
        ' double-click.
        RaiseEvent evtDoubleClick(Me, "GraphTYCond")

    End Sub
    Private Sub Open_DataList(ByVal Sender As Object, ByVal e As EventArgs)             'ﾃﾞｰﾀ一覧を開く

        RaiseEvent evtDoubleClick(Me, "DataList")

    End Sub

    ''' <summary>
    ''' 0 means the cursor is off and 1 means it is on; Open_Cursor flips between them.
    ''' </summary>
    Private m_nCursorOnOff As Integer = 0 'カーソルOFF（1 ON)

    Private Sub Open_Cursor(ByVal Sender As Object, ByVal e As EventArgs)               'カーソルON/OFF切替

        ' Any value other than 0 or 1 matches neither case, so nothing changes.
        Select Case (m_nCursorOnOff)
            Case 0              'カーソルOFF→ON
                m_nCursorOnOff = 1
                Me.uMyGraphAnyTY.SetCursorOn()              'カーソルON

            Case 1              'カーソルON→OFF
                m_nCursorOnOff = 0
                Me.uMyGraphAnyTY.SetCursorOff()             'カーソルOFF
        End Select

    End Sub

    Private Sub ExtractionGraphTY(ByVal Sender As Object, ByVal e As EventArgs)         '範囲抽出
        ' Raises the range-extraction request with the "ExtractionGraphTY" message.
        RaiseEvent evtDoubleClick(Me, "ExtractionGraphTY")
    End Sub
End Class
