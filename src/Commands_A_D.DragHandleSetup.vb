' SetupDragHandles places, colours and shows the drag handles in the shared HandleArray for one
' selected object, choosing a layout by the object's kind code kc. It reads the handle size of the
' current drawing and the module-level dragflag. For the arc, spiral and line kinds it uses
' FunctionsMath trigonometry to space handles along the object's direction. Every call hides
' handles 0 to 8 first, so only the handles for the current kind stay visible. Handle 10 gets the
' DragData rotation point, and SetupPopUpToolBar collects extra tool entries for a tool index into
' a local list.
Partial Module Commands_A_D
    ''' <summary>
    ''' Only the Zoom tool index adds an entry (ZoomIn); any other index leaves the list empty.
    ''' </summary>
    Public Sub SetupPopUpToolBar(ByVal thisToolIndex As Integer)
        Dim tbarrayaddons As New List(Of Integer)
        Select Case thisToolIndex
            Case TalrarelDraw.Zoom
                tbarrayaddons.Add(TalrarelFunc.ZoomIn)
        End Select

    End Sub

    ''' <summary>
    ''' Results go only into HandleArray, and the object is only read. Its fields mean different
    ''' things per kind: x1..y3 are points for most kinds, bx1..by2 are a bounding box, and
    ''' betapc/betapt are angles for kind 2 but a point for kind 8.
    ''' </summary>
    Public Sub SetupDragHandles(ByVal thisobject As ObjectType)
        ' When onerrflag is set, any runtime error moves on to the next statement, so the
        ' remaining handles are still placed; otherwise the error goes to the caller.
        If onerrflag Then On Error Resume Next
        Dim angle, y4, alpha As Single
        Dim x4, y5, length, width As Single
        Dim x5 As Single
        Dim spiralX, spiralY As Single
        Dim cosine, sine As Single

        ' length is half the handle size, and each handle is offset by it (x - length, y + length)
        ' from the point it marks. For example, a handle size of 10 gives length 5.
        length = FunctionsDraw.GetHandleSize(CurrentDrawingIndex) / 2

        'Initialize first nine handles
        Select Case dragflag
            ' With dragflag 0 or 10 the handles are only hidden: no positions, colours or rotation
            ' handle are set.
            Case 0, 10
                For ja As Integer = 0 To 8 Step 1
                    HandleArray(ja).Visible = False
                Next
            ' Every other dragflag value hides handles 0 to 8, resets their default colours, then
            ' shows only those that the object's kind positions.
            Case Else
                For ja As Integer = 0 To 8 Step 1
                    HandleArray(ja).Visible = False
                Next ja

                'Objects
                HandleArray(0).Color = Talrarel.ObjectHighlightColor
                HandleArray(1).Color = Talrarel.ObjectHighlightColor
                'Figures
                HandleArray(2).Color = Talrarel.FigureHighlightColor
                HandleArray(3).Color = Talrarel.FigureHighlightColor
                HandleArray(4).Color = Color.Yellow.ToArgb
                HandleArray(5).Color = Color.Yellow.ToArgb
                HandleArray(6).Color = Color.White.ToArgb
                HandleArray(7).Color = Talrarel.ObjectHighlightColor
                HandleArray(8).Color = Color.Red.ToArgb


                ' This is the start-to-end direction. Only kind 1 uses it, because kinds 2 and 3
                ' compute their own angles.
                x4 = FunctionsMath.CheckZero(thisobject.x2 - thisobject.x1)
                y5 = FunctionsMath.CheckZero(thisobject.y2 - thisobject.y1)
                angle = FunctionsMath.ARCTAN(x4, y5)

                'trigonometry for the dragging handles
                width = length * 2
                ' y4 is the diagonal of a square handle of side width, width times the square root
                ' of 2. With length 5, width is 10 and y4 is about 14.14, so kind 1 steps its
                ' handles about one handle-diagonal apart.
                y4 = CSng(Math.Sqrt(2 * width * width))
                ' x takes the sine and y the cosine, so the angle is measured from the y axis,
                ' matching ARCTAN(dx, dy).
                sine = CSng(Math.Sin(angle) * y4)
                cosine = CSng(Math.Cos(angle) * y4)

                Select Case thisobject.kc
                    ' Kind 1 is a straight line. Handles 0 and 1 sit on the ends, 2 and 4 step one
                    ' and two diagonals in from the start, 3 and 5 step the same distances in from
                    ' the end, and 6 sits at the midpoint. Handles 7 and 8 stay hidden.
                    Case 1
                        HandleArray(0).x = thisobject.x1 - length
                        HandleArray(0).y = thisobject.y1 + length
                        HandleArray(1).x = thisobject.x2 - length
                        HandleArray(1).y = thisobject.y2 + length

                        ' Handle 4 builds on handle 2, which builds on handle 0. So if sine is 10,
                        ' handle 2 is 10 and handle 4 is 20 to the right of handle 0.
                        HandleArray(2).x = HandleArray(0).x + sine
                        HandleArray(2).y = HandleArray(0).y + cosine
                        HandleArray(3).x = HandleArray(1).x - sine
                        HandleArray(3).y = HandleArray(1).y - cosine

                        HandleArray(4).x = HandleArray(2).x + sine
                        HandleArray(4).y = HandleArray(2).y + cosine
                        HandleArray(5).x = HandleArray(3).x - sine
                        HandleArray(5).y = HandleArray(3).y - cosine

                        ' This is the midpoint of the line. With x1 = 0, x2 = 100 and length 5,
                        ' handle 6 has x = 50 - 5 = 45.
                        HandleArray(6).x = thisobject.x1 + (thisobject.x2 - thisobject.x1) / 2 - length
                        HandleArray(6).y = thisobject.y1 + (thisobject.y2 - thisobject.y1) / 2 + length
                        For ja As Integer = 0 To 6 Step 1
                            HandleArray(ja).Visible = True
                        Next
                    ' Kind 2 is an arc with centre (x3, y3), a radius, and start and end angles
                    ' betapt and betapc. Handles 2 and 4 lie two and four lengths from the start
                    ' point, 3 and 5 the same from the end, 6 at the arc's middle, and 7 and 8
                    ' either side of 6 along the radius.
                    Case 2
                        HandleArray(0).x = thisobject.x1 - length
                        HandleArray(0).y = thisobject.y1 + length
                        HandleArray(1).x = thisobject.x2 - length
                        HandleArray(1).y = thisobject.y2 + length

                        x4 = FunctionsMath.CheckZero(thisobject.x3 - thisobject.x1)
                        y5 = FunctionsMath.CheckZero(thisobject.y3 - thisobject.y1)
                        ' Unlike kind 1, the arguments are swapped (dy, dx) and the result is
                        ' negated. The direction comes from the centre-to-start vector rather than
                        ' from the chord.
                        angle = -FunctionsMath.ARCTAN(y5, x4)
                        sine = CSng(Math.Sin(angle) * 2 * length)
                        cosine = CSng(Math.Cos(angle) * 2 * length)

                        HandleArray(2).x = thisobject.x1 + sine - length
                        HandleArray(2).y = thisobject.y1 + cosine + length
                        sine = CSng(Math.Sin(angle) * 4 * length)
                        cosine = CSng(Math.Cos(angle) * 4 * length)
                        HandleArray(4).x = thisobject.x1 + sine - length
                        HandleArray(4).y = thisobject.y1 + cosine + length

                        x4 = FunctionsMath.CheckZero(thisobject.x3 - thisobject.x2) 'delta x
                        y5 = FunctionsMath.CheckZero(thisobject.y3 - thisobject.y2) 'delta y
                        angle = -FunctionsMath.ARCTAN(y5, x4) 'angle from north
                        sine = CSng(Math.Sin(angle) * 2 * length)
                        cosine = CSng(Math.Cos(angle) * 2 * length)

                        HandleArray(3).x = thisobject.x2 - sine - length
                        HandleArray(3).y = thisobject.y2 - cosine + length
                        sine = CSng(Math.Sin(angle) * 4 * length)
                        cosine = CSng(Math.Cos(angle) * 4 * length)

                        HandleArray(5).x = thisobject.x2 - sine - length
                        HandleArray(5).y = thisobject.y2 - cosine + length

                        ' When the end angle is below the start, 2π is added to the start so the
                        ' average lands inside the arc across the wraparound. With betapt 6.0 and
                        ' betapc 0.5, alpha is 12.283 and the mean is 6.39, reduced below to about
                        ' 0.109. A plain average would give 3.25, the opposite side.
                        If thisobject.betapc < thisobject.betapt Then
                            alpha = thisobject.betapt + CSng(2 * Math.PI)
                        Else
                            alpha = thisobject.betapt
                        End If

                        'Middle Position value for Figure
                        angle = (alpha + thisobject.betapc) / 2
                        ' One subtraction is enough: both inputs are angles, so their mean with 2π
                        ' added stays below 4π.
                        If (angle > CSng(2 * Math.PI)) Then
                            angle -= CSng(2 * Math.PI)
                        End If
                        ' This is the point on the circle at the middle angle, where handle 6 is
                        ' placed.
                        x5 = CSng(thisobject.x3 + thisobject.radius * Math.Cos(angle))
                        y4 = CSng(thisobject.y3 + thisobject.radius * Math.Sin(angle))

                        HandleArray(6).x = x5 - length
                        HandleArray(6).y = y4 + length
                        ' This vector points from handle 6 toward the centre and is about 3*length
                        ' long when handle 6 lies near the circle. Handle 7 therefore lands
                        ' outside the arc and handle 8 inside it.
                        x5 = CSng(3.0F * length * FunctionsMath.CheckZero(thisobject.x3 - HandleArray(6).x) / thisobject.radius)
                        y4 = CSng(3.0F * length * FunctionsMath.CheckZero(thisobject.y3 - HandleArray(6).y) / thisobject.radius)
                        HandleArray(7).x = HandleArray(6).x - x5
                        HandleArray(7).y = HandleArray(6).y - y4
                        HandleArray(8).x = HandleArray(6).x + x5
                        HandleArray(8).y = HandleArray(6).y + y4

                        For ja As Integer = 0 To 8 Step 1
                            HandleArray(ja).Visible = True
                        Next
                    ' Kind 3 is a spiral. spiralX and spiralY are passed to CalcSpiralRadius and
                    ' then read back as a point. Adding π/2 turns the direction toward that point
                    ' by a quarter turn, and handles 2 and 4 are set along the result.
                    Case 3
                        HandleArray(0).x = thisobject.x1 - length
                        HandleArray(0).y = thisobject.y1 + length
                        HandleArray(1).x = thisobject.x2 - length
                        HandleArray(1).y = thisobject.y2 + length

                        CalcSpiralRadius(thisobject.x1, thisobject.y1, thisobject.x3, thisobject.y3, thisobject.z3, spiralX, spiralY)
                        x5 = CSng(FunctionsMath.CheckZero(spiralX - thisobject.x1))
                        y5 = CSng(FunctionsMath.CheckZero(spiralY - thisobject.y1))
                        angle = FunctionsMath.ARCTAN(x5, y5) + CSng(Math.PI / 2)

                        sine = CSng(Math.Sin(angle) * 2 * length)
                        cosine = CSng(Math.Cos(angle) * 2 * length)

                        HandleArray(2).x = thisobject.x1 + sine - length
                        HandleArray(2).y = thisobject.y1 + cosine + length

                        sine = CSng(Math.Sin(angle) * 4 * length)
                        cosine = CSng(Math.Cos(angle) * 4 * length)
                        HandleArray(4).x = thisobject.x1 + sine - length
                        HandleArray(4).y = thisobject.y1 + cosine + length

                        x5 = CSng(FunctionsMath.CheckZero(thisobject.x1 - thisobject.x2)) 'delta x
                        y5 = CSng(FunctionsMath.CheckZero(thisobject.y1 - thisobject.y2)) 'delta y
                        ' Adding π reverses the end-to-start direction. Handles 3 and 5 subtract
                        ' their offsets, so they move away from the end point along that reversed
                        ' line.
                        angle = FunctionsMath.ARCTAN(x5, y5) + Math.PI 'angle from north

                        sine = CSng(Math.Sin(angle) * 2 * length)
                        cosine = CSng(Math.Cos(angle) * 2 * length)

                        HandleArray(3).x = thisobject.x2 - sine - length
                        HandleArray(3).y = thisobject.y2 - cosine + length
                        sine = CSng(Math.Sin(angle) * 4 * length)
                        cosine = CSng(Math.Cos(angle) * 4 * length)
                        HandleArray(5).x = thisobject.x2 - sine - length
                        HandleArray(5).y = thisobject.y2 - cosine + length

                        ' This reuses the 4*length offsets computed for handle 5 with the opposite
                        ' sign, so handle 6 lies on the other side of the end point from handle 5.
                        HandleArray(6).x = thisobject.x2 + sine + length
                        HandleArray(6).y = thisobject.y2 + cosine + length
                        For ja As Integer = 0 To 6 Step 1
                            HandleArray(ja).Visible = True
                        Next ja
                    Case 4
                        ' FillStyle 0 or 1 shows only handle 0 at the first point. FillStyle 2 to
                        ' 104 shows three handles grouped at the box corner (bx2, by1). Any other
                        ' value shows no handles for this object.
                        Select Case thisobject.FillStyle
                            Case 0 To 1
                                HandleArray(0).x = thisobject.x1 - length
                                HandleArray(0).y = thisobject.y1 + length
                                HandleArray(0).Visible = True
                            Case 2 To 104
                                HandleArray(0).x = thisobject.bx2 - length
                                HandleArray(0).y = thisobject.by1 + length
                                HandleArray(2).x = thisobject.bx2 - 3 * length
                                HandleArray(2).y = thisobject.by1 + 2 * length
                                HandleArray(6).x = thisobject.bx2 + length
                                HandleArray(6).y = thisobject.by1 - length

                                HandleArray(0).Visible = True
                                HandleArray(2).Visible = True
                                HandleArray(6).Visible = True
                        End Select
                    ' Kind 5 always uses the same three-handle corner layout as kind 4 with
                    ' FillStyle 2 to 104.
                    Case 5
                        HandleArray(0).x = thisobject.bx2 - length
                        HandleArray(0).y = thisobject.by1 + length
                        HandleArray(2).x = thisobject.bx2 - 3 * length
                        HandleArray(2).y = thisobject.by1 + 2 * length
                        HandleArray(6).x = thisobject.bx2 + length
                        HandleArray(6).y = thisobject.by1 - length

                        HandleArray(0).Visible = True
                        HandleArray(2).Visible = True
                        HandleArray(6).Visible = True
                    ' Kind 6 puts handles 0 to 3 on the box corners. Handles 4 to 7 sit two
                    ' lengths further in horizontally from those corners. Handle 8 sits two
                    ' lengths right of handle 1. All nine are recoloured, so the default colours
                    ' set above do not apply.
                    Case 6
                        HandleArray(0).x = thisobject.bx1 - length
                        HandleArray(0).y = thisobject.by1 + length
                        HandleArray(1).x = thisobject.bx2 - length
                        HandleArray(1).y = thisobject.by1 + length
                        HandleArray(2).x = thisobject.bx1 - length
                        HandleArray(2).y = thisobject.by2 + length
                        HandleArray(3).x = thisobject.bx2 - length
                        HandleArray(3).y = thisobject.by2 + length

                        HandleArray(4).x = thisobject.bx1 + length
                        HandleArray(4).y = thisobject.by1 + length
                        HandleArray(5).x = thisobject.bx2 - 3 * length
                        HandleArray(5).y = thisobject.by1 + length
                        HandleArray(6).x = thisobject.bx1 + length
                        HandleArray(6).y = thisobject.by2 + length
                        HandleArray(7).x = thisobject.bx2 - 3 * length
                        HandleArray(7).y = thisobject.by2 + length
                        HandleArray(8).x = thisobject.bx2 + 1 * length
                        HandleArray(8).y = thisobject.by1 + length

                        HandleArray(0).Color = Talrarel.ObjectHighlightColor
                        HandleArray(1).Color = Talrarel.ObjectHighlightColor
                        HandleArray(2).Color = Talrarel.ObjectHighlightColor
                        HandleArray(3).Color = Talrarel.ObjectHighlightColor
                        HandleArray(4).Color = Talrarel.FigureHighlightColor
                        HandleArray(5).Color = Talrarel.FigureHighlightColor
                        HandleArray(6).Color = Talrarel.FigureHighlightColor
                        HandleArray(7).Color = Talrarel.FigureHighlightColor
                        HandleArray(8).Color = Color.White.ToArgb

                        For ja As Integer = 0 To 8 Step 1
                            HandleArray(ja).Visible = True
                        Next ja
                    ' Kind 7 marks the two end points plus a pair around (x3, y3): handle 7 uses
                    ' the usual offset, while handle 6 is shifted the other way in both x and y.
                    ' Handle 7 switches to the figure colour.
                    Case 7
                        HandleArray(0).x = thisobject.x1 - length
                        HandleArray(0).y = thisobject.y1 + length
                        HandleArray(1).x = thisobject.x2 - length
                        HandleArray(1).y = thisobject.y2 + length

                        HandleArray(7).x = thisobject.x3 - length
                        HandleArray(7).y = thisobject.y3 + length

                        HandleArray(6).x = thisobject.x3 + length
                        HandleArray(6).y = thisobject.y3 - length

                        HandleArray(0).Visible = True
                        HandleArray(1).Visible = True
                        HandleArray(7).Color = Talrarel.FigureHighlightColor
                        HandleArray(7).Visible = True
                        HandleArray(6).Visible = True
                    ' Kind 8 uses betapc/betapt as a fourth point, not as angles. Handles 0 to 3
                    ' mark the four points, 4 to 7 sit two lengths beside them, and 8 sits two
                    ' lengths right of handle 1.
                    Case 8
                        HandleArray(0).x = thisobject.betapc - length
                        HandleArray(0).y = thisobject.betapt + length

                        HandleArray(1).x = thisobject.x3 - length
                        HandleArray(1).y = thisobject.y3 + length
                        HandleArray(2).x = thisobject.x1 - length
                        HandleArray(2).y = thisobject.y1 + length
                        HandleArray(3).x = thisobject.x2 - length
                        HandleArray(3).y = thisobject.y2 + length

                        HandleArray(4).x = thisobject.betapc + length
                        HandleArray(4).y = thisobject.betapt + length
                        HandleArray(5).x = thisobject.x3 - 3 * length
                        HandleArray(5).y = thisobject.y3 + length
                        HandleArray(6).x = thisobject.x1 + length
                        HandleArray(6).y = thisobject.y1 + length
                        HandleArray(7).x = thisobject.x2 - 3 * length
                        HandleArray(7).y = thisobject.y2 + length
                        HandleArray(8).x = thisobject.x3 + 1 * length
                        HandleArray(8).y = thisobject.y3 + length

                        HandleArray(0).Color = Talrarel.ObjectHighlightColor
                        HandleArray(1).Color = Talrarel.ObjectHighlightColor
                        HandleArray(2).Color = Talrarel.ObjectHighlightColor
                        HandleArray(3).Color = Talrarel.ObjectHighlightColor
                        HandleArray(4).Color = Talrarel.FigureHighlightColor
                        HandleArray(5).Color = Talrarel.FigureHighlightColor
                        HandleArray(6).Color = Talrarel.FigureHighlightColor
                        HandleArray(7).Color = Talrarel.FigureHighlightColor
                        HandleArray(8).Color = Color.White.ToArgb
                        For ja As Integer = 0 To 8 Step 1
                            HandleArray(ja).Visible = True
                        Next ja
                End Select
                ' Handle 10 gets the rotation point for every kind, including kc values with no
                ' layout above. Its visibility is not changed here.
                HandleArray(10).x = DragData.rotatex
                HandleArray(10).y = DragData.rotatey
        End Select
    End Sub

End Module
