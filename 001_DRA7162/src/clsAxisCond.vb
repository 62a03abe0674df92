''' <summary>
''' Holds the display settings of one graph axis: an on/off flag, channel, name, unit, grid flag,
''' auto-scale flag, scale range and number of divisions, plus a clsDispLine for its line. Every
''' constructor first runs SetInit to load defaults and then overwrites only the values it receives,
''' so a partial constructor keeps the defaults for the rest. Settings move between instances
''' through CopyProperties and are compared with EqualProperties, and the _MaxDiv variants touch
''' only the scale maximum and the division count. The step size is not stored; it is worked out
''' from max, min and divisions on each read.
''' </summary>
Public Class clsAxisCond
		Implements IDisposable

        ''' <summary>
        ''' Set by Dispose so that a second call does nothing.
        ''' </summary>
        Protected m_blnDisposed As Boolean = False
        Private m_nOnOff As Integer
        Private m_nCh As Integer
        Protected m_sName As String
        Protected m_sUnit As String
        Protected m_nGridOnOff As Integer
        Protected m_nScaleAutoOnOff As Integer
        Protected m_sngScaleMax As Single
        Protected m_sngScaleMin As Single
        Protected m_nScaleDiv As Integer
        ''' <summary>
        ''' CopyProperties and EqualProperties call into this object, so neither may be used after
        ''' Dispose has set it to Nothing.
        ''' </summary>
        Protected m_cLine As clsDispLine

        ' IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Only releases the reference to the line; nothing is called on the line object
            ' itself.
            If m_blnDisposed = False Then
                m_cLine = Nothing
                m_blnDisposed = True
                System.GC.SuppressFinalize(Me)
            End If
        End Sub

        ' Construct/Destruct
        Public Sub New()
            SetInit()
        End Sub
        ''' <summary>
        ''' For an axis whose auto-scale flag differs from the default of 1; the monitor X axis in
        ''' clsGraphTYCond passes 0 here.
        ''' </summary>
        Public Sub New(ByVal nScaleAutoOnOff As Integer)
            SetInit()
            m_nScaleAutoOnOff = nScaleAutoOnOff
        End Sub
        ''' <summary>
        ''' The range and divisions given here replace the defaults of -10 to 10 in 4 divisions, and
        ''' the step follows from them, e.g. max 100, min 0 and 5 divisions give 20.
        ''' </summary>
        Public Sub New(ByVal nScaleAutoOnOff As Integer, ByVal sngScaleMax As Single, ByVal sngScaleMin As Single, ByVal nScaleDiv As Integer)
            SetInit()
            m_nScaleAutoOnOff = nScaleAutoOnOff
            m_sngScaleMax = sngScaleMax
            m_sngScaleMin = sngScaleMin
            m_nScaleDiv = nScaleDiv
        End Sub

        ''' <summary>
        ''' Overridable and called from every constructor, so an override in a derived class runs
        ''' before that class's own constructor body. Name and unit are not set here and stay
        ''' Nothing until assigned, and each call replaces m_cLine with a new object.
        ''' </summary>
        Public Overridable Sub SetInit()
            ' Initialize variables
            m_nOnOff = 1
            m_nCh = 1
            m_nGridOnOff = 1
            m_nScaleAutoOnOff = 1
            m_sngScaleMax = 10
            m_sngScaleMin = -10
            ' With these defaults the step is (10 - -10) / 4 = 5.
            m_nScaleDiv = 4
            m_cLine = New clsDispLine
        End Sub

        Protected Friend Property nOnOff() As Integer
            Get
                Return m_nOnOff
            End Get
            Set(Value As Integer)
                m_nOnOff = Value
            End Set
        End Property
        Protected Friend Property nCh() As Integer
            Get
                Return m_nCh
            End Get
            Set(Value As Integer)
                m_nCh = Value
            End Set
        End Property
        Protected Friend Property sName() As String
            Get
                Return m_sName
            End Get
            Set(Value As String)
                m_sName = Value
            End Set
        End Property
        Protected Friend Property sUnit() As String
            Get
                Return m_sUnit
            End Get
            Set(Value As String)
                m_sUnit = Value
            End Set
        End Property
        Protected Friend Property nGridOnOff() As Integer
            Get
                Return m_nGridOnOff
            End Get
            Set(Value As Integer)
                m_nGridOnOff = Value
            End Set
        End Property
        Protected Friend Property nScaleAutoOnOff() As Integer
            Get
                Return m_nScaleAutoOnOff
            End Get
            Set(Value As Integer)
                m_nScaleAutoOnOff = Value
            End Set
        End Property
        Protected Friend Property sngScaleMax() As Single
            Get
                Return m_sngScaleMax
            End Get
            Set(Value As Single)
                m_sngScaleMax = Value
            End Set
        End Property
        Protected Friend Property sngScaleMin() As Single
            Get
                Return m_sngScaleMin
            End Get
            Set(Value As Single)
                m_sngScaleMin = Value
            End Set
        End Property
        Protected Friend Property nScaleDiv() As Integer
            Get
                Return m_nScaleDiv
            End Get
            Set(Value As Integer)
                m_nScaleDiv = Value
            End Set
        End Property
        ''' <summary>
        ''' Worked out again on each read, e.g. max 10, min 0 and 10 divisions give 1. The division
        ''' is done in Single, so a division count of zero gives infinity or NaN rather than an
        ''' exception.
        ''' </summary>
        Protected Friend ReadOnly Property sngScaleStep() As Single
            Get
                Return (m_sngScaleMax - m_sngScaleMin) / m_nScaleDiv
            End Get
        End Property
        Protected Friend Property cLine() As clsDispLine
            Get
                Return m_cLine
            End Get
            Set(Value As clsDispLine)
                m_cLine = Value
            End Set
        End Property

    '---------------------------------------------------------------------------------------------------
    Protected Friend Sub CopyProperties(c As clsAxisCond)
        ' Copies every setting except name and unit, which keep this instance's values. The line
        ' settings go through this instance's own line object's CopyProperties, so the m_cLine
        ' reference itself is kept.
        With c
            m_nOnOff = .nOnOff
            m_nCh = .nCh
            m_nGridOnOff = .nGridOnOff
            m_nScaleAutoOnOff = .nScaleAutoOnOff
            m_sngScaleMax = .sngScaleMax
            m_sngScaleMin = .sngScaleMin
            m_nScaleDiv = .nScaleDiv
            m_cLine.CopyProperties(.cLine)
        End With
    End Sub
    Protected Friend Function EqualProperties(c As clsAxisCond) As Boolean
        With c
            ' Checks the same fields that CopyProperties copies, so name and unit never affect the
            ' result. Singles are compared exactly, so 9.9999 and 10 count as different, and the
            ' method returns at the first mismatch.
            If m_nOnOff <> .nOnOff Then
                Return False
            End If
            If m_nCh <> .nCh Then
                Return False
            End If
            If m_nGridOnOff <> .nGridOnOff Then
                Return False
            End If
            If m_nScaleAutoOnOff <> .nScaleAutoOnOff Then
                Return False
            End If
            If m_sngScaleMax <> .sngScaleMax Then
                Return False
            End If
            If m_sngScaleMin <> .sngScaleMin Then
                Return False
            End If
            If m_nScaleDiv <> .nScaleDiv Then
                Return False
            End If
            If m_cLine.EqualProperties(.cLine) = False Then
                Return False
            End If
        End With
        Return True
    End Function
    Protected Friend Sub CopyProperties_MaxDiv(c As clsAxisCond)
        ' Copies only the maximum and the division count, and the minimum stays, so the step
        ' changes with them, e.g. a kept min of 0 with a copied max of 20 and 4 divisions gives 5.
        With c
            m_sngScaleMax = .sngScaleMax
            m_nScaleDiv = .nScaleDiv
        End With
    End Sub
    Protected Friend Function EqualProperties_MaxDiv(c As clsAxisCond) As Boolean
        ' Tests the same two fields as CopyProperties_MaxDiv, so two axes with different minimums
        ' can still count as equal.
        With c
            If m_sngScaleMax <> .sngScaleMax Then
                Return False
            End If
            If m_nScaleDiv <> .nScaleDiv Then
                Return False
            End If
        End With
        Return True
    End Function
    '---------------------------------------------------------------------------------------------------

End Class
