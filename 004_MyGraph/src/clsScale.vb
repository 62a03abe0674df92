''' <summary>
''' One axis range: minimum, maximum and tick step.
''' </summary>
Public Class clsScale

    ''' <summary>
    ''' sKey has no initial value and CopyProperties leaves it alone, so it stays Nothing until it
    ''' is set directly.
    ''' </summary>
    Private m_sKey As String
    ''' <summary>
    ''' A new scale spans 0 to 10 with a step of 1. Nothing here checks that the minimum is below
    ''' the maximum or that the step is positive.
    ''' </summary>
    Private m_sngMin As Single = 0
    Private m_sngMax As Single = 10
    Private m_sngStep As Single = 1

    Public Property sKey() As String
        Get
            Return m_sKey
        End Get
        Set(ByVal Value As String)
            m_sKey = Value
        End Set
    End Property

    Public Property sngMin() As Single
        Get
            Return m_sngMin
        End Get
        Set(ByVal Value As Single)
            m_sngMin = Value
        End Set
    End Property

    Public Property sngMax() As Single
        Get
            Return m_sngMax
        End Get
        Set(ByVal Value As Single)
            m_sngMax = Value
        End Set
    End Property

    Public Property sngStep() As Single
        Get
            Return m_sngStep
        End Get
        Set(ByVal Value As Single)
            m_sngStep = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies min, max and step; the key stays.
    ''' </summary>
    Public Sub CopyProperties(ByVal c As clsScale)
        m_sngMin = c.sngMin
        m_sngMax = c.sngMax
        m_sngStep = c.sngStep
    End Sub

End Class
