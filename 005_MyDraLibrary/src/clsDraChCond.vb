' Holds one channel's measurement settings as properties over private fields, with defaults set in
' the constructor, and converts raw integer samples into physical values. CopyProperties and
' EqualProperties work as a pair. Every field EqualProperties compares is one that CopyProperties
' copies, so after a copy the two instances compare equal unless a Single field holds NaN.
' GetPhysicData scales a raw sample with sngCoeffAForBv and sngCoeffB. GetPhysicString formats
' that result and returns an empty string when it equals the caller's hole value. cConstDra,
' shortARM and nChSeries are only stored and returned; no conversion or comparison method reads
' them.
Option Strict Off
Option Explicit On

Imports System.Math
Imports MyIfCtrl

Public Class clsDraChCond
    Implements IDisposable

    ''' <summary>
    ''' Set by the first Dispose call so that later calls return without doing anything.
    ''' </summary>
    Protected m_blnDisposed As Boolean = False

    ''' <summary>
    ''' Sets every setting to its default. The channel is on (1) and nBvNum is 2. The range number
    ''' is 4, sense is 1 and nCalDra is 1000. The balance, calibration, check and hardware flags are
    ''' 1, and all trigger and limit settings are 0. sngCoeffA and sngCoeffAForBv start at 1 and
    ''' sngCoeffB at 0, so GetPhysicData returns raw values unchanged until these are set.
    ''' </summary>
    Public Sub New()
        m_nCh = 0
        m_nOnOff = 1
        m_sName = String.Empty
        m_nBvNum = 2
        m_sngCoeffA = 1
        m_sngCoeffB = 0
        m_nDPoint = 0
        ' Default unit text; it is stored, copied and compared, but no conversion method uses it.
        m_sUnit = "με"
        m_nLpfNum = 0
        m_nAveNum = 0
        m_nDTrgOnOff = 0
        m_nDTrgTypeNum = 0
        m_sngDTrgLevel = 0
        m_nDTrgLevelDra = 0
        m_nRangeNum = 4
        m_sngSense = 1
        m_sngCal = 0
        m_nCalDra = 1000
        m_sngCalVolt = 0
        m_nUpperOnOff = 0
        m_sngUpperLevel = 0
        m_nUpperLevelDra = 0
        m_nLowerOnOff = 0
        m_sngLowerLevel = 0
        m_nLowerLevelDra = 0
        m_sData = String.Empty
        m_nBalOnOff = 1
        m_nCalOnOff = 1
        m_nCheckOnOff = 1
        m_nHardOnOff = 1
        m_sngCoeffAForBv = 1
    End Sub


#Region " ñºèÃÇAÉvÉçÉpÉeÉB "
    '2010/12/02
    Public Property nCh() As Integer
        '11/04/26 ÉfÅ[É^É Ç©ÇÁÇ‡ 0,1,2,3,...
        Get
            nCh = m_nCh
        End Get
        Set(ByVal Value As Integer)
            m_nCh = Value
        End Set
    End Property
    '2010/12/02
    Public Property nOnOff() As Integer
        Get
            nOnOff = m_nOnOff
        End Get
        Set(ByVal Value As Integer)
            m_nOnOff = Value
        End Set
    End Property

    Public Property sName() As String
        Get
            sName = m_sName
        End Get
        Set(ByVal Value As String)
            m_sName = Value
        End Set
    End Property

    ''' <summary>
    ''' Copied and compared with the other settings, but GetPhysicData scales by sngCoeffAForBv, not
    ''' by this value.
    ''' </summary>
    Public Property sngCoeffA() As Single                  '11/02/23 MAX10å≈ïú Ééå≥Ç»Ç«ÇÃåWêîA
        Get
            sngCoeffA = m_sngCoeffA
        End Get
        Set(ByVal Value As Single)
            m_sngCoeffA = Value
        End Set
    End Property
    Public Property sngCoeffB() As Single                  'Ééå≥Ç»Ç«ÇÃåWêîB
        Get
            sngCoeffB = m_sngCoeffB
        End Get
        Set(ByVal Value As Single)
            m_sngCoeffB = Value
        End Set
    End Property

    Public Property nDPoint As Integer                  '11/02/23 MAX10å≈ïú
        Get
            nDPoint = m_nDPoint
        End Get
        Set(ByVal Value As Integer)
            m_nDPoint = Value
        End Set
    End Property

    Public Property sUnit As String                    '11/02/23 MAX10å≈ïú Ééå≥Ç»Ç«ÇÃíPà 
        Get
            sUnit = m_sUnit
        End Get
        Set(ByVal Value As String)
            m_sUnit = Value
        End Set
    End Property

    Public Property nBvNum() As Integer                   '11/02/23 MAX10å≈ïú BVî‘çÜ
        Get
            nBvNum = m_nBvNum
        End Get
        Set(ByVal Value As Integer)
            m_nBvNum = Value
        End Set
    End Property

    Public Property nLpfNum() As Integer                    '11/02/23 MAX10å≈ïú 0:Bypass 1:fc=150kHz 2:fc=60kHz 3:fc=30kHz
        Get
            nLpfNum = m_nLpfNum
        End Get
        Set(ByVal Value As Integer)
            m_nLpfNum = Value
        End Set
    End Property

    Public Property nAveNum() As Integer                    '11/02/23 MAX10å≈ïú ïΩãœâªâÒêî
        Get
            nAveNum = m_nAveNum
        End Get
        Set(ByVal Value As Integer)
            m_nAveNum = Value
        End Set
    End Property

    Public Property nDTrgOnOff() As Integer                 '11/02/23 MAX10å≈ïú Ééå≥Ç»Ç«ÉgÉäÉKON/OFF (ÉfÉBÉWÉøÉãÉgÉäÉK)
        Get
            nDTrgOnOff = m_nDTrgOnOff
        End Get
        Set(ByVal Value As Integer)
            m_nDTrgOnOff = Value
        End Set
    End Property

    Public Property nDTrgTypeNum() As Integer               '11/02/23 MAX10å≈ïú 0:(Å™)rising 1:(Å´)falling
        Get
            nDTrgTypeNum = m_nDTrgTypeNum
        End Get
        Set(ByVal Value As Integer)
            m_nDTrgTypeNum = Value
        End Set
    End Property

    Public Property sngDTrgLevel() As Single               '11/02/23 MAX10å≈ïú Ééå≥Ç»Ç«ÉgÉäÉKÉåÉxÉãÅibvÇUíPà Å[Ç´ÇËèoÇµílÇ#2íPà Å[
        Get
            sngDTrgLevel = m_sngDTrgLevel
        End Get
        Set(ByVal Value As Single)
            m_sngDTrgLevel = Value
        End Set
    End Property

    ''' <summary>
    ''' This integer level, like nUpperLevelDra and nLowerLevelDra, is neither copied nor compared,
    ''' unlike its Single counterpart sngDTrgLevel.
    ''' </summary>
    Public Property nDTrgLevelDra() As Integer             '12/11/14
        Get
            Return m_nDTrgLevelDra
        End Get
        Set(ByVal Value As Integer)
            m_nDTrgLevelDra = Value
        End Set
    End Property

    Public Property nRangeNum() As Integer                  '11/02/23 MAX10å≈ïú Fsç»Ç«ÇÃÉåÉìÉW0:Åb4 1:Åb2 2:Åb1 3:Åb0.004 4:-
        Get
            nRangeNum = m_nRangeNum
        End Get
        Set(ByVal Value As Integer)
            m_nRangeNum = Value
        End Set
    End Property

    Public Property sngSense() As Single                   '11/02/23 MAX10å≈ïú Fsç»Ç«ÇÃÉZÉìÉXÇï◊èsì]ä∑êî17Å`67108863
        Get
            sngSense = m_sngSense
        End Get
        Set(ByVal Value As Single)
            m_sngSense = Value
        End Set
    End Property

    Public Property sngCal() As Single                     '11/02/23 MAX10å≈ïú Fsç»Ç«ÇÃÉLÉÉÉãâÒêî
        Get
            sngCal = m_sngCal
        End Get
        Set(ByVal Value As Single)
            m_sngCal = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts at 1000 from the constructor; like sngCalVolt, it stays out of CopyProperties and
    ''' EqualProperties.
    ''' </summary>
    Public Property nCalDra() As Integer                 '2012/11/26
        Get
            Return m_nCalDra
        End Get
        Set(ByVal Value As Integer)
            m_nCalDra = Value
        End Set
    End Property

    Public Property sngCalVolt() As Single
        Get
            sngCalVolt = m_sngCalVolt
        End Get
        Set(ByVal Value As Single)
            m_sngCalVolt = Value
        End Set
    End Property

    Public Property nUpperOnOff() As Integer               '11/02/23 MAX10å≈ïú è„å¿ê›íËON/OFF
        Get
            nUpperOnOff = m_nUpperOnOff
        End Get
        Set(ByVal Value As Integer)
            m_nUpperOnOff = Value
        End Set
    End Property

    Public Property sngUpperLevel() As Single               '11/02/23 MAX10å≈ïú è„å¿ê›íËÉåÉxÉãÅibvÇUíPà Å[
        Get
            sngUpperLevel = m_sngUpperLevel
        End Get
        Set(ByVal Value As Single)
            m_sngUpperLevel = Value
        End Set
    End Property

    Public Property nUpperLevelDra() As Integer             '2012/11/14
        Get
            Return m_nUpperLevelDra
        End Get
        Set(ByVal Value As Integer)
            m_nUpperLevelDra = Value
        End Set
    End Property

    Public Property nLowerOnOff() As Integer                '11/02/23 MAX10å≈ïú â∫å¿ê›íËON/OFF
        Get
            nLowerOnOff = m_nLowerOnOff
        End Get
        Set(ByVal Value As Integer)
            m_nLowerOnOff = Value
        End Set
    End Property

    Public Property sngLowerLevel() As Single              '11/02/23 MAX10å≈ïú â∫å¿ê›íËÉåÉxÉãÅibvÇUíPà Å[
        Get
            sngLowerLevel = m_sngLowerLevel
        End Get
        Set(ByVal Value As Single)
            m_sngLowerLevel = Value
        End Set
    End Property

    Public Property nLowerLevelDra() As Integer             '2012/11/14
        Get
            Return m_nLowerLevelDra
        End Get
        Set(ByVal Value As Integer)
            m_nLowerLevelDra = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given; CopyProperties and EqualProperties do not include it.
    ''' </summary>
    Public Property sData() As String                 '11/02/23 MAX10å≈ïú äÓèÄíl∑èª
        Get
            Return m_sData
        End Get
        Set(ByVal Value As String)
            m_sData = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 1; neither copied nor compared, and the same holds for nCheckOnOff.
    ''' </summary>
    Public Property nBalOnOff() As Integer      '11/02/23 MAX10å≈ïú 
        Get
            Return m_nBalOnOff
        End Get
        Set(value As Integer)
            m_nBalOnOff = value
        End Set
    End Property

    Public Property nCalOnOff() As Integer      '11/02/23 MAX10å≈ïú 
        Get
            Return m_nCalOnOff
        End Get
        Set(value As Integer)
            m_nCalOnOff = value
        End Set
    End Property

    Public Property nCheckOnOff() As Integer      '11/02/23 MAX10å≈ïú 
        Get
            Return m_nCheckOnOff
        End Get
        Set(value As Integer)
            m_nCheckOnOff = value
        End Set
    End Property

    ''' <summary>
    ''' Copied by CopyProperties but not checked by EqualProperties, so two instances that differ
    ''' only here, or only in nCalOnOff, compare equal.
    ''' </summary>
    Public Property nHardOnOff() As Integer 'ÉnÅ[ÉhÉEÉFÉAç\ê¨ä«óù
        Get
            Return m_nHardOnOff
        End Get
        Set(ByVal Value As Integer)
            m_nHardOnOff = Value
        End Set
    End Property

    ''' <summary>
    ''' The multiplier that both GetPhysicData overloads use. It is outside CopyProperties and
    ''' EqualProperties, so each instance must have it set separately.
    ''' </summary>
    Public Property sngCoeffAForBv() As Single                  '2012/10/15
        Get
            Return m_sngCoeffAForBv
        End Get
        Set(ByVal Value As Single)
            m_sngCoeffAForBv = Value
        End Set
    End Property

    Public Property nChSeries() As Integer
        Get
            Return m_nChSeries
        End Get
        Set(ByVal Value As Integer)
            m_nChSeries = Value
        End Set
    End Property


#End Region

#Region " ñºèÃÇBÉvÉçÉpÉeÉB "
    '2010/12/02
    Public Property cConstDra() As clsConstDra
        Get
            ' Returns the stored reference; CopyProperties does not carry it over, so a copy keeps
            ' its own reference.
            Return m_cConstDra
        End Get
        Set(ByVal Value As clsConstDra)
            m_cConstDra = Value
        End Set
    End Property

    Public Property shortARM() As Short
        Get
            Return m_shortARM
        End Get
        Set(ByVal Value As Short)
            m_shortARM = Value
        End Set
    End Property

#End Region

#Region " ïœêîêÈåæ "
    Private m_nCh As Integer
    Private m_nOnOff As Integer                       '0:OFF 1:ON
    Private m_sName As String                         '11/02/23 MAX10å≈íË CH-Å`Å`Å`
    Private m_sngCoeffA As Single                  '11/02/23 MAX10å≈ïú Ééå≥Ç»Ç«ÇÃåWêîA
    Private m_sngCoeffB As Single                  'Ééå≥Ç»Ç«ÇÃåWêîB
    Private m_nDPoint As Integer                  '11/02/23 MAX10å≈ïú
    Private m_sUnit As String                    '11/02/23 MAX10å≈ïú Ééå≥Ç»Ç«ÇÃíPà 
    Private m_nBvNum As Integer                   '11/02/23 MAX10å≈ïú BVî‘çÜ
    Private m_nLpfNum As Integer                    '11/02/23 MAX10å≈ïú 0:Bypass 1:fc=150kHz 2:fc=60kHz 3:fc=30kHz
    Private m_nAveNum As Integer                    '11/02/23 MAX10å≈ïú ïΩãœâªâÒêî
    Private m_nDTrgOnOff As Integer                 '11/02/23 MAX10å≈ïú Ééå≥Ç»Ç«ÉgÉäÉKON/OFF (ÉfÉBÉWÉøÉãÉgÉäÉK)
    Private m_nDTrgTypeNum As Integer               '11/02/23 MAX10å≈ïú 0:(Å™)rising 1:(Å´)falling
    Private m_sngDTrgLevel As Single               '11/02/23 MAX10å≈ïú Ééå≥Ç»Ç«ÉgÉäÉKÉåÉxÉãÅibvÇUíPà Å[Ç´ÇËèoÇµílÇ#2íPà Å[
    Private m_nDTrgLevelDra As Integer      '2012/11/14
    Private m_nRangeNum As Integer                  '11/02/23 MAX10å≈ïú Fsç»Ç«ÉåÉìÉWÅ@4:-
    Private m_sngSense As Single                   '11/02/23 MAX10å≈ïú Fsç»Ç«ÉZÉìÉXÇï◊èsì]ä∑êî17Å`67108863
    Private m_sngCal As Single                     '11/02/23 MAX10å≈ïú Fsç»Ç«ÉLÉÉÉãâÒêî
    Private m_nCalDra As Integer        '2012/11/26
    Private m_sngCalVolt As Single                     '2012/11/06
    Private m_nUpperOnOff As Integer               '11/02/23 MAX10å≈ïú è„å¿ê›íËON/OFF
    Private m_sngUpperLevel As Single               '11/02/23 MAX10å≈ïú è„å¿ê›íËÉåÉxÉãÅibvÇUíPà Å[
    Private m_nUpperLevelDra As Integer    '2012/11/14
    Private m_nLowerOnOff As Integer                '11/02/23 MAX10å≈ïú â∫å¿ê›íËON/OFF
    Private m_sngLowerLevel As Single              '11/02/23 MAX10å≈ïú â∫å¿ê›íËÉåÉxÉãÅibvÇUíPà Å[
    Private m_nLowerLevelDra As Integer    '2012/11/14
    Private m_sData As String                 '11/02/23 MAX10å≈ïú äÓèÄíl∑èª
    Private m_nBalOnOff As Integer      '11/02/23 MAX10å≈ïú 
    Private m_nCalOnOff As Integer      '11/02/23 MAX10å≈ïú 
    Private m_nCheckOnOff As Integer      '11/02/23 MAX10å≈ïú 
    Private m_nHardOnOff As Integer '2011/03/31
    Private m_sngCoeffAForBv As Single '2012/10/15
    ''' <summary>
    ''' Not set in the constructor, so it starts at the language default 0.
    ''' </summary>
    Private m_nChSeries As Integer
