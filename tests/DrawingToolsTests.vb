' The drawing tools as MouseMaster drives them: a tool column in MasterCol, then one MasterControl
' pass per pick with the cursor where the user clicked.
Public Class DrawingToolsTests
    Private Shared ReadOnly Property Main As FormMain
        Get
            Return Global.Gartaria.My.MyProject.Forms.FormMain
        End Get
    End Property

    Private Shared Sub StartTool(col As Integer)
        onerrflag = True
        NewDrawing(1, False)
        ' As the start sizes it (Module1).
        If Talrarel.View3dChanged Is Nothing Then ReDim Talrarel.View3dChanged(7)
        CurrentDrawingIndex = 1
        Drawings(1).DrawScreen.CRScale = 20
        SetDimension = New SetDimensionType
        AutoTrim = False
        HighlightObject = 0 : FoundObjectRow = 0 : DragObjectRow = 0 : enterflag = 0
        MasterRow = 1 : MasterCol = col
        MasterControl(True)
    End Sub

    Private Shared Sub Pick(x As Single, y As Single)
        CursorX = x : CursorY = y : CursorZ = 0
        MouseDownX = x : MouseDownY = y : MouseDownZ = 0
        FindMouseDownX = x : FindMouseDownY = y : FindMouseDownZ = 0
        MouseDownViewType = 0 : MouseDownShift = 0
        MasterControl(False)
    End Sub

    Private Shared Function Last() As ObjectType
        Return Drawings(1).ObjectArray(UBound(Drawings(1).ObjectArray))
    End Function

    Private Shared Function AddLine(x1 As Single, y1 As Single, x2 As Single, y2 As Single) As Integer
        Dim l As ObjectType, row As Integer
        l.kc = 1 : l.x1 = x1 : l.y1 = y1 : l.x2 = x2 : l.y2 = y2
        SaveObject(l, 0, row, False, "", False, 1)
        Return row
    End Function

    Private Shared Function AddCircle(x As Single, y As Single, r As Single) As Integer
        Dim c As ObjectType, row As Integer
        c.kc = 2 : c.x3 = x : c.y3 = y : c.radius = r : c.betapc = 0 : c.betapt = TWOPI
        c.x1 = x + r : c.y1 = y : c.x2 = c.x1 : c.y2 = y
        SaveObject(c, 0, row, False, "", False, 1)
        Return row
    End Function

    ' Answers each input toolbar that opens with the next entry: the first box, then the second
    ' (an entry of Nothing presses Cancel).
    Private Shared Sub Answer(ParamArray entries As String()())
        Dim n As Integer
        Dim t As New Timer With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               For Each tb In Application.OpenForms.OfType(Of InputToolbar)().Where(Function(f) f.Visible).ToList()
                                   If n > UBound(entries) OrElse entries(n) Is Nothing Then
                                       tb.Button2.PerformClick()
                                   Else
                                       tb.TextFtIn1.Text = entries(n)(0)
                                       If entries(n).Length > 1 Then tb.TextFtIn2.Text = entries(n)(1)
                                       tb.Button1.PerformClick()
                                   End If
                                   n += 1
                                   If n > UBound(entries) Then t.Stop()
                               Next
                           End Sub
        t.Start()
    End Sub

    <Fact>
    Public Sub LineByTwoPoints()
        StartTool(34)
        Pick(1, 1)
        Assert.Equal(2, ToolSetup.CommandStep)
        Pick(4, 5)
        Dim l = Last()
        Assert.Equal(1, l.kc)
        Assert.Equal(New Single() {1, 1, 4, 5}, {l.x1, l.y1, l.x2, l.y2})
        Assert.Equal(UBound(Drawings(1).ObjectArray), HighlightObject)
        Assert.Equal(1, ToolSetup.CommandStep)
    End Sub

    <Fact>
    Public Sub FullCircleFromCentreAndRadiusPoint()
        StartTool(48)
        Pick(10, 10)
        Pick(12, 10)
        Dim c = Last()
        Assert.Equal(2, c.kc)
        Assert.Equal(New Single() {10, 10, 2, 0, TWOPI}, {c.x3, c.y3, c.radius, c.betapc, c.betapt})
    End Sub

    <Fact>
    Public Sub SpiralFreehandStartsAtTheTangentPoint()
        StartTool(54)
        Pick(0, 0)
        Pick(10, 0)
        Pick(12, 3)
        Dim s = Last()
        Assert.Equal(3, s.kc)
        Assert.Equal(New Single() {0, 0}, {s.x2, s.y2})
        Assert.True(s.x1 > 5 And s.y1 > 0)
    End Sub

    <Fact>
    Public Sub PointAtDistanceAndAzimuthFromTypedValues()
        StartTool(62)
        Answer({"2", "90"}, Nothing)
        Pick(5, 5)
        Dim p = Last()
        Assert.Equal(4, p.kc)
        Assert.Equal(7.0!, p.x1, 4)
        Assert.Equal(5.0!, p.y1, 4)
        Assert.Equal(1, ToolSetup.CommandStep)
    End Sub

    ' The angle turns clockwise from the baseline, here pointing west from the base point.
    <Fact>
    Public Sub PointAtDistanceAndAngleFromAWestwardBaseline()
        StartTool(63)
        Pick(5, 5)
        Answer({"2", "90"}, Nothing)
        Pick(1, 5)
        Dim p = Last()
        Assert.Equal(4, p.kc)
        Assert.Equal(5.0!, p.x1, 4)
        Assert.Equal(7.0!, p.y1, 4)
    End Sub

    <Fact>
    Public Sub TextIsPlacedAndKeptWhenTheEditorCloses()
        StartTool(60)
        Drawings(1).DrawScreen.FontName = FontFamily.GenericSansSerif.Name
        Pick(3, 4)
        Assert.Equal(5, Drawings(1).ObjectArray(0).kc)
        Main.EditTextTb.Text = "Hello Rail"
        HideEditTextToolbar()
        Dim t = Last()
        Assert.Equal(5, t.kc)
        Assert.Equal("Hello Rail", t.text)
        Assert.Equal(New Single() {3, 4}, {t.x1, t.y1})
        ' The box covers the text: ten letters of height 0.5 are wider than 2.
        Assert.True(t.bx2 - t.bx1 > 2)
    End Sub

    <Fact>
    Public Sub HorizontalDimensionSnapsToTheEnds()
        StartTool(43)
        AddLine(0, 0, 4, 3)
        Pick(0.1, 0.1)
        Pick(3.9, 3.1)
        Pick(2, 5)
        Dim d = Last()
        Assert.Equal(7, d.kc)
        Assert.Equal(1, d.FillStyle)
        Assert.Equal(New Single() {0, 0, 4, 3, 5}, {d.x1, d.y1, d.x2, d.y2, d.y3})
        Assert.Equal(StrgNumDimension(4), d.text)
    End Sub

    ' The fillet touches both lines where its radius meets them at right angles.
    <Fact>
    Public Sub FilletTangentPointsLieOnBothLines()
        StartTool(49)
        AddLine(0, 0, 10, 0)
        AddLine(10, 0, 10, 10)
        Pick(5, 0)
        Pick(10, 5)
        Pick(8, 2)
        Dim a = Last()
        Assert.Equal(2, a.kc)
        Assert.Equal(a.radius, a.y3, 3)
        Assert.Equal(a.radius, 10 - a.x3, 3)
        Dim ends = {New PointF(a.x1, a.y1), New PointF(a.x2, a.y2)}
        Assert.Contains(ends, Function(p) Math.Abs(p.Y) < 0.001 And Math.Abs(p.X - a.x3) < 0.001)
        Assert.Contains(ends, Function(p) Math.Abs(p.X - 10) < 0.001 And Math.Abs(p.Y - a.y3) < 0.001)
    End Sub

    ' A fillet between two parallel lines lies midway between them, with the second line above.
    <Fact>
    Public Sub FilletOfParallelLinesLiesBetweenThem()
        StartTool(49)
        AddLine(0, 0, 10, 0)
        AddLine(0, 5, 10, 5)
        Pick(5, 0)
        Pick(5, 5)
        Pick(12, 2.5)
        Dim a = Last()
        Assert.Equal(2, a.kc)
        Assert.Equal(2.5!, a.radius, 3)
        Assert.Equal(2.5!, a.y3, 3)
    End Sub

    ' A fillet between a line drawn upward and a circle touches the line as one drawn downward.
    <Fact>
    Public Sub FilletOfAnUpwardVerticalLineAndACircleTouchesBoth()
        StartTool(49)
        AddLine(0, -10, 0, 10)
        AddCircle(10, 0, 3)
        Pick(0, 5)
        Pick(10, 3)
        Pick(3, 3)
        Dim a = Last()
        Dim d As Double = Math.Sqrt((a.x3 - 10) ^ 2 + a.y3 ^ 2)
        Assert.Equal(2, a.kc)
        Assert.Equal(a.radius, a.x3, 3)
        Assert.True(Math.Abs(d - (a.radius + 3)) < 0.001 Or Math.Abs(d - Math.Abs(a.radius - 3)) < 0.001)
    End Sub

    ' With a typed radius, the arc from three points takes the centre whose arc passes the third.
    <Fact>
    Public Sub ArcFromThreePointsWithATypedRadiusPassesTheThirdPoint()
        StartTool(51)
        SetDimension.CircleRadius.OnOff = True
        SetDimension.CircleRadius.Value = 5
        Pick(0, 0)
        Pick(6, 0)
        Pick(3, 1)
        Dim a = Last()
        Assert.Equal(2, a.kc)
        Assert.Equal(3.0!, a.x3, 3)
        Assert.Equal(-4.0!, a.y3, 3)
    End Sub

    ' The next tool starts afresh: a row the last tool kept from being found is found again, and
    ' an Enter state left by an edit button does not swallow the first pick.
    <Fact>
    Public Sub NextToolStartsAfreshFromTheLastToolsState()
        StartTool(39)
        Dim first As Integer = AddCircle(0, 0, 1)
        AddCircle(10, 0, 1)
        Pick(0, 1)
        Pick(10, 1)
        Assert.Equal(1, Last().kc)
        enterflag = 1
        MasterCol = 40
        MasterControl(True)
        Pick(0, 1)
        Assert.Equal(2, ToolSetup.CommandStep)
        Assert.Equal(first, ToolSetup.FoundObject1)
    End Sub

    ' With ortho on, the line from a circle to a point is previewed from its tangent point: at
    ' ortho angle 0 the top of the circle.
    <Fact>
    Public Sub CircleToPointPreviewStartsAtTheOrthoTangentPoint()
        StartTool(40)
        AddCircle(0, 0, 1)
        Pick(1, 0)
        ToolSetup.FoundObject2 = 0 ' this tool picks one object; an earlier test's row is not in this drawing
        Drawings(1).DrawScreen.OrthoOffOn = 1 : Drawings(1).DrawScreen.OrthoAngle = 0
        CursorX = 3 : CursorY = 1
        Using bmp As New Bitmap(200, 200), g = Graphics.FromImage(bmp)
            DrawTracer(0, ToolSetup.TracerType, g) ' the first pass takes the start
            DrawTracer(0, ToolSetup.TracerType, g)
        End Using
        Dim l = Drawings(1).ObjectArray(0)
        Assert.Equal(0.0!, l.x1, 4)
        Assert.Equal(1.0!, l.y1, 4)
    End Sub

    ' The auto-dimension length typed in the input box fixes the length of the next line.
    <Fact>
    Public Sub LineTakesTheTypedAutoDimensionLength()
        StartTool(34)
        Main.InputFtIn(4, 1, 1, 0, 0, 0)
        Main.tText1.Text = "3"
        Main.tText1.tTextBoxClose()
        Assert.Equal(3.0!, SetDimension.LineLength.Value, 4)
        SetDimension.LineLength.OnOff = True
        Pick(0, 0)
        Pick(10, 0)
        Dim l = Last()
        Assert.Equal(3.0!, l.x2, 4)
        Assert.Equal(0.0!, l.y2, 4)
        ' Where the decimal separator is a comma.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        Try
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            Main.InputFtIn(4, 1, 1, 0, 0, 0)
            Main.tText1.Text = "3,5"
            Main.tText1.tTextBoxClose()
            Assert.Equal(3.5!, SetDimension.LineLength.Value, 4)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    ' The picker as the start sizes it: the cell in column 17, row 1 is symbol 86, a tree of the
    ' right-hand group whose branches are built (not the trunk alone).
    <Fact>
    Public Sub SymbolFromTheRightHandGroupIsATreeThatDraws()
        Using MessageBoxes.Closer()
            If Not started Then Main.Show() : Main.Hide()
        End Using
        StartTool(61)
        GetType(FormMain).GetMethod("PictureBox2_MouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Main, {Nothing, New MouseEventArgs(MouseButtons.Left, 1, 350, 30, 0)})
        Pick(5, 5)
        Pick(5, 7)
        Dim tree As New List(Of Line3d)
        GetTree(Last(), tree)
        Assert.Equal(86S, Last().FillStyle)
        Assert.True(tree.Count > 1)
    End Sub
End Class
