' Holds acquisition settings: the sample clock in milliseconds, point counts, pre- and free-run
' point counts, and trigger-mode options. It derives durations in milliseconds and seconds from
' these. Both constructors call SetInit for defaults, after which callers set properties and read
' times. Each duration is the clock multiplied by a point count: points minus one for the span
' from the first to the last sample, and the plain count in the _About and progress variants.
' SetMaxMemory_MemoryDiviedTrigger must run after nMemory and nMaxMemory are set, because it
' rewrites the partition total that GetMeasuredTime_Sec reads in partition mode.
Option Strict Off
Option Explicit On

Imports System.Math
Imports MyIfCtrl


Public Class clsDraCommonCond
    Implements IDisposable


    ''' <summary>
    ''' Set by the first Dispose call so that later calls return without doing anything.
    ''' </summary>
    Protected m_blnDisposed As Boolean = False

#Region " ÉRÉìÉXÉgÉâÉNÉ^ "

    '2010/12/02
    ''' <summary>
    ''' ÉRÉìÉXÉgÉâÉNÉ^
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Both constructors set only the name and leave every other default to SetInit, so the
        ' defaults live in one place.
        m_sName = String.Empty
        '2011/03/31
        SetInit()
    End Sub
    Public Sub New(ByVal sDraType As String, ByVal nDraNo As Integer)
        ' nDraNo is accepted but not stored; only sDraType is kept, as the name.
        m_sName = sDraType
        '2011/03/31
        SetInit()
    End Sub


#End Region

#Region " ïœêîêÈåæ "


    '----------
    '2010/12/02
    '----------
    Private m_sName As String                                 '[MAX10å≈ïú] ñºèÃ
    Private m_sngSampleClockMilliSec As Single                '[MAX10å≈ïú] ÉTÉìÉvÉãÉNÉçÉbÉNÅiCommonë§4ÅjÅimsÅj
    Private m_nMemory As Integer                              '[MAX10å≈ïú] åvë™É|ÉCÉìÉgêîÅiPresamplingÇä‹ÇﬁÅj
    Private m_nPreMemory As Integer                           '[MAX10å≈ïú] ÉvÉåÉTÉìÉsÉäÉìÉOÉ|ÉCÉìÉgêî
    '2012/08/28
    Private m_nMeasMemory As Integer                          'åªç›é©êgÇÃåvë™ë“ã@îzóÒêî
    ''' <summary>
    ''' Starts at -1 from SetInit; SetMaxMemory_MemoryDiviedTrigger divides it by m_nMemory.
    ''' </summary>
    Private m_nMaxMemory As Integer                           'åªç›é©êgÇÃå≈íË
    Private m_dateDT As Date                                  'ÉfÅ[É^ÇÃÉgÉäÉKÉNé
    Private m_nTriggerType As Integer                         '0:ÉfÉBÉåÅ[ÉVÉáÉìÉgÉäÉKÅ@1:ÉüÅ[ÉÄÉpÅ[ÉeÉBÉVÉáÉìÉgÉäÉK
    '2012/10/18
    Private m_nFreeRunMemory As Integer
    '2013/02/01
    Private m_nOnOffMemoryPartitionTrigger As Integer         'ÉüÅ[ÉÄÉpÅ[ÉeÉBÉVÉáÉìÉgÉäÉK ON/OFFÅ@0:OFF 1:ON
    Private m_nContinuousTriggerScope As Integer              'òAë±ÉgÉäÉKéûÅ@ç≈ëÂ500å≈Ç‹Ç≈ éÊìæÇ≈Ç´ÇÈ
    Private m_nContinuousTriggerLevelPercent As Integer       'òAë±ÉgÉäÉKÇ©ÇÁÇÃÅ@à≥èkÉåÉxÉã %
    ''' <summary>
    ''' Total points used in partition mode. SetMaxMemory_MemoryDiviedTrigger writes it and
    ''' GetMeasuredTime_Sec reads it, but CopyProperties and EqualProperties leave it out.
    ''' </summary>
    Private m_nMaxMemory_MemoryPartitionTrigger As Integer    'ÉüÅ[ÉÄÉpÅ[ÉeÉBÉVÉáÉìÉgÉäÉKÇ©ÇÁÇÃÅ@ç≈ëÂéÊìæå≈êîÅ@8000

