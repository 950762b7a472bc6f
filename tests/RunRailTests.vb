' Run-rails mode: the car template, a train placed on a drawn track, turnouts.
Public Class RunRailTests
    Private Shared ReadOnly main As FormMain = Gartaria.My.MyProject.Forms.FormMain

    Private Shared Function Line(x1 As Single, y1 As Single, x2 As Single, y2 As Single) As ObjectType
        Dim l As ObjectType
        l.kc = 1 : l.x1 = x1 : l.y1 = y1 : l.x2 = x2 : l.y2 = y2
        Return l
    End Function

    ' An arc from angle pt (its x2 end) counterclockwise to angle pc (its x1 end).
    Private Shared Function Arc(cx As Single, cy As Single, r As Single, pc As Single, pt As Single) As ObjectType
        Dim a As ObjectType
        a.kc = 2 : a.x3 = cx : a.y3 = cy : a.radius = r : a.betapc = pc : a.betapt = pt
        a.x1 = cx + r * Math.Cos(pc) : a.y1 = cy + r * Math.Sin(pc)
        a.x2 = cx + r * Math.Cos(pt) : a.y2 = cy + r * Math.Sin(pt)
        Return a
    End Function

    ' An oval 20 by 10 (lines 10, 11, 13, arcs 12, 14) with a turnout at (2, 0): arc 15 leaves
    ' line 11 there and line 16 runs on from it. Written with WriteDrawing and opened as the
    ' program opens a drawing; cars 1 long with 0.2 couplers, so track points are 0.025 apart.
    Public Shared Function MakeLayout() As String
        Dim file As String = Path.Combine(Path.GetTempPath(), "gartaria-runrail", "layout.crw")
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        onerrflag = True
        StartupDir = AppDomain.CurrentDomain.BaseDirectory & "\"
        Talrarel.carlength = 1 : Talrarel.couplerlength = 0.2 : Talrarel.toleranceRunrail = 0.01
        ReDim Preserve Talrarel.View3dChanged(13)
        MaxOpenDrawings = 5
        CurrentDrawingIndex = 1
        NewDrawing(1, False)
        Dim side As ObjectType = Arc(2, -20, 20, PI / 2, PI / 2 - 0.25)
        Dim row As Integer
        ' Saved as the drawing tools save them: rows 10 to 16, in draw order, with their boxes.
        For Each t As ObjectType In {Line(0, 0, 2, 0), Line(2, 0, 20, 0), Arc(20, 5, 5, PI / 2, 3 * PI / 2), Line(20, 10, 0, 10),
                       Arc(0, 5, 5, 3 * PI / 2, PI / 2), side,
                       Line(side.x2, side.y2, side.x2 + 10 * Math.Cos(0.25), side.y2 - 10 * Math.Sin(0.25))}
            SaveObject(t, 0, row, False, "", False, 1)
        Next
        With Drawings(1).DrawScreen
            .CRScale = 60 : .CornerX = -10 : .CornerY = -5
        End With
        WriteDrawing(file, 1)
        Dim cancel As Boolean
        ReadDrawing(0, file, 1, cancel, False, False, False, False)
        ResetRunrail(1)
        Return file
    End Function

    ' The layout in run-rails mode, as the Runrail button starts it.
    Private Shared Sub StartRunrail()
        MakeLayout()
        Talrarel.RunRail = False
        main.Runrail.PerformClick()
    End Sub

    ' A train placed as its Place button and a click on the track do it.
    Private Shared Sub PlaceTrain(ByVal train As Integer, ByVal x As Single, ByVal y As Single)
        PlaceTrainIndex = train
        ToolSetup.CommandStep = 0
        RunRailPlaceTrain(False, train)
        FindMouseDownX = x : FindMouseDownY = y : CursorX = x : CursorY = y
        MouseDownViewType = 0
        MasterControl(False)
    End Sub

    Private Shared Function PathRows() As Integer()
        Return pathobjects.Skip(1).Select(Function(p) p.objectrow).ToArray
    End Function

    <Fact>
    Public Sub RunrailButtonReadsTheCarTemplateAndSwitchesBack()
        CarsDrawingLoaded = False
        StartRunrail()
        Assert.True(Talrarel.RunRail)
        Assert.Equal(7, MasterRow)
        Assert.True(CarsDrawingLoaded)
        Dim names = CarTemplates.Skip(1).Select(Function(c) Drawings(runrailfigure).ObjectArray(c.FigureNumber).FontName)
        Assert.Equal({"Engine", "Boxcar", "Caboose"}, names)
        For Each t As CarTemplateType In CarTemplates.Skip(1)
            Assert.Equal(4, Drawings(runrailfigure).ObjectArray(t.AnchorPointNumber).kc)
        Next
        ' The builders empty the scratch slot 0; the cars stay.
        NewDrawing(0, False)
        Assert.Equal("Engine", Drawings(runrailfigure).ObjectArray(CarTemplates(1).FigureNumber).FontName)
        Assert.Equal(3, UBound(Drawings(1).Trains(1).Cars))
        Assert.Equal(CarTemplates(1).FigureNumber, Drawings(1).Trains(1).Cars(1).FigureNumber)
        main.Runrail.PerformClick()
        Assert.False(Talrarel.RunRail)
        Assert.Equal(1, MasterRow)
        Assert.False(main.Timer1.Enabled)
    End Sub

    <Fact>
    Public Sub PlacedTrainMovesAlongTheTrackByItsSpeed()
        StartRunrail()
        PlaceTrain(1, 10, 10.1)
        With Drawings(1).Trains(1)
            Assert.Equal(1, .TrackEndCondition)
            Assert.Equal(10, .CurrentX, 2)
            Assert.Equal(10, .CurrentY, 3)
            Dim pos As Integer = .TrackPosition
            ' The slider at 45 (speed 45) moves 18 points a tick of Timer1, 18 * 0.025 = 0.45.
            ScrollTrainSpeed(90 - 45, CurrentDrawingIndex, 1, True, True)
            Assert.True(main.Timer1.Enabled)
            TrainStep()
            Assert.Equal(pos + 18, Drawings(1).Trains(1).TrackPosition)
            Assert.Equal(10.45, Drawings(1).Trains(1).CurrentX, 2)
            Assert.Equal(10, Drawings(1).Trains(1).CurrentY, 3)
            ' The cars follow one car and coupler (1.2) apart behind the engine.
            Assert.Equal(10.45 - 1.2, Drawings(1).Trains(1).Cars(2).carx1, 2)
        End With
        ZeroTrain(1, CurrentDrawingIndex)
        Assert.False(main.Timer1.Enabled)
        main.Runrail.PerformClick()
    End Sub

    <Fact>
    Public Sub ThrownTurnoutChangesThePathAndResetTurnoutsSetsItBack()
        StartRunrail()
        Dim s = Drawings(1).Switches
        Assert.Equal(1, UBound(s))
        Assert.Equal({11, 15, 3}, {s(1).end3, s(1).end4, s(1).direction})
        PlaceTrain(1, 10, 10)
        Assert.Equal(1, Drawings(1).Trains(1).TrackEndCondition)
        Assert.DoesNotContain(15, PathRows())
        ' The Change Turnout tool, then a click at the turnout.
        MasterCol = 1
        MasterControl(True)
        CursorX = 2.2 : CursorY = 0.1
        MasterControl(False)
        Assert.Equal(4, Drawings(1).Switches(1).direction)
        Assert.Equal(2, Drawings(1).Trains(1).TrackEndCondition)
        Assert.Contains(15, PathRows())
        Assert.Contains(16, PathRows())
        ' Find all Turnouts sets them back to the main route.
        MasterCol = 4
        MasterControl(True)
        Assert.Equal(3, Drawings(1).Switches(1).direction)
        Assert.Equal(1, Drawings(1).Trains(1).TrackEndCondition)
        Assert.DoesNotContain(15, PathRows())
        main.Runrail.PerformClick()
    End Sub
End Class
