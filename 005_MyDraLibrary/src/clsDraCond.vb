''' <summary>
''' Groups the settings of one unit: an interface condition, info and common conditions, the full
''' channel collection, and a second collection holding the channels to record. The concrete type of
''' the interface condition follows nIfType, with 1 matched to clsGpibNiCond and 5 to clsSocketCond,
''' and the default of 5 starts paired with a socket condition. CopyProperties and EqualProperties
''' walk the parts in the same order, and the WithoutIfCond variants skip the interface part.
''' SetValidChConds builds the recorded-channel collection from the current on/off flags and must be
''' called again after those flags change.
''' </summary>
Public Class clsDraCond
    Implements IDisposable

#Region "Private and Public Members"
    'Private Members
    Protected m_blnDisposed As Boolean = False
    ''' <summary>
    ''' Must agree with the runtime type of m_cIfCond, because CopyProperties and EqualProperties
    ''' cast m_cIfCond according to this value.
    ''' </summary>
    Private m_nIfType As Integer = 5
    Private m_cIfCond As MyIfCtrl.clsIfCond = New MyIfCtrl.clsSocketCond
    Private m_cInfoCond As clsDraInfoCond
    Private m_cCommonCond As clsDraCommonCond
    Private m_cDraChConds As clsDraChCondCollection
    Private m_cDraValidChConds As clsDraChCondCollection

    ''' <summary>
    ''' Only drops references to the parts without disposing any of them; the flag makes repeated
    ''' calls do nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            If Not m_cIfCond Is Nothing Then
                m_cIfCond = Nothing
            End If
            If Not m_cInfoCond Is Nothing Then
                m_cInfoCond = Nothing
            End If
            If Not m_cCommonCond Is Nothing Then
                m_cCommonCond = Nothing
            End If
            If Not m_cDraChConds Is Nothing Then
                m_cDraChConds = Nothing
            End If
            If Not m_cDraValidChConds Is Nothing Then
                m_cDraValidChConds = Nothing
            End If

            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Public Sub New(ByVal sDraType As String, ByVal nDraNo As Integer, ByVal nNumOfCh As Integer)
        m_cInfoCond = New clsDraInfoCond(sDraType, nNumOfCh)
        m_cCommonCond = New clsDraCommonCond(sDraType, nDraNo)
        m_cDraChConds = New clsDraChCondCollection(nDraNo, nNumOfCh)
        ' Built with the parameterless constructor, so it starts empty and without flag arrays
        ' until SetValidChConds fills it.
        m_cDraValidChConds = New clsDraChCondCollection
    End Sub


    Public Property nIfType() As Integer
        Get
            Return m_nIfType
        End Get
        Set(ByVal value As Integer)
            m_nIfType = value
        End Set
    End Property

    Public Property cIfCond() As MyIfCtrl.clsIfCond
        Get
            Return m_cIfCond
        End Get
        Set(ByVal value As MyIfCtrl.clsIfCond)
            m_cIfCond = value
        End Set
    End Property

    Public Property cInfoCond() As clsDraInfoCond
        Get
            Return m_cInfoCond
        End Get
        Set(ByVal value As clsDraInfoCond)
            m_cInfoCond = value
        End Set
    End Property
    Public Property cCommonCond() As clsDraCommonCond
        Get
            Return m_cCommonCond
        End Get
        Set(ByVal value As clsDraCommonCond)
            m_cCommonCond = value
        End Set
    End Property

    Public Property cDraChConds() As clsDraChCondCollection
        Get
            Return m_cDraChConds
        End Get
        Set(ByVal value As clsDraChCondCollection)
            m_cDraChConds = value
        End Set
    End Property

    ' Ver.2.00 for Igor 2.00
    Public ReadOnly Property cDraValidChConds As clsDraChCondCollection
        Get
            Return m_cDraValidChConds
        End Get
    End Property

    ''' <summary>
    ''' A fresh interface object matching the source's nIfType is created and filled from the
    ''' source's cIfCond, whose runtime type must match or the cast throws; for nIfType values other
    ''' than 1 or 5, the current m_cIfCond is kept. The other parts are copied into the existing
    ''' objects, and SetOnOffArrayAll then refreshes the flag arrays from the copied channels. The
    ''' recorded-channel collection is not rebuilt here.
    ''' </summary>
    Public Sub CopyProperties(ByRef c As clsDraCond)
        With c
            m_nIfType = .nIfType
            Select Case m_nIfType
                Case 1
                    m_cIfCond = Nothing
                    m_cIfCond = New MyIfCtrl.clsGpibNiCond
                    CType(m_cIfCond, MyIfCtrl.clsGpibNiCond).CopyProperties(CType(.cIfCond, MyIfCtrl.clsGpibNiCond))

                Case 5
                    m_cIfCond = Nothing
                    m_cIfCond = New MyIfCtrl.clsSocketCond
                    CType(m_cIfCond, MyIfCtrl.clsSocketCond).CopyProperties(CType(.cIfCond, MyIfCtrl.clsSocketCond))
            End Select

            m_cInfoCond.CopyProperties(.cInfoCond)
            Call m_cCommonCond.CopyProperties_WithName(.cCommonCond)
            Call m_cDraChConds.CopyProperties(.cDraChConds)
            Call m_cDraChConds.SetOnOffArrayAll()
        End With
    End Sub

    ''' <summary>
    ''' Keeps nIfType and m_cIfCond unchanged and copies only the info, common and channel parts,
    ''' refreshing the flag arrays afterward.
    ''' </summary>
    Public Sub CopyProperties_WithoutIfCond(ByRef c As clsDraCond)
        With c
            Call m_cInfoCond.CopyProperties(.cInfoCond)
            Call m_cCommonCond.CopyProperties_WithName(.cCommonCond)
            Call m_cDraChConds.CopyProperties(.cDraChConds)
            Call m_cDraChConds.SetOnOffArrayAll()
        End With
    End Sub


    ''' <summary>
    ''' Compares nIfType first, then the interface settings, info, common and channel parts,
    ''' returning False at the first difference; for an nIfType other than 1 or 5, the interface
    ''' settings are not compared.
    ''' </summary>
    Public Function EqualProperties(ByRef c As clsDraCond) As Boolean
        With c
            If m_nIfType <> .nIfType Then
                EqualProperties = False
                Exit Function
            End If

            Select Case m_nIfType
                Case 1
                    If CType(m_cIfCond, MyIfCtrl.clsGpibNiCond).EqualProperties(CType(.cIfCond, MyIfCtrl.clsGpibNiCond)) = False Then
                        EqualProperties = False
                        Exit Function
                    End If

                Case 5
                    If CType(m_cIfCond, MyIfCtrl.clsSocketCond).EqualProperties(CType(.cIfCond, MyIfCtrl.clsSocketCond)) = False Then
                        EqualProperties = False
                        Exit Function
                    End If
            End Select

            'Ver.2.10.1 for FENBETO-411DA
            If m_cInfoCond.EqualProperties(.cInfoCond) = False Then
                EqualProperties = False
                Exit Function
            End If

            If m_cCommonCond.EqualProperties(.cCommonCond) = False Then
                EqualProperties = False
                Exit Function
            End If

            If m_cDraChConds.EqualProperties(.cDraChConds) = False Then
                EqualProperties = False
                Exit Function
            End If

            'Ver.2.10.1 for FENBETO-411DA
            Return True
        End With
    End Function

    ''' <summary>
    ''' Same order as EqualProperties but without the interface type and settings, so two units that
    ''' differ only in their connection compare equal.
    ''' </summary>
    Public Function EqualProperties_WithoutIfCond(ByRef c As clsDraCond) As Boolean
        With c
            If m_cInfoCond.EqualProperties(.cInfoCond) = False Then
                EqualProperties_WithoutIfCond = False
                Exit Function
            End If

            If m_cCommonCond.EqualProperties(.cCommonCond) = False Then
                EqualProperties_WithoutIfCond = False
                Exit Function
            End If

            If m_cDraChConds.EqualProperties(.cDraChConds) = False Then
                EqualProperties_WithoutIfCond = False
                Exit Function
            End If

            'Ver.2.10.1 for FENBETO-411DA
            EqualProperties_WithoutIfCond = True
        End With
    End Function

    ' Ver.2.00 for Igor 2.00
    ' 現在チャンネル条件を元に指定チャンネルを収録する条件かどうかを設定
    Public Sub SetValidChConds()
        ' Clearing first makes each call a fresh rebuild instead of an append to earlier results.
        m_cDraValidChConds.Clear()
        For Each c As clsDraChCond In m_cDraChConds.GetValueList
            If c.nOnOff = 1 Then    ' 収録のON/OFF：収録(ON)の場合
                ' Stores the same channel object, not a copy, keyed by its channel number, so
                ' changes made through either collection show in both; a later change of nOnOff
                ' does not add or remove entries until this method runs again.
                m_cDraValidChConds.Add(c.nCh, c)
            End If
        Next c
    End Sub
#End Region
End Class
