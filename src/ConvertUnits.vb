''' <summary>
''' Asks the units of a DXF file whose header does not give them. OK sets the current drawing's
''' units (list order: 1 Feet to 5 Millimeters) and endflag 0; Cancel or closing sets endflag 1.
''' </summary>
Public Class ConvertUnits

    Private Sub ConvertUnits_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If onerrflag Then On Error Resume Next
        InitilizeDialogForm(Me)
        ComboBox1.SelectedIndex = Drawings(CurrentDrawingIndex).DrawScreen.Units - 1
        If ComboBox1.SelectedIndex < 0 Then ComboBox1.SelectedIndex = 0
    End Sub

    Private Sub ConvertUnits_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If DialogResult = Windows.Forms.DialogResult.OK Then
            Drawings(CurrentDrawingIndex).DrawScreen.Units = CShort(ComboBox1.SelectedIndex + 1)
            endflag = 0
        Else
            endflag = 1
        End If
    End Sub
End Class
