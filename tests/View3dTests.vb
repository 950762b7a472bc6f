Imports System.Reflection
' The 3D view (Form3d on the DirectX stand-in): the model built from a drawing, the view the mouse
' and the Z scale set up, the print picture, and the rebuild after the drawing changes.
Public Class View3dTests
    ' Drawing 1: row 10 a line (0,0)-(4,0) in style 1, a prism 0.2 wide and high; a filled figure
    ' (row 15) of the square 0..2 x 1..3 (rows 11-14); a terrain figure (row 20) of the square
    ' 0..2 x -3..-1 (rows 16-19) with grid 1 of 3 x 3 points one unit apart, the middle one at 1.
    ' The model is centred on the box 0..4 x -3..3 x 0..1, so it is moved by (-2, 0, -0.5).
    Private Shared Sub MakeDrawing()
        ' As the start sizes them.
        ReDim Talrarel.View3dChanged(7)
        ReDim View3d.ViewData(4)
        CurrentDrawingIndex = 1
        NewDrawing(1, False)
        With Drawings(1)
            ReDim Preserve .StyleArray(1)
            .StyleArray(1).StyleSolidType = 1 : .StyleArray(1).StyleWidth = 0.2 : .StyleArray(1).StyleHeight = 0.2
            ReDim .ObjectArray(20)
            Dim ends = {0, 0, 4, 0, 0, 1, 2, 1, 2, 1, 2, 3, 2, 3, 0, 3, 0, 3, 0, 1, 0, -3, 2, -3, 2, -3, 2, -1, 2, -1, 0, -1, 0, -1, 0, -3}
            For i = 0 To 8
                With .ObjectArray(If(i < 5, 10, 11) + i)
                    .kc = 1 : .x1 = ends(4 * i) : .y1 = ends(4 * i + 1) : .x2 = ends(4 * i + 2) : .y2 = ends(4 * i + 3)
                    .bx1 = Math.Min(.x1, .x2) : .bx2 = Math.Max(.x1, .x2) : .by1 = Math.Min(.y1, .y2) : .by2 = Math.Max(.y1, .y2)
                End With
            Next
            .ObjectArray(10).Style = 1
            .ObjectArray(15).kc = 6 : .ObjectArray(15).text = "        11        12        13        14"
            .ObjectArray(15).FillStyle = 1 : .ObjectArray(15).color = Color.Red.ToArgb
            .ObjectArray(20).kc = 6 : .ObjectArray(20).text = "        16        17        18        19"
            .ObjectArray(20).FontSize = 1
            ReDim .Grids(1)
            ReDim .Grids(1).grid(3, 3)
            .Grids(1).rows = 3 : .Grids(1).cols = 3 : .Grids(1).GridSize = 1
            .Grids(1).grid(2, 2).Z = 1
        End With
    End Sub

    Private Shared Function Field(name As String) As Object
        Return GetType(Form3d).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form3d1)
    End Function

    Private Shared Sub Handler(name As String, e As EventArgs)
        GetType(Form3d).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form3d1, {Form3d1, e})
    End Sub

    ' Opens the view from Options > 3D View on drawing 1 and runs the test, then closes it.
    Private Shared Sub WithView(test As Action)
        Dim wasStarted As Boolean = started
        Dim main As FormMain = Global.Gartaria.My.MyProject.Forms.FormMain
        onerrflag = True
        MakeDrawing()
        started = True
        Try
            main.View3dToolStripMenuItem.PerformClick()
            Assert.True(Talrarel.View3d)
            test()
        Finally
            Form3d1.Close()
            started = wasStarted
        End Try
    End Sub

    <Fact>
    Public Sub OpeningTheViewBuildsTheModelOfTheDrawing()
        WithView(Sub()
                     Dim tris = CType(Field("TheTriangleList"), point3dC())
                     ' 36 for the prism, 9 for the figure's fan of 3, 24 for the 4 grid squares.
                     Assert.Equal("Regen: 0 sec.   Polygons: 69", Form3d1.Label12.Text)
                     Assert.Equal(69, Field("TotalVertices"))
                     Assert.Equal(16, Field("TotalLineVertices"))
                     Dim v = Function(i As Integer) {tris(i).x, tris(i).y, tris(i).z}
                     Assert.Equal({-2.0F, 0.1F, -0.4F}, v(0))
                     Assert.Equal({2.0F, 0.1F, -0.4F}, v(1))
                     Assert.Equal({-2.0F, 3.0F, -0.5F}, v(36))
                     Assert.Equal(Color.Red.ToArgb, tris(36).c)
                     ' The grid starts at the figure's box, which pads a flat side by 1/1000 of its length.
                     Assert.Equal({-1.0F, -2.002F, 0.5F}, v(49))
                 End Sub)
    End Sub

    <Fact>
    Public Sub WheelAndDragZoomAndTurnTheBirdsEyeView()
        WithView(Sub()
                     Handler("Button9_Click", EventArgs.Empty)
                     Form3d1.ScaleZNud.Value = 2
                     Handler("Form3d_MouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, 120))
                     Handler("Form3d_MouseDown", New MouseEventArgs(MouseButtons.Left, 1, 100, 100, 0))
                     Handler("Form3d_MouseMove", New MouseEventArgs(MouseButtons.Left, 0, 110, 0, 0))
                     Handler("Form3d_MouseUp", New MouseEventArgs(MouseButtons.Left, 1, 110, 0, 0))
                     ' Max 6; a notch takes 1/25 per scroll line off the scale; a pixel turns
                     ' 0.3 * scale / Max degrees.
                     Dim scale As Single = 6 * (1 - SystemInformation.MouseWheelScrollLines / 25.0F)
                     Dim d As Single = 0.3F * scale / 6
                     Dim rz As Double = (270 + 10 * d) * Math.PI / 180, phi As Double = (90.0001 + 100 * d) * Math.PI / 180
                     Assert.Equal(scale, View3d.Crscale3d, 4)
                     With Form3d1.device.Transform
                         ' The eye is 2 * scale from the centre at elevation phi.
                         Assert.Equal(-2 * scale, .View.M43, 3)
                         Assert.Equal(Math.Sin(phi), .View.M33, 4)
                         Assert.Equal(Math.Cos(rz), .World.M11, 4)
                         Assert.Equal(Math.Sin(rz), .World.M12, 4)
                         Assert.Equal(2.0F, .World.M33, 4)
                         Assert.Equal(1 / Math.Tan(Math.PI / 8), .Projection.M22, 4)
                     End With
                     Handler("Button9_Click", EventArgs.Empty)
                     Assert.Equal(6.0F, View3d.Crscale3d)
                     Assert.Equal(-1.0F, Form3d1.device.Transform.World.M12, 4)
                 End Sub)
    End Sub

    <Fact>
    Public Sub ChangedDrawingIsShownAndUpdateRebuildsIt()
        WithView(Sub()
                     Dim l As New ObjectType
                     l.kc = 1 : l.x1 = 0 : l.y1 = -1 : l.x2 = 4 : l.y2 = -1
                     Drawings(1).DrawScreen.Style = 1
                     SaveObject(l, 0, 0, False, "", True, 1)
                     Form3d1.Render()
                     Assert.True(Form3d1.Label4.Visible)
                     Form3d1.Button3.PerformClick()
                     Assert.False(Form3d1.Label4.Visible)
                     Assert.Equal(69 + 36, Field("TotalVertices"))
                 End Sub)
    End Sub

    <Fact>
    Public Sub PictureLiesOnItsCornerHeights()
        WithView(Sub()
                     ' A picture 4 x 2 with its left corners (2, 3) and (2, 1) at 0 and its right
                     ' corners (6, 3) and (6, 1) at 1.
                     Dim p As New ObjectType
                     p.kc = 8 : p.x1 = 2 : p.y1 = 3 : p.x2 = 6 : p.y2 = 3 : p.x3 = 6 : p.y3 = 1 : p.betapc = 2 : p.betapt = 1
                     p.z2 = 1 : p.z3 = 1 : p.bmp = New Bitmap(40, 20)
                     SaveObject(p, 0, 0, False, "", True, 1)
                     Form3d1.Button3.PerformClick()
                     Dim t = CType(Field("TheTextures"), List(Of VertX))
                     ' Two triangles, the first on the top left, bottom left and top right corners.
                     Assert.Equal(6, t.Count)
                     Assert.Equal({0.0F, 0.0F, 1.0F}, t.Take(3).Select(Function(v) v.z - t(0).z))
                     Assert.Equal({0.0F, -2.0F, 0.0F}, t.Take(3).Select(Function(v) v.y - t(0).y))
                 End Sub)
    End Sub

    <Fact>
    Public Sub ArcInAPrismStyleIsLiftedByTheStyleOffsetOnce()
        WithView(Sub()
                     ' A quarter arc of radius 1 about (2, 0) in style 1, whose offset 40 lifts
                     ' curves by 40 / 200.
                     Drawings(1).StyleArray(1).Offset = 40
                     Drawings(1).DrawScreen.Style = 1
                     Dim a As New ObjectType
                     a.kc = 2 : a.x3 = 2 : a.y3 = 0 : a.radius = 1 : a.betapc = CSng(Math.PI / 2) : a.betapt = 0
                     a.x1 = 2 : a.y1 = 1 : a.x2 = 3 : a.y2 = 0
                     SaveObject(a, 0, 0, False, "", True, 1)
                     Form3d1.Button3.PerformClick()
                     ' The arc's prisms follow the 69 vertices of the drawing; the line's (the
                     ' first 36) are not lifted.
                     Dim tris = CType(Field("TheTriangleList"), point3dC()).Take(CInt(Field("TotalVertices")))
                     Dim top = Function(r As IEnumerable(Of point3dC)) r.Max(Function(v) v.z)
                     Assert.Equal(0.2F, top(tris.Skip(69)) - top(tris.Take(36)), 3)
                 End Sub)
    End Sub

    <Fact>
    Public Sub PrintTakesTheViewAreaFromTheScreen()
        WithView(Sub()
                     ' The print dialog is answered with Cancel.
                     Using t As New Timer With {.Interval = 300}
                         AddHandler t.Tick, Sub()
                                                For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                                    If f IsNot Form3d1 AndAlso f.Modal Then f.Close()
                                                Next
                                            End Sub
                         t.Start()
                         Form3d1.Button11.PerformClick()
                     End Using
                     Dim p = CType(Field("PrintPicture"), Bitmap)
                     Assert.Equal(Form3d1.ClientSize.Width, p.Width)
                     Assert.Equal(Form3d1.ClientSize.Height - Form3d1.Panel2.Height, p.Height)
                 End Sub)
    End Sub

    <Fact>
    Public Sub PrintedPageHasTheViewsPicture()
        WithView(Sub()
                     ' A picture as Print takes it, printed to a file as Print sends it to the printer.
                     GetType(Form3d).GetField("PrintPicture", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Form3d1, New Bitmap(40, 20))
                     Dim name As String = Path.Combine(Path.GetTempPath(), "gartaria-3d-print.ps")
                     Using pd As New Printing.PrintDocument
                         pd.PrinterSettings.PrintToFile = True : pd.PrinterSettings.PrintFileName = name
                         AddHandler pd.PrintPage, Sub(s, e) Handler("OnPrintPage", e)
                         pd.Print()
                     End Using
                     Assert.Contains("/ImageType", File.ReadAllText(name))
                 End Sub)
    End Sub
End Class
