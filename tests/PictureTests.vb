' Pictures: Insert Picture, the picture editor, Save Picture (SavePicture2) and printing a page (print.vb).
Public Class PictureTests
    ' Slot 8: a new drawing with one picture 4 x 2 units, top-left corner at (2, 3), blue on its left
    ' half and red on its right half. Returns the picture's row.
    Private Shared Function MakeDrawing() As Integer
        onerrflag = True
        NewDrawing(8, False)
        CurrentDrawingIndex = 8
        Dim o As ObjectType, row As Integer
        o.kc = 8 : o.x1 = 2 : o.y1 = 3 : o.x2 = 6 : o.y2 = 3 : o.x3 = 6 : o.y3 = 1 : o.betapc = 2 : o.betapt = 1
        o.radius = 4 : o.color = 1
        o.bmp = New Bitmap(40, 20)
        Using g As Graphics = Graphics.FromImage(o.bmp)
            g.Clear(Color.Blue)
            g.FillRectangle(Brushes.Red, 20, 0, 20, 20)
        End Using
        SaveObject(o, 0, row, False, "", False, 8)
        Return row
    End Function

    Private Shared Function NewFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "gartaria-pictures")
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    ' Answers the dialogs as they open: message boxes are closed (MasterControl's, FormMain not being
    ' started), SavePicture2 gets Ok after the tick (so the timer runs on in the file dialog), and Mono's
    ' file dialog gets the filter (from 1), the file name, then Save or Open.
    Private Shared Function Answer(fileName As String, filterIndex As Integer) As Timer
        Dim t As New Timer With {.Interval = 200}, okPressed As Boolean
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If Not f.Visible Then Continue For
                                   If f.GetType().Name = "MessageBoxForm" Then f.Close() : Exit For
                                   If TypeOf f Is SavePicture2 AndAlso Not okPressed Then f.BeginInvoke(New Action(AddressOf CType(f, SavePicture2).Button1.PerformClick)) : okPressed = True : Exit For
                                   If f.GetType().Name <> "DialogForm" Then Continue For
                                   Dim boxes = f.Controls.OfType(Of ComboBox)().Where(Function(c) c.GetType() Is GetType(ComboBox)).ToList()
                                   If filterIndex > 0 Then boxes.First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDownList).SelectedIndex = filterIndex - 1
                                   boxes.First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = fileName
                                   f.Controls.OfType(Of Button)().First(Function(b) b.Text = "Save" OrElse b.Text = "Open").PerformClick()
                                   Exit For
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    <Fact>
    Public Sub InsertPictureMenuPutsTheFileIntoTheDrawing()
        Dim dir As String = NewFolder(), name As String = Path.Combine(dir, "in", "insert.png")
        Directory.CreateDirectory(Path.GetDirectoryName(name))
        Using b As New Bitmap(30, 10)
            b.Save(name)
        End Using
        ' The dialog opens where no picture is: Mono's file dialog can lock up making thumbnails.
        Talrarel.LastPicturesFolder = Path.Combine(dir, "last")
        MakeDrawing()
        Dim row As Integer = UBound(Drawings(8).ObjectArray) + 1
        Using t As Timer = Answer(name, 0)
            Global.Gartaria.My.MyProject.Forms.FormMain.InsertPictureToolStripMenuItem.PerformClick()
        End Using
        With Drawings(8).ObjectArray(row)
            Assert.Equal(8S, .kc)
            Assert.Equal(30, .bmp.Width)
            ' A tenth of the 20-unit view wide, keeping the file's 3 : 1.
            Assert.Equal(2.0!, .x2 - .x1, 3)
            Assert.Equal(2 / 3, .y1 - .y3, 3)
        End With
    End Sub

    <Fact>
    Public Sub PictureEditorKeepsTheOpacityOnOk()
        Dim row As Integer = MakeDrawing()
        HighlightObject = row
        Using ed As New EditPicture, t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   t.Stop()
                                   ed.Alpha_VScrollBar.Value = 50
                                   ' Preview off and on again redraws the copy with the sliders.
                                   ed.CheckBox1.Checked = False
                                   ed.CheckBox1.Checked = True
                                   ed.Button1.PerformClick()
                               End Sub
            t.Start()
            ed.ShowDialog()
        End Using
        Dim c As Color = Drawings(8).ObjectArray(row).bmp.GetPixel(5, 5)
        Assert.InRange(CInt(c.A), 120, 135)
        Assert.True(c.B > 200 AndAlso c.R < 60)
    End Sub

    <Fact>
    Public Sub PictureWidthOfZeroLeavesThePictureUndrawn()
        Dim row As Integer = MakeDrawing(), dgv = Global.Gartaria.My.MyProject.Forms.FormMain.DgvObject
        ReDim Talrarel.View3dChanged(8) ' a change marks the drawing's 3D view
        onerrflag2 = True ' as the start sets it: a redraw that fails ends and lets later ones draw
        SetUpObjectDGV(row)
        Dim width As Integer = dgv.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "Image Scale Width").Index
        ' 0 is taken as the least width; the next width then leaves corners that are not numbers.
        dgv.SaveObjectProperty(1, 0, "", width)
        dgv.SaveObjectProperty(1, 3, "", width)
        Using bmp As New Bitmap(100, 100), g As Graphics = Graphics.FromImage(bmp)
            DrawPicture(Drawings(8).ObjectArray(row), g, Pens.Black, 50, False, 1)
            Assert.Equal(0, bmp.GetPixel(60, 48).A)
            ' Where Insert Picture puts it (x1 = 0), a width of 0 leaves corners on one line.
            row = InsertPicture(8, New Bitmap(40, 20), 0, 0, 8, 0, 0)
            SetUpObjectDGV(row)
            dgv.SaveObjectProperty(1, 0, "", width)
            DrawPicture(Drawings(8).ObjectArray(row), g, Pens.Black, 50, False, 1)
        End Using
    End Sub

    <Fact>
    Public Sub PictureY4InTheGridMovesThePicture()
        Dim row As Integer = MakeDrawing(), dgv = Global.Gartaria.My.MyProject.Forms.FormMain.DgvObject
        ReDim Talrarel.View3dChanged(8) ' a change marks the drawing's 3D view
        onerrflag2 = True ' as the start sets it: a redraw that fails ends and lets later ones draw
        SetUpObjectDGV(row)
        Dim y4 As Integer = dgv.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "y4").Index
        ' y4 from 0 to 2 moves the whole picture up by 2, as y3 and z4 move it.
        dgv.SaveObjectProperty(2, 2, "", y4)
        With Drawings(8).ObjectArray(row)
            Assert.Equal(2.0!, .y4)
            Assert.Equal(5.0!, .y1)
            Assert.Equal(3.0!, .y3)
        End With
    End Sub

    ' The fence is the picture itself, 4 x 2 units, and the dialog asks for 300 pixels across.
    Private Shared Function Export(filterIndex As Integer, ext As String) As String
        MakeDrawing()
        Dim name As String = Path.Combine(NewFolder(), "fence." & ext)
        zoomx1 = 2 : zoomy1 = 1 : CursorX = 6 : CursorY = 3
        SaveType = 2 : SetSize = True : SaveSize = 300
        ToolSetup.CommandStep = 2
        Dim reset As Boolean
        Using t As Timer = Answer(name, filterIndex)
            CommandPictureInFence(reset)
        End Using
        Return name
    End Function

    <Theory>
    <InlineData(1, "png")>
    <InlineData(2, "jpg")>
    <InlineData(3, "gif")>
    <InlineData(4, "bmp")>
    <InlineData(5, "tif")>
    Public Sub ExportedPictureHasTheAskedSizeAndTheDrawing(filterIndex As Integer, ext As String)
        Using img As New Bitmap(Export(filterIndex, ext))
            Assert.Equal(300, img.Width)
            Assert.Equal(150, img.Height)
            Dim left As Color = img.GetPixel(75, 75), right As Color = img.GetPixel(225, 75)
            Assert.True(left.B > 200 AndAlso left.R < 60)
            Assert.True(right.R > 200 AndAlso right.B < 60)
        End Using
    End Sub

    <Theory>
    <InlineData(6, "wmf")>
    <InlineData(7, "emf")>
    Public Sub MetafileChoicesRecordAMetafile(filterIndex As Integer, ext As String)
        Dim name As String = Export(filterIndex, ext)
        ' The bitmap's graphics was released: a failing finalizer would end the run under Mono.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        Assert.True(File.Exists(name))
        Assert.False(File.ReadAllBytes(name).Take(4).SequenceEqual(New Byte() {&H89, &H50, &H4E, &H47}))
    End Sub

    ' Hands the print page handler an 8.5 x 11 in page at 100 dpi.
    Private Class BitmapPage
        Inherits Printing.PrintController
        Public ReadOnly Page As New Bitmap(850, 1100)
        Public Overrides Function OnStartPage(document As Printing.PrintDocument, e As Printing.PrintPageEventArgs) As Graphics
            Page.SetResolution(100, 100)
            Return Graphics.FromImage(Page)
        End Function
    End Class

    <Fact>
    Public Sub PrintedPageHasTheDrawingAtTheComputedScale()
        Dim row As Integer = MakeDrawing()
        If Talrarel.FontName = "" Then Talrarel.FontName = FontFamily.GenericSansSerif.Name
        ' The picture's red half is its transparent colour.
        Drawings(8).ObjectArray(row).color = Color.Red.ToArgb
        With Drawings(8).Prn
            ' 8 x 11 in printed at 1 in = 2 units from the corner (0, 0), with the heading.
            .units = 1 : .pagewidth = 8 : .pageheight = 11 : .pagescaleratio = 2 : .heading = True : .row = 1
        End With
        printerpagecol = 0 : printerpagerow = 0
        Dim page As New BitmapPage, old As Printing.PrintController = pd.PrintController
        pd.PrintController = page
        Try
            pd.Print()
        Finally
            pd.PrintController = old
        End Try
        ' 0.25 in spare on each side: the page spans 8.25 in, 16.5 units, 50 pixels a unit from x = -0.5.
        Assert.Equal(16.5!, PrintDrawScreen.CRScale, 3)
        Assert.Equal(-0.5!, PrintDrawScreen.CornerX, 3)
        ' The picture: x 2 to 6 at pixels 125 to 325, y 1 to 3 at 1050 to 950; its red half left out.
        Dim blue As Color = page.Page.GetPixel(175, 1000), keyed As Color = page.Page.GetPixel(275, 1000)
        Assert.True(blue.B > 200 AndAlso blue.R < 60)
        Assert.NotEqual(Color.Red.ToArgb, keyed.ToArgb)
        ' The heading runs along the top, laid out as a line of text.
        Dim inked = Enumerable.Range(0, 850).Where(Function(x) Enumerable.Range(0, 30).Any(Function(y) page.Page.GetPixel(x, y).A > 128)).ToList()
        Assert.True(inked.Count > 0 AndAlso inked.Last() - inked.First() > 300)
    End Sub
End Class
