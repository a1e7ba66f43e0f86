Option Explicit On 

' Shows one NumericTextBox and prints each new value.
Module modExample

    Public Sub Main()

        Dim frm As New Form
        Dim txt As New NumericTextBox

        frm.Text = "NumericTextBox"
        txt.Bounds = New Rectangle(8, 8, 120, 20)
        txt.Minimum = -1000
        txt.Maximum = 1000
        AddHandler txt.ValueChanged, AddressOf txt_ValueChanged
        frm.Controls.Add(txt)

        ' Run blocks until the form is closed, so Main ends with the window.
        Application.Run(frm)

    End Sub

    Private Sub txt_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' The sender is the box that raised the event, cast back to read its current Value.
        Console.WriteLine("Value: " & CType(sender, NumericTextBox).Value)
    End Sub

End Module
