''' <summary>
''' The properties grid's "Color Transparent" picker: ColorDialogCr opened on the transparent colour
''' of the object in FormMain.DgvObject. OK stores the choice (pictures in color, image-filled
''' figures in LineEndCap) and sets ColorPickerStatus; Cancel leaves it False.
''' </summary>
Public NotInheritable Class ColorPicker
    Public Shared Function ShowDialog() As DialogResult
        If onerrflag Then On Error Resume Next
        ColorPickerStatus = False
        With Drawings(FormMain.DgvObject.DrawingIndex).ObjectArray(FormMain.DgvObject.ObjectNumber)
            Using dlg As New ColorDialogCr
                If .kc = 8 Then dlg.SelectedColor = Color.FromArgb(.color) Else dlg.SelectedColor = Color.FromArgb(.LineEndCap)
                ShowDialog = dlg.ShowDialog()
                If ShowDialog = DialogResult.OK Then
                    If .kc = 8 Then .color = dlg.SelectedColor.ToArgb Else .LineEndCap = dlg.SelectedColor.ToArgb
                    ColorPickerStatus = True
                End If
            End Using
        End With
        If ColorPickerStatus Then Drawings(FormMain.DgvObject.DrawingIndex).SaveFlag = True
    End Function
End Class
