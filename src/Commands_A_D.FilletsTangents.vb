' Implements two interactive drawing commands as step machines driven by ToolSetup.CommandStep,
' each call handling one user action. CircleFillet collects two picks across calls, sorts the pair
' by object kind and hands them to FilletLineLine, FilletLineArc or FilletArcArc. Those routines
' build and save the new arc and, when AutoTrim is on, trim the source objects to its ends and
' redraw their old boxes. CircleTangent records a point on curve and tangent direction in step 1,
' fixes the radius point and grade sign in step 2, and in step 3 sets the arc end, saves the arc
' and trims the source. Both commands depend on module-level state (enterflag, endpointflag,
' FoundObjectRow, the found point, CursorX/CursorY and c), so each step relies on the earlier one
' having set it.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Module Commands_A_D

    ''' <summary>
    ''' Expects obect1row to be the line and obect2row the arc; CircleFillet swaps its picks so that
    ''' they arrive in this order. newarcrow returns the row of the saved fillet so the trims can
    ''' reference it.
    ''' </summary>
    Public Sub FilletLineArc(ByVal obect1row As Integer, ByVal obect2row As Integer, ByVal filletx1 As Single, ByVal fillety1 As Single, ByRef newarcrow As Integer)

        Dim newarc As ObjectType
        Dim ox As Single
        Dim oy As Single
        Dim px As Single
        Dim py As Single
        Dim object1box As BoxType
        Dim object2box As BoxType

        ' With an end-point pick on a line, the arc is built by ArcEOLArc from the found point.
        ' Otherwise ArcLineArc builds it from the fillet position, with zeros in its last four
        ' arguments.
        If endpointflag = 1 And FoundObjectType = 1 Then
            ArcEOLArc(newarc, obect1row, obect2row, foundpointx, foundpointy, exitflag)
        Else
            ArcLineArc(newarc, filletx1, fillety1, obect1row, obect2row, 0, 0, 0, 0)
        End If

        ' The arc is saved as a new object before any trimming, because TrimLine and TrimArc both
        ' receive its row.
        SaveObject(newarc, 0, newarcrow, True, "Arc Between Line and Arc", True, CurrentDrawingIndex)

        'Trim the Objects
        If AutoTrim = True Then
            ' The boxes are captured before the trims change the objects, so the later redraw
            ' covers the area the untrimmed objects occupied.
            GetObjectBox(0, CurrentDrawingIndex, object1box, obect1row)
            GetObjectBox(0, CurrentDrawingIndex, object2box, obect2row)
            ' In the end-point case the line is left as it is; only the arc is trimmed further
            ' down.
            If endpointflag = 1 And FoundObjectType = 1 Then

            Else

                ' This second ArcLineArc call supplies the trim points: ox, oy goes to TrimLine
                ' for the line and px, py to TrimArc for the arc.
                ArcLineArc(newarc, filletx1, fillety1, obect1row, obect2row, px, py, ox, oy)

                ' newarc is reused as a working copy of the stored line, reloaded so the trim
                ' starts from the saved object rather than the fillet just built.
                newarc = Drawings(CurrentDrawingIndex).ObjectArray(obect1row)
                TrimLine(newarc, obect1row, newarcrow, ox, oy)
                SaveObject(newarc, 1, obect1row, False, "", True, CurrentDrawingIndex)

            End If

            If endpointflag = 1 And FoundObjectType = 1 Then

                ' The arc is trimmed at whichever fillet end is not at the found point, tested by
                ' a summed coordinate difference below 0.0001. For example, if x1,y1 equals the
                ' found point, px,py becomes x2,y2.
                newarc = Drawings(CurrentDrawingIndex).ObjectArray(newarcrow)
                If Math.Abs(newarc.x1 - foundpointx) + Math.Abs(newarc.y1 - foundpointy) < 0.0001 Then
                    px = newarc.x2
                    py = newarc.y2
                Else
                    px = newarc.x1
                    py = newarc.y1
                End If

            End If

            newarc = Drawings(CurrentDrawingIndex).ObjectArray(obect2row)
            TrimArc(newarc, obect2row, newarcrow, px, py)
            SaveObject(newarc, 1, obect2row, False, "", True, CurrentDrawingIndex)

            ' Both pre-trim boxes are redrawn, so the removed parts of the line and arc are
            ' cleared from the screen.
            DrawWindowMultiple(object1box, True, False)
            DrawWindowMultiple(object2box, True, True)

        End If

    End Sub

    ''' <summary>
    ''' Builds the fillet between two arcs from the position point via Arc2Arcs, forces it to kind
    ''' 2, saves it under its own undo label and optionally trims both source arcs.
    ''' </summary>
    Public Sub FilletArcArc(ByVal obect1row As Integer, ByVal obect2row As Integer, ByVal filletx1 As Single, ByVal fillety1 As Single, ByRef newarcrow As Integer)

        Dim l1 As Single
        Dim l2 As Single
        Dim newarc As ObjectType
        Dim object1box As BoxType
        Dim object2box As BoxType

        Arc2Arcs(filletx1, fillety1, obect1row, obect2row, newarc)
        newarc.kc = 2
        SaveUndoAction("Arc Between Tangents")
        SaveObject(newarc, 0, newarcrow, False, "Arc Between Arcs", True, CurrentDrawingIndex)

        ' Keeps the fillet's two end points before newarc is reused to read the source arcs.
        Dim px As Single = newarc.x1
        Dim py As Single = newarc.y1
        Dim qx As Single = newarc.x2
        Dim qy As Single = newarc.y2
        newarc = Drawings(CurrentDrawingIndex).ObjectArray(obect1row)
        ' x3,y3 of each source arc is treated as its centre, as the circle calls elsewhere in this
        ' module do. l1 and l2 are squared distances from the fillet start x1,y1 to each centre,
        ' so no square root is needed to compare them.
        Dim dX As Single = newarc.x3 - px
        Dim dY As Single = newarc.y3 - py
        l1 = dX * dX + dY * dY
        newarc = Drawings(CurrentDrawingIndex).ObjectArray(obect2row)
        dX = newarc.x3 - px
        dY = newarc.y3 - py
        l2 = dX * dX + dY * dY
        ' If the fillet start is farther from arc 1's centre than from arc 2's, the ends are
        ' swapped so px,py trims arc 1 and qx,qy trims arc 2. For example, l1 = 25 and l2 = 9
        ' means arc 1 is trimmed at x2,y2.
        If l1 > l2 Then
            TOMSWAP(px, qx)
            TOMSWAP(py, qy)
        End If

        'Trim the Objects
        If AutoTrim = True Then
            GetObjectBox(0, CurrentDrawingIndex, object1box, obect1row)
            GetObjectBox(0, CurrentDrawingIndex, object2box, obect2row)
            newarc = Drawings(CurrentDrawingIndex).ObjectArray(obect1row)
            TrimArc(newarc, obect1row, newarcrow, px, py)
            SaveObject(newarc, 1, obect1row, False, "", True, CurrentDrawingIndex)
            newarc = Drawings(CurrentDrawingIndex).ObjectArray(obect2row)
            TrimArc(newarc, obect2row, newarcrow, qx, qy)
            SaveObject(newarc, 1, obect2row, False, "", True, CurrentDrawingIndex)
            DrawWindowMultiple(object1box, True, False)
            DrawWindowMultiple(object2box, True, True)

        End If

    End Sub

    ''' <summary>
    ''' Fillet command as a step machine: step 0 sets up the tool, 1 takes the first pick, 2 takes
    ''' the second pick and classifies the pair, and 3 to 5 finish by object kinds. The Static pick
    ''' coordinates keep their values between calls, so step 3 can still use the first pick.
    ''' </summary>
    Public Sub CircleFillet(ByRef ResetFlag As Boolean, ByRef SetHighlightObject2 As Integer)

        Static filletx1 As Single
        Static fillety1 As Single
        Static filletx2 As Single
        Static fillety2 As Single

        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Arc: Fillet"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 0
                ToolSetup.DimensionStyle = 5
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = ObjectTypes.None
                ' The search mask also admits circles and spirals, but step 2 lets only line and
                ' arc pairs through.
                findflag = FindObjectTypes.Line + FindObjectTypes.Arc + FindObjectTypes.Circle + FindObjectTypes.Spiral
                ToolSetup.AutoFindStep = findflag
                ToolSetup.Instruction = "1. Select a Line or Arc for the first tangent of the new Curve"
            Case 1
                ' When enterflag is set, no search is run and the values already in
                ' foundpointx/foundpointy and FoundObjectRow are used.
                If enterflag = 0 Then
                    FindObject(FindObjectTypes.Line + FindObjectTypes.Arc + FindObjectTypes.Circle + FindObjectTypes.Spiral, SubMenuTypes.FirstPoint, exitflag)
                    If exitflag = True Then
                        ResetFlag = True
                        Exit Sub
                    End If
                    ' A second search with FirstPoint supplies the point read just below from
                    ' foundpointx/foundpointy.
                    FindObject(FindObjectTypes.FirstPoint, SubMenuTypes.FirstPoint, exitflag)
                End If
                filletx1 = foundpointx
                fillety1 = foundpointy
                NoFindRow = FoundObjectRow
                HighlightObject = 0
                enterflag = 0
                endpointflag = 0
                ToolSetup.CommandStep = 2
                ToolSetup.Instruction = "2. Select a second Line or Arc"
                ToolSetup.TracerType = ObjectTypes.CirleFilletAfterPoint
                ToolSetup.FoundObject1 = FoundObjectRow
                ' FoundObjectRow is cleared after being copied to FoundObject1, so the duplicate
                ' test in step 2 compares against the new pick only.
                FoundObjectRow = 0
            Case 2
                ' A keyed entry in step 2 sets MouseUpDown and uses the current FoundObjectRow
                ' without searching.
                If enterflag <> 0 Then
                    MouseUpDown = 1
                    enterflag = 0
                Else
                    If endpointflag = 0 Then
                        FindObject(FindObjectTypes.Line + FindObjectTypes.Arc + FindObjectTypes.Circle + FindObjectTypes.Spiral, SubMenuTypes.FirstPoint, exitflag)
                        If exitflag = True Then
                            Exit Sub
                        End If
                        FindObject(FindObjectTypes.FirstPoint, SubMenuTypes.FirstPoint, exitflag)
                        endpointflag = 0
                    End If
                End If
                ' Picking the same object twice reports an error, sets endflag and leaves
                ' CommandStep at 2.
                If ToolSetup.FoundObject1 = FoundObjectRow Then
                    PrintError("Duplicate Objects Selected", "", 0)
                    endflag = 1
                    Exit Sub
                End If
                ToolSetup.FoundObject2 = FoundObjectRow
                filletx2 = foundpointx
                fillety2 = foundpointy
                ' Pairs map to finishing steps: line-line goes to 3, line-arc and arc-line go to
                ' 4, and arc-arc goes to 5. Any other kind sets exitflag and returns without
                ' advancing the step.
                Select Case Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1).kc
                    Case ObjectTypes.Line
                        Select Case Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject2).kc
                            Case ObjectTypes.Line
                                ToolSetup.CommandStep = 3
                                ToolSetup.TracerType = ObjectTypes.CirleFilletLineLine
                            Case ObjectTypes.Arc
                                ToolSetup.CommandStep = 4
                                ToolSetup.TracerType = ObjectTypes.CirleFilletLineArc

                            Case Else
                                exitflag = True
                                Exit Sub
                        End Select
                    Case ObjectTypes.Arc
                        Select Case Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject2).kc
                            Case ObjectTypes.Line  'put the arc first
                                ToolSetup.CommandStep = 4
                                ToolSetup.TracerType = ObjectTypes.CirleFilletLineArc
                                ' After the swap, FoundObject1 holds the line and FoundObject2 the
                                ' arc, which is the order FilletLineArc expects. The cursor is
                                ' moved to the first pick point.
                                TOMSWAP(ToolSetup.FoundObject1, ToolSetup.FoundObject2)
                                CursorX = filletx1
                                CursorY = fillety1
                            Case ObjectTypes.Arc
                                ToolSetup.CommandStep = 5
                                ToolSetup.TracerType = ObjectTypes.CirleFilletArcArc
                            Case Else
                                exitflag = True
                                Exit Sub
                        End Select
                    Case Else
                        exitflag = True
                        Exit Sub
                End Select
                ' From here on no objects are auto-found. The cleared find and highlight state
                ' keeps the position step from snapping to an object.
                ToolSetup.Instruction = "3. Position the new Circle (Alt+ to reverse)" & Talrarel.AutoTrimState
                ToolSetup.GetFlag = 1
                ToolSetup.DefaultCursor = CursorTypes.Select
                ToolSetup.AutoFindStep = 0
                findflag = 0
                AutoFindHighlightObject = 0
                NoFindRow = 0
                endpointflag = 0
                FoundObjectRow = 0
                HighlightObject = 0
            ' enterflag 1 switches the prompt to end-point selection and waits for another call.
            ' Value 2 runs that point pick, and any other value proceeds with the cursor as it is.
            Case 3, 4, 5
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                    Case 2
                        FindObject(FindObjectTypes.FirstPoint, SubMenuTypes.FirstPoint, exitflag)
                        If exitflag = True Then
                            Exit Sub
                        End If
                        enterflag = 0
                    Case Else
                        'Do Nothing
                End Select
                Select Case ToolSetup.CommandStep
                    Case 3
                        ' Line-line uses both stored pick points. The line-arc and arc-arc cases
                        ' use the current cursor as the position of the fillet.
                        FilletLineLine(ToolSetup.FoundObject1, ToolSetup.FoundObject2, filletx1, fillety1, filletx2, fillety2, SetHighlightObject2)
                    Case 4
                        FilletLineArc(ToolSetup.FoundObject1, ToolSetup.FoundObject2, CursorX, CursorY, SetHighlightObject2)
                    Case 5
                        FilletArcArc(ToolSetup.FoundObject1, ToolSetup.FoundObject2, CursorX, CursorY, SetHighlightObject2)
                    Case Else
                        'Do Nothing
                End Select

                ' ResetFlag is raised after any finishing step, ending the command.
                ResetFlag = True

        End Select

    End Sub

    ''' <summary>
    ''' Tangent-arc command as a step machine. The Static fields carry data from step 1 to step 3:
    ''' puFlagg holds endpointflag, OldPosition the source row, OldObjectType its found kind, and
    ''' firstpcx/firstpcy the point on curve used for trimming.
    ''' </summary>
    Public Sub CircleTangent(ByRef ResetFlag As Boolean, ByRef SaveOldPosition As Integer, ByRef DrawOldPosition As Boolean, ByRef DrawNewPostion As Integer, ByRef SetHighlightObject2 As Integer)

        Static puFlagg As Integer
        Static OldPosition As Integer
        Static OldObjectType As Integer
        Static firstpcx As Single
        Static firstpcy As Single

        Dim DeltaPCx As Single
        Dim DeltaPCy As Single
        Dim DeltaPCz As Single
        Dim newarcrow As Integer
        Dim TanAngle As Single
        Dim PerpAngle As Single
        Dim pcx As Single
        Dim pcy As Single
        Dim pcz As Single
        Dim rpx As Single
        Dim rpy As Single
        Dim xx As Single
        Dim yy As Single
        Dim Arcgrade As Single
        Dim prz As Single
        Dim newarc As ObjectType
        Dim object1box As BoxType
        Dim mousex As Single
        Dim mousey As Single
        Dim dsx As Single
        Dim dsy As Single
        Dim spix As Single
        Dim spiy As Single

        Select Case ToolSetup.CommandStep
            Case 0
                ToolSetup.ToolName = "Circle: Tangent"
                ToolSetup.CommandStep = 1
                ToolSetup.GetFlag = 1
                ToolSetup.DimensionStyle = 4
                ToolSetup.DefaultCursor = 1
                ToolSetup.TracerType = ObjectTypes.None
                findflag = FindObjectTypes.Line + FindObjectTypes.Circle + FindObjectTypes.Spiral
                ToolSetup.AutoFindStep = findflag
                ToolSetup.Instruction = "1. Select a Tangent Point on a Line, Circle, or Spiral"
            Case 1
                ' The end-point flag at the time of the first pick decides later whether the
                ' source object is trimmed.
                puFlagg = endpointflag
                ' enterflag 1 asks for a keyed point on curve and waits. Value 2 accepts it, and
                ' any other value searches unless an end point was already snapped.
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the Point on Curve (PC)"
                        Exit Sub
                    Case 2
                        enterflag = 0
                    Case Else
                        If endpointflag = 0 Then
                            FindObject(FindObjectTypes.Line + FindObjectTypes.Circle + FindObjectTypes.Spiral, SubMenuTypes.Point, exitflag)
                            If exitflag Then
                                ResetFlag = True
                                Exit Sub
                            End If
                        End If
                End Select
                OldPosition = FoundObjectRow
                OldObjectType = FoundObjectType
                ' c starts as a copy of the picked object and is reshaped below into the new arc.
                c = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow)
                'check for correct point if the object is found
                If endpointflag = 0 Then
                    ' Without an end-point snap, the point on curve comes from the cursor and the
                    ' object: GetLinePoint for a line, GetCirclePoint for a circle, and a separate
                    ' point pick for a spiral. Any other kind beeps and resets the command.
                    Select Case FoundObjectType
                        Case 1
                            GetLinePoint(CursorX, CursorY, c, pcx, pcy, pcz)
                        Case 2
                            GetCirclePoint(CursorX, CursorY, c, pcx, pcy, pcz)
                        Case 3
                            FindObject(FindObjectTypes.FirstPoint, SubMenuTypes.None, exitflag)
                            If exitflag Then
                                Exit Sub
                            Else
                                pcx = foundpointx
                                pcy = foundpointy
                                pcz = foundpointz
                            End If
                        Case Else
                            Beep()
                            ResetFlag = True
                            Exit Sub
                    End Select
                Else
                    pcx = foundpointx
                    pcy = foundpointy
                    pcz = foundpointz
                End If

                'determine TAN angle for Dimension Lines
                CalcObjectGradeEquation(CurrentDrawingIndex, OldPosition, DeltaPCz, Arcgrade, prz)
                Select Case Drawings(CurrentDrawingIndex).ObjectArray(OldPosition).kc
                    Case 1
                        DeltaPCx = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).x2 - Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).x1
                        DeltaPCy = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).y2 - Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).y1
                        DeltaPCz = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).z2 - Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).z1
                        ' If the point on curve coincides with the line start (summed difference
                        ' under 0.001), the start is replaced by the line end. This gives
                        ' CalcRotateLine a reference point distinct from the point on curve.
                        If Math.Abs(c.x1 - pcx) + Math.Abs(c.y1 - pcy) < 0.001 Then ' looks like pc is at end of a line. reverse      
                            c.x1 = c.x2
                            c.y1 = c.y2
                        End If
                        ' The rotated point rpx,rpy defines the direction from the point on curve
                        ' that CalcLine turns into TanAngle and PerpAngle. It is also stored in
                        ' c.x3,c.y3 as the reference point for step 2.
                        CalcRotateLine(c.x1, c.y1, pcx, pcy, rpx, rpy)
                        CalcLine(pcx, pcy, pcz, rpx, rpy, 0, TanAngle, PerpAngle, DeltaPCx, DeltaPCy, DeltaPCz)
                        c.x3 = rpx
                        c.y3 = rpy
                    Case 2
                        ' For a circle, the direction runs from the point on curve to the circle's
                        ' centre x3,y3.
                        CalcLine(pcx, pcy, pcz, c.x3, c.y3, 0, TanAngle, PerpAngle, DeltaPCx, DeltaPCy, DeltaPCz)
                    Case 3
                        ' At the spiral start, CalcSpiralRadius gives the reference point.
                        ' Otherwise the point on curve is forced to the spiral end x2,y2, and a
                        ' point is placed CRScale/8 away along angle z3, with x using minus cosine
                        ' and y plus sine. For example, CRScale 80 and z3 = 0 gives rpx = x2 - 10
                        ' and rpy = y2.
                        If Math.Abs(foundpointx - c.x1) + Math.Abs(foundpointy - c.y1) < 0.001 Then
                            CalcSpiralRadius(c.x1, c.y1, c.x3, c.y3, c.z3, rpx, rpy)
                            CalcLine(pcx, pcy, pcz, rpx, rpy, 0, TanAngle, PerpAngle, DeltaPCx, DeltaPCy, DeltaPCz)
                        Else
                            pcx = c.x2
                            pcy = c.y2
                            rpx = c.x2 - ((Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 8) * Math.Cos(c.z3))
                            rpy = c.y2 + ((Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 8) * Math.Sin(c.z3))
                            CalcLine(pcx, pcy, pcz, rpx, rpy, 0, TanAngle, PerpAngle, DeltaPCx, DeltaPCy, DeltaPCz)
                        End If
                End Select
                If SetDimension.CircleRadius.OnOff = True Then
                    ToolSetup.Instruction = "2. Move in the Direction of the Radius Point"
                Else
                    ToolSetup.Instruction = "2. Select the Radius Point."
                End If
                firstpcx = pcx
                firstpcy = pcy
                ' c is collapsed to a zero-length object at the point on curve, both ends at
                ' pcx,pcy,pcz, as the starting shape for the radius-point tracer.
                c.x1 = pcx
                c.y1 = pcy
                c.z1 = pcz
                c.x2 = pcx
                c.y2 = pcy
                c.z2 = pcz
                ToolSetup.GetFlag = 0
                ToolSetup.CommandStep = 2
                ToolSetup.TracerType = ObjectTypes.CircleRPPlane
                ToolSetup.DefaultCursor = CursorTypes.Select
                ' Tracerslope and TracerYint carry TanAngle and PerpAngle into step 2, where
                ' TangentLineProject uses them.
                Tracerslope = TanAngle
                TracerYint = PerpAngle
                ToolSetup.FoundObject1 = FoundObjectRow
                SaveOldPosition = FoundObjectRow
                'Save the object values to compare for tangent point
                ArcEquation.arc = c
                ArcEquation.firstx3 = c.x3
                ArcEquation.firsty3 = c.y3
                ArcEquation.firstz3 = c.z3
                ArcEquation.arc.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                ArcEquation.arc.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                ArcEquation.arc.kc = 2
                ArcEquation.grade = Arcgrade
            Case 2
                Select Case enterflag
                    Case 1
                        enterflag = 2
                        ToolSetup.Instruction = "Select the End Point"
                        Exit Sub
                    Case 2
                        FindObject(FindObjectTypes.FirstPoint, SubMenuTypes.Point, exitflag)
                        If exitflag = True Then
                            Exit Sub
                        End If
                        enterflag = 0
                End Select
                ' The cursor is replaced by its projection through the saved tangent data before
                ' setPC builds the arc from it.
                TangentLineProject(Tracerslope, TracerYint, CursorX, CursorY, CursorX, CursorY)
                ' setPC fills c; its radius, centre x3,y3 and betapc are read back below and
                ' copied into ArcEquation.
                setPC(c, ToolSetup.Instruction)
                If SetDimension.CircleAngle.OnOff = True Then
                    ToolSetup.Instruction = "3. Move in the Direction of the Circular Arc" & Talrarel.AutoTrimState
                Else
                    ToolSetup.Instruction = "3. Select the Circular Arc Point on Tangent (Shift+ to Extend to Object)" & Talrarel.AutoTrimState
                End If
                ' The mouse pointer is moved to c.x1,c.y1 for the next step.
                SetMousePointerPosition(c.x1, c.y1)
                ToolSetup.CommandStep = 3
                FirstTracer = 0
                ToolSetup.TracerType = ObjectTypes.ArcTP
                findflag = 0
                ToolSetup.GetFlag = 0
                FoundObjectRow = 0
                ArcEquation.arc.radius = c.radius
                ArcEquation.arc.x1 = c.x1
                ArcEquation.arc.y1 = c.y1
                ArcEquation.arc.z1 = c.z1
                ArcEquation.arc.x3 = c.x3
                ArcEquation.arc.y3 = c.y3
                ArcEquation.arc.z3 = c.z3
                ArcEquation.arc.betapc = c.betapc
                ArcEquation.firstbeta = c.betapc
                'Calc delta dx and dy to compare to see if need to modify the grade seq variable
                Select Case Drawings(CurrentDrawingIndex).ObjectArray(OldPosition).kc
                    Case 1
                        If Tracerslope > -0.000001 Then
                            dsx = c.x1 - ArcEquation.firstx3
                            dsy = c.y1 - ArcEquation.firsty3
                        Else
                            dsx = ArcEquation.firstx3 - c.x1
                            dsy = ArcEquation.firsty3 - c.y1
                        End If
                        spix = c.x3 - c.x1
                        spiy = c.y3 - c.y1
                    Case 2
                        dsx = ArcEquation.firstx3 - c.x1
                        dsy = ArcEquation.firsty3 - c.y1
                        spix = c.x3 - c.x1
                        spiy = c.y3 - c.y1
                    Case 3
                        If Drawings(CurrentDrawingIndex).ObjectArray(OldPosition).z3 < 0 Then
                            dsx = ArcEquation.firstx3 - c.x1
                            dsy = ArcEquation.firsty3 - c.y1
                        Else
                            dsx = c.x1 - ArcEquation.firstx3
                            dsy = c.y1 - ArcEquation.firsty3
                        End If
                        CalcSpiralRadius(Drawings(CurrentDrawingIndex).ObjectArray(OldPosition).x1, Drawings(CurrentDrawingIndex).ObjectArray(OldPosition).y1, Drawings(CurrentDrawingIndex).ObjectArray(OldPosition).x3, Drawings(CurrentDrawingIndex).ObjectArray(OldPosition).y3, Drawings(CurrentDrawingIndex).ObjectArray(OldPosition).z3, mousex, mousey)
                        spix = mousex - c.x1
                        spiy = mousey - c.y1
                End Select
                ' X components that are near zero (under 0.01) or huge (over 99999) are
                ' unreliable, so the y signs are compared instead. Differing signs negate the
                ' grade; for example, dsx = 5 and spix = -3 flips it.
                If Math.Abs(dsx) < 0.01 Or Math.Abs(dsx) > 99999 Or Math.Abs(spix) < 0.01 Or Math.Abs(spix) > 99999 Then
                    If Math.Sign(dsy) <> Math.Sign(spiy) Then
                        ArcEquation.grade = -ArcEquation.grade
                    End If
                Else
                    If Math.Sign(dsx) <> Math.Sign(spix) Then
                        ArcEquation.grade = -ArcEquation.grade
                    End If
                End If
            Case 3
                ' An object already under FoundObjectRow is projected onto directly. Otherwise a
                ' search and projection happen only when MouseDownShift is 1 or 3.
                If FoundObjectRow > 0 Then
                    CircleProjectToObject(c, ResetFlag)
                    If ResetFlag = True Then
                        Exit Sub
                    End If
                Else
                    If MouseDownShift = 1 Or MouseDownShift = 3 Then
                        If enterflag = 0 Then
                            FindObject(FindObjectTypes.Line + FindObjectTypes.Circle + FindObjectTypes.Spiral, SubMenuTypes.Point, exitflag)
                            If exitflag Then
                                Exit Sub
                            End If
                        End If
                        CircleProjectToObject(c, ResetFlag)
                        If ResetFlag = True Then
                            Exit Sub
                        End If
                    End If
                End If
                ' ResetFlag is set before saving, so the command also ends if the zero-angle check
                ' below exits.
                ResetFlag = True
                'temporarily switch end points if told to
                If SetDimension.CircleAngle.OnOff = True Then
                    Dim newx As Single
                    Dim newy As Single
                    Dim bMinus As Single
                    Dim bPlus As Single
                    Dim distancePlus As Single
                    Dim distanceMinus As Single
                    ' The set angle is in degrees; multiplying by 0.017453293 gives radians. Both
                    ' betapc minus and plus that angle are wrapped once into the TWOPI range. For
                    ' example, betapc 0.1 and 90 degrees gives bPlus 1.6708, while bMinus is
                    ' negative and gets TWOPI added.
                    If SetDimension.CircleAngle.Value < 0.0001 Then
                        MsgBox("Zero Delta Angle set in Dimension Angle Option, canceling Circle Command.", MsgBoxStyle.Exclamation, "Circle Command - Set Angle Option")
                        Exit Sub
                    Else
                        'choose the angle closest to the cursor since the set value switches angles from plus to minus
                        bMinus = c.betapc - (SetDimension.CircleAngle.Value * 0.017453293)
                        If bMinus > TWOPI Then bMinus -= TWOPI
                        If bMinus < 0.0 Then bMinus += TWOPI
                        CalcCircleCoords(c.x3, c.y3, c.radius, bMinus, newx, newy)
                        distanceMinus = (newx - CursorX) ^ 2 + (newy - CursorY) ^ 2
                        bPlus = c.betapc + (SetDimension.CircleAngle.Value * 0.017453293)
                        If bPlus > TWOPI Then bPlus -= TWOPI
                        If bPlus < 0.0 Then bPlus += TWOPI
                        CalcCircleCoords(c.x3, c.y3, c.radius, bPlus, newx, newy)
                        distancePlus = (newx - CursorX) ^ 2 + (newy - CursorY) ^ 2
                        ' Of the two candidate end points, the one with the smaller squared
                        ' distance to the cursor becomes betapt.
                        If distanceMinus < distancePlus Then
                            c.betapt = bMinus
                        Else
                            c.betapt = bPlus
                        End If
                    End If
                Else
                    ' Without a set angle, the end angle is taken from the cursor's angle around
                    ' the centre.
                    CalcCircleAngle(CursorX, CursorY, c.x3, c.y3, c.betapt)
                End If
                CalcCircleCoords(c.x3, c.y3, c.radius, c.betapt, c.x2, c.y2)
                ' When AccumAngle is positive, the start and end (angles and x, y, z) are
                ' exchanged, so the saved arc runs in the order that value indicates.
                If AccumAngle > 0 Then
                    'swap the ends
                    TOMSWAP(c.betapc, c.betapt)
                    TOMSWAP(c.x1, c.x2)
                    TOMSWAP(c.y1, c.y2)
                    TOMSWAP(c.z1, c.z2)
                End If
                c.kc = 2
                ' Only the z values of newarc are used: ExtendArc3 applies the ArcEquation grade
                ' to the two angles, and its end elevations are copied onto c.
                ExtendArc3(ArcEquation, c.betapc, c.betapt, AccumAngle, newarc)
                'Since zero deltaangle circle command is probably for a Bridge ramp off of another circle
                'Need the Z value to be calculated correctly.
                c.z1 = newarc.z1
                c.z2 = newarc.z2
                c.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                c.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                ' newarcrow receives the row of the saved arc and is passed to the trims and back
                ' through SetHighlightObject2.
                SaveObject(c, 0, newarcrow, True, "Arc Tangent", True, CurrentDrawingIndex)
                'Trim the Objects
                If AutoTrim And puFlagg = 0 Then
                    GetObjectBox(0, CurrentDrawingIndex, object1box, OldPosition)
                    pcx = c.x1 : pcy = c.y1
                    rpx = c.x2 : rpy = c.y2
                    newarc = Drawings(CurrentDrawingIndex).ObjectArray(OldPosition)
                    ' Lines use TrimLine and circles use TrimArc; a spiral source (type 3) is left
                    ' untrimmed.
                    Select Case OldObjectType
                        Case 1
                            TrimLine(newarc, OldPosition, newarcrow, firstpcx, firstpcy)
                            xx = Math.Abs(newarc.x1 - newarc.x2)
                            yy = Math.Abs(newarc.y1 - newarc.y2)
                            ' The trimmed line is saved only if it still has a summed length above
                            ' 0.00001, so a line trimmed to a point does not replace the original.
                            If (xx + yy) > 0.00001 Then
                                SaveObject(newarc, 1, OldPosition, False, "", True, CurrentDrawingIndex)
                            End If
                        Case 2
                            TrimArc(newarc, OldPosition, newarcrow, firstpcx, firstpcy)
                            If Math.Abs(newarc.betapc - newarc.betapt) > 0.00001 Then		 'check that is was actually trimmed since closed arc no call
                                SaveObject(newarc, 1, OldPosition, False, "", True, CurrentDrawingIndex)
                            End If
                    End Select
                    ' The source row is returned so the caller can redraw it after trimming.
                    DrawNewPostion = OldPosition
                End If
                DrawOldPosition = True
                SetHighlightObject2 = newarcrow


        End Select
    End Sub

    ''' <summary>
    ''' Moves CursorX/CursorY onto an intersection between the arc's circle and the object at
    ''' FoundObjectRow, choosing the intersection nearer the cursor. On failure it shows a message
    ''' and sets ResetFlag so the caller stops.
    ''' </summary>
    Public Sub CircleProjectToObject(ByRef ThisArc As ObjectType, ByRef ResetFlag As Boolean)

        Dim Dist2 As Single
        Dim Dist1 As Single
        Dim intcount As Integer
        Dim Intx1 As Single
        Dim Inty1 As Single
        Dim Intx2 As Single
        Dim Inty2 As Single
        Dim tempdy As Single
        Dim tempdx As Single
        Dim ThatObjectRow As Integer = FoundObjectRow
        Dim thatobject As ObjectType

        Select Case FoundObjectType
            Case 1
                ' The line case reads the centre and radius from c, which both callers here pass
                ' as ThisArc.
                l = Drawings(CurrentDrawingIndex).ObjectArray(ThatObjectRow)
                IntersectLineCircle(l.x1, l.y1, l.x2, l.y2, c.x3, c.y3, c.radius, _
                                 Intx1, Inty1, Intx2, Inty2, intcount, 0, 0)
                Select Case intcount
                    Case 1
                        CursorX = Intx1
                        CursorY = Inty1
                    Case 2
                        ' With two hits, squared cursor distances decide. For example, a cursor at
                        ' (0,0) with hits at (3,4) and (1,1) gives 25 versus 2, so the cursor
                        ' moves to (1,1).
                        tempdx = CursorX - Intx1
                        tempdy = CursorY - Inty1
                        Dist1 = tempdx * tempdx + tempdy * tempdy
                        tempdx = CursorX - Intx2
                        tempdy = CursorY - Inty2
                        Dist2 = tempdx * tempdx + tempdy * tempdy
                        If Dist1 < Dist2 Then
                            CursorX = Intx1
                            CursorY = Inty1
                        Else
                            CursorX = Intx2
                            CursorY = Inty2
                        End If
                    Case Else
                        Beep()
                        MsgBox("No Intersection Found.", MsgBoxStyle.OkOnly, "Project to Object")
                        ResetFlag = True
                        Exit Sub
                End Select
            Case 2
                ' The arc's centre, radius, point on curve and betapc are copied before
                ' Intersect2Circles and written back afterwards, so ThisArc leaves this case with
                ' the values it had on entry.
                Dim arcx3 As Single = ThisArc.x3
                Dim arcy3 As Single = ThisArc.y3
                Dim arcR As Single = ThisArc.radius
                Dim arcx1 As Single = ThisArc.x1
                Dim arcy1 As Single = ThisArc.y1
                Dim arcz1 As Single = ThisArc.z1
                Dim arcbeta As Single = ThisArc.betapc

                thatobject = Drawings(CurrentDrawingIndex).ObjectArray(ThatObjectRow)
                Intersect2Circles(arcx3, arcy3, arcR, _
                                       thatobject.x3, thatobject.y3, thatobject.radius, _
                                       Intx1, Inty1, Intx2, Inty2, intcount)
                Select Case intcount
                    ' A count of -1 with equal radii (within 0.001) is taken as the same circle,
                    ' and the cursor snaps to whichever end of that object is nearer. With unequal
                    ' radii the cursor is left unchanged and no message is shown.
                    Case -1
                        'Chances are we found the same arc. We shouldn't find another circle, which would only exist tangently.
                        If Math.Abs(thatobject.radius - arcR) < 0.001 Then              'Duplicate Circle
                            tempdx = CursorX - thatobject.x1
                            tempdy = CursorY - thatobject.y1
                            Dist1 = tempdx * tempdx + tempdy * tempdy
                            tempdx = CursorX - thatobject.x2
                            tempdy = CursorY - thatobject.y2
                            Dist2 = tempdx * tempdx + tempdy * tempdy
                            If Dist1 < Dist2 Then
                                CursorX = thatobject.x1
                                CursorY = thatobject.y1
                            Else
                                CursorX = thatobject.x2
                                CursorY = thatobject.y2
                            End If

                        End If
                    Case 1
                        CursorX = Intx1
                        CursorY = Inty1
                    Case 2
                        tempdx = CursorX - Intx1
                        tempdy = CursorY - Inty1
                        Dist1 = tempdx * tempdx + tempdy * tempdy
                        tempdx = CursorX - Intx2
                        tempdy = CursorY - Inty2
                        Dist2 = tempdx * tempdx + tempdy * tempdy
                        If Dist1 < Dist2 Then
                            CursorX = Intx1
                            CursorY = Inty1
                        Else
                            CursorX = Intx2
                            CursorY = Inty2
                        End If
                    ' Counts other than -1, 1 or 2 report no intersection and reset the command.
                    Case Else
                        Beep()
                        MsgBox("No Intersection Found.", MsgBoxStyle.OkOnly, "Project to Object")
                        ResetFlag = True
                        Exit Sub
                End Select
                ThisArc.x3 = arcx3
                ThisArc.y3 = arcy3
                ThisArc.radius = arcR
                ThisArc.x1 = arcx1
                ThisArc.y1 = arcy1
                ThisArc.z1 = arcz1
                ThisArc.betapc = arcbeta

            ' Only found types 1 and 2 can be projected onto; any other type reports and resets.
            Case Else
                Beep()
                MsgBox("Sorry, can only extend to a Line or Circle.", MsgBoxStyle.OkOnly, "Extend to Object")
                ResetFlag = True
                Exit Sub
        End Select
    End Sub

End Module
