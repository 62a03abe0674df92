''' <summary>
''' Holds the settings of one graph window: an X axis named Time in seconds, a separate X axis for
''' the monitor view, up to eight Y-axis settings keyed from 1, and a window size. The constructor
''' sets both X axes to 0 to 10 in 10 divisions and switches on only Y entries 1 and 2. It then
''' builds the list of switched-on Y entries. That list is filled only by SetYAxisValidConds, so it
''' reflects the on/off flags as they were at the last call. Copying and comparing go through the
''' axis and collection classes' own methods.
''' </summary>
Public Class clsGraphTYCond
		Implements IDisposable

        Protected m_blnDisposed As Boolean = False
        Private m_nKey As Integer
        ''' <summary>
        ''' Read only by the constructor to size the Y collection, so changing it later does not add
        ''' or remove entries.
        ''' </summary>
        Private m_nNumOfGraphMax As Integer = 8
        Private m_cXAxisCond As clsAxisCond
        Private m_cXAxisMoniCond As clsAxisCond
        Private m_cYAxisConds As clsAxisCondCollection
        Private m_cYAxisValidConds As clsAxisCondCollection
        Private m_cFormSize As clsFormSize

        ' IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only drops the references; the objects they point to are not disposed.
            If m_blnDisposed = False Then
                m_cXAxisCond = Nothing
                m_cXAxisMoniCond = Nothing
                m_cYAxisConds = Nothing
                m_cYAxisValidConds = Nothing
                m_cFormSize = Nothing
                m_blnDisposed = True
                System.GC.SuppressFinalize(Me)
            End If
        End Sub

        ' Construct/Destruct
        Public Sub New()

            ' Initialize variables

            ' X
            m_cXAxisCond = New clsAxisCond
            ' Gives a step of (10 - 0) / 10 = 1 per division, and auto-scale stays at the default
            ' of 1.
            With m_cXAxisCond
                .nCh = 0
                .sName = "Time"
                .sUnit = "Sec."
                .sngScaleMax = 10
                .sngScaleMin = 0
                .nScaleDiv = 10
            End With

            ' Xm
            m_cXAxisMoniCond = New clsAxisCond(0)
            ' Built with auto-scale flag 0, unlike the main X axis, but with the same range and
            ' divisions.
            With m_cXAxisMoniCond
                .nCh = 0
                .sName = "Time"
                .sUnit = "Sec."
                .sngScaleMax = 10
                .sngScaleMin = 0
                .nScaleDiv = 10
            End With

            ' Y
            m_cYAxisConds = New clsAxisCondCollection
            Dim cAxisCond As clsAxisCond
            Dim nGrNum As Integer
            ' Entry nGrNum gets channel nGrNum, so the default size gives channels 1 to 8, with
            ' entries 1 and 2 on and the rest off.
            For nGrNum = 1 To m_nNumOfGraphMax
                cAxisCond = New clsAxisCond
                cAxisCond.nCh = nGrNum
                If nGrNum = 1 Then
                    cAxisCond.nOnOff = 1
                ElseIf nGrNum = 2 Then
                    cAxisCond.nOnOff = 1
                Else
                    cAxisCond.nOnOff = 0
                End If
                m_cYAxisConds.Add(nGrNum, cAxisCond)
                cAxisCond = Nothing
            Next
            m_cYAxisValidConds = New clsAxisCondCollection
            ' Must run after m_cYAxisConds is filled. With the defaults it stores entries 1 and 2
            ' under keys 1 and 2.
            SetYAxisValidConds()

            ' Graph form size
            m_cFormSize = New clsFormSize(-1, -1)

        End Sub

        Friend Property nKey() As Integer
            Get
                Return m_nKey
            End Get
            Set(Value As Integer)
                m_nKey = Value
            End Set
        End Property
        Friend Property nNumOfGraphMax() As Integer
            Get
                Return m_nNumOfGraphMax
            End Get
            Set(Value As Integer)
                m_nNumOfGraphMax = Value
            End Set
        End Property
        Friend Property cXAxisCond() As clsAxisCond
            Get
                Return m_cXAxisCond
            End Get
            Set(Value As clsAxisCond)
                m_cXAxisCond = Value
            End Set
        End Property
        Friend Property cXAxisMoniCond() As clsAxisCond
            Get
                Return m_cXAxisMoniCond
            End Get
            Set(Value As clsAxisCond)
                m_cXAxisMoniCond = Value
            End Set
        End Property
        Friend Property cYAxisConds() As clsAxisCondCollection
            Get
                Return m_cYAxisConds
            End Get
            Set(Value As clsAxisCondCollection)
                m_cYAxisConds = Value
            End Set
        End Property
    Friend ReadOnly Property cYAxisValidConds() As clsAxisCondCollection
        Get
            Return m_cYAxisValidConds
        End Get
    End Property
    Friend Property cFormSize() As clsFormSize
        Get
            Return m_cFormSize
        End Get
        Set(Value As clsFormSize)
            m_cFormSize = Value
        End Set
    End Property

    '---------------------------------------------------------------------------------------------------
    Friend Sub CopyProperties(c As clsGraphTYCond)
        ' Copies the three axis parts but not nKey, the window size or the list of valid Y
        ' entries. SetYAxisValidConds has to run afterwards for the copied on/off flags to show up
        ' in that list.
        With c
            m_cXAxisCond.CopyProperties(.cXAxisCond)
            m_cXAxisMoniCond.CopyProperties(.cXAxisMoniCond)
            m_cYAxisConds.CopyProperties(.cYAxisConds)
        End With
    End Sub
    Friend Function EqualProperties(c As clsGraphTYCond) As Boolean
        ' Compares the same three parts that CopyProperties copies, so the key and the window size
        ' do not count.
        With c
            If m_cXAxisCond.EqualProperties(.cXAxisCond) = False Then
                Return False
            End If
            If m_cXAxisMoniCond.EqualProperties(.cXAxisMoniCond) = False Then
                Return False
            End If
            If m_cYAxisConds.EqualProperties(.cYAxisConds) = False Then
                Return False
            End If
        End With
        Return True
    End Function
    Friend Sub CopyProperties_XAxisMoniCond_MaxDiv(c As clsGraphTYCond)
        ' Copies only the monitor X axis's maximum and divisions; its minimum and all other
        ' settings stay as they are.
        With c
            m_cXAxisMoniCond.CopyProperties_MaxDiv(.cXAxisMoniCond)
        End With
    End Sub
    Friend Function EqualProperties_XAxisMoniCond_MaxDiv(c As clsGraphTYCond) As Boolean
        With c
            If m_cXAxisMoniCond.EqualProperties_MaxDiv(.cXAxisMoniCond) = False Then
                Return False
            End If
        End With
        Return True
    End Function
    '---------------------------------------------------------------------------------------------------

    Public Sub SetYAxisValidConds()

			' Clears the list and numbers from 1 again, so with entries 1, 3 and 6 on they are
			' stored under keys 1, 2 and 3.
			Dim nY As Integer = 1
			m_cYAxisValidConds.Clear()
            Dim i As Integer
            For i = 1 To m_cYAxisConds.Count()
                If m_cYAxisConds(i).nOnOff = 1 Then
                    m_cYAxisValidConds.Add(nY, m_cYAxisConds(i))
                    nY += 1
                End If
            Next

		End Sub

	End Class
