' Draws a temporary preview of an object that is being built, extended or dragged. tracerType
' picks the branch, and axistype picks the target picture box and its scale. After SetScale
' prepares gr, each branch reads the shared cursor (CursorX/Y/Z) and module-level inputs such as
' c, s, l, d, pt and LineEquation, works out the preview and draws it through DrawObject or
' DrawScaledLine. Most branches store the result in ObjectArray(0) and set resize so the grid
' shows it, and they report lengths, radii or angles to SetDimension unless those are locked.
' Multi-call branches keep their progress in the shared FirstTracer counter and in Static locals.
Imports System.Drawing.Drawing2D
Imports System.Math


Partial Module DrawObjects
    ''' <summary>
    ''' axistype selects the view: SID1 and SID2 draw into the left and right side boxes, and any
    ''' other value draws into PictureBox1; several branches add guides only when axistype is 0.
    ''' tracerType picks one Case below, and 11, 29, 34, 35, 40 or any value without a Case draw
    ''' nothing. gr should belong to the box that axistype selects, because SetScale is given that
    ''' box's width, corners and scale.
    ''' </summary>
    Public Sub DrawTracer(ByVal axistype As Integer, ByVal tracerType As Integer, ByVal gr As Graphics)
        Dim q As Single
        Dim DragTool As Object
        Dim viewcornerh As Single
        Dim viewcornerv As Single
        Dim dimensionchanged As Boolean
        Dim NewBeta As Single
        Dim radius As Single
        Dim OldBeta As Single
        Dim resize As Boolean
        Dim SideCursorY As Single
        Dim tracerx1 As Single
        Dim tracery1 As Single
        Dim tracerz1 As Single
        Dim NewZ As Single
        Dim A1 As ObjectType
        Dim A2 As ObjectType
        Dim A3 As ObjectType
        Dim A4 As ObjectType
        Dim filleterror As Integer
        Dim ncx1 As Single
        Dim ncy1 As Single
        Dim ncx3 As Single
        Dim ncy3 As Single
        ' DragStartX/Y/Z and DragShift are written only by tracerType 8 on the first call of a
        ' drag, and TracerStartAngle only by tracerType 12 on its first call. Being Static they
        ' keep their values between calls, so later calls of the same gesture measure from the
        ' same start, and a new gesture overwrites them only after FirstTracer has gone back to 0.
        Static DragStartX As Single
        Static DragStartY As Single
        Static DragStartZ As Single
        Static DragShift As Integer
        Static TracerStartAngle As Single
        ' With onerrflag set, a runtime error anywhere in the rest of the call is skipped and
        ' execution carries on at the next statement, so a helper that fails leaves its outputs as
        ' they were and the preview is drawn from those values; without the flag the error goes to
        ' the caller.
        If onerrflag Then
            On Error Resume Next
        End If
        Dim Angle1 As Single
        Dim Angle2 As Single
        Dim linelength As Single
        Dim dx1 As Single
        Dim dy1 As Single
        Dim fencedz As Single
        Dim row As Integer
        Dim objecti As Integer
        Dim firstobjectrow As Integer
        Dim secondobjectrow As Integer
        Dim l4 As Integer
        Dim m4 As Integer
        Dim objdraw As ObjectType
        Dim d1x As Single
        Dim directy As Single
        Dim scaleylw As Single
        Dim originangle As Single
        Dim perpendicular As Single
        Dim hotrodx As Single
        Dim hotrody As Single
        Dim newcenterx1 As Single
        Dim newcentery1 As Single
        Dim ri As Single
        Dim dx As Single
        Dim dy As Single
        Dim offsetdistance As Single
        Dim dragdistance As Single
        Dim figurerows() As Integer
        Dim BetaWithCuve As Boolean
        Dim StartAngle As Single
        Dim EndAngle As Single
        Dim s1 As Single
        Dim s2 As Single
        Dim maxspirallength As Single
        Dim SpiralLength As Single
        Dim n1yb As Single
        Dim n2yb As Single
        Dim BarSize As Single
        Dim LastZ As Single
        Dim LastYbar As Single
        Dim fromStation As Single
        Dim toStation As Single
        Dim grade As Single
        Dim TracerX As Single
        Dim TracerY As Single
        Dim tracercursor As Integer
        Dim foundgroup As GroupType

        objdraw = Nothing
        ' kc of slot 0 is cleared before any branch runs, so a branch that never writes
        ' ObjectArray(0) leaves kc at 0 there and the final block can tell that nothing new was
        ' stored.
        Drawings(CurrentDrawingIndex).ObjectArray(0).kc = 0
        firstobjectrow = ToolSetup.FoundObject1
        secondobjectrow = ToolSetup.FoundObject2
        ' Each view sets m4 and l4 to the box's client width and height, scaleylw to that view's
        ' scale, and (in the side views) viewcornerh/viewcornerv to its corners; all of these are
        ' passed on to every DrawObject call below.
        Select Case axistype

            ' The left side box pairs SideCornerX with SideLeftCornerZ and SideLeftScale; d1x is
            ' derived here from height times scale over width.
            Case Is = viewtypes.SID1
                With FormMain.PictureBoxSideLeft.ClientSize
                    m4 = .Width
                    l4 = .Height
                End With
                scaleylw = Drawings(CurrentDrawingIndex).DrawScreen.SideLeftScale
                viewcornerh = Drawings(CurrentDrawingIndex).DrawScreen.SideCornerX
                viewcornerv = Drawings(CurrentDrawingIndex).DrawScreen.SideLeftCornerZ
                SetScale(gr, m4, viewcornerh, viewcornerv, scaleylw)
                With FormMain.PictureBoxSideLeft.ClientSize
                    d1x = .Height * (scaleylw / .Width)
                End With

            ' The right side box uses SideCornerY, SideRightCornerZ and SideRightScale, and passes
            ' them to SetScale directly from DrawScreen rather than from the locals just filled.
            Case Is = viewtypes.SID2
                With FormMain.PictureBoxSideRight.ClientSize
                    m4 = .Width
                    l4 = .Height
                End With
                scaleylw = Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale
                viewcornerh = Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY
                viewcornerv = Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ
                SetScale(gr, m4, Drawings(CurrentDrawingIndex).DrawScreen.SideCornerY, Drawings(CurrentDrawingIndex).DrawScreen.SideRightCornerZ, Drawings(CurrentDrawingIndex).DrawScreen.SideRightScale)
                With FormMain.PictureBoxSideRight.ClientSize
                    directy = .Height * (scaleylw / .Width)
                End With

            Case Else
                With FormMain.PictureBox1.ClientSize
                    m4 = .Width
                    l4 = .Height
                End With
                scaleylw = Drawings(CurrentDrawingIndex).DrawScreen.CRScale
                ' GetYoffset gives the value that the guide lines subtract each Y from
                ' (SideCursorY - y), so in this view the dotted guides are drawn with Y mirrored
                ' about that offset. In the side views SideCursorY is never set and stays 0, so
                ' the same subtraction simply negates Y.
                SideCursorY = GetYoffset(CurrentDrawingIndex)
                SetScale(gr, m4, Drawings(CurrentDrawingIndex).DrawScreen.CornerX, Drawings(CurrentDrawingIndex).DrawScreen.CornerY, Drawings(CurrentDrawingIndex).DrawScreen.CRScale)

        End Select
        ' l23 grows in proportion to scaleylw and shrinks as the box widens. For example, scaleylw
        ' 600 in a box 1200 pixels wide gives 3 * 600 / 1200 = 1.5, and doubling the scale doubles
        ' it. It sets the width of the dotted guide lines, and twice it sets the width of FTpen.
        Dim l23 As Single = 3 * scaleylw / m4
        ' The nested Using blocks dispose every pen when control leaves the Select below. That
        ' includes leaving through Exit Select and the early Exit Sub returns inside the branches.
        ' All six pens start in the highlight colour; selectpen is the one restyled per branch and
        ' handed to DrawObject.
        Using selectpen As Pen = New Pen(Color.FromArgb(Talrarel.ObjectHighlightColor), 1)
            Using blackpen As Pen = New Pen(Color.FromArgb(Talrarel.ObjectHighlightColor), 1)
                Using TextpenB As Pen = New Pen(Color.FromArgb(Talrarel.ObjectHighlightColor), 1)
                    Using pentick As Pen = New Pen(Color.FromArgb(Talrarel.ObjectHighlightColor), 1)
                        Using dimpen As Pen = New Pen(Color.FromArgb(Talrarel.ObjectHighlightColor), 1)
                            Using FTpen As Pen = New Pen(Color.White, l23 * 2)
                                ' For tracerType 12 and 22, selectpen takes the layer, style and
                                ' caps of the object at ToolSetup.FoundObject1, so the preview
                                ' matches that object, and pentick is styled the same way. Every
                                ' other type uses the layer, style and caps currently set on
                                ' DrawScreen.
                                Select Case tracerType
                                    Case Is = 12, 22
                                        SetPenColorStyle(axistype, gr, selectpen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).layer, Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).Style)
                                        SetPenColorStyle(axistype, gr, pentick, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).layer, Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).Style)
                                        selectpen.SetLineCap(Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).LineStartCap, Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).LineEndCap, DashCap.Flat)

                                    Case Else
                                        SetPenColorStyle(axistype, gr, selectpen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).DrawScreen.Layer, Drawings(CurrentDrawingIndex).DrawScreen.Style)
                                        selectpen.SetLineCap(Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap, Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap, DashCap.Flat)
                                End Select
                                ' dimpen copies the width chosen by SetPenColorStyle before any
                                ' branch narrows selectpen to l23 for guides.
                                dimpen.Width = selectpen.Width
                                Select Case tracerType
                                    Case Is = 1
                                        ' This branch draws only when axistype is 0. It draws the
                                        ' terrain if the terrain toolbar is showing, then the
                                        ' fence rectangle from the zoom start point to the cursor.
                                        ' Slot 0 is cleared and resize stays False, so the object
                                        ' grid is left alone.
                                        If axistype = 0 Then

                                            If FormMain.TerrainToolbar.Visible Then
                                                DrawTerrain(gr, SideCursorY, DragObjectRow, True, True)
                                            End If
                                            DrawFenceRectangle(gr, zoomx1, zoomy1, zoomz1, CursorX, CursorY, CursorZ)
                                            Drawings(CurrentDrawingIndex).ObjectArray(0) = Nothing
                                        End If

                                    Case Is = 2
                                        If axistype = 0 Then

                                            ' A fence of fixed size moves with the cursor. The
                                            ' offset between zoomx1/zoomy1 and fencedx1/fencedy1
                                            ' is added to the cursor, with no change in Z. For
                                            ' example, zoom (10, 5) and fenced (4, 2) give an
                                            ' offset of (6, 3), so a cursor at (20, 20) gives a
                                            ' rectangle from (20, 20) to (26, 23).
                                            dx1 = zoomx1 - fencedx1
                                            dy1 = zoomy1 - fencedy1
                                            fencedz = 0
                                            DrawFenceRectangle(gr, CursorX, CursorY, CursorZ, CursorX + dx1, CursorY + dy1, CursorZ + fencedz)
                                        End If

                                    ' This branch previews a straight segment that ends at the
                                    ' cursor. For 16 and 23 the start comes from ExtendLine on the
                                    ' shared LineEquation; otherwise it is the mouse-down point.
                                    ' Type 23 also takes its style, layer, caps and pen from the
                                    ' object at FoundObject1 instead of the DrawScreen settings.
                                    Case Is = 3, 16, 23

                                        Dim tracerduplicate As New ObjectType
                                        DrawTracerObjectHightlights(axistype, gr)
                                        tracerduplicate.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                                        tracerduplicate.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                                        tracerduplicate.LineStartCap = Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap
                                        tracerduplicate.LineEndCap = Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap
                                        Select Case tracerType
                                            Case Is = 16
                                                ' ExtendLine runs with the stored equation and the
                                                ' cursor, and the start point is then read back from
                                                ' LineEquation.x1/y1/z1.
                                                ExtendLine(LineEquation.x1, LineEquation.y1, LineEquation.z1, LineEquation.slope, LineEquation.yint, LineEquation.grade, CursorX, CursorY, CursorX, CursorY, CursorZ)
                                                tracerduplicate.x1 = LineEquation.x1
                                                tracerduplicate.y1 = LineEquation.y1
                                                tracerduplicate.z1 = LineEquation.z1

                                            Case Is = 23
                                                tracerduplicate.Style = Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).Style
                                                tracerduplicate.layer = Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).layer
                                                tracerduplicate.Style = Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).Style
                                                tracerduplicate.LineStartCap = Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).LineStartCap
                                                tracerduplicate.LineEndCap = Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).LineEndCap
                                                ExtendLine(LineEquation.x1, LineEquation.y1, LineEquation.z1, LineEquation.slope, LineEquation.yint, LineEquation.grade, CursorX, CursorY, CursorX, CursorY, CursorZ)
                                                tracerduplicate.x1 = LineEquation.x1
                                                tracerduplicate.y1 = LineEquation.y1
                                                tracerduplicate.z1 = LineEquation.z1
                                                SetPenColorStyle(axistype, gr, selectpen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).layer, Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).Style)
                                                selectpen.SetLineCap(Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).LineStartCap, Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow).LineEndCap, DashCap.Flat)

                                            Case Else
                                                tracerduplicate.x1 = MouseDownX
                                                tracerduplicate.y1 = MouseDownY
                                                tracerduplicate.z1 = MouseDownZ

                                        End Select
                                        ' The end point is the cursor. When the start has the
                                        ' larger x, TOMSWAP is applied to the x, y and z pairs
                                        ' together, so the three coordinates of each end stay
                                        ' matched.
                                        tracerduplicate.kc = 1
                                        tracerduplicate.x2 = CursorX
                                        tracerduplicate.y2 = CursorY
                                        tracerduplicate.z2 = CursorZ
                                        If tracerduplicate.x1 > tracerduplicate.x2 Then
                                            TOMSWAP(tracerduplicate.x1, tracerduplicate.x2)
                                            TOMSWAP(tracerduplicate.y1, tracerduplicate.y2)
                                            TOMSWAP(tracerduplicate.z1, tracerduplicate.z2)
                                        End If
                                        ' While MasterCol is LineSetLine, the segment is shown
                                        ' only as a thin dotted line of width l23 instead of as a
                                        ' styled object.
                                        If MasterCol = ObjectProperty.LineSetLine Then
                                            selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                            selectpen.DashStyle = DashStyle.Dot
                                            selectpen.Width = l23
                                            DrawScaledLine(gr, selectpen, tracerduplicate.x1, tracerduplicate.y1, tracerduplicate.x2, tracerduplicate.y2, SideCursorY)
                                        Else
                                            DrawObject(2, axistype, CurrentDrawingIndex, tracerduplicate, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        End If
                                        ' Slot 0 receives the segment in its final order. The
                                        ' length below is still measured from the mouse-down
                                        ' point, not from the ExtendLine start used by 16 and 23.
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = tracerduplicate
                                        resize = True
                                        ' The length is the full 3D distance, including Z; for
                                        ' example, from (0, 0, 0) to (3, 4, 12) it is 13. It is
                                        ' written only while LineLength is not locked.
                                        If SetDimension.LineLength.OnOff = False Then
                                            dx1 = MouseDownX - CursorX
                                            dy1 = MouseDownY - CursorY
                                            fencedz = MouseDownZ - CursorZ
                                            linelength = CSng(Sqrt(dx1 ^ 2 + dy1 ^ 2 + fencedz ^ 2))
                                            SetDimension.LineLength.Value = StrgNum(linelength)
                                            dimensionchanged = True
                                        End If
                                        ' When the azimuth is locked the branch ends here, but the
                                        ' pens are still disposed and the grid and dimension
                                        ' updates at the end still run.
                                        If SetDimension.LineAzimuth.OnOff = True Then Exit Select
                                        ' q is turned into degrees (57.29577952 per radian),
                                        ' subtracted from 90, and wrapped once into the range 0 to
                                        ' below 360. For example, q = π/2 gives 0, and q = π gives
                                        ' -90, which becomes 270. One wrap is enough only while q
                                        ' lies between -2π and 2π.
                                        Call CalcCircleAngle(CursorX, CursorY, MouseDownX, MouseDownY, q)
                                        originangle = 90 - 57.29577952 * q
                                        If originangle < 0 Then originangle = originangle + 360.0!
                                        If originangle >= 360 Then originangle = originangle - 360.0!
                                        SetDimension.LineAzimuth.Value = StrgNum(originangle)
                                        dimensionchanged = True
                                    Case Is = 4, 17
                                        ' For 17 the cursor is first run through
                                        ' TangentLineProject with Tracerslope and TracerYint.
                                        ' CursorX and CursorY are passed both as the input pair
                                        ' and as the output pair, so the rest of the branch works
                                        ' with the projected point.
                                        If tracerType = 17 Then
                                            TangentLineProject(Tracerslope, TracerYint, CursorX, CursorY, CursorX, CursorY)
                                            Call DrawTracerObjectHightlights(axistype, gr)
                                        End If
                                        ' With the radius locked, the cursor is pulled along its
                                        ' ray from (c.x1, c.y1) onto the circle of that radius.
                                        ' For example, centre (0, 0), cursor (3, 4) and radius 10
                                        ' give a distance of 5 and a new cursor of (6, 8). Both
                                        ' offsets pass through CheckZero first. Otherwise the
                                        ' distance to the cursor becomes the radius dimension.
                                        If SetDimension.CircleRadius.OnOff Then
                                            radius = SetDimension.CircleRadius.Value
                                            dx1 = CheckZero(CursorX - c.x1)
                                            dy1 = CheckZero(CursorY - c.y1)
                                            perpendicular = CSng(Sqrt(dx1 * dx1 + dy1 * dy1))
                                            CursorX = c.x1 + dx1 * radius / perpendicular
                                            CursorY = c.y1 + dy1 * radius / perpendicular
                                        Else
                                            radius = CSng(Sqrt((c.x1 - CursorX) ^ 2 + (c.y1 - CursorY) ^ 2))
                                            SetDimension.CircleRadius.Value = StrgNum(radius)
                                            dimensionchanged = True
                                        End If
                                        ' The preview sweeps from betapc 0 to betapt 2π, a full
                                        ' turn, with the radius just found. x3/y3 receive the
                                        ' cursor, while x1/y1 and x2/y2 copy the first two points
                                        ' of c.
                                        objdraw.kc = 2
                                        objdraw.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                                        objdraw.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                                        objdraw.LineStartCap = Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap
                                        objdraw.LineEndCap = Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap
                                        objdraw.kc = 2
                                        objdraw.x3 = CursorX
                                        objdraw.y3 = CursorY
                                        objdraw.z3 = 0
                                        objdraw.radius = radius
                                        objdraw.betapc = 0
                                        objdraw.betapt = 6.2831853 '2 * Math.PI
                                        objdraw.x1 = c.x1
                                        objdraw.y1 = c.y1
                                        objdraw.x2 = c.x2
                                        objdraw.y2 = c.y2
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = objdraw
                                        resize = True
                                        selectpen.Width = l23
                                        selectpen.DashStyle = DashStyle.Dot
                                        selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                        ' This dotted radius guide is drawn directly with
                                        ' gr.DrawLine, subtracting Y from SideCursorY itself,
                                        ' whereas the DrawScaledLine guides elsewhere take
                                        ' SideCursorY as an argument.
                                        gr.DrawLine(selectpen, c.x1, SideCursorY - c.y1, CursorX, SideCursorY - CursorY)
                                    Case 5
                                        ' Unlike 4/17, the radius here is measured from (c.x3,
                                        ' c.y3), and a locked radius does not move the cursor. The
                                        ' object keeps c's x3/y3, ends with the cursor in x1/y1
                                        ' (the c.x1/c.y1 values written just before are replaced),
                                        ' and puts c.x1/c.y1 in x2/y2.
                                        If SetDimension.CircleRadius.OnOff Then
                                            objdraw.radius = SetDimension.CircleRadius.Value
                                        Else
                                            objdraw.radius = CSng(Sqrt((c.x3 - CursorX) ^ 2 + (c.y3 - CursorY) ^ 2))
                                            SetDimension.CircleRadius.Value = StrgNum(objdraw.radius)
                                            dimensionchanged = True
                                        End If
                                        objdraw.betapc = 0.0#
                                        objdraw.betapt = 6.2831853 '2 * Math.PI
                                        objdraw.kc = 2
                                        objdraw.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                                        objdraw.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                                        objdraw.LineStartCap = Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap
                                        objdraw.LineEndCap = Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap
                                        objdraw.kc = 2
                                        objdraw.x1 = c.x1
                                        objdraw.y1 = c.y1
                                        objdraw.x1 = CursorX
                                        objdraw.y1 = CursorY
                                        objdraw.x2 = c.x1
                                        objdraw.y2 = c.y1
                                        objdraw.x3 = c.x3
                                        objdraw.y3 = c.y3
                                        objdraw.z3 = 0
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = objdraw
                                        resize = True
                                        selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                        selectpen.DashStyle = DashStyle.Dot
                                        selectpen.Width = l23
                                        gr.DrawLine(selectpen, c.x3, SideCursorY - c.y3, CursorX, SideCursorY - CursorY)
                                    Case Is = 6, 36, 37
                                        ' On the first call, the angle of (c.x1, c.y1) about
                                        ' (c.x3, c.y3) seeds LastAngle and AccumAngle starts at 0.
                                        ' The call then returns without drawing and without
                                        ' touching slot 0, the grid or the dimensions.
                                        If FirstTracer = 0 Then
                                            Call CalcCircleAngle(c.x1, c.y1, c.x3, c.y3, q)
                                            FirstTracer = 1
                                            AccumAngle = 0.0!
                                            LastAngle = q
                                            Exit Sub
                                        End If
                                        ' Each call adds the change in cursor angle since the
                                        ' previous call, wrapped to lie within π either way, so
                                        ' crossing the 0/2π seam does not jump. For example,
                                        ' LastAngle 6.2 and q 0.1 give -6.1, and adding 2π gives
                                        ' about 0.18. A move of more than π between two calls is
                                        ' counted in the opposite direction.
                                        Call CalcCircleAngle(CursorX, CursorY, c.x3, c.y3, q)
                                        Angle1 = q - LastAngle
                                        LastAngle = q
                                        If Angle1 < 0 Then Angle1 = Angle1 + CSng(2 * PI)
                                        If Angle1 > PI Then Angle1 = Angle1 - CSng(2 * PI)
                                        AccumAngle = AccumAngle + Angle1
                                        ' The swept range runs between c.betapc and the cursor
                                        ' angle. AccumAngle is pulled back by one turn whenever it
                                        ' passes ±2π. When AccumAngle is negative, TOMSWAP is
                                        ' applied to the two bounds, so the sweep is given in the
                                        ' other order.
                                        OldBeta = c.betapc
                                        NewBeta = q
                                        If AccumAngle > CSng(2 * PI) Then AccumAngle = AccumAngle - CSng(2 * PI)
                                        If AccumAngle < -CSng(2 * PI) Then AccumAngle = AccumAngle + CSng(2 * PI)
                                        If AccumAngle < 0 Then
                                            TOMSWAP(OldBeta, NewBeta)
                                        End If
                                        If FirstTracer = 1 Then
                                            ' Nothing is built while the two bounds are within
                                            ' 0.04 of each other. For 36, CalcProjectElevation
                                            ' fills objdraw.z1 and z2 from the accumulated sweep;
                                            ' for 37, ExtendArc3 works on objdraw with
                                            ' ArcEquation. The fields set next override the
                                            ' centre, radius, angles and end points but leave z1
                                            ' and z2 untouched.
                                            If Abs(OldBeta - NewBeta) > 0.04 Then
                                                Select Case tracerType
                                                    Case Is = 36
                                                        CalcProjectElevation(firstobjectrow, CurrentDrawingIndex, AccumAngle, OldBeta, NewBeta, objdraw.z1, objdraw.z2)
                                                        Call DrawTracerObjectHightlights(axistype, gr)
                                                    Case Is = 37
                                                        ExtendArc3(ArcEquation, NewBeta, OldBeta, AccumAngle, objdraw)
                                                        Call DrawTracerObjectHightlights(axistype, gr)
                                                End Select

                                                objdraw.kc = 2
                                                objdraw.x3 = c.x3
                                                objdraw.y3 = c.y3
                                                objdraw.z3 = c.z3
                                                objdraw.radius = c.radius
                                                objdraw.betapc = NewBeta
                                                objdraw.betapt = OldBeta
                                                objdraw.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                                                objdraw.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                                                objdraw.LineStartCap = Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap
                                                objdraw.LineEndCap = Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap
                                                ' CalcCircleCoords places the end points on c's
                                                ' circle at the two bounding angles, so x1/y1 sit at
                                                ' NewBeta and x2/y2 at OldBeta.
                                                CalcCircleCoords(c.x3, c.y3, c.radius, NewBeta, objdraw.x1, objdraw.y1)
                                                CalcCircleCoords(c.x3, c.y3, c.radius, OldBeta, objdraw.x2, objdraw.y2)
                                                Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                                selectpen.Width = l23
                                                selectpen.DashStyle = DashStyle.Dot
                                                selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                                DrawScaledLine(gr, selectpen, c.x1, c.y1, c.x3, c.y3, SideCursorY)
                                                DrawScaledLine(gr, selectpen, c.x3, c.y3, CursorX, CursorY, SideCursorY)
                                            End If
                                        End If
                                        ' Slot 0 is written even when the 0.04 test skipped the
                                        ' build; in that case objdraw still holds the value it was
                                        ' given at the top of the call.
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = objdraw
                                        resize = True
                                        If SetDimension.CircleRadius.OnOff = False Then
                                            SetDimension.CircleRadius.Value = StrgNum(c.radius)
                                            dimensionchanged = True
                                        End If
                                        If SetDimension.CircleAngle.OnOff = True Then Exit Select
                                        ' The sweep is reported in degrees with its sign flipped,
                                        ' so an AccumAngle of -π/2 shows as 90 and one of +π/2
                                        ' shows as -90.
                                        SetDimension.CircleAngle.Value = StrgNum(-57.29577952 * AccumAngle)
                                        dimensionchanged = True
                                    Case Is = 7
                                        ' After the first call, c is reloaded from the object at
                                        ' FoundObject1 and the line's start is worked out again
                                        ' each time. On the first call the start is simply the
                                        ' cursor, and FirstTracer becomes 1.
                                        If FirstTracer > 0 Then
                                            c = Drawings(CurrentDrawingIndex).ObjectArray(firstobjectrow)
                                            If Drawings(CurrentDrawingIndex).DrawScreen.OrthoOffOn Then
                                                ' In ortho mode, OrthoAngle in degrees becomes π/2
                                                ' minus its radian value, kept non-negative. For
                                                ' example, 30 gives 1.047 rad, and 120 gives -0.524,
                                                ' which becomes 5.76. The point at that angle on c's
                                                ' circle is the start. The cursor is then placed a
                                                ' quarter turn further round (ri + π/2) at its full
                                                ' distance from that point, and the sign of NewZ
                                                ' from SignedDistance picks the side.
                                                ri = 0.017453293 * Drawings(CurrentDrawingIndex).DrawScreen.OrthoAngle
                                                ri = CSng(90 * PI / 180.0!) - ri
                                                If ri < 0 Then ri = ri + CSng(2 * PI)
                                                hotrodx = CSng(c.x3 + Cos(ri) * c.radius)
                                                hotrody = CSng(c.y3 + Sin(ri) * c.radius)
                                                dx = CursorX - hotrodx
                                                dy = CursorY - hotrody
                                                SignedDistance(CursorX, CursorY, c.x3, c.y3, hotrodx, hotrody, NewZ)
                                                offsetdistance = Sign(NewZ) * CSng(Sqrt(CheckZero(dx * dx + dy * dy)))
                                                ri = ri + CSng(PI / 2.0!)
                                                CursorX = CSng(hotrodx + Cos(ri) * offsetdistance)
                                                CursorY = CSng(hotrody + Sin(ri) * offsetdistance)
                                                newcenterx1 = hotrodx
                                                newcentery1 = hotrody
                                                tracerx1 = hotrodx
                                                tracery1 = hotrody
                                            Else
                                                ' Outside ortho mode, CalcCircTan is given the
                                                ' cursor, c and the ccMouseDown point, and the start
                                                ' tracerx1/y1/z1 is read from its outputs; CursorZ
                                                ' is passed to it as well.
                                                CalcCircTan(CursorX, CursorY, c, ccMouseDownx, ccMouseDowny, tracerx1, tracery1, tracerz1, CursorZ)
                                            End If
                                        Else
                                            FirstTracer = 1
                                            tracerx1 = CursorX
                                            tracery1 = CursorY
                                            tracerz1 = CursorZ
                                        End If
                                        ' The preview is a segment from the start to the cursor,
                                        ' which may have been moved, drawn in the current
                                        ' DrawScreen styles. Its reported length ignores Z, unlike
                                        ' tracerType 3, and is skipped while LineLength is locked.
                                        Call DrawTracerObjectHightlights(axistype, gr)
                                        objdraw.kc = 1
                                        objdraw.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                                        objdraw.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                                        objdraw.LineStartCap = Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap
                                        objdraw.LineEndCap = Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap
                                        objdraw.x1 = tracerx1
                                        objdraw.y1 = tracery1
                                        objdraw.z1 = tracerz1
                                        objdraw.x2 = CursorX
                                        objdraw.y2 = CursorY
                                        objdraw.z2 = CursorZ
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = objdraw
                                        resize = True
                                        If SetDimension.LineLength.OnOff = True Then Exit Select
                                        dx1 = tracerx1 - CursorX
                                        dy1 = tracery1 - CursorY
                                        linelength = CSng(Sqrt(dx1 ^ 2 + dy1 ^ 2))
                                        SetDimension.LineLength.Value = StrgNum(linelength)
                                        dimensionchanged = True
                                    Case Is = 8
                                        ' The pen takes the dragged row's own layer, style and
                                        ' caps. dragdx/dragdy/dragdz are module-level variables,
                                        ' not locals, and hold the offset from the drag start
                                        ' fixed on the first call.
                                        SetPenColorStyle(axistype, gr, selectpen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).layer, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).Style)
                                        selectpen.SetLineCap(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).LineStartCap, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).LineEndCap, DashCap.Flat)
                                        If FirstTracer > 0 Then
                                            dragdx = CursorX - DragStartX
                                            dragdy = CursorY - DragStartY
                                            dragdz = CursorZ - DragStartZ
                                        Else
                                            FirstTracer = 1
                                            ' The drag start is chosen once per drag: the cursor
                                            ' itself when MouseDownShift is 1, the snapped found
                                            ' point when snapping is on, and otherwise the
                                            ' FindMouseDown point. The offsets start at zero, so
                                            ' the first call draws the object where it already
                                            ' lies.
                                            If MouseDownShift = 1 Then
                                                DragStartX = CursorX
                                                DragStartY = CursorY
                                                DragStartZ = CursorZ
                                            ElseIf Drawings(CurrentDrawingIndex).DrawScreen.SnapOffOn <> 0 Then
                                                DragStartX = foundpointx
                                                DragStartY = foundpointy
                                                DragStartZ = foundpointz
                                            Else
                                                DragStartX = FindMouseDownX
                                                DragStartY = FindMouseDownY
                                                DragStartZ = FindMouseDownZ
                                            End If
                                            DragShift = MouseDownShift
                                            dragdx = 0
                                            dragdy = 0
                                            dragdz = 0
                                            ' When MasterRow is 0, dragflag is positive and a row
                                            ' is being dragged, the drag starts only once the
                                            ' movement since the press, summed as |dx|+|dy|+|dz|,
                                            ' reaches CRScale/200. For example, with CRScale 400
                                            ' the limit is 2; a move of (0.5, 0.7, 0) totals 1.2,
                                            ' so FirstTracer returns to 0 and the next call starts
                                            ' over.
                                            If MasterRow = 0 And dragflag > 0 And DragObjectRow > 0 Then
                                                dragdistance = Abs(FindMouseDownX - CursorX) + Abs(FindMouseDownY - CursorY) + Abs(FindMouseDownZ - CursorZ)
                                                If dragdistance < Drawings(CurrentDrawingIndex).DrawScreen.CRScale / 200 Then
                                                    FirstTracer = 0
                                                    Exit Sub
                                                End If
                                            End If
                                        End If
                                        ' A row with kc 6 is moved together with its figure,
                                        ' unless the drag began with DragShift 2. GetFigureObjects
                                        ' returns the count in element 0 and the rows in elements
                                        ' 1 to count. Each row is drawn shifted by the offset with
                                        ' its own pen settings. Slot 0 and resize are left as they
                                        ' are, so the grid does not change.
                                        If Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).kc = 6 And Not DragShift = 2 Then
                                            ReDim figurerows(0)
                                            GetFigureObjects(0, CurrentDrawingIndex, DragObjectRow, figurerows)
                                            For objecti = 1 To figurerows(0)
                                                row = figurerows(objecti)
                                                SetPenColorStyle(axistype, gr, selectpen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(row).layer, Drawings(CurrentDrawingIndex).ObjectArray(row).Style)
                                                selectpen.SetLineCap(Drawings(CurrentDrawingIndex).ObjectArray(row).LineStartCap, Drawings(CurrentDrawingIndex).ObjectArray(row).LineEndCap, DashCap.Flat)
                                                objdraw = Drawings(CurrentDrawingIndex).ObjectArray(row)
                                                AddDxyToObject(objdraw, dragdx, dragdy, dragdz)
                                                Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                            Next objecti
                                        Else
                                            objdraw = Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow)
                                            AddDxyToObject(objdraw, dragdx, dragdy, dragdz)
                                            Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        End If
                                    Case Is = 9, 10
                                        ' This branch builds the pieces A1 and A2, plus s8line,
                                        ' from the objects at FoundObject1 and FoundObject2;
                                        ' BetaWithCuve is True only for 10, which also draws
                                        ' s8line. If the helper set endflag to 1, the flag is
                                        ' reset and the call returns with nothing drawn, slot 0's
                                        ' kc still 0 and the grid untouched.
                                        Call DrawTracerObjectHightlights(axistype, gr)

                                        Dim s8line As ObjectType
                                        Select Case tracerType
                                            Case Is = 9, 10
                                                If tracerType = 10 Then
                                                    BetaWithCuve = True
                                                Else
                                                    BetaWithCuve = False
                                                End If
                                                CalcSpiral2tan(firstobjectrow, secondobjectrow, BetaWithCuve, A1, A2, s8line)
                                        End Select
                                        If endflag = 1 Then
                                            endflag = 0
                                            Exit Sub
                                        End If
                                        '-------------------------------------------edit draw 2 spirals
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, A1, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, A2, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        If tracerType = 10 Then Call DrawObject(2, axistype, CurrentDrawingIndex, s8line, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        ' Only A1 is put in slot 0, so the grid shows the first
                                        ' piece. In plan view, both end points of each piece are
                                        ' highlighted.
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = A1
                                        resize = True
                                        If axistype = 0 Then
                                            Call DrawEndpointHighlight2(gr, A1.x2, A1.y2, A1.z2)
                                            Call DrawEndpointHighlight2(gr, A2.x2, A2.y2, A2.z2)
                                            Call DrawEndpointHighlight2(gr, A1.x1, A1.y1, A1.z1)
                                            Call DrawEndpointHighlight2(gr, A2.x1, A2.y1, A2.z1)
                                        End If
                                        ' The radius is shown as |A2.x3 / (2 * A2.y3)|; for
                                        ' example, x3 = 100 and y3 = 0.25 give 200.
                                        If SetDimension.SpiralRadius.OnOff = False Then
                                            SetDimension.SpiralRadius.Value = StrgNum(Math.Abs(A2.x3 / (2 * A2.y3)))
                                            dimensionchanged = True
                                        End If
                                    Case Is = 12
                                        ' q is the cursor's angle about (c.x3, c.y3). The first
                                        ' call records q as TracerStartAngle and returns. The
                                        ' second call fixes FirstBetaDirection as the sign of
                                        ' start minus current and moves FirstTracer to 2, so the
                                        ' direction stays fixed for the rest of the gesture.
                                        Call CalcCircleAngle(CursorX, CursorY, c.x3, c.y3, q)
                                        Select Case FirstTracer
                                            Case 0
                                                FirstTracer = 1
                                                TracerStartAngle = q
                                                Exit Sub
                                            Case 1
                                                FirstTracer = 2
                                                FirstBetaDirection = Math.Sign(TracerStartAngle - q)
                                        End Select
                                        ' The extension runs between c.betapc and the cursor
                                        ' angle. When the direction is zero or negative, TOMSWAP
                                        ' is applied to the pair and Angle1 takes NewBeta as left
                                        ' by that call; otherwise Angle1 is q. A direction of 0,
                                        ' which means no angular change between the first two
                                        ' calls, is handled like a negative one.
                                        NewBeta = c.betapc
                                        If FirstBetaDirection <= 0 Then
                                            TOMSWAP(NewBeta, q)
                                            Angle1 = NewBeta
                                        Else
                                            Angle1 = q
                                        End If
                                        If FirstTracer = 2 Then
                                            ' ExtendArc2 is called only once the two angles differ
                                            ' by more than 0.04; it uses ArcEquation and the found
                                            ' point, fills objdraw, and the result is drawn. Below
                                            ' that gap, slot 0 receives objdraw as it was at the
                                            ' top of the call.
                                            If Math.Abs(NewBeta - q) > 0.04 Then
                                                ExtendArc2(ArcEquation, NewBeta, q, foundpointx, foundpointy, objdraw)
                                                Call DrawTracerObjectHightlights(axistype, gr)
                                                Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                            End If
                                        End If
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = objdraw
                                        resize = True
                                        If axistype = 0 Then
                                            selectpen.Width = l23
                                            selectpen.DashStyle = DashStyle.Dot
                                            selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                            DrawScaledLine(gr, selectpen, c.x1, c.y1, c.x3, c.y3, SideCursorY)
                                            DrawScaledLine(gr, selectpen, c.x3, c.y3, CursorX, CursorY, SideCursorY)
                                        End If
                                        If SetDimension.LineLength.OnOff = True Then Exit Select
                                        ' Angle1, as left after CalcCircleDelta with c.betapc, is
                                        ' the swept angle, and for a non-positive direction its
                                        ' complement 2π - Angle1 is used instead. The arc length
                                        ' is that angle times c.radius; for example, 0.5 rad on
                                        ' radius 100 gives 50.
                                        CalcCircleDelta(c.betapc, Angle1)
                                        If FirstBetaDirection <= 0 Then Angle1 = CSng(2 * PI) - Angle1
                                        SetDimension.LineLength.Value = StrgNum(Angle1 * c.radius)
                                        dimensionchanged = True
                                    Case Is = 13
                                        ' MakeRectangle builds four objects, A1 to A4, from (l.x1,
                                        ' l.y1, l.z1) to the cursor for the view where the mouse
                                        ' went down. All four are drawn, but only A1 reaches slot
                                        ' 0.
                                        MakeRectangle(MouseDownViewType, CurrentDrawingIndex, l.x1, l.y1, l.z1, CursorX, CursorY, CursorZ, 0, 0, A1, A2, A3, A4)
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, A1, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, A2, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, A3, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, A4, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = A1
                                        resize = True
                                        ' The length and azimuth follow tracerType 3 but are
                                        ' measured from (l.x1, l.y1) in 2D only; for example, from
                                        ' (0, 0) to a cursor at (3, 4) the length is 5.
                                        If SetDimension.LineLength.OnOff = False Then
                                            dx1 = l.x1 - CursorX
                                            dy1 = l.y1 - CursorY
                                            linelength = CSng(Sqrt(dx1 ^ 2 + dy1 ^ 2))
                                            SetDimension.LineLength.Value = StrgNum(linelength)
                                            dimensionchanged = True
                                        End If
                                        If SetDimension.LineAzimuth.OnOff = True Then Exit Select
                                        Call CalcCircleAngle(CursorX, CursorY, l.x1, l.y1, q)
                                        originangle = 90 - 57.29577952 * q
                                        If originangle < 0 Then originangle = originangle + 360.0!
                                        If originangle >= 360 Then originangle = originangle - 360.0!
                                        SetDimension.LineAzimuth.Value = StrgNum(originangle)
                                        dimensionchanged = True
                                    Case Is = 14, 15
                                        If tracerType = 14 Then
                                            ' CalcSpiralTS (for 14) or CalcSpiralSC (for 15) fills
                                            ' objdraw from the cursor and the two points of s. kc
                                            ' is then set to 3 with the current DrawScreen styles,
                                            ' overriding those fields from the helper. In plan
                                            ' view, 14 highlights the x2 end and 15 the x1 end.
                                            CalcSpiralTS(CursorX, CursorY, s.x1, s.y1, s.z1, s.x2, s.y2, s.z2, objdraw)
                                        Else
                                            CalcSpiralSC(CursorX, CursorY, s.x1, s.y1, s.z1, s.x2, s.y2, s.z2, objdraw)
                                        End If
                                        objdraw.kc = 3
                                        objdraw.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                                        objdraw.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                                        objdraw.LineStartCap = Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap
                                        objdraw.LineEndCap = Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap
                                        Call DrawTracerObjectHightlights(axistype, gr)
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = objdraw
                                        resize = True
                                        If axistype = 0 Then
                                            If tracerType = 14 Then
                                                Call DrawEndpointHighlight2(gr, objdraw.x2, objdraw.y2, objdraw.z2)
                                            Else
                                                Call DrawEndpointHighlight2(gr, objdraw.x1, objdraw.y1, objdraw.z1)
                                            End If
                                        End If
                                        ' x3 of the result is reported as the spiral length, and
                                        ' |x3 / (2 * y3)| as the radius, with the denominator
                                        ' passed through CheckZero; for example, x3 = 80 and y3 =
                                        ' 0.2 give 200. Each value is skipped while its own
                                        ' dimension is locked.
                                        If SetDimension.SpiralLength.OnOff = False Then
                                            SetDimension.SpiralLength.Value = StrgNum(objdraw.x3)
                                            dimensionchanged = True
                                        End If
                                        If SetDimension.SpiralRadius.OnOff = True Then Exit Select
                                        Dim SpiralRadius As Single = Math.Abs(objdraw.x3 / CheckZero(2 * objdraw.y3))
                                        SetDimension.SpiralRadius.Value = StrgNum(SpiralRadius)
                                        dimensionchanged = True
                                    Case Is = 18
                                        Call DrawTracerObjectHightlights(axistype, gr)
                                        ' Fillet joins the objects at FoundObject1 and
                                        ' FoundObject2. A positive filleterror returns at once,
                                        ' after the highlights but before slot 0, the grid or the
                                        ' dimensions change. The result is drawn only when its two
                                        ' angles differ by more than 0.04, but slot 0, the guides
                                        ' and the radius dimension use objdraw either way.
                                        Call Fillet(objdraw, firstobjectrow, secondobjectrow, filleterror)
                                        If filleterror > 0 Then Exit Sub
                                        If Abs(objdraw.betapc - objdraw.betapt) > 0.04 Then
                                            objdraw.kc = 2
                                            objdraw.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                                            objdraw.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                                            objdraw.LineStartCap = Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap
                                            objdraw.LineEndCap = Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap
                                            Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        End If
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = objdraw
                                        resize = True
                                        If axistype = 0 Then
                                            selectpen.Width = l23
                                            selectpen.DashStyle = DashStyle.Dot
                                            selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                            ' In plan view, dotted guides join each end point to
                                            ' (x3, y3) of the result, and both end points are
                                            ' highlighted.
                                            DrawScaledLine(gr, selectpen, objdraw.x1, objdraw.y1, objdraw.x3, objdraw.y3, SideCursorY)
                                            DrawScaledLine(gr, selectpen, objdraw.x2, objdraw.y2, objdraw.x3, objdraw.y3, SideCursorY)
                                            Call DrawEndpointHighlight2(gr, objdraw.x1, objdraw.y1, objdraw.z1)
                                            Call DrawEndpointHighlight2(gr, objdraw.x2, objdraw.y2, objdraw.z2)
                                        End If
                                        If SetDimension.CircleRadius.OnOff = True Then Exit Select
                                        SetDimension.CircleRadius.Value = StrgNum(objdraw.radius)
                                        dimensionchanged = True
                                    Case Is = 19
                                        ' CircFromPoints derives a centre (ncx3, ncy3), a first
                                        ' point (ncx1, ncy1) and a radius from the found point,
                                        ' the cursor and the object at FoundObjectRow. The angles
                                        ' of the first point and of the cursor about the centre
                                        ' bound the preview, in reverse order when FirstTracer is
                                        ' 1. Style and layer come from FoundObjectRow, and the
                                        ' caps come from DrawScreen.
                                        CircFromPoints(foundpointx, foundpointy, CursorX, CursorY, FoundObjectRow, ncx1, ncy1, ncx3, ncy3, radius)
                                        CalcCircleAngle(ncx1, ncy1, ncx3, ncy3, Angle1)
                                        CalcCircleAngle(CursorX, CursorY, ncx3, ncy3, Angle2)
                                        If FirstTracer = 1 Then
                                            StartAngle = Angle2
                                            EndAngle = Angle1
                                        Else
                                            StartAngle = Angle1
                                            EndAngle = Angle2
                                        End If
                                        objdraw.kc = 2
                                        objdraw.Style = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).Style
                                        objdraw.layer = Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).layer
                                        objdraw.LineStartCap = Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap
                                        objdraw.LineEndCap = Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap
                                        objdraw.x3 = ncx3
                                        objdraw.y3 = ncy3
                                        objdraw.z3 = 0
                                        objdraw.radius = radius
                                        objdraw.betapc = StartAngle
                                        objdraw.betapt = EndAngle
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = objdraw
                                        resize = True
                                        ' Side views stop after storing the preview; only plan
                                        ' view adds the two dotted guides from the centre.
                                        If axistype <> 0 Then Exit Select


                                        selectpen.Width = l23
                                        selectpen.DashStyle = DashStyle.Dot
                                        selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                        DrawScaledLine(gr, selectpen, ncx3, ncy3, CursorX, CursorY, SideCursorY)
                                        DrawScaledLine(gr, selectpen, ncx1, ncy1, ncx3, ncy3, SideCursorY)
                                    Case Is = 20
                                        ' AlignObjects does its own drawing from the found rows
                                        ' and points. Slot 0 and resize are not touched, so the
                                        ' grid stays as it was.
                                        Call AlignObjects(gr, False, CursorX, CursorY, secondfoundrow, foundpointx, foundpointy, foundpointz, firstfoundrow, firstx1, firsty1, firstz1, FirstFigureRow)
                                    Case Is = 21
                                        Call DrawTracerObjectHightlights(axistype, gr)
                                        ' Arc2Arcs builds the preview from the cursor and the two
                                        ' found rows. It is then given kc 2, the DrawScreen styles
                                        ' and a z3 of 0 before drawing. In plan view, dotted
                                        ' guides run from each end to (x3, y3).
                                        Call Arc2Arcs(CursorX, CursorY, firstobjectrow, secondobjectrow, objdraw)
                                        objdraw.kc = 2
                                        objdraw.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                                        objdraw.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                                        objdraw.LineStartCap = Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap
                                        objdraw.LineEndCap = Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap
                                        objdraw.z3 = 0
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = objdraw
                                        resize = True
                                        If axistype = 0 Then
                                            selectpen.Width = l23
                                            selectpen.DashStyle = DashStyle.Dot
                                            selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                            DrawScaledLine(gr, selectpen, objdraw.x1, objdraw.y1, objdraw.x3, objdraw.y3, SideCursorY)
                                            DrawScaledLine(gr, selectpen, objdraw.x2, objdraw.y2, objdraw.x3, objdraw.y3, SideCursorY)
                                        End If
                                        If SetDimension.CircleRadius.OnOff = True Then Exit Select
                                        SetDimension.CircleRadius.Value = StrgNum(objdraw.radius)
                                        dimensionchanged = True
                                    Case Is = 22
                                        ' maxspirallength is the plan distance between the two
                                        ' stored points of s. A sprialextendend of 1 anchors the
                                        ' extension at the first point (with z1 as grade); any
                                        ' other value uses the second point. s1 is the cursor's
                                        ' distance from that anchor divided by maxspirallength;
                                        ' for example, 50 over 200 gives 0.25.
                                        fromStation = CSng(s.x2 - s.x1)
                                        toStation = CSng(s.y2 - s.y1)
                                        maxspirallength = CSng(Sqrt(fromStation * fromStation + toStation * toStation))
                                        If sprialextendend = 1 Then
                                            LastZ = s.x1
                                            LastYbar = s.y1
                                            grade = s.z1
                                        Else
                                            LastZ = s.x2
                                            LastYbar = s.y2
                                            grade = s.z2
                                        End If
                                        fromStation = CSng(LastZ - CursorX)
                                        toStation = CSng(LastYbar - CursorY)
                                        SpiralLength = CSng(Sqrt(fromStation * fromStation + toStation * toStation))
                                        s1 = SpiralLength / maxspirallength
                                        s2 = s1
                                        ' These lines reduce to n1yb = LastZ * (1 - s1) and n2yb =
                                        ' LastYbar * (1 - s2), since 2L / (-2 / s1) = -L * s1 and
                                        ' 2L / 2 = L; for example, LastZ 100 with s1 0.25 gives
                                        ' 75. CalcMatrix is then called on s with these values and
                                        ' grade, and s is drawn, stored in slot 0, and its x3
                                        ' reported as the length.
                                        n1yb = 2 * LastZ
                                        n2yb = 2 * LastYbar
                                        n1yb = CSng(n1yb / (-2.0 / s1) + n1yb / 2)
                                        n2yb = CSng(n2yb / (-2.0 / s2) + n2yb / 2)
                                        BarSize = s1
                                        CalcMatrix(s, 1, 0, s1, 0, 0, s2, n1yb, n2yb, BarSize, grade)
                                        Call DrawTracerObjectHightlights(axistype, gr)
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, s, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = s
                                        resize = True
                                        If Not SetDimension.LineLength.OnOff Then
                                            SetDimension.LineLength.Value = StrgNum(s.x3)
                                            dimensionchanged = True
                                        End If
                                    Case Is = 24
                                        Call DrawTracerObjectHightlights(axistype, gr)
                                        ' ArcLineArc receives the cursor and the two found rows
                                        ' (tracercursor holds FoundObject1, and row holds
                                        ' FoundObject2) and fills objdraw. The Endx/Endy outputs
                                        ' start at 0.
                                        TracerX = CursorX
                                        TracerY = CursorY
                                        tracercursor = firstobjectrow
                                        row = secondobjectrow
                                        Dim Endx1 As Single = 0
                                        Dim Endy1 As Single = 0
                                        Dim Endx2 As Single = 0
                                        Dim Endy2 As Single = 0
                                        Call ArcLineArc(objdraw, TracerX, TracerY, tracercursor, row, Endx1, Endy1, Endx2, Endy2)

                                        objdraw.kc = 2
                                        objdraw.Style = Drawings(CurrentDrawingIndex).DrawScreen.Style
                                        objdraw.layer = Drawings(CurrentDrawingIndex).DrawScreen.Layer
                                        objdraw.LineStartCap = Drawings(CurrentDrawingIndex).DrawScreen.LineStartCap
                                        objdraw.LineEndCap = Drawings(CurrentDrawingIndex).DrawScreen.LineEndCap
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = objdraw
                                        resize = True
                                        If axistype = 0 Then
                                            selectpen.Width = l23
                                            selectpen.DashStyle = DashStyle.Dot
                                            selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                            DrawScaledLine(gr, selectpen, objdraw.x1, objdraw.y1, objdraw.x3, objdraw.y3, SideCursorY)
                                            DrawScaledLine(gr, selectpen, objdraw.x2, objdraw.y2, objdraw.x3, objdraw.y3, SideCursorY)
                                        End If
                                        If SetDimension.CircleRadius.OnOff = True Then Exit Select
                                        SetDimension.CircleRadius.Value = StrgNum(objdraw.radius)
                                        dimensionchanged = True
                                    Case Is = 25
                                        ' This branch moves a whole figure along the tangent line.
                                        ' The cursor is projected as in tracerType 17, and the
                                        ' offset is taken from the found point. Every row that
                                        ' GetFigureObjects returns for FigNumber is drawn shifted
                                        ' by that offset, using selectpen as styled above. Slot 0
                                        ' receives the object stored at row FigNumber.
                                        TangentLineProject(Tracerslope, TracerYint, CursorX, CursorY, CursorX, CursorY)
                                        dragdx = CursorX - foundpointx
                                        dragdy = CursorY - foundpointy
                                        dragdz = CursorZ - foundpointz
                                        ReDim figurerows(0)
                                        GetFigureObjects(0, CurrentDrawingIndex, FigNumber, figurerows)
                                        For objecti = 1 To figurerows(0)
                                            row = figurerows(objecti)
                                            objdraw = Drawings(CurrentDrawingIndex).ObjectArray(row)
                                            AddDxyToObject(objdraw, dragdx, dragdy, dragdz)
                                            Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Next objecti
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = Drawings(CurrentDrawingIndex).ObjectArray(FigNumber)
                                        resize = True
                                    Case Is = 26
                                        ' AlignTurnout draws only in plan view, but slot 0 is
                                        ' cleared in every view and resize stays False, so the
                                        ' grid is left as it was.
                                        If axistype = 0 Then AlignTurnout(gr, False, CursorX, CursorY, foundpointx, foundpointy, TurnoutObject, TOx1, TOy1, turnoutrow, TOLineX1, TOLineY1, TOLineX2, TOLineY2)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = Nothing
                                    Case Is = 27
                                        If Not DragTool = 0 Then Exit Select
                                        ' This draws a dotted rubber-band line from the mouse-down
                                        ' point to the cursor; slot 0 is cleared and the grid is
                                        ' not touched.
                                        selectpen.Width = l23
                                        selectpen.DashStyle = DashStyle.Dot
                                        selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                        DrawScaledLine(gr, selectpen, MouseDownX, MouseDownY, CursorX, CursorY, SideCursorY)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = Nothing
                                    Case Is = 28
                                        ' Only the highlights are drawn; nothing is stored and the
                                        ' grid is unchanged.
                                        Call DrawTracerObjectHightlights(axistype, gr)
                                    Case Is = 30, 31, 32
                                        ' d is set up at the cursor with the drawing's
                                        ' DimensionSize, text height and font, and both angles are
                                        ' set to -1. FillStyle is tracerType - 29, so 30, 31 and
                                        ' 32 give 1, 2 and 3, except that it becomes 2 whenever
                                        ' d.x1 equals d.x2. d is then drawn with kc 7 and stored
                                        ' in slot 0.
                                        d.text = ""
                                        d.x3 = CursorX
                                        d.y3 = CursorY
                                        d.radius = Drawings(CurrentDrawingIndex).DrawScreen.DimensionSize
                                        d.FontSize = Drawings(CurrentDrawingIndex).DrawScreen.TextHeight
                                        d.FontName = Drawings(CurrentDrawingIndex).DrawScreen.FontName
                                        d.betapc = -1
                                        d.betapt = -1
                                        d.kc = 7
                                        d.FillStyle = tracerType - 29
                                        If d.x1 = d.x2 Then d.FillStyle = 2
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, d, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = d
                                        resize = True
                                    Case Is = 33
                                        ' In plan view, the mouse-down point is highlighted and
                                        ' joined to the cursor by a dotted line. Slot 0's
                                        ' coordinates and kc are written in place, its other
                                        ' fields keep their values, and the grid is refreshed from
                                        ' it.
                                        If axistype = 0 Then
                                            DrawEndpointHighlight2(gr, MouseDownX, MouseDownY, MouseDownZ)
                                            selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                            selectpen.DashStyle = DashStyle.Dot
                                            selectpen.Width = l23
                                            DrawScaledLine(gr, selectpen, MouseDownX, MouseDownY, CursorX, CursorY, SideCursorY)
                                        End If
                                        With Drawings(CurrentDrawingIndex).ObjectArray(0)
                                            .x1 = MouseDownX
                                            .y1 = MouseDownY
                                            .z1 = MouseDownZ
                                            .x2 = CursorX
                                            .y2 = CursorY
                                            .z2 = CursorZ
                                            .kc = 1
                                        End With
                                        resize = True

                                    Case Is = 38
                                        ' OffsetObject produces posLine and negLine at
                                        ' OffsetToolDistance from the object at FoundObject1. The
                                        ' pen takes that object's layer and caps, but the style of
                                        ' the object at FoundObjectRow. Each line is drawn styled,
                                        ' then drawn again with a dashed highlight pen of width
                                        ' scaleylw / 500 (2 for a scale of 1000). Nothing is
                                        ' stored and resize stays False.
                                        Dim OriginalObject As ObjectType = Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1)
                                        Dim posLine As ObjectType = Nothing
                                        Dim negLine As ObjectType = Nothing
                                        Call OffsetObject(OriginalObject, OffsetToolDistance, posLine, negLine)
                                        SetPenColorStyle(axistype, gr, selectpen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1).layer, Drawings(CurrentDrawingIndex).ObjectArray(FoundObjectRow).Style)
                                        selectpen.StartCap = Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1).LineStartCap
                                        selectpen.EndCap = Drawings(CurrentDrawingIndex).ObjectArray(ToolSetup.FoundObject1).LineEndCap
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, posLine, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, negLine, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        Using dashpen As Pen = New Pen(Color.FromArgb(Talrarel.ObjectHighlightColor), scaleylw / 500)
                                            dashpen.DashStyle = DashStyle.Dash

                                            Call DrawObject(2, axistype, CurrentDrawingIndex, posLine, gr, dashpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                            Call DrawObject(2, axistype, CurrentDrawingIndex, negLine, gr, dashpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        End Using

                                    Case Is = 39
                                        ' The radius is either the locked value or the distance
                                        ' from (pt.x1, pt.y1) to the cursor, and it is floored at
                                        ' 0.0001. Rotation is -(atan2(pt.y1 - y, pt.x1 - x) + π/2)
                                        ' in degrees. For example, a cursor straight below pt
                                        ' gives atan2 = π/2 and a rotation of -180, and one
                                        ' straight to the right gives π and -270.
                                        If SetDimension.PointRadius.OnOff Then
                                            pt.radius = SetDimension.PointRadius.Value
                                        Else
                                            pt.radius = CType(Sqrt((pt.x1 - CursorX) ^ 2 + (pt.y1 - CursorY) ^ 2), Single)
                                            SetDimension.PointRadius.Value = StrgNum(pt.radius)
                                            dimensionchanged = True
                                        End If
                                        If pt.radius < 0.0001 Then pt.radius = 0.0001
                                        pt.Rotation = -(Math.Atan2(CType(pt.y1 - CursorY, Double), CType(pt.x1 - CursorX, Double)) + PI / 2) * 57.29577952
                                        Call DrawObject(2, axistype, CurrentDrawingIndex, pt, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        If axistype = 0 Then
                                            selectpen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                                            selectpen.DashStyle = DashStyle.Dot
                                            selectpen.Width = l23
                                            gr.DrawLine(selectpen, pt.x1, SideCursorY - pt.y1, CursorX, SideCursorY - CursorY)
                                        End If
                                        Drawings(CurrentDrawingIndex).ObjectArray(0) = pt
                                        resize = True
                                    Case Is = 41
                                        ' Step 2 only draws an object of kc 4 at (c.x1, c.y1).
                                        ' Step 3 copies c into cp and fits it through the cursor:
                                        ' with a locked radius it uses Arc2PointsRadius between
                                        ' c's first two points, and otherwise Arc3Points. The
                                        ' radius is written back even when locked, and objects of
                                        ' kc 4 are drawn at both of c's points.
                                        Select Case ToolSetup.CommandStep
                                            Case Is = 2
                                                objdraw.kc = 4
                                                objdraw.x1 = c.x1
                                                objdraw.y1 = c.y1
                                                Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                            Case Is = 3
                                                Dim cp As ObjectType = c
                                                If SetDimension.CircleRadius.OnOff Then
                                                    cp.radius = SetDimension.CircleRadius.Value
                                                    Call Arc2PointsRadius(cp.x1, cp.y1, cp.x2, cp.y2, cp.radius, CursorX, CursorY, cp)
                                                Else
                                                    Call Arc3Points(cp, CursorX, CursorY)
                                                End If
                                                Call DrawObject(2, axistype, CurrentDrawingIndex, cp, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                                Drawings(CurrentDrawingIndex).ObjectArray(0) = cp
                                                resize = True
                                                SetDimension.CircleRadius.Value = StrgNum(cp.radius)
                                                dimensionchanged = True
                                                objdraw.kc = 4
                                                objdraw.x1 = c.x1
                                                objdraw.y1 = c.y1
                                                Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                                objdraw.x1 = c.x2
                                                objdraw.y1 = c.y2
                                                Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        End Select
                                    Case Is = 42
                                        '---------------------------------drag object-------------------------------------------------
                                        SetPenColorStyle(axistype, gr, selectpen, CurrentDrawingIndex, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).layer, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).Style)
                                        selectpen.SetLineCap(Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).LineStartCap, Drawings(CurrentDrawingIndex).ObjectArray(DragObjectRow).LineEndCap, DashCap.Flat)
                                        ToolSetup.FoundObject1 = DragObjectRow
                                        Call DrawTracerObjectHightlights(axistype, gr)
                                        If DragData.dragobject.kc = 6 Then
                                            foundgroup = GetFigureGroup(CurrentDrawingIndex, DragData.DragObjectRow)
                                            Call FigureGroupDraw(axistype, DragData.movetooltype, gr, DragData, CurrentDrawingIndex, m4, l4, foundgroup)
                                        Else
                                            objdraw = DragData.dragobject
                                            Call DrawObject(2, axistype, CurrentDrawingIndex, objdraw, gr, selectpen, m4, l4, scaleylw, viewcornerh, viewcornerv, False)
                                        End If
                                        ' Only a dragflag of 3 puts the preview in slot 0 and
                                        ' refreshes the grid. In the figure-group case objdraw was
                                        ' not set in this branch, so it carries its value from the
                                        ' top of the call. Any other flag clears kc in slot 0 and
                                        ' leaves the grid alone.
                                        If dragflag = 3 Then
                                            Drawings(CurrentDrawingIndex).ObjectArray(0) = objdraw
                                            resize = True
                                        Else
                                            Drawings(CurrentDrawingIndex).ObjectArray(0).kc = 0
                                            resize = False
                                        End If
                                    ' These types draw nothing, so slot 0's kc stays 0 and resize
                                    ' stays False.
                                    Case 11, 29, 34, 35, 40
                                End Select
                            End Using
                        End Using
                    End Using
                End Using
            End Using
        End Using
        ' This block runs only when a branch set resize. SetUpObjectDGV(0) fills the grid from
        ' slot 0 only when its kc is positive; a kc of zero or below clears the grid instead.
        If resize Then
            If Drawings(CurrentDrawingIndex).ObjectArray(0).kc <> 0 AndAlso Drawings(CurrentDrawingIndex).ObjectArray(0).kc > 0 Then
                SetUpObjectDGV(0)
            Else
                FormMain.DgvObject.ClearDGV()
            End If
        End If
        ' DrawSetDimension runs once per call after a branch wrote any dimension value, so a
        ' branch that changes both a length and an angle causes a single refresh.
        If dimensionchanged Then DrawSetDimension()
    End Sub

End Module
