Imports MyDraLibrary
Imports MyUtility

Public Class frmVersion
    Inherits System.Windows.Forms.Form

#Region "定数"
#End Region

#Region "変数"
    ''' <summary>ロケライズ</summary>
    Private m_cLocRM As System.Resources.ResourceManager = _
        New System.Resources.ResourceManager(Me.GetType().Assembly.GetName().Name & ".resVersion", Me.GetType().Assembly)
    ''' <summary>フォームのコントロールの初期化中にイベントを発生させないためのフラグ</summary>
    Private m_blnInitSetControlinForm As Boolean = False
    ''' <summary>アイコン</summary>
    Private m_imgIcon As System.Drawing.Image = Nothing
    ''' <summary>DRA</summary>
    Private m_cDraConds As clsDraCondCollection
#End Region

#Region "プロパティ"
    ''' <summary>アイコンをセット</summary>
    Friend WriteOnly Property imgIcon() As System.Drawing.Image
        Set(ByVal Value As System.Drawing.Image)
            m_imgIcon = Value
        End Set
    End Property

    ''' <summary>DRA</summary>
    Friend WriteOnly Property cDraConds() As clsDraCondCollection
        Set(ByVal Value As clsDraCondCollection)
            m_cDraConds = Value
        End Set
    End Property
#End Region

#Region "メソッド(Private)"
    ''' <summary>フォームのテキストをセット</summary>
    Private Sub SetFormTitle()
        ' Global_CI is the ja-JP culture set in modMain.Main, so captions come from the Japanese
        ' resources.
        Me.Text = m_cLocRM.GetString("Me.Text", Global_CI)

        ' Only the prefix is set here; InitSetControlinForm appends the file version with &=. If
        ' that ran first, this assignment would erase the version.
        Me.lblVersion.Text = m_cLocRM.GetString("lblVersion.Text", Global_CI) & ":"
        ' Reads element 0 (eLibID.DRA01) of the collection, so cDraConds must be assigned before
        ' Load. If it is Nothing, this line throws.
        Me.lblDraVersion.Text = "DRA: " & m_cDraConds.Item(CInt(eLibID.DRA01)).cInfoCond.sVer

        Me.btnOk.Text = "Ok"
    End Sub

    ''' <summary>コントロールをセット</summary>
    Private Sub SetControlinForm()
    End Sub

    ''' <summary>フォームのコントロールの初期化(フォームのデザインをコントロールの定義時から変更した場合に必要)</summary>
    Private Sub InitSetControlinForm()
        ' Held False while the controls are filled and set True at the end. No handler in this
        ' form reads it.
        m_blnInitSetControlinForm = False

        Dim cAssData As New clsAssemblyAttribute()
        ' If imgIcon was never set, the picture box is given Nothing and shows no image.
        Me.pictIcon.Image = m_imgIcon
        Me.lblTitle.Text = cAssData.GetTitle()
        Me.lblProductName.Text = cAssData.GetProduct()
        Me.lblVersion.Text &= cAssData.GetFileVersion()
        Me.lblCopyright.Text = cAssData.GetCopyright()
        cAssData = Nothing

        m_blnInitSetControlinForm = True
    End Sub
#End Region

#Region "イベント"
    ''' <summary>フォームのロード時</summary>
    Private Sub frmVersion_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetFormTitle()
        SetControlinForm()
        InitSetControlinForm()
    End Sub

    ''' <summary>フォームのリサイズ時</summary>
    Private Sub frmVersion_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        Me.pictIcon.Location = New System.Drawing.Point(16, 8)
        With Me.lblTitle
            .Location = New System.Drawing.Point(64, 8)
            ' Left is already 64 from the line above, so the width is the client width minus 68,
            ' leaving a 4 px right margin.
            .Size = New System.Drawing.Size(Me.ClientRectangle.Width - (.Left + 4), 20)
        End With
        With Me.lblProductName
            .Location = New System.Drawing.Point(64, 28)
            .Size = New System.Drawing.Size(Me.ClientRectangle.Width - (.Left + 4), 20)
        End With
        With Me.lblVersion
            .Location = New System.Drawing.Point(64, 52)
            ' The version row is split in half, with lblDraVersion placed right after lblVersion
            ' at the same width. For a 400 px client: (400 - 68) \ 2 = 166, so the DRA label
            ' starts at 230 and ends at 396.
            .Size = New System.Drawing.Size((Me.ClientRectangle.Width - (.Left + 4)) \ 2, 20)
        End With
        With Me.lblDraVersion
            .Location = New System.Drawing.Point(lblVersion.Left + lblVersion.Width, 52)
            .Size = New System.Drawing.Size(lblVersion.Width, 20)
        End With
        With Me.lblCopyright
            .Location = New System.Drawing.Point(64, 76)
            .Size = New System.Drawing.Size(Me.ClientRectangle.Width - (.Left + 4), 20)
        End With
        With Me.lblLine
            .Location = New System.Drawing.Point(4, 100)
            .Size = New System.Drawing.Size(Me.ClientRectangle.Width - (.Left + 4), 2)
        End With
        With Me.btnOk
            ' Pins the button 4 px in from the bottom-right corner of the client area.
            .Location = New System.Drawing.Point(Me.ClientRectangle.Width - (.Width + 4), Me.ClientRectangle.Height - (.Height + 4))
        End With
    End Sub

    ''' <summary>Ok をクリックした時</summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.Close()
    End Sub
#End Region


End Class
