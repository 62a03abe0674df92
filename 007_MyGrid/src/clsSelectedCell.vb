''' <summary>
''' class that has infomation about selected cell
'''  this class controlled from grid
''' </summary>
''' <remarks></remarks>
Public Class clsSelectedCell
    Implements IDisposable
    ''' <summary>
    ''' Dispose only sets this flag and suppresses finalization, so a second call does nothing.
    ''' </summary>
    Protected m_blnDisposed As Boolean = False

    ''' <summary>
    ''' A value of -1 in a corner marks the range as empty. Clear sets all four to -1, and
    ''' CheckValid then reports false.
    ''' </summary>
    Private m_nTop As Integer
    Private m_nLeft As Integer
    Private m_nBottom As Integer
    Private m_nRight As Integer

    'Dispose
    Public Sub Dispose() Implements IDisposable.Dispose
        If Not m_blnDisposed Then
            m_blnDisposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub


    ''' <summary>
    ''' A new instance starts cleared, so CheckValid is false until corners are set.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
        Call Clear()
    End Sub

    ''' <summary>
    ''' Corners go through SetValue, so any two opposite corners may be passed in either order.
    ''' </summary>
    Friend Sub New(ByVal t As Integer, ByVal l As Integer, ByVal b As Integer, ByVal r As Integer)
        Call SetValue(t, l, b, r)
    End Sub

    Friend Sub SetValue(ByVal t As Integer, ByVal l As Integer, ByVal b As Integer, ByVal r As Integer)
        ' This orders the corners whichever way the selection was dragged. Example: SetValue(5, 3,
        ' 2, 1) gives top 2, left 1, bottom 5, right 3. The property setters below do not reorder.
        m_nTop = System.Math.Min(t, b)
        m_nLeft = System.Math.Min(l, r)
        m_nBottom = System.Math.Max(t, b)
        m_nRight = System.Math.Max(l, r)
    End Sub

    Friend Property nTop() As Integer
        Get
            Return m_nTop
        End Get
        Set(ByVal Value As Integer)
            m_nTop = Value
        End Set
    End Property
    Friend Property nBottom() As Integer
        Get
            Return m_nBottom
        End Get
        Set(ByVal Value As Integer)
            m_nBottom = Value
        End Set
    End Property
    Friend Property nLeft() As Integer
        Get
            Return m_nLeft
        End Get
        Set(ByVal Value As Integer)
            m_nLeft = Value
        End Set
    End Property
    Friend Property nRight() As Integer
        Get
            Return m_nRight
        End Get
        Set(ByVal Value As Integer)
            m_nRight = Value
        End Set
    End Property

    Friend Sub Clear()
        nBottom = -1
        nTop = -1
        nLeft = -1
        nRight = -1
    End Sub

    Public Overrides Function ToString() As String
        ' After SetValue(2, 1, 5, 3) this returns "TopLeft:2,1   BottomRight:5,3".
        Return "TopLeft:" & nTop.ToString & "," & nLeft.ToString & "   BottomRight:" & nBottom.ToString & "," & nRight.ToString
    End Function

    Friend Function CheckValid() As Boolean
        ' Only -1 is tested, so other negative values count as valid.
        If nTop = -1 OrElse nLeft = -1 OrElse nBottom = -1 OrElse nRight = -1 Then
            Return False
        End If
        Return True
    End Function

    ' Return: margged cell range
    Friend Function FromTo(ByVal NextRange As clsSelectedCell) As clsSelectedCell

        nTop = System.Math.Min(m_nTop, NextRange.nTop)
        nLeft = System.Math.Min(m_nLeft, NextRange.nLeft)
        nBottom = System.Math.Max(m_nBottom, NextRange.nBottom)
        nRight = System.Math.Max(m_nRight, NextRange.nRight)

        Return Me

    End Function

    ''' <summary>
    ''' This copies the four values exactly as stored, without reordering them. Passing Nothing
    ''' throws a NullReferenceException at the first read.
    ''' </summary>
    Friend Sub CopyProperties(ByVal Cond As clsSelectedCell)

        With Cond
            m_nBottom = .nBottom
            m_nTop = .nTop
            m_nLeft = .nLeft
            m_nRight = .nRight
        End With
    End Sub


End Class
