Imports System.Drawing

''' <summary>
''' Line and marker appearance for one graph trace.
''' </summary>
Public Class clsDispLine
		Implements IDisposable

        ''' <summary>
        ''' Starts False and is set True only by Dispose; it is Protected so a derived class can see
        ''' whether Dispose has run.
        ''' </summary>
        Protected m_blnDisposed As Boolean = False
        Private m_nLineStyle As Integer
        Private m_nLineWidth As Integer
        Private m_nMarkStyle As Integer
        Private m_nMarkSize As Integer
        Private m_nColor As Integer
        Private m_blnMarkMeasPoint As Boolean
        Private m_nMarkMeasPointIntv As Integer
        Private m_blnMarkNewPoint As Boolean

        ' IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Holds no resources; Dispose only sets the flag.
            If m_blnDisposed = False Then
                ' Setting the flag inside the check makes a second Dispose call do nothing.
                m_blnDisposed = True
                ' Tells the garbage collector to skip finalization for this object; the class
                ' declares no Finalize of its own.
                System.GC.SuppressFinalize(Me)
            End If
        End Sub

        ' Construct/Destruct
        Public Sub New()
            ' The default color is red.
            SetInit(Color.Red)
        End Sub
        ''' <summary>
        ''' Resets every field to its default, with tColor as the line color.
        ''' </summary>
        Friend Sub SetInit(ByVal tColor As System.Drawing.Color)
            ' The style, width and mark codes are plain Integers. Neither SetInit nor the property
            ' setters check their range, so their meaning is left to the code that reads them.
            m_nLineStyle = 1
            m_nLineWidth = 1
            m_nMarkStyle = 0
            m_nMarkSize = 9
            ' ToArgb packs alpha, red, green and blue into one Integer; Color.FromArgb turns
            ' nColor back into a Color.
            m_nColor = tColor.ToArgb
            m_blnMarkMeasPoint = False
            ' The interval starts at 1 while measurement-point marking starts off. Turning marking
            ' on without setting an interval therefore gives 1 rather than 0.
            m_nMarkMeasPointIntv = 1
            m_blnMarkNewPoint = False
        End Sub

        ''' <summary>
        ''' Each Friend property below stores or returns its field unchanged, with no validation or
        ''' change notification. Only code in the same assembly can use them.
        ''' </summary>
        Friend Property nLineStyle() As Integer
            Get
                Return m_nLineStyle
            End Get
            Set(Value As Integer)
                m_nLineStyle = Value
            End Set
        End Property
        Friend Property nLineWidth() As Integer
            Get
                Return m_nLineWidth
            End Get
            Set(Value As Integer)
                m_nLineWidth = Value
            End Set
        End Property
        Friend Property nMarkStyle() As Integer
            Get
                Return m_nMarkStyle
            End Get
            Set(Value As Integer)
                m_nMarkStyle = Value
            End Set
        End Property
        Friend Property nMarkSize() As Integer
            Get
                Return m_nMarkSize
            End Get
            Set(Value As Integer)
                m_nMarkSize = Value
            End Set
        End Property
        ''' <summary>
        ''' Holds the packed ARGB value, so Color.Red is stored as &amp;HFFFF0000, which is -65536
        ''' as a signed Integer. Alpha counts too, so a half-transparent red differs from Color.Red
        ''' in EqualProperties.
        ''' </summary>
        Friend Property nColor() As Integer
            Get
                Return m_nColor
            End Get
            Set(Value As Integer)
                m_nColor = Value
            End Set
        End Property
        Friend Property blnMarkMeasPoint() As Boolean
            Get
                Return m_blnMarkMeasPoint
            End Get
            Set(Value As Boolean)
                m_blnMarkMeasPoint = Value
            End Set
        End Property
        Friend Property nMarkMeasPointIntv() As Integer
            Get
                Return m_nMarkMeasPointIntv
            End Get
            Set(Value As Integer)
                m_nMarkMeasPointIntv = Value
            End Set
        End Property
        Friend Property blnMarkNewPoint() As Boolean
            Get
                Return m_blnMarkNewPoint
            End Get
            Set(Value As Boolean)
                m_blnMarkNewPoint = Value
            End Set
        End Property

        '---------------------------------------------------------------------------------------------------
        Friend Sub CopyProperties(c As clsDispLine)
            ' Copies from c into this and covers all eight fields; a new field has to be added
            ' here, in EqualProperties and in SetInit.
            With c
                ' c must not be Nothing, because reading .nLineStyle through With c would throw.
                ' Passing this same object just writes each field back onto itself.
                m_nLineStyle = .nLineStyle
                m_nLineWidth = .nLineWidth
                m_nMarkStyle = .nMarkStyle
                m_nMarkSize = .nMarkSize
                m_nColor = .nColor
                m_blnMarkMeasPoint = .blnMarkMeasPoint
                m_nMarkMeasPointIntv = .nMarkMeasPointIntv
                m_blnMarkNewPoint = .blnMarkNewPoint
            End With
        End Sub
        ''' <summary>
        ''' Compares the same eight fields that CopyProperties copies.
        ''' </summary>
        Friend Function EqualProperties(c As clsDispLine) As Boolean
            ' Checks the fields in declaration order and returns False at the first mismatch. A
            ' Nothing argument throws on the first read, and comparing an object with itself gives
            ' True.
            With c
                If m_nLineStyle <> .nLineStyle Then
                    Return False
                End If
                If m_nLineWidth <> .nLineWidth Then
                    Return False
                End If
                If m_nMarkStyle <> .nMarkStyle Then
                    Return False
                End If
                If m_nMarkSize <> .nMarkSize Then
                    Return False
                End If
                If m_nColor <> .nColor Then
                    Return False
                End If
                If m_blnMarkMeasPoint <> .blnMarkMeasPoint Then
                    Return False
                End If
                If m_nMarkMeasPointIntv <> .nMarkMeasPointIntv Then
                    Return False
                End If
                If m_blnMarkNewPoint <> .blnMarkNewPoint Then
                    Return False
                End If
            End With
            ' Reached only when all eight fields match, so two separate objects can be equal here
            ' even though Is would say they differ.
            Return True
        End Function
        '---------------------------------------------------------------------------------------------------

End Class
