' Runs an MDI parent window that loads recorded data files, shows each as graph windows and data
' list windows, and prints the active graph. Opening a file runs the header, data and text loaders
' in a fixed order into a clsDataInfo, which is registered in m_cDataInfos under the file path.
' Every child window carries a clsChildTag with a mark ("GRAPHTY" or "LIST") and that key. The tag
' lets the parent count windows, find them and drop a data entry once no window uses it. Graph
' windows report double-clicks back here to open the condition dialog, a data list or a graph
' extracted between the cursors, which gets its own derived key. Menu and button states are
' recomputed after each open and close.
Option Explicit On 
Option Strict On

Imports System.IO
Imports MyData
Imports MyUtility
Imports MyGraph
Imports MyDraLibrary
Imports MyXmlDocumentCS

Public Class mdiData
	''' <summary>
	''' Values are used directly as indexes into ImageList32 and ImageList16, so their order must
	''' match the order of the images in those lists.
	''' </summary>
	Private Enum eImageNum
		nOpen = 0
		nPrint
		nEdit
		nGraphTY
		nGraphTYCond
		nDataList
	End Enum
	Private Declare Auto Function DestroyIcon Lib "user32.dll" (ByVal handle As IntPtr) As Boolean
	''' <summary>
	''' Resources come from the assembly's ".resData" resource set; every lookup in this form passes
	''' Global_CI as the culture.
	''' </summary>
	Private m_cLocRM As New Resources.ResourceManager(Me.GetType.Assembly.GetName.Name & ".resData", Me.GetType.Assembly)
	Private m_blnInitSetControlinForm As Boolean = False
	''' <summary>
	''' Handed to both SetExplanatoryText_Graph calls when text information is built.
	''' </summary>
	Private m_sFourHypen As String = "----"
	''' <summary>
	''' This and the other write-only properties must be set before the form loads, because
	''' mdiData_Load and SetFormTitle read the backing fields.
	''' </summary>
	Friend WriteOnly Property sMeText() As String
		Set(ByVal sMeText As String)
			m_sMeText = sMeText
		End Set
	End Property
	Friend WriteOnly Property cEnvironPersonal() As clsEnvironPersonal
		Set(ByVal cEnvironPersonal As clsEnvironPersonal)
			m_cEnvironPersonal = cEnvironPersonal
		End Set
	End Property
	Friend WriteOnly Property cEnviron() As clsEnviron
		Set(ByVal cEnviron As clsEnviron)
			m_cEnviron = cEnviron
		End Set
	End Property
	Friend WriteOnly Property sTempPath() As String
		Set(ByVal sTempPath As String)
			m_sTempPath = sTempPath
		End Set
	End Property
	Friend WriteOnly Property cExtns() As clsExtns
		Set(ByVal cExtns As clsExtns)
			m_cExtns = cExtns
		End Set
	End Property
	'------------------------------------------------------------------------------
	'	フォームタイトルの設定（初期起動時に実行）
	'------------------------------------------------------------------------------
	Private Sub SetFormTitle()
		Me.Text = m_sMeText
		btnOpen.Text = m_cLocRM.GetString("btnOpen.Text", Global_CI)
		btnPrint.Text = m_cLocRM.GetString("btnPrint.Text", Global_CI)
		btnEdit.Text = m_cLocRM.GetString("btnEdit.Text", Global_CI)
		ToolStripStatusLabel.Text = String.Empty
		btnEdit.Visible = False
	End Sub
	''' <summary>
	''' ボタン、メニュー等、フォームにコントロールを設定する
	''' </summary>
	''' <remarks>フォームロード時のみ実行すればいいのか？必ず実行する必要あり。</remarks>
	Private Sub SetControlinForm()
		' Images are taken by eImageNum index, so ImageList32 must hold at least the open, print
		' and edit images.
		btnOpen.Image = ImageList32.Images(eImageNum.nOpen)
		btnPrint.Image = ImageList32.Images(eImageNum.nPrint)
		btnEdit.Image = ImageList32.Images(eImageNum.nEdit)
		' MenuAdd must run first, because SetEnabled_MenuWindow reads the Window menu items it
		' creates.
		MenuAdd()
		SetEnabled_MenuWindow()
	End Sub
	''' <summary>
	''' フォームにコントロールを設定した後の初期設定
	''' </summary>
	Private Sub InitSetControlinForm()
		m_blnInitSetControlinForm = False
		m_blnInitSetControlinForm = True
	End Sub
	''' <summary>
	''' nForm is the number of child windows to discount; close handlers pass 1 because the closing
	''' window can still be counted. For example, with two graphs open and one closing, 2 &gt; 1, so
	''' Edit stays enabled if a child is active.
	''' </summary>
	Private Sub SetButtonAndMenu_ByChildForm(ByVal nForm As Integer)
		If (GetCount_ChildForm(m_sMark_GraphTY) + GetCount_ChildForm(m_sMark_DataList)) <= nForm Then
			btnEdit.Enabled = False
			menuEdit.Enabled = False
		Else
			If ActiveMdiChild Is Nothing Then
				btnEdit.Enabled = False
				menuEdit.Enabled = False
			Else
				btnEdit.Enabled = True
				menuEdit.Enabled = True
			End If
		End If
	End Sub
	''' <summary>
	''' 同じマーク、キーの子画面があるかどうかを返す（指定時は最初の子画面をアクティブにする）
	''' </summary>
	''' <param name="sMark">対象の子画面を決めるマーク</param>
	''' <param name="sKey">対象の子画面を決めるキー</param>
	Private Function GetViewBoolean(ByVal sMark As String, ByVal sKey As String, _
								 ByVal blnActivate_ChildFormExists As Boolean) As Boolean

		' 対象の子画面があるかどうか調べる
		Dim blnExists As Boolean = False
		' A child whose Tag is not a clsChildTag throws inside the Try and is skipped; the loop
		' stops at the first match, so at most one window is activated.
		For Each chForm As Form In MdiChildren
			Try
				If CType(chForm.Tag, clsChildTag).Check(sMark, sKey) = True Then
					If blnActivate_ChildFormExists = True Then
						chForm.Activate()
					End If
					blnExists = True
					Exit For
				Else
					' なにもしない
				End If
			Catch ex As Exception
				' なにもしない
			End Try
		Next
		' 結果を返す
		Return blnExists
	End Function
	''' <summary>
	''' 同じマーク、キーの同じ子画面の数を調べる
	''' </summary>
	''' <param name="sMark">対象の子画面を決めるマーク</param>
	''' <param name="sKey">対象の子画面を決めるキー</param>
	Private Function GetCount_ChildForm(ByVal sMark As String, ByVal sKey As String) As Integer

		' Counts only children whose mark matches first, then filters them by key through
		' clsChildTag.Check.
		Dim nCount As Integer
		For Each chForm As Form In MdiChildren
			If GetViewBoolean(sMark, chForm) = True Then
				If CType(chForm.Tag, clsChildTag).Check(sMark, sKey) = True Then
					nCount += 1
				End If
			End If
		Next
		Return nCount
	End Function
	''' <summary>
	''' 指定されたフォームと同じマークが入っている場合にはTrueを返す
	''' </summary>
	''' <param name="sMark">チェックするマーク</param>
	''' <param name="f">チェックする子画面</param>
	Private Function GetViewBoolean(ByVal sMark As String, ByVal f As Form) As Boolean

		Dim blnExists As Boolean
		Try
			' A Nothing form or a Tag that is not a clsChildTag raises an exception, and that case
			' returns False.
			If CType(f.Tag, clsChildTag).sMark = sMark Then
				blnExists = True
			Else
				blnExists = False
			End If
		Catch ex As Exception
			blnExists = False
		End Try
		Return blnExists
	End Function
	''' <summary>
	''' 同じマークの同じ子画面の数を調べる
	''' </summary>
	''' <param name="sMark">対象の子画面を決めるマーク</param>
	Private Function GetCount_ChildForm(ByVal sMark As String) As Integer

		Dim nCount As Integer
		For Each chForm As Form In MdiChildren
			If GetViewBoolean(sMark, chForm) = True Then
				nCount += 1
			End If
		Next
		Return nCount
	End Function
	''' <summary>
	''' アクティブな子画面を返す
	''' </summary>
	''' <param name="sMark">アクティブかどうか調べる子画面を絞る為のマーク</param>
	Private Function GetActiveMdiChild(ByVal sMark As String) As Form
		' When no child is active, fChild is Nothing and the overload below returns False, so the
		' caller gets Nothing.
		Dim fChild As Form = ActiveMdiChild
		If GetViewBoolean(sMark, fChild) = True Then
			Return fChild
		Else
			Return Nothing
		End If
	End Function

