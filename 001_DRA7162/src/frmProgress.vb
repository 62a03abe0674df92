''' <summary>
''' A progress dialog with a read bar, a write bar, their labels and a cancel button, updated by a
''' caller that may run on another thread. Each Friend method that takes a sender checks
''' InvokeRequired and, when needed, uses Invoke with a private delegate to run the same-named
''' private overload on the UI thread; that overload then changes the controls. Cancelling only goes
''' one way: the button sets a flag, and the increment methods and SetCancel pass it back through a
''' ByRef argument for the caller to poll. Load sizes the form and centers it over its Owner, so an
''' Owner must be set before the form is shown.
''' </summary>
Public Class frmProgress

    Private Delegate Sub m_SetButtonEnabled(ByVal blnEnabled As Boolean)
    Private Delegate Sub m_SetCount(ByVal nCount As Integer)
    Private Delegate Sub m_SetCount2(ByVal nCount As Integer, ByVal nCountMax As Integer)
    Private Delegate Sub m_SetCountIncrement()
    Private Delegate Sub m_SetLabel(ByVal s As String)
    ''' <summary>
    ''' Only the cancel click sets this, and nothing resets it, so after a cancel every later poll
    ''' on this instance reports True.
    ''' </summary>
    Private m_blnCanceled As Boolean = False

    ''' <summary>
    ''' Value is zeroed before Maximum changes, so Value cannot be left above a smaller new Maximum.
    ''' </summary>
    Friend WriteOnly Property nReadCount() As Integer
        Set(ByVal value As Integer)
            Me.PBarRead.Value = 0
            Me.PBarRead.Minimum = 0
            Me.PBarRead.Maximum = value
        End Set
    End Property

    Friend WriteOnly Property nWriteCount() As Integer
        Set(ByVal value As Integer)
            With Me.PBarWrite
                .Value = 0
                .Minimum = 0
                .Maximum = value
            End With
        End Set
    End Property


    Private Sub SetFormTitle()


        btnCancel.Text = "キャンセル"

    End Sub

    Private Sub SetControlinForm()

    End Sub

    Private Sub InitSetControlinForm()

    End Sub

    ''' <summary>
    ''' Invoke is synchronous, so the bar has changed before the flag is read and returned to the
    ''' caller.
    ''' </summary>
    Friend Sub SetReadCountIncrement(ByVal sender As Object, ByRef blnCanceled As Boolean)
        If Me.InvokeRequired = True Then
            Dim d As New m_SetCountIncrement(AddressOf SetReadCountIncrement)
            Me.Invoke(d)
        Else
            SetReadCountIncrement()
        End If

        blnCanceled = m_blnCanceled
    End Sub
    Private Sub SetReadCountIncrement()
        ' Value must stay within Maximum, so the count has to be set to at least the number of
        ' increments beforehand.
        Me.PBarRead.Value += 1
        Me.PBarRead.Update()

    End Sub

    Friend Sub SetWriteCountIncrement(ByVal sender As Object, ByRef blnCanceled As Boolean)
        If Me.InvokeRequired = True Then
            Dim d As New m_SetCountIncrement(AddressOf SetWriteCountIncrement)
            Me.Invoke(d)
        Else
            SetWriteCountIncrement()
        End If

        blnCanceled = m_blnCanceled

    End Sub
    Private Sub SetWriteCountIncrement()
        Me.PBarWrite.Value += 1
        Me.PBarWrite.Update()

    End Sub

    ''' <summary>
    ''' Only reads the flag and touches no control, so it needs no marshalling to the UI thread.
    ''' </summary>
    Friend Sub SetCancel(ByVal sender As Object, ByRef blnCanceled As Boolean)

        blnCanceled = m_blnCanceled

    End Sub

    Friend Sub SetReadCount(ByVal sender As Object, ByVal nCount As Integer)
        If Me.InvokeRequired = True Then
            Dim d As New m_SetCount(AddressOf SetReadCount)
            Me.Invoke(d, New Object() {nCount})
        Else
            SetReadCount(nCount)
        End If

    End Sub
    Private Sub SetReadCount(ByVal nCount As Integer)
        Me.PBarRead.Value = 0
        Me.PBarRead.Minimum = 0
        Me.PBarRead.Maximum = nCount
    End Sub

    Friend Sub SetWriteCount(ByVal sender As Object, ByVal nCount As Integer)
        If Me.InvokeRequired = True Then
            Dim d As New m_SetCount(AddressOf SetWriteCount)
            Me.Invoke(d, New Object() {nCount})
        Else
            SetWriteCount(nCount)
        End If

    End Sub
    Private Sub SetWriteCount(ByVal nCount As Integer)
        ' A count of -1 shows a full bar, with Value 1 out of a Maximum of 1, instead of an empty
        ' one.
        If nCount = -1 Then
            Me.PBarWrite.Value = 1
            Me.PBarWrite.Minimum = 0
            Me.PBarWrite.Maximum = 1

            Exit Sub
        End If

        Me.PBarWrite.Value = 0
        Me.PBarWrite.Minimum = 0
        Me.PBarWrite.Maximum = nCount
    End Sub

    Friend Sub SetLabelRead(ByVal sender As Object, ByVal s As String)
        If Me.InvokeRequired = True Then
            Dim d As New m_SetLabel(AddressOf SetLabelRead)
            Me.Invoke(d, New Object() {s})
        Else
            SetLabelRead(s)
        End If

    End Sub
    Private Sub SetLabelRead(ByVal s As String)
        Me.lblRead.Text = s
    End Sub

    Friend Sub SetReadCount(ByVal sender As Object, ByVal nCount As Integer, ByVal nCountMax As Integer)

        If Me.InvokeRequired = True Then
            Dim d As New m_SetCount2(AddressOf SetReadCount)
            Me.Invoke(d, New Object() {nCount, nCountMax})
        Else
            SetReadCount(nCount, nCountMax)

        End If

    End Sub

    ''' <summary>
    ''' Sets position and range together; for example, nCount 3 with nCountMax 10 shows the bar 30
    ''' percent full.
    ''' </summary>
    Private Sub SetReadCount(ByVal nCount As Integer, ByVal nCountMax As Integer)
        Me.PBarRead.Value = nCount
        Me.PBarRead.Minimum = 0
        Me.PBarRead.Maximum = nCountMax
        Me.PBarRead.Update()
    End Sub

    Friend Sub SetButtonEnabled(ByVal sender As Object, ByVal blnEnabled As Boolean)
        If Me.InvokeRequired = True Then
            Dim d As New m_SetButtonEnabled(AddressOf SetButtonEnabled)
            Me.Invoke(d, New Object() {blnEnabled})
        Else
            SetButtonEnabled(blnEnabled)

        End If

    End Sub

    Private Sub SetButtonEnabled(ByVal blnEnabled As Boolean)
        btnCancel.Enabled = blnEnabled
    End Sub

    Private Sub frmProgress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        SetFormTitle()
        SetControlinForm()
        InitSetControlinForm()

        With Me
            ' h is the height of the border and title bar, the gap between the outer height and
            ' the client height.
            Dim h As Integer = .Height - .ClientRectangle.Height

            ' The width is fixed at 400, and the height is just enough to show the cancel button
            ' plus an 8-pixel bottom margin.
            .Size = New Size(400, h + btnCancel.Top + btnCancel.Height + 8)
            ' Integer division centers the form on its owner; for example, an owner at Left 100
            ' and Width 800 with this form 400 wide gives Left 300.
            .Location = New Point(.Owner.Left + (.Owner.Width - .Width) \ 2, .Owner.Top + (.Owner.Height - .Height) \ 2)
        End With

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Disabling the button stops repeated clicks; the worker only notices the cancel at its
        ' next poll.
        btnCancel.Enabled = False
        m_blnCanceled = True
    End Sub

    Private Sub frmProgress_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Stacks the controls from the top with 8-pixel margins and 4-pixel gaps. Both bars
        ' stretch to the client width less 8 on each side, and the button is centered below the
        ' write bar.
        lblRead.Location = New Point(8, 8)
        With PBarRead
            .Location = New Point(8, lblRead.Top + lblRead.Height)
            .Width = Me.ClientRectangle.Width - (.Left + 8)
        End With

        lblWrite.Location = New Point(8, PBarRead.Top + PBarRead.Height + 4)
        With PBarWrite
            .Location = New Point(8, lblWrite.Top + lblWrite.Height)
            .Width = Me.ClientRectangle.Width - (.Left + 8)
        End With

        With btnCancel
            .Location = New Point((Me.ClientRectangle.Width - .Width) \ 2, PBarWrite.Top + PBarWrite.Height + 4)
        End With
    End Sub

End Class