#End Region

#Region " ÉvÉçÉpÉeÉB "

    Public Property sName() As String                                 '2010/12/02[MAX10å≈ïú] ñºèÃ
        Get
            sName = m_sName
        End Get
        Set(ByVal Value As String)
            m_sName = Value
        End Set
    End Property

    '----------
    '2010/12/02
    '----------
    Public Property sngSampleClockMilliSec() As Single               '[MAX10å≈ïú] ÉTÉìÉvÉãÉNÉçÉbÉNÅiCommonë§4ÅjÅimsÅj
        Get
            sngSampleClockMilliSec = m_sngSampleClockMilliSec
        End Get
        Set(ByVal Value As Single)
            m_sngSampleClockMilliSec = Value
        End Set
    End Property
    Public Property nMemory() As Integer                             '[MAX10å≈ïú] åvë™É|ÉCÉìÉgêîÅiPresamplingÇä‹ÇﬁÅj
        Get
            nMemory = m_nMemory
        End Get
        Set(ByVal Value As Integer)
            m_nMemory = Value
        End Set
    End Property
    Public Property nPreMemory() As Integer                          '[MAX10å≈ïú] ÉvÉåÉTÉìÉsÉäÉìÉOÉ|ÉCÉìÉgêî
        Get
            nPreMemory = m_nPreMemory
        End Get
        Set(ByVal Value As Integer)
            m_nPreMemory = Value
        End Set
    End Property

    '2012/08/12
    Public Property nMeasMemory() As Integer
        Get
            Return m_nMeasMemory
        End Get
        Set(ByVal Value As Integer)
            m_nMeasMemory = Value
        End Set
    End Property
    Public Property nMaxMemory() As Integer
        Get
            Return m_nMaxMemory
        End Get
        Set(ByVal Value As Integer)
            m_nMaxMemory = Value
        End Set
    End Property

    Public Property dateDT() As Date                                 'ÉfÅ[É^ÇÃÉgÉäÉKÉìé
        Get
            dateDT = m_dateDT
        End Get
        Set(ByVal Value As Date)
            m_dateDT = Value
        End Set
    End Property

    Public Property nTriggerType() As Integer                        '0:ÉfÉBÉåÅ[ÉVÉáÉìÉgÉäÉKÅ@1:ÉüÅ[ÉÄÉpÅ[ÉeÉBÉVÉáÉìÉgÉäÉK
        Get
            nTriggerType = m_nTriggerType
        End Get
        Set(ByVal Value As Integer)
            m_nTriggerType = Value
        End Set
    End Property

    '2012/10/18
    Public Property nFreeRunMemory() As Integer
        Get
            Return m_nFreeRunMemory
        End Get
        Set(ByVal Value As Integer)
            m_nFreeRunMemory = Value
        End Set
    End Property

    '2013/02/01
    Public Property nOnOffMemoryPartitionTrigger() As Integer        'ÉüÅ[ÉÄÉpÅ[ÉeÉBÉVÉáÉìÉgÉäÉK ON/OFFÅ@0:OFF 1:ON
        Get
            nOnOffMemoryPartitionTrigger = m_nOnOffMemoryPartitionTrigger
        End Get
        Set(ByVal Value As Integer)
            m_nOnOffMemoryPartitionTrigger = Value
        End Set
    End Property
    Public Property nContinuousTriggerScope() As Integer             'òAë±ÉgÉäÉKéûÅ@ç≈ëÂ500å≈Ç‹Ç≈ éÊìæÇ≈Ç´ÇÈ
        Get
            nContinuousTriggerScope = m_nContinuousTriggerScope
        End Get
        Set(ByVal Value As Integer)
            m_nContinuousTriggerScope = Value
        End Set
    End Property
    Public Property nContinuousTriggerLevelPercent() As Integer      'òAë±ÉgÉäÉKÇ©ÇÁÇÃÅ@à≥èkÉåÉxÉã %
        Get
            nContinuousTriggerLevelPercent = m_nContinuousTriggerLevelPercent
        End Get
        Set(ByVal Value As Integer)
            m_nContinuousTriggerLevelPercent = Value
        End Set
    End Property

    Public Property nMaxMemory_MemoryPartitionTrigger() As Integer   'ÉüÅ[ÉÄÉpÅ[ÉeÉBÉVÉáÉìÉgÉäÉKÇ©ÇÁÇÃÅ@ç≈ëÂéÊìæå≈êîÅ@8000
        Get
            nMaxMemory_MemoryPartitionTrigger = m_nMaxMemory_MemoryPartitionTrigger
        End Get
        Set(ByVal Value As Integer)
            m_nMaxMemory_MemoryPartitionTrigger = Value
        End Set
    End Property