#Region "グラフ"
	''' <summary>
	''' Only ever incremented, so window numbers in titles keep rising across the session and are
	''' not reused after a window closes.
	''' </summary>
	Private m_nChildGraphTY_Count As Integer = 0
	Private m_sMark_GraphTY As String = "GRAPHTY"
	Private Sub OpenChildForm_GraphTY(ByVal c As clsDataInfo)

		m_nChildGraphTY_Count += 1
		' Keys of extracted graphs carry "/n" suffixes, so the key without them names the window
		' (a path here may hold "/" too). Example: "D:\d\run1.abc/1/2" gives "run1".
		Dim sTitle As String = Path.GetFileNameWithoutExtension(System.Text.RegularExpressions.Regex.Replace(c.sKey, "(/\d+)+$", ""))
		' A fresh condition is built for each new graph, and each Y axis takes the series name and
		' unit from the data's conditions by its channel number.
		Dim cGraphTYCond As New clsGraphTYCond
		For Each cAxisCond As clsAxisCond In cGraphTYCond.cYAxisConds.GetValueList
			cAxisCond.sName = c.cDraConds.GetName_FromSeries(cAxisCond.nCh)
			cAxisCond.sUnit = c.cDraConds.GetUnit_FromSeries(cAxisCond.nCh)
		Next
		' 子画面生成
		Dim f As New frmGraphTY
		' The tag is what the count, lookup and close logic rely on, so every graph child must get
		' one before it is shown.
		Dim ct As New clsChildTag(m_sMark_GraphTY, c.sKey, m_nChildGraphTY_Count)

		With f
			.MdiParent = Me
			.Text = m_cLocRM.GetString("S002", Global_CI) & "(" & m_nChildGraphTY_Count.ToString & ") - " & sTitle
			.Tag = ct
			' データ受け渡し
			.cDatas = c.cDatas
			.cDraConds = c.cDraConds
			.cGraphTYCond = cGraphTYCond
			.cExpTexts = c.cExpTexts
			.nFlagMoniOrGraph = frmGraphTY.eMoniOrGraph.nGraph
			' イベント設定
			AddHandler .evtDoubleClick, AddressOf DoubleClick_GraphTY
			' イベント設定
			AddHandler .FormClosed, AddressOf CloseChildFrom_GraphTY
			' アイコン設定
			SetIcon(.Icon, CType(ImageList16.Images(eImageNum.nGraphTY), Bitmap))
			' Show comes before SetEnabled_MenuWindow so the new child is already counted when the
			' Window menu is enabled.
			.Show()
		End With
		SetEnabled_MenuWindow()
	End Sub
	''' <summary>
	''' 抽出グラフ作成用
	''' </summary>
	Private Sub OpenChildForm_GraphTY(ByVal c As clsDataInfo, ByVal f_Ref As frmGraphTY)
		m_nChildGraphTY_Count += 1
		' Same title rule as the first overload, applied to the extracted key, so an extracted
		' graph shows the source file name.
		Dim sTitle As String = Path.GetFileNameWithoutExtension(System.Text.RegularExpressions.Regex.Replace(c.sKey, "(/\d+)+$", ""))
		Dim cGraphTYCond As New clsGraphTYCond
		' The extracted graph starts with the axis settings of the graph it was taken from, not
		' with defaults.
		cGraphTYCond.CopyProperties(f_Ref.cGraphTYCond)
		' 子画面生成
		Dim f As New frmGraphTY
		Dim ct As New clsChildTag(m_sMark_GraphTY, c.sKey, m_nChildGraphTY_Count)

		With f
			.MdiParent = Me
			.Text = m_cLocRM.GetString("S002", Global_CI) & "(" & m_nChildGraphTY_Count.ToString & ") - " & sTitle
			.Tag = ct
			' データ受け渡し
			.cDatas = c.cDatas
			.cDraConds = c.cDraConds
			.cGraphTYCond = cGraphTYCond
			.cExpTexts = c.cExpTexts
			.nFlagMoniOrGraph = frmGraphTY.eMoniOrGraph.nGraph
			' イベント設定
			AddHandler .evtDoubleClick, AddressOf DoubleClick_GraphTY
			' イベント設定
			AddHandler .FormClosed, AddressOf CloseChildFrom_GraphTY
			' アイコン設定
			SetIcon(.Icon, CType(ImageList16.Images(eImageNum.nGraphTY), Bitmap))
			.Show()
		End With
		SetEnabled_MenuWindow()
	End Sub
	''' <summary>
	''' グラフの子画面で閉じるボタンを押したときに呼ばれる処理
	''' </summary>
	Private Sub CloseChildFrom_GraphTY(ByVal sender As Object, ByVal e As FormClosedEventArgs)

		Dim frmMe As frmGraphTY = CType(sender, frmGraphTY)
		' The handler is detached first so this form's close is handled once.
		RemoveHandler frmMe.FormClosed, AddressOf CloseChildFrom_GraphTY
		' ボタンやメニュー項目設定
		SetButtonAndMenu_ByChildForm(1)
		SetEnabled_MenuWindow(frmMe)
		Dim sKey As String = CType(frmMe.Tag, clsChildTag).sKey
		' The data entry is dropped only when the count of graph windows with this key is exactly
		' one and no list window shows the key. A second graph on the same file therefore keeps
		' the data alive.
		If GetCount_ChildForm(m_sMark_GraphTY, sKey) = 1 Then
			If GetViewBoolean(m_sMark_DataList, sKey, False) = False Then
				' このデータキーを削除
				m_cDataInfos.RemoveBykey(sKey)
			End If
		End If
		' アイコン削除
		ResetIcon(frmMe.Icon)
		' 変数破棄
		frmMe = Nothing
	End Sub
