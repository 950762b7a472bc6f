''' <summary>
''' Three-way question. The answer comes back in endflag and DialogResult: Button1 gives 0 (Yes),
''' Button2 gives 1 (No), and Button3 or closing the box gives 2 (Cancel).
''' </summary>
Public Class YesNoStop

    Private Sub YesNoStop_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If onerrflag Then On Error Resume Next
        InitilizeDialogForm(Me)
    End Sub

    Private Sub YesNoStop_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Select Case DialogResult
            Case Windows.Forms.DialogResult.Yes
                endflag = 0
            Case Windows.Forms.DialogResult.No
                endflag = 1
            Case Else
                endflag = 2
        End Select
    End Sub
End Class
