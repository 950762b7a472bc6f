''' <summary>
''' Update question. UpdateFormMode 2 asks whether to begin the update; Yes sets UpdateFormResult
''' True, No or closing sets it False.
''' </summary>
Public Class UpdateForm

    Private Sub UpdateForm_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If onerrflag Then On Error Resume Next
        If Visible = False Then Exit Sub
        InitilizeDialogForm(Me)
        If UpdateFormMode = 2 Then Label1.Text = "A new version of Talrarel is available." & vbCr & "Close Talrarel and begin the update now?"
    End Sub

    Private Sub UpdateForm_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        UpdateFormResult = (DialogResult = Windows.Forms.DialogResult.Yes)
    End Sub
End Class