#End Region

#Region "リスト"
	Private m_nChildDataList_Count As Integer = 0
	Private m_sMark_DataList As String = "LIST"
	''' <summary>
	''' Working copy of the personal environment, filled in mdiData_Load; its path is where the open
	''' dialog starts.
	''' </summary>
	Private m_cTempEnvironPersonal As New clsEnvironPersonal

	Private Sub OpenChildForm_DataLIst(ByVal c As clsDataInfo)

		' Only one list per key: if one already exists it is activated (the True argument), and
		' nothing new is created.
		If GetViewBoolean(m_sMark_DataList, c.sKey, True) = False Then
			m_nChildDataList_Count += 1
			Dim sTitle As String = Path.GetFileNameWithoutExtension(System.Text.RegularExpressions.Regex.Replace(c.sKey, "(/\d+)+$", ""))
			' 子画面生成
			Dim f As New frmDataList
			Dim ct As New clsChildTag(m_sMark_DataList, c.sKey, m_nChildDataList_Count)

			With f
				.MdiParent = Me
                .Text = m_cLocRM.GetString("S003", Global_CI) & "(" & m_nChildDataList_Count.ToString & ") - " & sTitle
				.Tag = ct
				.cDatas = c.cDatas
				.cDraConds = c.cDraConds
				' イベント設定
				AddHandler .FormClosed, AddressOf CloseChildFrom_DataList
				' アイコン設定
				SetIcon(.Icon, CType(ImageList16.Images(eImageNum.nDataList), Bitmap))
				.Show()
			End With
			SetEnabled_MenuWindow()
		End If

	End Sub

	Private Sub CloseChildFrom_DataList(ByVal sender As Object, ByVal e As FormClosedEventArgs)
		Dim frmMe As frmDataList = CType(sender, frmDataList)
		RemoveHandler frmMe.FormClosed, AddressOf CloseChildFrom_DataList
		' ボタンやメニュー項目設定
		SetButtonAndMenu_ByChildForm(1)
		SetEnabled_MenuWindow(frmMe)
		Dim sKey As String = CType(frmMe.Tag, clsChildTag).sKey
		' Unlike the graph handler, there is at most one list per key, so the only check is that
		' no graph window still uses the key.
		If GetViewBoolean(m_sMark_GraphTY, sKey, False) = False Then
			' このデータキーを削除
			m_cDataInfos.RemoveBykey(sKey)
		End If
		' アイコン削除
		ResetIcon(frmMe.Icon)
		' 変数破棄
		frmMe = Nothing
	End Sub
