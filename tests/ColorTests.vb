' The colour swatches that ColorDialogCr offers, and its list of named custom colours.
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

    ' OK joins the custom colours' "name|argb" entries with commas into the settings, which the
    ' next opening splits again: a comma or a pipe in a name, added or renamed, is kept as a space.
    <Fact>
    Public Sub CustomColourNameWithACommaOrPipeKeepsItsEntryWhole()
        onerrflag = True
        NewDrawing(1, False) : CurrentDrawingIndex = 1
        Dim settings = Global.Gartaria.My.MySettingsProperty.Settings
        settings.CustomColor0 = "Black|-16777216"
        Using dlg As New ColorDialogCr With {.SelectedColor = Color.Red}, t As New Timer With {.Interval = 200}
            Dim started As Boolean
            AddHandler t.Tick, Sub()
                                   Dim box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f IsNot dlg AndAlso f.Controls.OfType(Of TextBox).Any)
                                   If box IsNot Nothing Then
                                       box.Controls.OfType(Of TextBox).First.Text = "Black|deep"
                                       box.Controls.OfType(Of Button).First(Function(b) b.Text.Replace("&", "").ToUpper = "OK").PerformClick()
                                   ElseIf Not started Then
                                       started = True
                                       dlg.CustomText.Text = "Red,dark"
                                       dlg.Button4.PerformClick()
                                       dlg.CustomList.SelectedIndex = 0
                                       dlg.BeginInvoke(New Action(AddressOf dlg.RenameToolStripMenuItem.PerformClick))
                                   ElseIf dlg.CustomList.Items(0).ToString <> "Black|-16777216" Then
                                       t.Stop()
                                       dlg.Button1.PerformClick()
                                   End If
                               End Sub
            t.Start()
            dlg.ShowDialog()
        End Using
        Assert.Equal("Black deep|-16777216,Red dark|-65536", settings.CustomColor0)
        settings.Reload()
    End Sub
End Class
