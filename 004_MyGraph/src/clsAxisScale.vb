''' <summary>
''' One axis: the scale drawn (cScale), the fixed scale (cScaleFixed; sngMax PositiveInfinity = none)
''' and the auto / grid / label flags.
''' </summary>
Public Class clsAxisScale

    ''' <summary>
    ''' Both scale objects are created here and never replaced, since cScale and cScaleFixed are
    ''' ReadOnly; callers that hold one of them keep seeing this axis's values after CopyProperties.
    ''' </summary>
    Private m_cScale As New clsScale
    Private m_cScaleFixed As New clsScale
    ''' <summary>
    ''' Every flag starts False and nPoint starts at 0, and CopyProperties overwrites each of them,
    ''' so a copied axis keeps nothing of its own settings.
    ''' </summary>
    Private m_blnMinAuto As Boolean = False
    Private m_blnMaxAuto As Boolean = False
    Private m_blnGrid As Boolean = False
    Private m_blnScroll As Boolean = False
    Private m_blnMemoriMaxMinOnly As Boolean = False
    Private m_nPoint As Integer = 0

    Public ReadOnly Property cScale() As clsScale
        Get
            Return m_cScale
        End Get
    End Property

    Public ReadOnly Property cScaleFixed() As clsScale
        Get
            Return m_cScaleFixed
        End Get
    End Property

    'Ｍｉｎ自動
    Public Property blnMinAuto() As Boolean
        Get
            Return m_blnMinAuto
        End Get
        Set(ByVal Value As Boolean)
            m_blnMinAuto = Value
        End Set
    End Property

    'Ｍａｘ自動
    Public Property blnMaxAuto() As Boolean
        Get
            Return m_blnMaxAuto
        End Get
        Set(ByVal Value As Boolean)
            m_blnMaxAuto = Value
        End Set
    End Property

    'グリッド線
    Public Property blnGrid() As Boolean
        Get
            Return m_blnGrid
        End Get
        Set(ByVal Value As Boolean)
            m_blnGrid = Value
        End Set
    End Property

    Public Property blnScroll() As Boolean
        Get
            Return m_blnScroll
        End Get
        Set(ByVal Value As Boolean)
            m_blnScroll = Value
        End Set
    End Property

    '目盛ラベルは最大・最小のみ
    Public Property blnMemoriMaxMinOnly() As Boolean
        Get
            Return m_blnMemoriMaxMinOnly
        End Get
        Set(ByVal Value As Boolean)
            m_blnMemoriMaxMinOnly = Value
        End Set
    End Property

    '小数点以下の桁数
    Public Property nPoint() As Integer
        Get
            Return m_nPoint
        End Get
        Set(ByVal Value As Integer)
            ' The setter takes any integer; no range is enforced here.
            m_nPoint = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies values into this object's own cScale and cScaleFixed, so references to them held
    ''' elsewhere stay valid.
    ''' </summary>
    Public Sub CopyProperties(ByVal c As clsAxisScale)
        ' clsScale.CopyProperties copies min, max and step but not sKey, so each of this axis's
        ' scales keeps its own key after the copy.
        m_cScale.CopyProperties(c.cScale)
        m_cScaleFixed.CopyProperties(c.cScaleFixed)
        ' The flags and nPoint are value copies, and the scales were filled in place above, so
        ' afterwards the two axes share no object.
        m_blnMinAuto = c.blnMinAuto
        m_blnMaxAuto = c.blnMaxAuto
        m_blnGrid = c.blnGrid
        m_blnScroll = c.blnScroll
        m_blnMemoriMaxMinOnly = c.blnMemoriMaxMinOnly
        m_nPoint = c.nPoint
    End Sub

End Class
