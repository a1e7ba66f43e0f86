Option Explicit On 

Public Class ControlUtilTests

    <Fact()> Public Sub AlignedRectangleFitsAndClamps()
        Dim r As New Rectangle(10, 20, 100, 50)
        ' MiddleCenter expects (10 + (100 - 20) / 2, 20 + (50 - 10) / 2) = (50, 40); BottomRight
        ' expects (10 + 100 - 20, 20 + 50 - 10) = (90, 60).
        Assert.Equal(New Rectangle(10, 20, 20, 10), ControlUtil.GetAlignedRectangle(r, 20, 10, ContentAlignment.TopLeft))
        Assert.Equal(New Rectangle(50, 40, 20, 10), ControlUtil.GetAlignedRectangle(r, 20, 10, ContentAlignment.MiddleCenter))
        Assert.Equal(New Rectangle(90, 60, 20, 10), ControlUtil.GetAlignedRectangle(r, 20, 10, ContentAlignment.BottomRight))
        ' A request larger than r is expected to come back as r itself.
        Assert.Equal(r, ControlUtil.GetAlignedRectangle(r, 200, 100, ContentAlignment.BottomRight))
    End Sub

    <Fact()> Public Sub SizeWrapsAtMaxWidth()
        Dim sizLine As Size = ControlUtil.GetSize("Hi", 1000, Nothing)
        Assert.InRange(sizLine.Width, 2, 499)
        ' At 1.5 times its own width, "Hi" still fits on one line with the same size.
        Assert.Equal(sizLine, ControlUtil.GetSize("Hi", sizLine.Width * 3 \ 2, Nothing))
        Dim sizWrapped As Size = ControlUtil.GetSize(New String("W"c, 40), 50, Nothing)
        Assert.Equal(50, sizWrapped.Width)
        Assert.True(sizWrapped.Height >= sizLine.Height * 2)
        ' Forty W's in 50 pixels must wrap to the full width over two or more lines, a whole
        ' number of line heights tall.
        Assert.Equal(0, sizWrapped.Height Mod sizLine.Height)
    End Sub

    <Fact()> Public Sub ParseLaxAndWithin()
        Assert.Equal(-12.5D, ControlUtil.ParseLax("-12.5"))
        Assert.Equal(0D, ControlUtil.ParseLax(""))
        Assert.Equal(0D, ControlUtil.ParseLax(Nothing))
        Assert.Equal(0D, ControlUtil.ParseLax("abc"))
        ' Forty digits exceed the Decimal range, so overflow is expected to propagate instead of
        ' giving 0.
        Assert.Throws(Of OverflowException)(Function() ControlUtil.ParseLax(New String("9"c, 40)))
        Assert.True(ControlUtil.Within(1D, 1D, 5D))
        ' Within includes both bounds.
        Assert.True(ControlUtil.Within(5D, 1D, 5D))
        Assert.False(ControlUtil.Within(0.9D, 1D, 5D))
        Assert.False(ControlUtil.Within(5.1D, 1D, 5D))
    End Sub

    <Fact()> Public Sub ControlTreeHelpers()
        Dim frm As New Form
        Dim pnl As New Panel
        Dim btn As New Button
        pnl.Controls.Add(btn)
        frm.Controls.Add(pnl)
        ' FindForm walks up through the panel; a control with no parent form yields Nothing.
        Assert.Same(frm, ControlUtil.FindForm(btn))
        Assert.Null(ControlUtil.FindForm(New Button))

        ' Showing the form gives the controls window handles to invalidate.
        frm.Show()
        Dim blnInvalidated As Boolean
        AddHandler btn.Invalidated, Sub(sender, e) blnInvalidated = True
        ControlUtil.InvalidateRecursive(frm)
        Assert.True(blnInvalidated)
        frm.Close()
    End Sub

End Class
