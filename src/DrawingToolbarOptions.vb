''' <summary>
''' Drawing toolbar options: button size and buttons across (Talrarel.DTBbuttonsize and
''' DTBpanelsize, the list order giving 1 to 5). The caller redraws the toolbar afterwards.
''' </summary>
Public Class DrawingToolbarOptions

    Private Sub DrawingToolbarOptions_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If onerrflag Then On Error Resume Next
        ' The one instance is shown again each time, so the values are loaded on every showing.
        If Visible = False Then Exit Sub
        InitilizeDialogForm(Me)
        NumericUpDown1.Value = Talrarel.DTBbuttonsize
        ComboBox1.SelectedIndex = Talrarel.DTBpanelsize - 1
        If ComboBox1.SelectedIndex < 0 Then ComboBox1.SelectedIndex = 0
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If onerrflag Then On Error Resume Next
        Talrarel.DTBbuttonsize = CInt(NumericUpDown1.Value)
        Talrarel.DTBpanelsize = ComboBox1.SelectedIndex + 1
    End Sub
End Class
