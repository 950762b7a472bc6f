' Track tools as the tool steps run them: a library turnout placed on a line, a yard ladder, a
' turnout connected to a yard line, the Shape Builder and the terrain grid of a figure.
Public Class TrackToolsTests
    Private Shared ReadOnly Library As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "talrarel turnouts.crw")

    ' Drawing 1 with lines along y = 0 and y = 3 from x = 0 to 60 (rows 10 and 11) in a 24-unit view,
    ' and the library's "No. 6 Left" copied in with its start at (30, 10); returns the figure row.
    Private Shared Function MakeTrack() As Integer
        onerrflag = True
        NewDrawing(1, False)
        CurrentDrawingIndex = 1
        MouseDownViewType = 0 : NoFindRow = 0 : NoFindFigure = 0 : enterflag = 0
        MouseDownShift = 0 : endpointflag = 0 : AutoTrim = False
        Drawings(1).DrawScreen.CRScale = 24
        Dim l As ObjectType, row As Integer
        l.kc = 1 : l.x2 = 60
        SaveObject(l, 0, row, False, "", False, 1)
        l.y1 = 3 : l.y2 = 3
        SaveObject(l, 0, row, False, "", False, 1)
        ReadDrawing(0, Library, 11, False, False, False, True, False)
        Dim fig As Integer = Array.FindIndex(Drawings(11).ObjectArray, Function(o) o.kc = 6 AndAlso o.FontName = "No. 6 Left")
        CopyTurnoutFile(fig, 30, 10)
        Return fig
    End Function

    ' One press of a tool step: the press point as MouseMaster leaves it in FindMouseDown and Cursor.
    Private Shared Sub Press(ByVal x As Single, ByVal y As Single)
        FindMouseDownX = x : FindMouseDownY = y
        CursorX = x : CursorY = y
    End Sub

    Private Shared Sub AssertNear(ByVal expected As Single, ByVal actual As Single)
        Assert.InRange(actual, expected - 0.001F, expected + 0.001F)
    End Sub

    ' Closes the message boxes and dialogs a step opens; InputToolbar is answered with Ok.
    Private Shared Function Answer(ByVal t As Timer) As List(Of String)
        Dim seen As New List(Of String)
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                                   If f.GetType().Name = "MessageBoxForm" Then seen.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)?.GetValue(f))) : f.Close()
                                   If TypeOf f Is InputToolbar Then seen.Add("Input") : CType(f, InputToolbar).Button1.PerformClick()
                               Next
                           End Sub
        t.Interval = 300
        t.Start()
        Return seen
    End Function

    <Fact>
    Public Sub InsertTurnoutPutsPointsAndFrogOnTheLine()
        Dim fig As Integer = MakeTrack()
        Dim reset As Boolean, hl As Integer, t As TurnoutCoordsType
        ToolSetup.CommandStep = 0
        TurnoutInsert(reset, 0, hl)
        Press(30.2, 10)
        TurnoutInsert(reset, 0, hl)
        Assert.Equal(fig, TurnoutRow)
        Press(10, 0.1)
        TurnoutInsert(reset, 0, hl)
        ' The direction press: along the line to the right, on the upper side.
        CursorX = 14 : CursorY = 0.5
        TurnoutInsert(reset, 0, hl)
        Assert.True(reset)
        GetTurnoutCoords(fig, t)
        AssertNear(10, t.x1) : AssertNear(0, t.y1)
        ' Points 1 unit on, the straight route to 13 and the frog leg 0.34 off the line.
        AssertNear(11, t.x2) : AssertNear(0, t.y2)
        AssertNear(13, t.x3) : AssertNear(0, t.y3)
        AssertNear(13, t.X4) : AssertNear(0.34, t.Y4)
        ' The same turnout with its straight route drawn towards the points.
        Dim rows(0) As Integer
        GetFigureObjects(0, 1, fig, rows)
        With Drawings(1).ObjectArray(rows(2))
            TOMSWAP(.x1, .x2) : TOMSWAP(.y1, .y2)
        End With
        GetTurnoutCoords(fig, t)
        AssertNear(11, t.x2) : AssertNear(0, t.y2)
        AssertNear(13, t.x3) : AssertNear(0, t.y3)
    End Sub

    <Fact>
    Public Sub YardLadderSpacesTurnoutsByTheTrackSpacingOverTheFrogAngle()
        Dim fig As Integer = MakeTrack()
        Dim reset As Boolean, hl As Integer, t1, t2 As TurnoutCoordsType, rows(0) As Integer
        ' The turnout first put along the main line with its points at (11, 0).
        Dim o As ObjectType
        GetFigureObjects(0, 1, fig, rows)
        For Each r In rows.Skip(1)
            o = Drawings(1).ObjectArray(r)
            AddDxyToObject(o, -20, -10, 0)
            SaveObject(o, 1, r, False, "", True, 1)
        Next
        ToolSetup.CommandStep = 0
        TurnoutLadder(reset, hl)
        Press(12.5, 0.255)
        TurnoutLadder(reset, hl)
        Press(40, 3)
        TurnoutLadder(reset, hl)
        Assert.True(reset)
        Dim copy As Integer = Drawings(1).ObjectArray.ToList().FindLastIndex(Function(x) x.kc = 6)
        Assert.NotEqual(fig, copy)
        GetTurnoutCoords(fig, t1)
        GetTurnoutCoords(copy, t2)
        ' The new points sit where the frog leg meets the yard line, 3 / sin(atan 0.17) along the ladder.
        AssertNear(3, t2.y2)
        Dim spacing As Single = Math.Sqrt((t2.x2 - t1.x2) ^ 2 + (t2.y2 - t1.y2) ^ 2)
        AssertNear(CSng(3 / Math.Sin(Math.Atan(0.17))), spacing)
        ' Its frog leg runs along the yard line; a line joins the first frog to the new turnout.
        AssertNear(3, t2.Y4)
        Dim join As ObjectType = Drawings(1).ObjectArray(UBound(Drawings(1).ObjectArray))
        AssertNear(t1.X4, join.x1) : AssertNear(t2.x1, join.x2)
    End Sub

    <Fact>
    Public Sub ConnectTurnoutFilletsTheFrogLegToALineAndFreesTheLeg()
        Dim fig As Integer = MakeTrack()
        Dim reset As Boolean, hl As Integer, rows(0) As Integer
        GetFigureObjects(0, 1, fig, rows)
        ToolSetup.CommandStep = 0
        TurnoutConnect(reset, hl)
        Drawings(1).ObjectArray(11).y1 = 13 : Drawings(1).ObjectArray(11).y2 = 13
        Press(31.9, 10.153)
        TurnoutConnect(reset, hl)
        Assert.Equal(rows(3), NoFindRow)
        ' Picked past where the frog leg meets it, so the arc turns the leg onto the line.
        Press(55, 13)
        TurnoutConnect(reset, hl)
        Dim arc As ObjectType = Drawings(1).ObjectArray(UBound(Drawings(1).ObjectArray))
        Assert.Equal(2S, arc.kc)
        ' The leg the connection began from can be picked by the next tool.
        Assert.Equal(0, NoFindRow)
    End Sub

    <Fact>
    Public Sub ShapeBuilderMakesAPrismOfTheTypedSizesAndRefusesAZeroSize()
        Using t As New Timer, sb As New ShapeBuilder
            Dim seen = Answer(t)
            ' The dialog works on the program's window, so that is started first.
            If Not started Then Global.Gartaria.My.MyProject.Forms.FormMain.Show() : Global.Gartaria.My.MyProject.Forms.FormMain.Hide()
            onerrflag = True
            NewDrawing(1, False)
            CurrentDrawingIndex = 1
            seen.Clear()
            sb.Show()
            sb.TabControl1.SelectedIndex = 0
            sb.NumericUpDown1.Value = 4
            sb.ComboBox1.SelectedIndex = 2
            sb.LengthS.Text = "6" : sb.WidthS.Text = "2" : sb.HeightS.Text = "1"
            sb.Button5.PerformClick()
            Application.DoEvents()
            Assert.Empty(seen)
            ' The extents of the lines it made (drawing 1 was empty): the Z axis takes the length.
            Dim lines = Drawings(1).ObjectArray.Where(Function(o) o.kc = 1).ToList()
            Dim size = Function(f As Func(Of ObjectType, Single), g As Func(Of ObjectType, Single)) lines.Max(Function(o) Math.Max(f(o), g(o))) - lines.Min(Function(o) Math.Min(f(o), g(o)))
            AssertNear(2, size(Function(o) o.x1, Function(o) o.x2))
            AssertNear(1, size(Function(o) o.y1, Function(o) o.y2))
            AssertNear(6, size(Function(o) o.z1, Function(o) o.z2))
            Dim rows As Integer = UBound(Drawings(1).ObjectArray)
            sb.WidthS.Text = "0"
            sb.Button5.PerformClick()
            Application.DoEvents()
            Assert.Equal(rows, UBound(Drawings(1).ObjectArray))
            Assert.StartsWith("Enter a Width greater than", Assert.Single(seen))
            ' Closed on the turnout tab, it opens there again with the axis it built on.
            sb.TabControl1.SelectedIndex = 1
            sb.Button1.PerformClick()
        End Using
        Using sb As New ShapeBuilder
            sb.Show()
            Assert.Equal(1, sb.TabControl1.SelectedIndex)
            Assert.Equal(2, sb.ComboBox1.SelectedIndex)
        End Using
    End Sub

    <Fact>
    Public Sub TerrainSetOnAFigureAndTheToolbarElevationReachTheGrid()
        Dim fm = Global.Gartaria.My.MyProject.Forms.FormMain
        Using t As New Timer
            Dim seen = Answer(t)
            If Not started Then fm.Show() : fm.Hide()
            onerrflag = True
            NewDrawing(1, False)
            CurrentDrawingIndex = 1
            ' A figure of four lines round 2..8 x 0..4, selected so the object grid shows it.
            Dim pts = {2, 0, 8, 0, 8, 4, 2, 4, 2, 0}, l As ObjectType, row, fig As Integer
            MakeNewFigure(1, fig)
            For i = 0 To 3
                l.kc = 1 : l.x1 = pts(2 * i) : l.y1 = pts(2 * i + 1) : l.x2 = pts(2 * i + 2) : l.y2 = pts(2 * i + 3)
                SaveObject(l, 0, row, False, "", False, 1)
                AddToFigure(1, row, fig, 0, False)
            Next
            SetUpObjectDGV(fig)
            ' Terrain On in the grid asks the spacing (answered with Ok at 1): the figure gets grid 1.
            Dim terrainrow As Integer = fm.DgvObject.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "Terrain").Index
            seen.Clear()
            fm.DgvObject.SaveObjectProperty(4, 1, "", terrainrow)
            Assert.Equal({"Input"}, seen.ToArray())
            Assert.True(fm.Enabled)
            Assert.Equal(1.0F, Drawings(1).ObjectArray(fig).FontSize)
            Assert.Equal(5, Drawings(1).Grids(1).rows)
            Assert.Equal(7, Drawings(1).Grids(1).cols)
            ' The set-elevation value typed in the terrain toolbar, then the tool on a square.
            fm.InputFtIn(6, 3, 1, 0, 0, 0)
            fm.tText1.Text = "2.5"
            fm.tText1.tTextBoxClose()
            Assert.Equal(2.5F, Drawings(1).DrawScreen.TerrainToolbar_SetElevation)
            Talrarel.TerrainTool = TerrainToolType.SetElevation
            DragFenceFlag = 0
            FindMouseDownX = 5.5 : FindMouseDownY = 1.5
            EditTerrain(fig, False)
            Assert.Equal(2.5F, Drawings(1).Grids(1).grid(2, 4).Z)
            Assert.Equal(0F, Drawings(1).Grids(1).grid(2, 3).Z)
            Talrarel.TerrainTool = 0
        End Using
    End Sub

    ' The shared Select Turnout dialog lists each turnout name once, however often it opens.
    <Fact>
    Public Sub SelectTurnoutListsEachNameOnceEachTimeItOpens()
        MakeTrack()
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub() Commands_T_Z.TurnoutSelect.Command10.PerformClick()
            t.Start()
            Commands_T_Z.TurnoutSelect.ShowDialog()
            Commands_T_Z.TurnoutSelect.ShowDialog()
        End Using
        Assert.Equal({"No. 6 Left"}, Commands_T_Z.TurnoutSelect.List1.Items.Cast(Of String).ToArray())
    End Sub
End Class
