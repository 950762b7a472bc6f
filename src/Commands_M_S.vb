Option Strict Off
Option Explicit On
''' <summary>
''' Each command here is a step machine. The caller runs the Sub once per click or entry, and
''' ToolSetup.CommandStep picks the step. Values a later step needs are kept in the module fields
''' below, which hold them until overwritten, even across runs of a command.
''' </summary>
Module Commands_M_S

    '------------------------------Command Spiral Freehand
    Private offsetsector As Integer 'side of the object chosen for the offset
    Private newoffsetnumber As Integer 'number of offsets to create
    Private offsetfigurerow As Integer 'figure being offset
    Private baseX As Single 'base point x (distance-angle)
    Private tangentX As Single 'tangent point x (spiral tangent)
    Private baseY As Single 'base point y (distance-angle)
    Private firstTangentX As Single 'first tangent point x (between tangents)
    Private tangentY As Single 'tangent point y (spiral tangent)
    Private tangentZ As Single 'tangent point z (spiral tangent)
    Private angleX As Single 'baseline angle point x (distance-angle)
    Private firstTangentY As Single 'first tangent point y (between tangents)
    Private angleY As Single 'baseline angle point y (distance-angle)
    Private secondTangentX As Single 'second tangent point x (between tangents)
    Private baselineAngle As Single 'baseline angle (distance-angle)
    Private secondTangentY As Single 'second tangent point y (between tangents)
    Public lastAngle As Single 'last entered angle (distance-angle)
    Private offsetoldrow As Integer 'row of the object being offset
    Private fenceShift As Integer 'shift state at the first fence corner
    Private fitFoundRow As Integer 'circle or spiral row (fit to tangent)
    Private fitFoundType As Integer 'circle or spiral type (fit to tangent)
    Private MirrorFlag As Integer 'matrix operation type
    Private tangentFoundRow As Integer 'object row (spiral tangent)
    Private pointDistance As Single 'entered distance (distance-angle)
    Private pointLength As Single 'point length (point on line or arc)
    Private temprowindex As Integer 'offset distance already entered

    'function to draw a spiral using freehand
    Public Sub SpiralFreehand(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)

        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Sprial: Freehand"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 7
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the first Tangent End Point"
                ToolSetup.AutoFindStep = 66 ' find endpoints
                findflag = 0

            Case 1
                ' enterflag 1 only asks for an end point and returns. On the next call enterflag 2
                ' snaps to the nearest end point before the cursor is used.
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                        'If not an end point, find object closest to entered location
                    Case 2
                        FindObject(4, 1, exitflag)
                        'EXIT IF NO OBJECT
                        If exitflag = True Then Exit Sub
                        enterflag = 0
                End Select
                findflag = 0
                enterflag = 0
                ' Point 1 is the first tangent end, point 2 the second, and the SC comes from the
                ' cursor at step 3.
                s.x1 = CursorX
                s.y1 = CursorY
                s.z1 = CursorZ
                ToolSetup.CommandStep = 2
                ToolSetup.TracerType = 27
                ToolSetup.Instruction = "2. Select the second Tangent End Point"

            Case 2
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                        'If not an end point, find object closest to entered location
                    Case 2
                        FindObject(4, 1, exitflag)
                        'EXIT IF NO OBJECT
                        If exitflag = True Then Exit Sub
                        enterflag = 0
                End Select
                findflag = 0
                enterflag = 0
                s.x2 = CursorX
                s.y2 = CursorY
                s.z2 = CursorZ
                ToolSetup.CommandStep = 3
                ToolSetup.TracerType = 14
                ToolSetup.Instruction = "3. Select the Spiral SC"

            Case 3
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                        'If not an end point, find object closest to entered location
                    Case 2
                        FindObject(4, 1, exitflag)
                        'EXIT IF NO OBJECT
                        If exitflag = True Then Exit Sub
                        enterflag = 0
                End Select
                ' CalcSpiralTS uses the cursor as the SC with both tangent ends; kc 3 marks the
                ' result as a spiral.
                CalcSpiralTS(CursorX, CursorY, s.x1, s.y1, s.z1, s.x2, s.y2, s.z2, s)
                s.kc = 3
                SaveObject(s, 0, SetHighlightObject2, True, "Create Spiral", True, CurrentDrawingIndex)
                ResetFlag = True
        End Select
    End Sub

    '----------------------------------Command Point: Distance-Angle
    'Creates a point from an entered point, distance and angle from base line
    'MasterCol = 62 Azimuth, otherwise Angle

    Public Sub CommandPointDistAng(ByRef ResetFlag As Boolean)
        Dim k As Integer
        Dim ang As Single
        Dim o As ObjectType : o = Nothing
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = IIf(MasterCol = 62, "Symbol: Distance-Azimuth", "Symbol: Distance-Angle")
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Base Point"
                ToolSetup.AutoFindStep = 66 'find endpoints
                Exit Sub
            Case 1
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                        'If not an end point, find object closest to entered location
                    Case 2
                        FindObject(4, 1, exitflag)
                        'EXIT IF NO OBJECT
                        If exitflag = True Then Exit Sub
                End Select
                baseX = CursorX
                baseY = CursorY
                ToolSetup.CommandStep = 2
                ToolSetup.GetFlag = 1
                ToolSetup.TracerType = 33
                ToolSetup.Instruction = "2. Select the Baseline Angle"
                findflag = 0
                ' In distance-angle mode the Sub returns here and waits for the baseline click. In
                ' azimuth mode it drops out of the Select straight into the entry loop with a zero
                ' baseline, so step 2 never runs.
                If MasterCol <> 62 Then Exit Sub
                'If AZIMUTH no baseline is needed
                baselineAngle = 0
            Case 2
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                        'If not an end point, find object closest to entered location
                    Case 2
                        FindObject(4, 1, exitflag)
                        'EXIT IF NO OBJECT
                        If exitflag = True Then Exit Sub
                End Select
                angleX = CursorX
                angleY = CursorY
                ' Atan of a ratio only returns -π/2 to π/2, so a half turn is added below when the
                ' baseline point lies to the left of the base point.
                baselineAngle = Math.Atan(CheckZero(baseY - angleY) / CheckZero(baseX - angleX))
                'angle from base AZIMUTH
                If baseX > angleX Then baselineAngle = baselineAngle + Math.PI
            Case 3
                'continue entering points
            Case Else
                Exit Sub
        End Select

        ' Keeps asking for distance and angle pairs, saving one point per pair from the same base
        ' point and baseline, until the dialog sets endflag to 1. CommandStep 3 makes a later call
        ' resume this loop.
        Do
            ToolSetup.CommandStep = 3
            ' The dialog is seeded with the previous entry, in degrees as typed.
            ang = lastAngle
            Dim yoffset As Single = GetYoffset(CurrentDrawingIndex)
            'The Graphics object
            Dim g As System.Drawing.Graphics = FormMain.PictureBox1.CreateGraphics()
            'SET SCALE AND CLIPPING
            SetScale(g, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
            Dim proppen As New System.Drawing.Pen(System.Drawing.Color.FromArgb(Talrarel.ObjectHighlightColor), 1.0!)
            ' Width is in drawing units: CRScale 500 on a 1000-pixel-wide box gives 1.0.
            proppen.Width = 2 * Drawings(CurrentDrawingIndex).DrawScreen.CRScale / FormMain.PictureBox1.ClientSize.Width
            proppen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot
            'length is 1/10 screen size
            Dim LengthOfLine As Single = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 10
            If MasterCol = 62 Then
                'draw the north line
                g.DrawLine(proppen, baseX, yoffset - baseY, baseX, yoffset - (baseY + Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 4))
                InputToolBarDialog(2, MouseDownX + LengthOfLine, MouseDownY - LengthOfLine, pointDistance, ang, 0, "Enter the Distance and Azimuth below", "Distance", "Azimuth", "", 1)
            Else
                'draw the baseline
                g.DrawLine(proppen, baseX, yoffset - baseY, angleX, yoffset - angleY)
                InputToolBarDialog(2, MouseDownX + LengthOfLine, MouseDownY - LengthOfLine, pointDistance, ang, 0, "Enter the Distance and Angle below", "Distance", "Angle", "", 1)
            End If
            If endflag = 1 Then
                endflag = 0
                ResetFlag = True
                proppen.Dispose()
                g.Dispose()
                Exit Do
            End If
            ' Stored before the radian conversion below, so the next prompt shows the value as
            ' entered.
            lastAngle = ang

            'convert degrees to radians from the baseline
            If MasterCol = 62 Then
                ' -0.017453293 is -π/180, so angles turn clockwise. Azimuth 0 gives π/2 (+y, along
                ' the north line drawn above). Azimuth 90 gives 0, so base (10,5) at distance 20
                ' lands at (30,5).
                ang = -0.017453293 * ang + CSng(Math.PI / 2) + baselineAngle
            Else
                ' The angle turns clockwise from the baseline: a baseline at 0 rad with angle 90
                ' gives -π/2, so the point goes toward -y.
                ang = -0.017453293 * ang + baselineAngle
            End If

            o.kc = 4
            o.x1 = baseX + (pointDistance * Math.Cos(ang))
            o.y1 = baseY + (pointDistance * Math.Sin(ang))
            o.z1 = 0
            'then save the object
            SaveObject(o, 0, k, True, "Point-Distance/Angle", True, CurrentDrawingIndex)
            TotalRefresh()
            proppen.Color = System.Drawing.Color.FromArgb(Talrarel.FigureHighlightColor)
            ' Drawn after TotalRefresh, so the refresh does not paint over the line from the base
            ' to the new point.
            g.DrawLine(proppen, baseX, yoffset - baseY, o.x1, yoffset - o.y1)
            SetUpObjectDGV(k)
            'Dispose of the Graphics object.
            proppen.Dispose()
            g.Dispose()
        Loop

    End Sub

    '---------------------------Command Point on Line or Arc
    'Finds the mouse down on a line or arc, or if DimPoint is Engaged
    ' then the point in between the entered length, on the line or arc
    Public Sub CommandPointOnLineArc(ByRef ResetFlag As Boolean, ByRef objectToHighlight As Integer)
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Symbol: Point on Line or Arc"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 10
                ToolSetup.DefaultCursor = 0
                ToolSetup.TracerType = 0
                findflag = 15
                ToolSetup.AutoFindStep = findflag
                If SetDimension.PointLength.OnOff = True Then
                    ToolSetup.Instruction = "1. Select the Line or Arc End Point"
                Else
                    ToolSetup.Instruction = "1. Select the Point on the Line or Arc"
                End If
            Case 1
                '-------------DIMPOINT enabled
                If SetDimension.PointLength.OnOff = True Then
                    Select Case enterflag
                        Case 1
                            enterflag = 2
                            ToolSetup.Instruction = "Select the End Point on the Line"
                            Exit Sub
                        Case 2
                            enterflag = 0
                            FindObject(4, 1, exitflag)
                            'EXIT IF NO OBJECT
                            If exitflag = True Then Exit Sub
                        ' Picks a line or arc first, then snaps to its nearest end point. Only the
                        ' second call's exitflag decides whether to stop.
                        Case Else
                            'Find kc 1,2 only
                            FindObject(15, 1, exitflag)
                            FindObject(4, 1, exitflag)
                            'EXIT IF NO OBJECT
                            If exitflag = True Then Exit Sub
                    End Select
                    Select Case Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc
                        Case 1
                            o = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                            Dim zangzx, zangxy, deltax, deltay, deltaz As Single
                            CalcLine(o.x1, o.y1, o.z1, o.x2, o.y2, o.z2, zangzx, zangxy, deltax, deltay, deltaz)
                            ' Within 0.01 (|dx|+|dy|) of point 2 the direction is reversed. The
                            ' length is then stepped off from point 2 the opposite way to a step
                            ' from point 1.
                            If Math.Abs(MouseDownX - o.x2) + Math.Abs(MouseDownY - o.y2) < 0.01 Then
                                deltax = -deltax
                                deltay = -deltay
                                deltaz = -deltaz
                            End If
                            pointLength = SetDimension.PointLength.Value
                            ' Returns before saving, with the step left at 1.
                            If endflag = 1 Then Exit Sub
                            Dim distance As Single
                            distance = Math.Sqrt(deltax * deltax + deltay * deltay + deltaz * deltaz)
                            ' Delta divided by its own length is a unit vector, so a length of 3
                            ' moves 3 units from the clicked point.
                            o.x1 = MouseDownX + (deltax * pointLength / distance)
                            o.y1 = MouseDownY + (deltay * pointLength / distance)
                            o.z1 = MouseDownZ + (deltaz * pointLength / distance)
                            o.kc = 4
                        Case 2
                            pointLength = SetDimension.PointLength.Value
                            o = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                            CalcCirclePoint(o, pointLength, o.x1, o.y1, o.z1)
                            o.kc = 4
                        ' Any other object type sets exitflag and saves nothing.
                        Case Else
                            exitflag = True
                            Exit Sub
                    End Select
                Else
                    '----------------------------------------no dimpoint enabled

                    'GET THE OBJECT ON WHICH TO ADD THE POINT
                    Select Case enterflag
                        Case 1
                            enterflag = 2
                            ToolSetup.Instruction = "Select the End Point"
                            Exit Sub
                        ' enterflag 2 keeps the object found on the earlier call.
                        Case 2
                            enterflag = 0
                        Case Else
                            FindObject(15, 1, exitflag)
                            'EXIT IF NO OBJECT
                            If exitflag = True Then Exit Sub
                    End Select

                    'check that the found object is a kc=1 or 2
                    o = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                    ' The found object's record is copied and only its point 1 is replaced. kc 4
                    ' below turns the copy into a point.
                    Select Case Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc
                        Case 1
                            'Find the part of the line encompassing the cursor x,y
                            GetLinePoint(CursorX, CursorY, o, o.x1, o.y1, o.z1)
                        Case 2
                            GetCirclePoint(CursorX, CursorY, o, o.x1, o.y1, o.z1)
                    End Select
                End If
                ' kc 4 is the point type; every point command in this module saves with it.
                o.kc = 4
                SaveObject(o, 0, objectToHighlight, True, "Point on Line or Arc", True, CurrentDrawingIndex)
                ResetFlag = True
        End Select
    End Sub

    '----------------------Command Point at Radius
    'Located at a center of the specified circle
    Public Sub CommandPointAtRadius(ByRef ResetFlag As Boolean, ByRef objectToHighlight As Integer)
        Dim o As ObjectType = Nothing
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Symbol: Radius Point"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 0
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Circle for Center Point"
                ToolSetup.AutoFindStep = 2
                findflag = 2
            Case 1
                Select Case enterflag
                    Case 1
                        ' enterflag 1 uses the object found on the earlier call.
                        enterflag = 0
                    Case Else
                        FindObject(2, 1, exitflag)
                        'EXIT IF NO OBJECT
                        If exitflag = True Then Exit Sub
                End Select
                o.kc = 4
                ' x3 and y3 are read as the circle centre. z1 is set to 0, not to the circle's
                ' elevation.
                o.x1 = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).x3
                o.y1 = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).y3
                o.z1 = 0
                SaveObject(o, 0, objectToHighlight, True, "Point at Circle Center", True, CurrentDrawingIndex)
                ResetFlag = True
        End Select
    End Sub

    '-----------------------Command Symbol
    'Places the symbol selected on the Symbols toolbar
    Public Sub CommandSymbols(ByRef ResetFlag As Boolean, ByRef SetHighlightObjectRow2 As Integer)
        Dim o As ObjectType = Nothing
        ' Shows the Symbols toolbar if it is hidden and lays the form out again, since step 1
        ' reads the symbol chosen on it.
        If FormMain.SymbolsToolbar.Visible = False Then
            FormMain.SymbolsToolbar.Visible = True
            FormMain.FormMainResize(False)
        End If

        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Symbol: at Point"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 14
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select a Symbol on the Toolbar, then Select the Location."
                ToolSetup.AutoFindStep = 66 'find endpoints
            Case 1
                Select Case enterflag
                    Case 1
                        enterflag = 0
                End Select
                'make object from symbol number
                pt = MakeObjectFromSymbolNumber(Talrarel.SymbolsObjectNumber)
                'symbol size
                If SetDimension.PointRadius.OnOff = True Then
                    ' A fixed radius from the settings skips the size click for every symbol.
                    pt.radius = SetDimension.PointRadius.Value
                Else
                    ' Symbols numbered above 1 without a fixed radius need a second click for
                    ' size, and the insertion point is kept in pt until then. Symbol 1 and lower
                    ' take a default size.
                    If Talrarel.SymbolsObjectNumber > 1 Then
                        pt.x1 = CursorX
                        pt.y1 = CursorY
                        ToolSetup.Instruction = "2. Select the Size."
                        ToolSetup.CommandStep = 2
                        ToolSetup.TracerType = 39
                        ToolSetup.GetFlag = 1
                        enterflag = 0
                        Exit Sub
                    End If
                    'default only for station label symbol
                    pt.radius = Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 100
                End If
                If SetDimension.Elevation.OnOff = True Then
                    ' A fixed elevation wins over the terrain value.
                    pt.z1 = SetDimension.Elevation.Value
                Else
                    ' A result of -99.9 leaves z1 as the symbol object came.
                    Dim zang As Single = CheckTerrainElevation(pt.x1, pt.y1)
                    If zang <> -99.9! Then
                        pt.z1 = zang
                    End If
                End If
                ' CommandStep stays 1 and ResetFlag is not set here, so the next click places
                ' another symbol. Only step 2 sets ResetFlag.
                SaveObject(pt, 0, SetHighlightObjectRow2, True, "Create Symbol", True, CurrentDrawingIndex)
            Case 2
                ' The radius is the distance from the insertion point to the size click.
                pt.radius = Math.Sqrt(((pt.x1 - CursorX) ^ 2) + ((pt.y1 - CursorY) ^ 2))
                ' Rotation is in degrees (57.29577952 = 180/π). A size click straight above the
                ' insertion point gives 0; straight to the right gives -270.
                pt.Rotation = -((Math.Atan2(pt.y1 - CursorY, pt.x1 - CursorX) + (Math.PI / 2)) * 57.29577952)
                If SetDimension.Elevation.OnOff = True Then
                    pt.z1 = SetDimension.Elevation.Value
                Else
                    Dim zang As Single = CheckTerrainElevation(pt.x1, pt.y1)
                    If zang <> -99.9! Then
                        pt.z1 = zang
                    End If
                End If
                SaveObject(pt, 0, SetHighlightObjectRow2, True, "Create Symbol", True, CurrentDrawingIndex)
                ResetFlag = True
        End Select
    End Sub

    '------------------------------Command Spiral between Tangents----------------------------------------
    'Creates a SPIRAL BETWEEN TANGENTS
    Public Sub SpiralBetweenTangents(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)
        Dim s2, s3 As ObjectType
        Dim ReverseFlag As Boolean
        Dim line, k, k2 As Integer
        Dim sp As ObjectType : sp = Nothing
        Select Case ToolSetup.CommandStep
            Case 0
                'Create a figure either between two tangent figures, or with a arc between two tangent figures
                Select Case MasterCol
                    Case 57     'Between Tangents w/Spiral
                        ToolSetup.ToolName = "Sprial: Between Tangents"
                    Case Else     'Between Tangents w/Arc
                        ToolSetup.ToolName = "Sprial: Between Tangents w/Arc"
                End Select
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 8
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the First Tangent of the Sprials"
                findflag = 1
                ToolSetup.AutoFindStep = findflag
            Case 1
                If enterflag = 0 Then
                    FindObject(7, 1, exitflag)
                    'EXIT IF NO OBJECT
                    If exitflag = True Then Exit Sub
                End If
                'save the found tangent point
                firstTangentX = foundpointx
                firstTangentY = foundpointy
                enterflag = 0
                ToolSetup.CommandStep = 2
                ToolSetup.Instruction = "2. Select the Second Tangent"
                ToolSetup.TracerType = 28
                ToolSetup.FoundObject1 = FoundObjectRow
            Case 2
                If enterflag = 0 Then
                    FindObject(7, 1, exitflag)
                    'EXIT IF NO OBJECT
                    If exitflag = True Then Exit Sub
                Else
                    MouseUpDown = 1
                    enterflag = 0
                End If
                'save the found tangent point
                secondTangentX = foundpointx
                secondTangentY = foundpointy
                FirstTracer = 0
                ToolSetup.CommandStep = 3
                Dim reversespiral As String = ""
                If MasterCol = 58 Then reversespiral = "(Alt+ Reverse)"
                ToolSetup.Instruction = "3. Select the Spiral Positions" + Talrarel.AutoTrimState + reversespiral
                ToolSetup.DefaultCursor = 2
                ToolSetup.AutoFindStep = 0
                ToolSetup.FoundObject2 = FoundObjectRow
                ' The found row and highlight are cleared after the second tangent row is kept, so
                ' step 3 works only from the two saved rows.
                FoundObjectRow = 0
                HighlightObject = 0
                Select Case MasterCol
                    Case 57     'Between Tangents w/Spiral
                        ToolSetup.TracerType = 9
                    Case Else     'Between Tangents w/Arc
                        ToolSetup.TracerType = 10
                End Select
            Case 3
                'Central Angle Selected, create the object, insert it, then break up the tangents.
                If MasterCol = 58 Then
                    ReverseFlag = True
                Else
                    ReverseFlag = False
                End If
                ' ReverseFlag is true only for MasterCol 58.
                CalcSpiral2tan(ToolSetup.FoundObject1, ToolSetup.FoundObject2, ReverseFlag, s2, s3, sp)

                Dim Answer As Integer
                ' Any nonzero endflag from CalcSpiral2tan is reported as parallel tangents. The
                ' command then ends before any undo step or object is saved.
                If endflag > 0 Then
                    Beep()
                    endflag = 0
                    Answer = MsgBox("Parallel objects selected, aborting command", MsgBoxStyle.Exclamation, "Talrarel: Spiral Between Tangents")
                    ResetFlag = True
                    Exit Sub
                End If

                'save the undo action
                SaveUndoAction("Spirals Between Tangents")
                'Insert the Spirals into the drawing
                If MasterCol = 58 Then SaveObject(sp, 0, line, False, "", True, CurrentDrawingIndex)
                ' sp, saved just above, is saved only for MasterCol 58. One undo step covers
                ' everything saved here and the trimmed tangents below.
                SaveObject(s2, 0, k, False, "", True, CurrentDrawingIndex)
                SaveObject(s3, 0, k2, False, "", True, CurrentDrawingIndex)

                If AutoTrim = True Then

                    Dim TanBox1, TanBox2 As BoxType
                    Dim zC11, zC12, zC21, zC22, zdx, zdy, zdz As Single
                    Dim ztol As Single
                    Dim lineTan2 As ObjectType

                    ' Boxes are taken before trimming, so the redraw at the end covers the
                    ' tangents' extent before they were cut.
                    GetObjectBox(0, CurrentDrawingIndex, TanBox1, ToolSetup.FoundObject1)
                    GetObjectBox(0, CurrentDrawingIndex, TanBox2, ToolSetup.FoundObject2)
                    l = Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1)
                    CalcLine(l.x1, l.y1, l.z1, l.x2, l.y2, l.z2, zC11, zC12, zdx, zdy, zdz)
                    'don't get parallel lines
                    If Math.Abs(zC11) > 99999 Then zC11 = 99999
                    If Math.Abs(zC11) < 0.00001 Then zC11 = 0
                    CalcLine(l.x1, l.y1, l.z1, s2.x2, s2.y2, s2.z2, zC21, zC22, zdx, zdy, zdz)
                    'don't get parallel lines
                    If Math.Abs(zC21) > 99999 Then zC21 = 99999
                    If Math.Abs(zC21) < 0.00001 Then zC21 = 0
                    ' The tolerance is 10 when both values exceed 9999, otherwise 0.01.
                    ztol = IIf(Math.Abs(zC11) > 9999 And Math.Abs(zC21) > 9999, 10, 0.01)

                    ' Matching values mean s2's point 2 lies in tangent 1's direction from tangent
                    ' 1's point 1. In that case s2 trims tangent 1 and s3 trims tangent 2;
                    ' otherwise the pairing is crossed.
                    If Math.Abs(zC11 - zC21) < ztol Then
                        'Line  12
                        lineTan2 = Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1)
                        TrimLine(lineTan2, ToolSetup.FoundObject1, k, s2.x2, s2.y2)
                        SaveObject(lineTan2, 1, ToolSetup.FoundObject1, False, "", True, CurrentDrawingIndex)
                        'Line  34
                        lineTan2 = Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject2)
                        TrimLine(lineTan2, ToolSetup.FoundObject2, k2, s3.x2, s3.y2)
                        SaveObject(lineTan2, 1, ToolSetup.FoundObject2, False, "", True, CurrentDrawingIndex)
                    Else
                        'Line 34
                        lineTan2 = Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject2)
                        TrimLine(lineTan2, ToolSetup.FoundObject2, k, s2.x2, s2.y2)
                        SaveObject(lineTan2, 1, ToolSetup.FoundObject2, False, "", True, CurrentDrawingIndex)
                        'Line 12
                        lineTan2 = Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1)
                        TrimLine(lineTan2, ToolSetup.FoundObject1, k2, s3.x2, s3.y2)
                        SaveObject(lineTan2, 1, ToolSetup.FoundObject1, False, "", True, CurrentDrawingIndex)
                    End If
                    DrawWindowMultiple(TanBox1, True, False)
                    DrawWindowMultiple(TanBox2, True, True)
                End If

                ResetFlag = True
                ' The first spiral is highlighted.
                SetHighlightObject2 = k
        End Select
    End Sub

    '---------------------------------------------Command Spiral fit to tangent w/arc-----------------------------------------------------------------
    'fit a symmetric spiral between two finished and unfinished figures
    ' Uses a radius/gradient equation to find a spiral that fits the conditions
    Public Sub SpiralFitToTangent(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)
        Dim cangle, dangle, dx, dy, dz, grad As Single
        Dim spiraltype, temp1 As Integer
        Dim objradial, ObjUnfinished As ObjectType
        Dim findradial As Single
        Dim gradientcalc As Single
        Select Case ToolSetup.CommandStep
            Case 0
                'Create a figure by fitting into a tangent (creates a figure by defining the SC)
                Select Case MasterCol
                    Case 55 'Parallel to Tangent
                        ToolSetup.ToolName = "Sprial: Parallel to Tangent"
                    Case Else 'FIT TO TANGENT
                        ToolSetup.ToolName = "Sprial: Fit to Tangent"
                End Select
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                findflag = 19 'find a unfinished arc endpoint or a circle
                ToolSetup.AutoFindStep = findflag
                ToolSetup.Instruction = "1. Select a Circle or Spiral End Point for the SC"
            Case 1
                Select Case enterflag
                    Case 1
                        enterflag = 0
                    Case Else
                        FindObject(6, 1, exitflag)
                        'EXIT IF NO OBJECT
                        If exitflag = True Then Exit Sub
                End Select
                'make sure that the one is a circle or spiral
                Select Case FoundObjectType
                    Case 2, 3 'CIRCLE, SPIRAL
                        'do nothing
                    Case Else
                        Beep()
                        ToolSetup.Instruction = "You must select a CIRCLE or SPIRAL end point"
                        Exit Sub
                End Select
                'save the circle or spiral
                fitFoundRow = FoundObjectRow
                fitFoundType = FoundObjectType
                enterflag = 0
                findflag = 1
                ToolSetup.Instruction = "2. Select the TANGENT LINE near the New Spiral TS"
                ToolSetup.CommandStep = 2
                ToolSetup.AutoFindStep = 1    'find lines at next trace
                ToolSetup.TracerType = 28
                ToolSetup.FoundObject1 = FoundObjectRow
                ToolSetup.FoundObject1 = FoundObjectRow
            Case 2
                Select Case enterflag
                    Case 1
                        enterflag = 0
                    Case Else
                        FindObject(1, 1, exitflag)
                        'EXIT IF NO OBJECT
                        If exitflag = True Then Exit Sub
                End Select
                ToolSetup.FoundObject1 = FoundObjectRow

                Select Case MasterCol
                    Case 55
                        spiraltype = 1 'create a spiral parallel to a tangent
                    Case Else
                        spiraltype = 0 'fit to tangent or fit to line
                End Select
                ' objradial is the circle or spiral from step 1; ObjUnfinished is the tangent line
                ' from step 2.
                objradial = Drawings(CurrentDrawingIndex).ObjectArray(fitFoundRow)
                ObjUnfinished = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                'Calculate the spiral variables
                CalcSpiralFitSC(objradial, foundpointx, foundpointy, ObjUnfinished, spiraltype, o)
                o.x1 = foundpointx
                o.y1 = foundpointy
                'calculate the gradient using the arc and spiral stationing
                If spiraltype = 1 Then
                    ' The spiral starts at whichever arc end it touches (within 0.0001). dz is
                    ' that end's elevation minus the other end's.
                    If Math.Abs(o.x1 - objradial.x1) + Math.Abs(o.y1 - objradial.y1) < 0.0001 Then
                        o.z1 = objradial.z1
                        dz = (objradial.z1 - objradial.z2)
                    Else
                        o.z1 = objradial.z2
                        dz = (objradial.z2 - objradial.z1)
                    End If
                    ' Central angle, wrapped past 2π when betapc is not above betapt: betapc 0.5
                    ' and betapt 5.5 give 0.5 + 6.2832 - 5.5 = 1.2832.
                    If (objradial.betapc > objradial.betapt) Then
                        cangle = objradial.betapc - objradial.betapt
                    Else
                        cangle = objradial.betapc + (2 * CSng(Math.PI)) - objradial.betapt
                    End If
                    ' Arc length: radius 100 and angle 0.5 give 50, and dz 2 over that gives a
                    ' grade of 0.04.
                    dangle = (objradial.radius * cangle)

                    grad = dz / dangle
                    ' The grade is carried over o.x3: x3 100 at 0.04 raises z2 by 4.
                    o.z2 = o.z1 + (o.x3 * grad)
                Else
                    'fit to tangent...TS is in the Radial at the gradient
                    'calculate the gradient using the line gradient
                    GetLinePoint(o.x2, o.y2, ObjUnfinished, 0, 0, o.z2)
                    ' The grade is rise over the line's plan length: a 3-by-4 run of 5 that rises
                    ' 1 gives 0.2.
                    dx = (ObjUnfinished.x2 - ObjUnfinished.x1)
                    dy = (ObjUnfinished.y2 - ObjUnfinished.y1)
                    dangle = Math.Sqrt((dx * dx) + (dy * dy))   'distance for all
                    grad = (ObjUnfinished.z2 - ObjUnfinished.z1) / dangle
                    o.z1 = o.z2 + (o.x3 * grad)
                End If
                o.kc = 3
                SaveUndoAction("Spiral Fit to Tangent")
                ' Trimming applies only in the parallel-to-tangent mode.
                If AutoTrim = True And MasterCol = 55 Then
                    SaveObject(o, 0, temp1, False, "Spiral Fit to Tangent", False, CurrentDrawingIndex)
                    DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, FoundObjectRow, False, 1)
                    Dim r12box, r34box As BoxType
                    GetObjectBox(0, CurrentDrawingIndex, r12box, FoundObjectRow)
                    GetObjectBox(0, CurrentDrawingIndex, r34box, temp1)
                    ' FoundObjectRow is still the tangent line picked at step 2, so that line is
                    ' trimmed to the spiral's point 2.
                    Dim tangentLine As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                    TrimLine(tangentLine, FoundObjectRow, temp1, o.x2, o.y2)
                    SaveObject(tangentLine, 1, FoundObjectRow, False, "", True, CurrentDrawingIndex)
                    DrawWindowMultiple(r12box, True, False)
                    DrawWindowMultiple(r34box, True, True)
                Else
                    'Save the object in the system
                    SaveObject(o, 0, temp1, False, "Spiral Fit to Tangent", True, CurrentDrawingIndex)
                End If

                'WARNING IF THE CIRCLE HAS LESS RADIUS THEN THE SPIRAL THEN A WARNING MESSAGE IS GIVEN
                findradial = objradial.radius
                ' |x3 / (2·y3)|: x3 120 and y3 0.2 give 300. A radius of 400 exceeds that by more
                ' than 0.01, so the caution is shown.
                gradientcalc = Math.Abs(o.x3 / (2 * o.y3))
                If findradial - gradientcalc > 0.01 Then
                    Dim MsgText As String
                    MsgText = "Caution: Spiral Radius is less than attached circle radius." + vbCr + vbCr + "Spiral Radius = " + StrgNum(gradientcalc) + vbCr + "Circle Radius = " + StrgNum(findradial)
                    Dim Answer As Integer = MsgBox(MsgText, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Spiral Warning")
                End If

                SetHighlightObject2 = temp1
                ResetFlag = True
        End Select
    End Sub

    '---------------------------------------------Command SPIRAL TANGENT-------------------------------------------
    'Adds a spiral to a Line, Circle, or Spiral
    Public Sub SpiralTangent(ByRef ResetFlag As Boolean, ByRef SaveOldPosition As Integer, ByRef DrawOldPosition As Boolean, ByRef DrawNewPosition As Integer, ByRef SetHighlightObject2 As Integer)
        Dim deltax, deltay As Single
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Spiral: Tangent"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1       'get the function flag
                ToolSetup.DimensionStyle = 7
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select a Line, Circle, or Spiral"
                ToolSetup.AutoFindStep = 10 'find any end point
                findflag = 6 'find kc = 1,2,3
            Case 1
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                    Case 2
                        FindObject(4, 1, exitflag)
                        'EXIT IF NO OBJECT
                        If exitflag = True Then
                            ResetFlag = True
                            Exit Sub
                        End If
                    Case Else
                        ' With endpointflag set, the end point found on the trace is used as is
                        ' and no search runs.
                        If endpointflag = 0 Then
                            FindObject(5, 1, exitflag)
                            'EXIT IF NO OBJECT
                            If exitflag = True Then
                                ResetFlag = True
                                Exit Sub
                            End If
                        End If
                End Select
                'Draw a spiral from an endpoint (line, circle, or unfinished spiral)
                tangentFoundRow = FoundObjectRow
                s = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                'CHECK WHAT ENDPOINT
                Select Case FoundObjectType
                    Case 1      'spiral to line endpoint
                        'set line to be tangent to an end point (to allow tangent to same line
                        If endpointflag = 1 Then
                            ' If the chosen end is point 1, the ends are swapped so the chosen end
                            ' sits in point 2.
                            If Math.Abs(s.x1 - foundpointx) + Math.Abs(s.y1 - foundpointy) < 0.01 Then
                                TOMSWAP(s.x1, s.x2)
                                TOMSWAP(s.y1, s.y2)
                                TOMSWAP(s.z1, s.z2)
                            End If
                        Else
                            'otherwise need to create the endpoint
                            GetLinePoint(CursorX, CursorY, s, s.x2, s.y2, s.z2)
                        End If
                        foundpointx = s.x2
                        foundpointy = s.y2
                        foundpointz = s.z2
                        ToolSetup.TracerType = 14
                    Case 2      'spiral to a circle center
                        If endpointflag = 1 Then
                            s.x2 = foundpointx
                            s.y2 = foundpointy
                            s.z2 = foundpointz
                        Else
                            'need to create the point from the circle
                            GetCirclePoint(CursorX, CursorY, s, s.x2, s.y2, s.z2)
                        End If
                        ' Point 1 becomes the circle centre. Its z is set back from z2 by the
                        ' object's grade over the centre-to-point distance: grade 0.02 over 50
                        ' gives z1 = z2 - 1.
                        s.x1 = s.x3
                        s.y1 = s.y3
                        Dim grade1, CurrentGradient, grade3 As Single
                        CalcObjectGradeEquation(CurrentDrawingIndex, FoundObjectRow, grade1, CurrentGradient, grade3)
                        deltax = Math.Abs(s.x1 - s.x2)
                        deltay = Math.Abs(s.y1 - s.y2)
                        Dim distance As Single = Math.Sqrt(deltax * deltax + deltay * deltay)
                        'fix the z1
                        s.z1 = s.z2 - (CurrentGradient * distance)
                        ToolSetup.TracerType = 15
                        foundpointx = s.x2
                        foundpointy = s.y2
                        foundpointz = s.z2
                    Case 3      'spiral to a spiral TS
                        If endpointflag = 0 Then
                            FindObject(4, 1, exitflag)
                            'EXIT IF NO OBJECT
                            If exitflag = True Then Exit Sub
                            s = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                        End If
                        If Math.Abs(foundpointx - s.x1) + Math.Abs(foundpointy - s.y1) < 0.001 Then
                            Dim radiusX, radiusY As Single
                            CalcSpiralRadius(Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).x1, Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).y1, Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).x3, Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).y3, Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).z3, radiusX, radiusY)
                            'end point SC
                            deltax = s.x1 - radiusX
                            deltay = s.y1 - radiusY
                            ' Point 2 is point 1 mirrored away from the radius point: x1 10 with
                            ' radiusX 4 gives x2 16.
                            s.x2 = s.x1 + deltax
                            s.y2 = s.y1 + deltay
                            'fix the z2
                            Dim grade1, currentGradient, grade3 As Single
                            CalcObjectGradeEquation(CurrentDrawingIndex, FoundObjectRow, grade1, currentGradient, grade3)
                            deltax = Math.Abs(s.x1 - s.x2)
                            deltay = Math.Abs(s.y1 - s.y2)
                            Dim distance As Single = Math.Sqrt(deltax * deltax + deltay * deltay)
                            s.z2 = s.z1 + (currentGradient * distance)
                            ToolSetup.TracerType = 15 'for trace search
                        Else
                            's.x1 is the SPIRAL SC
                            s.x1 = s.x2
                            s.y1 = s.y2
                            's.x2 is the TS
                            s.x2 = s.x1 + s.x3 * Math.Sin(s.z3)
                            s.y2 = s.y1 + s.x3 * Math.Cos(s.z3)
                            'fix the z2
                            Dim grade1, currentGradient, currentgrade3 As Single
                            CalcObjectGradeEquation(CurrentDrawingIndex, FoundObjectRow, grade1, currentGradient, currentgrade3)
                            deltax = Math.Abs(s.x1 - s.x2)
                            deltay = Math.Abs(s.y1 - s.y2)
                            Dim distance As Single = Math.Sqrt(deltax * deltax + deltay * deltay)

                            ' z1 takes the old z2 before z2 is recomputed, matching the move of
                            ' point 2 into point 1 above.
                            s.z1 = s.z2
                            s.z2 = s.z1 + (currentGradient * distance)
                            ToolSetup.TracerType = 14 'for trace search
                        End If
                        foundpointx = s.x1
                        foundpointy = s.y1
                        foundpointz = s.z1
                    Case Else
                        Beep()
                        Exit Sub
                End Select
                tangentX = foundpointx
                tangentY = foundpointy
                tangentZ = foundpointz

                'check if the first row is already in tangent spiral
                If Math.Abs(s.x1 - foundpointx) + Math.Abs(s.y1 - foundpointy) > 0.01 Then
                    TOMSWAP(s.x1, s.x2)
                    TOMSWAP(s.y1, s.y2)
                    TOMSWAP(s.z1, s.z2)
                End If

                'now TS is in point 1
                findflag = 0
                enterflag = 0
                ToolSetup.DefaultCursor = 2
                ' Step 2 is skipped; step 3 takes the opposite spiral end.
                ToolSetup.CommandStep = 3
                ToolSetup.Instruction = "2. Select the opposite Spiral End Point" + Talrarel.AutoTrimState
                ToolSetup.FoundObject1 = FoundObjectRow
                SaveOldPosition = FoundObjectRow
                Dim temp1 = 0
                Dim temp2 = 0
                AutoFindHighlightObject = 0
            Case 3
                Dim k As Integer
                ' TracerType was set at step 1: 14 for a line or a spiral's far end, 15 for a
                ' circle or a spiral's point 1.
                If ToolSetup.TracerType = 14 Then
                    'Tracing between spiral TS spiral CR
                    CalcSpiralTS(CursorX, CursorY, s.x1, s.y1, s.z1, s.x2, s.y2, s.z2, s)
                Else
                    'Tracing from spiral SC spiral TS, do not change type of spiral, tangent entry
                    CalcSpiralSC(CursorX, CursorY, s.x1, s.y1, s.z1, s.x2, s.y2, s.z2, s)
                End If
                s.kc = 3

                'save a undo action
                SaveUndoAction("Spiral Tangent")

                If AutoTrim = True Then
                    SaveObject(s, 0, k, False, "", True, CurrentDrawingIndex)
                    DrawObjectWithLabels(0, m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, CurrentDrawingIndex, 0, tangentFoundRow, False, 1)
                    Select Case Drawings(CurrentDrawingIndex).ObjectArray(tangentFoundRow).kc
                        Case 1 'Line
                            Dim s1 As ObjectType
                            s1 = Drawings(CurrentDrawingIndex).ObjectArray(tangentFoundRow)
                            'trim to tangent point
                            TrimLine(s1, tangentFoundRow, k, tangentX, tangentY)
                            'only save if object is drawn
                            Dim xdif As Single = Math.Abs(s1.x1 - s1.x2)
                            Dim ydif As Single = Math.Abs(s1.y1 - s1.y2)
                            ' A trimmed line is saved only if it still has length (|dx|+|dy| over
                            ' 0.00001). Otherwise the stored line is left as it was.
                            If xdif + ydif > 0.00001 Then
                                SaveObject(s1, 1, tangentFoundRow, False, "", False, CurrentDrawingIndex)
                            End If
                        Case 2 'circle
                            Dim s1 As ObjectType
                            s1 = Drawings(CurrentDrawingIndex).ObjectArray(tangentFoundRow)
                            TrimArc(s1, tangentFoundRow, k, tangentX, tangentY)
                            ' The same applies to an arc: it is saved only if its angle span is
                            ' still over 0.00001.
                            If Math.Abs(s1.betapc - s1.betapt) > 0.00001 Then
                                SaveObject(s1, 1, tangentFoundRow, False, "", False, CurrentDrawingIndex)
                            End If
                    End Select
                    DrawOldPosition = True
                    DrawNewPosition = tangentFoundRow

                Else
                    'do not trim at tangent point. Symbol is in new position
                    SaveObject(s, 0, k, False, "Sprial Tangent to Object", True, CurrentDrawingIndex)
                End If

                SetHighlightObject2 = k
                ResetFlag = True
        End Select
    End Sub

    '------------------------------Command Change Matrix--------------------------------------------------
    'Rotate/Scale/Flip X/Flip Y An Object or Figure
    'examples of master light values
    'MasterCol = 6      ROTATE
    'MasterCol = 7      SIZE
    'MasterCol = 8      FLIP X
    'MasterCol = 9      FLIP Y
    Public Sub CommandMatrixChange(ByRef ResetFlag As Boolean, ByRef SetHighlightObjectRow As Integer)
        Dim figrow As Integer
        Dim str As String
        Dim r1sbox As BoxType
        Select Case ToolSetup.CommandStep
            Case 0
                Select Case MasterCol
                    Case 6
                        ' MirrorFlag codes passed to MatrixObject: rotate 3, size 1, flip X 2,
                        ' flip Y 5.
                        MirrorFlag = 3
                        ToolSetup.ToolName = "Edit: Rotate"
                        findflag = 13 'find kc=1,2,3,6
                    Case 7
                        MirrorFlag = 1
                        ToolSetup.ToolName = "Edit: Size"
                        findflag = 13 'find kc=1,2,3,6
                    Case 8
                        MirrorFlag = 2
                        ToolSetup.ToolName = "Edit: Flip X"
                        findflag = 18 'find kc=6,7
                    Case 9
                        MirrorFlag = 5
                        ToolSetup.ToolName = "Edit: Flip Y"
                        findflag = 18 'find kc=6,7
                    Case Else
                        Exit Sub
                End Select
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 0
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the Pivot End Point"
                ToolSetup.AutoFindStep = findflag
            Case 1
                If enterflag = 0 Then
                    FindObject(findflag, 1, exitflag)
                    'EXIT IF NO OBJECT
                    If exitflag = True Then Exit Sub
                Else
                    If enterflag = 1 Then
                        enterflag = 2
                        ToolSetup.CommandStep = 1
                        ToolSetup.Instruction = "Select the End Point of the Object"
                        Exit Sub
                    Else
                        FindObject(findflag, 1, exitflag)
                        'EXIT IF NO OBJECT
                        If exitflag = True Then Exit Sub
                    End If
                End If
                ' Without an end point from the trace, the pivot is snapped to the nearest end
                ' point.
                If endpointflag = 0 Then FindObject(4, 0, exitflag)
                'update the highlighted figure handling
                GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, figrow)
                'Highlight the figure if no figure is currently highlighted and if shift key is not pressed
                If figrow > 0 And MouseDownShift = 0 Then
                    FoundObjectType = 6
                    DrawObjectHighlight(figrow)
                End If
                'check for locked layer
                If DragObjectType = 6 Then
                    CheckLocked(FoundObjectRow, figrow, True, exitflag)
                Else
                    CheckLocked(FoundObjectRow, 0, True, exitflag)
                End If
                If exitflag = True Then
                    exitflag = False
                    ResetFlag = True
                    Exit Sub
                End If
                'ready to continue
                Cursor.Current = Cursors.WaitCursor
                findflag = 0
                enterflag = 0

                'ready to update objects
                Select Case MasterCol
                    Case 6
                        str = "Rotate"
                    Case 7
                        str = "Size"
                    Case 8
                        str = "Flip X"
                    Case 9
                        str = "Flip Y"
                    Case Else
                        Exit Sub
                End Select
                Dim undotext As String
                If FoundObjectType = 6 Then
                    'If a Figure is Highlighted, then that is the figure to be updated
                    FoundObjectRow = figrow
                    undotext = str + " Figure"

                Else
                    undotext = str + " Object"
                End If
                DrawObjectHighlightTemp(FoundObjectRow)
                SaveUndoAction(undotext)
                ' The box is taken before the change, so the redraw covers the old extent as well
                ' as the new one.
                GetObjectBox(0, CurrentDrawingIndex, r1sbox, FoundObjectRow)
                MatrixObject(FoundObjectType, FoundObjectRow, figrow, MirrorFlag, foundpointx, foundpointy, foundpointz, 1)
                ' When MatrixObject sets endflag to 1, the undo step saved just above is dropped,
                ' so a cancelled change leaves none.
                If endflag = 1 Then
                    endflag = 0
                    UndoDrawings.Remove(UndoDrawings(UndoDrawings.Count - 1))
                Else

                    DrawWindowMultiple(r1sbox, True, False)
                    DrawObjectWindowMultiple(CurrentDrawingIndex, FoundObjectRow)
                End If
                ResetFlag = True
                SetHighlightObjectRow = FoundObjectRow
        End Select
    End Sub

    '-------------------------------------Command Offset--------------------------------------------------------------
    'Offset a line, circle, spiral or figure, original remains
    'Option of shift+click dialog input of a number of offsets
    Public Sub CommandOffset(ByRef ResetFlag As Boolean)
        Dim _distx1, _disty1, _distx2, _disty2, dbasept, dbasept1 As Single
        Dim _offset1, _offset2 As ObjectType
        Dim ToFarRight As Integer
        Dim Answer As String
        Dim SaveTemp1 As Integer
        Dim newrow As Integer
        Dim udtzbox As BoxType
        Dim o As ObjectType
        Dim zx, zy As Single
        Dim foobar As Integer

        Select Case ToolSetup.CommandStep
            Case 0
                'initialize the offset
                newoffsetnumber = 1
                temprowindex = 0
                offsetoldrow = 0
            Case 1
                If enterflag = 0 Then
                    FindObject(22, 1, exitflag)
                    'EXIT IF NO OBJECT
                    If exitflag = True Then
                        ResetFlag = True
                        Exit Sub
                    End If
                Else
                    enterflag = 0
                    FoundObjectType = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc
                End If
                MouseUpDown = 0
                'get the figure number of the object
                GetFigureNumber(CurrentDrawingIndex, FoundObjectRow, offsetfigurerow)
                'Highlight the figure if no figure is currently highlighted and if shift key is not pressed
                If offsetfigurerow > 0 And MouseDownShift = 0 Then
                    DrawObjectHighlight(offsetfigurerow)
                    FoundObjectType = 6
                Else
                    offsetfigurerow = 0
                End If
                Select Case FoundObjectType
                    Case 1, 2, 3, 6     'ONLY LINE. CIRCLE, SPIRALs or FIGURES
                        'do nothing
                    Case Else
                        Beep()
                        MsgBox("You must select a Line, Circle, Spiral or Figure", MsgBoxStyle.OkOnly, "Offset")
                        Exit Sub
                End Select
                'Save the Found row to a temporary variable
                offsetoldrow = FoundObjectRow
                'requests the offset distance
                If temprowindex = 0 Then
                    InputToolBarDialog(1, Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).bx2, Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).by2, OffsetToolDistance, 0, 0, "Enter the Offset Distance below", "Distance", "", "", 1)
                    If endflag = 1 Then
                        ResetFlag = True
                        endflag = 0
                        Exit Sub
                    End If
                    temprowindex = 1
                End If
                'now need the side
                ToolSetup.TracerType = 38
                ToolSetup.FoundObject1 = FoundObjectRow
                FoundObjectRow = 0
                MouseUpDown = 1
                ToolSetup.Instruction = "2. Click on the side to Offset (<Ctrl+> for multiple offsets)."
                ToolSetup.CommandStep = 2
                ToolSetup.AutoFindStep = 99
                enterflag = 0
                Exit Sub
            Case 2
                'shift+click offset (variable Offsets)
                If MouseDownShift > 0 Then
                    Do
                        ' Empty input or 0 ends the command, and negatives are made positive.
                        ' Above 100 it asks again for as long as the answer is OK, so 1 to 100 are
                        ' accepted.
                        Answer = InputBox("Enter the number of Offsets", "Offset")
                        If Answer = "" Then
                            newoffsetnumber = 0
                        ElseIf Not IsNumeric(Answer) Then
                            newoffsetnumber = 0
                        Else
                            newoffsetnumber = Math.Abs(CInt(Answer))
                        End If
                        If newoffsetnumber > 100 Then
                            Beep()
                            ToFarRight = MsgBox("Enter a value less than 100", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.Critical, "Number of Offsets")
                        Else
                            Exit Do
                        End If
                    Loop While ToFarRight = vbOK
                    If newoffsetnumber > 100 Then
                        ResetFlag = True
                        Exit Sub
                    End If
                    If newoffsetnumber = 0 Then
                        ResetFlag = True
                        Exit Sub
                    End If
                End If
                FoundObjectRow = offsetoldrow
                ' FoundObjectType is reset from the picked object's kc. The side test below then
                ' runs on that object even when a whole figure is being offset.
                FoundObjectType = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).kc
                o = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                'the original object
                OffsetObject(o, OffsetToolDistance, _offset1, _offset2)
                'Calculate the relative x and y offset
                Select Case FoundObjectType
                    'case 4,5,7 not available
                    Case 1 'line
                        _distx1 = FindMouseDownX - _offset2.x1
                        _disty1 = FindMouseDownY - _offset2.y1
                        dbasept = Math.Sqrt(_distx1 * _distx1 + _disty1 * _disty1)
                        _distx1 = FindMouseDownX - _offset1.x1
                        _disty1 = FindMouseDownY - _offset1.y1
                        dbasept1 = Math.Sqrt(_distx1 * _distx1 + _disty1 * _disty1)
                        'use the offset closest to the mouse down
                        If dbasept < dbasept1 Then
                            offsetsector = 0
                            _distx2 = _offset2.x1 - o.x1
                            _disty2 = _offset2.y1 - o.y1
                        Else
                            offsetsector = 1
                            _distx2 = _offset1.x1 - o.x1
                            _disty2 = _offset1.y1 - o.y1
                        End If
                    Case 2 'circle
                        _distx1 = CursorX - _offset2.x3
                        _disty1 = CursorY - _offset2.y3
                        dbasept = Math.Sqrt(_distx1 * _distx1 + _disty1 * _disty1)
                        'Offset 2 is to the right of the object (convert to be consistent)
                        If dbasept > o.radius Then
                            offsetsector = 0
                            _distx2 = _offset2.x1 - o.x1
                            _disty2 = _offset2.y1 - o.y1
                        Else
                            offsetsector = 1
                            _distx2 = _offset1.x1 - o.x1
                            _disty2 = _offset1.y1 - o.y1
                        End If
                    Case 3 'spiral
                        Dim clbasept As Single = 100000000.0!
                        Dim llbasept As Single
                        Dim i As Single
                        Dim Cx, Cy, Cz, Cx1, Cy1 As Single
                        Dim TeeSector As Integer
                        Dim TeeCount As Integer
                        'FIRST THE OFFSET ON SIDE 0
                        Cx = _offset2.x3
                        Cy = _offset2.y3
                        Cz = _offset2.z3
                        Cx1 = _offset2.x2
                        Cy1 = _offset2.y2
                        ' Samples the side-0 offset at 15 steps of its y3 value, starting at
                        ' 0.001. TeeCount is shared with the side-1 loop and caps both at 200
                        ' samples in total. TeeSector starts at 0, so side 0 wins unless side 1
                        ' does better.
                        For i = 0.001 To Cy Step Cy / 15
                            FunctionsMath.CalcSpiralPoint(Cx1, Cy1, Cx, Cy, Cz, i, zx, zy)
                            _distx1 = CursorX - zx
                            _disty1 = CursorY - zy
                            llbasept = _distx1 * _distx1 + _disty1 * _disty1
                            If llbasept < clbasept Then
                                clbasept = llbasept
                                TeeSector = 0
                            End If
                            TeeCount = TeeCount + 1
                            If TeeCount > 200 Then Exit For
                        Next
                        'SECOND THE OFFSET ON SIDE 1
                        Cx = _offset1.x3
                        Cy = _offset1.y3
                        Cz = _offset1.z3
                        Cx1 = _offset1.x2
                        Cy1 = _offset1.y2
                        ' Side 1 wins as soon as any of its samples is nearer the cursor than the
                        ' best side-0 sample, and the loop stops at that first hit. If none is
                        ' nearer, TeeSector stays 0.
                        For i = 0.001 To Cy Step Cy / 15
                            FunctionsMath.CalcSpiralPoint(Cx1, Cy1, Cx, Cy, Cz, i, zx, zy)
                            _distx1 = CursorX - zx
                            _disty1 = CursorY - zy
                            llbasept = _distx1 * _distx1 + _disty1 * _disty1
                            If llbasept < clbasept Then
                                clbasept = llbasept
                                TeeSector = 1
                                Exit For
                            End If

                            TeeCount = TeeCount + 1
                            'emergency escape
                            If TeeCount > 200 Then Exit For
                        Next
                        If TeeSector = 0 Then   'ON SIDE 0
                            offsetsector = 0
                            ' For a spiral the displacement is taken from the source's point 2;
                            ' lines and circles use point 1.
                            _distx2 = _offset2.x1 - o.x2    '...x1 original end point
                            _disty2 = _offset2.y1 - o.y2    '...y1
                        Else    'side 1 (radial side of the object)
                            offsetsector = 1
                            _distx2 = _offset1.x1 - o.x2    '...x1 original end point
                            _disty2 = _offset1.y1 - o.y2    '...y1
                        End If
                End Select

                Dim objecttype1 As String
                If offsetfigurerow > 0 Then
                    objecttype1 = "Offset Figure"
                Else
                    objecttype1 = "Offset Object"
                End If
                SaveUndoAction(objecttype1)
                If offsetfigurerow > 0 Then
                    'figure offset, copy the figure by the offset distance
                    SaveTemp1 = offsetfigurerow
                    For foobar = 1 To newoffsetnumber
                        ' Each copy is moved from the previous copy, so copy n sits n offsets away
                        ' from the source figure.
                        CopyObject(CurrentDrawingIndex, SaveTemp1, _distx2, _disty2, 0, True, False, newrow, False)
                        Dim foopen As New System.Drawing.Pen(System.Drawing.Color.Black)
                        SetScale(m_BufferGraphics, FormMain.PictureBox1.ClientSize.Width, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)
                        GetObjectBox(0, CurrentDrawingIndex, udtzbox, newrow)
                        DrawWindow(0, m_BufferGraphics, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).DrawScreen, FormMain.PictureBox1.ClientSize.Width, FormMain.PictureBox1.ClientSize.Height, udtzbox, True, True)
                        'copy the drawing onto the offsets (each time) up to the desired number
                        SaveTemp1 = newrow
                    Next
                Else
                    'else not figure. Can only offset one at a time
                    For foobar = 1 To newoffsetnumber
                        'reset the object and create the new object
                        o = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                        OffsetObject(o, OffsetToolDistance, _offset1, _offset2)
                        If offsetsector = 1 Then
                            o = _offset1
                        Else
                            o = _offset2
                        End If
                        'Save the the new object as FoundObjectRow (new object on same drawing)
                        SaveObject(o, 3, FoundObjectRow, False, "", True, CurrentDrawingIndex)
                    Next
                End If

                ZeroFlags()
                TotalRefresh()
            Case Else
                Exit Sub
        End Select

        'ready to select the next object to offset
        ToolSetup.ToolName = "Edit: Offset"
        ' Shared by step 0 and step 2: the command returns to step 1 for the next object. Step 1
        ' leaves before reaching here.
        ToolSetup.CommandStep = 1
        ToolSetup.GetFlag = 0
        ToolSetup.DimensionStyle = 0
        ToolSetup.DefaultCursor = 1
        ToolSetup.TracerType = 0
        ToolSetup.Instruction = "1. Select a Line, Circle, Spiral, or Figure to Offset"
        findflag = 22 'find kc = 1,2,3,6
        ToolSetup.AutoFindStep = findflag
    End Sub

    '------------------------------Command Picture In Fence--------------------------------------------------
    'Selects a fence and saves a picture of it
    Public Sub CommandPictureInFence(ByRef ResetFlag As Boolean)
        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Copy Picture In Fence"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 2
                ToolSetup.DefaultCursor = 2
                ToolSetup.TracerType = 0
                ToolSetup.Instruction = "1. Select the first Fence Corner."
                fenceShift = 0

            Case 1
                fenceShift = MouseDownShift
                ToolSetup.CommandStep = 2
                ToolSetup.TracerType = 0
                ToolSetup.TracerType = 1
                ToolSetup.GetFlag = 1
                ToolSetup.Instruction = "2. Select the opposite Fence Corner."
                findflag = 0
                enterflag = 0
                ' The first fence corner is kept, with CursorZ, until the opposite corner is
                ' picked.
                zoomx1 = CursorX
                zoomy1 = CursorY
                zoomz1 = CursorZ
            Case 2
                SavePictureDialogType = 0
                Using savepic As SavePicture2 = New SavePicture2(SaveType, SetSize, SaveSize)
                    savepic.ShowDialog()
                    ' The dialog's choices are copied back, so the next picture opens with them.
                    SaveType = savepic.SaveType
                    SetSize = savepic.SetSize
                    SaveSize = savepic.SaveSize
                End Using

                ResetFlag = True

        End Select
    End Sub

End Module
