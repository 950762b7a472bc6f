''' <summary>
''' File - Print for the current drawing. It keeps the printer, page size, scale and options in the
''' drawing's Prn and prints, from the view's corner, as many pages as cover the current view at
''' that scale. The scale reads "1 in =" (or "1 mm =" for metric drawings) so many drawing units.
''' </summary>
Public Class PrintDrawingDialog
    Private PageWidth, PageHeight As Single

    Private Sub PrintDrawingDialog_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If onerrflag Then On Error Resume Next
        ' The one instance is shown again each time, so the values are loaded on every showing.
        If Visible = False Then Exit Sub
        InitilizeDialogForm(Me)
        With Drawings(CurrentDrawingIndex)
            If .DrawScreen.Units > 2 Then Label3.Text = "Scale:  1 mm =" Else Label3.Text = "Scale:  1 in ="
            Label4.Text = GetUnitsName(.DrawScreen.Units)
            CheckBox1.Checked = .Prn.heading
            CheckBox2.Checked = .Prn.border
            CheckBox3.Checked = .Prn.GridLines
            ShowPrinter()
            ' With no saved scale, one page spans the width of the current view.
            If .Prn.pagescaleratio = 0 Or .Prn.units <> .DrawScreen.Units Then
                TextBox1.Text = StrgNum(ConvertToUserPageScale(.DrawScreen.Units, .DrawScreen.CRScale / PageWidth))
            Else
                TextBox1.Text = StrgNum(ConvertToUserPageScale(.Prn.units, .Prn.pagescaleratio))
            End If
        End With
    End Sub

    ''' <summary>
    ''' Pages across and down that cover a view of viewwidth by viewheight drawing units, when a
    ''' page of pagewidth by pageheight holds ratio drawing units per page unit.
    ''' </summary>
    Public Shared Sub GetPrintPages(ByVal viewwidth As Single, ByVal viewheight As Single, ByVal pagewidth As Single, ByVal pageheight As Single, ByVal ratio As Single, ByRef cols As Integer, ByRef rows As Integer)
        cols = Math.Max(1, CInt(Math.Ceiling(viewwidth / (pagewidth * ratio) - 0.0001)))
        rows = Math.Max(1, CInt(Math.Ceiling(viewheight / (pageheight * ratio) - 0.0001)))
    End Sub

    Private Sub GetViewPages(ByVal ratio As Single, ByRef cols As Integer, ByRef rows As Integer)
        With Drawings(CurrentDrawingIndex).DrawScreen
            GetPrintPages(.CRScale, .CRScale * FormMain.PictureBox1.ClientSize.Height / FormMain.PictureBox1.ClientSize.Width, PageWidth, PageHeight, ratio, cols, rows)
        End With
    End Sub

    Private Function GetRatio() As Single
        GetRatio = ConvertFromUserPageScale(Drawings(CurrentDrawingIndex).DrawScreen.Units, GetTextSingle(TextBox1.Text))
    End Function

    Private Sub ShowPrinter()
        If onerrflag Then On Error Resume Next
        Label2.Text = pd.PrinterSettings.PrinterName
        ' PrintableArea is in hundredths of an inch; metric drawings keep page sizes in centimetres.
        PageWidth = pd.DefaultPageSettings.PrintableArea.Width / 100
        PageHeight = pd.DefaultPageSettings.PrintableArea.Height / 100
        ' Mono (CUPS) leaves PrintableArea empty and has no hard margins, so there the paper stands in.
        If PageWidth = 0 Then PageWidth = pd.DefaultPageSettings.PaperSize.Width / 100 : PageHeight = pd.DefaultPageSettings.PaperSize.Height / 100
        If Drawings(CurrentDrawingIndex).DrawScreen.Units > 2 Then PageWidth = PageWidth * 2.54 : PageHeight = PageHeight * 2.54
        ShowPages()
    End Sub

    Private Sub ShowPages()
        If onerrflag Then On Error Resume Next
        Dim cols, rows As Integer
        Label6.Text = ""
        If GetRatio() <= 0 Then Exit Sub
        GetViewPages(GetRatio(), cols, rows)
        Label6.Text = cols & " across, " & rows & " down"
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ShowPages()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If onerrflag Then On Error Resume Next
        Using dlg As New PrintDialog
            dlg.Document = pd
            dlg.UseEXDialog = True
            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then ShowPrinter()
        End Using
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If onerrflag Then On Error Resume Next
        Dim cols, rows, c, r As Integer
        Dim ratio As Single = GetRatio()
        If ratio <= 0 Then Beep() : Exit Sub
        GetViewPages(ratio, cols, rows)
        With Drawings(CurrentDrawingIndex)
            .Prn.PrinterName = pd.PrinterSettings.PrinterName
            .Prn.PrinterLandScape = pd.DefaultPageSettings.Landscape
            .Prn.PrinterPaperSize = pd.DefaultPageSettings.PaperSize
            .Prn.units = .DrawScreen.Units
            .Prn.pagewidth = PageWidth
            .Prn.pageheight = PageHeight
            .Prn.pagescaleratio = ratio
            .Prn.pagecornerx = .DrawScreen.CornerX
            .Prn.pagecornery = .DrawScreen.CornerY
            .Prn.GridIncrement = .DrawScreen.GridIncrement
            .Prn.GridLines = CheckBox3.Checked
            .Prn.heading = CheckBox1.Checked
            .Prn.border = CheckBox2.Checked
            .Prn.row = rows
        End With
        Cursor.Current = Cursors.WaitCursor
        ' PrintDrawingWindow prints the one page named by printerpagecol and printerpagerow.
        For c = 0 To cols - 1
            For r = 0 To rows - 1
                printerpagecol = c
                printerpagerow = r
                pd.Print()
            Next r
        Next c
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
