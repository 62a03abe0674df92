' Lists the data files in a source folder and the CSV files in a destination folder, and converts
' each checked source file into a CSV in the destination folder on a worker thread. Load sets the
' captions and list columns, then reads the starting paths from the settings object and fills both
' lists. Clicking Convert disables the form, shows a progress form and starts FileConv. FileConv
' reads the checked names back through Invoke, converts each file with clsDraFileToCsv and
' refreshes the destination list. FileConvEnd then runs on the UI thread to report the result and
' re-enable the form. cEnvironPersonal and cExtns must be assigned before the form loads, because
' Load dereferences them directly.
Option Strict On
Option Explicit On

Imports System.Threading
Imports System.IO
Imports MyUtility.ListViewItemComparer
Imports MyDraLibrary.clsDraFileToCsv
Imports System.Text

Public Class frmFileConv
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Every caption, column title and message text is looked up here, in the resFileConv resource
    ''' of this assembly, using the Global_CI culture.
    ''' </summary>
    Private m_cLocRM As New Resources.ResourceManager(Me.GetType.Assembly.GetName.Name & ".resFileConv", _
                                                      Me.GetType.Assembly)
    ''' <summary>
    ''' Stays False until InitSetControlinForm has filled the lists, so lvSource_ItemChecked ignores
    ''' check events raised during start-up.
    ''' </summary>
    Private m_blnInitSetControlinForm As Boolean = False '// フォームコントロール初期化設定済フラグ
    Private m_cEnvironPersonal As clsEnvironPersonal '// 処理時環境設定クラス
    ''' <summary>
    ''' Holds the source and destination folders; the browse buttons write the chosen folder back
    ''' into this shared object.
    ''' </summary>
    Friend WriteOnly Property cEnvironPersonal() As clsEnvironPersonal
        Set(ByVal Value As clsEnvironPersonal)
            m_cEnvironPersonal = Value
        End Set
    End Property
    '
    Private m_cExtns As clsExtns '// 拡張子クラス
    ''' <summary>
    ''' Supplies the extensions sDat and sCsv used to filter the lists and to name outputs, and
    ''' sHed, which is passed to the header check.
    ''' </summary>
    Friend WriteOnly Property cExtns() As clsExtns
        Set(ByVal Value As clsExtns)
            m_cExtns = Value
        End Set
    End Property
    '
    Private m_fProgress As frmProgress '// プログレスバーを表示したフォーム
    ''' <summary>
    ''' Fixed when Convert is clicked; the worker loops exactly this many times and reads the
    ''' checked item at each index.
    ''' </summary>
    Private m_nCount_FileConv As Integer '// ファイル変換ファイル数
    Private m_sAppExeName As String '// アプリケーション実行ファイル名
    ''' <summary>
    ''' Passed to clsFileInfo together with sHed when FileConv checks each source file's header.
    ''' </summary>
    Friend WriteOnly Property sAppExeName() As String
        Set(ByVal Value As String)
            m_sAppExeName = Value
        End Set
    End Property
    '
    Private m_cSetCond As clsSetCond '// グラフ描画設定
    Friend WriteOnly Property cSetCond() As clsSetCond
        Set(ByVal Value As clsSetCond)
            m_cSetCond = Value
        End Set
    End Property
    '
    Private m_cCMenu As New ContextMenu '// コンテキストメニュー

    Private Sub SetFormTitle()

        Me.Text = m_cLocRM.GetString("Me.Text", Global_CI)
        lblSourcePathTitle.Text = m_cLocRM.GetString("lblSourcePathTitle.Text", Global_CI)
        lblDestPathTitle.Text = m_cLocRM.GetString("lblDestPathTitle.Text", Global_CI)
        btnSourcePath.Text = "..."
        btnDestPath.Text = "..."
        grpSource.Text = m_cLocRM.GetString("grpSource.Text", Global_CI)
        grpDest.Text = m_cLocRM.GetString("grpDest.Text", Global_CI)
        lblSourceFileTitle.Text = m_cLocRM.GetString("lblSourceFileTitle.Text", Global_CI)
        lblDestFileTitle.Text = m_cLocRM.GetString("lblDestFileTitle.Text", Global_CI)
        lblComment.Text = m_cLocRM.GetString("lblComment.Text", Global_CI)
        btnConv.Text = m_cLocRM.GetString("btnConv.Text", Global_CI)
        btnClose.Text = m_cLocRM.GetString("btnClose.Text", Global_CI)

    End Sub

    ''' <summary>
    ''' Gives both lists the same five columns: name, size, modified time, a wide blank spacer and a
    ''' 1-pixel column holding a sortable timestamp. Only the source list has check boxes. Each call
    ''' adds the columns again, so it must run once; Load is the only caller.
    ''' </summary>
    Private Sub SetControlinForm()

        With Me.lvSource
            .Columns.Add(m_cLocRM.GetString("S001", Global_CI), 160, HorizontalAlignment.Left)
            .Columns.Add(m_cLocRM.GetString("S002", Global_CI), 70, HorizontalAlignment.Right)
            .Columns.Add(m_cLocRM.GetString("S003", Global_CI), 120, HorizontalAlignment.Left)
            .Columns.Add(String.Empty, 1000, HorizontalAlignment.Right)
            .Columns.Add(String.Empty, 1, HorizontalAlignment.Right)
            .View = View.Details
            .CheckBoxes = True
            .SmallImageList = Me.ImageList16
        End With
        With Me.lvDest
            .Columns.Add(m_cLocRM.GetString("S001", Global_CI), 160, HorizontalAlignment.Left)
            .Columns.Add(m_cLocRM.GetString("S002", Global_CI), 70, HorizontalAlignment.Right)
            .Columns.Add(m_cLocRM.GetString("S003", Global_CI), 120, HorizontalAlignment.Left)
            .Columns.Add(String.Empty, 1000, HorizontalAlignment.Right)
            .Columns.Add(String.Empty, 1, HorizontalAlignment.Right)
            .View = View.Details
            .CheckBoxes = False
            .SmallImageList = Me.ImageList16
        End With

    End Sub

    Private Sub InitSetControlinForm()

        ' The flag is cleared first, so the check events raised while the lists are filled do not
        ' reach SetEnabled_btnConv.
        m_blnInitSetControlinForm = False
        '// 初期パス設定
        lblSourcePath.Text = m_cEnvironPersonal.sPath_FileConvDat
        lblDestPath.Text = m_cEnvironPersonal.sPath_FileConvCsv
        '// 初期のdatファイルリスト表示
        Call Me.DispListView()
        '// コンテキストメニュー設定
        AddHandler m_cCMenu.Popup, AddressOf PopupEventHandler

        '// [変換]ボタン設定処理
        Call SetEnabled_btnConv()

        m_blnInitSetControlinForm = True

    End Sub

    Private Sub DispListView()

        ' Image index 0 marks source files and 1 marks destination files in ImageList16.
        Call DispListView(Me.lvSource, m_cEnvironPersonal.sPath_FileConvDat, m_cExtns.sDat, 0)
        Call DispListView(Me.lvDest, m_cEnvironPersonal.sPath_FileConvCsv, m_cExtns.sCsv, 1)

    End Sub

    Private Delegate Sub m_DispListView_Delegate(ByVal lv As ListView, ByVal sPath As String, ByVal sExtn As String, _
                                         ByVal nImageIndex As Integer)

    ''' <summary>
    ''' Can be called from the worker thread. Off the UI thread, it marshals the same four arguments
    ''' through Invoke to DispListView_Sub and blocks until the list is rebuilt.
    ''' </summary>
    Friend Sub DispListView(ByVal lv As ListView, ByVal sPath As String, ByVal sExtn As String, ByVal nImageIndex As Integer)

        If Me.InvokeRequired Then
            Dim d As New m_DispListView_Delegate(AddressOf DispListView_Sub)
            Me.Invoke(d, New Object() {lv, sPath, sExtn, nImageIndex})
            Return
        End If
        Call DispListView_Sub(lv, sPath, sExtn, nImageIndex)

    End Sub

    ''' <summary>
    ''' Clears the list and refills it with the files whose names match "*" plus the lower-cased
    ''' extension. For example, an extension of ".DAT" gives the pattern "*.dat". Any exception,
    ''' such as a missing folder, is swallowed and leaves the list empty. EndUpdate still runs, so
    ''' the list keeps redrawing.
    ''' </summary>
    Private Sub DispListView_Sub(ByVal lv As ListView, ByVal sPath As String, ByVal sExtn As String, ByVal nImageIndex As Integer)

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor    '// マウスカーソルを待機に
        Dim cLvItem As ListViewItem

        With lv
            .BeginUpdate()
            .Items.Clear()
            Try
                Dim di As New System.IO.DirectoryInfo(sPath)  '// DirectoryInfoオブジェクト作成
                '// ディレクトリにあるファイルを取得
                For Each f As System.IO.FileInfo In di.GetFiles("*" & sExtn.ToLower)
                    cLvItem = New ListViewItem
                    cLvItem.Text = f.Name
                    cLvItem.SubItems.Add(Me.SetByteToKByte(f.Length))
                    cLvItem.SubItems.Add(f.LastWriteTime.ToString)
                    cLvItem.SubItems.Add(String.Empty)
                    ' The hidden fifth column holds the full timestamp with milliseconds; 7 ms is
                    ' appended as "007". Because the fields run from year down to milliseconds
                    ' with fixed widths, text order matches time order.
                    cLvItem.SubItems.Add(f.LastWriteTime.ToString("yyyy/MM/dd HH:mm:ss." & _
                                                                   f.LastWriteTime.Millisecond.ToString("000")))
                    cLvItem.ImageIndex = nImageIndex
                    .Items.Add(cLvItem)
                    cLvItem = Nothing
                Next
                ' Assigning the comparer sorts the items at once by the hidden column 4. Clearing
                ' it afterwards keeps that order but stops automatic re-sorting as items change.
                lv.ListViewItemSorter = New MyUtility.ListViewItemComparer(4, 1)
                lv.ListViewItemSorter = Nothing
            Catch
            Finally

            End Try
            .EndUpdate()
        End With

    End Sub

    ''' <summary>
    ''' Rounds up to whole kilobytes: 0 bytes gives "0KB", 1 gives "1KB", 1024 gives "1KB" and 1025
    ''' gives "2KB", because any remainder from DivRem adds one.
    ''' </summary>
    Private Function SetByteToKByte(ByVal lFSize As Long) As String

        Dim lThirdLower As Long
        Dim lSecondUpper As Long

        lSecondUpper = Math.DivRem(lFSize, 1024, lThirdLower)
        If lThirdLower <> 0 Then
            lSecondUpper += 1
        End If

        Return lSecondUpper.ToString & "KB"

    End Function

    ''' <summary>
    ''' Convert can be clicked only while at least one source file is checked.
    ''' </summary>
    Private Sub SetEnabled_btnConv()

        If lvSource.CheckedItems.Count = 0 Then
            Me.btnConv.Enabled = False
        Else
            Me.btnConv.Enabled = True
        End If

    End Sub

    Private Sub SetEnabled_Me(ByVal blnPara As Boolean)

        Me.Enabled = blnPara

    End Sub

    ''' <summary>
    ''' Captions and columns must exist before InitSetControlinForm fills the lists. Setting Size
    ''' last raises Resize, which lays out the group boxes.
    ''' </summary>
    Private Sub frmFileConv_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Call SetFormTitle()
        Call SetControlinForm()
        Call InitSetControlinForm()

        Me.Size = New Size(785, 480)

    End Sub

    Private Sub frmFileConv_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' n1 is the width of each group box: the client width minus an 8-pixel margin, the Convert
        ' button and two 4-pixel gaps, halved. For example, a client width of 769 and a button
        ' width of 75 give (769 - 91) \ 2 = 339. n2 leaves room below the boxes for the Close
        ' button and its margins.
        Dim n1 As Integer = (Me.ClientRectangle.Width - (8 + Me.btnConv.Width + 4 + 4)) \ 2
        Dim n2 As Integer = Me.ClientRectangle.Height - (4 + Me.btnClose.Height + 8)

        With Me.grpSource
            .Location = New Point(4, 4)
            .Size = New Size(n1, n2)
        End With
        ' The Convert button sits in the 4-pixel gap between the two group boxes, 24 pixels below
        ' their top.
        Me.btnConv.Location = New Point(Me.grpSource.Left + grpSource.Width + 4, Me.grpSource.Top + 24)
        With Me.grpDest
            .Location = New Point(Me.btnConv.Left + Me.btnConv.Width + 4, 4)
            .Size = New Size(n1, n2)
        End With
        With Me.btnClose
            .Location = New Point(Me.ClientRectangle.Width - (.Width + 4), Me.grpDest.Top + Me.grpDest.Height + 4)
        End With
        Me.lblComment.Location = New Point(4, Me.grpSource.Top + Me.grpSource.Height + 8)

    End Sub

    Private Sub grpDest_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpDest.Resize

        ' Stacks the title label, then the path label beside a 40x40 browse button, then the
        ' file-list title; the list fills the rest of the box with a 4-pixel margin.
        Me.lblDestPathTitle.Location = New Point(4, 16)
        With Me.btnDestPath
            .Size = New Size(40, 40)
            .Location = New Point(Me.grpDest.ClientRectangle.Width - (.Width + 4), Me.lblDestPathTitle.Top + Me.lblDestPathTitle.Height)
        End With
        With Me.lblDestPath
            .Location = New Point(4, Me.lblDestPathTitle.Top + Me.lblDestPathTitle.Height)
            .Size = New Size(Me.btnDestPath.Left - .Left, 40)
        End With
        With Me.lblDestFileTitle
            .Location = New Point(4, Me.lblDestPath.Top + Me.lblDestPath.Height + 4)
        End With
        With Me.lvDest
            .Location = New Point(4, Me.lblDestFileTitle.Top + Me.lblDestFileTitle.Height)
            .Size = New Size(Me.grpDest.Width - (.Left + 4), Me.grpDest.Height - (.Top + 4))
        End With

    End Sub

    Private Sub grpSource_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpSource.Resize

        ' Same layout as the destination box, applied to the source controls.
        Me.lblSourcePathTitle.Location = New Point(4, 16)
        With Me.btnSourcePath
            .Size = New Size(40, 40)
            .Location = New Point(Me.grpSource.ClientRectangle.Width - (.Width + 4), Me.lblSourcePathTitle.Top + Me.lblSourcePathTitle.Height)
        End With
        With Me.lblSourcePath
            .Location = New Point(4, Me.lblSourcePathTitle.Top + Me.lblSourcePathTitle.Height)
            .Size = New Size(Me.btnSourcePath.Left - .Left, 40)
        End With
        With Me.lblSourceFileTitle
            .Location = New Point(4, Me.lblSourcePath.Top + Me.lblSourcePath.Height + 4)
        End With
        With Me.lvSource
            .Location = New Point(4, Me.lblSourceFileTitle.Top + Me.lblSourceFileTitle.Height)
            .Size = New Size(Me.grpSource.Width - (.Left + 4), Me.grpSource.Height - (.Top + 4))
        End With

    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' The form stays disabled until FileConvEnd re-enables it, so the checked items cannot change
    ''' while the worker reads them by index. The progress form is shown modelessly, owned by this
    ''' form, and Update paints it before the thread starts.
    ''' </summary>
    Private Sub btnConv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConv.Click

        '// フォーム制御
        Me.Enabled = False
        '// プログレスバー表示
        m_fProgress = New frmProgress
        With m_fProgress
            .Text = m_cLocRM.GetString("S004", Global_CI)
            .lblRead.Text = m_cLocRM.GetString("S005", Global_CI)
            .lblWrite.Text = m_cLocRM.GetString("S006", Global_CI)
            .nReadCount = Me.lvSource.CheckedItems.Count
            .Show(Me)
        End With
        Me.m_fProgress.Update()

        '// 変換ファイル数
        Me.m_nCount_FileConv = Me.lvSource.CheckedItems.Count
        '// スレッド生成
        Dim thFileConv As New Thread(New ThreadStart(AddressOf FileConv))
        thFileConv.Start()

    End Sub

    ''' <summary>
    ''' Runs on the worker thread. Every control access goes through Invoke, and the destination
    ''' list is refreshed after each file so the new CSV appears at once.
    ''' </summary>
    Private Sub FileConv()

        Dim sDraFile As String
        Dim sPath As String = String.Empty
        Dim sCsvFile As String
        Dim cFInfo As clsFileInfo = New clsFileInfo(m_sAppExeName, m_cExtns.sHed, String.Empty)

        Dim sMsg As String = "OK"
        Try
            '// 変換ファイル数分繰り返し
            For ii As Integer = 0 To m_nCount_FileConv - 1
                '// Source Listviewのファイルを取得
                sDraFile = CStr(Me.Invoke(New m_SetForm1I_Delegate(AddressOf GetItem_SourceChecked), New Object() {ii}))
                ' The output name is the source file name placed in the CSV folder, with
                ' everything after its last dot replaced. For example, "a.b.dat" becomes "a.b"
                ' followed by the CSV extension.
                sPath = Path.Combine(m_cEnvironPersonal.sPath_FileConvDat, sDraFile)
                '// 出力用CSVファイル設定
                sCsvFile = Path.Combine(m_cEnvironPersonal.sPath_FileConvCsv, sDraFile)
                sCsvFile = sCsvFile.Substring(0, sCsvFile.LastIndexOf("."c)) & m_cExtns.sCsv

                ' A result of -1 stops the whole run with the marker message; files converted
                ' earlier in the loop stay converted.
                If cFInfo.CheckValidHeaderFile(sPath) = -1 Then
                    '// このソフトウェアのファイルでなければ処理を終了
                    sMsg = "It is not a file of this software"
                    Exit For
                End If

                '// 読込件数設定
                m_fProgress.SetReadCountIncrement(Me, False)
                '// 書込件数設定
                Dim cConvert As New MyDraLibrary.clsDraFileToCsv(sPath, sCsvFile)

                ' The progress form receives the converter's count events only while Convert runs;
                ' the handlers are detached before the next file gets a new converter.
                AddHandler cConvert.evtSetCount, AddressOf m_fProgress.SetWriteCount
                AddHandler cConvert.evtWriteEnd, AddressOf m_fProgress.SetWriteCountIncrement
                cConvert.Convert()
                RemoveHandler cConvert.evtSetCount, AddressOf m_fProgress.SetWriteCount
                RemoveHandler cConvert.evtWriteEnd, AddressOf m_fProgress.SetWriteCountIncrement

                '// 出力先フォルダのファイルリスト再表示
                Call DispListView(Me.lvDest, m_cEnvironPersonal.sPath_FileConvCsv, m_cExtns.sCsv, 1)

            Next
        Catch ex As Exception
            ' An exception whose message is "CANCEL" leaves sMsg unchanged, so the run ends
            ' without an error box. Any other message is shown to the user.
            If ex.Message <> "CANCEL" Then sMsg = ex.Message
        Finally
            '// 終端処理
            cFInfo = Nothing

        End Try

        ' Always runs, even when the loop throws, because the Catch keeps the error message. The form
        ' is re-enabled only here. sPath is the last file attempted, and it is named in the
        ' warning.
        Call Me.Invoke(New m_SetForm2S_Delegate(AddressOf FileConvEnd), New Object() {sMsg, sPath})

    End Sub

    ''' <summary>
    ''' Matches GetItem_SourceChecked, so the worker can call it through Invoke and get the name
    ''' back as the return value.
    ''' </summary>
    Private Delegate Function m_SetForm1I_Delegate(ByVal n As Integer) As String

    '// スレッド処理からコントロールにアクセス
    Private Function GetItem_SourceChecked(ByVal nIndex As Integer) As String

        ' Returns the nIndex-th checked item as the list holds it at the moment of the call; the
        ' disabled form keeps those checks unchanged.
        Return lvSource.CheckedItems.Item(nIndex).Text

    End Function

    Private Delegate Sub m_SetForm2S_Delegate(ByVal s1 As String, ByVal s2 As String)

    ''' <summary>
    ''' Closes the progress form, then picks the message. The marker string shows localized text
    ''' S007, any other message except "OK" shows the exception text, and "OK" shows nothing. The
    ''' file name is added in parentheses without its folder or extension; "C:\d\abc.dat" adds
    ''' "(abc)".
    ''' </summary>
    Private Sub FileConvEnd(ByVal sMsg As String, ByVal sSource As String)

        m_fProgress.Close()
        m_fProgress = Nothing

        If sMsg = "It is not a file of this software" Then
            '// 読込ファイルがこのソフトウェアのファイルでないので処理終了
            MessageBox.Show(m_cLocRM.GetString("S007", Global_CI) & Chr(40) & Path.GetFileNameWithoutExtension(sSource) & Chr(41), _
                            Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        ElseIf sMsg <> "OK" Then
            MessageBox.Show(sMsg & Chr(40) & Path.GetFileNameWithoutExtension(sSource) & Chr(41), _
                            Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        ' This is the only place that re-enables the form after a conversion.
        Me.Enabled = True

    End Sub

    Private Sub lvSource_ItemChecked(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckedEventArgs) Handles lvSource.ItemChecked

        ' Skips check events raised while the form is hidden or before start-up has finished.
        If Me.Visible = True AndAlso m_blnInitSetControlinForm = True Then
            Call SetEnabled_btnConv()
        End If

    End Sub

    ''' <summary>
    ''' Attaches the menu on mouse down, so it is in place before the right-click opens it.
    ''' </summary>
    Private Sub lvSource_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvSource.MouseDown

        '// コンテキストメニューの関連付け
        lvSource.ContextMenu = m_cCMenu

    End Sub

    ''' <summary>
    ''' Disables the form while the folder dialog is open. An empty result means nothing was chosen,
    ''' and the old path is kept. A chosen folder is saved into the settings object and the list is
    ''' rebuilt directly, since this runs on the UI thread.
    ''' </summary>
    Private Sub btnSourcePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSourcePath.Click

        Dim cFD As New clsFolderDialog
        Dim sPath As String
        Dim sTitle As String = m_cLocRM.GetString("S008", Global_CI)

        Me.Enabled = False
        sPath = cFD.Open(m_cEnvironPersonal.sPath_FileConvDat, sTitle, False)
        If sPath <> String.Empty Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor    '// マウスカーソルを待機に
            '// 選択パスに設定
            m_cEnvironPersonal.sPath_FileConvDat = sPath
            lblSourcePath.Text = sPath
            '// リフレッシュ
            Call DispListView_Sub(Me.lvSource, m_cEnvironPersonal.sPath_FileConvDat, m_cExtns.sDat, 0)
        End If
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Works like the source browse button, for the CSV folder and the destination list.
    ''' </summary>
    Private Sub btnDestPath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDestPath.Click

        Dim cFD As New clsFolderDialog
        Dim sPath As String
        Dim sTitle As String = m_cLocRM.GetString("S008", Global_CI)

        Me.Enabled = False
        sPath = cFD.Open(m_cEnvironPersonal.sPath_FileConvCsv, sTitle, True)
        If sPath <> String.Empty Then
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor    '// マウスカーソルを待機に
            '// 選択パスに設定
            m_cEnvironPersonal.sPath_FileConvCsv = sPath
            lblDestPath.Text = sPath
            '// リフレッシュ
            Call DispListView_Sub(Me.lvDest, m_cEnvironPersonal.sPath_FileConvCsv, m_cExtns.sCsv, 1)
        End If
        Me.Enabled = True

    End Sub

    ''' <summary>
    ''' Rebuilds the menu for the source list on every popup. Items 0 and 1 act on the selected rows
    ''' and are disabled when nothing is selected. Item 2 is a separator. Items 3 and 4 act on every
    ''' row and are disabled when the list is empty.
    ''' </summary>
    Private Sub PopupEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

        If m_cCMenu.SourceControl Is lvSource Then
            Dim targetMenu As Menu.MenuItemCollection
            targetMenu = m_cCMenu.MenuItems

            targetMenu.Clear()
            targetMenu.Add(New MenuItem(m_cLocRM.GetString("S009", Global_CI), AddressOf CMenu_Select))
            targetMenu.Add(New MenuItem(m_cLocRM.GetString("S010", Global_CI), AddressOf CMenu_Deselect))
            targetMenu.Add(New MenuItem("-"))
            targetMenu.Add(New MenuItem(m_cLocRM.GetString("S011", Global_CI), AddressOf CMenu_SelectAll))
            targetMenu.Add(New MenuItem(m_cLocRM.GetString("S012", Global_CI), AddressOf CMenu_DeselectAll))

            If lvSource.SelectedItems.Count = 0 Then
                targetMenu.Item(0).Enabled = False
                targetMenu.Item(1).Enabled = False
            End If
            If lvSource.Items.Count = 0 Then
                targetMenu.Item(3).Enabled = False
                targetMenu.Item(4).Enabled = False
            End If

            targetMenu = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Changing Checked raises ItemChecked for each item, which keeps the Convert button in step.
    ''' </summary>
    Private Sub CMenu_Select(ByVal Sender As Object, ByVal e As System.EventArgs)

        For Each cItem As ListViewItem In lvSource.SelectedItems
            cItem.Checked = True
        Next

    End Sub

    Private Sub CMenu_Deselect(ByVal Sender As Object, ByVal e As System.EventArgs)

        For Each cItem As ListViewItem In lvSource.SelectedItems
            cItem.Checked = False
        Next

    End Sub

    ''' <summary>
    ''' Checks every listed file, whether selected or not.
    ''' </summary>
    Private Sub CMenu_SelectAll(ByVal Sender As Object, ByVal e As System.EventArgs)

        For Each cItem As ListViewItem In lvSource.Items
            cItem.Checked = True
        Next

    End Sub

    Private Sub CMenu_DeselectAll(ByVal Sender As Object, ByVal e As System.EventArgs)

        For Each cItem As ListViewItem In lvSource.Items
            cItem.Checked = False
        Next

    End Sub


End Class
