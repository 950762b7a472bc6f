''' <summary>
''' Interactive drawing commands that create line and dimension objects from mouse clicks, keyed
''' end-point finds and the fixed length or azimuth settings in SetDimension. Each public command is
''' called again for every user action, and ToolSetup.CommandStep picks the stage. Step 0 configures
''' the tool and its prompt. Later steps read CursorX/Y/Z, MouseDownX/Y/Z, enterflag and the find
''' results, and in most commands the last step builds the object, stores it with SaveObject and
''' sets ResetFlag so the caller ends the command. Module-wide objects such as l, c, d and
''' LineEquation carry geometry between steps, while Static locals keep points that must survive the
''' return between clicks. The private helpers turn an azimuth into a cursor position, intersect a
''' direction with a stored line or circle, and place candidate tangent lines between two circles.
''' </summary>
Module Commands_I_L

    ''' <summary>
    ''' Two-point line command. Step 1 records the first end point, and step 2 places the second end
    ''' point from the click, the fixed length or the fixed azimuth. When both length and azimuth
    ''' are set, the line is finished within step 1. Both paths fall through to the shared code
    ''' after the Select, which saves one line, sets ResetFlag and returns the new row in
    ''' SetHighlightObject2.
    ''' </summary>
    Public Sub LineFreehand(ByRef ResetFlag As Boolean, ByRef DrawNewPosition As Integer, ByRef SetHighlightObject2 As Integer)
        '--------------------------------------------------------------
        Static StartX, StartY, StartZ As Single
        ' Step 0 only configures and exits; step 1 exits unless length and azimuth are both fixed;
        ' step 2 always falls through to the save code after End Select; any other step does
        ' nothing.
        Select Case ToolSetup.CommandStep
            Case 0  'set up
                ToolSetup.ToolName = "Line: Freehand"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 1 'no dimensions
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the First End Point of the new Line (Shift+ to Get End)"
                ToolSetup.AutoFindStep = 2 + 64
                Exit Sub
            Case 1  'get end point
                ' Keyed end-point entry takes two calls. With enterflag 1 the call only switches
                ' it to 2 and changes the prompt. On the next call, FindObject(4, 1, exitflag)
                ' runs, and a True exitflag returns with CommandStep unchanged so the same point
                ' can be picked again.
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the End Point"
                    Exit Sub
                ElseIf enterflag = 2 Then
                    FindObject(4, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If
                l.x1 = CursorX
                l.y1 = CursorY
                l.z1 = CursorZ
                ' Kept apart from l.x1..l.z1 because CalcFromDistAzm and later steps read l while
                ' the cursor moves, and the shared tail rebuilds l from these values.
                StartX = CursorX
                StartY = CursorY
                StartZ = CursorZ
                '------------------------------
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 1
                ToolSetup.TracerType = 3
                ToolSetup.Instruction = "2. Select the Second End Point of the new line"
                findflag = 0
                enterflag = 0
                ' With both values fixed the second point needs no click: CalcFromDistAzm moves
                ' CursorX/Y away from l.x1,l.y1 and execution drops out of the Select into the
                ' save code. CursorZ is left at the first point's Z.
                If SetDimension.LineLength.OnOff = True And SetDimension.LineAzimuth.OnOff = True Then
                    ' Degrees to radians (0.017453293 is about pi/180); for example an azimuth of
                    ' 90 becomes about 1.5708.
                    Dim lrad As Single = SetDimension.LineAzimuth.Value * 0.017453293
                    CalcFromDistAzm(SetDimension.LineLength.Value, lrad)
                Else
                    Exit Sub
                End If
            Case 2       'get second and insert
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the End Point"
                    Exit Sub
                ElseIf enterflag = 2 Then
                    FindObject(4, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If
                ' Fixed length only: the click sets the direction in 3D and the length is forced.
                ' For example, start (0,0,0), click (3,4,0) and length 10 give dx 3, dy 4, a slope
                ' length of 5, and a cursor of (6,8,0).
                If SetDimension.LineLength.OnOff = True Then
                    Dim dx As Single = CheckZero(MouseDownX - l.x1)
                    Dim dy As Single = CheckZero(MouseDownY - l.y1)
                    Dim dz As Single = CheckZero(MouseDownZ - l.z1)
                    Dim gradeslopelength As Single = CheckZero(Math.Sqrt(dx * dx + dy * dy + dz * dz))
                    CursorX = l.x1 + dx * SetDimension.LineLength.Value / gradeslopelength
                    CursorY = l.y1 + dy * SetDimension.LineLength.Value / gradeslopelength
                    CursorZ = l.z1 + dz * SetDimension.LineLength.Value / gradeslopelength
                ElseIf SetDimension.LineAzimuth.OnOff = True Then
                    'user entered azimuth
                    Dim lrad As Single
                    ' Azimuth only: the length is the 3D distance from the first point to the
                    ' current cursor, then CalcFromDistAzm turns it along the fixed azimuth. Only
                    ' X and Y are replaced, so the cursor's Z is kept.
                    Dim lDistance As Single = Math.Sqrt((l.x1 - CursorX) ^ 2 + (l.y1 - CursorY) ^ 2 + _
                                                        (l.z1 - CursorZ) ^ 2)
                    lrad = SetDimension.LineAzimuth.Value * 0.017453293
                    CalcFromDistAzm(lDistance, lrad)
                End If
            Case Else
                Exit Sub
        End Select
        ' MouseDown is pointed back at the first end point so that MakeOrtho constrains the cursor
        ' relative to the start of the line, not relative to the last click.
        MouseDownX = StartX
        MouseDownY = StartY
        MouseDownZ = StartZ
        ' Ortho mode may move CursorX/Y/Z after the length or azimuth placement, so the saved end
        ' point is the constrained one.
        If Drawings(CurrentDrawingIndex).DrawScreen.OrthoOffOn Then
            MakeOrtho(CursorX, CursorY, CursorZ, MouseDownX, MouseDownY, MouseDownZ)
        End If
        l.x1 = StartX
        l.y1 = StartY
        l.z1 = StartZ
        l.x2 = CursorX
        l.y2 = CursorY
        l.z2 = CursorZ
        ' kc 1 marks the object as a line; LineProjectToObject in this module treats kc 1 the same
        ' way.
        l.kc = 1
        Dim ObjectRow As Integer
        ' ObjectRow receives the row SaveObject assigns, which is handed back for highlighting.
        SaveObject(l, 0, ObjectRow, True, "Create Line", False, CurrentDrawingIndex)
        ResetFlag = True
        SetHighlightObject2 = ObjectRow
    End Sub

    ''' <summary>
    ''' Places the cursor lDistance away from l.x1,l.y1 along a compass azimuth in radians, measured
    ''' clockwise from +Y. The angle becomes 2*pi - azimuth + pi/2 and is reduced below 2*pi. For
    ''' example, azimuth 0 gives 5*pi/2, which reduces to pi/2 and points along +Y; azimuth pi/2
    ''' gives exactly 2*pi, which reduces to 0 and points along +X. CursorZ is not changed.
    ''' </summary>
    Private Sub CalcFromDistAzm(ByVal lDistance As Single, ByVal lAzimuth As Single)
        lAzimuth = TWOPI - lAzimuth + 1.5707964F
        Do While lAzimuth >= TWOPI
            lAzimuth = lAzimuth - TWOPI
        Loop
        CursorX = l.x1 + lDistance * Math.Cos(lAzimuth)
        CursorY = l.y1 + lDistance * Math.Sin(lAzimuth)
    End Sub
    ''' <summary>
    ''' Chained line command: each click after the first saves one segment and makes its end the
    ''' start of the next, so the command stays active at step 3 and sets ResetFlag only when the
    ''' elevation dialog is cancelled. Modifiers held on the first click can fix every segment to
    ''' one elevation and collect all segments into one figure.
    ''' </summary>
    Public Sub LineMultiple(ByRef ResetFlag As Boolean, ByRef SetHighlightObject As Integer)
        '----------------------------------------------------------------
        Static FigureNumber As Integer
        ' These flags are set only from the first click's modifiers and cleared only in step 0, so
        ' they apply to the whole chain.
        Static AddToFigureFlag As Boolean
        Static ElevationFlag As Boolean
        Static LineElevation As Single
        Static StartX, StartY, StartZ As Single

        Select Case ToolSetup.CommandStep
            Case 0  'set up
                ToolSetup.ToolName = "Line: Multiple"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 1 'no dimensions
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Line End Point (Shift+ Get End, Ctrl+ Elevation, Alt+ Figure)"
                ToolSetup.AutoFindStep = 2 + 64
                ' Cleared each time the command starts so a new chain does not join the previous
                ' chain's figure.
                FigureNumber = 0
                AddToFigureFlag = False
                ElevationFlag = False
                Exit Sub
            Case 1  'get end point
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the End Point (Shift+ to Get End)"
                    Exit Sub
                ElseIf enterflag = 2 Then
                    FindObject(4, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If
                ' The cases read MouseDownShift as a sum in which 2 adds the elevation option and
                ' 4 adds the figure option, matching the Ctrl+ and Alt+ in the prompt; 6 and 7 set
                ' both.
                Select Case MouseDownShift
                    Case 2, 3
                        ElevationFlag = True
                    Case 4, 5
                        AddToFigureFlag = True
                    Case 6, 7
                        AddToFigureFlag = True
                        ElevationFlag = True
                End Select
                ' Value 3 also includes the Shift+ get-end part, so the first point is snapped
                ' with FindObject(6, 1, exitflag) before the elevation is asked.
                If MouseDownShift = 3 Then
                    FindObject(6, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If
                If ElevationFlag = True Then
                    ' The dialog fills LineElevation; a positive endflag afterwards ends the
                    ' command without drawing anything.
                    InputToolBarDialog(6, MouseDownX, MouseDownY, LineElevation, 0, 0, "Enter the Line Elevation", "Line Multiple Elevation", "", "", 1)
                    If endflag > 0 Then
                        ResetFlag = True : Exit Sub
                    End If
                    CursorZ = LineElevation
                    MouseUpDown = 1
                End If
                MouseDownX = MouseDownX
                l.x1 = CursorX
                l.y1 = CursorY
                l.z1 = CursorZ
                StartX = CursorX
                StartY = CursorY
                StartZ = CursorZ
                '-----------------------
                findflag = 0
                enterflag = 0
                ToolSetup.CommandStep = 2
                ToolSetup.Instruction = "2. Select the next End Point of the new line"
                ToolSetup.TracerType = 3
                ToolSetup.GetFlag = 1
                ' Same behaviour as the freehand line: with both length and azimuth fixed, the
                ' first segment is placed at once from the start point; otherwise the call waits
                ' for the next click.
                If SetDimension.LineLength.OnOff = True And SetDimension.LineAzimuth.OnOff = True Then
                    Dim lrad As Single = SetDimension.LineAzimuth.Value * 0.017453293
                    CalcFromDistAzm(SetDimension.LineLength.Value, lrad)
                Else
                    Exit Sub
                End If
            ' Step 2 is the first segment's end and step 3 every later one; the code is identical,
            ' and the tail always moves the command on to step 3.
            Case 2, 3       'get second and subsequents
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the End Point"
                    Exit Sub
                ElseIf enterflag = 2 Then
                    FindObject(4, 1, exitflag)
                    If exitflag Then Exit Sub
                    ' Clearing enterflag after a keyed find means the next point is taken from the
                    ' mouse unless keyed entry is asked for again.
                    enterflag = 0
                End If
                ' With both values fixed, the click position is ignored and every segment gets the
                ' same length and direction from the current start.
                If SetDimension.LineLength.OnOff = True And SetDimension.LineAzimuth.OnOff Then
                    Dim lrad As Single = SetDimension.LineAzimuth.Value * 0.017453293
                    CalcFromDistAzm(SetDimension.LineLength.Value, lrad)
                ElseIf SetDimension.LineLength.OnOff = True Then
                    Dim dx As Single = CheckZero(MouseDownX - l.x1)
                    Dim dy As Single = CheckZero(MouseDownY - l.y1)
                    Dim lineLength As Single = CheckZero(Math.Sqrt(dx * dx + dy * dy))
                    CursorX = l.x1 + dx * SetDimension.LineLength.Value / lineLength
                    CursorY = l.y1 + dy * SetDimension.LineLength.Value / lineLength
                ElseIf SetDimension.LineAzimuth.OnOff Then
                    ' Plan distance from the start to the cursor, turned along the fixed azimuth.
                    Dim lDistance As Single = Math.Sqrt((l.x1 - CursorX) ^ 2 + (l.y1 - CursorY) ^ 2)
                    Dim lradians As Single = SetDimension.LineAzimuth.Value * 0.017453293
                    CalcFromDistAzm(lDistance, lradians)
                End If
            Case Else
                Exit Sub
        End Select
        ' MouseDown is set to the segment start for MakeOrtho, then moved to the new end point so
        ' that the next tracer starts from there.
        MouseDownX = StartX
        MouseDownY = StartY
        MouseDownZ = StartZ
        If ElevationFlag = True Then CursorZ = LineElevation
        If Drawings(CurrentDrawingIndex).DrawScreen.OrthoOffOn Then
            MakeOrtho(CursorX, CursorY, CursorZ, MouseDownX, MouseDownY, MouseDownZ)
        End If
        MouseDownX = CursorX
        MouseDownY = CursorY
        MouseDownZ = CursorZ
        MouseUpDown = 1
        FirstTracer = 0
        l.x1 = StartX
        l.y1 = StartY
        l.z1 = StartZ
        l.x2 = CursorX
        l.y2 = CursorY
        l.z2 = CursorZ
        l.kc = 1
        ' The segment takes the layer and style currently set on the drawing screen.
        l.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
        l.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
        Dim NewRowNum As Integer
        SaveObject(l, 0, NewRowNum, True, "Create Line", True, CurrentDrawingIndex)
        ' The figure is created lazily when the first segment is saved; every segment is then
        ' added to it and the figure, not the segment, is highlighted. TotalRefresh redraws the
        ' view after each addition.
        If AddToFigureFlag = True Then
            If FigureNumber = 0 Then
                MakeNewFigure(CurrentDrawingIndex, FigureNumber)
            End If
            AddToFigure(CurrentDrawingIndex, NewRowNum, FigureNumber, 0, True)
            HighlightObject = FigureNumber
            SetHighlightObject = FigureNumber
            TotalRefresh()
        Else
            SetHighlightObject = NewRowNum
        End If
        ' The end of this segment becomes the start of the next, both in l and in the Static
        ' copies, and the command stays on step 3 to wait for the next click.
        l.x1 = CursorX
        l.y1 = CursorY
        l.z1 = CursorZ
        StartX = CursorX
        StartY = CursorY
        StartZ = CursorZ
        ToolSetup.CommandStep = 3
        ToolSetup.Instruction = "2. Select the next End Point of the new line."
        ToolSetup.TracerType = 3
        ToolSetup.GetFlag = 1
    End Sub
    ''' <summary>
    ''' Rectangle command built from four separate lines by MakeRectangle. The second corner comes
    ''' from a click, from the dimension dialog on the first click (Ctrl+), or from the fixed
    ''' length, which makes a square. Alt+ on the first click puts the four lines into a new figure.
    ''' </summary>
    Public Sub LineRectangle(ByRef ResetFlag As Boolean, ByRef SetHighlightObject As Integer)
        '----------------------------------------------------------------
        Static RectangleShift As Integer
        Static RectWidth, RectHeight, RectElevation As Single
        Dim Width As Single
        Dim Height As Single
        Dim l1, l2, l3, l4 As ObjectType
        Select Case ToolSetup.CommandStep
            Case 0  'set up
                ToolSetup.ToolName = "Line: Rectangle"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 2
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Rectangle Corner (Ctrl+ Dimension, Alt+ Figure)"
                ToolSetup.AutoFindStep = 2 + 64
                RectangleShift = 0
                Exit Sub
            Case 1  'get end point
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the End Point (Shift+ to Get End)"
                    Exit Sub
                ElseIf enterflag = 2 Then
                    FindObject(4, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If
                ToolSetup.CommandStep = 2
                findflag = 0
                enterflag = 0
                ' Captured before the modifier tests below, and used at insertion time to decide
                ' whether a figure is made.
                RectangleShift = MouseDownShift
                If MouseDownShift = 3 Then
                    If enterflag > 0 Then FindObject(4, 1, exitflag) Else FindObject(6, 1, exitflag)
                    ' A failed find puts the command back at step 1 so the first corner can be
                    ' picked again.
                    If exitflag Then MouseDownShift = 0 : ToolSetup.CommandStep = 1 : Exit Sub
                    l.x1 = foundpointx : l.y1 = foundpointy : l.z1 = foundpointz
                Else
                    l.x1 = CursorX : l.y1 = CursorY : l.z1 = CursorZ
                End If
                '---------------------
                If MouseDownShift = 2 Or MouseDownShift = 3 Or MouseDownShift = 6 Or MouseDownShift = 7 Then
                    InputToolBarDialog(11, MouseDownX, MouseDownY, RectWidth, RectHeight, RectElevation, "Enter the Rectangle Dimensions below.", "Width", _
                                       "Height", "Elevation", 1)
                    If endflag = 1 Then ResetFlag = True : Exit Sub
                    Width = RectWidth : Height = RectHeight
                    ' The view type decides which axes the sizes use. In view 1, width runs along
                    ' +X and height goes down in Z; in view 2, width runs along +Y and height goes
                    ' down in Z. Otherwise width runs along +X, height goes along -Y, and the
                    ' opposite corner takes the typed elevation. For example, a plan corner
                    ' (10,20) with width 5 and height 3 gives an opposite corner of (15,17).
                    Select Case MouseDownViewType
                        Case 1
                            CursorX = l.x1 + RectWidth
                            CursorZ = l.z1 - RectHeight
                        Case 2
                            CursorY = l.y1 + RectWidth
                            CursorZ = l.z1 - RectHeight
                        Case Else
                            CursorX = l.x1 + RectWidth
                            CursorY = l.y1 - RectHeight
                            CursorZ = RectElevation
                    End Select
                    ' Jumps straight to insertion, so no second click is needed.
                    GoTo InsertRectangle
                End If
                ToolSetup.Instruction = "2. Select the Opposite Corner of the Rectangle"
                ToolSetup.TracerType = 13
                ToolSetup.GetFlag = 1
                ' With a fixed length, the code jumps into step 2's handling at once so that a
                ' square is built from the first corner alone.
                If SetDimension.LineLength.OnOff = True Then
                    GoTo SecondCorner
                End If
                Exit Sub
            Case 2       'get second and insert
SecondCorner:
                ' The fixed length sets both sides, giving a square; otherwise Width and Height
                ' stay at zero here and MakeRectangle receives only the two corner points.
                If SetDimension.LineLength.OnOff = True Then
                    Width = SetDimension.LineLength.Value
                    Height = Width
                End If
            Case Else
                Exit Sub
        End Select
InsertRectangle:
        MakeRectangle(MouseDownViewType, CurrentDrawingIndex, l.x1, l.y1, l.z1, CursorX, CursorY, CursorZ, Width, _
                Height, l1, l2, l3, l4)
        ' One undo action is recorded for the whole rectangle. The four SaveObject calls that
        ' follow pass False and an empty label, unlike the single-line tools, which pass True with
        ' a label.
        SaveUndoAction("Lines-Rectangle")
        ' Indexes 1 to 4 hold the rows of the four sides; index 0 is not used.
        Dim ArrayRow(4) As Integer
        SaveObject(l1, 0, ArrayRow(1), False, "", True, CurrentDrawingIndex)
        SaveObject(l2, 0, ArrayRow(2), False, "", True, CurrentDrawingIndex)
        SaveObject(l3, 0, ArrayRow(3), False, "", True, CurrentDrawingIndex)
        SaveObject(l4, 0, ArrayRow(4), False, "", True, CurrentDrawingIndex)
        ' Values 4 to 7 include the Alt+ part: the four sides go into a freshly made figure, the
        ' tree view is flagged for update, and the figure is highlighted instead of the first
        ' side.
        If RectangleShift = 4 Or RectangleShift = 5 Or RectangleShift = 6 Or RectangleShift = 7 Then
            Dim FN As Integer
            MakeNewFigure(CurrentDrawingIndex, FN)
            AddToFigure(CurrentDrawingIndex, ArrayRow(1), FN, 0, False)
            AddToFigure(CurrentDrawingIndex, ArrayRow(2), FN, 0, False)
            AddToFigure(CurrentDrawingIndex, ArrayRow(3), FN, 0, False)
            AddToFigure(CurrentDrawingIndex, ArrayRow(4), FN, 0, False)
            Drawings(CurrentDrawingIndex).TreeViewChanged = True
            SetHighlightObject = FN
        Else
            SetHighlightObject = ArrayRow(1)
        End If
        ResetFlag = True
    End Sub
    ''' <summary>
    ''' Three-click dimension command: two end points, then a placement point. The measured value is
    ''' converted to drawing units and stored as the text of dimension object d, which is saved with
    ''' kc 7.
    ''' </summary>
    Public Sub LineDimension(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)
        '---------------------------------
        Dim Width As Single, Height As Single, r As Single, mStr As String = ""
        Select Case ToolSetup.CommandStep
            Case 0  'set up
                ToolSetup.ToolName = "Line: Dimension"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the First End Point of the new Dimension"
                ToolSetup.AutoFindStep = 6
            Case 1 'get end point 1
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                    Case Else
                        ' Case Else covers enterflag 0 and 2, so a keyed entry and a plain click
                        ' both go through FindObject(6, 1, exitflag).
                        FindObject(6, 1, exitflag)
                        If exitflag = True Then Exit Sub
                        ' Only X and Y are stored, so the dimension measures in plan.
                        d.x1 = CursorX : d.y1 = CursorY
                        '------------------------
                        ToolSetup.CommandStep = 2
                        ToolSetup.TracerType = 33
                        ToolSetup.Instruction = "2. Select the Second End Point of the new Dimension"
                        findflag = 0 : enterflag = 0
                End Select
            Case 2 'dimension
                FindObject(6, 1, exitflag)
                If exitflag = True Then Exit Sub
                ToolSetup.Instruction = "3. Select the Dimension location"
                ' TracerType here and FillStyle at insertion both come from MasterCol by fixed
                ' offsets, so one setting controls both the preview and the measured direction.
                ToolSetup.TracerType = MasterCol - 13
                ToolSetup.CommandStep = 3
                ToolSetup.DefaultCursor = 2
                findflag = 0 : enterflag = 0
                d.x2 = CursorX : d.y2 = CursorY
                ' Orders the end points so that x1 is no greater than x2; Y is swapped with X so
                ' each pair stays together.
                If d.x1 > d.x2 Then
                    TOMSWAP(d.x1, d.x2)
                    TOMSWAP(d.y1, d.y2)
                End If
            Case Else 'insert
                d.x3 = CursorX
                d.y3 = CursorY
                ' Signed differences; each branch below takes the absolute value or the root, so
                ' the order of the points does not change the text.
                Width = d.x1 - d.x2
                Height = d.y1 - d.y2
                d.kc = 7
                d.FillStyle = MasterCol - 42
                ' Points with equal X would have zero width, so the vertical measure (FillStyle 2)
                ' is forced whatever MasterCol gives.
                If d.x1 = d.x2 Then d.FillStyle = 2
                ' Style 1 measures the X difference, style 2 the Y difference, and any other value
                ' the straight distance. For example, (0,0) to (3,4) gives 3, 4 or 5 before unit
                ' conversion.
                Select Case d.FillStyle
                    Case 1
                        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, Width, Width)
                        d.text = StrgNumDimension(Math.Abs(Width))
                    Case 2
                        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, Height, Height)
                        d.text = StrgNumDimension(Math.Abs(Height))
                    Case Else
                        r = Math.Sqrt(CheckZero(Width * Width + Height * Height))
                        ConvertToDrawingUnits(Drawings(CurrentDrawingIndex).DrawScreen.Units, r, r)
                        d.text = StrgNumDimension(r)
                End Select
                d.FontBold = False
                d.FontItalic = False
                d.FontName = Drawings(CurrentDrawingIndex).DrawScreen.FontName
                d.FontSize = Drawings(CurrentDrawingIndex).DrawScreen.TextHeight
                d.Rotation = 0
                d.betapc = -1
                d.betapt = -1
                ' The dimension size and font come from the drawing screen settings at the time of
                ' insertion.
                d.radius = Drawings(CurrentDrawingIndex).DrawScreen.DimensionSize
                mStr = "Create Dimension"
                ' SaveObject writes the new row straight into SetHighlightObject2, so the caller
                ' highlights the new dimension.
                SaveObject(d, 0, SetHighlightObject2, True, mStr, True, CurrentDrawingIndex)
                ResetFlag = True
        End Select
    End Sub
    ''' <summary>
    ''' Line from a vertex on a line or circle, across the line or along a radius of the circle.
    ''' Step 1 finds the object and vertex and stores the direction as a slope and intercept in
    ''' LineEquation. Step 3 (there is no step 2) ends the line at a click placed onto that
    ''' direction, at the fixed length, or where the direction meets another found line or circle.
    ''' </summary>
    Public Sub LinePerpendicular(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)
        '---------------------------------
        Static BaseObjectRow As Integer
        Static VertexX, VertexY, VertexZ As Single
        Static PerpSlope, PerpYint As Single
        Static BaseX, BaseY, BaseZ As Single
        Dim offsetx As Single, offsety As Single, foundcursorx As Single, foundcursory As Single
        Dim lineDx, lineDy, lineGrade As Single
        Dim newCursorX, newCursorY As Single
        Select Case ToolSetup.CommandStep
            Case 0  'set up
                ToolSetup.ToolName = "Line: Perpendicular"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 2
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Vertex Point on a Line or Circle (Shift+ to Get End)"
                findflag = 15
                ToolSetup.AutoFindStep = findflag
            Case 1  'get end
                Select Case enterflag
                    Case 0
                        ' With enterflag 0, FindObject(5, 1, exitflag) runs unless an end point
                        ' has already been found, and a failed find ends the command. With
                        ' enterflag 2, the code goes on with the results of the keyed find.
                        If endpointflag = 0 Then FindObject(5, 1, exitflag)
                        If exitflag = True Then ResetFlag = True : Exit Sub
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the Vertex Point on the Baseline Object"
                        Exit Sub
                End Select
                ' For a circle, both c and l are loaded from the same row, so the shared steps
                ' below can read either one.
                BaseObjectRow = FoundObjectRow
                Select Case FoundObjectType
                    Case 1
                        l = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                    Case 2
                        c = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                        l = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                    Case Else
                        ToolSetup.Instruction = "No LINE or CIRCLE found, try again at a different location."
                        Exit Sub
                End Select
                ' If an end point was snapped, that point is the vertex; for a line, an exact
                ' match with the first end swaps the ends so that l.x1,l.y1 is the far end.
                If endpointflag = 1 Then
                    VertexX = foundpointx : VertexY = foundpointy : VertexZ = foundpointz
                    Select Case FoundObjectType
                        Case 1
                            If l.x1 = VertexX And l.y1 = VertexY Then TOMSWAP(l.x1, l.x2) : TOMSWAP(l.y1, l.y2) : TOMSWAP(l.z1, l.z2)
                        Case 2
                        Case Else
                            ToolSetup.Instruction = "No LINE or CIRCLE found, try again at a different location."
                            FoundObjectType = 0
                            findflag = 5
                            ToolSetup.GetFlag = 1
                            endpointflag = 1
                            Exit Sub
                    End Select
                Else
                    Select Case FoundObjectType
                        Case 1
                            ' Without a snapped end point, the vertex is the nearest point on the
                            ' object to the cursor.
                            GetLinePoint(CursorX, CursorY, l, VertexX, VertexY, VertexZ)
                        Case 2
                            GetCirclePoint(CursorX, CursorY, c, VertexX, VertexY, VertexZ)
                    End Select
                End If
                '----------------------------
                DrawEndpointHighlight(VertexX, VertexY, VertexZ)
                Select Case FoundObjectType
                    Case 1
                        ' Swaps again, within a 0.001 tolerance, so the point passed to
                        ' CalcPerpOffset is the end away from the vertex. If the far end were the
                        ' vertex itself, there would be no direction to work from.
                        If Math.Abs(l.x1 - VertexX) + Math.Abs(l.y1 - VertexY) < 0.001 Then TOMSWAP(l.x1, l.x2) : TOMSWAP(l.y1, l.y2) : TOMSWAP(l.z1, l.z2)
                        ' The offset distance is one tenth of CRScale. The last pair of outputs
                        ' replaces l.x1,l.y1, and the segment from that point to the vertex
                        ' becomes the new line's direction.
                        CalcPerpOffset(l.x1, l.y1, VertexX, VertexY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 10, offsetx, foundcursorx, offsety, foundcursory)
                        l.x1 = offsety : l.y1 = foundcursory
                    Case 2
                        ' For a circle the centre is the base point, so the direction runs through
                        ' the vertex along the radius.
                        l.x1 = c.x3 : l.y1 = c.y3
                End Select
                l.z1 = VertexZ
                ' Slope and intercept of the base-to-vertex direction; they are copied to the
                ' tracer globals so the preview follows the same line.
                CalcLine(l.x1, l.y1, l.z1, VertexX, VertexY, VertexZ, PerpSlope, PerpYint, lineDx, lineDy, lineGrade)
                Tracerslope = PerpSlope
                TracerYint = PerpYint
                BaseX = l.x1
                BaseY = l.y1
                BaseZ = l.z1
                If SetDimension.LineLength.OnOff = True Then
                    ToolSetup.Instruction = "2. Move in the DIRECTION of the Perpendicular Line"
                    MouseUpDown = 1
                Else
                    ToolSetup.Instruction = "2. Select the End Point of the Line (Shift+ to Extend to Object)"
                End If
                ' Resets the cursor, mouse-down point, found point and l to the vertex, and clears
                ' FoundObjectType. The type is cleared so step 3 can tell whether a new object was
                ' found there.
                l.x1 = VertexX : l.y1 = VertexY : l.z1 = VertexZ
                CursorX = VertexX : CursorY = VertexY : CursorZ = VertexZ
                MouseDownX = VertexX : MouseDownY = VertexY : MouseDownZ = VertexZ
                FoundObjectType = 0
                endpointflag = 1
                foundpointx = VertexX : foundpointy = VertexY : foundpointz = VertexZ
                ToolSetup.CommandStep = 3
                ToolSetup.GetFlag = 2
                ToolSetup.TracerType = 16
                ToolSetup.FoundObject1 = FoundObjectRow
                ToolSetup.DefaultCursor = 2
                ' The grade from CalcLine is zeroed so that the line equation is set up with no
                ' grade.
                lineGrade = 0
                LineEquationSetup(VertexX, VertexY, VertexZ, PerpSlope, PerpYint, lineDx, lineDy, lineGrade, LineEquation)
                '--------------------
            Case 3
                ' The vertex is restored into MouseDown on every call to step 3, because other
                ' handlers may move it between calls.
                MouseDownX = VertexX
                MouseDownY = VertexY
                MouseDownZ = VertexZ
                Dim dbeta As Single
                Dim nn As Integer
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the approximate Intersection point on the Object"
                        Exit Sub
                    Case Else
                        enterflag = 0
                End Select
                ' A nonzero type means an object was found during this step, so the end point
                ' becomes the place where the direction meets that object; a failed intersection
                ' ends the command.
                If FoundObjectType > 0 Then
                    LineProjectToObject(FoundObjectRow, PerpSlope, PerpYint, VertexX, BaseX, VertexY, BaseY, CursorX, CursorY, _
                                        newCursorX, newCursorY, ResetFlag)
                    If ResetFlag = True Then Exit Sub
                    CursorX = newCursorX : CursorY = newCursorY
                Else
                    ' Fixed length: the angle comes from atan of the slope and the cursor side
                    ' picks the sign. For example, with slope 0 and the cursor to the right, dbeta
                    ' is 0 and nn is 1, giving (Vx+L, Vy). At slopes of 1000 or more in size, the
                    ' direction is treated as near vertical and the cursor's Y side picks up or
                    ' down.
                    If SetDimension.LineLength.OnOff = True Then
                        dbeta = Math.Atan(PerpSlope)
                        If Math.Abs(PerpSlope) < 1000 Then
                            If CursorX - VertexX > 0 Then nn = 1 Else nn = -1
                        Else
                            If CursorY - VertexY < 0 Then nn = -1 Else nn = 1
                            dbeta = Math.Abs(dbeta)
                        End If
                        CursorX = VertexX + SetDimension.LineLength.Value * Math.Cos(dbeta) * nn
                        CursorY = VertexY + SetDimension.LineLength.Value * Math.Sin(dbeta) * nn
                    End If
                    ' ExtendLine takes the cursor and returns CursorX, CursorY and CursorZ on the
                    ' stored line equation, so a free click is kept on the direction.
                    ExtendLine(LineEquation.x1, LineEquation.y1, LineEquation.z1, LineEquation.slope, LineEquation.yint, _
                               LineEquation.grade, CursorX, CursorY, CursorX, CursorY, CursorZ)
                End If
                ' The new line starts at the line equation's point, which step 1 set at the
                ' vertex.
                l.x1 = LineEquation.x1 : l.y1 = LineEquation.y1 : l.z1 = LineEquation.z1
                l.x2 = CursorX : l.y2 = CursorY : l.z2 = CursorZ : l.kc = 1
                SaveObject(l, 0, SetHighlightObject2, True, "Line Perpendicular", True, CurrentDrawingIndex)
                ResetFlag = True
        End Select
    End Sub
    ''' <summary>
    ''' Finds where a direction meets the stored line or circle in row foundrownum2. The direction
    ''' is given both as slope1/yint1 and as two points (firstX,firstY) and (secondX,secondY). The
    ''' point found is returned in pCursorX/pCursorY. When there is no intersection, or the object
    ''' is not a line or circle, the routine beeps, shows a message and sets resetflag to True.
    ''' </summary>
    Private Sub LineProjectToObject(ByVal foundrownum2 As Integer, ByVal slope1 As Single, ByVal yint1 As Single, ByVal firstX As Single, ByVal secondX As Single, _
            ByVal firstY As Single, ByVal secondY As Single, ByVal foundCursorX As Single, ByVal foundCursorY As Single, ByRef pCursorX As Single, ByRef pCursorY As Single, _
            ByRef resetflag As Boolean)
        'USE TO PROJECT ANY OBJECT TO A LINE which has been extended
        resetflag = False
        Dim distx1, disty1, c2, c4, lineGrade, lineSlope, lineYint As Single
        Dim b3, b4, b5, b6, objectx, objecty, foundint As Single
        Select Case Drawings(CurrentDrawingIndex).ObjectArray(foundrownum2).kc
            Case 1
                Dim IntersectLine As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(foundrownum2)
                CalcLine(IntersectLine.x1, IntersectLine.y1, IntersectLine.z1, IntersectLine.x2, IntersectLine.y2, _
                         IntersectLine.z2, lineSlope, lineYint, c2, c4, lineGrade)
                ' Slopes that differ by more than 0.00001 are treated as crossing lines.
                If Math.Abs(slope1 - lineSlope) > 0.00001 Then
                    'not parallel
                    If Math.Abs(firstX - secondX) < 0.00001 Then
                        'vertical tracer
                        pCursorX = secondX
                        pCursorY = lineSlope * pCursorX + lineYint
                    Else
                        'tracer not vertical
                        If Math.Abs(lineYint) > 9999999 Then
                            pCursorX = IntersectLine.x2
                        Else
                            ' Where y = m1 x + b1 meets y = m2 x + b2, x = (b2 - b1) / (m1 - m2).
                            ' For example, m1 1, b1 0, m2 -1 and b2 4 give x = 4 / 2 = 2 and y =
                            ' 2.
                            pCursorX = CheckZero(lineYint - yint1) / CheckZero(slope1 - lineSlope)
                        End If
                        pCursorY = slope1 * pCursorX + yint1
                    End If
                Else
                    'parallel
                    If Math.Abs(yint1 - lineYint) < 0.00001 Then
                        c2 = firstX - IntersectLine.x1
                        c4 = firstY - IntersectLine.y1
                        distx1 = c2 * c2 + c4 * c4      'don't need the sqr since we are comparing
                        c2 = firstX - IntersectLine.x2
                        c4 = firstY - IntersectLine.y2
                        disty1 = c2 * c2 + c4 * c4      'don't need the sqr since we are comparing
                        If distx1 < disty1 Then
                            pCursorX = IntersectLine.x1
                            pCursorY = IntersectLine.y1
                        Else
                            pCursorX = IntersectLine.x2
                            pCursorY = IntersectLine.y2
                        End If
                    Else    'parallel, no intersection (infinity)
                        Beep()
                        MsgBox("No Intersection Found", , "Project to Object")
                        resetflag = True
                        Exit Sub
                    End If
                End If
            Case 2
                Dim ThisCircle As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(foundrownum2)
                ' foundint returns how many points the direction and circle share: 1 for a
                ' tangent, 2 for a crossing.
                IntersectLineCircle(firstX, firstY, secondX, secondY, ThisCircle.x3, ThisCircle.y3, ThisCircle.radius, _
                        b3, b4, b5, b6, foundint, objectx, objecty)
                Select Case foundint
                    Case 1  'tangent
                        pCursorX = b3
                        pCursorY = b4
                    Case 2  'two
                        ' With two crossings, the one nearer the cursor wins, not the one nearer
                        ' the first point.
                        c2 = foundCursorX - b3
                        c4 = foundCursorY - b4
                        distx1 = c2 * c2 + c4 * c4      'don't need the sqr since we are comparing
                        c2 = foundCursorX - b5
                        c4 = foundCursorY - b6
                        disty1 = c2 * c2 + c4 * c4      'don't need the sqr since we are comparing
                        If distx1 < disty1 Then
                            pCursorX = b3
                            pCursorY = b4
                        Else
                            pCursorX = b5
                            pCursorY = b6
                        End If
                    Case Else   'no intersection-(rare-but can happen)
                        Beep()
                        MsgBox("No Intersection Found.", , "Project to Object")
                        resetflag = True
                        Exit Sub
                End Select
            Case Else
                Beep()
                MsgBox("Sorry, can only extend to a Line or Circle.", , "Extend to Object")
                resetflag = True
                Exit Sub
        End Select
    End Sub
    ''' <summary>
    ''' Vertical line: both ends share one X,Y, and only the elevations differ. A snapped end point
    ''' supplies the first end's X,Y and elevation; a free click supplies X,Y and the elevations
    ''' come from the fixed length and/or a dialog. The line is saved in the same step that takes
    ''' the click.
    ''' </summary>
    Public Sub LineVertical(ByRef ResetFlag As Boolean, ByRef newobjectrow As Integer)
        '---------------------------------
        Static Elevation1, Elevation2 As Single
        Select Case ToolSetup.CommandStep
            Case 0  'set up
                ToolSetup.ToolName = "Line: Vertical"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 2
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the first End Point of the new Line (Shift+ to Get End)"
                ToolSetup.AutoFindStep = 2 + 64
            Case 1  'get second and insert
                If enterflag = 1 Then
                    enterflag = 2
                    ToolSetup.Instruction = "Select the End Point"
                    Exit Sub
                ElseIf enterflag = 2 Then
                    enterflag = 0
                    FindObject(4, 1, exitflag)
                    If exitflag = True Then Exit Sub
                End If
                Dim mmx As Single
                ' Snapped point: the second end is found.z plus the fixed length, or the single
                ' typed elevation. For example, a found Z of 100 with length 8 gives a second end
                ' at 108.
                If endpointflag = 1 Then
                    l.x1 = foundpointx
                    l.y1 = foundpointy
                    l.z1 = foundpointz
                    l.x2 = foundpointx
                    l.y2 = foundpointy
                    If SetDimension.LineLength.OnOff = True Then
                        l.z2 = l.z1 + SetDimension.LineLength.Value
                    Else
                        ' The dialog also takes Elevation2 and mmx, but only Elevation1 is used on
                        ' this path.
                        InputToolBarDialog(6, MouseDownX, MouseDownY, Elevation1, Elevation2, mmx, "Enter the Elevation for the Second End Point", "Elev 2", "", "", 1)
                        If endflag = 1 Then ResetFlag = True : Exit Sub
                        l.z2 = Elevation1
                    End If
                Else
                    ' Free click: with a fixed length, one elevation is asked and the second end
                    ' is that value plus the length; otherwise both elevations are asked.
                    l.x1 = CursorX
                    l.y1 = CursorY
                    l.x2 = CursorX
                    l.y2 = CursorY
                    If SetDimension.LineLength.OnOff = True Then
                        InputToolBarDialog(6, MouseDownX, MouseDownY, Elevation1, Elevation2, mmx, "Enter the Elevation for the First End Point", "Elev 1", "", "", 1)
                        If endflag = 1 Then ResetFlag = True : Exit Sub
                        l.z1 = Elevation1
                        l.z2 = Elevation1 + SetDimension.LineLength.Value
                    Else
                        InputToolBarDialog(9, MouseDownX, MouseDownY, Elevation1, Elevation2, mmx, "Enter the Elevations for the Vertical Line below", "Elev 1", "Elev 2", "", 1)
                        If endflag = 1 Then ResetFlag = True : Exit Sub
                        l.z1 = Elevation1
                        l.z2 = Elevation2
                    End If
                End If
                DrawEndpointHighlight(l.x1, l.y1, l.z1)
                l.kc = 1
                SaveObject(l, 0, newobjectrow, True, "Line Vertical", True, CurrentDrawingIndex)
                ResetFlag = True
        End Select
    End Sub
    ''' <summary>
    ''' Line tangent to two picked circles. Up to four candidate tangents are worked out from the
    ''' centres and radii, and the one whose start is nearest to the first pick is kept. The start
    ''' takes the first pick's elevation, and the end takes an elevation from the second circle.
    ''' When AutoTrim is on, both circles are trimmed back to the new line and saved at their
    ''' original rows.
    ''' </summary>
    Public Sub LineBetweenCircles(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)
        '----------------------------------------------------------------
        Static FirstPickX, FirstPickY, FirstPickZ As Single
        Static FirstRadius, FirstCenterX, FirstCenterY As Single
        Static FirstCircleRow As Integer
        Static SecondPickX, SecondPickY, SecondPickZ As Single
        Static SecondCircleRow As Integer
        Dim mStr1 As String = ""
        Dim lineLength, lineData1, lineData2, lineDx, lineDy, lineDz, lineData3, lineData4 As Single
        Dim searchDistance As Single
        Dim nearestItem As Integer
        Dim ObjectRow As Integer
        Dim NewLineX5, NewLineX6 As BoxType
        Select Case ToolSetup.CommandStep
            Case 0  'set up
                ToolSetup.ToolName = "Line: Between Circles"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 2
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.AutoFindStep = 2
                ToolSetup.Instruction = "1. Select the approximate Circle Tangent Point (PT)"
                findflag = 2
            Case 1  'get end point
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the approximate Circle Tangent Point (PT)"
                        Exit Sub
                    Case 2
                        FirstPickX = CursorX : FirstPickY = CursorY : FirstPickZ = CursorZ
                    Case Else
                        FirstPickX = CursorX : FirstPickY = CursorY : FirstPickZ = CursorZ
                        FindObject(2, 1, exitflag)
                        If exitflag = True Then ResetFlag = True : Exit Sub
                End Select
                ' The first pick is also copied to ccMouseDownx/ccMouseDowny, module state shared
                ' with the circle-to-point command.
                ccMouseDownx = FirstPickX
                ccMouseDowny = FirstPickY
                FirstRadius = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).radius
                FirstCenterX = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).x3
                FirstCenterY = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).y3
                NoFindRow = FoundObjectRow
                FirstCircleRow = FoundObjectRow
                ToolSetup.FoundObject1 = FoundObjectRow
                ToolSetup.TracerType = 7
                enterflag = 0
                ' The prompt adds Talrarel.AutoTrimState to the instruction text.
                ToolSetup.Instruction = "2. Select the second Tangent Point (PC)" & Talrarel.AutoTrimState
                ToolSetup.CommandStep = 2
                ToolSetup.AutoFindStep = 2
            Case 2  'get second end point
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "2. Select the second Tangent Point (PC)" & Talrarel.AutoTrimState
                        Exit Sub
                    Case 2
                        SecondPickX = CursorX : SecondPickY = CursorY : SecondPickZ = CursorZ
                    Case Else
                        SecondPickX = CursorX : SecondPickY = CursorY : SecondPickZ = CursorZ
                        FindObject(2, 0, exitflag)
                        If exitflag = True Then ResetFlag = True : Exit Sub
                End Select
                SecondCircleRow = FoundObjectRow
                CalcCircTan(CursorX, CursorY, Drawings(CurrentDrawingIndex).ObjectArray(FirstCircleRow), _
                            FirstPickX, FirstPickY, FirstPickX, FirstPickY, FirstPickZ, CursorZ)
                c = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                ' Centre-to-centre data: lineLength is the distance between the centres, and
                ' lineDx/lineDy are the plan components used for the angle below.
                CalcLineData(FirstCenterX, FirstCenterY, 0, c.x3, c.y3, 0, lineLength, lineData1, lineData2, mStr1, lineDx, lineDy, lineDz, lineData3, lineData4)
                ' Atan only returns angles between -pi/2 and pi/2, so when the first centre lies
                ' to the right of the second, CalcCircleLineCoord flips the result by pi.
                Dim delta0 As Single = Math.Atan(CheckZero(lineDy / lineDx))
                ' If the difference of the radii is at least the centre distance, one circle lies
                ' inside or touches the other from inside and no common tangent exists. For
                ' example, radii 5 and 1 with centres 3 apart give 4/3 >= 1.
                If Math.Abs((FirstRadius - c.radius) / lineLength) >= 1 Then
                    'no tangent - only 1 object or other object inside of radius
                    PrintError("No common tangents between the selected circles", "Line from 2 Circles", 0)
                    ResetFlag = True
                    Exit Sub
                End If
                Dim foundstoreangle(4) As Single
                ' Angles 1 and 3 are the outer tangents and use the difference of the radii.
                ' Angles 2 and 4 are the inner (crossing) tangents, which exist only when the
                ' circles are apart (r1 + r2 < d); otherwise they are set to 0. For example, radii
                ' 1 and 1 with centres (0,0) and (4,0) give outer angles of +pi/2 and -pi/2, so
                ' the tangents run from (0,1) to (4,1) and from (0,-1) to (4,-1).
                foundstoreangle(1) = 1.5707964F - Math.Asin((FirstRadius - c.radius) / lineLength) + delta0
                foundstoreangle(3) = delta0 - (1.5707964F - Math.Asin((FirstRadius - c.radius) / lineLength))
                If FirstRadius + c.radius < lineLength Then
                    ' Same example for the inner tangent: asin(2/4) is pi/6, so angle 2 is pi/3.
                    ' The start is (0.5, 0.866) on the first circle, and the end, pi further round
                    ' on the second circle, is (3.5, -0.866).
                    foundstoreangle(2) = 1.5707964F - Math.Asin((FirstRadius + c.radius) / lineLength) + delta0
                    foundstoreangle(4) = delta0 - (1.5707964F - Math.Asin((FirstRadius + c.radius) / lineLength))
                Else
                    foundstoreangle(2) = 0
                    foundstoreangle(4) = 0
                End If
                ' The two GoTo loops step foundangle through 1 to 4. The first loop keeps the
                ' index whose start is nearest the first pick (squared plan distance); the second
                ' loop rebuilds l for that index, because l holds only the last candidate
                ' computed.
                Dim foundangle As Integer = 1
                CalcCircleLineCoord(FirstRadius, FirstCenterX, FirstCenterY, foundstoreangle, foundangle, c, l)
                Dim lsearchyint5 As Single = 9999999
                Dim j As Integer = 1
SearchNearest:
                searchDistance = (Math.Pow(FirstPickX - l.x1, 2) + Math.Pow(FirstPickY - l.y1, 2))
                If searchDistance < lsearchyint5 Then
                    lsearchyint5 = searchDistance
                    nearestItem = j
                End If
                foundangle += 1
                If foundangle > 4 Then foundangle = 1
                CalcCircleLineCoord(FirstRadius, FirstCenterX, FirstCenterY, foundstoreangle, foundangle, c, l)
                j += 1
                If j <= 4 Then GoTo SearchNearest
                foundangle = 1
                CalcCircleLineCoord(FirstRadius, FirstCenterX, FirstCenterY, foundstoreangle, foundangle, c, l)
                j = 1
SelectNearest:
                If j = nearestItem Then GoTo NearestFound
                foundangle += 1
                If foundangle > 4 Then foundangle = 1
                CalcCircleLineCoord(FirstRadius, FirstCenterX, FirstCenterY, foundstoreangle, foundangle, c, l)
                j += 1
                If j <= 4 Then GoTo SelectNearest
NearestFound:
                ' CalcCircleLineCoord zeroes Z, so the start takes the first pick's elevation and
                ' GetCirclePoint then supplies l.z2 from the second circle.
                l.z1 = FirstPickZ
                '
                CalcLineData(l.x1, l.y1, l.z1, l.x2, l.y2, l.z2, lineLength, lineData1, lineData2, _
                        mStr1, lineDx, lineDy, lineDz, lineData3, lineData4)
                Dim ArcObject2 As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(SecondCircleRow)
                Dim j4, k4 As Single
                GetCirclePoint(l.x2, l.y2, ArcObject2, j4, k4, l.z2)
                ' With a fixed length, the end is moved along the same direction. Dividing dz by
                ' the plan length keeps the plan ratio. For example, dx 3, dy 4 and length 10 move
                ' the end to x1+6, y1+8, and dz is doubled.
                Dim lineLength2D As Single = CheckZero(Math.Sqrt(lineDx * lineDx + lineDy * lineDy))
                If SetDimension.LineLength.OnOff = True Then
                    lineLength = SetDimension.LineLength.Value
                    lineDz = l.z2 - l.z1
                    l.x2 = l.x1 + lineDx * lineLength / lineLength2D
                    l.y2 = l.y1 + lineDy * lineLength / lineLength2D
                    l.z2 = l.z1 + lineDz * lineLength / lineLength2D
                End If
                MouseDownX = l.x1 : MouseDownY = l.y1
                CursorX = l.x2 : CursorY = l.y2
                ToolSetup.TracerType = 3
                l.kc = 1
                SaveUndoAction("Line Between Arcs")
                ' With AutoTrim, the line is saved first so its row can be passed to TrimArc. The
                ' circles' boxes are taken and the circles are drawn with DrawObjectWithLabels
                ' before they change. Each circle is then trimmed and saved back at its own row
                ' with mode 1, and both old boxes are redrawn.
                If AutoTrim = True Then
                    SaveObject(l, 0, ObjectRow, False, "", True, CurrentDrawingIndex)
                    '-----
                    GetObjectBox(0, CurrentDrawingIndex, NewLineX5, FirstCircleRow)
                    GetObjectBox(0, CurrentDrawingIndex, NewLineX6, SecondCircleRow)
                    DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, _
                            FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, FirstCircleRow, False, 1)
                    DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, _
                            FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, SecondCircleRow, False, 1)
                    Dim ArcObject As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(FirstCircleRow)
                    lineDx = l.x1 - ArcObject.x3
                    lineDy = l.y1 - ArcObject.y3
                    searchDistance = Math.Sqrt(lineDx * lineDx + lineDy * lineDy)
                    Dim testx7, testy8 As Single
                    ' An end whose distance from this circle's centre is within 0.01 of the radius
                    ' lies on the circle, and that end is passed to TrimArc.
                    If Math.Abs(ArcObject.radius - searchDistance) < 0.01 Then
                        testx7 = l.x1 : testy8 = l.y1
                    Else
                        testx7 = l.x2 : testy8 = l.y2
                    End If
                    TrimArc(ArcObject, FirstCircleRow, ObjectRow, testx7, testy8)
                    SaveObject(ArcObject, 1, FirstCircleRow, False, "", True, CurrentDrawingIndex)
                    'do line-circle2
                    ArcObject = Drawings(CurrentDrawingIndex).ObjectArray(SecondCircleRow)
                    lineDx = l.x1 - ArcObject.x3
                    lineDy = l.y1 - ArcObject.y3
                    searchDistance = Math.Sqrt(lineDx * lineDx + lineDy * lineDy)
                    If Math.Abs(ArcObject.radius - searchDistance) < 0.01 Then
                        testx7 = l.x1 : testy8 = l.y1
                    Else
                        testx7 = l.x2 : testy8 = l.y2
                    End If
                    TrimArc(ArcObject, SecondCircleRow, ObjectRow, testx7, testy8)
                    SaveObject(ArcObject, 1, SecondCircleRow, False, "", True, CurrentDrawingIndex)
                    DrawWindowMultiple(NewLineX5, True, True)
                    DrawWindowMultiple(NewLineX6, True, True)
                    SetHighlightObject2 = ObjectRow
                Else
                    ' Without AutoTrim the line is saved with its own label.
                    SaveObject(l, 0, SetHighlightObject2, False, "Line Between Arcs", True, CurrentDrawingIndex)
                End If
                ResetFlag = True
        End Select
    End Sub
    ''' <summary>
    ''' Builds candidate tangent number foundangle. The start lies on the first circle at angle
    ''' delta(foundangle); the end lies on ThisCircle at the same angle for candidates 1 and 3, or
    ''' half a turn further for candidates 2 and 4. Both Z values are set to 0.
    ''' </summary>
    Private Sub CalcCircleLineCoord(ByVal clcrad As Single, ByVal clcradx As Single, ByVal clcrady As Single, ByVal delta() As Single, _
            ByVal foundangle As Integer, ByVal ThisCircle As ObjectType, ByRef ThisLine As ObjectType)
        Dim angle3, xreverse, yreverse As Single
        ' Atan gives the same angle for centre lines that point in opposite directions. When the
        ' first centre is to the right, cos and sin are negated, which turns every point half a
        ' turn so it faces the other circle. For example, with the centres from the earlier
        ' example swapped, the upper tangent's start becomes (-0,-1) + (4,0), which is (4,-1).
        If clcradx > ThisCircle.x3 Then
            xreverse = -1 : yreverse = -1
        Else
            xreverse = 1 : yreverse = 1
        End If
        ThisLine.x1 = xreverse * clcrad * Math.Cos(delta(foundangle)) + clcradx
        ThisLine.y1 = yreverse * clcrad * Math.Sin(delta(foundangle)) + clcrady
        If foundangle = 2 Or foundangle = 4 Then
            angle3 = 3.1415927F
        Else
            angle3 = 0
        End If
        ThisLine.x2 = xreverse * ThisCircle.radius * Math.Cos(delta(foundangle) + angle3) + ThisCircle.x3
        ThisLine.y2 = yreverse * ThisCircle.radius * Math.Sin(delta(foundangle) + angle3) + ThisCircle.y3
        ThisLine.z1 = 0 : ThisLine.z2 = 0
    End Sub
    ''' <summary>
    ''' Line from a tangent point on a picked circle to a picked end point. Step 1 records the
    ''' circle and the click near it; step 2 takes the end point, works out the tangent start with
    ''' CalcCircTan, applies any fixed length and saves the line. With AutoTrim on, the circle is
    ''' trimmed at the tangent point.
    ''' </summary>
    Public Sub LineCircleToPoint(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)
        '----------------------------------------------------------------
        Static MouseDownXSave, MouseDownYSave, MouseDownZSave As Single
        Static CircleRow As Integer
        Static EndPointX, EndPointY, EndPointZ As Single
        Dim lx As Single, ly As Single, lr As Single
        Dim lineargr As Single
        Dim ObjectRow As Integer
        Dim BoundingBoxX As BoxType
        Select Case ToolSetup.CommandStep
            Case 0  'set up
                ToolSetup.ToolName = "Line: Circle To Point"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 2
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.AutoFindStep = 2
                ToolSetup.Instruction = "1. Select the First Object End Point"
                findflag = 2
                ToolSetup.AutoFindStep = findflag
            Case 1  'find point
                ' The click near the circle is stored in both the Static copies and
                ' ccMouseDownx/ccMouseDowny; step 2 points MouseDown back at it before and after
                ' the end-point find.
                MouseDownXSave = MouseDownX : MouseDownYSave = MouseDownY : MouseDownZSave = MouseDownZ
                ccMouseDownx = MouseDownX
                ccMouseDowny = MouseDownY
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "1. Select the approximate Tangent Point on a Circle (PT)"
                        Exit Sub
                    Case 2
                        enterflag = 0
                    Case Else
                        FindObject(2, 1, exitflag)
                        If exitflag = True Then Exit Sub
                End Select
                ToolSetup.Instruction = "2. Select the Tangent Line End Point" & Talrarel.AutoTrimState
                ToolSetup.DefaultCursor = 2
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 1
                ToolSetup.TracerType = 7
                findflag = 0
                FirstTracer = 0
                CircleRow = FoundObjectRow
                ToolSetup.FoundObject1 = FoundObjectRow
                ToolSetup.AutoFindStep = 66
                AutoFindHighlightObject = 0
                ' The circle is loaded into the shared c for use while the end point is being
                ' chosen.
                c = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
            Case 2  'get second end point
                MouseDownX = ccMouseDownx
                MouseDownY = ccMouseDowny
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                    Case 2
                        enterflag = 0
                        FindObject(4, 1, exitflag)
                        If exitflag = True Then Exit Sub
                End Select
                EndPointX = CursorX
                EndPointY = CursorY
                EndPointZ = CursorZ
                MouseDownX = MouseDownXSave
                MouseDownY = MouseDownYSave
                MouseDownZ = MouseDownZSave
                c = Drawings(CurrentDrawingIndex).ObjectArray(CircleRow)
                ' l.x1, l.y1 and l.z1 are passed to CalcCircTan with the end point and the circle
                ' pick, and then used as the line's start on the circle; the returned CursorZ
                ' becomes the end elevation.
                CalcCircTan(CursorX, CursorY, c, MouseDownX, MouseDownY, l.x1, l.y1, l.z1, CursorZ)
                EndPointZ = CursorZ
                l.x2 = CursorX : l.y2 = CursorY
                l.z2 = CursorZ
                ' A fixed length scales the 3D direction from the tangent point, the same way the
                ' freehand line does.
                If SetDimension.LineLength.OnOff = True Then
                    lineargr = SetDimension.LineLength.Value
                    lx = CheckZero(l.x2 - l.x1)
                    ly = CheckZero(l.y2 - l.y1)
                    lr = CheckZero(l.z2 - l.z1)
                    Dim gradeslopelength As Single = CheckZero(Math.Sqrt(lx * lx + ly * ly + lr * lr))
                    l.x2 = l.x1 + lx * lineargr / gradeslopelength
                    l.y2 = l.y1 + ly * lineargr / gradeslopelength
                    l.z2 = l.z1 + lr * lineargr / gradeslopelength
                End If
                l.kc = 1
                SaveUndoAction("Line-Arc to Point")
                If AutoTrim = True Then
                    SaveObject(l, 0, ObjectRow, False, "", True, CurrentDrawingIndex)
                    SetHighlightObject2 = ObjectRow
                    GetObjectBox(0, CurrentDrawingIndex, BoundingBoxX, CircleRow)
                    DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, _
                            FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, CircleRow, False, 1)
                    Dim c1 As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(CircleRow)
                    Dim by, bx As Single
                    Dim lx1 As Single
                    lx = l.x1 - c1.x3
                    ly = l.y1 - c1.y3
                    lx1 = Math.Sqrt(lx * lx + ly * ly)
                    ' Whichever end lies within 0.01 of the radius from the centre is the point
                    ' passed to TrimArc.
                    If Math.Abs(c1.radius - lx1) < 0.01 Then
                        bx = l.x1 : by = l.y1
                    Else
                        bx = l.x2 : by = l.y2
                    End If
                    TrimArc(c1, CircleRow, ObjectRow, bx, by)
                    SaveObject(c1, 1, CircleRow, False, "", True, CurrentDrawingIndex)
                    DrawWindowMultiple(BoundingBoxX, True, True)
                Else
                    SaveObject(l, 0, SetHighlightObject2, False, "Line-Arc to Point", True, CurrentDrawingIndex)
                End If

                ResetFlag = True
        End Select
    End Sub
    ''' <summary>
    ''' Line along the tangent of a line, circle or spiral at a picked point. Step 1 builds
    ''' SearchObject so that its two points give the tangent direction, and stores that direction in
    ''' LineEquation with a rise taken from the object's grade. Step 2 ends the line at a click
    ''' placed onto the direction, or where the direction meets a found line or circle. When the
    ''' picked object is a circle, it may then be trimmed.
    ''' </summary>
    Sub LineTangent(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)
        '----------------------
        Static SaveEndpointFlag As Integer
        Static SearchRow As Integer
        Static SearchType As Integer
        Static StartX, StartY, StartZ As Single
        Static DirectionX, DirectionY, DirectionZ As Single
        Dim deltaX, deltaY, deltaZ As Single
        Dim GradeOfObject, DirectionOfObject, OBBeta, GradeOfLine, angle0 As Single
        Dim lineSlope, lineYint As Single
        Dim spiralX, spiralY As Single
        Dim ObjectRow As Integer
        Dim newCursorX, newCursorY As Single
        Dim tigr As Single
        Dim NewArc As ObjectType
        Dim SearchObject As New ObjectType
        Dim BoundingBoxX As BoxType
        Select Case ToolSetup.CommandStep
            Case 0  'set up
                ToolSetup.ToolName = "Line: Tangent"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 2
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                findflag = 10
                ToolSetup.AutoFindStep = findflag
                ToolSetup.Instruction = "1. Select the Tangent Point on a Line, Circle or Spiral (Shift+ to Get End)"
            Case 1  'get end
                ' Saved before any find runs, so the later tests see whether an end point was
                ' already snapped.
                SaveEndpointFlag = endpointflag
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the Tangent Point (PT)"
                        Exit Sub
                    Case 2
                        enterflag = 0
                    Case Else
                        If findflag <> 4 And endpointflag = 0 Then
                            FindObject(5, 1, exitflag)
                            If exitflag = True Then ResetFlag = True : Exit Sub
                        End If
                End Select
                SearchRow = FoundObjectRow
                ToolSetup.FoundObject1 = FoundObjectRow
                SearchType = FoundObjectType
                SearchObject = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                ' For a line, the line is moved so that its first end sits on the found point
                ' while keeping its direction vector; the tangent is the line's own direction.
                Select Case SearchObject.kc
                    Case 1
                        FindObject(4, 1, exitflag)
                        deltaX = SearchObject.x2 - SearchObject.x1
                        deltaY = SearchObject.y2 - SearchObject.y1
                        deltaZ = SearchObject.z2 - SearchObject.z1
                        SearchObject.x1 = foundpointx : SearchObject.y1 = foundpointy : SearchObject.z1 = foundpointz
                        SearchObject.x2 = SearchObject.x1 + deltaX
                        SearchObject.y2 = SearchObject.y1 + deltaY
                        SearchObject.z2 = SearchObject.z1 + deltaZ
                    Case 2
                        If SaveEndpointFlag = 1 Then
                            SearchObject.x1 = foundpointx
                            SearchObject.y1 = foundpointy
                            SearchObject.z1 = foundpointz
                        Else
                            GetCirclePoint(CursorX, CursorY, SearchObject, SearchObject.x1, SearchObject.y1, SearchObject.z1)
                        End If
                        ' For a circle, the radius vector is turned a quarter turn, which gives
                        ' the tangent. For example, centre (0,0) and point (1,0) give x2 1 and y2
                        ' -1, a direction of (0,-1) at right angles to the radius.
                        SearchObject.x2 = SearchObject.x1 + (SearchObject.y1 - SearchObject.y3)
                        SearchObject.y2 = SearchObject.y1 - (SearchObject.x1 - SearchObject.x3)
                        CalcCircleAngle(SearchObject.x1, SearchObject.y1, SearchObject.x3, SearchObject.y3, angle0)
                    Case 3
                        If endpointflag = 0 Then
                            FindObject(4, 1, exitflag)
                            If exitflag = True Then Exit Sub
                        End If
                        SearchObject = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                        ' For a spiral, a start-point pick turns the vector from the point given
                        ' by CalcSpiralRadius a quarter turn. Any other pick uses the far end and
                        ' a heading taken from z3, with sin for X and cos for Y, so z3 0 points
                        ' along +Y. The step length is CRScale/8.
                        If Math.Abs(foundpointx - SearchObject.x1) + Math.Abs(foundpointy - SearchObject.y1) < 0.001 Then
                            CalcSpiralRadius(SearchObject.x1, SearchObject.y1, SearchObject.x3, SearchObject.y3, SearchObject.z3, spiralX, spiralY)
                            SearchObject.x2 = SearchObject.x1 + (SearchObject.y1 - spiralY)
                            SearchObject.y2 = SearchObject.y1 - (SearchObject.x1 - spiralX)
                        Else
                            SearchObject.x1 = SearchObject.x2
                            SearchObject.y1 = SearchObject.y2
                            SearchObject.z1 = SearchObject.z2
                            SearchObject.x2 = SearchObject.x1 + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 8 * Math.Sin(SearchObject.z3)
                            SearchObject.y2 = SearchObject.y1 + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 8 * Math.Cos(SearchObject.z3)
                        End If
                    Case Else
                        Beep()
                        ResetFlag = True
                        Exit Sub
                End Select
                '----------------
                Dim RoundUpX1 As Single = SearchObject.x1
                Dim RoundUpY1 As Single = SearchObject.y1
                Dim RoundUpZ1 As Single = SearchObject.z1
                Dim RoundUpX2 As Single = SearchObject.x2
                Dim RoundUpY2 As Single = SearchObject.y2
                ' Zero Z values make CalcLine work in plan; its dx/dy outputs replace
                ' deltaX/deltaY.
                Dim RoundUpZ2 As Single = 0
                Dim RoundUpZ3 As Single = 0
                CalcLine(RoundUpX1, RoundUpY1, RoundUpZ1, RoundUpX2, RoundUpY2, RoundUpZ2, lineSlope, lineYint, deltaX, deltaY, RoundUpZ3)
                CalcObjectGradeEquation(CurrentDrawingIndex, FoundObjectRow, GradeOfObject, DirectionOfObject, OBBeta)
                GradeOfLine = Math.Sqrt(deltaX * deltaX + deltaY * deltaY)
                ' The rise is the object grade times the plan length divided by OBBeta, with its
                ' sign flipped when the direction runs toward -X. For example, grade 0.02, plan
                ' length 5 and OBBeta 1 give 0.1.
                deltaZ = GradeOfObject * GradeOfLine / OBBeta
                If deltaX < 0 Then deltaZ = -deltaZ
                LineEquationSetup(SearchObject.x1, SearchObject.y1, SearchObject.z1, lineSlope, lineYint, deltaX, deltaY, deltaZ, LineEquation)
                CursorX = SearchObject.x1
                CursorY = SearchObject.y1
                CursorZ = SearchObject.z1
                MouseDownX = SearchObject.x1
                MouseDownY = SearchObject.y1
                MouseDownZ = SearchObject.z1
                StartX = SearchObject.x1
                StartY = SearchObject.y1
                StartZ = SearchObject.z1
                DirectionX = SearchObject.x2
                DirectionY = SearchObject.y2
                DirectionZ = SearchObject.z2
                If SetDimension.LineLength.OnOff = True Then
                    MouseUpDown = 1
                    ToolSetup.Instruction = "2. Move in the Directon of the Tangent Line" & Talrarel.AutoTrimState
                Else
                    ToolSetup.Instruction = "2. Select the End Point of the Line (Shift+ to Extend to Object)" & Talrarel.AutoTrimState
                End If
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 16
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 2
                ToolSetup.AutoFindStep = 15
                findflag = 0
                ' Cleared so that a nonzero row in step 2 means an object was found after the
                ' tangent was set.
                FoundObjectRow = 0
            Case 2 ' get second end point
                MouseDownX = StartX
                MouseDownY = StartY
                MouseDownZ = StartZ
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the approximate Intersection point on the Object"
                        Exit Sub
                    Case Else
                        enterflag = 0
                End Select
                ' An object found during this step, or one found now with modifier value 3, ends
                ' the line where the tangent meets it; a failed intersection ends the command.
                If FoundObjectRow > 0 Then
                    LineProjectToObject(FoundObjectRow, LineEquation.slope, LineEquation.yint, LineEquation.x1, DirectionX, _
                            LineEquation.y1, DirectionY, CursorX, CursorY, newCursorX, newCursorY, ResetFlag)
                    If ResetFlag = True Then Exit Sub
                    CursorX = newCursorX : CursorY = newCursorY
                Else
                    If MouseDownShift = 3 Then
                        FindObject(15, 1, exitflag)
                        If exitflag = True Then Exit Sub
                        LineProjectToObject(FoundObjectRow, LineEquation.slope, LineEquation.yint, LineEquation.x1, DirectionX, _
                                LineEquation.y1, DirectionY, CursorX, CursorY, newCursorX, newCursorY, ResetFlag)
                        If ResetFlag = True Then Exit Sub
                        CursorX = newCursorX : CursorY = newCursorY
                    End If
                End If
                ' Runs on every path, including after a projection, so the end point is put on the
                ' line equation and gets its Z from there.
                ExtendLine(LineEquation.x1, LineEquation.y1, LineEquation.z1, LineEquation.slope, LineEquation.yint, _
                           LineEquation.grade, CursorX, CursorY, CursorX, CursorY, CursorZ)
                SearchObject.x1 = LineEquation.x1 : SearchObject.y1 = LineEquation.y1 : SearchObject.z1 = LineEquation.z1
                SearchObject.x2 = CursorX : SearchObject.y2 = CursorY : SearchObject.z2 = CursorZ : SearchObject.kc = 1
                SaveUndoAction("Line - Tangent")
                ' Trimming applies only when AutoTrim is on, the picked object was a circle and
                ' the tangent point was not a snapped end point.
                If AutoTrim = True And SearchType = 2 And SaveEndpointFlag = 0 Then
                    SaveObject(SearchObject, 0, ObjectRow, False, "", True, CurrentDrawingIndex)
                    GetObjectBox(0, CurrentDrawingIndex, BoundingBoxX, SearchRow)
                    DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, _
                            FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, SearchRow, False, 1)
                    NewArc = Drawings(CurrentDrawingIndex).ObjectArray(SearchRow)
                    deltaX = SearchObject.x1 - NewArc.x3
                    deltaY = SearchObject.y1 - NewArc.y3
                    tigr = Math.Sqrt(deltaX * deltaX + deltaY * deltaY)
                    Dim testx, testy As Single
                    If Math.Abs(NewArc.radius - tigr) < 0.01 Then
                        testx = SearchObject.x1 : testy = SearchObject.y1
                    Else
                        testx = SearchObject.x2 : testy = SearchObject.y2
                    End If
                    TrimArc(NewArc, SearchRow, ObjectRow, testx, testy)
                    ' The trimmed arc is saved only when its betapc and betapt differ by more than
                    ' 0.00001; otherwise the stored circle is left as it was.
                    If Math.Abs(NewArc.betapc - NewArc.betapt) > 0.00001 Then
                        SaveObject(NewArc, 1, SearchRow, False, "", True, CurrentDrawingIndex)
                    End If
                    DrawWindowMultiple(BoundingBoxX, True, True)
                Else
                    SaveObject(SearchObject, 0, ObjectRow, False, "Line Tangent", True, CurrentDrawingIndex)
                End If
                SetHighlightObject2 = ObjectRow
                ResetFlag = True
        End Select
    End Sub
    ''' <summary>
    ''' Two-point measuring command. The first point may be a free point, a snapped end point, or a
    ''' point on a line or circle. If it lies on a line or circle, the second point is kept on a
    ''' direction worked out the same way as in the perpendicular command. The result is not saved
    ''' with SaveObject: it is written into row 2 of the object array and shown in the data grid,
    ''' and the command then goes back to step 1 to measure again.
    ''' </summary>
    Sub CommandInfo(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)
        '----------------------------------------------------------------------
        Static LineMode As Boolean
        Static InfoObjectRow As Integer
        Static FirstX, FirstY, FirstZ As Single
        Static InfoSlope, InfoYint As Single
        Static BaseX, BaseY, BaseZ As Single
        Dim OBSave As ObjectType
        Dim lineDx, lineDy, lineGrade As Single
        Dim perpX1, perpY1, perpX2, perpY2 As Single
        Select Case ToolSetup.CommandStep
            ' Step 1 is handled like step 0, so each return to step 1 after a measurement clears
            ' the find state and starts a new measurement.
            Case 0, 1  'set up
                ToolSetup.ToolName = "Edit: Data Between Points"
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the First Point (<ctrl+> Cancels Find, <shift+> Get End)"
                LineMode = False : findflag = 6
                ToolSetup.AutoFindStep = findflag
                NoFindFigure = 0
                NoFindRow = 0
                FoundObjectRow = 0
                InfoObjectRow = 0
                ToolSetup.FoundObject1 = 0
                LineMode = False
            Case 2  'set up
                '---------------------------------
                ToolSetup.ToolName = "Edit: Data Between Points"
                ToolSetup.CommandStep = 3
                ToolSetup.DimensionStyle = 0
                ToolSetup.TracerType = 33
                ToolSetup.Instruction = "2. Select the Second Point (<ctrl+> Cancels Find, <shift+> Get End)."
                'getting first point
                FirstX = CursorX : FirstY = CursorY : FirstZ = CursorZ
                If MouseDownShift <> 2 Then
                    If enterflag = 1 Then
                        enterflag = 0
                    Else
                        FindObject(6, 0, exitflag)
                    End If
                    If FoundObjectRow > 0 And enterflag = 0 Then
                        ' With Shift+ the cursor is read again after FindObject, so a snapped end
                        ' point is used and line mode is not entered.
                        If MouseDownShift = 1 Then
                            FirstX = CursorX : FirstY = CursorY : FirstZ = CursorZ
                        Else
                            InfoObjectRow = FoundObjectRow
                            'determine if line or circle
                            Select Case FoundObjectType
                                Case 1
                                    l = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                                Case 2
                                    c = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                                    l = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                            End Select
                            Select Case FoundObjectType
                                Case 1
                                    GetLinePoint(FirstX, FirstY, l, FirstX, FirstY, FirstZ)
                                    If Math.Abs(l.x1 - FirstX) + Math.Abs(l.y1 - FirstY) < 0.001 Then
                                        TOMSWAP(l.x1, l.x2) : TOMSWAP(l.y1, l.y2) : TOMSWAP(l.z1, l.z2)
                                    End If
                                    ' As in the perpendicular command, the base point is one tenth
                                    ' of CRScale from the end away from the first point, and the
                                    ' base-to-first-point direction constrains the second point.
                                    CalcPerpOffset(l.x1, l.y1, FirstX, FirstY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 10, perpX1, perpY1, perpX2, perpY2)
                                    l.x1 = perpX2 : l.y1 = perpY2
                                Case 2
                                    GetCirclePoint(FirstX, FirstY, c, FirstX, FirstY, FirstZ)
                                    l.x1 = c.x3 : l.y1 = c.y3
                            End Select
                            l.z1 = FirstZ
                            CalcLine(l.x1, l.y1, l.z1, FirstX, FirstY, FirstZ, InfoSlope, InfoYint, lineDx, lineDy, lineGrade)
                            Tracerslope = InfoSlope
                            TracerYint = InfoYint
                            BaseX = l.x1 : BaseY = l.y1 : BaseZ = l.z1
                            l.x1 = FirstX : l.y1 = FirstY : l.z1 = FirstZ
                            CursorX = FirstX : CursorY = FirstY : CursorZ = FirstZ
                            MouseDownX = FirstX : MouseDownY = FirstY : MouseDownZ = FirstZ
                            FoundObjectType = 0
                            LineMode = True
                            ToolSetup.TracerType = 16
                            ToolSetup.DefaultCursor = 2
                            ' The find setting is changed so step 3 can pick an object to project
                            ' onto.
                            findflag = 15
                            ToolSetup.AutoFindStep = findflag
                            ToolSetup.FoundObject1 = FoundObjectRow
                            LineEquationSetup(FirstX, FirstY, FirstZ, InfoSlope, InfoYint, lineDx, lineDy, lineGrade, LineEquation)
                            lineGrade = 0
                        End If
                    End If
                End If
                DrawEndpointHighlight(FirstX, FirstY, FirstZ)
                ' Cleared so that a found point left over from this step is not taken as the
                ' second point.
                foundpointx = 0
                foundpointy = 0
                foundpointz = 0
                MouseDownX = FirstX
                MouseDownY = FirstY
                MouseDownZ = FirstZ
                MouseUpDown = 1
            Case 3 'insert
                ' By default the segment runs from the first point to the raw cursor; the branches
                ' below replace the end point when a find or line mode applies.
                OBSave.x2 = CursorX
                OBSave.y2 = CursorY
                OBSave.z2 = CursorZ
                OBSave.x1 = FirstX
                OBSave.y1 = FirstY
                OBSave.z1 = FirstZ
                OBSave.kc = 1
                '------------------
                If MouseDownShift <> 2 Then
                    If enterflag = 1 Then
                        enterflag = 0
                    Else
                        FindObject(6, 9, exitflag)
                    End If
                    If LineMode = True Then
                        If MouseDownShift = 1 Then
                            ' With no object found, Exit Select leaves the whole step without
                            ' storing anything, and CommandStep stays at 3 so the second point can
                            ' be picked again.
                            If FoundObjectRow <= 0 Then Exit Select
                            ' The intersection is written straight back into CursorX/CursorY; a
                            ' failed projection ends the command.
                            LineProjectToObject(FoundObjectRow, InfoSlope, InfoYint, FirstX, BaseX, FirstY, BaseY, CursorX, CursorY, CursorX, _
                              CursorY, ResetFlag)
                            If ResetFlag = True Then Exit Sub
                            OBSave.x1 = LineEquation.x1 : OBSave.y1 = LineEquation.y1 : OBSave.z1 = LineEquation.z1
                            OBSave.x2 = CursorX : OBSave.y2 = CursorY : OBSave.z2 = CursorZ
                        Else
                            ' In line mode without Shift+, the click is moved onto the stored
                            ' direction by ExtendLine.
                            ExtendLine(LineEquation.x1, LineEquation.y1, LineEquation.z1, LineEquation.slope, LineEquation.yint, _
                                       LineEquation.grade, CursorX, CursorY, CursorX, CursorY, CursorZ)
                            OBSave.x2 = CursorX : OBSave.y2 = CursorY : OBSave.z2 = CursorZ
                        End If
                    ElseIf MouseDownShift = 1 And FoundObjectRow > 0 Then
                        OBSave.x2 = foundpointx : OBSave.y2 = foundpointy : OBSave.z2 = foundpointz
                    End If
                End If
                ' The measured segment replaces whatever row 2 of the current drawing held; row 2
                ' is then highlighted and shown by SetUpObjectDGV.
                Drawings(CurrentDrawingIndex).ObjectArray(2) = OBSave
                HighlightObject = 2
                SetUpObjectDGV(2)
                SetHighlightObject2 = HighlightObject
                MouseMoveFlag = 0
                ' Going back to step 1 makes the next call run the setup again, so the tool keeps
                ' measuring until it is ended elsewhere.
                ToolSetup.CommandStep = 1
                ToolSetup.AutoFindStep = 0
                ToolSetup.TracerType = 0
                MasterControl(False)
        End Select
    End Sub
End Module