#End Region

#Region " ïœêîêÈåæ"
    Private m_cConstDra As clsConstDra
    Private m_nDraNo As Integer

    Private m_shortARM As Short
#End Region

#Region " îjä¸éq "

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The guard turns a second call into a no-op. The method releases nothing itself; it only
        ' tells the garbage collector to skip finalization for this object.
        If Not m_blnDisposed Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    '2010/12/02
    Public Sub CopyProperties(ByVal c As clsDraChCond)
        ' Copies settings from c field by field into this instance; c must not be Nothing, or the
        ' first member access throws NullReferenceException. These are left untouched:
        ' nDTrgLevelDra, nCalDra, sngCalVolt, both limit Dra levels, sData, nBalOnOff,
        ' nCheckOnOff, sngCoeffAForBv, nChSeries, cConstDra and shortARM.
        With c

            m_nCh = .nCh
            m_nOnOff = .nOnOff
            m_sName = .sName
            '2011/02/23 MAX10å≈ïú Å´
            m_nBvNum = .nBvNum
            m_sngCoeffA = .sngCoeffA
            m_sngCoeffB = .sngCoeffB
            m_nDPoint = .nDPoint
            m_sUnit = .sUnit

            m_nLpfNum = .nLpfNum
            m_nAveNum = .nAveNum
            m_nDTrgOnOff = .nDTrgOnOff
            m_nDTrgTypeNum = .nDTrgTypeNum
            m_sngDTrgLevel = .sngDTrgLevel
            '2011/02/23 MAX10å≈ïú Å™
            m_nRangeNum = .nRangeNum
            m_sngSense = .sngSense
            m_sngCal = .sngCal
            '2011/02/23 MAX10å≈ïú Å™
            m_nCalOnOff = .nCalOnOff
            '2011/02/23 MAX10å≈ïú Å™
            m_nHardOnOff = .nHardOnOff
            '2011/02/23 MAX10å≈ïú Å™
            m_nUpperOnOff = .nUpperOnOff
            m_sngUpperLevel = .sngUpperLevel
            '2011/02/23 MAX10å≈ïú Å™
            m_nLowerOnOff = .nLowerOnOff
            m_sngLowerLevel = .sngLowerLevel
            '2011/02/23 MAX10å≈ïú Å™

        End With
    End Sub
