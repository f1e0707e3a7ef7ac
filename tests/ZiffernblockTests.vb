Imports System.Globalization
Imports System.Threading

''' <summary>
''' The keypad on a shown form, driven through its buttons and keys (needs a display: Xvfb).
''' </summary>
Public Class ZiffernblockTests
    Implements IDisposable

    Private ReadOnly form As New Form
    ''' <summary>
    ''' WithEvents lets the Handles clauses below record every AmountChanged and AmountCleared.
    ''' </summary>
    Private WithEvents pad As New Ziffernblock
    Private ReadOnly changed As New List(Of Decimal)
    Private cleared As Integer

    Sub New()
        Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
        form.Controls.Add(pad)
        ' Showing the form and pumping messages creates the window handles that PerformClick and
        ' the key messages need.
        form.Show()
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Close()
    End Sub

    Private Sub Pad_AmountChanged(amount As Decimal) Handles pad.AmountChanged
        changed.Add(amount)
    End Sub

    Private Sub Pad_AmountCleared() Handles pad.AmountCleared
        cleared += 1
    End Sub

    Private Function Taste(name As String) As Button
        ' Searches the child controls recursively and takes the first match.
        Return CType(pad.Controls.Find(name, True)(0), Button)
    End Function

    Private Sub Klick(ParamArray names As String())
        For Each name In names
            Taste(name).PerformClick()
        Next
    End Sub

    ''' <summary>
    ''' A key down on the focused button, handed to it as the message loop hands on keys.
    ''' </summary>
    Private Sub Drücke(ParamArray keys As Keys())
        For Each key In keys
            ' Keys go to the focused control, or to Button0 when nothing has focus yet.
            Dim target = If(pad.ActiveControl, Taste("Button0"))
            target.PreProcessControlMessage(Message.Create(target.Handle, &H100, New IntPtr(key), IntPtr.Zero))
        Next
    End Sub

    <Fact> Sub DigitsCommaAndOK()
        ' 1, 00, comma and 5 build 100,5. OK raises one change with 100.5 and empties the entry.
        Klick("Button1", "Button00", "ButtonKomma", "Button5", "ButtonOK")
        Assert.Equal({100.5D}, changed)
        Assert.Equal("", pad.Amount)
    End Sub

    <Fact> Sub MinusClearAndReset()
        Klick("ButtonMinus", "Button7")
        Assert.Equal("-7", pad.Amount)
        Assert.Equal(Color.Red, Taste("ButtonMinus").BackColor)
        ' CL raises a change to 0 as well as the clear event.
        Klick("ButtonCL")
        Assert.Equal({0D}, changed)
        Assert.Equal(1, cleared)
        ' The minus set earlier survives CL, so pressing Minus again turns it off and OK gives 7.
        Klick("Button7", "ButtonMinus", "ButtonOK")
        Assert.Equal({0D, 7D}, changed)
        pad.Reset()
        Klick("Button7")
        Assert.Equal("7", pad.Amount)
    End Sub

    <Fact> Sub MaskShowsStars()
        pad.Mask = "*"
        Klick("Button1", "Button2", "Button3")
        Assert.Equal("***", pad.Controls.Find("LabelEingabe", True)(0).Text)
    End Sub

    <Fact> Sub KeysActLikeTheButtons()
        ' Back removes the 9 before the minus and the 1 are typed.
        Drücke(Keys.D9, Keys.Back, Keys.OemMinus, Keys.D1)
        Assert.Equal("-1", pad.Amount)
        Drücke(Keys.Escape, Keys.D4, Keys.NumPad2, Keys.Decimal, Keys.NumPad5, Keys.Enter)
        ' The minus chosen before Escape still applies, so 4, 2, decimal, 5 and Enter give -42.5.
        Assert.Equal({0D, 0D, -42.5D}, changed)
        Assert.Equal(2, cleared)
    End Sub
End Class
