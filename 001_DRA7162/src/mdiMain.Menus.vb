' Builds the main MDI window's menu bar, wires each item to a handler, and coordinates three
' things: the graph-condition dialog, the multi-unit connect sequence, and starting or cancelling
' monitoring. Most menu handlers forward to routines elsewhere in the class, but the four
' measurement handlers first write a trigger code into unit 1's common condition.
' Start_Process_SetForm and End_Process_SetForm bracket each long operation: the first disables
' menus and buttons, and the second disables them again and then enables only the subset that fits
' unit 1's connection state. Connecting starts one process object per unit, each reporting back
' through evtEnd. A shared countdown triggers the final restore on the UI thread once every
' process has ended. MenuAdd must run before the enable/disable helpers, because they dereference
' the menu fields it creates.
Imports MyUtility
Imports MyDraLibrary

Partial Public Class mdiMain
    Inherits System.Windows.Forms.Form

#Region " グラフ表示(時間軸、Y1軸)の処理 "
    '--------------------------------------------------------------------------------
    '　機能：開く（グラフ表示(時間軸、Y1軸)）
    '　引数：なし
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub Open_GraphTYCondSub()
        'グラフ表示(時間軸、Y1軸)の作成
        Dim fGraphTYCondSub As New frmGraphTYCond
		' The dialog gets the same image as the [グラフ表示条件(時間軸、Y1軸)] menu item, index 8 of
		' ImageList16. ResetIcon in Closed_GraphTYCond is the matching call made when the dialog
		' closes.
		SetIcon(fGraphTYCondSub.Icon, ImageList16.Images(8))
        ' m_fGraphTY_SetTarget must already refer to a graph window, because both its condition
        ' object and its caption are read here. A Nothing target throws before the dialog is
        ' shown.
        fGraphTYCondSub.cGraphTYCond = m_fGraphTY_SetTarget.cGraphTYCond
        fGraphTYCondSub.blnMoni_MainDlg = m_blnMoni_AtOpenGraphTYCond
        fGraphTYCondSub.cDraConds = m_cDraConds
        fGraphTYCondSub.cDraCtrls = m_cDraCtrls
        ' Caption example: if resource S024 yields "Cond" and the target window's Text is
        ' "Graph1", the title becomes "Cond - Graph1".
        fGraphTYCondSub.Text = m_cLocRM.GetString("S024", Global_CI) & " - " & m_fGraphTY_SetTarget.Text

        'イベントハンドラーの追加
        AddHandler fGraphTYCondSub.FormClosed, AddressOf Me.Closed_GraphTYCond
        ' evtChange reports each applied change together with a flag that says whether the X-axis
        ' maximum division was altered. Change_GraphTYCond uses that flag to decide whether to
        ' propagate the time axis.
        AddHandler fGraphTYCondSub.evtChange, AddressOf Me.Change_GraphTYCond

        'グラフ表示(時間軸、Y1軸)の表示
        fGraphTYCondSub.Show(Me)
        ' Clearing the local variable does not close the dialog. Show(Me) makes the main form its
        ' owner, and the close handler gets the instance back through sender.
        fGraphTYCondSub = Nothing
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：閉じた後(グラフ表示(時間軸、Y1軸))
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub Closed_GraphTYCond(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        'フォームの取得
        Dim fGraphTYCondSub As frmGraphTYCond = sender

        'イベントハンドラーの削除
        RemoveHandler fGraphTYCondSub.FormClosed, AddressOf Me.Closed_GraphTYCond

		' Matches the SetIcon call made when this dialog was created in Open_GraphTYCondSub.
		ResetIcon(fGraphTYCondSub.Icon)

        'Close時処理
        If m_blnMoni_AtOpenGraphTYCond Then
            ' The flag is cleared before Moni is called, so a later close does not repeat this
            ' branch. Moni(False) starts monitoring without data initialisation when
            ' m_blnProcess_Moni is False, and cancels it when it is True.
            m_blnMoni_AtOpenGraphTYCond = False
            Moni(False)
        ElseIf Not (m_blnMoniFDT_AtOpenGraphTYCond) Then
            'モニタ繰り返しモード(フリーラン)の場合以外→キー操作有効
            End_Process_SetForm()
        End If
        ' Every branch reaches this point, including the free-run case that leaves the menus
        ' untouched, so the main window accepts input again after the dialog closes.
        Me.Enabled = True
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：グラフ表示(時間軸、Y1軸)の変更IDごとの処理
    '　引数：sender					: イベントソース
    '　　　　blnChange_XAxisMoniCond_MaxDiv : X軸のモニタ条件-時間軸の変更有無(True：変更)
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub Change_GraphTYCond(ByVal sender As Object, ByVal blnChange_XAxisMoniCond_MaxDiv As Boolean)
        'フォームの取得
        Dim fGraphTYCond As frmGraphTYCond = sender

        ' Both copies below read from the dialog's condition object, so the dialog's values
        ' overwrite the main ones. m_cGraphTYConds receives only the X-axis maximum-division
        ' properties, while m_cXAxisMoniCondInGraphTY receives the whole X-axis monitor condition.
        If blnChange_XAxisMoniCond_MaxDiv Then
            'X軸のモニタ条件-最大分数の変更の場合
            '　[グラフ表示条件]-[グラフ表示(時間軸、Y1軸)]のX軸のモニタ条件-時間軸→「グラフ表示(時間軸、Y1軸)」以外へ伝搬する
            '　(注) グラフ表示(時間軸、Y1軸)のX軸のモニタ条件-時間軸を戻すことは出来ない為、
            '　　[グラフ表示条件]-[グラフ表示(時間軸、Y1軸)]のX軸のモニタ条件-時間軸→「グラフ表示(時間軸、Y1軸)」に適用する

            'X軸のモニタ条件-時間軸の変更を、ヒストリカルグラフ条件に伝搬
            m_cGraphTYConds.CopyProperties_XAxisMoniCond_MaxDiv(fGraphTYCond.cGraphTYCond)

            'X軸のモニタ条件-時間軸の変更を、[表示]-[グラフ表示(時間軸、Y1軸)]の時間軸に伝搬
            m_cXAxisMoniCondInGraphTY.CopyProperties(fGraphTYCond.cGraphTYCond.cXAxisMoniCond)
        End If

        ' Value 0 makes the monitor the graph target; any other value sends the change straight to
        ' the target graph window through Setting. While monitoring or free-run monitoring is
        ' running, the graph is not rebuilt here and only m_blnChangeGraphCond_OnMoni is raised.
        ' The settings file is saved on every path.
        If m_nMoniOrGraph_ForGraphTY = 0 Then
            'グラフ表示（時間軸、Y1軸）への表示対象 = モニタの場合
            If m_blnProcess_Moni Then
                'モニタ処理中の場合
                m_blnChangeGraphCond_OnMoni = True  'モニタ中のグラフ表示条件変更　→　あり
            ElseIf m_blnProcess_MoniFDT Then
                'モニタ繰り返しモード(フリーラン)中の場合
                m_blnChangeGraphCond_OnMoni = True  'モニタ中のグラフ表示条件変更　→　あり
            Else
                'モニタ処理開始前の場合(開始のみ可能な状態)
                SetGraph_Moni_Setting()         'モニタ設定のグラフ設定
            End If
        Else
            'グラフ表示（時間軸、Y1軸）への表示対象 = ヒストリカルグラフ設定の場合
            m_fGraphTY_SetTarget.Setting()  'グラフ設定
        End If

        'モニタ条件情報の保存(設定ファイル)
        m_cSetCond.SaveXml()
    End Sub
#End Region

#Region " メニューバー作成の処理 "
    '--------------------------------------------------------------------------------
    '　機能：メニューを追加する
    '　引数：なし
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuAdd()
#Region " [ファイル]メニューの処理 "
        'メニューの作成
        '[ファイル]
        menuFile = New ToolStripMenuItem(m_cLocRM.GetString("menuFile.Text", Global_CI))
        '　[IF条件設定]
        menuIFCond = New ToolStripMenuItem(m_cLocRM.GetString("menuIFCond.Text", Global_CI), ImageList16.Images(2), AddressOf Me.MenuIFCond_Click)
        '　[ファイル条件設定]
        menuFileCond = New ToolStripMenuItem(m_cLocRM.GetString("menuFileCond.Text", Global_CI), ImageList16.Images(3), AddressOf Me.MenuFileCond_Click)
        '　[モニタ条件設定]
        menuMeasCond = New ToolStripMenuItem(m_cLocRM.GetString("menuMeasCond.Text", Global_CI), ImageList16.Images(4), AddressOf Me.MenuMeasCond_Click)
        '　[ファイル変換]
        menuFileConv = New ToolStripMenuItem(m_cLocRM.GetString("menuFileConv.Text", Global_CI), ImageList16.Images(6), AddressOf Me.MenuFileConv_Click)
        '　[データ表示]
        menuData = New ToolStripMenuItem(m_cLocRM.GetString("menuData.Text", Global_CI), ImageList16.Images(20), AddressOf Me.MenuData_Click)
        '　[印刷プレビュー]
        menuPrintPreview = New ToolStripMenuItem(m_cLocRM.GetString("menuPrintPreview.Text", Global_CI), Nothing, AddressOf Me.MenuPrintPreview_Click)
        '　[印刷]
        menuPrint = New ToolStripMenuItem(m_cLocRM.GetString("menuPrint.Text", Global_CI), ImageList16.Images(5), AddressOf Me.MenuPrint_Click)
        '　[終了]
        menuQuit = New ToolStripMenuItem(m_cLocRM.GetString("menuQuit.Text", Global_CI), Nothing, AddressOf Me.MenuQuit_Click)
        'サブメニューの階層構造を作成する
        menuFile.DropDownItems.Add(menuIFCond)
        ' Separators take up slots in DropDownItems, so item positions count them: menuFileCond is
        ' at index 2, not 1. This matters to any caller of SetMenuText on this menu.
        menuFile.DropDownItems.Add(New ToolStripSeparator)
        menuFile.DropDownItems.Add(menuFileCond)
        menuFile.DropDownItems.Add(New ToolStripSeparator)
        menuFile.DropDownItems.Add(menuMeasCond)
        menuFile.DropDownItems.Add(New ToolStripSeparator)
        menuFile.DropDownItems.Add(menuFileConv)
        menuFile.DropDownItems.Add(New ToolStripSeparator)
        menuFile.DropDownItems.Add(menuData)
        menuFile.DropDownItems.Add(New ToolStripSeparator)
        menuFile.DropDownItems.Add(menuPrintPreview)
        menuFile.DropDownItems.Add(menuPrint)
        menuFile.DropDownItems.Add(New ToolStripSeparator)
        menuFile.DropDownItems.Add(menuQuit)

        'MenuStripに作成したメニューを入れる
        MenuStrip.Items.Add(menuFile)
#End Region

#Region " [表示]メニューの処理 "
        'メニューの作成
        '[表示]
        menuView = New ToolStripMenuItem(m_cLocRM.GetString("menuView.Text", Global_CI))
        '　[グラフ表示(時間軸、Y1軸)]
        menuGraphTY = New ToolStripMenuItem(m_cLocRM.GetString("menuGraphTY.Text", Global_CI), ImageList16.Images(7), AddressOf Me.MenuGraphTY_Click)
        '　[グラフ表示条件(時間軸、Y1軸)]
        menuGraphTYCond = New ToolStripMenuItem(m_cLocRM.GetString("menuGraphTYCond.Text", Global_CI), ImageList16.Images(8), AddressOf Me.MenuGraphTYCond_Click)
        'サブメニューの階層構造を作成する
        menuView.DropDownItems.Add(menuGraphTY)
        ' menuGraphTYCond ends up at index 2 of menuView because the separator takes index 1.
        menuView.DropDownItems.Add(New ToolStripSeparator)
        menuView.DropDownItems.Add(menuGraphTYCond)

        'MenuStripに作成したメニューを入れる
        MenuStrip.Items.Add(menuView)
#End Region

#Region " [測定]メニューの処理 "
        'メニューの作成
        '[測定]
        menuMeas = New ToolStripMenuItem(m_cLocRM.GetString("menuMeas.Text", Global_CI))
        '　[モニタ]
        menuMoni = New ToolStripMenuItem(m_sMoni(0), ImageList16.Images(9), AddressOf Me.MenuMoni_Click)
        '　[零点調整]
        menuBal = New ToolStripMenuItem(m_sBal(0), ImageList16.Images(10), AddressOf Me.MenuBal_Click)
        '　[手動トリガ]
        menuManual = New ToolStripMenuItem(m_sManual_Menu(0), ImageList16.Images(11), AddressOf Me.MenuManual_Click)
        '　[データトリガ]
        menuDataTrg = New ToolStripMenuItem(m_sDataTrg_Menu(0), ImageList16.Images(12), AddressOf Me.MenuDataTrg_Click)
        '　[外部トリガ]
        menuExtTrg = New ToolStripMenuItem(m_sExtTrg_Menu(0), ImageList16.Images(13), AddressOf Me.MenuExtTrg_Click)
        '　[フリーランモード]
        menuFreeRun = New ToolStripMenuItem(m_sFreeRun_Menu(0), ImageList16.Images(14), AddressOf Me.MenuFreeRun_Click)
        'サブメニューの階層構造を作成する
        menuMeas.DropDownItems.Add(menuMoni)
        ' Resulting indices in menuMeas: 0 menuMoni, 1 separator, 2 menuBal, 3 separator, 4
        ' menuManual, 5 menuDataTrg, 6 menuExtTrg, 7 separator, 8 menuFreeRun.
        ' SetMenuText(menuMeas, 4, s) therefore renames the manual-trigger item, and inserting an
        ' item here shifts every later index. The starting captions come from element 0 of
        ' m_sMoni, m_sBal and the other caption arrays rather than from resources.
        menuMeas.DropDownItems.Add(New ToolStripSeparator)
        menuMeas.DropDownItems.Add(menuBal)
        menuMeas.DropDownItems.Add(New ToolStripSeparator)
        menuMeas.DropDownItems.Add(menuManual)
        menuMeas.DropDownItems.Add(menuDataTrg)
        menuMeas.DropDownItems.Add(menuExtTrg)
        menuMeas.DropDownItems.Add(New ToolStripSeparator)
        menuMeas.DropDownItems.Add(menuFreeRun)

        'MenuStripに作成したメニューを入れる
        MenuStrip.Items.Add(menuMeas)
#End Region

#Region " [その他]メニューの処理 "
        'メニューの作成
        '[その他]
        menuOther = New ToolStripMenuItem(m_cLocRM.GetString("menuOther.Text", Global_CI))
        '　[センサチェック]
        menuCheck = New ToolStripMenuItem(m_cLocRM.GetString("menuCheck.Text", Global_CI), ImageList16.Images(15), AddressOf Me.MenuCheck_Click)
        '　[校正]
        menuCal = New ToolStripMenuItem(m_cLocRM.GetString("menuCal.Text", Global_CI), ImageList16.Images(16), AddressOf Me.MenuCal_Click)
        '　[ファイル用条件の書込み]
        menuReadCondForFile = New ToolStripMenuItem(m_cLocRM.GetString("menuReadCondForFile.Text", Global_CI), Nothing, AddressOf Me.MenuReadCondForFile_Click)
        '　[DRA用データの読込み]
        menuReadDataForDra = New ToolStripMenuItem(m_cLocRM.GetString("menuReadDataForDra.Text", Global_CI), Nothing, AddressOf Me.MenuReadDataForDra_Click)
        '　[モニタデータの読込み]
        menuReadDataForFreeRunTemp = New ToolStripMenuItem(m_cLocRM.GetString("menuReadDataForFreeRunTemp.Text", Global_CI), Nothing, AddressOf Me.MenuReadDataForFreeRunTemp_Click)
        '　[モニタファイルの消去]
        menuClearFreeRunTempFile = New ToolStripMenuItem(m_cLocRM.GetString("menuClearFreeRunTempFile.Text", Global_CI), Nothing, AddressOf Me.MenuClearFreeRunTempFile_Click)
        '　[警報の解除]
        menuAlarmCancel = New ToolStripMenuItem(m_cLocRM.GetString("menuAlarmCancel.Text", Global_CI), Nothing, AddressOf Me.MenuAlarmCancel_Click)
        'サブメニューの階層構造を作成する
        menuOther.DropDownItems.Add(menuCheck)
        ' Indices in menuOther: 0 menuCheck, 2 menuCal, 4 to 7 the four read/clear items, and 9
        ' menuAlarmCancel.
        menuOther.DropDownItems.Add(New ToolStripSeparator)
        menuOther.DropDownItems.Add(menuCal)
        menuOther.DropDownItems.Add(New ToolStripSeparator)
        menuOther.DropDownItems.Add(menuReadCondForFile)
        menuOther.DropDownItems.Add(menuReadDataForDra)
        menuOther.DropDownItems.Add(menuReadDataForFreeRunTemp)
        menuOther.DropDownItems.Add(menuClearFreeRunTempFile)
        menuOther.DropDownItems.Add(New ToolStripSeparator)
        menuOther.DropDownItems.Add(menuAlarmCancel)

        'MenuStripに作成したメニューを入れる
        MenuStrip.Items.Add(menuOther)
#End Region

#Region " [ウィンドウ]メニューの処理 "
        'メニューの作成
        '[ウィンドウ]
        menuWindow = New ToolStripMenuItem(m_cLocRM.GetString("menuWindow.Text", Global_CI), Nothing, AddressOf Me.MenuWindow_Click)
        '　[重ねて表示]
        menuWindowCascade = New ToolStripMenuItem(m_cLocRM.GetString("menuWindowCascade.Text", Global_CI), Nothing, AddressOf Me.MenuWindowCascade_Click)
        '　[上下に並べて表示]
        menuWindowTileVerticle = New ToolStripMenuItem(m_cLocRM.GetString("menuWindowTileVerticle.Text", Global_CI), Nothing, AddressOf Me.MenuWindowTileVerticle_Click)
        '　[左右に並べて表示]
        menuWindowTileHorizontal = New ToolStripMenuItem(m_cLocRM.GetString("menuWindowTileHorizontal.Text", Global_CI), Nothing, AddressOf Me.MenuWindowTileHorizontal_Click)
        '　[すべて閉じる]
        menuWindowCloseAll = New ToolStripMenuItem(m_cLocRM.GetString("menuWindowCloseAll.Text", Global_CI), Nothing, AddressOf Me.MenuWindowCloseAll_Click)
        '　[アイコンの整列]
        menuWindowArrangeIcons = New ToolStripMenuItem(m_cLocRM.GetString("menuWindowArrangeIcons.Text", Global_CI), Nothing, AddressOf Me.MenuWindowArrangeIcons_Click)
        'サブメニューの階層構造を作成する
        menuWindow.DropDownItems.Add(menuWindowCascade)
        ' The window menu has no separators. Because MenuStrip.MdiWindowListItem is set to this
        ' menu after it is added, WinForms appends an entry for each open MDI child below these
        ' five fixed items.
        menuWindow.DropDownItems.Add(menuWindowTileVerticle)
        menuWindow.DropDownItems.Add(menuWindowTileHorizontal)
        menuWindow.DropDownItems.Add(menuWindowCloseAll)
        menuWindow.DropDownItems.Add(menuWindowArrangeIcons)

        'MenuStripに作成したメニューを入れる
        MenuStrip.Items.Add(menuWindow)
        'MDIの一覧
        MenuStrip.MdiWindowListItem = menuWindow
#End Region

#Region " [ヘルプ]メニューの処理 "
        'メニューの作成
        '[ヘルプ]
        menuHelp = New ToolStripMenuItem(m_cLocRM.GetString("menuHelp.Text", Global_CI))
        '　[バージョン情報]
        menuVersion = New ToolStripMenuItem(m_cLocRM.GetString("menuVersion.Text", Global_CI), ImageList16.Images(0), AddressOf Me.MenuVersion_Click)
        'サブメニューの階層構造を作成する
        menuHelp.DropDownItems.Add(menuVersion)

        'MenuStripに作成したメニューを入れる
        MenuStrip.Items.Add(menuHelp)
#End Region

    End Sub

#Region " [ファイル]メニューの処理 "
    '--------------------------------------------------------------------------------
    '　機能：[IF条件設定]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuIFCond_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Open_IFCond()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[ファイル条件設定]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuFileCond_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        FileNameSet()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[モニタ条件設定]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuMeasCond_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Open_MeasCond()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[ファイル変換]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuFileConv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Open_FileConv()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[データ表示]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Open_MdiData()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[印刷プレビュー]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Preview and print with dialog are the two print modes reachable from the menu, and both
        ' go through PrintTestData with a different ePrintType value.
        PrintTestData(clsProcess_Print.ePrintType.nPrintPreView)
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[印刷]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PrintTestData(clsProcess_Print.ePrintType.nPrintDialogAndPrint)
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[終了]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Closing the MDI parent also closes its open children first, and a child that cancels its
        ' own closing also stops the main form from closing.
        Me.Close()
    End Sub
#End Region

#Region " [表示]メニューの処理 "
    '--------------------------------------------------------------------------------
    '　機能：[グラフ表示(時間軸、Y1軸)]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuGraphTY_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Open_GraphTY()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[グラフ表示条件(時間軸、Y1軸)]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuGraphTYCond_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Open_GraphTYCond()
    End Sub
#End Region

#Region " [測定]メニューの処理(モニタ) "
    '--------------------------------------------------------------------------------
    '　機能：[モニタ]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuMoni_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' m_blnProcess_MeasFDT decides the route: while it is set the command goes to MoniFDT,
        ' otherwise to Moni. Both calls pass True to request data initialisation, unlike the
        ' restart from Closed_GraphTYCond, which passes False.
        If m_blnProcess_MeasFDT Then
            MoniFDT(True)   'モニタ繰り返しモード(フリーラン)中の場合
        Else
            Moni(True)  'モニタ処理中以外の場合
        End If
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[零点調整]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuBal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Open_Balance()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[手動トリガ]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuManual_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		' Only unit 1's common condition (key 1) receives the trigger type, and it is written
		' before Meas is called, so the new value is already in place when Meas runs. The codes
		' used by the four trigger handlers are 0 manual, 1 data, 2 external and 3 free run.
		m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType = 0	'トリガ[手動]
		' m_sCurrentTrg holds the localized caption of the chosen trigger: resource S007 here, and
		' S009, S046 and S041 in the sibling handlers.
		m_sCurrentTrg = m_cLocRM.GetString("S007", Global_CI)	'手動トリガ
		Meas()
	End Sub

    '--------------------------------------------------------------------------------
    '　機能：[データトリガ]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuDataTrg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType = 1	'トリガ[デ−タ]
		m_sCurrentTrg = m_cLocRM.GetString("S009", Global_CI)	'データトリガ
		Meas()
	End Sub

    '--------------------------------------------------------------------------------
    '　機能：[外部トリガ]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuExtTrg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType = 2	'トリガ[外部]
		m_sCurrentTrg = m_cLocRM.GetString("S046", Global_CI)	'外部トリガ
		Meas()
	End Sub

    '--------------------------------------------------------------------------------
    '　機能：[フリーランモード]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuFreeRun_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		' Free run differs from the other three triggers: after setting code 3 it calls
		' MeasFDT_Top instead of Meas.
		m_cSetCond.cDraConds.ItemByKey(1).cCommonCond.nTriggerType = 3	'トリガ[フリーラン]
		m_sCurrentTrg = m_cLocRM.GetString("S041", Global_CI)	'フリーランモード
		MeasFDT_Top()
	End Sub
#End Region

#Region " [その他]メニューの処理 "
    '--------------------------------------------------------------------------------
    '　機能：[センサチェック]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Open_Check()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[校正]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuCal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Open_Cal()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[ファイル用条件の書込み]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuReadCondForFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ReadCondForFile()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[DRA用データの読込み]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuReadDataForDra_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ReadDataForDra()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[モニタデータの読込み]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuReadDataForFreeRunTemp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ReadDataForFreeRunTemp()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[フリーラングラフ一時ファイルの消去]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuClearFreeRunTempFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ClearFreeRunTempFile()
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[警報の解除]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuAlarmCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SetDraUpperLower()
    End Sub
#End Region

#Region " [ヘルプ]メニューの処理 "
    '--------------------------------------------------------------------------------
    '　機能：[バージョン情報]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuVersion_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Open_Version()
    End Sub
#End Region

#Region " [ウィンドウ]メニューの処理 "
    '--------------------------------------------------------------------------------
    '　機能：[ウィンドウ]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuWindow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[重ねて表示]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuWindowCascade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LayoutMdi(MdiLayout.Cascade)
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：[上下に並べて表示]のメニュー選択の処理
    '　引数：sender	：イベントソース
    '　　　　e		：イベントデータ
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub MenuWindowTileVerticle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LayoutMdi(MdiLayout.TileVertical)
    End Sub

	'--------------------------------------------------------------------------------
	'　機能：[左右に並べて表示]のメニュー選択の処理
	'　引数：sender	：イベントソース
	'　　　　e		：イベントデータ
	'　戻値：なし
	'　備考：
	'--------------------------------------------------------------------------------
	Private Sub MenuWindowTileHorizontal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		LayoutMdi(MdiLayout.TileHorizontal)
	End Sub
	
	'--------------------------------------------------------------------------------
	'　機能：[アイコンの整列]のメニュー選択の処理
	'　引数：sender	：イベントソース
	'　　　　e		：イベントデータ
	'　戻値：なし
	'　備考：
	'--------------------------------------------------------------------------------
	Private Sub MenuWindowArrangeIcons_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		LayoutMdi(MdiLayout.ArrangeIcons)
	End Sub

	'--------------------------------------------------------------------------------
	'　機能：[すべて閉じる]のメニュー選択の処理
	'　引数：sender	：イベントソース
	'　　　　e		：イベントデータ
	'　戻値：なし
	'　備考：
	'--------------------------------------------------------------------------------
	Private Sub MenuWindowCloseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Dim fChildChange As System.Windows.Forms.Form
		' MdiChildren returns an array of the children as they are when it is read, so closing
		' forms inside the loop does not disturb the iteration. A child that cancels its own
		' closing simply stays open.
		For Each fChildChange In MdiChildren
			fChildChange.Close()	'全てのChildウィンドウの操作完了を待たずに通過する
		Next
	End Sub

#End Region

#End Region

#Region " メニュー、ボタンなどの事前設定 "
    '--------------------------------------------------------------------------------
    '　機能：Main画面操作無効時の画面設定
    '　引数：なし
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub Start_Process_SetForm()
        ' mMenu(21) declares 22 slots, indices 0 to 21, one for each menu item below. Adding
        ' another item to disable means raising this bound too, or the extra assignment throws
        ' IndexOutOfRangeException.
        Dim mMenu(21) As ToolStripMenuItem
        ' All nine main-window buttons are disabled, including btnConnect. The View and Window
        ' menu items are not in the menu list, so graph display and window arrangement stay usable
        ' during a long operation.
        Dim bBtn() As Button = {btnConnect, btnMoni, btnBal, btnManual, btnDataTrg, btnExtTrg, btnFreeRun, btnCheck, btnData}
        'メニューの作成
        mMenu(0) = menuIFCond
        mMenu(1) = menuFileCond
        mMenu(2) = menuMeasCond
        mMenu(3) = menuFileConv
        mMenu(4) = menuData
        mMenu(5) = menuPrintPreview
        mMenu(6) = menuPrint
        mMenu(7) = menuQuit
        mMenu(8) = menuMoni
        mMenu(9) = menuBal
        mMenu(10) = menuManual
        mMenu(11) = menuDataTrg
        mMenu(12) = menuExtTrg
        mMenu(13) = menuFreeRun
        mMenu(14) = menuCheck
        mMenu(15) = menuCal
        mMenu(16) = menuReadCondForFile
        mMenu(17) = menuReadDataForDra
        mMenu(18) = menuReadDataForFreeRunTemp
		mMenu(19) = menuClearFreeRunTempFile
		mMenu(20) = menuAlarmCancel
		mMenu(21) = menuVersion
		' An entry that is still Nothing, for example when MenuAdd has not run, makes
		' SetMenuEnabled throw. This routine therefore has to run after the menus exist.
		SetMenuEnabled(mMenu, False)
        SetEnabled(bBtn, False)
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：Main画面操作有効時の画面設定
    '　引数：なし
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub End_Process_SetForm()
        Dim mMenu() As ToolStripMenuItem
        Dim bBtn() As Button

        ' Everything is disabled first, so items left out of the list chosen below end up disabled
        ' rather than keeping an earlier state. For example, when unit 1 is not connected,
        ' menuMoni stays disabled because it is absent from the unconnected list.
        Start_Process_SetForm()

        'Main画面操作有効
        If m_cDraCtrls.ItemByKey(1).blnConnect Then
            '接続済の場合
            mMenu = New ToolStripMenuItem() {menuIFCond, menuFileCond, menuMeasCond, menuFileConv, menuData, _
                                             menuPrintPreview, menuPrint, menuQuit, menuMoni, menuBal, menuManual, _
                                             menuDataTrg, menuExtTrg, menuFreeRun, menuCheck, menuCal, _
                                             menuReadCondForFile, menuReadDataForDra, menuReadDataForFreeRunTemp, menuClearFreeRunTempFile, menuAlarmCancel, _
                                             menuVersion}
            ' Only unit 1's blnConnect decides between the two lists, even when several units are
            ' configured. When connected, all 22 menu items and every button except btnConnect are
            ' enabled, so the connect button stays off.
            bBtn = New Button() {btnMoni, btnBal, btnManual, btnDataTrg, btnExtTrg, btnFreeRun, btnCheck, btnData}
        Else
            '未接続の場合
            mMenu = New ToolStripMenuItem() {menuIFCond, menuFileCond, menuMeasCond, menuFileConv, menuData, _
                                             menuPrintPreview, menuPrint, menuQuit, _
                                             menuReadCondForFile, menuReadDataForFreeRunTemp, menuClearFreeRunTempFile, _
                                             menuVersion}
            ' When not connected, only btnConnect and btnData are enabled, plus twelve menu items.
            ' Monitoring, zero balance, the triggers, sensor check, calibration, DRA data reading
            ' and alarm cancel stay disabled until unit 1 is connected.
            bBtn = New Button() {btnConnect, btnData}
        End If
        SetMenuEnabled(mMenu, True)
        SetEnabled(bBtn, True)
    End Sub

    Private Sub SetCursor(ByVal tCursor As Cursor)
    End Sub

    Private Sub SetCursor(ByRef btnArray() As Button, ByVal tCursor As Cursor)
        ' Sets the Cursor of each button in the array. Only the elements are touched; the ByRef
        ' array itself is never replaced.
        For Each btn As Button In btnArray
            btn.Cursor = tCursor
        Next btn
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：センサ接続-ボタンの制御
    '　引数：btnArray	：設定対象ボタン
    '　　　　blnEnabled	：有効/無効
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub SetEnabled(ByRef btnArray() As Button, ByVal blnEnabled As Boolean)
        ' Every element must be non-Nothing, and an empty array changes nothing. The ByRef
        ' parameter is only read.
        For Each btn As Button In btnArray
            btn.Enabled = blnEnabled
        Next btn
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：センサ接続-メニューの制御
    '　引数：menuArray	：設定対象メニュー
    '　　　　blnEnabled	：有効/無効
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub SetMenuEnabled(ByRef menuArray() As ToolStripMenuItem, ByVal blnEnabled As Boolean)
        ' Same loop as SetEnabled, applied to menu items. Items not in the array keep whatever
        ' Enabled state they had.
        For Each bMenu As System.Windows.Forms.ToolStripMenuItem In menuArray
            bMenu.Enabled = blnEnabled
        Next bMenu
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：センサ接続-メニューの名称設定
    '　引数：m　　	：設定対象メニュー
    '　　　　nIndex	：設定対象Index
    '　　　　sText	：名称
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub SetMenuText(ByVal m As ToolStripMenuItem, ByVal nIndex As Integer, ByVal sText As String)
        ' nIndex is a position in DropDownItems with separators included (see MenuAdd). An index
        ' at or beyond the item count throws ArgumentOutOfRangeException.
        m.DropDownItems(nIndex).Text = sText
    End Sub
#End Region

#Region " 各プロセスの表示メッセージ処理 "
    '--------------------------------------------------------------------------------
    '　機能：各プロセスにてMessageBoxに表示する内容の作成し、MessageBoxへ出力する
    '　引数：sProcessName  : ユーザへ伝えたい処理名
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Function DispMessageBox(ByVal sProcessName As String) As Integer
        ' The first pass only counts how many units left a non-empty message. m_sProcessMsg is
        ' indexed from 0 while units are keyed from 1, and it must hold at least m_cDraCtrls.Count
        ' entries; Start_Connect sizes it to exactly that.
        Dim nIndex As Integer = 0
        For nRet As Integer = 0 To m_cDraCtrls.Count - 1
            If Not (String.IsNullOrEmpty(m_sProcessMsg(nRet))) Then
                nIndex += 1
            End If
        Next nRet

        ' When no unit left a message, nothing is shown and 0 is returned, which
        ' End_Connect_SetForm_Sub treats as success.
        If nIndex = 0 Then
            Return 0
        End If

        Dim sMessage As String = String.Empty

        ' A single unit's message is shown on its own. With several units, each non-empty message
        ' is prefixed by that unit's sName and a colon and ends with CR LF. Example with three
        ' units and messages "", "timeout", "": the count is 1 and the text is the second unit's
        ' name followed by ":timeout" and a line break.
        Select Case m_cDraCtrls.Count
            Case 1
                sMessage &= m_sProcessMsg(0)
            Case Else
                For nCount As Integer = 1 To m_cDraCtrls.Count
                    If Not (String.IsNullOrEmpty(m_sProcessMsg(nCount - 1))) Then
                        sMessage &= m_cDraConds.ItemByKey(nCount).cCommonCond.sName & ":" & m_sProcessMsg(nCount - 1) & Convert.ToChar(13).ToString & Convert.ToChar(10).ToString
                    End If
                Next nCount
        End Select
        MessageBox.Show(sMessage, sProcessName, _
                        MessageBoxButtons.OK, MessageBoxIcon.Error)
        ' Returns the number of units that reported a message, not the MessageBox result. Callers
        ' use it as a Boolean in which any non-zero count means an error.
        Return nIndex
    End Function

    '--------------------------------------------------------------------------------
    '　機能：測定(ホールが検出された場合)にて、MessageBoxに表示する内容の作成し、MessageBoxへ出力する
    '　引数：sProcessName  : ユーザへ伝えたい処理名
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Function DispMessageBox_DetectHole(ByVal sProcessName As String) As Integer
        Dim nIndex As Integer = 0
        For nRet As Integer = 1 To m_cDraCtrls.Count
            ' Each controller is cast to clsDra162BCtrl to read cCheckFDT.blnDetectHole, so a
            ' controller of another type makes CType throw InvalidCastException.
            If CType(m_cDraCtrls.ItemByKey(nRet), clsDra162BCtrl).cCheckFDT.blnDetectHole Then
                nIndex += 1
            End If
        Next

        ' One information box (resource S061) is shown however many units detected a hole. The
        ' count is still returned, so the caller learns how many did.
        If nIndex > 0 Then
            MessageBox.Show(m_cLocRM.GetString("S061", Global_CI), sProcessName, _
                            MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Return nIndex
    End Function
#End Region

#Region " 接続の処理 "
    '--------------------------------------------------------------------------------
    '　機能：センサ接続の処理
    '　引数：なし
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub Connect()
        ' m_blnProcess_Connect blocks a second connect while per-unit processes from the previous
        ' one may still be running. It is cleared only at the end of End_Connect_SetForm_Sub.
        If m_blnProcess_Connect Then Exit Sub
        Start_Connect()
    End Sub

    Private Sub Start_Connect()
        ' The form is disabled while the per-unit processes are being set up and is re-enabled at
        ' the end of this routine. Menus and buttons stay disabled by Start_Process_SetForm until
        ' the last process has ended.
        Me.Enabled = False
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        Start_Process_SetForm()
        SetCursor(Cursors.WaitCursor)
        SetStringStatusLabel(m_cLocRM.GetString("S025", Global_CI))

        m_blnProcess_Connect = True

        ' The countdown is set to the number of units before any process starts, so an evtEnd that
        ' arrives while later units are still being launched decrements a value that already
        ' counts them all. Example with two units: 2, then 1 after the first end, then 0 after the
        ' second, which triggers End_Connect_SetForm.
        m_nProcessCount_Connect = m_cDraCtrls.Count
        ' Both arrays are 0-based with one slot per unit. ReDim without Preserve also discards
        ' messages from a previous run, so DispMessageBox sees only this run's results.
        ReDim m_sProcessMsg(m_nProcessCount_Connect - 1)
        ReDim m_cProcess_Connect(m_nProcessCount_Connect - 1)
        For nCount As Integer = 0 To m_cProcess_Connect.Length - 1
            m_cProcess_Connect(nCount) = New clsProcessM_Connect()
            With m_cProcess_Connect(nCount)
                .sProcessName = m_sMeText
                ' nProcessIndex is 1-based to match the ItemByKey keys, and End_Connect subtracts
                ' 1 to find the message slot.
                .nProcessIndex = nCount + 1
                .cDraCtrl = m_cDraCtrls.ItemByKey(nCount + 1)
                .cDraCond = m_cSetCond.cDraConds.ItemByKey(nCount + 1)

                ' The handler is attached before Start, so an end event raised during or right
                ' after Start is not missed.
                AddHandler .evtEnd, AddressOf Me.End_Connect
                .Start()
            End With
        Next nCount
        Me.Enabled = True
    End Sub

    ''' <summary>
    ''' Repeats the cursor and status-label steps that Start_Connect performs, without disabling
    ''' menus or starting any process.
    ''' </summary>
    Private Sub Start_Connect_SetForm()
        SetCursor(Cursors.WaitCursor)
        SetStringStatusLabel(m_cLocRM.GetString("S025", Global_CI))
    End Sub
	
    '--------------------------------------------------------------------------------
    '　機能：センサ接続の終了処理
    '　引数：なし
    '　戻値：なし
    '　備考：
    '--------------------------------------------------------------------------------
    Private Sub End_Connect(ByVal sender As Object)
        ' sender is the clsProcessM_Connect instance that finished, and removing its handler here
        ' means each process is counted once.
        Dim oSender As clsProcessM_Connect = sender
        RemoveHandler oSender.evtEnd, AddressOf Me.End_Connect

        m_sProcessMsg(oSender.nProcessIndex - 1) = oSender.sProcessMsg
        ' Every process is given the same m_sMeText, so whichever process finishes last sets the
        ' MessageBox caption to that same value.
        m_sProcessName = oSender.sProcessName

        oSender = Nothing

        ' Only the call that brings the countdown to 0 restores the form; earlier calls just store
        ' their message.
        m_nProcessCount_Connect -= 1
        If m_nProcessCount_Connect = 0 Then
            End_Connect_SetForm()
        End If
    End Sub

    Private Sub End_Connect_SetForm()
        ' evtEnd may arrive on a thread other than the UI thread. In that case the update is
        ' marshalled with Invoke, which blocks the calling thread until End_Connect_SetForm_Sub
        ' has finished on the UI thread.
        If Me.InvokeRequired Then
            Me.Invoke(New m_SetForm_Delegate(AddressOf End_Connect_SetForm_Sub))
        Else
            End_Connect_SetForm_Sub()
        End If
    End Sub

    Private Sub End_Connect_SetForm_Sub()
        ' A non-zero count from DispMessageBox means at least one unit reported an error. CloseIf
        ' is then called on the controller collection m_cDraCtrls, not on a single unit.
        If DispMessageBox(m_sProcessName) Then
            'エラーありの場合、未接続状態を維持する
            m_cDraCtrls.CloseIf()
        End If
        ' The form is restored after a failure has closed the links, so it shows them as closed.
        End_Process_SetForm()
        SetCursor(Cursors.Default)
        SetStringStatusLabel(String.Empty)
        ' The running flag is cleared only after menus, cursor and status text have been restored,
        ' so Connect is accepted again only once the form is back in its idle state.
        m_blnProcess_Connect = False
    End Sub
#End Region

#Region " モニタの処理 "
    '-----------------------------------------------------------------------
    '　機能：モニタのためのデータを作成する
    '　引数：nCount：作成数量
    '　戻値：なし
    '　備考：
    '-----------------------------------------------------------------------
    Friend Property bytProcess_Moni_Data() As Byte()()
        Get
            ' The getters return the array object itself, so a caller that writes into its
            ' elements changes the buffers allocated by Process_Moni_Data_Setting. The setters
            ' replace those buffers wholesale.
            Return m_bytProcess_Moni_Data
        End Get
        Set(ByVal value As Byte()())
            m_bytProcess_Moni_Data = value
        End Set
    End Property

    Friend Property shortProcess_Moni_MDT() As Short()()
        Get
            Return m_shortProcess_Moni_MDT
        End Get
        Set(ByVal value As Short()())
            m_shortProcess_Moni_MDT = value
        End Set
    End Property

    Friend Property shortProcess_Moni_ARM() As Short()()
        Get
            Return m_shortProcess_Moni_ARM
        End Get
        Set(ByVal value As Short()())
            m_shortProcess_Moni_ARM = value
        End Set
    End Property

    ''' <summary>
    ''' Allocates one buffer set per unit. nCount is the number of units, and keys 1 to nCount must
    ''' exist in m_cSetCond.cDraConds. With nCount = 0 every outer array becomes empty, because
    ''' ReDim to an upper bound of -1 gives zero length.
    ''' </summary>
    Friend Sub Process_Moni_Data_Setting(ByVal nCount As Integer)
        ' Each unit's byte size is two bytes per channel that is switched on, so a unit with 5
        ' channels on gets 10.
        ReDim m_nProcess_MoniFDT_ByteSize_NumOfCh(nCount - 1)

        For i As Integer = 0 To nCount - 1
            m_nProcess_MoniFDT_ByteSize_NumOfCh(i) = _
                    m_cSetCond.cDraConds.ItemByKey(i + 1).cDraChConds.GetCount_OnOff() * 2
        Next i
        
        ReDim m_bytProcess_Moni_Data(nCount - 1)

        For i As Integer = 0 To nCount - 1
            ' For every unit, the byte buffer holds two bytes per channel and the two Short
            ' buffers one element per channel, all sized from unit 1's nNumOfCh. With nNumOfCh =
            ' 16, each unit gets 32 bytes and two arrays of 16 Shorts.
            ReDim m_bytProcess_Moni_Data(i)(m_cSetCond.cDraConds.ItemByKey(1).cInfoCond.nNumOfCh * 2 - 1)
        Next i

        '波形ch編集後個数にて確保
        ReDim m_shortProcess_Moni_MDT(nCount - 1)

        For i As Integer = 0 To nCount - 1
            ReDim m_shortProcess_Moni_MDT(i)(m_cSetCond.cDraConds.ItemByKey(1).cInfoCond.nNumOfCh - 1)
        Next i

        '波形ch編集後個数にて確保
        ReDim m_shortProcess_Moni_ARM(nCount - 1)

        For i As Integer = 0 To nCount - 1
            ReDim m_shortProcess_Moni_ARM(i)(m_cSetCond.cDraConds.ItemByKey(1).cInfoCond.nNumOfCh - 1)
        Next i
    End Sub

    '--------------------------------------------------------------------------------
    '　機能：モニタの処理
    '　引数：なし
    '　戻値：なし
    '　備考：
    '　　(注）モニタのキャンセルは"3"とする
    '--------------------------------------------------------------------------------
    Private Sub Moni(ByVal blnInitializeData As Boolean)
        ' m_blnProcess_Moni decides between starting and cancelling, so the same [モニタ] command
        ' toggles monitoring. After Start_Moni, the flag is tested again, and Start_Moni_SetForm
        ' runs only if monitoring actually became active; a failed start leaves the form as it
        ' was.
        If Not m_blnProcess_Moni Then
            '未動作の場合
            '[モニタ]で開始する
            Start_Moni(blnInitializeData)   'モニタ処理（スレッド動作）の開始
            'スレッドの正常開始時の処理
            If m_blnProcess_Moni Then Start_Moni_SetForm()
        Else
            Cancel_Moni()   'モニタ処理（スレッド動作）のキャンセル
        End If
    End Sub
#End Region

End Class