#End Region

#Region " á@DraItemÇÃî‰ärîªíË "

    '2010/12/02
    Public Function EqualProperties(ByVal c As clsDraChCond) As Boolean
        ' Walks twenty settings in a fixed order and settles on False at the first difference; it
        ' returns True only when all of them match. Single fields are compared exactly, so a value
        ' that differs only in its last bit counts as different, and NaN never equals itself. For
        ' sName and sUnit, the VB <> operator treats Nothing and an empty string as equal. Passing
        ' Nothing as c throws NullReferenceException.
        With c
            '2011/02/23 MAX10å≈ïú Å´
            If m_nCh <> .nCh Then
                EqualProperties = False
            ElseIf m_nOnOff <> .nOnOff Then
                EqualProperties = False
            ElseIf m_sName <> .sName Then
                EqualProperties = False
            ElseIf m_sngCoeffA <> .sngCoeffA Then
                EqualProperties = False
            ElseIf m_sngCoeffB <> .sngCoeffB Then
                EqualProperties = False
            ElseIf m_nDPoint <> .nDPoint Then
                EqualProperties = False
            ElseIf m_sUnit <> .sUnit Then
                EqualProperties = False
            ElseIf m_nBvNum <> .nBvNum Then
                EqualProperties = False
            ElseIf m_nLpfNum <> .nLpfNum Then
                EqualProperties = False
            ElseIf m_nAveNum <> .nAveNum Then
                EqualProperties = False
            ElseIf m_nDTrgOnOff <> .nDTrgOnOff Then
                EqualProperties = False
            ElseIf m_nDTrgTypeNum <> .nDTrgTypeNum Then
                EqualProperties = False
            ElseIf m_sngDTrgLevel <> .sngDTrgLevel Then
                EqualProperties = False
            ElseIf m_nRangeNum <> .nRangeNum Then
                EqualProperties = False
            ElseIf m_sngSense <> .sngSense Then
                EqualProperties = False
            ElseIf m_sngCal <> .sngCal Then
                EqualProperties = False
            ElseIf m_nUpperOnOff <> .nUpperOnOff Then
                EqualProperties = False
            ElseIf m_sngUpperLevel <> .sngUpperLevel Then
                EqualProperties = False
            ElseIf m_nLowerOnOff <> .nLowerOnOff Then
                EqualProperties = False
            ElseIf m_sngLowerLevel <> .sngLowerLevel Then
                EqualProperties = False
            Else
                EqualProperties = True
            End If
        End With
    End Function
