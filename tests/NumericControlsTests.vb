Option Explicit On 

Public Class NumericControlsTests

    ' Presses and releases the left button at x, y through the control's own mouse handlers.
    Private Sub PressAt(ByVal ctl As Control, ByVal x As Integer, ByVal y As Integer)
        Dim args As New MouseEventArgs(MouseButtons.Left, 1, x, y, 0)
        For Each strHandler As String In New String() {"OnMouseDown", "OnMouseUp"}
            ' Calling the protected handlers by reflection gives a click with no real mouse input.
            GetType(Control).GetMethod(strHandler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, New Object() {args})
        Next
    End Sub

    ' Presses keypad keys on a 90 x 100 keypad: "n" is "+/-" and "C" is Clear.
    Private Sub PressKeys(ByVal pnl As NumericInputPanel, ByVal strKeys As String)
        For Each chrKey As Char In strKeys
            Dim intKey As Integer = "123456789n0.C".IndexOf(chrKey)
            ' Keys fill a 3-column grid of 30 x 20 cells in this string's order; "C", index 12, is
            ' column 0, row 4, pressed at (15, 90).
            PressAt(pnl, (intKey Mod 3) * 30 + 15, (intKey \ 3) * 20 + 10)
        Next
    End Sub

    ' Shows a form with a 90-pixel box at (10, 10) in a panel at (20, 40) and opens its keypad
    ' with a "..." press.
    Private Function OpenKeypad(ByVal txt As NumericTextBox) As NumericInputPanel
        Dim frm As New Form
        Dim pnl As New Panel
        pnl.Location = New Point(20, 40)
        txt.Bounds = New Rectangle(10, 10, 90, 20)
        pnl.Controls.Add(txt)
        frm.Controls.Add(pnl)
        frm.Show()
        txt.Refresh()
        ' x = 85 hits the right end of the 90-pixel box, where the "..." button is expected.
        PressAt(txt, 85, 10)
        txt.Refresh()
        Return frm.Controls.OfType(Of NumericInputPanel)().Single()
    End Function

    <Fact()> Public Sub TextIsNormalisedAndValueChangedFollowsTheNumber()
        Dim txt As New NumericTextBox
        Dim intEvents As Integer
        AddHandler txt.ValueChanged, Sub(sender, e) intEvents += 1
        txt.Minimum = -10
        txt.Maximum = 100
        txt.Text = "007"
        Assert.Equal("7", txt.Text)
        Assert.Equal(7D, txt.Value)
        txt.Text = "7."
        ' "7." still reads as 7, so no second event is raised.
        Assert.Equal(1, intEvents)
        txt.Value = 500
        ' 500 is above Maximum 100, so the value and text stay 7 with no event.
        Assert.Equal("7", txt.Text)
        Assert.Equal(1, intEvents)
        txt.Text = "-"
        Assert.Equal("-", txt.Text)
        ' A lone "-" is kept as typed and counts as a change of value.
        Assert.Equal(2, intEvents)
    End Sub

    <Fact()> Public Sub BlankIsKeptOnlyWithAllowNull()
        Dim txt As New NumericTextBox
        txt.Value = 3
        txt.Text = ""
        Assert.Equal("", txt.Text)
        txt.AllowNull = False
        txt.Text = ""
        ' With AllowNull off a blank becomes "0".
        Assert.Equal("0", txt.Text)
        txt.Minimum = 1
        txt.Text = "-"
        Assert.Equal("0", txt.Text)
    End Sub

    <Fact()> Public Sub KeypadOpensEditsAndCloses()
        Dim txt As New NumericTextBox
        txt.Value = 42
        Dim pnl As NumericInputPanel = OpenKeypad(txt)
        ' Just below the box: x = 20 + 10 = 30, y = 40 + 10 + 20 = 70.
        Assert.Equal(New Point(30, 70), pnl.Location)

        ' The first key replaces the old 42 rather than appending to it.
        PressKeys(pnl, "5")
        Assert.Equal(5D, txt.Value)
        PressKeys(pnl, ".2.")
        Assert.Equal(5.2D, txt.Value)
        PressKeys(pnl, "n")
        Assert.Equal(-5.2D, txt.Value)
        PressKeys(pnl, "C")
        Assert.Equal("", txt.Text)
        PressKeys(pnl, "n7")
        Assert.Equal(-7D, txt.Value)
        PressKeys(pnl, "C07")
        ' A leading zero is dropped as more digits follow.
        Assert.Equal("7", txt.Text)
        PressKeys(pnl, "Cnn")
        Assert.Equal("0", txt.Text)

        PressAt(txt, 85, 10)
        ' A second "..." press closes the keypad, disposing it and removing it from the form.
        Assert.True(pnl.IsDisposed)
        Assert.Empty(txt.FindForm().Controls.OfType(Of NumericInputPanel)())
        txt.FindForm().Close()
    End Sub

    <Fact()> Public Sub KeypadWithoutDecimals()
        Dim txt As New NumericTextBox
        Dim pnl As NumericInputPanel = OpenKeypad(txt)
        PressKeys(pnl, "2.5")
        Assert.Equal(2.5D, txt.Value)
        txt.AllowDecimal = False
        ' The fraction of 2.5 is dropped.
        Assert.Equal(2D, txt.Value)
        PressKeys(pnl, ".1")
        ' Decimals off: the point key is ignored, so 1 is appended to 2.
        Assert.Equal(21D, txt.Value)
        txt.FindForm().Close()
    End Sub

End Class
