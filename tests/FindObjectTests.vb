' FindObject as the tools call it: the press point in FindMouseDownX/Y, the result in the shared state.
Public Class FindObjectTests

    ' View 100 units wide, so the tolerance is 2. Rows 10 and 11 are lines along y = 0 and y = 3,
    ' row 12 a full circle of radius 5 about (25, 10), reaching down to y = 5.
    Private Shared Sub MakeDrawing(ByVal crscale As Single)
        Dim d As DrawingType
        ReDim d.ObjectArray(12)
        ReDim d.LayerArray(0)
        ReDim d.StyleArray(0)
        d.LayerArray(0).Visible = 1
        d.DrawScreen.CRScale = crscale
        d.ObjectArray(10) = MakeLine(0, 0, 50, 0)
        d.ObjectArray(11) = MakeLine(0, 3, 50, 3)
        With d.ObjectArray(12)
            .kc = 2 : .x3 = 25 : .y3 = 10 : .radius = 5 : .betapc = 0 : .betapt = TWOPI
        End With
        Drawings(1) = d
        CurrentDrawingIndex = 1
        MouseDownViewType = 0
        NoFindRow = 0 : NoFindFigure = 0 : FoundObjectRow = 0
    End Sub

    Private Shared Function MakeLine(x1 As Single, y1 As Single, x2 As Single, y2 As Single) As ObjectType
        Dim l As ObjectType
        l.kc = 1 : l.x1 = x1 : l.y1 = y1 : l.x2 = x2 : l.y2 = y2
        Return l
    End Function

    Private Shared Function Find(findtype As Integer, x As Single, y As Single) As Integer
        FindMouseDownX = x : FindMouseDownY = y
        FoundObjectRow = 0
        FindObject(findtype, 99, exitflag)
        Return If(exitflag, -1, FoundObjectRow)
    End Function

    <Fact>
    Public Sub PicksTheNearestObjectOfTheAskedKinds()
        MakeDrawing(100)
        Assert.Equal(10, Find(13, 20, 1.2))
        Assert.Equal(11, Find(13, 20, 2.5))
        Assert.Equal(1, FoundObjectType)
        ' The circle is 0.8 away, line 11 is 1.2 away: any kind takes the circle, 1 only lines.
        Assert.Equal(12, Find(13, 25, 4.2))
        Assert.Equal(2, FoundObjectType)
        Assert.Equal(11, Find(1, 25, 4.2))
        Assert.Equal(12, Find(2, 25, 4.2))
        ' A row held in NoFindRow is passed over.
        NoFindRow = 10
        Assert.Equal(11, Find(13, 20, 1.2))
    End Sub

    <Fact>
    Public Sub MissesBeyondTheToleranceOfTheView()
        MakeDrawing(100)
        Assert.Equal(-1, Find(13, 25, -3))
        Assert.Equal(0, FoundObjectRow)
        Assert.Equal(-1, Find(2, 25, 1.5))
        ' Zoomed out twice as far, the same press is within reach.
        MakeDrawing(200)
        Assert.Equal(10, Find(13, 25, -3))
    End Sub

    <Fact>
    Public Sub EndPointFindsTakeTheNearestEnd()
        MakeDrawing(100)
        CursorX = 0 : CursorY = 0
        FindMouseDownX = 47 : FindMouseDownY = 2.8
        FindObject(16, 19, exitflag)
        Assert.False(exitflag)
        Assert.Equal(11, FoundObjectRow)
        Assert.Equal(50.0F, foundpointx)
        Assert.Equal(3.0F, foundpointy)
        Assert.Equal(50.0F, CursorX)
        ' FindType 4 takes the end of the row already found, nearest the press.
        FoundObjectRow = 10
        FindMouseDownX = 2
        FindObject(4, 99, exitflag)
        Assert.Equal(0.0F, foundpointx)
        Assert.Equal(0.0F, foundpointy)
    End Sub

    ' A square flag of size 2 at (40, 20), as the symbols tool stores it (size in radius), does not
    ' take a press on line 10 far from it. The symbol shapes are read at start.
    <Fact>
    Public Sub AFlagIsNotFoundFarFromIt()
        Using MessageBoxes.Closer()
            If symbols Is Nothing Then InitializeTalrarel()
        End Using
        MakeDrawing(100)
        ReDim Preserve Drawings(1).ObjectArray(13)
        With Drawings(1).ObjectArray(13)
            .kc = 4 : .FillStyle = 2 : .x1 = 40 : .y1 = 20 : .radius = 2
        End With
        Assert.Equal(10, Find(13, 20, 0.5))
        ' Below its pole, and where the line through the flag's point and slot 0 (its point count)
        ' would cross line 10.
        Assert.Equal(10, Find(13, 40, 0.5))
        Assert.Equal(10, Find(13, 5, 0.1))
    End Sub
End Class
