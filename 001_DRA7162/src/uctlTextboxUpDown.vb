' Composite control pairing a TextBox with a NumericUpDown whose integer value is an index: -9 to
' 0 stand for the fixed fractions 0.05 to 0.9, and 1 up to 32767 are shown as whole numbers. Two
' mapping routines translate between the spinner index and the text. Text typed by the user is
' checked on Enter or when focus leaves, applied to the spinner if valid, and then the text is
' rewritten from the spinner, so entries that cannot be mapped fall back to the current value.
' Spinner changes are forwarded only after SetForm, so the host can load initial values quietly.
' Layout always puts the spinner to the right of the text box and sizes the control to the pair.
Option Strict On
Option Explicit On
Public Class uctlTextboxUpDown
    Private m_blnSetForm As Boolean
    Private m_chrCR As Char = Convert.ToChar(13)
    Private m_chrESC As Char = Convert.ToChar(27)
    Public Event evtValueChange(ByVal sender As Object)
    Public Property tPoint_TextBox() As Point
        Get
            Return TextBox1.Location
        End Get
        Set(ByVal value As Point)
            TextBox1.Location = value
            uctlTextboxUpDown_Resize()
        End Set
    End Property
    Public Property tSize_TextBox() As Size
        Get
            Return TextBox1.Size
        End Get
        Set(ByVal value As Size)
            TextBox1.Size = value
            ' Re-lays out so the spinner and the control width follow the new text box size.
            uctlTextboxUpDown_Resize()
        End Set
    End Property
    Public Property sText() As String
        Get
            Return TextBox1.Text
        End Get
        Set(ByVal value As String)
            ' An empty string is ignored; any other non-numeric text makes Decimal.Parse throw.
            ' For example "2" becomes "2.00", which sets the spinner to 2.
            If value <> String.Empty Then
                TextBox1.Text = value
                SetNumericUpDownValue_TextBoxText(Decimal.Parse(value))
            End If
        End Set
    End Property
    Public WriteOnly Property nNumericUpDown_Minimum() As Integer
        Set(value As Integer)
            NumericUpDown1.Minimum = New Decimal(value)
        End Set
    End Property

    Private Sub NumericUpDown1_GotFocus(sender As Object, e As System.EventArgs) Handles NumericUpDown1.GotFocus
        ' Focus on either inner control raises the same evtGotFocus, with this control as sender.
        RaiseEvent evtGotFocus(Me)
    End Sub

    Private Sub NumericUpDown1_ValueChanged(sender As System.Object, e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        ' Until SetForm is called, spinner changes, including those made through sText, neither
        ' rewrite the text nor raise evtValueChange.
        If m_blnSetForm = True Then
            SetText_FromNumericUpDownValue(NumericUpDown1.Value)
            RaiseEvent evtValueChange(Me)
        End If
    End Sub

    Private Sub SetText_FromNumericUpDownValue(ByVal decPara As Decimal)
        Dim decCurrent As Decimal
        decCurrent = decPara
        ' Maps the index back to display text, for example -8 to "0.1".
        Select Case decCurrent
            Case -9
                TextBox1.Text = "0.05"
            Case -8
                TextBox1.Text = "0.1"
            Case -7
                TextBox1.Text = "0.2"
            Case -6
                TextBox1.Text = "0.3"
            Case -5
                TextBox1.Text = "0.4"
            Case -4
                TextBox1.Text = "0.5"
            Case -3
                TextBox1.Text = "0.6"
            Case -2
                TextBox1.Text = "0.7"
            Case -1
                TextBox1.Text = "0.8"
            Case 0
                TextBox1.Text = "0.9"
            Case Else
                ' Indices of 1 and above are shown with no decimals, read from the spinner itself,
                ' which every caller here passes in.
                TextBox1.Text = NumericUpDown1.Value.ToString("0")
        End Select
    End Sub
    Private Function SetNumericUpDownValue_TextBoxText(ByVal decPara As Decimal) As Integer
        Dim nRtn As Integer = 0
        ' Matching on the two-decimal string makes 0.1 and 0.10 equal; 0.12 matches no entry, is
        ' below 1, and returns -1 with the spinner left unchanged.
        Select Case decPara.ToString("0.00")
            Case "0.05"
                NumericUpDown1.Value = -9
            Case "0.10"
                NumericUpDown1.Value = -8
            Case "0.20"
                NumericUpDown1.Value = -7
            Case "0.30"
                NumericUpDown1.Value = -6
            Case "0.40"
                NumericUpDown1.Value = -5
            Case "0.50"
                NumericUpDown1.Value = -4
            Case "0.60"
                NumericUpDown1.Value = -3
            Case "0.70"
                NumericUpDown1.Value = -2
            Case "0.80"
                NumericUpDown1.Value = -1
            Case "0.90"
                NumericUpDown1.Value = 0
            Case Else
                If decPara < 1 Then
                    nRtn = -1
                Else
                    ' Values of 1 or more are rounded to two places and assigned directly; a value
                    ' above the spinner's Maximum of 32767 makes NumericUpDown throw.
                    NumericUpDown1.Value = Decimal.Parse(decPara.ToString("0.00"))
                End If
        End Select
        ' Returns 0 when the spinner was set, -1 for a fraction outside the list.
        SetNumericUpDownValue_TextBoxText = nRtn
    End Function
    Private Sub uctlTextboxUpDown_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        uctlTextboxUpDown_Resize()
    End Sub
    Private Sub uctlTextboxUpDown_Resize()
        TextBox1.Location = New Point(0, 0)
        With NumericUpDown1
            .Location = New Point(TextBox1.Left + TextBox1.Width, 0)
            .Height = TextBox1.Height
        End With
        Me.Width = TextBox1.Width + NumericUpDown1.Width
        Me.Height = TextBox1.Height
    End Sub
    Public Sub SetForm()
        m_blnSetForm = True
    End Sub
    Public Sub New()
        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()
        ' The minimum of -9 is the index for 0.05, the smallest listed fraction.
        NumericUpDown1.Minimum = -9
        NumericUpDown1.Maximum = 32767
        ' InitializeComponent() 呼び出しの後で初期化を追加します。
    End Sub
    Public Event evtGotFocus(ByVal sender As Object)
    Private Sub TextBox1_GotFocus(sender As Object, e As System.EventArgs) Handles TextBox1.GotFocus
        RaiseEvent evtGotFocus(Me)
    End Sub
    Private Sub txtAny_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If e.KeyChar = m_chrCR Then
            ' Enter validates the text and Handled suppresses the key; Escape is also swallowed,
            ' with no other effect.
            e.Handled = True
            InputCheckTextBox(sender)
        ElseIf e.KeyChar = m_chrESC Then
            e.Handled = True
        End If
    End Sub
    Private Sub txtAny_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.Leave
        InputCheckTextBox(sender)
    End Sub
    Private Sub InputCheckTextBox(ByVal sender As Object)
        Dim cInpt As MyUtility.clsInputCheck
        Dim tTextBox As TextBox
        Dim decValue As Decimal
        Dim ex As Exception

        tTextBox = DirectCast(sender, TextBox)    '１:Object型の変数senderをTextBoxにキャストしてtxtに代入。
        cInpt = New MyUtility.clsInputCheck       '２:NEWで入力チェッククラスを初期化
        Try
            ' Only a zero result from Real, whose range is given here as 0.05 to 32767, applies
            ' decValue to the spinner; exceptions are swallowed.
            If cInpt.Real(tTextBox.Text, decValue, 0.05D, 32767) = 0 Then
                SetNumericUpDownValue_TextBoxText(decValue)
            End If
        Catch ex
        End Try

        ' The text is always rebuilt from the spinner, so typing 0.12 shows the previous value
        ' again, and evtValueChange is raised even when nothing changed and before SetForm.
        SetText_FromNumericUpDownValue(NumericUpDown1.Value)
        RaiseEvent evtValueChange(Me)
        cInpt = Nothing
    End Sub

    Public Event evtMouseMove(ByVal sender As Object)
    Private Sub TextBox1_MouseMove(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles TextBox1.MouseMove
        ' Mouse movement over the text box is passed on with this control as sender.
        RaiseEvent evtMouseMove(Me)
    End Sub
End Class
