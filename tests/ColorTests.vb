' The colour swatches that ColorDialogCr offers.
Public Class ColorTests
    Private Class ClickableGrid
        Inherits ColorGrid
        Public Sub Click(x As Integer, y As Integer)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub
    End Class

    Private Class ClickablePanel
        Inherits ColorPanel
        Public Sub Click(x As Integer, y As Integer)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub
    End Class

    <Fact>
    Public Sub ClickOnSwatchSelectsItsColourAndGapDoesNot()
        Dim grid As New ClickableGrid
        Dim raised As Integer
        AddHandler grid.ColorChanged, Sub(s, e) raised += 1
        ' Second swatch of the first row: cell 23, swatch from 25 to 40; &H80FFFF is a COLORREF.
        grid.Click(30, 8)
        Assert.Equal(ColorTranslator.FromWin32(&H80FFFF).ToArgb, grid.SelectedColor.ToArgb)
        Assert.Equal(1, raised)
        ' Between two swatches: nothing changes.
        grid.Click(21, 8)
        Assert.Equal(ColorTranslator.FromWin32(&H80FFFF).ToArgb, grid.SelectedColor.ToArgb)
        Assert.Equal(1, raised)
    End Sub

    <Fact>
    Public Sub ClickOnTheBaseStripTakesTheCellUnderThePointer()
        Dim panel As New ClickablePanel With {.Size = New Size(215, 300)}
        ' The strip starts at x = 5 and its 105 cells are 200 / 105 px wide: 7 px in lies in cell 3,
        ' where the marker is drawn.
        panel.Click(12, 10)
        Assert.Equal(3, panel.ColorValue)
        Assert.Equal(panel.ColorList(3), panel.SelectedColor)
    End Sub
End Class