#End Region

#Region " á@ÉÅÉ\ÉbÉh "
    '2012/10/15
    Public Function GetPhysicData(ByVal nData As Integer) As Single
        ' Converts a raw sample linearly as nData * sngCoeffAForBv + sngCoeffB, in Single. For
        ' example, 200 with a coefficient of 0.5 and an offset of -10 gives 90. Any exception
        ' yields PositiveInfinity, the same marker used for 32767.
        Dim sngRet As Single

        Try
            ' 32767 is the largest Short value. It is checked before scaling so that the marker is
            ' PositiveInfinity whatever coefficients are set; with the defaults 1 and 0 it would
            ' otherwise come out as 32767.
            If (nData = 32767) Then
                sngRet = Single.PositiveInfinity
            Else
                sngRet = nData * m_sngCoeffAForBv + m_sngCoeffB
            End If

        Catch oEx As System.Exception
            sngRet = Single.PositiveInfinity
        End Try

        Return sngRet

    End Function

    Public Function GetPhysicString(ByVal nData As Integer, ByVal sFormat As String, ByVal sngHoleData As Single) As String

        Dim sngRet As Single
        ' Formats the converted value with sFormat through Single.ToString, using the current
        ' culture's decimal separator, or returns an empty string when it equals sngHoleData.
        ' Passing PositiveInfinity as sngHoleData blanks both the 32767 marker and failed
        ' conversions. With sFormat "0.0" and the coefficients in the example above, 200 gives
        ' "90.0".
        sngRet = Me.GetPhysicData(nData)

        If (sngRet = sngHoleData) Then
            Return (String.Empty)
        Else
            Return (sngRet.ToString(sFormat))
        End If

    End Function

    '2012/10/15
    Public Function GetPhysicData(ByVal shortData As Short) As Single
        ' Short overload with the same rule. shortData is widened before the multiply, so 32767
        ' becomes the marker and -32768 through 32766 are scaled.
        Dim sngRet As Single

        Try
            If (shortData = 32767) Then
                sngRet = Single.PositiveInfinity
            Else
                sngRet = shortData * m_sngCoeffAForBv + m_sngCoeffB
            End If

        Catch oEx As System.Exception
            sngRet = Single.PositiveInfinity
        End Try

        Return sngRet

    End Function

    Public Function GetPhysicString(ByVal shortData As Short, ByVal sFormat As String, ByVal sngHoleData As Single) As String

        Dim sngRet As Single
        ' Same formatting and hole test as the Integer overload, but it converts through the Short
        ' GetPhysicData; this overload is chosen when the argument's static type is Short.
        sngRet = Me.GetPhysicData(shortData)

        If (sngRet = sngHoleData) Then
            Return (String.Empty)
        Else
            Return (sngRet.ToString(sFormat))
        End If

    End Function

#End Region

End Class
