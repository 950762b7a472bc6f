Partial Public Class CRObjectDGV
    ''' <summary>
    ''' Marks the cell of the Fill Style symbol picker under the mouse, decoded as PictureBox2_MouseDown
    ''' decodes a click; DrawSymbolsToolBar draws the mark.
    ''' </summary>
    Private Sub PictureBox2_MouseMove(sender As Object, e As MouseEventArgs)
        If onerrflag Then On Error Resume Next
        Dim Col, Row As Integer
        GetSymbolsToolBarColRow(e.Y - 6, e.X, Col, Row, True)
        Dim d As Integer = 2 * Talrarel.SymbolsToolBarRadius
        Dim r As New Rectangle(Col * d, 6 + Row * d, d, d)
        If r <> Talrarel.SymbolsMouseRect Then
            Talrarel.SymbolsMouseRect = r
            PictureBox2.Invalidate()
        End If
    End Sub
End Class
