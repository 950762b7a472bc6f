' The print dialog's rule: enough pages to cover the view at the chosen scale.
Public Class FormsTests
    <Fact>
    Public Sub PrintPagesCoverTheView()
        Dim cols, rows As Integer
        ' A 30 x 20 ft view on 8 x 10 in pages at 1 in = 2 ft: each page covers 16 x 20 ft.
        PrintDrawingDialog.GetPrintPages(30, 20, 8, 10, 2, cols, rows)
        Assert.Equal(2, cols)
        Assert.Equal(1, rows)
        ' A view that fits exactly takes one page, not two.
        PrintDrawingDialog.GetPrintPages(16, 20.5, 8, 10, 2, cols, rows)
        Assert.Equal(1, cols)
        Assert.Equal(2, rows)
    End Sub
End Class
