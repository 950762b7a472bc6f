' Terrain grids of figures: the terrain tool, the elevation check and the 3d triangles.
Public Class TerrainTests
    ' Drawing 1 holds at row 10 a terrain figure of four lines round the square 0..2 x 0..2,
    ' with grid 1 of 3 x 3 points one unit apart, all at height 0.
    Private Sub MakeTerrain()
        CurrentDrawingIndex = 1
        ReDim Talrarel.View3dChanged(13)
        ReDim Drawings(1).ObjectArray(14)
        ReDim Drawings(1).LayerArray(0)
        ReDim Drawings(1).StyleArray(0)
        Dim corners = {0, 0, 2, 0, 2, 2, 0, 2, 0, 0}
        For i = 0 To 3
            With Drawings(1).ObjectArray(11 + i)
                .kc = 1
                .x1 = corners(2 * i) : .y1 = corners(2 * i + 1)
                .x2 = corners(2 * i + 2) : .y2 = corners(2 * i + 3)
            End With
        Next
        Drawings(1).ObjectArray(10).kc = 6
        Drawings(1).ObjectArray(10).text = "        11        12        13        14"
        Drawings(1).ObjectArray(10).FontSize = 1
        ReDim Drawings(1).Grids(1)
        ReDim Drawings(1).Grids(1).grid(4, 4)
        Drawings(1).Grids(1).rows = 3
        Drawings(1).Grids(1).cols = 3
        Drawings(1).Grids(1).GridSize = 1
    End Sub

    <Fact>
    Public Sub RaiseToolRaisesTheClickedSquare()
        MakeTerrain()
        Talrarel.TerrainTool = TerrainToolType.Raise
        Drawings(1).DrawScreen.TerrainToolbar_ChangeElevation = 1.5
        DragFenceFlag = 0 : MouseDownShift = 0
        FindMouseDownX = 1.5 : FindMouseDownY = 0.5
        EditTerrain(10, False)
        Assert.Equal(1.5F, Drawings(1).Grids(1).grid(1, 2).Z)
        Assert.Equal(0F, Drawings(1).Grids(1).grid(1, 1).Z)
        Assert.Equal(0F, Drawings(1).Grids(1).grid(2, 2).Z)
    End Sub

    <Fact>
    Public Sub ElevationIsInterpolatedInsideASquare()
        MakeTerrain()
        Drawings(1).Grids(1).grid(1, 2).Z = 4
        Drawings(1).Grids(1).grid(2, 1).Z = 2
        Assert.Equal(2.0F, CheckTerrainElevation(0.25, 0.5), 4)
        Assert.Equal(-99.9F, CheckTerrainElevation(3, 1))
    End Sub

    <Fact>
    Public Sub SmallGridGivesTwoTrianglesASquare()
        MakeTerrain()
        Dim tris(0) As point3dC, lines(0) As point3dC
        MakeTrianglesFromTerrain2(10, 1, Drawings(1).Grids(1), tris, lines)
        Assert.Equal(4 * 2 * 3, tris.Length)
        ' A cleared square adds nothing.
        Drawings(1).Grids(1).grid(2, 2).C = Color.FromArgb(1)
        ReDim tris(0)
        MakeTrianglesFromTerrain2(10, 1, Drawings(1).Grids(1), tris, lines)
        Assert.Equal(3 * 2 * 3, tris.Length)
    End Sub

    <Fact>
    Public Sub ElevationLabelsSitInTheirCells()
        MakeTerrain()
        Drawings(1).Grids(1).grid(2, 2).Z = 1.5
        Drawings(1).DrawScreen.CRScale = 10
        ' The top view, 10 units across, the terrain's corner one unit in from its left and lower
        ' edges (its cells have no colour, so only the labels leave ink).
        Dim w As Integer = Global.Gartaria.My.MyProject.Forms.FormMain.PictureBox1.Width, u As Single = w / 10.0F
        Using bmp As New Bitmap(w, w), g As Graphics = Graphics.FromImage(bmp)
            SetScale(g, w, -1, -1, 10)
            DrawTerrain(g, 10, 10, False, True)
            ' Each label starts at its point and stays in the cell beside it: x and y 0 to 3.
            Dim ink = (From x In Enumerable.Range(0, w) From y In Enumerable.Range(0, w) Where bmp.GetPixel(x, y).A > 0 Select New PointF(x / u - 1, 9 - y / u)).ToList()
            Assert.NotEmpty(ink)
            Assert.All(ink, Sub(q) Assert.True(q.X > -0.1 AndAlso q.X < 3 AndAlso q.Y > 0 AndAlso q.Y < 3))
        End Using
    End Sub
End Class
