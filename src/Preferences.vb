''' <summary>
''' Options - Preferences. Edits the current drawing's units and the setup kept in Talrarel (and
''' saved in My.Settings). OK copies the values back; Cancel changes nothing.
''' </summary>
Public Class Preferences
    ' Background, object highlight, figure highlight, grid lines and grid text, as ARGB.
    Private PrefColors(4) As Integer
    ''' <summary>
    ''' Holds Button3 to Button7 in the order of PrefColors, so a button's place in this array is
    ''' the index of its colour; it is filled in Load, before any colour button can be clicked.
    ''' </summary>
    Private ColorButtons() As Button

    Private Sub Preferences_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If onerrflag Then On Error Resume Next
        InitilizeDialogForm(Me)
        ' Units counts from 1 and list positions from 0, so Units 3 selects the third entry; if no
        ' entry ends up selected, the next line falls back to the first.
        ComboBox1.SelectedIndex = Drawings(CurrentDrawingIndex).DrawScreen.Units - 1
        If ComboBox1.SelectedIndex < 0 Then ComboBox1.SelectedIndex = 0
        ComboBox2.SelectedIndex = Talrarel.DimensionFraction
        ' Every installed font family is listed; if the saved FontName is not among them, no entry
        ' is selected and OK keeps the old name.
        For Each family As FontFamily In FontFamily.Families
            ComboBox3.Items.Add(family.Name)
        Next family
        ComboBox3.SelectedItem = Talrarel.FontName
        NumericUpDown1.Value = CDec(Talrarel.TalrarelFontSize)
        ColorButtons = New Button() {Button3, Button4, Button5, Button6, Button7}
        PrefColors(0) = Talrarel.BackgroundColor
        PrefColors(1) = Talrarel.ObjectHighlightColor
        PrefColors(2) = Talrarel.FigureHighlightColor
        PrefColors(3) = Talrarel.GridLinesColor
        PrefColors(4) = Talrarel.GridTextColor
        For i As Integer = 0 To 4
            ShowPrefColor(i)
        Next i
        CheckBox1.Checked = Talrarel.AutoSave
        NumericUpDown2.Value = Talrarel.AutoSaveTime
        CheckBox2.Checked = Talrarel.MakeBak
        NumericUpDown3.Value = Talrarel.MaxUndos
        TextBox1.Text = Talrarel.TemplateFileName
    End Sub

    Private Sub ShowPrefColor(ByVal i As Integer)
        ' Buttons take no transparency, so the swatch is shown opaque.
        Dim clr As Color = Color.FromArgb(255, Color.FromArgb(PrefColors(i)))
        ColorButtons(i).BackColor = clr
        ' GetBrightness is the HSL lightness from 0 to 1: pure yellow (255, 255, 0) gives exactly
        ' 0.5, so it still gets white text.
        If clr.GetBrightness > 0.5 Then ColorButtons(i).ForeColor = Color.Black Else ColorButtons(i).ForeColor = Color.White
    End Sub

    Private Sub ColorButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click, Button4.Click, Button5.Click, Button6.Click, Button7.Click
        If onerrflag Then On Error Resume Next
        ' The clicked button is found by reference in ColorButtons, which gives the PrefColors
        ' index to edit.
        Dim i As Integer = Array.IndexOf(ColorButtons, sender)
        ' GetColor returns 1 when cancelled; a chosen colour is an ARGB value below 1.
        Dim newcolor As Integer = GetColor(PrefColors(i))
        ' A new colour only reaches Talrarel when OK is pressed; Cancel drops it with the form.
        If newcolor < 1 Then PrefColors(i) = newcolor : ShowPrefColor(i)
    End Sub

    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        If onerrflag Then On Error Resume Next
        Using dlg As New OpenFileDialog
            dlg.Filter = "*.CRW (Talrarel Drawing)|*.crw"
            dlg.FileName = TextBox1.Text
            ' A cancelled file dialog leaves the template path as it was typed.
            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then TextBox1.Text = dlg.FileName
        End Using
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If onerrflag Then On Error Resume Next
        ' SaveFlag is set only when the units really change, so pressing OK without changes does
        ' not mark the drawing as modified.
        If Drawings(CurrentDrawingIndex).DrawScreen.Units <> ComboBox1.SelectedIndex + 1 Then
            Drawings(CurrentDrawingIndex).DrawScreen.Units = CShort(ComboBox1.SelectedIndex + 1)
            Drawings(CurrentDrawingIndex).SaveFlag = True
        End If
        Talrarel.DimensionFraction = ComboBox2.SelectedIndex
        ' With no font selected the previous FontName is kept.
        If ComboBox3.SelectedIndex > -1 Then Talrarel.FontName = ComboBox3.SelectedItem.ToString
        Talrarel.TalrarelFontSize = CSng(NumericUpDown1.Value)
        Talrarel.BackgroundColor = PrefColors(0)
        Talrarel.ObjectHighlightColor = PrefColors(1)
        Talrarel.FigureHighlightColor = PrefColors(2)
        Talrarel.GridLinesColor = PrefColors(3)
        Talrarel.GridTextColor = PrefColors(4)
        Talrarel.AutoSave = CheckBox1.Checked
        Talrarel.AutoSaveTime = CInt(NumericUpDown2.Value)
        Talrarel.MakeBak = CheckBox2.Checked
        Talrarel.MaxUndos = CInt(NumericUpDown3.Value)
        Talrarel.TemplateFileName = TextBox1.Text
        ' The units and colours show in the drawing once it is drawn again.
        DrawDrawing(CurrentDrawingIndex)
    End Sub
End Class
