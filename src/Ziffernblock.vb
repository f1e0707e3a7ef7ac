''' <summary>
''' A numeric keypad control that builds an amount as text from its digit, comma and minus buttons,
''' shows it (or asterisks when Mask is set) in a label, and reports it through events. Keyboard
''' presses arriving through PreviewKeyDown are mapped onto the matching button and sent through the
''' same click handlers as mouse clicks. AmountChanging is raised after each accepted digit whose
''' text converts to Decimal, AmountChanged on OK or clear. EnterKeyPressed links the two input
''' paths: Enter commits through ButtonOk_Click and then swallows the extra Click a focused digit
''' button would receive.
''' </summary>
Public Class Ziffernblock

    ''' <summary>
    ''' Raw entry text, empty when nothing is typed; it only grows by appending button texts, plus a
    ''' leading "-" while minus mode is on.
    ''' </summary>
    Private _Amount As String = ""
    Public Property Amount() As String
        Get
            Return _Amount
        End Get
        Set(value As String)
            _Amount = value
        End Set
    End Property
    Public Event AmountChanging(ByVal amount As Decimal)
    Public Event AmountChanged(ByVal amount As Decimal)
    Public Event AmountCleared()
    ''' <summary>
    ''' Only checked against Nothing: any other value makes the label show one asterisk per
    ''' character, and its text is never read.
    ''' </summary>
    Private _Mask As String = Nothing
    Public Property Mask() As String
        Get
            Return _Mask
        End Get
        Set(value As String)
            _Mask = value
        End Set
    End Property
    Private _MinusAktiv As Boolean = False
    Public Property MinusAktiv() As Boolean
        Get
            Return _MinusAktiv
        End Get
        Set(value As Boolean)
            _MinusAktiv = value
        End Set
    End Property

    ''' <summary>
    ''' Set by the Enter key and cleared by the next digit click, which it cancels.
    ''' </summary>
    Private EnterKeyPressed As Boolean = False

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles ButtonKomma.Click, Button00.Click, Button0.Click, Button9.Click, Button8.Click, Button7.Click, Button6.Click, Button5.Click, Button4.Click, Button3.Click, Button2.Click, Button1.Click

        If EnterKeyPressed Then
            EnterKeyPressed = False
            Return
        End If

        Dim s As Button = sender
        Debug.Print("Button1_Click " & s.Text)
        ' A second comma would make the entry unconvertible, so it is not added.
        If s Is ButtonKomma AndAlso Amount.Contains(s.Text) Then Return
        Amount &= s.Text

        ' Example: minus on, Amount "" gets "5", giving "-5"; a following "7" gives "-57", whose
        ' sign is already present.
        If MinusAktiv Then
            If Not Amount.Contains("-") Then
                Amount = "-" & Amount
            End If
        End If

        If Mask IsNot Nothing Then
            Dim lbl As String = ""
            ' The sign counts as a character, so "-12" shows as "***".
            Dim len1 As Integer = Len(Amount)
            For i As Integer = 1 To len1
                lbl &= "*"
            Next
            LabelEingabe.Text = lbl
        Else
            LabelEingabe.Text = Amount
        End If
        ' CDec parses with the current culture and throws on text such as a lone ",", in which
        ' case no event is raised and the entry stays.
        Try
            RaiseEvent AmountChanging(CDec(Amount))
        Catch ex As Exception
            ' egal
        End Try

    End Sub
    ''' <summary>
    ''' AmountChanged reports 0 before AmountCleared; minus mode is left as it is.
    ''' </summary>
    Private Sub ButtonCL_Click(sender As Object, e As EventArgs) Handles ButtonCL.Click
        Amount = ""
        RaiseEvent AmountChanged(0)
        RaiseEvent AmountCleared()
        LabelEingabe.Text = Amount
    End Sub
    Public Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        ' If the text does not convert, AmountChanged is not raised but the entry is still
        ' dropped; the label is not updated in either case.
        Try
            RaiseEvent AmountChanged(CDec(Amount))
            Amount = ""

        Catch ex As Exception
            Amount = ""
        End Try
    End Sub
    Public Sub ResetAmount()
        Amount = ""
        LabelEingabe.Text = Amount
    End Sub
    ''' <summary>
    ''' Unlike ResetAmount, it also ends minus mode and restores the minus button's colour.
    ''' </summary>
    Public Sub Reset()
        Me.ResetAmount()
        Me.MinusAktiv = False
        Me.ButtonMinus.BackColor = Me.Button0.BackColor
    End Sub
    Private Sub ButtonMinus_Click(sender As Object, e As EventArgs) Handles ButtonMinus.Click
        MinusAktiv = Not MinusAktiv
        If MinusAktiv Then
            ButtonMinus.BackColor = Color.Red
        Else
            ButtonMinus.BackColor = Button0.BackColor
            ' The sign a digit added while minus was on goes with it.
            Amount = Amount.Replace("-", "")
        End If
    End Sub
    Private Sub Button0_PreviewKeyDown(sender As Object, e As PreviewKeyDownEventArgs) Handles MyBase.PreviewKeyDown, ButtonKomma.PreviewKeyDown, Button00.PreviewKeyDown, Button0.PreviewKeyDown, Button9.PreviewKeyDown, Button8.PreviewKeyDown, Button7.PreviewKeyDown, Button6.PreviewKeyDown, Button5.PreviewKeyDown, Button4.PreviewKeyDown, Button3.PreviewKeyDown, Button2.PreviewKeyDown, Button1.PreviewKeyDown, ButtonOK.PreviewKeyDown, ButtonMinus.PreviewKeyDown, ButtonCL.PreviewKeyDown
        'PreviewKeyDown
        Debug.Print("Button0_PreviewKeyDown " & e.KeyCode.ToString)
        Dim b As Button
        Try

            ' The sender is only a default; each handled key replaces it or returns.
            b = sender

            If e.KeyCode = Keys.D0 Or e.KeyCode = Keys.NumPad0 Then
                b = Button0
            ElseIf e.KeyCode = Keys.D1 Or e.KeyCode = Keys.NumPad1 Then
                b = Button1
            ElseIf e.KeyCode = Keys.D2 Or e.KeyCode = Keys.NumPad2 Then
                b = Button2
            ElseIf e.KeyCode = Keys.D3 Or e.KeyCode = Keys.NumPad3 Then
                b = Button3
            ElseIf e.KeyCode = Keys.D4 Or e.KeyCode = Keys.NumPad4 Then
                b = Button4
            ElseIf e.KeyCode = Keys.D5 Or e.KeyCode = Keys.NumPad5 Then
                b = Button5
            ElseIf e.KeyCode = Keys.D6 Or e.KeyCode = Keys.NumPad6 Then
                b = Button6
            ElseIf e.KeyCode = Keys.D7 Or e.KeyCode = Keys.NumPad7 Then
                b = Button7
            ElseIf e.KeyCode = Keys.D8 Or e.KeyCode = Keys.NumPad8 Then
                b = Button8
            ElseIf e.KeyCode = Keys.D9 Or e.KeyCode = Keys.NumPad9 Then
                b = Button9
            ElseIf e.KeyCode = Keys.Oemcomma Or e.KeyCode = Keys.Decimal Or e.KeyCode.ToString = "," Then
                b = ButtonKomma
            ElseIf e.KeyCode = Keys.OemMinus Or e.KeyCode.ToString = "-" Then
                b = Me.ButtonMinus
                ' Minus only toggles the mode; focus and the amount's digits stay unchanged.
                Me.ButtonMinus_Click(b, Nothing)
                Return
            ElseIf e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Then
                b = Me.ButtonOK
                Me.ButtonOk_Click(b, Nothing)
                ' Only a focused digit button also gets a Click from Enter.
                EnterKeyPressed = sender IsNot ButtonOK AndAlso sender IsNot ButtonCL AndAlso sender IsNot ButtonMinus AndAlso sender IsNot Me
                Return
            ElseIf e.KeyCode = Keys.Back Or e.KeyCode = Keys.Escape Then
                b = Me.ButtonCL
                Me.ButtonCL_Click(b, Nothing)
                Return

                'Escape cancels
            Else
                ' Any other key is ignored here.
                Return
            End If
            ' Focus moves to the matching button, and the key then takes the same path as a click
            ' on it.
            b.Select()
            Button1_Click(b, Nothing)
        Catch ex As Exception
            'egal
        End Try
    End Sub
    ''' <summary>
    ''' Gives the keypad focus, so that key presses reach the PreviewKeyDown handler.
    ''' </summary>
    Public Sub Select0()
        Me.Button0.Select()
    End Sub
End Class