#End Region

#Region " ÉÅÉ\ÉbÉh "

    Private Sub SetInit() '2011/03/31

        ' With a 1 ms clock and 1001 points, a fresh instance spans (1001 - 1) × 1 ms = 1.0 s.
        m_sngSampleClockMilliSec = 1.0 '1ms
        '2011/03/31
        m_nMemory = 1001
        m_nPreMemory = 0
        '2012/08/12
        m_nMeasMemory = 1001 '2012/08/12
        ' If SetMaxMemory_MemoryDiviedTrigger runs while this is still -1, DivRem(-1, 1001) gives
        ' 0 blocks and the partition total becomes 0.
        m_nMaxMemory = -1 '2012/08/12
        '2011/03/31
        m_dateDT = Date.Now()
        m_nTriggerType = 0
        '2012/10/18
        m_nFreeRunMemory = 5 * 10000
        m_nOnOffMemoryPartitionTrigger = 0
        m_nContinuousTriggerScope = 500
        m_nContinuousTriggerLevelPercent = 10
        m_nMaxMemory_MemoryPartitionTrigger = 500

    End Sub

    '----------
    '2010/12/02
    '----------
    Public Function GetMeasuredTime_Sec() As Single          'åvë™éûä‘ÇìæÇÈÅ@univ_DRA_MeasTime()é©ìÆÇ∆ÇÕà·Ç§ÇÃÇ≈íçà”Ç∆ÇÃÇ±Ç∆
        'ÉüÅ[ÉÄÉpÅ[ÉeÉBÉVÉáÉìÉgÉäÉKÇÃåÕà◊Ç©çlÇÆ
        If Me.m_nOnOffMemoryPartitionTrigger = 1 AndAlso Me.m_nTriggerType = 1 Then
            ' Partition mode applies only when its flag is 1 and nTriggerType is also 1, and the
            ' span then uses the partition total. Example: a 1 ms clock and the default total of
            ' 500 give 1 / 1000 × 499 = 0.499 s.
            GetMeasuredTime_Sec = m_sngSampleClockMilliSec / 1000 * (Me.m_nMaxMemory_MemoryPartitionTrigger - 1)
        Else
            ' Otherwise the span runs over nMemory points: 1 ms and 1001 points give 1.0 s, and an
            ' nMemory of 0 gives -0.001 s.
            GetMeasuredTime_Sec = m_sngSampleClockMilliSec / 1000 * (m_nMemory - 1)
        End If

    End Function

    '----------
    '2012/07/19
    '----------
    Public Function GetProgressTime_Sec(ByVal nEocValue As Integer) As Single
        ' Elapsed time for nEocValue samples, without the minus one: 250 samples at 1 ms give 0.25
        ' s. No bounds are applied, so a negative count gives a negative time.
        GetProgressTime_Sec = m_sngSampleClockMilliSec / 1000 * nEocValue
    End Function

    '----------
    '2012/07/19
    '----------
    Public Function GetRestTime_Sec(ByVal nEocValue As Integer) As Single
        Dim sngRet As Single
        ' Uses the mode-aware span from GetMeasuredTime_Sec, so the remaining time also follows
        ' the partition switch.
        sngRet = GetMeasuredTime_Sec() - GetProgressTime_Sec(nEocValue)
        ' Clamped at zero once progress passes the span: a 1.0 s span with nEocValue 2000 at 1 ms
        ' gives -1.0, which is returned as 0.
        If (sngRet < 0) Then
            sngRet = 0
        End If
        Return sngRet
    End Function

    '----------
    '2010/12/02
    '----------
    Public Function GetMeasTime_MilliSec() As Single
        ' Unlike GetMeasuredTime_Sec, this always uses nMemory and ignores partition mode, so the
        ' two give different spans when partition triggering is on.
        GetMeasTime_MilliSec = m_sngSampleClockMilliSec * (Me.m_nMemory - 1)
    End Function

    '----------
    '2010/12/02
    '----------
    Public Function GetMeasTime_Sec() As Single
        GetMeasTime_Sec = GetMeasTime_MilliSec() / 1000
    End Function

    '----------
    '2010/12/02
    '----------
    Public Function GetSampleClockSec() As Single

        ' Sample clock in seconds; the default 1 ms gives 0.001.
        GetSampleClockSec = m_sngSampleClockMilliSec / 1000

    End Function

    '----------
    '2013/03/29 Trigger Type Memory Division Mode set partition device count
    '----------
    Public Sub SetMaxMemory_MemoryDiviedTrigger()
        Dim nResultCount As Integer = 0, nResultRemainder As Integer = 0
        ' Integer DivRem counts how many whole nMemory blocks fit in nMaxMemory and discards the
        ' remainder. Example: 100000 and 1001 give 99 blocks with 901 left over, so the stored
        ' total is 99099. An nMemory of 0 throws DivideByZeroException.
        nResultCount = Math.DivRem(Me.m_nMaxMemory, Me.m_nMemory, nResultRemainder)
        '2013/03/29 500 or less
        If (nResultCount > 500) Then
            nResultCount = 500
        End If
        '2013/03/29 set partition device count
        Me.m_nMaxMemory_MemoryPartitionTrigger = Me.m_nMemory * nResultCount
    End Sub

    '2014/03/18
    Public Function GetFreeRunMeasTime_MilliSec() As Single
        ' Free-run span is the clock times (points - 1), for example 1 ms × 49999 = 49999 ms; the
        ' _Sec variant divides by 1000.
        Return Me.m_sngSampleClockMilliSec * (Me.m_nFreeRunMemory - 1)
    End Function
    Public Function GetFreeRunMeasTime_Sec() As Single
        Return Me.GetFreeRunMeasTime_MilliSec() / 1000.0F
    End Function

    '2014/03/18
    Public Function GetFreeRunMeasTime_MilliSec_About() As Single
        ' Same calculation without subtracting one, giving 50000 ms for the defaults; its _Sec
        ' variant gives 50 s.
        Return Me.m_sngSampleClockMilliSec * (Me.m_nFreeRunMemory)
    End Function
    Public Function GetFreeRunMeasTime_Sec_About() As Single
        Return Me.GetFreeRunMeasTime_MilliSec_About() / 1000.0F
    End Function

