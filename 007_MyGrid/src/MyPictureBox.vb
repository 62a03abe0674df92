''' <summary>
''' A PictureBox that passes its key down and key press input to the Friend events evtKeyDown and
''' evtKeyPress so that its owner handles the keys. At run time it keeps the arrow keys for those
''' handlers, and it holds a vertical scroll bar reference that the owner sets.
''' </summary>
Public Class MyPictureBox
    Inherits PictureBox
    ' for up down operation
    Friend Event evtKeyDown(ByVal Sender As Object, ByVal kpe As KeyEventArgs)
    Friend Event evtKeyPress(ByVal Sender As Object, ByVal kpe As KeyPressEventArgs)

    Private m_scrlV As VScrollBar

    Protected Overrides Sub OnKeyDown(ByVal ke As KeyEventArgs)
        RaiseEvent evtKeyDown(Me, ke)
    End Sub

    Protected Overrides Sub OnKeyPress(ByVal kpe As KeyPressEventArgs)
        RaiseEvent evtKeyPress(Me, kpe)
    End Sub

    ''' <summary>
    ''' keyData includes modifier bits, so only the four bare arrow keys return True. Shift+Up, for
    ''' example, returns False.
    ''' </summary>
    Protected Overrides Function IsInputKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean


        If Me.DesignMode Then
            Return False
        Else

            Select Case keyData

                Case Keys.Up
                    Return True
                Case Keys.Down
                    Return True
                Case Keys.Right
                    Return True
                Case Keys.Left
                    Return True
                Case Else
                    Return False
            End Select

        End If

    End Function

    Friend Property scrlV() As VScrollBar
        Get
            Return m_scrlV
        End Get
        Set(ByVal value As VScrollBar)
            m_scrlV = value
        End Set
    End Property

End Class
