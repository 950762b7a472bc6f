''' <summary>
''' Runrail train properties: car and coupler length, shown in drawing units. OK stores them in
''' Talrarel and leaves endflag 0; Cancel or closing sets endflag 1.
''' </summary>
Public Class TrainProperties

    ''' <summary>
    ''' Fills the boxes from Talrarel's stored lengths converted into the current drawing's units.
    ''' thisvalue receives each converted length in turn, so each box is filled before the next
    ''' conversion reuses the variable.
    ''' </summary>
    Private Sub TrainProperties_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If onerrflag Then On Error Resume Next
        Dim thisvalue As Single
        InitilizeDialogForm(Me)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, Talrarel.carlength, thisvalue)
        TextBox1.Text = StrgNum(thisvalue)
        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, Talrarel.couplerlength, thisvalue)
        TextBox2.Text = StrgNum(thisvalue)
        Label3.Text = GetUnitsName(Drawings(CurrentDrawingIndex).DrawScreen.Units)
        Label4.Text = Label3.Text
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If onerrflag Then On Error Resume Next
        Dim carlen As Single = GetTextSingle(TextBox1.Text)
        Dim couplerlen As Single = GetTextSingle(TextBox2.Text)
        ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, carlen, Talrarel.carlength)
        ConvertFromDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, couplerlen, Talrarel.couplerlength)
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub TrainProperties_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' endflag is written only for results other than OK, so after OK it still holds whatever
        ' the caller set before showing the dialog.
        If DialogResult <> Windows.Forms.DialogResult.OK Then endflag = 1
    End Sub
End Class