#End Region

#Region " îjä¸éq "

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The guard turns a second call into a no-op. The method releases nothing itself; it only
        ' tells the garbage collector to skip finalization.
        If Not m_blnDisposed Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    '2010/12/02
    Public Sub CopyProperties(ByVal c As clsDraCommonCond)
        ' Copies exactly the seven settings that EqualProperties compares, so a copy compares
        ' equal unless the clock is NaN. The name, nMeasMemory, nMaxMemory, dateDT, nTriggerType
        ' and the partition total stay unchanged; c must not be Nothing.
        With c
            '2011/08/10 Å´
            m_sngSampleClockMilliSec = .sngSampleClockMilliSec
            '2011/08/10 Å™
            m_nMemory = .nMemory
            m_nPreMemory = .nPreMemory
            '2012/10/18
            m_nFreeRunMemory = .nFreeRunMemory
            '2013/02/01
            m_nOnOffMemoryPartitionTrigger = .nOnOffMemoryPartitionTrigger
            m_nContinuousTriggerScope = .nContinuousTriggerScope
            m_nContinuousTriggerLevelPercent = .nContinuousTriggerLevelPercent
        End With
    End Sub

    '2010/12/02
    Public Sub CopyProperties_WithName(ByVal c As clsDraCommonCond)
        With c
            ' Same as CopyProperties plus the name, matching what EqualProperties_WithName checks.
            m_sName = .sName
            '2011/08/10 Å´
            m_sngSampleClockMilliSec = .sngSampleClockMilliSec
            '2011/08/10 Å™
            m_nMemory = .nMemory
            m_nPreMemory = .nPreMemory
            '2012/10/18
            m_nFreeRunMemory = .nFreeRunMemory
            '2013/02/01
            m_nOnOffMemoryPartitionTrigger = .nOnOffMemoryPartitionTrigger
            m_nContinuousTriggerScope = .nContinuousTriggerScope
            m_nContinuousTriggerLevelPercent = .nContinuousTriggerLevelPercent
        End With
    End Sub

    '2010/12/02
    Public Function EqualProperties(ByVal c As clsDraCommonCond) As Boolean
        ' Compares the seven copied settings in order and settles on False at the first
        ' difference; the Single clock is compared exactly. nTriggerType and the partition total
        ' are not compared, so two equal instances can still give different GetMeasuredTime_Sec
        ' results.
        With c
            '2011/08/10 Å´
            If Me.m_sngSampleClockMilliSec <> .sngSampleClockMilliSec Then
                '2011/08/10 Å™
                EqualProperties = False
            ElseIf m_nMemory <> .nMemory Then
                EqualProperties = False
            ElseIf m_nPreMemory <> .nPreMemory Then
                EqualProperties = False
                '2012/10/18
            ElseIf m_nFreeRunMemory <> .nFreeRunMemory Then
                EqualProperties = False
                '2013/02/01
            ElseIf m_nOnOffMemoryPartitionTrigger <> .nOnOffMemoryPartitionTrigger Then
                EqualProperties = False
            ElseIf m_nContinuousTriggerScope <> .nContinuousTriggerScope Then
                EqualProperties = False
            ElseIf m_nContinuousTriggerLevelPercent <> .nContinuousTriggerLevelPercent Then
                EqualProperties = False
            Else
                EqualProperties = True
            End If
        End With
    End Function

    '2010/12/02
    Public Function EqualProperties_WithName(ByVal c As clsDraCommonCond) As Boolean
        With c
            ' Checks the name first, where VB string comparison treats Nothing and an empty string
            ' as equal, then the same seven settings as EqualProperties.
            If m_sName <> .sName Then
                EqualProperties_WithName = False
                '2011/08/10 Å´
            ElseIf m_sngSampleClockMilliSec <> .sngSampleClockMilliSec Then
                '2011/08/10 Å™
                EqualProperties_WithName = False
            ElseIf m_nMemory <> .nMemory Then
                EqualProperties_WithName = False
            ElseIf m_nPreMemory <> .nPreMemory Then
                EqualProperties_WithName = False
                '2012/10/18
            ElseIf m_nFreeRunMemory <> .nFreeRunMemory Then
                EqualProperties_WithName = False
                '2013/02/01
            ElseIf m_nOnOffMemoryPartitionTrigger <> .nOnOffMemoryPartitionTrigger Then
                EqualProperties_WithName = False
            ElseIf m_nContinuousTriggerScope <> .nContinuousTriggerScope Then
                EqualProperties_WithName = False
            ElseIf m_nContinuousTriggerLevelPercent <> .nContinuousTriggerLevelPercent Then
                EqualProperties_WithName = False
            Else
                EqualProperties_WithName = True
            End If
        End With
    End Function

#End Region

End Class
