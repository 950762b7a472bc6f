' Draws one drawing object in one of three views, then the text and markers that annotate it.
' DrawObjectWithLabels picks the view's corner and scale from the drawing's DrawScreen: AxisType 1
' and 2 use the SideLeft and SideRight settings and plot Z vertically, and any other value uses
' the plan CornerX, CornerY and CRScale. It then sets the pen from the object's layer, style and
' DrawType, and passes figures (kind 6) to DrawFigure and other kinds to DrawObject. After that it
' calls DrawLabel once for each label kind the screen enables. DrawLabel finds an anchor point for
' the object kind, then draws object numbers, radius text and centre marks, endpoint circles, or
' station, elevation and grade text, and erases by redrawing in the background colour.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Module DrawObjects

    '----------------------------------------------------------------------------------------------
    Private labelWidth As Single
    ''' <summary>
    ''' Recomputed at the start of every DrawLabel call as 1.2 times the view's constant-size block,
    ''' so it follows the zoom of whichever view is being labelled.
    ''' </summary>
    Private labelFontSize As Single
    Private labelsShown As Boolean
    Private textHeight As Single
    Private textWidth As Single
    Private textAngle As Single
    Private textColumn As Integer
    Private textRow As Integer
    Private offsetX As Single
    Private offsetY As Single
    Private offsetZ As Single
    ''' <summary>
    ''' Set on every DrawLabel call to 1.2 times labelFontSize; every label offset, stacking step
    ''' and marker size in DrawLabel is a fraction or multiple of it.
    ''' </summary>
    Private labelHeight As Single
    Private labelScale As Single
    ''' <summary>
    ''' Copied from Talrarel.FontName on each DrawLabel call; the text objects DrawLabel builds take
    ''' their font name from the drawing's DrawScreen instead.
    ''' </summary>
    Private labelFontName As String
    Private blankLabels As Boolean
    Private repeatLabels As Boolean
    '----------------------------------------------------------------------------------------------
    Public Sub DrawObjectWithLabels(ByVal AxisType As Integer, ByVal gr As System.Drawing.Graphics, ByVal grwidth As Integer, ByVal grheight As Integer, ByVal DrawingIndex As Integer, ByVal DrawType As Integer, ByVal thisobjectrow As Integer, ByRef SameSubCalling As Boolean, ByVal DrawLabelsFlag As Integer)
        ' The four label colours are assigned only inside the visible-layer branch below; when the
        ' layer's Visible is not above 0 they keep their default of 0 when passed to DrawLabel.
        Dim endpointColor As Integer
        Dim elevationColor As Integer
        Dim objectLabelColor As Integer
        Dim objectKind As Integer
        Dim highlightColor As Integer
        ' Captures the scale of the view actually drawn so DrawLabel sizes its text for the same
        ' zoom.
        Dim viewScale As Single
        ' When onerrflag2 is set, a failing statement is skipped and execution goes on, so the pen
        ' is still disposed at the end.
        If onerrflag2 = True Then On Error Resume Next
        ' The pen is disposed on both exits: the kind-0 early return and the end of the routine.
        Dim drawPen As New System.Drawing.Pen(Color.Black, 1.0F)
        'Sets Scale for Drawing
        'only set scale if it's the first time in...
        If SameSubCalling = False Then
            ' SameSubCalling is ByRef, so a caller that keeps passing the same variable for a
            ' batch of objects gets SetScale only on the first call; passing False again forces
            ' the transform to be set anew.
            SameSubCalling = True
            ' AxisType 1 maps X and Z with the SideLeft values, 2 maps Y and Z with the SideRight
            ' values, and any other value maps X and Y with the plan corner and CRScale; the same
            ' three-way choice is repeated for drawing and labelling below.
            Select Case AxisType
                Case 1
                    SetScale(gr, grwidth, Drawings(DrawingIndex).DrawScreen.SideCornerX, Drawings(DrawingIndex).DrawScreen.SideLeftCornerZ, Drawings(DrawingIndex).DrawScreen.SideLeftScale)
                Case 2
                    SetScale(gr, grwidth, Drawings(DrawingIndex).DrawScreen.SideCornerY, Drawings(DrawingIndex).DrawScreen.SideRightCornerZ, Drawings(DrawingIndex).DrawScreen.SideRightScale)
                Case Else
                    SetScale(gr, grwidth, Drawings(DrawingIndex).DrawScreen.CornerX, Drawings(DrawingIndex).DrawScreen.CornerY, Drawings(DrawingIndex).DrawScreen.CRScale)
            End Select
        End If
        ' Layer and style set the pen first; the DrawType branch below may then replace its colour
        ' and widen it.
        SetPenColorStyle(AxisType, gr, drawPen, DrawingIndex, Drawings(DrawingIndex).ObjectArray(thisobjectrow).layer, Drawings(DrawingIndex).ObjectArray(thisobjectrow).Style)
        ' Start and end caps come from the object itself; dashes always get flat caps.
        drawPen.SetLineCap(Drawings(DrawingIndex).ObjectArray(thisobjectrow).LineStartCap, Drawings(DrawingIndex).ObjectArray(thisobjectrow).LineEndCap, Drawing.Drawing2D.DashCap.Flat)
        objectKind = Drawings(DrawingIndex).ObjectArray(thisobjectrow).kc
        Select Case objectKind
            ' Kind 0 has nothing to draw.
            Case 0
                drawPen.Dispose()
                Exit Sub
            ' Figures are drawn whole by DrawFigure, get the same view-specific corner and scale,
            ' and receive no labels from this routine.
            Case 6
                Select Case AxisType
                    Case 1
                        DrawFigure(AxisType, DrawingIndex, DrawType, thisobjectrow, gr, drawPen, grwidth, grheight, Drawings(DrawingIndex).DrawScreen.SideCornerX, Drawings(DrawingIndex).DrawScreen.SideLeftCornerZ, Drawings(DrawingIndex).DrawScreen.SideLeftScale)
                    Case 2
                        DrawFigure(AxisType, DrawingIndex, DrawType, thisobjectrow, gr, drawPen, grwidth, grheight, Drawings(DrawingIndex).DrawScreen.SideCornerY, Drawings(DrawingIndex).DrawScreen.SideRightCornerZ, Drawings(DrawingIndex).DrawScreen.SideRightScale)
                    Case Else
                        DrawFigure(AxisType, DrawingIndex, DrawType, thisobjectrow, gr, drawPen, grwidth, grheight, Drawings(DrawingIndex).DrawScreen.CornerX, Drawings(DrawingIndex).DrawScreen.CornerY, Drawings(DrawingIndex).DrawScreen.CRScale)
                End Select
            Case Else
                ' Colours are chosen only when the object's layer is visible; otherwise the pen
                ' keeps the colour SetPenColorStyle gave it.
                If Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(thisobjectrow).layer).Visible > 0 Then
                    Select Case DrawType
                        Case 1 'normal
                            drawPen.Color = Color.FromArgb(Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(thisobjectrow).layer).layercolor)
                            highlightColor = Talrarel.ObjectHighlightColor
                            endpointColor = Talrarel.ObjectHighlightColor
                            objectLabelColor = Drawings(DrawingIndex).LayerArray(Drawings(DrawingIndex).ObjectArray(thisobjectrow).layer).layercolor
                            elevationColor = Talrarel.GridTextColor
                        Case 2 'highlight object
                            drawPen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                            highlightColor = Talrarel.ObjectHighlightColor
                            objectLabelColor = Talrarel.ObjectHighlightColor
                            endpointColor = Talrarel.ObjectHighlightColor
                            elevationColor = Talrarel.GridTextColor
                        Case 3 'highlight figure
                            drawPen.Color = Color.FromArgb(Talrarel.FigureHighlightColor)
                            objectLabelColor = Talrarel.FigureHighlightColor
                            endpointColor = Talrarel.FigureHighlightColor
                            highlightColor = Talrarel.ObjectHighlightColor
                            elevationColor = Talrarel.GridTextColor
                        Case Else 'blank the object
                            ' Blanking repaints in the background colour with a pen 1.5 times
                            ' wider (width 1 becomes 1.5), so the new stroke covers the one drawn
                            ' before; every label colour is also set to the background so
                            ' DrawLabel erases them the same way.
                            drawPen.Color = Color.FromArgb(Talrarel.BackgroundColor)
                            drawPen.Width = drawPen.Width * 1.5
                            highlightColor = Talrarel.BackgroundColor
                            objectLabelColor = Talrarel.BackgroundColor
                            endpointColor = Talrarel.BackgroundColor
                            elevationColor = Talrarel.BackgroundColor
                    End Select
                End If
                ' The first argument 2 and the final False are passed unchanged for every view;
                ' only the scale and corner pair differ.
                Select Case AxisType
                    Case 1
                        DrawObject(2, AxisType, DrawingIndex, Drawings(DrawingIndex).ObjectArray(thisobjectrow), gr, drawPen, grwidth, grheight, Drawings(DrawingIndex).DrawScreen.SideLeftScale, Drawings(DrawingIndex).DrawScreen.SideCornerX, Drawings(DrawingIndex).DrawScreen.SideLeftCornerZ, False)
                        viewScale = Drawings(DrawingIndex).DrawScreen.SideLeftScale
                    Case 2
                        DrawObject(2, AxisType, DrawingIndex, Drawings(DrawingIndex).ObjectArray(thisobjectrow), gr, drawPen, grwidth, grheight, Drawings(DrawingIndex).DrawScreen.SideRightScale, Drawings(DrawingIndex).DrawScreen.SideCornerY, Drawings(DrawingIndex).DrawScreen.SideRightCornerZ, False)
                        viewScale = Drawings(DrawingIndex).DrawScreen.SideRightScale
                    Case Else
                        DrawObject(2, AxisType, DrawingIndex, Drawings(DrawingIndex).ObjectArray(thisobjectrow), gr, drawPen, grwidth, grheight, Drawings(DrawingIndex).DrawScreen.CRScale, Drawings(DrawingIndex).DrawScreen.CornerX, Drawings(DrawingIndex).DrawScreen.CornerY, False)
                        viewScale = Drawings(DrawingIndex).DrawScreen.CRScale
                End Select
                'Labels
                If DrawLabelsFlag <> 0 Then
                    If Drawings(DrawingIndex).DrawScreen.ObjectLabels Then
                        Select Case objectKind
                            Case 1, 2, 3, 4
                                ' Label type 0 writes the object number for lines, arcs, spirals
                                ' and kind 4.
                                DrawLabel(AxisType, gr, DrawingIndex, grwidth, grheight, viewScale, thisobjectrow, Drawings(DrawingIndex).ObjectArray(thisobjectrow), 0, objectLabelColor, 0)
                        End Select
                    End If
                    ' Radius labels are requested for kinds 2 and 3, but DrawLabel writes radius
                    ' text and centre marks only for kind 2.
                    If (Drawings(DrawingIndex).DrawScreen.RadiusLabels And (objectKind = 2)) Or (Drawings(DrawingIndex).DrawScreen.RadiusLabels And (objectKind = 3)) Then
                        DrawLabel(AxisType, gr, DrawingIndex, grwidth, grheight, viewScale, thisobjectrow, Drawings(DrawingIndex).ObjectArray(thisobjectrow), 2, objectLabelColor, 0)
                    End If
                    If Drawings(DrawingIndex).DrawScreen.Endpoints Then
                        Select Case objectKind
                            Case 1, 2, 3
                                ' Label type 3 draws small circles at both endpoints of kinds 1 to
                                ' 3.
                                DrawLabel(AxisType, gr, DrawingIndex, grwidth, grheight, viewScale, thisobjectrow, Drawings(DrawingIndex).ObjectArray(thisobjectrow), 3, endpointColor, 0)
                        End Select
                    End If
                    If Drawings(DrawingIndex).DrawScreen.ElevationLabels <> False Then
                        Select Case objectKind
                            Case 1, 2, 3, 4
                                ' Label type 5 writes endpoint elevations and, for kinds 1 to 3,
                                ' the grade.
                                DrawLabel(AxisType, gr, DrawingIndex, grwidth, grheight, viewScale, thisobjectrow, Drawings(DrawingIndex).ObjectArray(thisobjectrow), 5, elevationColor, 0)
                        End Select
                    End If
                End If
        End Select
        drawPen.Dispose()
    End Sub
    ''' <summary>
    ''' Draws one kind of annotation for one object in the view given by AxisType: labeltype 0 or 1
    ''' is the object number, 2 the radius, 3 endpoint markers, and 4 or 5 stations, elevations and
    ''' grade. Positions are in drawing units; Y is flipped with pageHeight because the Graphics Y
    ''' axis runs downward. Drawing in the background colour erases a label drawn before. The
    ''' repeatflag argument is not read here.
    ''' </summary>
    Public Sub DrawLabel(ByVal AxisType As Integer, ByVal gr As Drawing.Graphics, ByVal DrawingIndex As Integer, ByVal grwidth As Integer, ByVal grheight As Integer, ByVal thisCRscale As Single, ByVal LabelObjectRow As Integer, ByVal TheObject As ObjectType, ByVal labeltype As Integer, ByVal labelcolor As Integer, ByRef repeatflag As Integer)
        Dim labelText As String
        Dim textObject As ObjectType
        Dim labelX As Single
        Dim labelY As Single
        Dim labelZ As Single
        Dim lineSpacing As Single
        Dim segmentLength As Single
        Dim startElevation As Single
        Dim endElevation As Single
        Dim grade As Single
        Dim blankFlag As Boolean
        Dim elevation1Text As String
        Dim elevation2Text As String
        Dim elevation1X As Single
        Dim elevation1Y As Single
        Dim elevation2X As Single
        Dim elevation2Y As Single
        Dim labelOffset As Single
        Dim arcAngle As Single
        Dim endAngle As Single
        Dim arcLength As Single
        Dim arcText As String
        Dim arcValue As Single
        Dim unitValue As Single
        Dim stationValue As Single
        Dim turnoutCoords As TurnoutCoordsType
        ' When onerrflag is set, failing statements are skipped rather than aborting the label
        ' pass.
        If onerrflag = True Then On Error Resume Next
        labelFontName = Talrarel.FontName
        ' The font size scales with the view so labels keep a constant size on screen; if
        ' GetConstantScaleBlock returns 1, the font is 1.2 and labelHeight below is 1.44.
        labelFontSize = 1.2 * GetConstantScaleBlock(gr, grwidth, thisCRscale)
        Dim pageHeight As Single
        ' Visible height in drawing units; for example 800 by 600 pixels at scale 400 gives 600 ×
        ' 400 / 800 = 300. Every drawn Y is computed as pageHeight minus the drawing Y.
        pageHeight = grheight * (thisCRscale / grwidth)
        labelHeight = labelFontSize * 1.2
        Dim labelPen As Drawing.Pen
        labelPen = New Drawing.Pen(Color.FromArgb(labelcolor))
        ' The line width is a tenth of the font size, so marker outlines thicken and thin with the
        ' zoom.
        labelPen.Width = labelFontSize / 10
        ' blankFlag tells DrawText the label is being erased, which is the case exactly when the
        ' requested colour equals the background.
        If labelcolor = Talrarel.BackgroundColor Then
            blankFlag = True
        Else
            blankFlag = False
        End If
        textObject.FontName = Drawings(DrawingIndex).DrawScreen.FontName
        textObject.FontSize = labelFontSize
        ' Style types below 2 push the label clear of the drawn line by the larger of half the
        ' style width and 1.2 times the style offset. For example, with labelHeight 1.44, width 2
        ' and offset 1, the results are 0.288 + 1 = 1.288 and 0.288 + 1.2 = 1.488, so 1.488 is
        ' used.
        If Drawings(DrawingIndex).StyleArray(TheObject.Style).StyleSolidType < 2 Then
            labelOffset = labelHeight / 5 + 0.5 * Drawings(DrawingIndex).StyleArray(TheObject.Style).StyleWidth
            If labelOffset < labelHeight / 5 + 1.2 * Drawings(DrawingIndex).StyleArray(TheObject.Style).Offset Then labelOffset = labelHeight / 5 + 1.2 * Drawings(DrawingIndex).StyleArray(TheObject.Style).Offset
        Else
            labelOffset = labelHeight / 5
        End If
        Select Case TheObject.kc
            Case 1
                ' A line is labelled at its midpoint, moved right by the offset, up by the offset
                ' plus one line in plan, and up one line in Z.
                labelX = TheObject.x1 + (TheObject.x2 - TheObject.x1) / 2 + labelOffset 'x label is 20% offset to the right
                labelY = TheObject.y1 + (TheObject.y2 - TheObject.y1) / 2 + labelOffset + labelHeight 'y label is 20% + 100% of height offset up
                labelZ = TheObject.z1 + (TheObject.z2 - TheObject.z1) / 2 + labelHeight
            Case 2
                ' A full circle (0 to 2π) is labelled at angle π. Otherwise the end angle gains 2π
                ' when the start is smaller, the two are averaged, and 2π is removed once if the
                ' average exceeds it. For example, betapc 5 and betapt 1 give (1 + 5) / 2 = 3
                ' radians.
                If TheObject.betapc = 0 And TheObject.betapt = CSng(2 * PI) Then
                    arcAngle = CSng(PI)
                Else
                    If TheObject.betapc < TheObject.betapt Then
                        endAngle = TheObject.betapt + CSng(2 * PI)
                    Else
                        endAngle = TheObject.betapt
                    End If
                    arcAngle = (endAngle + TheObject.betapc) / 2
                    If arcAngle > CSng(2 * PI) Then arcAngle = arcAngle - CSng(2 * PI)
                End If
                ' The anchor lies on the arc itself at that angle, at the radius from centre (x3,
                ' y3), with Z at the average end elevation.
                labelX = TheObject.x3 + TheObject.radius * Cos(arcAngle) + labelOffset
                labelY = TheObject.y3 + TheObject.radius * Sin(arcAngle) + labelHeight
                labelZ = (TheObject.z1 + TheObject.z2) / 2 + labelHeight
            Case 3
                ' The label point comes from CalcSpiralPoint, called with y3 / 2 as its parameter,
                ' and is then shifted like the other kinds.
                CalcSpiralPoint(TheObject.x2, TheObject.y2, TheObject.x3, TheObject.y3, TheObject.z3, TheObject.y3 / 2, labelX, labelY)
                labelX = labelX + labelOffset
                labelY = labelY + labelHeight
                ' Unlike the other kinds, the spiral's Z anchor is raised by labelOffset rather
                ' than labelHeight.
                labelZ = (TheObject.z1 + TheObject.z2) / 2 + labelOffset
            Case 4
                labelX = TheObject.x1 + labelOffset
                labelY = TheObject.y1 + labelHeight
                labelZ = TheObject.z1 + labelHeight
            Case 6
                Dim firstRow As Integer
                'Attach the figure label to the first object in the figure
                firstRow = GetFirstObjectInFigure(DrawingIndex, LabelObjectRow)
                If firstRow > 0 Then
                    'assumes that the first object will be the one labeled (there is a problem with this for multiple object figures though)
                    labelX = Drawings(DrawingIndex).ObjectArray(firstRow).x1
                    labelY = Drawings(DrawingIndex).ObjectArray(firstRow).y1 + labelHeight
                    labelZ = Drawings(DrawingIndex).ObjectArray(firstRow).z1 + labelHeight
                Else
                    'assumes that the first object will be the one labeled (there is a problem with this for multiple object figures though)
                    labelX = Drawings(DrawingIndex).ObjectArray(firstRow).bx1
                    labelY = Drawings(DrawingIndex).ObjectArray(firstRow).by1 + labelHeight
                    labelZ = Drawings(DrawingIndex).ObjectArray(firstRow).bz1 + labelHeight
                End If
            Case 7
                labelX = TheObject.x1 + labelOffset
                labelY = TheObject.y1 + labelHeight
                labelZ = TheObject.z1 + labelHeight
            Case 8
                ' Kind 8 is anchored at its x3, y3, z3 point, half a line to the right.
                labelX = TheObject.x3 + labelHeight / 2
                labelY = TheObject.y3 + labelHeight
                labelZ = TheObject.z3 + labelHeight
            ' Kind 5 and any unknown kind get no label of any type.
            Case 5
                Exit Sub
            Case Else
                Exit Sub
        End Select
        Select Case labeltype
            Case 0, 1
                'anything must be put here if it does not fit in this object's label schema
                Select Case TheObject.kc
                    Case 5
                        labelPen.Dispose()
                        Exit Sub
                    Case 6 'special case for figures
                        ' For example, row 12 gives " 12F " followed by that row's FontName,
                        ' because Str puts a leading space before positive numbers.
                        labelText = Str(LabelObjectRow) & "F " & Drawings(DrawingIndex).ObjectArray(LabelObjectRow).FontName
                    Case Else
                        labelText = MakeObjectNumber(TheObject.kc, LabelObjectRow)
                End Select
                ' Each view picks two of the three anchor coordinates. The side view on AxisType 2
                ' takes Y and removes the line height added in plan, so text sits at the same
                ' place along the object.
                Select Case AxisType
                    Case 1
                        textObject.x1 = labelX
                        textObject.y1 = labelZ
                    Case 2
                        textObject.x1 = labelY - labelHeight
                        textObject.y1 = labelZ
                    Case Else
                        textObject.x1 = labelX
                        textObject.y1 = labelY
                End Select
                textObject.text = labelText
                DrawText(textObject, gr, labelPen, pageHeight, blankFlag)
            Case 2
                ' Radius text is written only for arcs; other kinds drop out with nothing drawn.
                If TheObject.kc <> 2 Then Exit Select
                ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheObject.radius, unitValue)
                labelText = "R=" & StrgNum(unitValue)
                ' One more line height in plan stacks the radius text above the object number.
                labelY = labelY + labelHeight
                textObject.text = labelText
                Select Case AxisType
                    Case 1
                        textObject.x1 = labelX
                        textObject.y1 = labelZ + labelHeight
                    Case 2
                        textObject.x1 = labelY - labelHeight
                        textObject.y1 = labelZ + labelHeight
                    Case Else
                        textObject.x1 = labelX
                        textObject.y1 = labelY
                End Select
                DrawText(textObject, gr, labelPen, pageHeight, blankFlag)
                ' Centre marks are drawn only for AxisType 0 or 9, and use plan X and Y directly.
                If AxisType = 0 Or AxisType = 9 Then
                    labelPen.Width = 1.5 * labelPen.Width
                    labelPen.DashStyle = Drawing.Drawing2D.DashStyle.Solid
                    'highlight the radius point
                    If labelcolor <> Talrarel.BackgroundColor Then
                        labelPen.Color = Color.FromArgb(Talrarel.ObjectHighlightColor)
                    Else
                        'just blank it out with a thicker line
                        labelPen.Width = labelPen.Width * 1.5
                    End If
                    ' A circle of diameter half a line height is centred on (x3, y3). Its top-left
                    ' corner is pageHeight − (y3 + h/4) because Y is flipped.
                    gr.DrawArc(labelPen, TheObject.x3 - labelHeight / 4, pageHeight - (TheObject.y3 + labelHeight / 4), labelHeight / 2, labelHeight / 2, 0, 360)
                    ' Radial lines from both endpoints to the centre are dotted, but stay solid
                    ' when erasing so the wider background stroke covers the earlier dots fully.
                    If labelcolor <> Talrarel.BackgroundColor Then labelPen.DashStyle = Drawing.Drawing2D.DashStyle.Dot
                    gr.DrawLine(labelPen, TheObject.x1, pageHeight - TheObject.y1, TheObject.x3, pageHeight - TheObject.y3)
                    gr.DrawLine(labelPen, TheObject.x2, pageHeight - TheObject.y2, TheObject.x3, pageHeight - TheObject.y3)
                End If
            Case 3
                Dim markerSize As Single
                ' Endpoint markers are a third of a line high; with labelHeight 1.44 that is a
                ' 0.48 circle of radius 0.24.
                markerSize = labelHeight / 3
                Dim markerRadius As Single
                markerRadius = markerSize / 2
                labelPen.DashStyle = Drawing.Drawing2D.DashStyle.Solid
                ' Rows that are figures get a marker only when Locked is 2, placed at the x2/y2
                ' point returned by GetTurnoutCoords.
                If Drawings(DrawingIndex).ObjectArray(LabelObjectRow).kc = 6 Then
                    Select Case Drawings(DrawingIndex).ObjectArray(LabelObjectRow).Locked
                        Case 1
                            Exit Select
                        Case 2
                            GetTurnoutCoords(LabelObjectRow, turnoutCoords)
                            markerSize = markerSize * 0.9
                            ' The pen is as wide as the marker, so the small circle is drawn as a
                            ' solid dot.
                            labelPen.Width = markerSize
                            If labelcolor <> Talrarel.BackgroundColor Then
                                labelPen.Color = Color.FromArgb(Talrarel.FigureHighlightColor)
                            Else
                                'just blank it out with a thicker line
                                labelPen.Width = labelPen.Width * 1.5
                            End If
                            Dim firstObject As Integer
                            firstObject = GetFirstObjectInFigure(DrawingIndex, LabelObjectRow)
                            Dim firstZ As Single
                            ' In side views the dot's height is the z2 of the figure's first
                            ' object.
                            firstZ = Drawings(DrawingIndex).ObjectArray(firstObject).z2
                            Select Case AxisType
                                Case 1
                                    gr.DrawArc(labelPen, turnoutCoords.x2 - markerSize / 2, pageHeight - (firstZ + markerSize / 2), markerSize, markerSize, 0, 360)
                                Case 2
                                    gr.DrawArc(labelPen, turnoutCoords.y2 - markerSize / 2, pageHeight - (firstZ + markerSize / 2), markerSize, markerSize, 0, 360)
                                Case Else
                                    gr.DrawArc(labelPen, turnoutCoords.x2 - markerSize / 2, pageHeight - (turnoutCoords.y2 + markerSize / 2), markerSize, markerSize, 0, 360)
                            End Select
                        Case Else
                            Exit Select
                    End Select
                Else
                    ' Kind 8 gets no endpoint markers. Other kinds get a circle at each end, never
                    ' smaller than 0.0008 across, so they stay visible when zoomed far out.
                    If TheObject.kc <> 8 Then
                        If markerSize < 0.0008 Then markerSize = 0.0008 : markerRadius = markerSize / 2
                        If labelcolor = Talrarel.BackgroundColor Then
                            ' Erasing widens the outline by 1.5 so the old marker is fully
                            ' covered.
                            labelPen.Width = labelPen.Width * 1.5
                        End If
                        Select Case AxisType
                            Case 1
                                gr.DrawArc(labelPen, TheObject.x1 - markerRadius, pageHeight - (TheObject.z1 + markerRadius), markerSize, markerSize, 0, 360)
                                gr.DrawArc(labelPen, TheObject.x2 - markerRadius, pageHeight - (TheObject.z2 + markerRadius), markerSize, markerSize, 0, 360)
                            Case 2
                                gr.DrawArc(labelPen, TheObject.y1 - markerRadius, pageHeight - (TheObject.z1 + markerRadius), markerSize, markerSize, 0, 360)
                                gr.DrawArc(labelPen, TheObject.y2 - markerRadius, pageHeight - (TheObject.z2 + markerRadius), markerSize, markerSize, 0, 360)
                            Case Else
                                gr.DrawArc(labelPen, TheObject.x1 - markerRadius, pageHeight - (TheObject.y1 + markerRadius), markerSize, markerSize, 0, 360)
                                gr.DrawArc(labelPen, TheObject.x2 - markerRadius, pageHeight - (TheObject.y2 + markerRadius), markerSize, markerSize, 0, 360)
                        End Select
                    End If
                End If
            Case 4, 5
                Dim deltaX As Single
                Dim deltaY As Single
                Dim rise As Single
                ' Figures whose x1 is positive, used here as a status flag, get station text along
                ' their profile before the elevation step below.
                If TheObject.kc = 6 And TheObject.x1 > 0 Then
                    'use X1 as the status flag
                    'no profile has been calculated and passed back to this point
                    Dim profilematrix(0, 4) As Single
                    ' LoadProfile fills profilematrix with one row per station point. Columns 1
                    ' and 2 are used as plan coordinates, column 3 as the station distance, and
                    ' column 4 as the vertical position in side views.
                    LoadProfile(DrawingIndex, LabelObjectRow, False, False, profilematrix)
                    ' The shared endflag, when not 0, means no stations are drawn; it is reset to
                    ' 0 so the next call tries again.
                    If endflag = 0 Then
                        For k As Integer = 0 To UBound(profilematrix, 1)
                            'spacing below is for 100% rotation
                            If k = 1 Then
                                lineSpacing = labelHeight * 2
                            Else
                                lineSpacing = labelHeight
                            End If
                            Dim stationIndex As Integer
                            stationIndex = CInt(profilematrix(k, 0))
                            ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, profilematrix(k, 3), stationValue)
                            textObject.kc = 5
                            Select Case AxisType
                                Case 1
                                    ' Station text sits one line to the left of, and 1.5 lines
                                    ' above, its profile point in the current view.
                                    textObject.x1 = profilematrix(k, 1) - labelHeight
                                    textObject.y1 = profilematrix(k, 4) + 1.5 * labelHeight
                                Case 2
                                    textObject.x1 = profilematrix(k, 2) - labelHeight
                                    textObject.y1 = profilematrix(k, 4) + 1.5 * labelHeight
                                Case Else
                                    textObject.x1 = profilematrix(k, 1) - labelHeight
                                    textObject.y1 = profilematrix(k, 2) + 1.5 * labelHeight
                            End Select
                            textObject.text = StringStation(stationValue)
                            textObject.Rotation = 0
                            DrawText(textObject, gr, labelPen, pageHeight, blankFlag)
                        Next k
                    Else
                        endflag = 0
                    End If
                End If
                ' Elevation text sits half a line right of each endpoint, and in side views also
                ' half a line up. Figures and other kinds leave here after any station text, with
                ' no elevation or grade.
                Select Case TheObject.kc
                    Case 1, 2, 3
                        Select Case AxisType
                            Case 1
                                elevation1X = TheObject.x1 + labelHeight / 2
                                elevation1Y = TheObject.z1 + labelHeight / 2
                                elevation2X = TheObject.x2 + labelHeight / 2
                                elevation2Y = TheObject.z2 + labelHeight / 2
                            Case 2
                                elevation1X = TheObject.y1 + labelHeight / 2
                                elevation1Y = TheObject.z1 + labelHeight / 2
                                elevation2X = TheObject.y2 + labelHeight / 2
                                elevation2Y = TheObject.z2 + labelHeight / 2
                            Case Else
                                elevation1X = TheObject.x1 + labelHeight / 2
                                elevation1Y = TheObject.y1
                                elevation2X = TheObject.x2 + labelHeight / 2
                                elevation2Y = TheObject.y2
                        End Select
                        ' An elevation within 0.00001 of zero is written as an empty string, so
                        ' unset elevations show nothing.
                        If Abs(TheObject.z1) < 0.00001 Then
                            elevation1Text = ""
                        Else
                            ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheObject.z1, unitValue)
                            elevation1Text = StrgNum(unitValue)
                        End If
                        If Abs(TheObject.z2) < 0.00001 Then
                            elevation2Text = ""
                        Else
                            ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheObject.z2, unitValue)
                            elevation2Text = StrgNum(unitValue)
                        End If
                    Case 4
                        Select Case AxisType
                            Case 1
                                elevation1X = TheObject.x1 + labelHeight / 2
                                elevation1Y = TheObject.z1 + labelHeight / 2
                            Case 2
                                elevation1X = TheObject.y1 + labelHeight / 2
                                elevation1Y = TheObject.z1 + labelHeight / 2
                            Case Else
                                elevation1X = TheObject.x1 + labelHeight / 2
                                elevation1Y = TheObject.y1
                        End Select
                        If Abs(TheObject.z1) < 0.00001 Then
                            elevation1Text = ""
                        Else
                            ConvertToDrawingUnits(Drawings(DrawingIndex).DrawScreen.Units, TheObject.z1, unitValue)
                            elevation1Text = StrgNum(unitValue)
                        End If
                        ' Kind 4 has a single point, so the second text is empty and draws nothing
                        ' visible.
                        elevation2Text = ""
                    Case Else
                        labelPen.Dispose()
                        Exit Sub
                End Select
                ' Both endpoint texts are drawn through the same textObject, each overwriting the
                ' previous position and text.
                textObject.x1 = elevation1X
                textObject.y1 = elevation1Y
                textObject.text = elevation1Text
                DrawText(textObject, gr, labelPen, pageHeight, blankFlag)
                textObject.x1 = elevation2X
                textObject.y1 = elevation2Y
                textObject.text = elevation2Text
                DrawText(textObject, gr, labelPen, pageHeight, blankFlag)
                Select Case TheObject.kc
                    Case 1
                        ' The grade is rise over horizontal length. For example, (0, 0, 10) to
                        ' (30, 40, 12) gives length 50 and rise 2, so the grade is 0.04 and the
                        ' label reads 4%. CheckZero guards the length before the division.
                        deltaX = TheObject.x2 - TheObject.x1
                        deltaY = TheObject.y2 - TheObject.y1
                        segmentLength = Sqrt(CheckZero(deltaX * deltaX + deltaY * deltaY))
                        rise = CheckZero(TheObject.z2 - TheObject.z1)
                        grade = rise / segmentLength
                        startElevation = TheObject.z1
                        endElevation = TheObject.z2
                    Case 2
                        ' A full circle divides the rise by 2πr. Other arcs take their arc length
                        ' from CalcCircleData, and an angle under 0.000001 gives grade 0.
                        If TheObject.betapc = 0 And TheObject.betapt = CSng(2 * PI) Then 'full circle
                            arcAngle = CSng(2 * PI)
                            arcLength = CheckZero(arcAngle * TheObject.radius)
                        Else
                            arcAngle = Abs(TheObject.betapc - TheObject.betapt)
                            CalcCircleData(TheObject.radius, TheObject.x3, TheObject.y3, TheObject.x1, TheObject.y1, TheObject.z1, TheObject.betapc, TheObject.betapt, TheObject.x2, TheObject.y2, TheObject.z2, arcLength, arcText, arcValue)
                        End If
                        'uses the average circle grade
                        rise = CheckZero(TheObject.z2 - TheObject.z1)
                        If arcAngle < 0.000001 Then
                            grade = 0
                        Else
                            grade = rise / arcLength
                        End If
                        startElevation = TheObject.z1
                        endElevation = TheObject.z2
                    Case 3
                        ' For spirals the grade is z1 minus z2 over x3, so the start and end
                        ' elevations are swapped relative to the other kinds.
                        grade = (TheObject.z1 - TheObject.z2) / TheObject.x3
                        startElevation = TheObject.z2
                        endElevation = TheObject.z1
                    Case Else
                        labelPen.Dispose()
                        Exit Sub
                End Select
                ' The grade is left off only when the grade and both elevations are all near zero;
                ' a flat object at a nonzero elevation still shows 0%.
                If Abs(grade) < 0.0001 Then
                    If Abs(startElevation) < 0.0001 And Abs(endElevation) < 0.0001 Then Exit Select
                End If
                ' A grade above 1000 shows as "**". Otherwise the absolute value is shown as a
                ' percentage, so rising and falling objects read the same.
                If Abs(grade) > 1000 Then
                    labelText = "**"
                Else
                    labelText = StrgNum(Abs(grade) * 100) & "%"
                End If
                ' Moving down one line from the anchor places the grade text below the object
                ' number, on the opposite side from the radius text.
                labelY = labelY - labelHeight
                textObject.text = labelText
                Select Case AxisType
                    Case 1
                        textObject.x1 = labelX
                        textObject.y1 = labelZ - labelHeight
                    Case 2
                        textObject.x1 = labelY - labelHeight
                        textObject.y1 = labelZ - labelHeight
                    Case Else
                        textObject.x1 = labelX
                        textObject.y1 = labelY
                End Select
                DrawText(textObject, gr, labelPen, pageHeight, blankFlag)
        End Select
        ' Paths that draw or skip a label reach this disposal; the kind checks above dispose the
        ' pen themselves before returning.
        labelPen.Dispose()
    End Sub

End Module