#End Region

#Region "子Form操作イベント"
	''' <summary>
	''' sMsg selects the action raised by the graph window; any other string is ignored.
	''' </summary>
	Private Sub DoubleClick_GraphTY(ByVal sender As Object, ByVal sMsg As String)

		Dim frmMe As frmGraphTY = CType(sender, frmGraphTY)
		' どの部分がクリックされたか調べる
		Select Case sMsg
			Case "GraphTYCond"
				' グラフ条件
				Open_GraphTYCond(frmMe)
			Case "DataList"
				' データリスト
				Dim sKey As String = CType(frmMe.Tag, clsChildTag).sKey
				' Opens the list for the data of this graph, or activates the list already shown
				' for that key.
				OpenChildForm_DataLIst(m_cDataInfos.ItemByKey(sKey))
			Case "ExtractionGraphTY"
				' 抽出
				Dim nStartPoint As Integer = frmMe.uMyGraphAnyTY.nIndex_CursorBegin
				Dim nEndPoint As Integer = frmMe.uMyGraphAnyTY.nIndex_CursorEnd
				Dim c As clsDataInfo = Nothing
				Dim sKey As String = CType(frmMe.Tag, clsChildTag).sKey
				Dim cRef As clsDataInfo = m_cDataInfos.ItemByKey(sKey)
				SetDataInfo_ForExtractionGraphTY(c, cRef, nStartPoint, nEndPoint)
				' The reference form is passed so the new graph copies its axis conditions.
				OpenChildForm_GraphTY(c, frmMe)
		End Select
	End Sub

	Private Sub Open_GraphTYCond(ByVal fGraphTY As frmGraphTY)
		'
		' GraphTY条件　画面表示
		'
		' set条件変更使用子画面グラフ
		m_fGraphTY_SetTarget = fGraphTY
		Dim sKey As String = CType(fGraphTY.Tag, clsChildTag).sKey
		Dim frmTempGraphTYCond As New frmGraphTYCond
		SetIcon(frmTempGraphTYCond.Icon, CType(ImageList16.Images(eImageNum.nGraphTYCond), Bitmap))
		With frmTempGraphTYCond
			' The dialog is handed the graph's own condition object, and Change_GraphTYCond
			' re-applies it through Setting.
			.cGraphTYCond = fGraphTY.cGraphTYCond
			.blnMoni_MainDlg = False
			.cDraConds = m_cDataInfos.ItemByKey(sKey).cDraConds
			.cDraCtrls = Nothing
			.blnXMoniSet = False
			.Text = m_cLocRM.GetString("S004", Global_CI) & " - " & m_cLocRM.GetString("S002", Global_CI) & " - " & System.IO.Path.GetFileNameWithoutExtension(System.Text.RegularExpressions.Regex.Replace(sKey, "(/\d+)+$", ""))

			AddHandler .FormClosed, AddressOf Closed_GraphTYCond
			AddHandler .evtChange, AddressOf Change_GraphTYCond
			' Modal, so Dispose runs only after the dialog closes and Closed_GraphTYCond has
			' released its icon.
			.ShowDialog(Me)
		End With
		frmTempGraphTYCond.Dispose()
		frmTempGraphTYCond = Nothing

	End Sub
	Private Sub Closed_GraphTYCond(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)

		Dim frmChild As frmGraphTYCond = CType(sender, frmGraphTYCond)

		RemoveHandler frmChild.FormClosed, AddressOf Closed_GraphTYCond
		ResetIcon(frmChild.Icon)

	End Sub
	Private m_fGraphTY_SetTarget As frmGraphTY
	Private Sub Change_GraphTYCond(ByVal sender As Object, ByVal blnChange_XAxisMoniCond_MaxDiv As Boolean)

		' 条件が変更された時の処理
		Dim uMyGraph As uctlMyGraphNTY = m_fGraphTY_SetTarget.uMyGraphAnyTY
		' The cursor state is saved before Setting and turned off, then restored with the same
		' positions only when it was on (nFlag = 1).
		Dim nFlag As Integer = uMyGraph.nCursorOnOff
		Dim sngCursorBegin As Single = uMyGraph.sngCursorBegin
		Dim sngCursorEnd As Single = uMyGraph.sngCursorEnd
		uMyGraph.SetCursorOff()

		' 再設定
		m_fGraphTY_SetTarget.Setting()

		If nFlag = 1 Then
			uMyGraph.SetCursorOn(sngCursorBegin, sngCursorEnd)
		End If
		uMyGraph = Nothing
	End Sub
#End Region


	''' <summary>
	''' Maps each file path, or derived extraction key, to its loaded clsDataInfo; created in the
	''' constructor and shared by all child windows.
	''' </summary>
	Private m_cDataInfos As clsDataInfoCollection
	Private Sub ViewGraphTY()
		Dim sKey As String = String.Empty
		Dim cDataInfo As clsDataInfo = Nothing
		Dim s() As String
		Dim cFileDialog As New clsFileDialog
		Dim sMessage As String = "データファイルを設定してください。"
		Try
			s = cFileDialog.OpenMulti(m_cTempEnvironPersonal.sPath_ForWrite, String.Empty, m_cExtns.sHed, sMessage)

			' A single empty entry is treated as no selection, so nothing is loaded.
			If s.Length <> 1 OrElse s(0) <> String.Empty Then
				Cursor.Current = Cursors.WaitCursor
				For Each sTemp As String In s
					sKey = sTemp

					' A path already in the collection reuses its loaded data, so opening the same
					' file again only adds another graph window.
					If m_cDataInfos.Count > 0 Then
						' 二度目以降の処理
						cDataInfo = m_cDataInfos.ItemByKey(sKey)
						If cDataInfo Is Nothing Then
							SetDataInfo(cDataInfo, sKey)
						End If
					Else
						' 初回の処理
						SetDataInfo(cDataInfo, sKey)
					End If
					' データキーの登録
					m_cDataInfos.Add(sKey, cDataInfo)
					' 子画面生成
					OpenChildForm_GraphTY(cDataInfo)
				Next
			End If
		Catch ex As Exception
			MessageBox.Show(m_cLocRM.GetString("S005", Global_CI), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
		End Try
		cFileDialog = Nothing
		' ボタンとメニュー設定
		SetButtonAndMenu_ByChildForm(0)
	End Sub

	''' <summary>
	''' Fills a new clsDataInfo from the files that share the key's base name, in the order marked
	''' below. The header must be loaded first, because it fills cDraConds, which the data loader
	''' and text builder both use.
	''' </summary>
	Private Sub SetDataInfo(ByRef cDataInfo As clsDataInfo, ByVal sKey As String)
		' 実データを読み込んで生成
		Dim cDataTool As clsDataTool
		cDataInfo = New clsDataInfo
		With cDataInfo
			.sKey = sKey

			'-- 上から順番に変更しないでください --'

			' dra.condファイルの読込後にデータ属性が設定される
			Dim cDraHdr As New clsDraFileHeader
			' Everything before the last "." plus the header extension. A key with no "." makes
			' Substring throw, which ViewGraphTY's Catch reports.
			Dim sDataFileName As String = sKey.Substring(0, sKey.LastIndexOf("."c) _
																	 ) & m_cExtns.sHed
			Dim sPFVer As String = String.Empty
			cDraHdr.LoadHeader(sDataFileName, sPFVer)
			cDraHdr.SetDraCond(sPFVer, .cDraConds)
			' 一時ディレクトリを作成する（初期化含む）
			If Directory.Exists(m_sTempPath) = True Then
				Directory.Delete(m_sTempPath, True)
			End If
			Directory.CreateDirectory(m_sTempPath)
			' dat(single版）読込
			sDataFileName = sKey.Substring(0, sKey.LastIndexOf("."c) _
																	 ) & m_cExtns.sDat
			Dim cDraData As New clsDraFileData
			cDraData.sTempPath = m_sTempPath
			cDraData.sExtnTempSingle = m_cExtns.sTempSingle
			' Data is first written to temp single files and then read back into items by
			' MakeDatas_FromTempSingleFile, so both need the same temp path.
			cDraData.LoadData_ToTempSingleFile(sDataFileName, .cDraConds)
			' データアイテム生成
			cDataTool = New clsDataTool
			cDataTool.MakeDatas_FromTempSingleFile(.cDatas, .cDraConds, _
										 m_sTempPath, m_cExtns, False)
			'テキスト情報生成
			.cExpTexts.CreateExplanatoryText(.cDraConds)
			.cExpTexts.SetExplanatoryText_Graph(.cDraConds, .cDatas, m_sFourHypen)

			' データキーの登録
			m_cDataInfos.Add(sKey, cDataInfo)
		End With
	End Sub

	''' <summary>
	''' Builds a data set for an extracted graph from an already loaded source. It reuses the
	''' source's conditions and copies the time item and every channel switched on, then limits the
	''' view to the given point range.
	''' </summary>
	Private Sub SetDataInfo_ForExtractionGraphTY(ByRef cDataInfo As clsDataInfo, _
														  ByRef cDataInfoRef As clsDataInfo, _
														  ByVal nStartPoint As Integer, _
														  ByVal nEndPoint As Integer)

		' 実データを読み込んで生成
		Dim sKey As String

		' Builds the extracted key by appending a number to the whole source key. The number is
		' the first "/n" suffix plus one (a path here may hold "/" too). Example: "x" gives "x/1",
		' and "x/1" gives "x/1/2". If that key is already in use, the number is raised until the
		' key is free.
		Dim mSuffix As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(cDataInfoRef.sKey, "/(\d+)(/\d+)*$")
		' Group 1 is the first number in the trailing run of "/n" suffixes. For example, "x/1/2"
		' gives 1 + 1 = 2, so the candidate key is "x/1/2/2".
		Dim nNo As Integer = If(mSuffix.Success, Integer.Parse(mSuffix.Groups(1).Value) + 1, 1)
		sKey = cDataInfoRef.sKey & "/" & nNo.ToString
		Do While m_cDataInfos.ItemByKey(sKey) IsNot Nothing
			nNo += 1
			sKey = cDataInfoRef.sKey & "/" & nNo.ToString
		Loop

		' 新しいcDataInfoObjectを生成
		cDataInfo = New clsDataInfo
		With cDataInfo
			.sKey = sKey
			' DraCond Set
			.cDraConds = Nothing
			.cDraConds = cDataInfoRef.cDraConds

			' Datas Set Start
			.cDatas = Nothing
			.cDatas = New clsItemCollection
			.cDatas.Clear()
			' ここから※
			Dim sngTempArray(0) As Single
			' time設定
			Dim cItemSingleTime As New clsItemSingle
			' Key 0 holds the time axis and is always copied, whatever the channel switches say.
			.cDatas.Add(0, cItemSingleTime)
			cDataInfoRef.cDatas.GetDataArrayByKey(0, sngTempArray)
			.cDatas.SetDataArrayByKey(0, sngTempArray)
			.cDatas.SetNameByKey(0, cDataInfoRef.cDatas.GetNameByKey(0))
			.cDatas.SetUnitByKey(0, cDataInfoRef.cDatas.GetUnitByKey(0))
			.cDatas.SetFormatByKey(0, cDataInfoRef.cDatas.GetFormatByKey(0))
			cItemSingleTime = Nothing
			' ch(=series)設定
			Dim cItemSingle As clsItemSingle

			' Walks every recorder's channel conditions; only channels with nOnOff = 1 are copied,
			' keyed by their series number.
			For Each cDraCond As clsDraCond In cDataInfoRef.cDraConds.GetValueList
				For Each cDraChCond As clsDraChCond In cDraCond.cDraChConds.GetValueList
					If cDraChCond.nOnOff = 1 Then
						cItemSingle = New clsItemSingle
						.cDatas.Add(cDraChCond.nChSeries, cItemSingle)
						cDataInfoRef.cDatas.GetDataArrayByKey(cDraChCond.nChSeries, sngTempArray)
						.cDatas.SetDataArrayByKey(cDraChCond.nChSeries, sngTempArray)
						cItemSingle.nChSeries = cDraChCond.nChSeries
						cItemSingle.sName = cDataInfoRef.cDatas.GetNameByKey(cDraChCond.nChSeries)
						cItemSingle.sUnit = cDataInfoRef.cDatas.GetUnitByKey(cDraChCond.nChSeries)
						cItemSingle.sFormat = cDataInfoRef.cDatas.GetFormatByKey(cDraChCond.nChSeries)
						cItemSingle = Nothing
					End If

				Next
				' ※から※ここまで一つのDraCond、つまり一つの記録器の処理
				' →※　繰り返し　最大記録器数分

			Next
			' Datas Set End
			.cDatas.SetHoleData(Single.PositiveInfinity)
			.cDatas.SetViewStartPoint(nStartPoint)
			.cDatas.SetViewEndPoint(nEndPoint)
			' Called last, after the hole value and the view start and end points are set.
			.cDatas.SetMaxMin()
			'テキスト情報生成
			.cExpTexts.CreateExplanatoryText(.cDraConds)
			.cExpTexts.SetExplanatoryText_Graph(.cDatas, m_sFourHypen)

			' データキーの登録
			m_cDataInfos.Add(sKey, cDataInfo)
		End With
	End Sub

	Private Sub EditTestData()
		' Acts only if at least one graph or list window exists, and only on the active one; any
		' other active child does nothing.
		If (GetCount_ChildForm(m_sMark_GraphTY) + GetCount_ChildForm(m_sMark_DataList)) >= 1 Then
			' アクティブなフォームチェック
			Dim fChildTarget As Form = ActiveMdiChild
			If GetViewBoolean(m_sMark_GraphTY, fChildTarget) = True Then
				' GraphTY Active
				Open_TestDataEdit(CType(fChildTarget.Tag, clsChildTag).sKey)
			ElseIf GetViewBoolean(m_sMark_DataList, fChildTarget) = True Then
				' DataList Active
				Open_TestDataEdit(CType(fChildTarget.Tag, clsChildTag).sKey)
			End If
		End If
	End Sub
	Private Sub Open_TestDataEdit(ByVal sKey As String)
		Dim cDataInfo As clsDataInfo = m_cDataInfos.ItemByKey(sKey)

	End Sub

	Private Sub PrintTestData(ByVal nPrintType As Integer)

		' Printing needs the active child to be a graph window; a list or no active child shows
		' the S008 message instead.
		Dim f As frmGraphTY = CType(GetActiveMdiChild(m_sMark_GraphTY), frmGraphTY)
		If f Is Nothing Then
			MessageBox.Show( _
				m_cLocRM.GetString("S008", Global_CI), _
				m_sMeText, MessageBoxButtons.OK, MessageBoxIcon.Error)
			Exit Sub
		End If

		Dim myPrint As New clsProcess_Print
		myPrint.cDataInfo = m_cDataInfos.ItemByKey(CType(f.Tag, clsChildTag).sKey)
		myPrint.cGraphTYCond = f.cGraphTYCond
		myPrint.fOwner = Me
		' Status text from the print process can arrive from another thread, which
		' SetStringStatusLabel marshals back to the UI thread.
		AddHandler myPrint.evtSetStringStatusLabel, AddressOf SetStringStatusLabel
		myPrint.PrintTestData(nPrintType)
	End Sub
#Region "Icon設定・解除"
	''' <summary>
	''' GetHicon creates a native icon handle that Icon.FromHandle does not own. ResetIcon must
	''' later free it with DestroyIcon. Passing a form's Icon property ByRef writes the new icon
	''' back into the property.
	''' </summary>
	Private Sub SetIcon(ByRef newIcon As Icon, ByVal bmp As Bitmap)
		Dim ip As System.IntPtr = bmp.GetHicon()
		newIcon = Icon.FromHandle(ip)
	End Sub
	Private Sub ResetIcon(ByRef newIcon As Icon)
		DestroyIcon(newIcon.Handle)
	End Sub
