
' The drawing files (.crw): written and read back, the 9.53 export that Merge reads, a file that is no drawing.
Public Class DrawingFileTests
    ''' <summary>
    ''' Builds a row that differs from the others only by kc and x1. The other fields are fixed or
    ''' follow from x1, so Row(3, 12) gives x1 12, x2 13 and Position 12. Layer, style and colour
    ''' are always the same.
    ''' </summary>
    Private Shared Function Row(kc As Short, x1 As Single, Optional text As String = Nothing) As ObjectType
        Dim o As ObjectType
        o.kc = kc : o.x1 = x1 : o.y1 = 2 : o.x2 = x1 + 1 : o.y2 = -0.1F : o.radius = 1.5F : o.text = text
        o.layer = 1 : o.Style = 1 : o.color = Color.Red.ToArgb : o.FontName = "Arial" : o.Position = x1
        Return o
    End Function

    ' Slot 3: a line, arc, spiral, point, text, picture, dimension and a figure holding the first two, two
    ' layers and styles, a terrain grid and a view.
    Private Shared Sub MakeDrawing()
        Dim d As DrawingType
        ' Gives rows 0 to 17. The loop fills rows 10 to 14 with kc 1 to 5, so kc 1 lands in row 10
        ' with x1 10. Rows 0 to 9 keep their default values.
        ReDim d.ObjectArray(17)
        For kc As Short = 1 To 5
            d.ObjectArray(9 + kc) = Row(kc, 9 + kc)
        Next
        ' The CR LF, tab and backslash put characters into the text that the written file must
        ' keep unchanged; the first test reads them back.
        d.ObjectArray(14).text = "two" & vbCrLf & "lines" & vbTab & "\"
        d.ObjectArray(15) = Row(8, 15)
        d.ObjectArray(15).bmp = New Bitmap(3, 2)
        d.ObjectArray(15).bmp.SetPixel(1, 1, Color.Blue)
        ' The leading and inner runs of spaces must survive a write and read;
        ' DrawingIsReadBackEqual compares the text exactly.
        d.ObjectArray(16) = Row(6, 16, "        10        11")
        d.ObjectArray(16).Locked = 2
        d.ObjectArray(17) = Row(7, 17)
        ReDim d.LayerArray(1) : ReDim d.StyleArray(1) : ReDim d.Screen3d(1)
        d.LayerArray(1).layername = "Track" : d.LayerArray(1).Visible = 1
        d.StyleArray(1).StyleName = "Wide" : d.StyleArray(1).StyleWidth = 0.3F
        ReDim d.Grids(1)
        ' The grid gets the bounds (2, 3), and one cell, (1, 2), is given a Z that is checked
        ' after reading.
        ReDim d.Grids(1).grid(2, 3)
        d.Grids(1).rows = 1 : d.Grids(1).grid(1, 2).Z = 4.25F
        d.DrawScreen.CRScale = 120 : d.DrawScreen.Units = 2 : d.DrawScreen.FontName = "Arial"
        d.Prn.PrinterPaperSize = New Printing.PaperSize("A4", 827, 1169)
        d.Reserved1 = 7
        ' Slot 3 is shared state. Each test calls MakeDrawing first, so no test depends on what an
        ' earlier one left there.
        Drawings(3) = d
    End Sub

    <Fact>
    Public Sub DrawingIsReadBackEqual()
        MakeDrawing()
        Dim f1 As String = Path.GetTempFileName(), f2 As String = Path.GetTempFileName()
        Dim status As Boolean
        WriteDrawing(f1, 3)
        ' Clearing the slot means the asserts below can only see what ReadDrawing loaded from the
        ' file.
        Drawings(3) = Nothing
        ReadDrawing(0, f1, 3, status, False, False, False, False)
        ' False is the outcome for a readable drawing here; FileThatIsNoDrawingIsRefused expects
        ' True when the file is refused.
        Assert.False(status)
        WriteDrawing(f2, 3)
        ' Writing the read-back drawing and comparing the two files checks every field the format
        ' stores, not only the ones asserted below.
        Assert.Equal(File.ReadAllText(f1), File.ReadAllText(f2))
        With Drawings(3)
            Assert.Equal(17, UBound(.ObjectArray))
            Assert.Equal("two" & vbCrLf & "lines" & vbTab & "\", .ObjectArray(14).text)
            Assert.Equal(Color.Blue.ToArgb, .ObjectArray(15).bmp.GetPixel(1, 1).ToArgb)
            Assert.Equal("        10        11", .ObjectArray(16).text)
            Assert.Equal("Wide", .StyleArray(1).StyleName)
            Assert.Equal(4.25F, .Grids(1).grid(1, 2).Z)
            Assert.Equal(1169, .Prn.PrinterPaperSize.Height)
            Assert.Equal(120.0F, .DrawScreen.CRScale)
        End With
        File.Delete(f1) : File.Delete(f2)
    End Sub

    <Fact>
    Public Sub V953ExportIsReadByMerge()
        MakeDrawing()
        Dim f As String = Path.GetTempFileName()
        Dim status As Boolean
        WriteV953(f, 3)
        ' The export is read into slot 0, so slot 3 stays as the reference for the comparisons
        ' that follow.
        ReadDrawing(2, f, 0, status, False, False, True, True)
        Assert.False(status)
        Assert.Equal(UBound(Drawings(3).ObjectArray), UBound(Drawings(0).ObjectArray))
        For i As Integer = 10 To 17
            Assert.Equal(Drawings(3).ObjectArray(i).kc, Drawings(0).ObjectArray(i).kc)
            Assert.Equal(Drawings(3).ObjectArray(i).x1, Drawings(0).ObjectArray(i).x1)
            Assert.Equal(Drawings(3).ObjectArray(i).layer, Drawings(0).ObjectArray(i).layer)
        Next
        Assert.Equal("Track", Drawings(0).LayerArray(1).layername)
        Assert.Equal(0.3F, Drawings(0).StyleArray(1).StyleWidth)
        File.Delete(f)
    End Sub

    <Fact>
    Public Sub FileThatIsNoDrawingIsRefused()
        MakeDrawing()
        Dim f As String = Path.GetTempFileName()
        Dim status As Boolean
        ' The text is two numbers and a line that is no drawing.
        File.WriteAllText(f, "12,13" & vbCrLf & "no drawing")
        Dim shown As Integer
        ' The refusal is a message box: a timer closes it.
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   ' Every open form is closed on each tick and counted, so the
                                   ' message box cannot block ReadDrawing.
                                   For Each m As Form In Application.OpenForms.Cast(Of Form).ToList()
                                       shown += 1 : m.Close()
                                   Next
                               End Sub
            t.Start()
            ReadDrawing(0, f, 3, status, False, False, False, False)
        End Using
        Assert.True(status)
        Assert.True(shown > 0)
        ' After the refusal, slot 3 still holds the 18 rows from MakeDrawing.
        Assert.Equal(17, UBound(Drawings(3).ObjectArray))
        File.Delete(f)
    End Sub
End Class