#End Region


	Private m_sMeText As String
	Private m_cEnviron As clsEnviron
	Private m_cEnvironPersonal As clsEnvironPersonal
	Private m_sTempPath As String
	Private m_cExtns As clsExtns
	Private menuFile As ToolStripMenuItem
	Private menuOpen As ToolStripMenuItem
	Private menuPrintPreview As ToolStripMenuItem
	Private menuPrint As ToolStripMenuItem
	Private menuEdit As ToolStripMenuItem
	Private menuQuit As ToolStripMenuItem
	Private menuWindow As ToolStripMenuItem
	Private menuWindowCascade As ToolStripMenuItem
	Private menuWindowTileVerticle As ToolStripMenuItem
	Private menuWindowTileHorizontal As ToolStripMenuItem
	Private menuWindowArrangeIcons As ToolStripMenuItem
	Private menuWindowCloseAll As ToolStripMenuItem
	Private m_cCMenu As ContextMenu
	''' <summary>
	''' m_cDataInfos must exist before any file is opened, since every load and close path uses it.
	''' </summary>
	Public Sub New()

		' この呼び出しは、Windows フォーム デザイナで必要です。
		InitializeComponent()

		' InitializeComponent() 呼び出しの後で初期化を追加します。
		m_cDataInfos = New clsDataInfoCollection
		m_cCMenu = New ContextMenu
	End Sub

	Private Sub mdiData_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		Select Case e.CloseReason
			' Only a user close asks for confirmation; other close reasons close without a prompt.
			Case CloseReason.UserClosing
				Dim nReturn As Integer = MessageBox.Show(m_cLocRM.GetString("S006", Global_CI), _
												m_sMeText, MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
				If nReturn = DialogResult.No Then
					e.Cancel = True
				End If
			Case Else
				'なにもしない
		End Select
	End Sub

	''' <summary>
	''' Order matters: the menus built in SetControlinForm must exist before
	''' SetButtonAndMenu_ByChildForm sets menuEdit.
	''' </summary>
	Private Sub mdiData_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		' The copy is taken at load, so m_cEnvironPersonal must be set before the form is shown.
		m_cTempEnvironPersonal.CopyProperties(m_cEnvironPersonal)

		' フォームタイトル設定
		SetFormTitle()

		' フォームコントロール設定	
		SetControlinForm()

		' フォームセットアップ後の初期設定
		InitSetControlinForm()
		' ボタンの状態変更関数
		SetButtonAndMenu_ByChildForm(0)

	End Sub

	Private Sub btnView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click

		ViewGraphTY()

	End Sub

	Private Sub btnPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrint.Click

		PrintTestData(clsProcess_Print.ePrintType.nPrintOnly)

	End Sub

	Private Sub btnEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEdit.Click

		EditTestData()

	End Sub

	''' <summary>
	''' Builds the File and Window menus at run time with localized text; handlers are wired through
	''' the constructor's click delegate.
	''' </summary>
	Private Sub MenuAdd()

		menuFile = New ToolStripMenuItem(m_cLocRM.GetString("menuFile.Text", Global_CI), _
								 Nothing, AddressOf MenuFile_Click)
		' リストMenu追加
		menuOpen = New ToolStripMenuItem(m_cLocRM.GetString("menuOpen.Text", Global_CI), _
									ImageList16.Images(eImageNum.nOpen), AddressOf MenuOpen_Click)
		menuPrintPreview = New ToolStripMenuItem(m_cLocRM.GetString("menuPrintPreview.Text", Global_CI), _
										 Nothing, AddressOf MenuPrintPreview_Click)
		menuPrint = New ToolStripMenuItem(m_cLocRM.GetString("menuPrint.Text", Global_CI), _
									 ImageList16.Images(eImageNum.nPrint), AddressOf MenuPrint_Click)
		menuEdit = New ToolStripMenuItem(m_cLocRM.GetString("menuEdit.Text", Global_CI), _
									 ImageList16.Images(eImageNum.nEdit), AddressOf MenuEdit_Click)
		menuQuit = New ToolStripMenuItem(m_cLocRM.GetString("menuQuit.Text", Global_CI), _
									 Nothing, AddressOf MenuQuit_Click)
		menuFile.DropDownItems.Add(menuOpen)
		menuFile.DropDownItems.Add(New ToolStripSeparator)
		menuFile.DropDownItems.Add(menuPrintPreview)
		menuFile.DropDownItems.Add(menuPrint)
		menuFile.DropDownItems.Add(New ToolStripSeparator)
		menuFile.DropDownItems.Add(menuQuit)
		MenuStrip.Items.Add(menuFile)
		' ウィンドウMenu追加
		menuWindow = New ToolStripMenuItem(m_cLocRM.GetString("menuWindow.Text", Global_CI), _
									 Nothing, AddressOf MenuWindow_Click)
		menuWindowCascade = New ToolStripMenuItem(m_cLocRM.GetString("menuWindowCascade.Text", Global_CI), _
										 Nothing, AddressOf MenuWindowCascade_Click)
		menuWindowTileVerticle = New ToolStripMenuItem(m_cLocRM.GetString("menuWindowTileVerticle.Text", Global_CI), _
										 Nothing, AddressOf MenuWindowTileVerticle_Click)
		menuWindowTileHorizontal = New ToolStripMenuItem(m_cLocRM.GetString("menuWindowTileHorizontal.Text", Global_CI), _
										 Nothing, AddressOf MenuWindowTileHorizontal_Click)
		menuWindowCloseAll = New ToolStripMenuItem(m_cLocRM.GetString("menuWindowCloseAll.Text", Global_CI), _
										 Nothing, AddressOf MenuWindowCloseAll_Click)
		menuWindowArrangeIcons = New ToolStripMenuItem(m_cLocRM.GetString("menuWindowArrangeIcons.Text", Global_CI), _
										 Nothing, AddressOf MenuWindowArrangeIcons_Click)
		menuWindow.DropDownItems.Add(menuWindowCascade)
		menuWindow.DropDownItems.Add(menuWindowTileVerticle)
		menuWindow.DropDownItems.Add(menuWindowTileHorizontal)
		menuWindow.DropDownItems.Add(menuWindowCloseAll)
		menuWindow.DropDownItems.Add(menuWindowArrangeIcons)
		MenuStrip.Items.Add(menuWindow)
		' Makes the Window menu also list the open MDI children.
		MenuStrip.MdiWindowListItem = menuWindow
	End Sub
	Private Sub MenuFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

	End Sub
	Private Sub MenuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		ViewGraphTY()

	End Sub
	Private Sub MenuPrintPreview_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		PrintTestData(clsProcess_Print.ePrintType.nPrintPreView)

	End Sub

	Private Sub MenuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		PrintTestData(clsProcess_Print.ePrintType.nPrintDialogAndPrint)
	End Sub

	Private Sub MenuEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		EditTestData()
	End Sub

	Private Sub MenuQuit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
		Me.Close()
	End Sub

	Private Sub MenuWindow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

	End Sub
	Private Sub MenuWindowCascade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		Me.LayoutMdi(MdiLayout.Cascade)

	End Sub
	Private Sub MenuWindowTileVerticle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		Me.LayoutMdi(MdiLayout.TileVertical)

	End Sub
	Private Sub MenuWindowTileHorizontal_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		Me.LayoutMdi(MdiLayout.TileHorizontal)

	End Sub
	Private Sub MenuWindowArrangeIcons_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		Me.LayoutMdi(MdiLayout.ArrangeIcons)

	End Sub
	Private Sub MenuWindowCloseAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

		' MdiChildren returns an array, so closing forms inside the loop does not change what is
		' walked. Each Close runs that child's close handler, which may drop its data entry.
		For Each chForm As Form In Me.MdiChildren
			chForm.Close()
		Next

	End Sub

	''' <summary>
	''' fClosing is a child being closed: it is not counted while it is still among the MDI
	''' children (under Mono it is already gone when FormClosed runs).
	''' </summary>
	Private Sub SetEnabled_MenuWindow(Optional ByVal fClosing As Form = Nothing)

		' Example: one graph open and being closed while still listed gives 1 <= 1, so the menu
		' items are disabled. If it is already gone, 0 <= 0 gives the same result.
		If (GetCount_ChildForm(m_sMark_GraphTY) + GetCount_ChildForm(m_sMark_DataList)) <= If(Array.IndexOf(MdiChildren, fClosing) >= 0, 1, 0) Then
			' 0枚
			menuWindowCascade.Enabled = False
			menuWindowTileVerticle.Enabled = False
			menuWindowTileHorizontal.Enabled = False
			menuWindowArrangeIcons.Enabled = False
			menuWindowCloseAll.Enabled = False
		Else
			' 1枚以上
			menuWindowCascade.Enabled = True
			menuWindowTileVerticle.Enabled = True
			menuWindowTileHorizontal.Enabled = True
			menuWindowArrangeIcons.Enabled = True
			menuWindowCloseAll.Enabled = True
		End If

	End Sub

	''' <summary>
	''' Event-handler form of the call, with the signature of evtSetStringStatusLabel; the sender is
	''' ignored.
	''' </summary>
	Private Sub SetStringStatusLabel(ByVal sender As Object, ByVal s As String)
		SetStringStatusLabel(s)
	End Sub
	Private Delegate Sub m_SetStringStatusLabel_Delegate(ByVal s As String)
	Private Sub SetStringStatusLabel(ByVal s As String)

		' When called off the UI thread, Invoke runs the update on the thread that created the
		' form and waits for it to finish.
		If Me.InvokeRequired Then
			' プロパティには、コントロールが作られたスレッド以
			' 外のスレッドからはアクセスできないので、Inovkeを使う
			Me.Invoke(New m_SetStringStatusLabel_Delegate _
			  (AddressOf SetStringStatusLabel_Sub), s)
		Else
			' インボークを使わなくてよい場合は、直接アクセスする
			SetStringStatusLabel_Sub(s)
		End If

	End Sub

	Private Sub SetStringStatusLabel_Sub(ByVal s As String)
		ToolStripStatusLabel.Text = s
	End Sub
End Class
